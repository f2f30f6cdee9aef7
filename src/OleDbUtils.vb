''' <summary>
''' Converts values read from a database record into Visual Basic types, returning a fixed default
''' when the value is DBNull: 0 for numbers, False, an empty string, Nothing for byte arrays, and
''' today's date at midnight for dates. Any other value goes through CType, so a value that cannot
''' be converted raises the usual cast exception instead of falling back to the default. Because the
''' date default is today, a null date cannot be told apart from a real date of today once
''' converted.
''' </summary>
Public Class OleDbUtils


    Public Shared Function ToDouble(ByVal InValue As Object) As Double
        If IsDBNull(InValue) Then
            Return 0
        Else
            Return CType(InValue, Double)
        End If
    End Function

    Public Shared Function ToInteger(ByVal InValue As Object) As Integer
        If IsDBNull(InValue) Then
            Return 0
        Else
            Return CType(InValue, Integer)
        End If
    End Function

    Public Shared Function ToDate(ByVal InValue As Object) As Date
        If IsDBNull(InValue) Then
            Return Now.Date
        Else
            Return CType(InValue, Date)
        End If
    End Function

    Public Shared Function ToBoolean(ByVal InValue As Object) As Boolean
        If IsDBNull(InValue) Then
            Return False
        Else
            Return CType(InValue, Boolean)
        End If
    End Function


    Public Shared Function ToStr(ByVal InValue As Object) As String
        If IsDBNull(InValue) Then
            Return ""
        Else
            Return CType(InValue, String)
        End If
    End Function


    Public Shared Function ToByteArray(ByVal InValue As Object) As Byte()
        If IsDBNull(InValue) Then
            Return Nothing
        Else
            Return CType(InValue, Byte())
        End If
    End Function

End Class

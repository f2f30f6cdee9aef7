' Stand-in for ADODB.Stream (Microsoft ActiveX Data Objects): a binary stream in memory.
Public Class Stream
    Private _buffer As IO.MemoryStream

    Public Property Type As StreamTypeEnum

    Public Sub Open()
        _buffer = New IO.MemoryStream()
    End Sub

    Public Sub Write(Buffer As Object)
        Dim bytes As Byte() = Buffer
        _buffer.Write(bytes, 0, bytes.Length)
    End Sub

    Public Sub Close()
        _buffer.Dispose()
        _buffer = Nothing
    End Sub
End Class

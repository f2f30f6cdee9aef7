' Reports the identity of the assembly this class is compiled into: Version gives its version
' number, and both other functions give its full assembly name.
Imports System.IO, System.Reflection
Imports System.Net.Mail

Public Class ServiceUtils

    Public Shared ReadOnly Property Version As String
        Get
            Return Assembly.GetExecutingAssembly().GetName().Version.ToString
        End Get
    End Property


    Public Shared Function ProjectName() As String
        Return Assembly.GetExecutingAssembly().GetName().FullName
    End Function
    Public Shared Function VersionWithAllLibraries() As String
        Return ProjectName()
    End Function

End Class

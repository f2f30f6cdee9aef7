' Copies an exception's details into plain strings so they can be serialized as a data contract.
Imports System.Runtime.Serialization
<DataContract()> _
Public Class SimpleException
    <DataMember()> Public Property Message As String = ""
    <DataMember()> Public Property InnerMessage As String = ""
    <DataMember()> Public Property Source As String = ""
    <DataMember()> Public Property MethodName As String = ""
    <DataMember()> Public Property ClassName As String = ""

    Public Sub New(ByVal exception As Exception)

        ' A Nothing argument leaves every field at its empty default.
        If Not exception Is Nothing Then
            Source = exception.Source
            Message = exception.Message
            ' TargetSite is Nothing for an exception that was never thrown, so the fallback keeps
            ' these fields empty.
            MethodName = If(exception.TargetSite?.Name, "")
            ClassName = If(exception.TargetSite?.ReflectedType?.FullName, "")

            If Not exception.InnerException Is Nothing Then
                InnerMessage = exception.InnerException.Message
            End If
        End If

    End Sub
End Class

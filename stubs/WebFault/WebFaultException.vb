' Stand-in for System.ServiceModel.Web.WebFaultException(Of T), which Mono's WCF does not have:
' without it the service methods that throw it cannot run at all. It is compiled into the program,
' so that the program's namespace holds it and the service code's WebFaultException names it.
Imports System.Runtime.Serialization.Json
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Dispatcher

''' <summary>
''' A fault that answers with the HTTP status code that the service chose and its detail.
''' </summary>
Public Class WebFaultException(Of T)
    Inherits FaultException(Of T)
    Implements IWebFault

    Public ReadOnly Property StatusCode As Net.HttpStatusCode Implements IWebFault.StatusCode

    Public Sub New(detail As T, statusCode As Net.HttpStatusCode)
        MyBase.New(detail)
        Me.StatusCode = statusCode
    End Sub

    Private ReadOnly Property DetailObject As Object Implements IWebFault.Detail
        Get
            Return Detail
        End Get
    End Property
End Class

Friend Interface IWebFault
    ReadOnly Property StatusCode As Net.HttpStatusCode
    ReadOnly Property Detail As Object
End Interface

''' <summary>
''' Turns a WebFaultException into the reply: its detail in JSON with its status code. Any other
''' error, such as a body that cannot be read, answers 500 with its message: Mono's own fault for
''' it cannot be written and would end the program.
''' </summary>
Friend Class WebFaultErrorHandler
    Implements IErrorHandler

    Public Sub ProvideFault([error] As Exception, version As MessageVersion, ByRef fault As Message) Implements IErrorHandler.ProvideFault
        Dim webFault = TryCast([error], IWebFault)
        Dim detail As Object = If(webFault Is Nothing, [error].Message, webFault.Detail)
        fault = Message.CreateMessage(version, Nothing, detail, New DataContractJsonSerializer(detail.GetType()))
        fault.Properties.Add(WebBodyFormatMessageProperty.Name, New WebBodyFormatMessageProperty(WebContentFormat.Json))
        Dim response As New HttpResponseMessageProperty With {.StatusCode = If(webFault Is Nothing, Net.HttpStatusCode.InternalServerError, webFault.StatusCode)}
        response.Headers(Net.HttpResponseHeader.ContentType) = "application/json; charset=utf-8"
        fault.Properties.Add(HttpResponseMessageProperty.Name, response)
    End Sub

    Public Function HandleError([error] As Exception) As Boolean Implements IErrorHandler.HandleError
        Return False
    End Function
End Class

' Declares a WCF REST contract with one JSON GET operation that takes an address from the query
' string and returns ConnectionParameters.
Imports System.ServiceModel
Imports System.ServiceModel.Web

<ServiceContract()>
Public Interface IConnection
    <OperationContract()>
    <WebGet(UriTemplate:="TestConnection?Address={Address}", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
    Function TestConnection(Address As String) As ConnectionParameters

End Interface

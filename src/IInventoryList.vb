' Declares a WCF REST contract over a list of InventoryItem records exchanged as JSON. GET
' operations report the count, return one item by index or a range by start index and item count,
' and request a save. POST operations send a single item or a list of items. Index and count
' values arrive as URL strings, so the implementing class must parse them.
Imports System.Runtime.Serialization.Json
Imports System.ServiceModel
Imports System.ServiceModel.Web

<ServiceContract()>
Public Interface IInventoryList
    <OperationContract()> _
    <WebGet(UriTemplate:="Count", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)> _
    Function Count() As Integer

    ''' <summary>
    ''' Index is declared String because UriTemplate path-segment variables bind only to strings.
    ''' </summary>
    <OperationContract()> _
    <WebGet(UriTemplate:="GetItem/{Index}", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)> _
    Function GetItem(Index As String) As InventoryItem

    <OperationContract()> _
    <WebGet(UriTemplate:="GetPartialList?StartIndex={StartIndex}&ItemCount={ItemCount}", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)> _
    Function GetPartialList(StartIndex As String, ItemCount As String) As List(Of InventoryItem)

    <OperationContract()> _
    <WebGet(UriTemplate:="Save", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)> _
    Function Save() As Boolean

    ''' <summary>
    ''' When the caller varies RandomTime, each call has a distinct URL, so an HTTP cache cannot
    ''' answer this GET with a stored reply.
    ''' </summary>
    <OperationContract()> _
    <WebGet(UriTemplate:="SaveNoCash?RandomTime={RandomTime}", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)> _
    Function SaveNoCash(RandomTime As String) As Boolean

    <OperationContract()> _
    <WebInvoke(UriTemplate:="PostItem", Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)> _
    Sub PostItem(Item As InventoryItem)

    ''' <summary>
    ''' The Wrapped body style keys the JSON body by parameter name: this operation expects
    ''' {"PartialList":[...]}, while PostItem and PostBarCodeScanner expect {"Item":{...}}.
    ''' </summary>
    <OperationContract()> _
    <WebInvoke(UriTemplate:="PostPartialList", Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)> _
    Sub PostPartialList(PartialList As List(Of InventoryItem))

    <OperationContract()> _
    <WebInvoke(UriTemplate:="PostBarCodeScanner", Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)> _
    Sub PostBarCodeScanner(Item As InventoryItem)
End Interface

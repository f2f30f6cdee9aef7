' Declares a WCF REST contract with one JSON GET that returns a Boolean and five JSON POST
' operations, each receiving a list of one record type: UOM, GoodsCategory, Good, ContractorGroup
' or Contractor. The contract fixes only routes and wire format; the implementing class decides
' what is done with the data.
Imports System.Runtime.Serialization.Json
Imports System.ServiceModel
Imports System.ServiceModel.Web

<ServiceContract()>
Public Interface IConversion
    <OperationContract()> _
    <WebGet(UriTemplate:="IsBaseClear", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)> _
    Function IsBaseClear() As Boolean

    ''' <summary>
    ''' With the Wrapped body style the JSON body must be an object whose PartialList property holds
    ''' the array, as in {"PartialList":[...]}; the other four POST operations expect the same
    ''' shape.
    ''' </summary>
    <OperationContract()> _
    <WebInvoke(UriTemplate:="PostUomList", Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)> _
    Sub PostUomList(PartialList As List(Of UOM))

    <OperationContract()> _
    <WebInvoke(UriTemplate:="PostGoodsCategoryList", Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)> _
    Sub PostGoodsCategoryList(PartialList As List(Of GoodsCategory))

    <OperationContract()> _
    <WebInvoke(UriTemplate:="PostGoodsList", Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)> _
    Sub PostGoodsList(PartialList As List(Of Good))

    <OperationContract()> _
    <WebInvoke(UriTemplate:="PostContractorGroupList", Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)> _
    Sub PostContractorGroupList(PartialList As List(Of ContractorGroup))

    <OperationContract()> _
    <WebInvoke(UriTemplate:="PostContractorList", Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)> _
    Sub PostContractorList(PartialList As List(Of Contractor))
End Interface

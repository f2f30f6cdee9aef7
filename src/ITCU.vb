Imports System.ServiceModel
Imports System.ServiceModel.Web

''' <summary>
''' WCF service contract served as REST over JSON. GET operations take their arguments from the
''' query-string placeholders in each UriTemplate and return a bare JSON value. POST operations use
''' the Wrapped body style, so the request body is an object keyed by the parameter name, and any
''' result comes back wrapped in a member named after the operation plus Result.
''' </summary>
<ServiceContract()>
Public Interface ITCU

	#Region "Точка продаж. Меню"

	''' <summary>
	''' The WCF query-string converter turns integer parameters such as PointId into numbers before
	''' the method runs. A non-numeric value is therefore rejected by the binding layer, not by the
	''' implementation.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetRestaurantTablesList?PointId={PointId}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetRestaurantTablesList(PointId As Integer) As List(Of RestaurantTable)

	''' <summary>
	''' Paired with GetUOMPartialList: a client reads this total first, then pages through it. For
	''' example, a total of 250 read with ItemCount 100 takes start indexes 0, 100 and 200.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="UOMCount",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function UOMCount() As Integer

	''' <summary>
	''' StartIndex and ItemCount are declared as String, so the binding layer passes the raw query
	''' text through. Parsing and range checks are left to the implementation.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetUOMPartialList?StartIndex={StartIndex}&ItemCount={ItemCount}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetUOMPartialList(StartIndex As String, ItemCount As String) As List(Of UOM)

	''' <summary>
	''' Total for GetGoodsCategoryPartialList; both calls need the same AgentId for the pages to add
	''' up to this count.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GoodsCategoryCount?AgentId={AgentId}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GoodsCategoryCount(AgentId As String) As Integer

	''' <summary>
	''' Pages use the same string StartIndex and ItemCount convention as the unit pages.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetGoodsCategoryPartialList?AgentId={AgentId}&StartIndex={StartIndex}&ItemCount={ItemCount}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetGoodsCategoryPartialList(AgentId As String, StartIndex As String, ItemCount As String) As List(Of GoodsCategory)

	''' <summary>
	''' Returns every category in one call instead of paging. ImageWidth and ImageHeight are
	''' integers, so the converter checks them.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetGoodsCategoriesFullList?AgentId={AgentId}&ImageWidth={ImageWidth}&ImageHeight={ImageHeight}",
		ResponseFormat:=WebMessageFormat.Json, 
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetGoodsCategoriesFullList(AgentId As String, ImageWidth As Integer, ImageHeight As Integer) As List(Of GoodsCategory)

	''' <summary>
	''' Time-filtered counterpart of GoodCount. GetGoodPartialListOnTime must get the same AgentId,
	''' onlyExists and OnTime values, or its pages will not line up with this total.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GoodCountOnTime?AgentId={AgentId}&onlyExists={onlyExists}&OnTime={OnTime}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GoodCountOnTime(AgentId As String, onlyExists As String, OnTime As String) As Integer

	''' <summary>
	''' onlyExists and OnTime are plain strings, so their accepted formats are set by the
	''' implementation.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetGoodPartialListOnTime?AgentId={AgentId}&StartIndex={StartIndex}&ItemCount={ItemCount}&onlyExists={onlyExists}&OnTime={OnTime}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetGoodPartialListOnTime(AgentId As String, StartIndex As String, ItemCount As String, onlyExists As String, OnTime As String) As List(Of Good)

	''' <summary>
	''' Total without a time filter, paired with GetGoodPartialList.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GoodCount?AgentId={AgentId}&onlyExists={onlyExists}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GoodCount(AgentId As String, onlyExists As String) As Integer

	<OperationContract()>
	<WebGet(UriTemplate:="GetGoodPartialList?AgentId={AgentId}&StartIndex={StartIndex}&ItemCount={ItemCount}&onlyExists={onlyExists}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetGoodPartialList(AgentId As String, StartIndex As String, ItemCount As String, onlyExists As String) As List(Of Good)

	''' <summary>
	''' Only this operation declares a SimpleException fault contract, so callers can receive that
	''' typed fault. WithImages must parse as a Boolean, such as true or false.
	''' </summary>
	<OperationContract()>
	<FaultContract(GetType(SimpleException))>
	<WebGet(UriTemplate:="GetRestaurantMenu?PointId={PointId}&GoodsCategoryId={GoodsCategoryId}&WithImages={WithImages}&ImageWidth={ImageWidth}&ImageHeight={ImageHeight}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetRestaurantMenu(PointId As Integer, GoodsCategoryId As Integer, WithImages As Boolean, ImageWidth As Integer, ImageHeight As Integer) As List(Of Good)

	''' <summary>
	''' Single-good lookup that takes the same image options as GetRestaurantMenu, plus the good's
	''' integer identifier.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetRestaurantGoodsItem?GoodId={GoodId}&PointId={PointId}&WithImages={WithImages}&ImageWidth={ImageWidth}&ImageHeight={ImageHeight}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetRestaurantGoodsItem(GoodId As Integer, PointId As Integer, WithImages As Boolean, ImageWidth As Integer, ImageHeight As Integer) As Good

	''' <summary>
	''' Keyed by integer PointId of a point of sale rather than by the string AgentId used by the
	''' category paging operations.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetRestaurantGoodsCategoryList?PointId={PointId}&ImageWidth={ImageWidth}&ImageHeight={ImageHeight}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetRestaurantGoodsCategoryList(PointId As Integer, ImageWidth As Integer, ImageHeight As Integer) As List(Of GoodsCategory)

	#End Region

	''' <summary>
	''' Contractor groups follow the same count-then-page pattern as units and goods categories.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="ContractorGroupCount?AgentId={AgentId}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function ContractorGroupCount(AgentId As String) As Integer

	''' <summary>
	''' Needs the same AgentId as ContractorGroupCount so the pages match the total.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetContractorGroupPartialList?AgentId={AgentId}&StartIndex={StartIndex}&ItemCount={ItemCount}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetContractorGroupPartialList(AgentId As String, StartIndex As String, ItemCount As String) As List(Of ContractorGroup)

	''' <summary>
	''' Paired with GetContractorPartialListOnTime; use the same AgentId and OnTime value in both
	''' calls.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="ContractorCountOnTime?AgentId={AgentId}&OnTime={OnTime}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function ContractorCountOnTime(AgentId As String, OnTime As String) As Integer

	''' <summary>
	''' All eight parameters are strings bound from the query. The text form of flags such as
	''' LoadDocumentBody and LoadPurchasePrices is interpreted by the implementation.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetContractorPartialListOnTime?AgentId={AgentId}&StartIndex={StartIndex}&ItemCount={ItemCount}&DocumentPeriod={DocumentPeriod}&SettlementsByAgent={SettlementsByAgent}&OnTime={OnTime}&LoadDocumentBody={LoadDocumentBody}&LoadPurchasePrices={LoadPurchasePrices}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetContractorPartialListOnTime(AgentId As String, StartIndex As String, ItemCount As String, DocumentPeriod As String, SettlementsByAgent As String, OnTime As String, LoadDocumentBody As String, LoadPurchasePrices As String) As List(Of Contractor)

	''' <summary>
	''' Total paired with GetContractorPartialList, which adds DocumentPeriod and SettlementsByAgent
	''' only to the page requests.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="ContractorCount?AgentId={AgentId}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function ContractorCount(AgentId As String) As Integer

	<OperationContract()>
	<WebGet(UriTemplate:="GetContractorPartialList?AgentId={AgentId}&StartIndex={StartIndex}&ItemCount={ItemCount}&DocumentPeriod={DocumentPeriod}&SettlementsByAgent={SettlementsByAgent}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetContractorPartialList(AgentId As String, StartIndex As String, ItemCount As String, DocumentPeriod As String, SettlementsByAgent As String) As List(Of Contractor)

	''' <summary>
	''' The body must be an object whose PartialList member holds the array, for example
	''' {"PartialList":[...]}. As a Sub it returns no value.
	''' </summary>
	<OperationContract()>
	<WebInvoke(Method:="POST", UriTemplate:="PostDocumentList",
		RequestFormat:=WebMessageFormat.Json,
		ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)>
	Sub PostDocumentList(PartialList As List(Of Document))

	''' <summary>
	''' Integer ContractorId is converted from the query before the method runs.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="GetContractorItem?ContractorId={ContractorId}",
		RequestFormat:=WebMessageFormat.Json,
		ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function GetContractorItem(ContractorId As Integer) As Contractor


	''' <summary>
	''' The body must be {"Order":{...}}. The integer result comes back as the
	''' PostCustomerOrderFromRestaurantMenuResult member of the response object.
	''' </summary>
	<OperationContract()>
	<WebInvoke(Method:="POST", UriTemplate:="PostCustomerOrderFromRestaurantMenu",
		RequestFormat:=WebMessageFormat.Json,
		ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)>
	Function PostCustomerOrderFromRestaurantMenu(Order As RestaurantOrder) As Integer

	''' <summary>
	''' Both values travel in the query string of a GET request, and the password is passed already
	''' hashed. The result is a bare JSON string.
	''' </summary>
	<OperationContract()>
	<WebGet(UriTemplate:="CheckAdminAuthentication?Login={Login}&Md5Password={Md5Password}",
		ResponseFormat:=WebMessageFormat.Json,
		RequestFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.WrappedRequest)>
	Function CheckAdminAuthentication(Login As String, Md5Password As String) As String


	''' <summary>
	''' The body wraps the object under a Contractor member, and the integer result is wrapped like
	''' other POST results.
	''' </summary>
	<OperationContract()>
	<WebInvoke(Method:="POST", UriTemplate:="PostContractor",
		RequestFormat:=WebMessageFormat.Json,
		ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)>
	Function PostContractor(Contractor As Contractor) As Integer

	''' <summary>
	''' Same request shape as PostContractor, but it returns a whole Contractor object instead of an
	''' integer.
	''' </summary>
	<OperationContract()>
	<WebInvoke(Method:="POST", UriTemplate:="PostContractorWithFullReturn",
		RequestFormat:=WebMessageFormat.Json,
		ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)>
	Function PostContractorWithFullReturn(Contractor As Contractor) As Contractor

	''' <summary>
	''' The body member must be named TCUMobileLocation to match the parameter.
	''' </summary>
	<OperationContract()>
	<WebInvoke(Method:="POST", UriTemplate:="PostLocation",
		RequestFormat:=WebMessageFormat.Json,
		ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)>
	Function PostLocation(TCUMobileLocation As TCUMobileLocation) As Integer


	''' <summary>
	''' Batch form of PostLocation: the array goes under LocationList, and nothing is returned.
	''' </summary>
	<OperationContract()>
	<WebInvoke(Method:="POST", UriTemplate:="PostLocationList",
		RequestFormat:=WebMessageFormat.Json,
		ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)>
	Sub PostLocationList(LocationList As List(Of TCUMobileLocation))

	''' <summary>
	''' The body member is named HtmlPrintDocument; no value is returned.
	''' </summary>
	<OperationContract()>
	<WebInvoke(Method:="POST", UriTemplate:="PostHtmlDocumentForPrint",
		RequestFormat:=WebMessageFormat.Json,
		ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Wrapped)>
	Sub PostHtmlDocumentForPrint(HtmlPrintDocument As HtmlPrintDocument)
End Interface

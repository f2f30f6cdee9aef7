''' <summary>
''' Relays results to whatever code subscribes to its events: each public Sub raises its matching
''' event with the same arguments, unchanged. The class keeps no state, so calls can come in any
''' order and any number of times. RaiseEvent runs the attached handlers one after another on the
''' caller's thread before the Sub returns, and does nothing when no handler is attached. An
''' exception thrown by a handler goes back to whoever called the Sub. Most Subs raise the event
''' named after them plus "Ok"; ExceptionRaise and NotRegisteredRaise use other names.
''' </summary>
Public Class ExchangeListener
    Public Event GetItemOk(ByVal Sender As String, ByVal Item As InventoryItem)
    Public Sub GetItem(ByVal Sender As String, ByVal Item As InventoryItem)
        ' Sender is passed through as given and never checked, so a handler gets Nothing here if
        ' the caller passed Nothing.
        RaiseEvent GetItemOk(Sender, Item)
    End Sub
    Public Event GetPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of InventoryItem))
    Public Sub GetPartialList(ByVal Sender As String, ByVal PartialList As List(Of InventoryItem))
        ' The handler gets the caller's own List object, not a copy, so items a handler adds or
        ' removes are visible to the caller afterwards.
        RaiseEvent GetPartialListOk(Sender, PartialList)
    End Sub
    Public Event CountOk(ByVal Sender As String, ByVal Value As Int32)
    Public Sub Count(ByVal Sender As String, ByVal Value As Int32)
        ' The count is passed through as is, with no range check, so zero or a negative value
        ' reaches handlers unchanged.
        RaiseEvent CountOk(Sender, Value)
    End Sub
    Public Event SaveOk(ByVal Sender As String)
    Public Sub Save(ByVal Sender As String)
        ' Carries only the sender string. Handlers learn that a save finished but get no data
        ' about what was saved.
        RaiseEvent SaveOk(Sender)
    End Sub
    Public Event PostItemOk(ByVal Sender As String, ByVal Item As InventoryItem)
    Public Sub PostItem(ByVal Sender As String, ByVal Item As InventoryItem)
        RaiseEvent PostItemOk(Sender, Item)
    End Sub
    Public Event PostPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of InventoryItem))
    Public Sub PostPartialList(ByVal Sender As String, ByVal PartialList As List(Of InventoryItem))
        RaiseEvent PostPartialListOk(Sender, PartialList)
    End Sub
    Public Event PostBarCodeScannerOk(ByVal Sender As String, ByVal Item As InventoryItem)
    Public Sub PostBarCodeScanner(ByVal Sender As String, ByVal Item As InventoryItem)
        ' Shares its argument types with PostItem but raises a separate event, so a handler can
        ' tell scanner posts apart from ordinary item posts.
        RaiseEvent PostBarCodeScannerOk(Sender, Item)
    End Sub
    Public Event ExceptionRaised(ByVal Ex As Exception, ByVal Source As String)
    Public Sub ExceptionRaise(ByVal ex As Exception, ByVal Source As String)
        ' Note the argument order: the exception comes first, then the source string. This is the
        ' reverse of the other events, where the sender comes first.
        RaiseEvent ExceptionRaised(ex, Source)
    End Sub
    Public Event NotRegistered()
    Public Sub NotRegisteredRaise()
        ' Has no arguments, so handlers cannot tell which caller or request caused it.
        RaiseEvent NotRegistered()
    End Sub
    Public Event GetRestaurantTablesListOk(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.RestaurantTable))
    Public Sub GetRestaurantTablesList(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.RestaurantTable))
        RaiseEvent GetRestaurantTablesListOk(Sender, PartialList)
    End Sub
    Public Event GetUOMPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of UOM))
    Public Sub GetUOMPartialList(ByVal Sender As String, ByVal PartialList As List(Of UOM))
        RaiseEvent GetUOMPartialListOk(Sender, PartialList)
    End Sub
    Public Event GetGoodsCategoryPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of GoodsCategory))
    Public Sub GetGoodsCategoryPartialList(ByVal Sender As String, ByVal PartialList As List(Of GoodsCategory))
        RaiseEvent GetGoodsCategoryPartialListOk(Sender, PartialList)
    End Sub
    Public Event GetGoodPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.Good))
    Public Sub GetGoodPartialList(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.Good))
        RaiseEvent GetGoodPartialListOk(Sender, PartialList)
    End Sub
    Public Event GetRestaurantMenuOk(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.Good))
    Public Sub GetRestaurantMenu(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.Good))
        ' Uses the same Good list type as GetGoodPartialList but its own event, so menu handlers
        ' and goods handlers stay separate.
        RaiseEvent GetRestaurantMenuOk(Sender, PartialList)
    End Sub
    Public Event GetContractorGroupPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.ContractorGroup))
    Public Sub GetContractorGroupPartialList(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.ContractorGroup))
        RaiseEvent GetContractorGroupPartialListOk(Sender, PartialList)
    End Sub
    Public Event GetContractorPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.Contractor))
    Public Sub GetContractorPartialList(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.Contractor))
        RaiseEvent GetContractorPartialListOk(Sender, PartialList)
    End Sub
    Public Event PostDocumentListOk(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.Document))
    Public Sub PostDocumentList(ByVal Sender As String, ByVal PartialList As List(Of BarCodeTerminalHosting.Document))
        ' The document list is handed over by reference, the same as the other list events.
        RaiseEvent PostDocumentListOk(Sender, PartialList)
    End Sub
    Public Event PostLocationOk(ByVal Sender As String, ByVal mLocation As TCUMobileLocation)
    Public Sub PostLocation(ByVal Sender As String, ByVal mLocation As TCUMobileLocation)
        RaiseEvent PostLocationOk(Sender, mLocation)
    End Sub
    Public Event PostLocationListOk(ByVal Sender As String, ByVal mLocations As List(Of BarCodeTerminalHosting.TCUMobileLocation), ByVal isInWorkingPeriod As Boolean)
    Public Sub PostLocationList(ByVal Sender As String, ByVal mLocations As List(Of BarCodeTerminalHosting.TCUMobileLocation), ByVal isInWorkingPeriod As Boolean)
        ' The isInWorkingPeriod flag goes through untouched. Any meaning it has depends on the
        ' handlers.
        RaiseEvent PostLocationListOk(Sender, mLocations, isInWorkingPeriod)
    End Sub
    Public Event PostHtmlPrintDocumentOk(ByVal Sender As String, ByVal htmlDocument As HtmlPrintDocument)
    Public Sub PostHtmlPrintDocument(ByVal Sender As String, ByVal htmlDocument As HtmlPrintDocument)
        ' The HtmlPrintDocument instance goes to every handler as the same object, not a copy.
        RaiseEvent PostHtmlPrintDocumentOk(Sender, htmlDocument)
    End Sub
End Class

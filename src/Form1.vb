' Runs a tray monitor that hosts four WCF REST services on one local port and logs what they do.
' Form1_Load allows a single instance through a named mutex, creates the shared ExchangeListener,
' opens the hosts and then creates the tray icon. Most of the listener's events add one-line
' entries to MessageList, which is bound to ListBox1 and trimmed to MaxItems. The window is hidden
' on StartTimer's first tick and toggled from the tray. The process ends only through
' Form1_FormClosed. A failed registration check, at start or raised by the listener, shows a
' Registration form.
Imports System.Threading.Thread
Imports System.Globalization
Imports System.Net.Mail
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Web

Public Class Form1
    ''' <summary>
    ''' Created at the end of Form1_Load, and only after all four hosts have opened; until then it
    ''' is Nothing, which the closing code checks.
    ''' </summary>
    Public WithEvents NotifyIcon1 As NotifyIcon
    ''' <summary>
    ''' Takes whatever PublicVariables.ServiceListener holds when the form is constructed.
    ''' Form1_Load replaces it with a fresh listener, and because the field is WithEvents, that
    ''' assignment moves every Handles _ServiceListener handler to the new instance.
    ''' </summary>
    Private WithEvents _ServiceListener As ExchangeListener = PublicVariables.ServiceListener
    ''' <summary>
    ''' One host per service contract. All four use the port from My.Settings.Port and differ only
    ''' by path.
    ''' </summary>
    Private WithEvents WS As WebServiceHost
    Private WithEvents WS2 As WebServiceHost
    Private WithEvents WS3 As WebServiceHost
    Private WithEvents WS4 As WebServiceHost

    ''' <summary>
    ''' Bound to ListBox1 as its data source, so every Add appears in the list;
    ''' MessageList_ListChanged keeps it at no more than MaxItems entries.
    ''' </summary>
    Public WithEvents MessageList As New System.ComponentModel.BindingList(Of String)
    Const MaxItems As Integer = 1024

    ''' <summary>
    ''' Created enabled with a 2000 ms interval, so the first tick comes about two seconds after
    ''' construction; StartTimer_Tick disables it, which makes it one-shot.
    ''' </summary>
    Private WithEvents StartTimer As New Timer With {.Enabled = True, .Interval = 2000}

    Public Sub New()
        ' ShouldUpgrade is a string setting read through CBool, so it must hold text such as
        ' "True" or "False". After one Upgrade it is stored as "False", so later starts skip the
        ' migration.
        If CBool(My.Settings.ShouldUpgrade) Then
            My.Settings.Upgrade()
            My.Settings.ShouldUpgrade = CStr(False)
        End If
        ' Set before InitializeComponent so that resources loaded from here on, including the
        ' CommonTranslator strings, resolve in the "uk" UI culture. Only the UI culture changes,
        ' so the DateTime values joined into log lines still format with the thread's
        ' CurrentCulture.
        CurrentThread.CurrentUICulture = New CultureInfo("uk")
        InitializeComponent()
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Reached on a shutdown close or from MenuItemExit_Click. End terminates the process at
        ' once, and the Catch also calls End, so a failure while closing still exits.
        Try
            WS.Close()
            If (NotifyIcon1 IsNot Nothing) Then
                ' Disposing the icon before End takes it out of the notification area.
                NotifyIcon1.Dispose()
            End If
            End
        Catch
            End
        End Try
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing the window only hides it, so leaving the app goes through the Exit menu
        ' instead. Only a log off or shutdown goes on to FormClosed.
        If e.CloseReason = CloseReason.WindowsShutDown Then Return
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            Dim IsNewInstance As Boolean = True

            ' Requests initial ownership of a mutex named after Application.ProductName;
            ' IsNewInstance comes back False when another running copy already created it. The
            ' mutex is kept in PublicVariables so it stays referenced for the life of the process.
            PublicVariables.MyMutex = New System.Threading.Mutex(True, Application.ProductName, IsNewInstance)
            If IsNewInstance = False Then
                ' The second copy shows the message and ends before opening any host, so the first
                ' copy keeps the port.
                System.Windows.Forms.MessageBox.Show(My.Resources.CommonTranslator.msgApplicationAllreadyStarted)
                End
            End If

            ' Creating Listener
            PublicVariables.ServiceListener = New ExchangeListener
            ' Reassigning the WithEvents field hooks this form's listener handlers to the instance
            ' just created.
            _ServiceListener = PublicVariables.ServiceListener

            ListBox1.DataSource = MessageList

            Dim mBinding As New WSHttpBinding()
            mBinding.Security.Mode = SecurityMode.None
            mBinding.MaxReceivedMessageSize = 500000000
            mBinding.ReliableSession.Enabled = True
            mBinding.ReaderQuotas.MaxArrayLength = 70 * 1024 * 1024

            ' The same metadata behavior instance is added to each host; HttpGetEnabled publishes
            ' service metadata over HTTP GET at each host's base address.
            Dim behavior As New ServiceMetadataBehavior() With {.HttpGetEnabled = True}
            ' One WebHttpBinding is shared by all four endpoints, with security off and large
            ' limits: 500000000 bytes per message, 70 * 1024 * 1024 = 73400320 elements per array,
            ' and Integer.MaxValue characters per string.
            Dim wHttpBinding As New WebHttpBinding()
            wHttpBinding.Security.Mode = WebHttpSecurityMode.None
            wHttpBinding.MaxReceivedMessageSize = 500000000
            wHttpBinding.ReaderQuotas.MaxArrayLength = 70 * 1024 * 1024
            wHttpBinding.ReaderQuotas.MaxStringContentLength = Integer.MaxValue

            ' The base address is localhost on the configured port plus /InventoryList, and the
            ' empty relative address makes the endpoint listen at that base.
            WS = New WebServiceHost(GetType(InventoryListWCF), New Uri("http://localhost:" + My.Settings.Port.ToString + "/InventoryList"))
            Dim ep As ServiceEndpoint = WS.AddServiceEndpoint(GetType(IInventoryList), wHttpBinding, "")
            ep.Behaviors.Add(New NetFrameworkDispatchBehavior())
            WS.Description.Behaviors.Add(behavior)
            WS.Description.Behaviors.Find(Of ServiceDebugBehavior)().HttpHelpPageEnabled = True
            ' Find returns Nothing for an endpoint that was just added, so a WebHttpBehavior is
            ' created and attached here with settings of our choosing; otherwise WebServiceHost
            ' would add a default one when it opens.
            Dim webBehaviour As WebHttpBehavior = ep.Behaviors.Find(Of WebHttpBehavior)()
            If webBehaviour Is Nothing Then
                webBehaviour = New WebHttpBehavior()
                webBehaviour.AutomaticFormatSelectionEnabled = False
                ep.Behaviors.Add(webBehaviour)
            End If
            ' With AutomaticFormatSelectionEnabled False, replies keep each operation's configured
            ' or default format instead of following the request's Accept header. HelpEnabled
            ' serves generated help for this endpoint's operations.
            webBehaviour.AutomaticFormatSelectionEnabled = False
            webBehaviour.HelpEnabled = True
            ' The service-level help page from ServiceDebugBehavior ends up disabled, which leaves
            ' the endpoint help enabled above as this host's help output.
            WS.Description.Behaviors.Find(Of ServiceDebugBehavior)().HttpHelpPageEnabled = False
            ' Open can throw, for example when the port is taken or the process may not register
            ' the URL. The Catch then shows the message and ends the process, so no later host is
            ' opened.
            WS.Open()

            ' Same pattern for the TCU service on /TCU, with the endpoint given the same absolute
            ' address as the base. Format selection stays off and no endpoint help is enabled.
            WS2 = New WebServiceHost(GetType(TCUWCF), New Uri("http://localhost:" + My.Settings.Port.ToString + "/TCU"))
            Dim ep2 As ServiceEndpoint = WS2.AddServiceEndpoint(GetType(ITCU), wHttpBinding, New Uri("http://localhost:" + My.Settings.Port.ToString + "/TCU"))
            ep2.Behaviors.Add(New NetFrameworkDispatchBehavior())
            WS2.Description.Behaviors.Add(behavior)
            Dim webBehaviour2 As WebHttpBehavior = ep2.Behaviors.Find(Of WebHttpBehavior)()
            If webBehaviour2 Is Nothing Then
                webBehaviour2 = New WebHttpBehavior()
                webBehaviour2.AutomaticFormatSelectionEnabled = False
                ep2.Behaviors.Add(webBehaviour2)
            End If
            webBehaviour2.AutomaticFormatSelectionEnabled = False
            WS2.Description.Behaviors.Find(Of ServiceDebugBehavior)().HttpHelpPageEnabled = False
            WS2.Open()

            ' The connection-test service sits on the bare base address, the root of the shared
            ' port. Unlike the two hosts above, it turns automatic format selection on, so replies
            ' follow the client's Accept header or request format.
            WS3 = New WebServiceHost(GetType(TestConnectionWCF), New Uri("http://localhost:" + My.Settings.Port.ToString))
            Dim ep3 As ServiceEndpoint = WS3.AddServiceEndpoint(GetType(IConnection), wHttpBinding, New Uri("http://localhost:" + My.Settings.Port.ToString))
            ep3.Behaviors.Add(New NetFrameworkDispatchBehavior())
            WS3.Description.Behaviors.Add(behavior)
            Dim webBehaviour3 As WebHttpBehavior = ep3.Behaviors.Find(Of WebHttpBehavior)()
            If webBehaviour3 Is Nothing Then
                webBehaviour3 = New WebHttpBehavior()
                webBehaviour3.AutomaticFormatSelectionEnabled = False
                ep3.Behaviors.Add(webBehaviour3)
            End If
            webBehaviour3.AutomaticFormatSelectionEnabled = True
            WS3.Description.Behaviors.Find(Of ServiceDebugBehavior)().HttpHelpPageEnabled = False
            WS3.Open()

            ' The conversion host on /TcuConversion also turns automatic format selection on.
            WS4 = New WebServiceHost(GetType(TcuConversion), New Uri("http://localhost:" + My.Settings.Port.ToString + "/TcuConversion"))
            Dim ep4 As ServiceEndpoint = WS4.AddServiceEndpoint(GetType(IConversion), wHttpBinding, New Uri("http://localhost:" + My.Settings.Port.ToString + "/TcuConversion"))
            ep4.Behaviors.Add(New NetFrameworkDispatchBehavior())
            WS4.Description.Behaviors.Add(behavior)
            Dim webBehaviour4 As WebHttpBehavior = ep4.Behaviors.Find(Of WebHttpBehavior)()
            If webBehaviour4 Is Nothing Then
                webBehaviour4 = New WebHttpBehavior()
                webBehaviour4.AutomaticFormatSelectionEnabled = False
                ep4.Behaviors.Add(webBehaviour4)
            End If
            webBehaviour4.AutomaticFormatSelectionEnabled = True
            WS4.Description.Behaviors.Find(Of ServiceDebugBehavior)().HttpHelpPageEnabled = False
            WS4.Open()
            '=====Create the NotifyIcon.
            Me.NotifyIcon1 = New NotifyIcon With {.Icon = Me.Icon, .ContextMenuStrip = Me.ContextMenuStrip1, .Visible = True}


        Catch ex As Exception
            ' Any setup failure shows only the exception message and then ends the process.
            MsgBox(ex.Message)
            End
        End Try

    End Sub


    ''' <summary>
    ''' Finds the named operation in the first endpoint's contract and sets its serializer's
    ''' object-graph item limit (Integer.MaxValue by default) while ignoring extension data. The
    ''' host must have an endpoint and the name must exist, because Find returns Nothing for an
    ''' unknown name and od.Behaviors would then throw. Call it before the host opens, while its
    ''' description can still change.
    ''' </summary>
    Private Sub SetMaxItemsInObjectGraph(ByVal serviceHost As ServiceHost, ByVal OperationName As String, Optional ByVal value As Int32 = Integer.MaxValue)
        Dim od As OperationDescription = serviceHost.Description.Endpoints.Item(0).Contract.Operations.Find(OperationName)
        Dim dcsob As DataContractSerializerOperationBehavior = od.Behaviors.Find(Of DataContractSerializerOperationBehavior)()
        ' A missing serializer behavior is created and added so the limit still applies.
        If (dcsob Is Nothing) Then
            dcsob = New DataContractSerializerOperationBehavior(od)
            od.Behaviors.Add(dcsob)
        End If
        dcsob.MaxItemsInObjectGraph = value
        dcsob.IgnoreExtensionDataObject = True
    End Sub

    ''' <summary>
    ''' Shows a message box when the InventoryList host faults; only WS has Faulted and
    ''' UnknownMessageReceived handlers.
    ''' </summary>
    Private Sub WS_Faulted(ByVal sender As Object, ByVal e As System.EventArgs) Handles WS.Faulted
        MsgBox(e.ToString)
    End Sub

    Private Sub WS_UnknownMessageReceived(ByVal sender As Object, ByVal e As System.ServiceModel.UnknownMessageReceivedEventArgs) Handles WS.UnknownMessageReceived
        MsgBox(e.Message)
    End Sub

    ''' <summary>
    ''' Logs two lines per count request, the command and the returned value, each stamped with
    ''' DateTime.Now. The trim in MessageList_ListChanged runs inside each Add, so selecting Count -
    ''' 1 always lands on the newest line: with 1023 lines, the first Add makes 1024, the second
    ''' makes 1025 and is trimmed back to 1024, and index 1023 is selected.
    ''' </summary>
    Private Sub _ServiceListener_CountOk(ByVal Sender As String, ByVal Value As Integer) Handles _ServiceListener.CountOk
        Me.MessageList.Add(My.Resources.CommonTranslator.CountCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.CountValueReturned + " = " + Value.ToString + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If

    End Sub


    ''' <summary>
    ''' Logs the message, the source, the full stack trace, and the inner exception's message when
    ''' there is one, so a single failure adds three or four entries.
    ''' </summary>
    Private Sub _ServiceListener_ExceptionRaised(ByVal Ex As System.Exception, ByVal Source As String) Handles _ServiceListener.ExceptionRaised
        Me.MessageList.Add(Ex.Message + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add("Source = " + Source + " " + System.DateTime.Now())
        Me.MessageList.Add("StackTrace=" + Ex.StackTrace)
        If (Ex.InnerException IsNot Nothing) Then
            Me.MessageList.Add("Inner Exception=" + Ex.InnerException.Message)
        End If
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If
    End Sub


    ''' <summary>
    ''' Logs the returned item's barcode, description and price; Price is joined with &amp;, which
    ''' converts it to text.
    ''' </summary>
    Private Sub _ServiceListener_GetItemOk(ByVal Sender As String, ByVal Item As InventoryItem) Handles _ServiceListener.GetItemOk
        Me.MessageList.Add(My.Resources.CommonTranslator.GetItemCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.GetItemValueReturned + " = " + Item.BarCode + ", " + Item.Description + ", " & Item.Price & " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' List results are logged by item count only, not by content; the other list handlers below
    ''' follow the same pattern.
    ''' </summary>
    Private Sub _ServiceListener_GetPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of InventoryItem)) Handles _ServiceListener.GetPartialListOk
        Me.MessageList.Add(My.Resources.CommonTranslator.GetPartialListCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.GetPartialListValueReturned + " ItemCount = " & PartialList.Count & " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If
    End Sub


    ''' <summary>
    ''' Shows the expired-period message and opens a new Registration form each time the event is
    ''' raised, without looking for an open one as mnuRegistration_Click does.
    ''' </summary>
    Private Sub _ServiceListener_NotRegistered() Handles _ServiceListener.NotRegistered
        MsgBox(My.Resources.CommonTranslator.msgPeriodExpired)
        Dim frm = New Registration
        frm.Show()
    End Sub

    ''' <summary>
    ''' Same two-line pattern for a stored item, giving its barcode, description and price.
    ''' </summary>
    Private Sub _ServiceListener_PostItemOk(ByVal Sender As String, ByVal Item As InventoryItem) Handles _ServiceListener.PostItemOk
        Me.MessageList.Add(My.Resources.CommonTranslator.PostItemCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.PostItemCommandComplete + " = " + Item.BarCode + ", " + Item.Description + ", " & Item.Price & " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If

    End Sub

    Private Sub _ServiceListener_PostPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of InventoryItem)) Handles _ServiceListener.PostPartialListOk
        Me.MessageList.Add(My.Resources.CommonTranslator.PostPartialListCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.PostPartialListCommandComplete + " ItemCount = " & PartialList.Count & " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If

    End Sub

    Private Sub _ServiceListener_SaveOk(ByVal Sender As String) Handles _ServiceListener.SaveOk
        Me.MessageList.Add(My.Resources.CommonTranslator.SaveCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.SaveCommandComplete + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If

    End Sub

    Private Sub _ServiceListener_GetUOMListOk(ByVal Sender As String, ByVal PartialList As List(Of UOM)) Handles _ServiceListener.GetUOMPartialListOk
        Me.MessageList.Add(My.Resources.CommonTranslator.GetUOMPartialListCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.GetUOMPartialListValueReturned + " ItemCount = " & PartialList.Count & " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If
    End Sub
    ''' <summary>
    ''' The goods and restaurant menu events both carry lists of Good and log their counts under
    ''' different resource strings.
    ''' </summary>
    Private Sub _ServiceListener_GetGoodListOk(ByVal Sender As String, ByVal PartialList As List(Of Good)) Handles _ServiceListener.GetGoodPartialListOk
        Me.MessageList.Add(My.Resources.CommonTranslator.GetGoodPartialListCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.GetGoodPartialListValueReturned + " ItemCount = " & PartialList.Count & " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If
    End Sub
    Private Sub _ServiceListener_GetRestaurantMenuOk(ByVal Sender As String, ByVal PartialList As List(Of Good)) Handles _ServiceListener.GetRestaurantMenuOk
        Me.MessageList.Add(My.Resources.CommonTranslator.GetRestaurantMenuCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.GetRestaurantMenuValueReturned + " ItemCount = " & PartialList.Count & " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' Caps the log at MaxItems (1024) entries by dropping the oldest one after each addition. Only
    ''' ItemAdded triggers the check, and RemoveAt raises ItemDeleted, so the removal does not
    ''' re-enter it. One removal per addition is enough because entries are added one at a time.
    ''' </summary>
    Private Sub MessageList_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles MessageList.ListChanged
        If (e.ListChangedType = System.ComponentModel.ListChangedType.ItemAdded) Then
            If (Me.MessageList.Count > MaxItems) Then
                Me.MessageList.RemoveAt(0)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Double-clicking the tray icon toggles the window between shown and hidden.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        If Not Me.Visible Then
            Me.Show()
        Else
            Me.Hide()
        End If
    End Sub

    Private Sub MenuItemExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemExit.Click
        ' The handler is called directly because FormClosing cancels a user's close. Nothing is
        ' passed for e because the handler never reads it.
        Form1_FormClosed(sender, Nothing)
    End Sub

    Private Sub MenuItemMonitor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemMonitor.Click
        Me.Show()
    End Sub

    ''' <summary>
    ''' Runs once, because the timer is disabled first. The form is then hidden and made fully
    ''' opaque, so later Show calls display it normally. If Defence.data_demo returns False, the
    ''' same code as the listener's NotRegistered event runs, showing the message and a Registration
    ''' form.
    ''' </summary>
    Private Sub StartTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartTimer.Tick
        StartTimer.Enabled = False
        Me.Hide()
        Me.Opacity = 1
        If Not Defence.data_demo() Then
            _ServiceListener_NotRegistered()
        End If


    End Sub


    ''' <summary>
    ''' Brings an open Registration form to the front instead of opening a second one; a new form is
    ''' shown only when none is found.
    ''' </summary>
    Private Sub mnuRegistration_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRegistration.Click
        For Each frmOpen In Application.OpenForms()
            If TypeOf (frmOpen) Is Registration Then
                DirectCast(frmOpen, Registration).Activate()
                Exit Sub
            End If
        Next
        Dim frm = New Registration
        frm.Show()
    End Sub

    ''' <summary>
    ''' Same single-window rule for the Settings form.
    ''' </summary>
    Private Sub mnuSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSettings.Click
        For Each frmOpen In Application.OpenForms()
            If TypeOf (frmOpen) Is Settings Then
                DirectCast(frmOpen, Settings).Activate()
                Exit Sub
            End If
        Next
        Dim frm = New Settings
        frm.Show()
    End Sub
    Private Sub _ServiceListener_GetRestaurantTablesListOk(ByVal Sender As String, ByVal PartialList As List(Of RestaurantTable)) Handles _ServiceListener.GetRestaurantTablesListOk
        Me.MessageList.Add(My.Resources.CommonTranslator.GetRestaurantTablesListCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.GetRestaurantTablesListValueReturned + " ItemCount = " & PartialList.Count & " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If
    End Sub
    Private Sub _ServiceListener_PostDocumentListOk(ByVal Sender As String, ByVal PartialList As List(Of Document)) Handles _ServiceListener.PostDocumentListOk
        Me.MessageList.Add(My.Resources.CommonTranslator.PostDocumentListCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Me.MessageList.Add(My.Resources.CommonTranslator.PostDocumentListCommandComplete & PartialList.Count & ",  " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If
    End Sub
    ''' <summary>
    ''' Adds up the listDocuments counts across contractors, skipping any whose list is Nothing; for
    ''' three contractors holding 2, Nothing and 5 documents, the logged DocumentCount is 7.
    ''' </summary>
    Private Sub _ServiceListener_GetContractorPartialListOk(ByVal Sender As String, ByVal PartialList As List(Of Contractor)) Handles _ServiceListener.GetContractorPartialListOk
        Me.MessageList.Add(My.Resources.CommonTranslator.GetContractorPartialListCommandReceived + " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        Dim DocumentCount As Integer = 0
        For Each Contractor As Contractor In PartialList
            If Contractor.listDocuments IsNot Nothing Then
                DocumentCount += Contractor.listDocuments.Count
            End If
        Next
        Me.MessageList.Add(My.Resources.CommonTranslator.GetContractorPartialListValueReturned + " ItemCount = " & PartialList.Count & " DocumentCount=" & DocumentCount & " " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now())
        If (Me.MessageList.Count > 0) Then
            Me.ListBox1.SelectedIndex = Me.MessageList.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' Logs the latitude and longitude of a single location; unlike most handlers, it does not move
    ''' the ListBox1 selection.
    ''' </summary>
    Private Sub _ServiceListener_PostLocationOk(ByVal Sender As String, ByVal mLocation As TCUMobileLocation) Handles _ServiceListener.PostLocationOk
        Me.MessageList.Add("Location Changed " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now + " " & mLocation.Latitude & ", " & mLocation.Longitude)
    End Sub

    ''' <summary>
    ''' Logs nothing for a Nothing or empty list. Otherwise it logs the count and the AgentId of the
    ''' first location only, marked received or refused according to isInWorkingPeriod.
    ''' </summary>
    Private Sub _ServiceListener_PostLocationListOk(ByVal Sender As String, ByVal mLocations As List(Of TCUMobileLocation), ByVal isInWorkingPeriod As Boolean) Handles _ServiceListener.PostLocationListOk
        If mLocations IsNot Nothing AndAlso mLocations.Count > 0 Then
            If (isInWorkingPeriod) Then
                Me.MessageList.Add("Locations received " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now + " Count=" & mLocations.Count & " Agent Id=" & mLocations.Item(0).AgentId)
            Else
                Me.MessageList.Add("Locations refused  " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now + " Count=" & mLocations.Count & " Agent Id=" & mLocations.Item(0).AgentId & ". Working period is off!")
            End If
        End If
    End Sub


    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub


    ''' <summary>
    ''' Copies the selected log line as text; with nothing selected it does nothing.
    ''' </summary>
    Private Sub mnuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        If ListBox1.SelectedItem IsNot Nothing Then Clipboard.SetText(ListBox1.SelectedItem.ToString())
    End Sub

    Private Sub ContextMenuList_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuList.Opening
    End Sub

    ''' <summary>
    ''' Logs one line with Count=1 for a document that is not Nothing; a Nothing document is not
    ''' logged.
    ''' </summary>
    Private Sub _ServiceListener_PostHtmlPrintDocumentOk(ByVal Sender As String, ByVal htmlDocument As HtmlPrintDocument) Handles _ServiceListener.PostHtmlPrintDocumentOk
        If htmlDocument IsNot Nothing Then
            Me.MessageList.Add("Html Document for printing was sent " + My.Resources.CommonTranslator.CommandTime + " " + System.DateTime.Now + " Count=1")
        End If
    End Sub
End Class

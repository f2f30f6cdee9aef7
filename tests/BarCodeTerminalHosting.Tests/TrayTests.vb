Imports System.IO
Imports BarCodeTerminalHosting

''' <summary>
''' Jobs 1 to 6: the tray program, its windows and its trial.
''' </summary>
<TestFixture>
Public Class TrayTests
    Private Program As Form1

    <SetUp>
    Public Sub SetUp()
        Program = Harness.Fresh()
    End Sub

    <Test>
    Public Sub StartOpensTheHostsAndTheTrayMenuAndStaysHidden()
        ' One start opens all three hosts. Inventory answers 0 with no exchange file yet, TCU
        ' reads the database's two units, and the conversion host answers too.
        Assert.That(Harness.GetJson(Of Integer)("/InventoryList/Count"), [Is].EqualTo(0))
        Assert.That(Harness.GetJson(Of Integer)("/TCU/UOMCount"), [Is].EqualTo(2))
        Assert.That(Harness.GetJson(Of Boolean)("/TcuConversion/IsBaseClear"), [Is].False)
        Assert.That(Program.NotifyIcon1.Visible, [Is].True)
        ' The tray menu's items in their display order.
        Assert.That(Program.NotifyIcon1.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(item) item.Text),
                    [Is].EqualTo({"Registration", "Monitor", "Settings", "Exit"}))
        ' The form hides itself after start, and Pump gives it up to 10 to do so.
        Harness.Pump(Function() Not Program.Visible, 10)
    End Sub

    <Test>
    Public Sub EachCallAddsItsLinesToTheMonitorAndCopyTakesTheSelectedLine()
        ' With the inventory file in the exchange folder, the count becomes 3.
        Harness.CopyData("InventoryListToTCD.xml", Harness.Exchange)
        ' The Monitor item shows the form that was hidden at start.
        Program.MenuItemMonitor.PerformClick()
        Assert.That(Program.Visible, [Is].True)
        Assert.That(Harness.GetJson(Of Integer)("/InventoryList/Count"), [Is].EqualTo(3))
        ' Each call writes the received command first and its result after.
        Assert.That(Program.MessageList(0), [Does].StartWith("Count command received"))
        Assert.That(Program.MessageList(1), [Does].StartWith("Count returned = 3"))
        ' The list selects the newest line as it is added.
        Assert.That(Program.ListBox1.SelectedIndex, [Is].EqualTo(1))
        Program.ListBox1.SelectedIndex = 0
        Program.mnuCopy.PerformClick()
        Assert.That(Clipboard.GetText(), [Is].EqualTo(Program.MessageList(0)))
        ' Close only hides the form, and the same instance is used below.
        Program.Close()
        Assert.That(Program.Visible, [Is].False)
        ' A log off or shutdown is not cancelled; a close from Application.Exit is.
        Dim onFormClosing = GetType(Form).GetMethod("OnFormClosing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim shutdown As New FormClosingEventArgs(CloseReason.WindowsShutDown, False)
        onFormClosing.Invoke(Program, {shutdown})
        Assert.That(shutdown.Cancel, [Is].False)
        Dim exitCall As New FormClosingEventArgs(CloseReason.ApplicationExitCall, False)
        onFormClosing.Invoke(Program, {exitCall})
        Assert.That(exitCall.Cancel, [Is].True)
    End Sub

    <Test>
    Public Sub TheMonitorKeepsTheLast1024Lines()
        For i = 1 To 1030
            Program.MessageList.Add("line " & i)
        Next
        Assert.That(Program.MessageList.Count, [Is].EqualTo(1024))
        Assert.That(Program.MessageList(0), [Is].EqualTo("line 7"))
    End Sub

    <Test>
    Public Sub RegistrationShowsTheKeyAndRefusesEmptyNamesAndAWrongKey()
        Dim form As New Registration()
        form.Show()
        ' The key shown is digits followed by -1.
        Assert.That(form.txtRegKey.Text, [Does].Match("^\d+-1$"))
        form.btnCopy.PerformClick()
        Assert.That(Clipboard.GetText(), [Is].EqualTo(form.txtRegKey.Text))
        Clipboard.SetText("12345")
        form.btnPaste.PerformClick()
        Assert.That(form.txtAnswerKey.Text, [Is].EqualTo("12345"))
        ' The checks run in order and stop at the first failure: first name, then last name, then
        ' the answer key, each showing one message box.
        Assert.That(Harness.AnswerMessageBoxes(Sub() form.btnRegister.PerformClick()), [Is].EqualTo({"Enter the first name."}))
        form.RegFirstName.Text = "Ann"
        Assert.That(Harness.AnswerMessageBoxes(Sub() form.btnRegister.PerformClick()), [Is].EqualTo({"Enter the last name."}))
        form.RegLastName.Text = "Lee"
        Assert.That(Harness.AnswerMessageBoxes(Sub() form.btnRegister.PerformClick()),
                    [Is].EqualTo({"The answer key is wrong. The program is not registered."}))
        ' A refused key saves nothing and leaves the form open.
        Assert.That(Harness.Settings.RegFirstName, [Is].Empty)
        Assert.That(form.Visible, [Is].True)
        form.Close()
    End Sub

    <Test>
    Public Sub SettingsSavesWhatTheProgramReadsAndOpensOnce()
        ' Makes sure the Run key exists under the current user before autorun is saved.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run").Close()
        Program.mnuSettings.PerformClick()
        ' A second click does not open a second window, so exactly one Settings form is open.
        Program.mnuSettings.PerformClick()
        Dim form = Application.OpenForms.OfType(Of Settings)().Single()
        Assert.That(form.nudPort.Value, [Is].EqualTo(Harness.Port))
        ' A second exchange folder with only the units file, plus a copy of the database, so the
        ' saved settings can be seen taking effect.
        Dim otherFolder = Path.Combine(Harness.Work, "other") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(otherFolder)
        Harness.CopyData("izmer_0.xml", otherFolder)
        Dim otherDatabase = Path.Combine(Harness.Work, "other.db")
        File.Copy(Harness.Database, otherDatabase)
        form.txtTCUPathToExchange.Text = otherFolder
        ' Index 1 is TCUConnectionType 1, which reads from the exchange files.
        form.cmbTCUConnectionType.SelectedIndex = 1
        ' Times are saved as fractions of a day: 8 hours is 8/24 and 18.5 hours is 18.5/24, as
        ' checked below.
        form.dtpGpsStartTime.Value = Date.Today.AddHours(8)
        form.dtpGpsEndTime.Value = Date.Today.AddHours(18.5)
        form.txtAdminLogin.Text = "admin"
        form.txtAdminPassword.Text = "secret"
        form.chkAutoRun.Checked = True
        ' The Data Link Properties dialog is answered by pointing its connection string at the
        ' copy and pressing its accept button, and other dialogs are left alone. The returned text
        ' is what the form must then show.
        Dim edited = Harness.AnswerDialogs(Sub() form.btnConnection.PerformClick(),
                                           Function(dialog)
                                               If dialog.Text <> "Data Link Properties" Then Return Nothing
                                               Dim text = dialog.Controls("txtConnectionString")
                                               text.Text = text.Text.Replace(Harness.Database, otherDatabase)
                                               dialog.AcceptButton.PerformClick()
                                               Return text.Text
                                           End Function)
        Assert.That(edited, [Has].Count.EqualTo(1))
        Assert.That(form.txtTCUConnectionString.Text, [Is].EqualTo(edited(0)))
        form.btnSave.PerformClick()

        Assert.That(Harness.Settings.TCUConnectionString, [Does].EndWith(otherDatabase))
        Assert.That(Harness.Settings.GpsStartTime, [Is].EqualTo(8 / 24).Within(0.000001))
        Assert.That(Harness.Settings.GpsEndTime, [Is].EqualTo(18.5 / 24).Within(0.000001))
        Assert.That(Harness.Settings.AdminLogin, [Is].EqualTo("admin"))
        Assert.That(GetAutoRun(), [Is].True)
        ' After Save the units come from the other folder's file, piece and box, so the new
        ' settings act without a restart.
        Dim units = Harness.GetJson(Of List(Of UOM))("/TCU/GetUOMPartialList?StartIndex=0&ItemCount=10")
        Assert.That(units.Select(Function(unit) unit.Name), [Is].EqualTo({"piece", "box"}))

        ' A new Settings form reads the autorun state back, and unchecking it and saving removes
        ' it.
        form = New Settings()
        form.Show()
        Assert.That(form.chkAutoRun.Checked, [Is].True)
        form.chkAutoRun.Checked = False
        form.btnSave.PerformClick()
        Assert.That(GetAutoRun(), [Is].False)
    End Sub

    <Test>
    Public Sub AnExpiredTrialRefusesSaveAndOpensRegistration()
        Harness.CopyData("InventoryListToTCD.xml", Harness.Exchange)
        ' An item is posted so that Save has something to write.
        Harness.PostJson("/InventoryList/PostItem", "{'Item':{'BarCode':'1','Quantity':2}}")
        Harness.Settings.DateEndPeriod = Date.Today.AddDays(-1)
        ' Save with the trial over shows the expiry message and writes no outgoing file. It also
        ' marks the period expired and opens Registration.
        Dim texts = Harness.AnswerMessageBoxes(Sub() Harness.Send("GET", "/InventoryList/Save"))
        Assert.That(texts, [Is].EqualTo({"The trial period has expired. Please register the program."}))
        Assert.That(File.Exists(Path.Combine(Harness.Exchange, "InventoryListFromTCD.xml")), [Is].False)
        Assert.That(Harness.Settings.PeriodExpired, [Is].True)
        Dim registration = Application.OpenForms.OfType(Of Registration)().Single()
        registration.Close()
    End Sub

    <Test>
    Public Sub AStartAfterTheTrialOpensRegistrationByItself()
        Harness.Settings.DateEndPeriod = Date.Today.AddDays(-1)
        ' The program's listener is kept aside while a new ExchangeListener is handed to the
        ' second Form1. Finally puts the first one back even if an assertion fails.
        Dim programListener = PublicVariables.ServiceListener
        PublicVariables.ServiceListener = New ExchangeListener()
        Try
            Using started As New Form1()
                ' The start itself shows the message and opens Registration, with no call made.
                Dim texts = Harness.AnswerMessageBoxes(Sub() Harness.Pump(Function() Application.OpenForms.OfType(Of Registration)().Any(), 10))
                Assert.That(texts, [Is].EqualTo({"The trial period has expired. Please register the program."}))
            End Using
        Finally
            PublicVariables.ServiceListener = programListener
        End Try
        ' The Registration opened by that start is closed after the listener is restored.
        Application.OpenForms.OfType(Of Registration)().Single().Close()
    End Sub

    <Test>
    Public Sub ExitClosesTheHostsAndEndsAndTheTrialRunsFromTheFirstStart()
        ' ExitDriver runs in its own mono process with HOME set to a folder under Work, so both
        ' runs share that home and stay apart from this test process.
        Dim info As New ProcessStartInfo("mono", """" & GetType(ExitDriver).Assembly.Location & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("HOME") = Path.Combine(Harness.Work, "home")
        ' The first run is expected to print a fixed early date and the second a date 30 days from
        ' today, so the trial end is set by the first start.
        For Each found In {"1980-01-01", Date.Today.AddDays(30).ToString("yyyy-MM-dd")}
            Dim driver = Process.Start(info)
            Assert.That(driver.WaitForExit(60000), [Is].True)
            ' Lines end in LF, and "up" follows the date on each run.
            Assert.That(driver.StandardOutput.ReadToEnd(), [Is].EqualTo(found & vbLf & "up" & vbLf))
            ' Exit code 0 shows the driver ended normally after Exit.
            Assert.That(driver.ExitCode, [Is].EqualTo(0))
        Next
    End Sub
End Class

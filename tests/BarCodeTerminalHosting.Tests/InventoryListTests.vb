Imports System.IO
Imports BarCodeTerminalHosting

''' <summary>
''' Jobs 7 to 10: the barcode terminal's inventory on the XML files of the exchange folder.
''' </summary>
<TestFixture>
Public Class InventoryListTests
    ''' <summary>
    ''' The shared Form1 that Fresh returns; tests read its MessageList, which Fresh clears before
    ''' each test.
    ''' </summary>
    Private Program As Form1

    <SetUp>
    Public Sub SetUp()
        Program = Harness.Fresh()
        ' The fixture list has three rows. Counting from zero, they are Cola 0.5, Rye bread and
        ' Milk.
        Harness.CopyData("InventoryListToTCD.xml", Harness.Exchange)
    End Sub

    <Test>
    Public Sub TheTerminalReadsTheItemsOfTheList()
        ' GetItem counts from zero, so 1 is Rye bread. A partial list from index 1 asking for 5
        ' items gets only the 2 rows that exist.
        Assert.That(Harness.GetJson(Of Integer)("/InventoryList/Count"), [Is].EqualTo(3))
        Dim item = Harness.GetJson(Of InventoryItem)("/InventoryList/GetItem/1")
        Assert.That({item.BarCode, item.Description, item.Quantity, item.Price}, [Is].EqualTo({"4820000000028", "Rye bread", 3.5, 1.2}))
        Dim items = Harness.GetJson(Of List(Of InventoryItem))("/InventoryList/GetPartialList?StartIndex=1&ItemCount=5")
        Assert.That(items.Select(Function(i) i.Description), [Is].EqualTo({"Rye bread", "Milk"}))
    End Sub

    <Test>
    Public Sub ReadsOutsideTheListAnswerNothing()
        ' Index 3 equals the count, so it is past the end and the answer is the JSON literal null.
        ' A partial list starting there is empty.
        Assert.That(Harness.Send("GET", "/InventoryList/GetItem/3").Text, [Is].EqualTo("null"))
        Assert.That(Harness.GetJson(Of List(Of InventoryItem))("/InventoryList/GetPartialList?StartIndex=3&ItemCount=5"), [Is].Empty)
        Assert.That(Harness.Send("GET", "/InventoryList/GetItem/-1").Text, [Is].EqualTo("null"))
        ' A negative index also answers null and leaves a monitor line starting "Source =
        ' GetItem". GetItem/0 still works afterwards.
        Assert.That(Program.MessageList.Any(Function(line) line.StartsWith("Source = GetItem")), [Is].True)
        Assert.That(Harness.GetJson(Of InventoryItem)("/InventoryList/GetItem/0").Description, [Is].EqualTo("Cola 0.5"))
    End Sub

    <Test>
    Public Sub WithoutTheFileTheCountIsZeroAndTheMonitorSaysWhy()
        ' Without the file the count is 0 and the monitor names the file. Once the file is copied
        ' back, the next read finds all three rows again.
        File.Delete(Path.Combine(Harness.Exchange, "InventoryListToTCD.xml"))
        Assert.That(Harness.GetJson(Of Integer)("/InventoryList/Count"), [Is].EqualTo(0))
        Assert.That(Program.MessageList.Any(Function(line) line.Contains("InventoryListToTCD.xml")), [Is].True)
        Harness.CopyData("InventoryListToTCD.xml", Harness.Exchange)
        Assert.That(Harness.GetJson(Of List(Of InventoryItem))("/InventoryList/GetPartialList?StartIndex=0&ItemCount=5"), [Has].Count.EqualTo(3))
    End Sub

    <Test>
    Public Sub TheCountedItemsAreSavedInTheFormatOfTheList()
        ' The partial-list row carries no Description; the saved file gets "Goods Item 999" for
        ' it.
        Harness.PostJson("/InventoryList/PostItem", "{'Item':{'BarCode':'4820000000011','Description':'Cola 0.5','Quantity':11,'Price':2.5}}")
        Harness.PostJson("/InventoryList/PostPartialList", "{'PartialList':[{'BarCode':'999','Quantity':1.5,'Price':4}]}")
        Assert.That(Harness.GetJson(Of Boolean)("/InventoryList/SaveNoCash?RandomTime=1"), [Is].True)

        Dim saved = Path.Combine(Harness.Exchange, "InventoryListFromTCD.xml")
        Dim source = Path.Combine(Harness.Exchange, "InventoryListToTCD.xml")
        ' Compares the text of every AttributeType element of that namespace, in document order,
        ' so the saved file must declare the same columns as the list it came from.
        Dim schema = Function(file As String) String.Join("", XDocument.Load(file).Descendants("{uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882}AttributeType"))
        Assert.That(schema(saved), [Is].EqualTo(schema(source)))
        Dim rows = PublicVariables.OpenXMLRecordset(saved)
        Dim read As New List(Of Object())
        Do Until rows.EOF
            read.Add({rows.Fields("BarCode").Value, rows.Fields("Description").Value, rows.Fields("Quantity").Value, rows.Fields("Price").Value})
            rows.MoveNext()
        Loop
        ' The types must match too: Quantity reads back as Double (11.0) and Price as Decimal
        ' (2.5D).
        Assert.That(read, [Is].EqualTo({New Object() {"4820000000011", "Cola 0.5", 11.0, 2.5D}, New Object() {"999", "Goods Item 999", 1.5, 4D}}))
        Assert.That(Harness.GetJson(Of Boolean)("/InventoryList/Save"), [Is].False)
    End Sub

    <Test>
    Public Sub ABodyThatCannotBeReadIsRefusedAndTheNextPostIsTaken()
        ' The body lacks the Item wrapper, so it cannot be read. The reply is 500, with a message
        ' naming the missing 'Item' member.
        Dim refused = Harness.PostJson("/InventoryList/PostItem", "{'BarCode':'4820000000011'}")
        Assert.That(refused.Status, [Is].EqualTo(500))
        Assert.That(Harness.FromJson(Of String)(refused.Text), Does.Contain("'Item'"))
        Assert.That(Harness.PostJson("/InventoryList/PostPartialList", "{'PartialList':[{'BarCode':'999','Quantity':1.5,'Price':4}]}").Status, [Is].EqualTo(200))
        ' Fresh set RstToSave to Nothing, so one record means the refused body added none and the
        ' next post was taken.
        Assert.That(PublicVariables.RstToSave.RecordCount, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub TheScannerTypesTheBarcodeAndEnterIntoTheActiveWindow()
        ' xdotool focuses the window and waits for the focus (--sync), so the keys typed after the
        ' scanner post land in RegFirstName. Pump then waits up to 10 seconds for exactly one
        ' Enter.
        Dim form As New Registration()
        Dim entered = 0
        AddHandler form.RegFirstName.KeyDown, Sub(sender, e) If e.KeyCode = Keys.Enter Then entered += 1
        form.Show()
        Process.Start("xdotool", "windowfocus --sync " & form.Handle.ToInt64()).WaitForExit()
        form.RegFirstName.Focus()
        Harness.PostJson("/InventoryList/PostBarCodeScanner", "{'Item':{'BarCode':'4820000000011'}}")
        Harness.Pump(Function() entered = 1, 10)
        Assert.That(form.RegFirstName.Text, [Is].EqualTo("4820000000011"))
        form.Close()
    End Sub

    <Test>
    Public Sub TestConnectionAnswersThisHostsAddressPortAndName()
        ' Port comes back as text equal to Harness.Port, DNSName is this machine's host name, and
        ' Address must parse as an IP address.
        Dim connection = Harness.GetJson(Of ConnectionParameters)("/TestConnection?Address=x")
        Assert.That(connection.Port, [Is].EqualTo(CStr(Harness.Port)))
        Assert.That(connection.DNSName, [Is].EqualTo(Net.Dns.GetHostName()))
        Assert.That(Net.IPAddress.TryParse(connection.Address, Nothing), [Is].True)
    End Sub
End Class

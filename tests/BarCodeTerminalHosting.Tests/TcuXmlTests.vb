Imports BarCodeTerminalHosting

''' <summary>
''' Jobs 11 to 15 with TCUConnectionType 1: the lists come from the XML files of the agents'
''' exchange folder; the counts still build their SQL on the database.
''' </summary>
<TestFixture>
Public Class TcuXmlTests

    <SetUp>
    Public Sub SetUp()
        ' The returned program is not kept, since these tests go only through HTTP and the
        ' harness.
        Harness.Fresh()
        ' TCUConnectionType 1 makes the lists read the exchange-folder files copied next. Their
        ' names end in agent number 10, apart from izmer_0 for the units, whose calls take no
        ' agent.
        Harness.Settings.TCUConnectionType = 1
        For Each name In {"izmer_0.xml", "kat_10.xml", "tovar_10.xml", "cli_group_10.xml", "contractor_10.xml", "delive_point_10.xml", "nakl_vzr_10.xml"}
            Harness.CopyData(name, Harness.TcuExchange)
        Next
    End Sub

    <Test>
    Public Sub UnitsComeFromTheFile()
        ' The units file holds piece and box with Ids 5 and 6, not the database's units, which
        ' shows the list comes from the file.
        Assert.That(Harness.GetJson(Of Integer)("/TCU/UOMCount"), [Is].EqualTo(2))
        Dim units = Harness.GetJson(Of List(Of UOM))("/TCU/GetUOMPartialList?StartIndex=0&ItemCount=10")
        Assert.That(units.Select(Function(unit) unit.Id & " " & unit.Name), [Is].EqualTo({"5 piece", "6 box"}))
    End Sub

    <Test>
    Public Sub CategoriesComeFromTheAgentsFile()
        Assert.That(Harness.GetJson(Of Integer)("/TCU/GoodsCategoryCount?AgentId=10"), [Is].EqualTo(2))
        Dim categories = Harness.GetJson(Of List(Of GoodsCategory))("/TCU/GetGoodsCategoryPartialList?AgentId=10&StartIndex=0&ItemCount=10")
        ' Pastry has no path in the file and comes with an empty FullPath after its name.
        Assert.That(categories.Select(Function(category) category.Name & " " & category.FullPath), [Is].EqualTo({"Juices Drinks/Juices", "Pastry "}))
    End Sub

    <Test>
    Public Sub CategoryPicturesComeFromTheAgentsFileResized()
        Harness.Execute("update kat set kat_image = @p0 where kat_number = 1", Harness.Picture(40, 20))
        ' Writes the kat table, with the picture just set, as an ADO XML recordset named for agent
        ' 33, so that agent's category list finds the picture in a file.
        PublicVariables.OpenRecordset("select * from kat", PublicVariables.OpenTCUConnection()).Save(Harness.TcuExchange & "kat_33.xml", ADODB.PersistFormatEnum.adPersistXML)
        Dim categories = Harness.GetJson(Of List(Of GoodsCategory))("/TCU/GetGoodsCategoriesFullList?AgentId=33&ImageWidth=10&ImageHeight=10")
        ' 40 by 20 fitted into 10 by 10 keeps its proportions, giving 10 by 5.
        Assert.That(Harness.PictureSize(categories(0).Image1), [Is].EqualTo(New Drawing.Size(10, 5)))
    End Sub

    <Test>
    Public Sub GoodsComeFromTheAgentsFile()
        Assert.That(Harness.GetJson(Of Integer)("/TCU/GoodCount?AgentId=10&onlyExists=false"), [Is].EqualTo(2))
        ' StartIndex 1 skips the first of the two goods. Croissant has a fractional stock of 4.5
        ' and no barcodes in the file.
        Dim goods = Harness.GetJson(Of List(Of Good))("/TCU/GetGoodPartialList?AgentId=10&StartIndex=1&ItemCount=10&onlyExists=false")
        Assert.That(goods.Select(Function(good) good.Name & " " & good.Quantity & " " & good.Price1 & " " & good.listBarcodes.Count), [Is].EqualTo({"Croissant 4.5 0.8 0"}))
    End Sub

    <Test>
    Public Sub ContractorGroupsComeFromTheAgentsFile()
        Assert.That(Harness.GetJson(Of Integer)("/TCU/ContractorGroupCount?AgentId=10"), [Is].EqualTo(1))
        Dim groups = Harness.GetJson(Of List(Of ContractorGroup))("/TCU/GetContractorGroupPartialList?AgentId=10&StartIndex=0&ItemCount=10")
        Assert.That(groups.Select(Function(group) group.Id & " " & group.Name), [Is].EqualTo({"9 Kiosks"}))
    End Sub

    <Test>
    Public Sub ContractorsComeFromTheAgentsFilesWithTheirPointsAndDocuments()
        Assert.That(Harness.GetJson(Of Integer)("/TCU/ContractorCount?AgentId=10"), [Is].EqualTo(2))
        Dim contractors = Harness.GetJson(Of List(Of Contractor))("/TCU/GetContractorPartialList?AgentId=10&StartIndex=0&ItemCount=10&DocumentPeriod=30&SettlementsByAgent=false")
        ' Kiosk K has a negative Saldo of -3.5 with the pending-payment limit set, and Kiosk L has
        ' neither.
        Assert.That(contractors.Select(Function(contractor) contractor.Name & " " & contractor.Saldo & " " & contractor.IsPendingPaymentLimitationSet), [Is].EqualTo({"Kiosk K -3.5 True", "Kiosk L 0 False"}))
        Assert.That(contractors.Select(Function(contractor) contractor.listDeliveryPoints.Single().Name), [Is].EqualTo({"Park 1, gate", "Lake 2"}))
        Dim order = contractors(0).listDocuments.Single()
        ' Both dates come back as yyyy-MM-dd HH:mm:ss text.
        Assert.That({order.DocumentNumber, order.DocumentType, order.Amount, order.AmountPaid, order.DateOfApprove, order.DateOfCreate},
                    [Is].EqualTo({"K-1", 4, 33, 30, "2026-11-20 00:00:00", "2026-11-19 00:00:00"}))
        ' The second contractor's only document is of type 8.
        Assert.That(contractors(1).listDocuments.Single().DocumentType, [Is].EqualTo(8))
        ' Index 2 equals the number of contractors, so the page is empty.
        Assert.That(Harness.GetJson(Of List(Of Contractor))("/TCU/GetContractorPartialList?AgentId=10&StartIndex=2&ItemCount=10&DocumentPeriod=30&SettlementsByAgent=false"), [Is].Empty)
    End Sub
End Class

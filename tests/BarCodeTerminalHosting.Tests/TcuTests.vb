Imports System.IO
Imports System.Text.RegularExpressions
Imports BarCodeTerminalHosting

''' <summary>
''' Jobs 11 to 21: mobile agents and restaurant tablets on the accounting database.
''' </summary>
<TestFixture>
Public Class TcuTests
    ''' <summary>
    ''' The tray form that Harness.Fresh returns for each test; the service calls are expected to
    ''' add lines to its MessageList.
    ''' </summary>
    Private Program As Form1
    ''' <summary>
    ''' Yesterday at midnight, since Date.Today has no time part. It is formatted with the invariant
    ''' culture so it reads yyyy-MM-dd 00:00:00 on any machine, then escaped for a query string,
    ''' where the space becomes %20 and each colon %3A.
    ''' </summary>
    Private Shared ReadOnly Yesterday As String = Uri.EscapeDataString(Date.Today.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))

    ''' <summary>
    ''' Every test starts from Harness.Fresh, and the numbers below rely on the same starting rows
    ''' each time, such as the three nakl documents.
    ''' </summary>
    <SetUp>
    Public Sub SetUp()
        Program = Harness.Fresh()
    End Sub

    <Test>
    Public Sub UnitsAreCountedAndListedFromTheStartIndex()
        ' StartIndex is zero-based. With two units, index 1 returns only the second one, and index
        ' 2, equal to the count, returns an empty list rather than an error.
        Assert.That(Harness.GetJson(Of Integer)("/TCU/UOMCount"), [Is].EqualTo(2))
        Dim units = Harness.GetJson(Of List(Of UOM))("/TCU/GetUOMPartialList?StartIndex=1&ItemCount=5")
        Assert.That(units.Select(Function(unit) unit.Id & " " & unit.Name), [Is].EqualTo({"2 kg"}))
        Assert.That(Harness.GetJson(Of List(Of UOM))("/TCU/GetUOMPartialList?StartIndex=2&ItemCount=5"), [Is].Empty)
        Assert.That(Program.MessageList.Last(), [Does].StartWith("Units returned: ItemCount = 1"))
        ' No database handle is expected to stay open once the calls have answered.
        Assert.That(Harness.DatabaseHandles(), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub CategoriesComeWithTheirPicturesResized()
        ' Category 1 gets a 40 by 20 picture as bytes bound to @p0, and category 2 keeps none.
        Harness.Execute("update kat set kat_image = @p0 where kat_number = 1", Harness.Picture(40, 20))
        Assert.That(Harness.GetJson(Of Integer)("/TCU/GoodsCategoryCount?AgentId=10"), [Is].EqualTo(2))
        Dim page = Harness.GetJson(Of List(Of GoodsCategory))("/TCU/GetGoodsCategoryPartialList?AgentId=10&StartIndex=1&ItemCount=5")
        Assert.That(page.Select(Function(category) category.Name & " " & category.FullPath), [Is].EqualTo({"Bread Food/Bread"}))
        Dim all = Harness.GetJson(Of List(Of GoodsCategory))("/TCU/GetGoodsCategoriesFullList?AgentId=10&ImageWidth=10&ImageHeight=10")
        ' The picture is fitted into the 10 by 10 box with its proportions kept: the scale is the
        ' smaller of 10/40 and 10/20, which is 0.25, giving 10 by 5. Category 2 has no image and
        ' comes back with Image1 null.
        Assert.That(Harness.PictureSize(all(0).Image1), [Is].EqualTo(New Drawing.Size(10, 5)))
        Assert.That(all(1).Image1, [Is].Null)
    End Sub

    <Test>
    Public Sub AnAgentOfSelectedCategoriesSeesOnlyThoseAndTheirGoods()
        ' Agent 12 is limited to chosen categories, so it counts one where agent 10 counts two,
        ' and its category list and goods follow the same limit.
        Assert.That(Harness.GetJson(Of Integer)("/TCU/GoodsCategoryCount?AgentId=12"), [Is].EqualTo(1))
        Dim categories = Harness.GetJson(Of List(Of GoodsCategory))("/TCU/GetGoodsCategoriesFullList?AgentId=12&ImageWidth=0&ImageHeight=0")
        Assert.That(categories.Select(Function(category) category.Name), [Is].EqualTo({"Drinks"}))
        ' StartIndex 0 with ItemCount 0 returns the whole list, and for this agent that is only
        ' Cola and Milk.
        Dim goods = Harness.GetJson(Of List(Of Good))("/TCU/GetGoodPartialList?AgentId=12&StartIndex=0&ItemCount=0&onlyExists=false")
        Assert.That(goods.Select(Function(good) good.Name), [Is].EqualTo({"Cola", "Milk"}))
    End Sub

    <Test>
    Public Sub GoodsComeWithTheAgentsStockBarcodesAndPictures()
        ' Goods pictures are read through a file path stored in tov_picture, while category
        ' pictures sit as bytes in kat_image.
        Dim picture = Path.Combine(Harness.Work, "cola.jpg")
        File.WriteAllBytes(picture, Harness.Picture(600, 300))
        Harness.Execute("update tovar set tov_picture = @p0 where tovar_number = 1", picture)
        ' A GIF's pixel format is indexed; at the height asked for it is only cropped.
        Dim gif = Path.Combine(Harness.Work, "bread.gif")
        File.WriteAllBytes(gif, Harness.Picture(300, 192, Drawing.Imaging.ImageFormat.Gif))
        Harness.Execute("update tovar set tov_picture = @p0 where tovar_number = 2", gif)
        ' onlyExists=true drops goods without stock. Milk has quantity 0 for this agent, so the
        ' count goes from 3 to 2.
        Assert.That(Harness.GetJson(Of Integer)("/TCU/GoodCount?AgentId=10&onlyExists=false"), [Is].EqualTo(3))
        Assert.That(Harness.GetJson(Of Integer)("/TCU/GoodCount?AgentId=10&onlyExists=true"), [Is].EqualTo(2))
        ' ItemCount 0 returns every good in the order Cola, Rye bread, Milk, and the paging below
        ' relies on that order.
        Dim goods = Harness.GetJson(Of List(Of Good))("/TCU/GetGoodPartialList?AgentId=10&StartIndex=0&ItemCount=0&onlyExists=false")
        Assert.That(goods.Select(Function(good) good.Name & " " & good.Quantity & " " & good.Price1), [Is].EqualTo({"Cola 100 2.5", "Rye bread 50 1.2", "Milk 0 0.95"}))
        ' Barcodes come as a nested list per good, and Rye bread has exactly one.
        Assert.That(goods(1).listBarcodes.Select(Function(code) code.Name), [Is].EqualTo({"4820000000028"}))
        ' No ImageWidth or ImageHeight is given, yet the 600 by 300 JPEG and the 300 by 192 GIF
        ' are both expected back at 256 by 192.
        Assert.That(Harness.PictureSize(goods(0).Image1), [Is].EqualTo(New Drawing.Size(256, 192)))
        Assert.That(Harness.PictureSize(goods(1).Image1), [Is].EqualTo(New Drawing.Size(256, 192)))
        ' This pages over the same order: index 2 is the third good, Milk, and index 3, equal to
        ' the count, is empty.
        Dim page = Harness.GetJson(Of List(Of Good))("/TCU/GetGoodPartialList?AgentId=10&StartIndex=2&ItemCount=5&onlyExists=false")
        Assert.That(page.Select(Function(good) good.Name), [Is].EqualTo({"Milk"}))
        Assert.That(Harness.GetJson(Of List(Of Good))("/TCU/GetGoodPartialList?AgentId=10&StartIndex=3&ItemCount=5&onlyExists=false"), [Is].Empty)
        Assert.That(Harness.DatabaseHandles(), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub GoodsOnTimeAreThoseChangedSince()
        ' Of the three goods, only Cola is counted and listed as changed since yesterday midnight,
        ' and the count and the list must agree.
        Assert.That(Harness.GetJson(Of Integer)("/TCU/GoodCountOnTime?AgentId=10&onlyExists=false&OnTime=" & Yesterday), [Is].EqualTo(1))
        Dim goods = Harness.GetJson(Of List(Of Good))("/TCU/GetGoodPartialListOnTime?AgentId=10&StartIndex=0&ItemCount=10&onlyExists=false&OnTime=" & Yesterday)
        Assert.That(goods.Select(Function(good) good.Name), [Is].EqualTo({"Cola"}))
    End Sub

    <Test>
    Public Sub AGoodCountThatFailsAnswersZeroAndTheMonitorSaysWhere()
        ' An empty AgentId makes the count fail, and the service answers 0 instead of an error
        ' status.
        Assert.That(Harness.GetJson(Of Integer)("/TCU/GoodCount?AgentId=&onlyExists=true"), [Is].EqualTo(0))
        Assert.That(Harness.GetJson(Of Integer)("/TCU/GoodCountOnTime?AgentId=&onlyExists=true&OnTime=" & Yesterday), [Is].EqualTo(0))
        ' The prefix "Source = GoodCount" also matches the GoodCountOnTime source, so the two
        ' failed calls give two lines.
        Assert.That(Program.MessageList.Where(Function(line) line.StartsWith("Source = GoodCount")).Count(), [Is].EqualTo(2))
    End Sub

    <Test>
    Public Sub ContractorGroupsAreThoseOfTheAgentsContractors()
        Assert.That(Harness.GetJson(Of Integer)("/TCU/ContractorGroupCount?AgentId=10"), [Is].EqualTo(2))
        ' AgentId 0 has no contractors, so it counts no groups.
        Assert.That(Harness.GetJson(Of Integer)("/TCU/ContractorGroupCount?AgentId=0"), [Is].EqualTo(0))
        ' Only groups of the agent's contractors are listed, here Shops and Cafes with Ids 1 and
        ' 2.
        Dim groups = Harness.GetJson(Of List(Of ContractorGroup))("/TCU/GetContractorGroupPartialList?AgentId=10&StartIndex=0&ItemCount=10")
        Assert.That(groups.Select(Function(group) group.Id & " " & group.Name), [Is].EqualTo({"1 Shops", "2 Cafes"}))
    End Sub

    <Test>
    Public Sub ContractorsComeWithDeliveryPointsAndTheDocumentsOfThePeriod()
        Assert.That(Harness.GetJson(Of Integer)("/TCU/ContractorCount?AgentId=10"), [Is].EqualTo(2))
        Assert.That(Harness.DatabaseHandles(), [Is].EqualTo(0))
        Dim contractors = Harness.GetJson(Of List(Of Contractor))("/TCU/GetContractorPartialList?AgentId=10&StartIndex=0&ItemCount=10&DocumentPeriod=30&SettlementsByAgent=false")
        Assert.That(contractors.Select(Function(contractor) contractor.Name), [Is].EqualTo({"Shop A", "Cafe B"}))
        Dim shop = contractors(0)
        ' Saldo and the debt limit come from the contractor's row, and IsDebtLimitationSet is True
        ' together with a limit of 1000.
        Assert.That({shop.Saldo, shop.DebtLimitationMaxValue, shop.IsDebtLimitationSet}, [Is].EqualTo({120.5, 1000.0, True}))
        Assert.That(shop.listDeliveryPoints.Select(Function(point) point.Name), [Is].EqualTo({"Main street 1", "Main street 1, back door"}))
        Assert.That(shop.listDocuments.Select(Function(document) document.DocumentNumber), [Is].EqualTo({"N1", "N2"}))
        Dim sale = shop.listDocuments(0)
        ' AmountPaid 20 against Amount 25 leaves 5 unpaid. PurchaseAmount 20 is loaded here, while
        ' the OnTime call below with LoadPurchasePrices=false gives 0.
        Assert.That({sale.DocumentType, sale.Amount, sale.AmountPaid, sale.PurchaseAmount, sale.Status}, [Is].EqualTo({1, 25, 20, 20, 1}))
        ' DateOfApprove is text in yyyy-MM-dd HH:mm:ss form, and the sale is dated yesterday at
        ' midnight.
        Assert.That(sale.DateOfApprove, [Is].EqualTo(Date.Today.AddDays(-1).ToString("yyyy-MM-dd 00:00:00")))
        ' The sale's one line, 10 of good 1 at 2.5, gives 25, which is its Amount.
        Assert.That(sale.detail.Select(Function(line) line.GoodId & " " & line.Quantity & " " & line.SalePrice), [Is].EqualTo({"1 10 2.5"}))
        ' With SettlementsByAgent=true only N1 is left of Shop A's two documents, so the flag
        ' narrows the documents by agent. ItemCount 1 keeps only the first contractor.
        Dim byAgent = Harness.GetJson(Of List(Of Contractor))("/TCU/GetContractorPartialList?AgentId=10&StartIndex=0&ItemCount=1&DocumentPeriod=30&SettlementsByAgent=true")
        Assert.That(byAgent.Single().listDocuments.Select(Function(document) document.DocumentNumber), [Is].EqualTo({"N1"}))
        ' A single contractor is fetched by Id. Id 30 is Shop A, the same Id the post test below
        ' changes.
        Dim item = Harness.GetJson(Of Contractor)("/TCU/GetContractorItem?ContractorId=30")
        Assert.That(item.Name & " " & item.Address, [Is].EqualTo("Shop A Main street 1"))
        Assert.That(Harness.DatabaseHandles(), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub ContractorsOnTimeAreThoseChangedSinceWithoutDocumentBodies()
        ' Only Shop A changed since yesterday midnight, so the count of 1 and the list of one
        ' agree.
        Assert.That(Harness.GetJson(Of Integer)("/TCU/ContractorCountOnTime?AgentId=10&OnTime=" & Yesterday), [Is].EqualTo(1))
        ' LoadDocumentBody=false and LoadPurchasePrices=false still list both documents, but with
        ' no detail lines and a PurchaseAmount of 0.
        Dim contractors = Harness.GetJson(Of List(Of Contractor))("/TCU/GetContractorPartialListOnTime?AgentId=10&StartIndex=0&ItemCount=10&DocumentPeriod=30&SettlementsByAgent=false&OnTime=" & Yesterday & "&LoadDocumentBody=false&LoadPurchasePrices=false")
        Assert.That(contractors.Single().Name, [Is].EqualTo("Shop A"))
        Assert.That(contractors.Single().listDocuments.Select(Function(document) document.detail.Count & " " & document.PurchaseAmount), [Is].EqualTo({"0 0", "0 0"}))
    End Sub

    <Test>
    Public Sub AnAgentOnRoutesSeesTheContractorsOfItsRoutes()
        ' Agent 13 works on routes, and its contractors are those of its routes, here Cafe B
        ' alone.
        Dim contractors = Harness.GetJson(Of List(Of Contractor))("/TCU/GetContractorPartialList?AgentId=13&StartIndex=0&ItemCount=10&DocumentPeriod=30&SettlementsByAgent=false")
        Assert.That(contractors.Select(Function(contractor) contractor.Name), [Is].EqualTo({"Cafe B"}))
    End Sub

    <Test>
    Public Sub ANewContractorIsAddedAndAKnownOneChanged()
        ' Id 0 asks for a new contractor, and the full-return reply carries the saved record.
        Dim reply = Harness.PostJson("/TCU/PostContractorWithFullReturn", "{'Contractor':{'Id':0,'Name':'New Shop','ContractorGroupId':2,'Address':'Elm 5','Telephone':'777','IsDebtLimitationSet':true,'DebtLimitationMaxValue':500,'listDeliveryPoints':[{'Id':0,'Name':'Elm 5 gate'}]}}")
        ' The digits after the first "Id": in the reply are taken as the new contractor's
        ' point_number.
        Dim id = CInt(Regex.Match(reply.Text, """Id"":(\d+)").Groups(1).Value)
        ' The contractor lands in point: IsDebtLimitationSet maps to kredit_on,
        ' DebtLimitationMaxValue to kredit, and post is set True.
        Assert.That(Harness.Rows("select name_point, cli_group_number, address, telefon, kredit_on, kredit, post from point where point_number = " & id).Single(),
                    [Is].EqualTo({"New Shop", 2, "Elm 5", "777", True, 500.0, True}))
        ' Its delivery point, sent with Id 0, is written to delive_point under the new
        ' contractor's number.
        Assert.That(Harness.Rows("select delive_address from delive_point where point_number = " & id).Select(Function(row) row(0)), [Is].EqualTo({"Elm 5 gate"}))

        ' A non-zero Id changes contractor 30 and delivery point 1 in place, and the reply carries
        ' just the contractor's Id.
        reply = Harness.PostJson("/TCU/PostContractor", "{'Contractor':{'Id':30,'Name':'Shop A2','ContractorGroupId':1,'listDeliveryPoints':[{'Id':1,'Name':'Main street 1, front'}]}}")
        Assert.That(reply.Text, [Is].EqualTo("{""PostContractorResult"":30}"))
        Assert.That(Harness.Rows("select name_point from point where point_number = 30").Single()(0), [Is].EqualTo("Shop A2"))
        Assert.That(Harness.Rows("select delive_address from delive_point where delive_point_number = 1").Single()(0), [Is].EqualTo("Main street 1, front"))
    End Sub

    <Test>
    Public Sub DocumentsOfTheAgentsAreWrittenIntoNaklAndList()
        ' With this setting the customer order, type 4, is approved on arrival, which shows below
        ' as utv set and nakl_type 18.
        Harness.Settings.AutomaticallyApproveCustomerOrders = True
        Dim reply = Harness.PostJson("/TCU/PostDocumentList", "{'PartialList':[" &
            "{'AgentId':10,'ContractorId':30,'DeliveryPointId':1,'DocumentNumber':'A-1','DocumentType':4,'DateOfApprove':'2026-12-01 10:30:00','Amount':12.5,'detail':[{'GoodId':1,'Quantity':5,'SalePrice':2.5}]}," &
            "{'AgentId':10,'ContractorId':30,'DocumentNumber':'S-1','DocumentType':1,'DateOfApprove':'2026-12-01 11:00:00','Amount':2.4,'detail':[{'GoodId':2,'Quantity':2,'SalePrice':1.2}]}," &
            "{'AgentId':10,'ContractorId':31,'DocumentNumber':'C-1','DocumentType':8,'DateOfApprove':'2026-12-01 12:00:00','Amount':100}]}")
        ' On failure, the reply text becomes the assertion message.
        Assert.That(reply.Status, [Is].EqualTo(200), reply.Text)
        ' nakl_number > 3 skips the three starting documents. date_utv is stored as an OLE
        ' Automation date, hence ToOADate in the expected rows.
        Dim documents = Harness.Rows("select doc_number, nakl_type, utv <> 0, point1_number, point2_number, agent_number, date_utv, sum_rozn, articl_number from nakl where nakl_number > 3 order by nakl_number")
        ' Type 4 becomes nakl_type 18 and, once approved, gets articl_number 3. Sale type 1
        ' becomes 0. Type 8 keeps 8 and takes 50 as point1 where the others take 20.
        Assert.That(documents, [Is].EqualTo({
            New Object() {"A-1", 18, 1L, 20, 30, 10, #12/1/2026 10:30:00 AM#.ToOADate(), 12.5, 3},
            New Object() {"S-1", 0, 0L, 20, 30, 10, #12/1/2026 11:00:00 AM#.ToOADate(), 2.4, 0},
            New Object() {"C-1", 8, 0L, 50, 31, 10, #12/1/2026 12:00:00 PM#.ToOADate(), 100.0, 0}}))
        ' Only the sale moves stock: Rye bread had 50, 2 are sold, so new_rest is 48 with reestr
        ' 2. The order line keeps new_rest 0, and the type 8 document has no detail, so it writes
        ' no lines.
        Dim lines = Harness.Rows("select tovar_number, kol, cena_rozn, new_rest, reestr_number from list where nakl_number > 3 order by list_number")
        Assert.That(lines, [Is].EqualTo({New Object() {1, 5.0, 2.5, 0.0, 0}, New Object() {2, 2.0, 1.2, 48.0, 2}}))
        ' One monitor line sums up the call with the number of documents saved.
        Assert.That(Program.MessageList.Last(), [Does].StartWith("Documents saved: 3"))
    End Sub

    ''' <summary>
    ''' Agent 0, an unknown agent and agent 40 without warehouses are each refused with status 400
    ''' and their own message. The nakl count staying at 3 shows nothing was written.
    ''' </summary>
    <TestCase(0, "The agent is not set.")>
    <TestCase(77, "Agent 77 is not found.")>
    <TestCase(40, "The agent has no warehouses set.")>
    Public Sub ADocumentOfAnUnknownAgentIsRefused(agent As Integer, message As String)
        Dim reply = Harness.PostJson("/TCU/PostDocumentList", "{'PartialList':[{'AgentId':" & agent & ",'ContractorId':30,'DocumentType':4,'DateOfApprove':'2026-12-01 10:30:00','detail':[{'GoodId':1,'Quantity':5}]}]}")
        Assert.That(reply.Status, [Is].EqualTo(400))
        ' The body of the 400 reply is read as a PrxSimpleException, and its Message is compared.
        Assert.That(Harness.FromJson(Of PrxSimpleException)(reply.Text).Message, [Is].EqualTo(message))
        Assert.That(Harness.Rows("select count(*) from nakl").Single()(0), [Is].EqualTo(3))
    End Sub

    <Test>
    Public Sub TheRestaurantTabletReadsTheHallAndSendsAnOrder()
        ' Clearing ext_kat_name on category 2 leaves Bread below with an empty FullPath, while
        ' Drinks keeps Food/Drinks.
        Harness.Execute("update kat set ext_kat_name = null where kat_number = 2")
        ' PointId 40 is the hall, and its tables are Table 1 and Table 2 with Ids 3 and 4.
        Dim tables = Harness.GetJson(Of List(Of RestaurantTable))("/TCU/GetRestaurantTablesList?PointId=40")
        Assert.That(tables.Select(Function(table) table.Id & " " & table.Name), [Is].EqualTo({"3 Table 1", "4 Table 2"}))
        Dim categories = Harness.GetJson(Of List(Of GoodsCategory))("/TCU/GetRestaurantGoodsCategoryList?PointId=40&ImageWidth=0&ImageHeight=0")
        Assert.That(categories.Select(Function(category) category.Name & " " & category.FullPath), [Is].EqualTo({"Bread ", "Drinks Food/Drinks"}))
        Dim menu = Harness.GetJson(Of List(Of Good))("/TCU/GetRestaurantMenu?PointId=40&GoodsCategoryId=1&WithImages=false&ImageWidth=0&ImageHeight=0")
        Assert.That(menu.Select(Function(good) good.Name), [Is].EqualTo({"Cola"}))
        Dim item = Harness.GetJson(Of Good)("/TCU/GetRestaurantGoodsItem?GoodId=1&PointId=40&WithImages=false&ImageWidth=0&ImageHeight=0")
        ' Cola's recipe lists half a unit of Rye bread.
        Assert.That(item.listRecipe.Select(Function(part) part.Name & " " & part.Quantity), [Is].EqualTo({"Rye bread 0.5"}))

        ' The order's Amount matches its lines: 2 × 2.5 + 1 × 1.2 = 6.2.
        Dim reply = Harness.PostJson("/TCU/PostCustomerOrderFromRestaurantMenu", "{'Order':{'AgentId':10,'PointId':40,'RestaurantTableId':3,'ContractorId':31,'DateOfApprove':'2026-12-01 13:00:00','Amount':6.2,'detail':[{'GoodId':1,'Quantity':2,'SalePrice':2.5},{'GoodId':2,'Quantity':1,'SalePrice':1.2}]}}")
        ' The result is the nakl_number of the order, 4, the first after the three starting
        ' documents.
        Assert.That(reply.Text, [Is].EqualTo("{""PostCustomerOrderFromRestaurantMenuResult"":4}"))
        ' One order writes four documents, all numbered "1" with table 3 in delive_point_number
        ' and the sum 6.2. They are the order itself (18), a sale (0) from hall 40 naming order 4
        ' in osn, a transfer request (21) from 40 to 20, and a transfer (2) from 20 back to 40.
        Dim documents = Harness.Rows("select nakl_type, doc_number, point1_number, point2_number, delive_point_number, sum_rozn, osn from nakl where nakl_number >= 4 order by nakl_number")
        Assert.That(documents, [Is].EqualTo({
            New Object() {18, "1", 40, 31, 3, 6.2, "Document of a mobile agent"},
            New Object() {0, "1", 40, 31, 3, 6.2, "Accumulated from orders 4;"},
            New Object() {21, "1", 40, 20, 3, 6.2, "Transfer request for order 1 (No. 4) of Hall"},
            New Object() {2, "1", 20, 40, 3, 6.2, "Transfer request for order 1 (No. 4) of Hall"}}))
        ' Only the order document is checked for its lines, one per dish.
        Assert.That(Harness.Rows("select count(*) from list where nakl_number = 4").Single()(0), [Is].EqualTo(2))
        ' Hall 40's price register takes the sale prices sent, 2.5 for Cola and 1.2 for Rye bread.
        Assert.That(Harness.Rows("select tovar_number, cena_rozn from reestr where point_number = 40 order by tovar_number"),
                    [Is].EqualTo({New Object() {1, 2.5}, New Object() {2, 1.2}}))
        Assert.That(Harness.DatabaseHandles(), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub AnOrderWithoutAHallIsRefused()
        ' PointId 0 names no hall. Any non-200 status passes, as long as nakl keeps its three
        ' rows.
        Dim reply = Harness.PostJson("/TCU/PostCustomerOrderFromRestaurantMenu", "{'Order':{'AgentId':10,'PointId':0,'DateOfApprove':'2026-12-01 13:00:00','detail':[]}}")
        Assert.That(reply.Status, [Is].Not.EqualTo(200))
        Assert.That(Harness.Rows("select count(*) from nakl").Single()(0), [Is].EqualTo(3))
    End Sub

    <Test>
    Public Sub OnlyTheAdminsLoginAndPasswordAreAccepted()
        ' Login and digest go into the query unescaped, and the values used here need no escaping.
        Dim check = Function(login As String, md5 As String) Harness.GetJson(Of String)("/TCU/CheckAdminAuthentication?Login=" & login & "&Md5Password=" & md5)
        ' The service is expected to accept this digest once the password below is set.
        Const secretMd5 As String = "5EF50BDFAEBA5BE9DABDC9804099A663"
        Const wrong As String = "The login or the password is wrong."
        ' With no admin login set yet, even this pair is refused.
        Assert.That(check("admin", secretMd5), [Is].EqualTo(wrong))
        Harness.Settings.AdminLogin = "admin"
        Harness.Settings.AdminPassword = "secret"
        ' A match answers an empty string rather than a message.
        Assert.That(check("admin", secretMd5), [Is].EqualTo(""))
        ' The digest is compared without regard to letter case.
        Assert.That(check("admin", secretMd5.ToLower()), [Is].EqualTo(""))
        Assert.That(check("admin", "00000000000000000000000000000000"), [Is].EqualTo(wrong))
        ' A wrong or empty login gets the same message as a wrong password.
        Assert.That(check("root", secretMd5), [Is].EqualTo(wrong))
        Assert.That(check("", secretMd5), [Is].EqualTo(wrong))
    End Sub

    <Test>
    Public Sub LocationsAreWrittenAndTheNextPointGetsItsNearestAddressFromBing()
        ' Runs the program at Harness.BingMaps under mono with port 18095. Its first output line
        ' must name the port before any location is posted, so the lookup below gets an answer.
        Using bing = Process.Start(New ProcessStartInfo("mono", """" & Harness.BingMaps & """ 18095") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Try
                Assert.That(bing.StandardOutput.ReadLine(), [Does].Contain("18095"))
                ' GPS hours are fractions of a day: 1/86400 is one second after midnight and
                ' 86399/86400 one second before the next, so the posts fall inside the window at
                ' almost any time the test runs.
                Harness.Settings.GpsStartTime = 1 / 86400
                Harness.Settings.GpsEndTime = 86399 / 86400
                ' One location goes through PostLocation, then two for agent 11 through
                ' PostLocationList, ten minutes apart.
                Harness.PostJson("/TCU/PostLocation", "{'TCUMobileLocation':{'AgentId':10,'Latitude':50.45,'Longitude':30.52,'DeviceTime':'2026-12-01 09:00:00','Provider':'gps','Accuracy':5}}")
                Harness.PostJson("/TCU/PostLocationList", "{'LocationList':[{'AgentId':11,'Latitude':50.4612,'Longitude':30.5331,'DeviceTime':'2026-12-01 09:00:00','Provider':'gps','Accuracy':4}]}")
                Harness.PostJson("/TCU/PostLocationList", "{'LocationList':[{'AgentId':11,'Latitude':50.4701,'Longitude':30.5402,'DeviceTime':'2026-12-01 09:10:00','Provider':'gps','Accuracy':4}]}")
                Dim sql = "select agent_number, latitude, device_time, near_address, near_address_latitude, near_address_longitude, correction_service from location_list order by location_list_number"
                ' The near address is written after the post has answered, so the test pumps until
                ' the last row's correction_service, column 6, is no longer null.
                Harness.Pump(Function() Harness.Rows(sql).Last()(6) IsNot DBNull.Value)
                ' Only agent 11's second point gets a near address, stored with the grid point's
                ' rounded coordinates 50.47 and 30.54 and Bing as the service. The other rows keep
                ' their own coordinates in the near-address columns.
                Assert.That(Harness.Rows(sql), [Is].EqualTo({
                    New Object() {10, 50.45, #12/1/2026 9:00:00 AM#.ToOADate(), DBNull.Value, 50.45, 30.52, DBNull.Value},
                    New Object() {11, 50.4612, #12/1/2026 9:00:00 AM#.ToOADate(), DBNull.Value, 50.4612, 30.5331, DBNull.Value},
                    New Object() {11, 50.4701, #12/1/2026 9:10:00 AM#.ToOADate(), "Grid point 50.470, 30.540", 50.47, 30.54, "Bing"}}))
            Finally
                ' Killed in Finally so the server does not keep its port after a failed assertion.
                bing.Kill()
            End Try
        End Using
    End Sub

    <Test>
    Public Sub OutsideTheGpsWorkingHoursNoLocationIsWritten()
        ' Time of day as a fraction of a day, so noon is 0.5.
        Dim now = Date.Now.TimeOfDay.TotalDays
        ' The window is placed so that now falls outside it. After 0.1 of a day (2:24) it runs
        ' from one second past midnight to 0.05 (72 minutes) before now, so at noon that is up to
        ' 0.45. Earlier in the day it starts 0.05 after now and runs to 0.999.
        Harness.Settings.GpsStartTime = If(now > 0.1, 1 / 86400, now + 0.05)
        Harness.Settings.GpsEndTime = If(now > 0.1, now - 0.05, 0.999)
        Harness.PostJson("/TCU/PostLocationList", "{'LocationList':[{'AgentId':11,'Latitude':50.4612,'Longitude':30.5331,'DeviceTime':'2026-12-01 09:00:00'}]}")
        Assert.That(Harness.Rows("select count(*) from location_list").Single()(0), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub AnHtmlDocumentIsTakenForPrintingAndLogged()
        ' The reply must be 200 and the monitor must log the sending.
        Dim reply = Harness.PostJson("/TCU/PostHtmlDocumentForPrint", "{'HtmlPrintDocument':{'HtmlString':'<html><body><h1>Order 4</h1></body></html>'}}")
        Assert.That(reply.Status, [Is].EqualTo(200))
        Assert.That(Program.MessageList.Last(), [Does].StartWith("Html Document for printing was sent"))
    End Sub
End Class

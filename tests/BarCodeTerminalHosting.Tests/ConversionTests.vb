Imports System.IO

''' <summary>
''' Jobs 22 and 23: filling an empty accounting database.
''' </summary>
<TestFixture>
Public Class ConversionTests

    ''' <summary>
    ''' Fresh gives each test its own work folder and a new database built from tcu.sql plus
    ''' tcu-fixture.sql, so rows written by one test are never seen by the next.
    ''' </summary>
    <SetUp>
    Public Sub SetUp()
        Harness.Fresh()
    End Sub

    <Test>
    Public Sub OnlyADatabaseWithoutUnitsGoodsAndGroupsIsClear()
        ' The fixture database has rows, so IsBaseClear answers False. EmptyDatabase then points
        ' the program at a database built from tcu.sql alone, which has the tables and no rows,
        ' and the answer turns True.
        Assert.That(Harness.GetJson(Of Boolean)("/TcuConversion/IsBaseClear"), [Is].False)
        Harness.EmptyDatabase()
        Assert.That(Harness.GetJson(Of Boolean)("/TcuConversion/IsBaseClear"), [Is].True)
    End Sub

    <Test>
    Public Sub AnEmptyDatabaseIsFilledFromTheLists()
        Harness.EmptyDatabase()
        ' A current_kurs of 2 sets the divisor for the _dol prices checked below: a price of 5
        ' becomes 2.5 and a purchase price of 3 becomes 1.5.
        Harness.Execute("insert into tcu_par (param_name, param_type, double_value) values ('current_kurs', 3, 2)")
        Dim picture = Harness.Picture(8, 8)
        Harness.PostJson("/TcuConversion/PostUomList", "{'PartialList':[{'Id':1,'Name':'pcs'}]}")
        Harness.PostJson("/TcuConversion/PostGoodsCategoryList", "{'PartialList':[{'Id':3,'Name':'Tea'}]}")
        Harness.PostJson("/TcuConversion/PostContractorGroupList", "{'PartialList':[{'Id':4,'Name':'Shops'}]}")
        Harness.PostJson("/TcuConversion/PostContractorList", "{'PartialList':[{'Id':40,'Name':'Shop O\u0027Neil','ContractorGroupId':4}]}")
        Harness.PostJson("/TcuConversion/PostGoodsList", "{'PartialList':[{'Id':11,'Name':'Green tea #1 #2','GoodsCategoryId':3,'UOMId':1,'SKU':'GT','Price1':5,'Price2':4.5," &
                         "'Quantity':7,'PurchasePriceMiddle':3,'QuantityInPack':10,'Image1':'" & Convert.ToBase64String(picture) & "','listBarcodes':[{'Id':21,'Name':'4820000000110'}]}]}")

        Assert.That(Harness.Rows("select izmer_number, izmer_name from izmer").Single(), [Is].EqualTo({1, "pcs"}))
        Assert.That(Harness.Rows("select kat_number, kat_name from kat").Single(), [Is].EqualTo({3, "Tea"}))
        Assert.That(Harness.Rows("select cli_group_number, cli_group_name from cli_group").Single(), [Is].EqualTo({4, "Shops"}))
        Assert.That(Harness.Rows("select name_point, cli_group_number, post from point where point_number = 40").Single(), [Is].EqualTo({"Shop O'Neil", 4, True}))
        ' The picture is written under Work/GoodsImages as Image plus the goods Id, and
        ' tov_picture holds that full path.
        Dim imageFile = Path.Combine(Harness.Work, "GoodsImages", "Image11.jpg")
        ' cena_rozn_sprav is Price1 (5), cena_rozn_sprav_dol is 5 / 2 = 2.5, cena_rozn2 is Price2
        ' (4.5), and kol_in_pak is QuantityInPack (10).
        Assert.That(Harness.Rows("select tovar_name, kat_number, izmer_number, articul, cena_rozn_sprav, cena_rozn_sprav_dol, cena_rozn2, kol_in_pak, tovar_type, tov_picture from tovar where tovar_number = 11").Single(),
                    [Is].EqualTo({"Green tea #1 #2", 3, 1, "GT", 5.0, 2.5, 4.5, 10.0, 0, imageFile}))
        Assert.That(File.ReadAllBytes(imageFile), [Is].EqualTo(picture))
        Assert.That(Harness.Rows("select tovar_code_number, tovar_number, tovar_bar_code from tovar_code").Single(), [Is].EqualTo({21, 11, "4820000000110"}))
        ' Besides contractor 40, the conversion adds two points, and the opening document moves
        ' goods between them.
        Dim departments = Harness.Rows("select point_number, name_point from point where point_number <> 40 order by point_number")
        Assert.That(departments.Select(Function(row) row(1)), [Is].EqualTo({"Department 1", "Import from Trade Accounting"}))
        ' The document's number is not fixed, so it is checked from the second column on and
        ' reused to find its line in list.
        Dim opening = Harness.Rows("select nakl_number, nakl_type, doc_number, point1_number, point2_number from nakl").Single()
        Assert.That(opening.Skip(1), [Is].EqualTo({1, "1", departments(0)(0), departments(1)(0)}))
        ' Quantity 7 becomes kol, PurchasePriceMiddle 3 becomes cena_zak with 3 / 2 = 1.5 in
        ' dollars, and Price1 becomes cena_rozn.
        Assert.That(Harness.Rows("select nakl_number, tovar_number, kol, cena_zak, cena_zak_dol, cena_rozn from list").Single(), [Is].EqualTo({opening(0), 11, 7.0, 3.0, 1.5, 5.0}))
        ' A count of 0 means the program closed every connection it opened on this database.
        Assert.That(Harness.DatabaseHandles(), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub AListWithARowThatCannotBeWrittenAnswersTheError()
        Harness.EmptyDatabase()
        Harness.PostJson("/TcuConversion/PostUomList", "{'PartialList':[{'Id':1,'Name':'pcs'}]}")
        ' Id 2 is new, while Id 1 repeats the unit already posted, so writing the second row
        ' fails.
        Dim reply = Harness.PostJson("/TcuConversion/PostUomList", "{'PartialList':[{'Id':2,'Name':'kg'},{'Id':1,'Name':'box'}]}")
        ' The failure answers 500 with the error message as a JSON string that names the izmer
        ' table.
        Assert.That(reply.Status, [Is].EqualTo(500))
        Assert.That(Harness.FromJson(Of String)(reply.Text), Does.Contain("izmer"))
        ' The row written before the failing one stays: kg is kept, box is not written, and pcs is
        ' unchanged.
        Assert.That(Harness.Rows("select izmer_name from izmer order by izmer_number").Select(Function(row) row(0)), [Is].EqualTo({"pcs", "kg"}))
        Assert.That(Harness.DatabaseHandles(), [Is].EqualTo(0))
    End Sub
End Class

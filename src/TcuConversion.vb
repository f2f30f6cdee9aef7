' Implements the IConversion service, which writes lists of entities into a TCU database through
' ADODB. IsBaseClear checks whether the target is empty. Each Post method opens its own
' connection, builds one insert template through addSetIdentity, runs one statement per item with
' names escaped by SqlText, and closes the connection in Finally. PostGoodsList also makes sure a
' receiving document exists. It then fills in the rest of each inserted good through
' WriteGoodsItemToRecordset, which adds prices, images, barcodes and a stock line.
Imports System.ServiceModel
''' <summary>
''' MaxItemsInObjectGraph is raised to the maximum so WCF does not reject large partial lists that
''' exceed its default object-count limit.
''' </summary>
<ServiceBehavior(MaxItemsInObjectGraph:=Int32.MaxValue)> _
Public Class TcuConversion
    Implements IConversion
    ''' <summary>
    '''  Test base is clear
    ''' </summary>
    Public Function IsBaseClear() As Boolean Implements IConversion.IsBaseClear
        ' Returns True only when izmer, articl and cli_group all have no rows. The first non-empty
        ' table closes its recordset and the connection and returns False. Any exception is
        ' reported and also gives False, so a failed connection reads the same as a non-empty
        ' base.
        Try
            Dim TCUConnection As ADODB.Connection
            Dim rst As ADODB.Recordset
            TCUConnection = PublicVariables.OpenTCUConnection()
            rst = PublicVariables.OpenRecordset("select top 1 * from izmer", TCUConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.CursorLocationEnum.adUseClient, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then rst.Close() : TCUConnection.Close() : Return False
            rst.Close()

            rst = PublicVariables.OpenRecordset("select top 1 * from articl", TCUConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.CursorLocationEnum.adUseClient, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then rst.Close() : TCUConnection.Close() : Return False
            rst.Close()

            rst = PublicVariables.OpenRecordset("select top 1 * from cli_group", TCUConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.CursorLocationEnum.adUseClient, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then rst.Close() : TCUConnection.Close() : Return False
            rst.Close()

            TCUConnection.Close()
            Return True

        Catch ex As Exception
            PublicVariables.ServiceListener.ExceptionRaise(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Add identity insert for MS SQL
    ''' </summary>
    Private Function addSetIdentity(ByVal tcuConnection As ADODB.Connection, ByVal insertStringTemplate As String) As String

        ' On MSSQL, wraps the template in SET IDENTITY_INSERT ON/Off so that explicit Ids can be
        ' written into identity columns. The table name is the first bracketed text: splitting
        ' "insert into [kat] (...)" on '[' and ']' gives "insert into ", "kat", " (...)", and
        ' index 1 is "kat". The {n} placeholders are kept, so the result is still a format
        ' template.
        If PublicVariables.GetConnectionType(tcuConnection.ConnectionString) = PublicVariables.TCUConnectionType.MSSQL Then
            Dim tableName As String = insertStringTemplate.Split("["c, "]"c)(1)
            insertStringTemplate = "SET IDENTITY_INSERT [" & tableName & "] ON; " & insertStringTemplate & " SET IDENTITY_INSERT [" & tableName & "] Off;"
        End If
        Return insertStringTemplate

    End Function

    ''' <summary>
    ''' Makes a value fit inside a quoted SQL literal: Nothing becomes an empty string and each
    ''' quote is doubled, so O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    '''  Post ContractorGroup entities to TCU
    ''' </summary>
    Public Sub PostContractorGroupList(ByVal PartialList As System.Collections.Generic.List(Of ContractorGroup)) Implements IConversion.PostContractorGroupList
        ' Each row is a separate Execute. If one fails, the rest of the list is skipped, rows
        ' already inserted stay, and the error goes to ServiceListener and back to the caller.
        Dim TCUConnection As ADODB.Connection = Nothing
        Try
            TCUConnection = PublicVariables.OpenTCUConnection()
            ' The template is built once per call. {0} takes the group Id, {1} the escaped name,
            ' and {2} the post flag, which is always 1.
            Dim insertStringTemplate As String = addSetIdentity(TCUConnection, "insert into [cli_group] (cli_group_number, cli_group_name, post) values({0},'{1}',{2});")

            For Each group As ContractorGroup In PartialList
                TCUConnection.Execute(String.Format(insertStringTemplate, group.Id.ToString, SqlText(group.Name), "1"))
            Next

        Catch ex As Exception

            PublicVariables.ServiceListener.ExceptionRaise(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Throw
        Finally
            If TCUConnection IsNot Nothing Then TCUConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as PostContractorGroupList: one Execute per item, with the error
    ''' reported and rethrown, and already inserted rows left in place.
    ''' </summary>
    Public Sub PostContractorList(ByVal PartialList As System.Collections.Generic.List(Of Contractor)) Implements IConversion.PostContractorList
        Dim TCUConnection As ADODB.Connection = Nothing
        Try


            TCUConnection = PublicVariables.OpenTCUConnection()
            Dim insertStringTemplate As String = addSetIdentity(TCUConnection, "insert into [point] (point_number, cli_group_number, name_point, post) values({0},{1},'{2}',{3});")

            For Each contractorItem As Contractor In PartialList

                ' ContractorGroupId fills the unquoted {1} slot, so it lands in cli_group_number
                ' as a plain value.
                TCUConnection.Execute(String.Format(insertStringTemplate, contractorItem.Id.ToString, contractorItem.ContractorGroupId, SqlText(contractorItem.Name), "1"))
            Next

        Catch ex As Exception

            PublicVariables.ServiceListener.ExceptionRaise(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Throw
        Finally
            If TCUConnection IsNot Nothing Then TCUConnection.Close()
        End Try
    End Sub

    Public Sub PostGoodsCategoryList(ByVal PartialList As System.Collections.Generic.List(Of GoodsCategory)) Implements IConversion.PostGoodsCategoryList
        Dim TCUConnection As ADODB.Connection = Nothing
        Try


            TCUConnection = PublicVariables.OpenTCUConnection()
            ' Only the number and name are written to kat. GoodsCategory.Image1 and FullPath are
            ' not stored here.
            Dim insertStringTemplate As String = addSetIdentity(TCUConnection, "insert into [kat] (kat_number, kat_name) values({0},'{1}');")

            For Each gcItem As GoodsCategory In PartialList
                TCUConnection.Execute(String.Format(insertStringTemplate, gcItem.Id.ToString, SqlText(gcItem.Name)))
            Next

        Catch ex As Exception

            PublicVariables.ServiceListener.ExceptionRaise(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Throw
        Finally
            If TCUConnection IsNot Nothing Then TCUConnection.Close()
        End Try
    End Sub

    Public Sub PostGoodsList(ByVal PartialList As System.Collections.Generic.List(Of Good)) Implements IConversion.PostGoodsList

        Dim TCUConnection As ADODB.Connection = Nothing
        Try

            TCUConnection = PublicVariables.OpenTCUConnection()
            Dim imageFolder As String = ""
            ' For Access, image files go to a GoodsImages folder beside the database file, which
            ' is created when missing. For any other connection type, imageFolder stays an empty
            ' string.
            If PublicVariables.GetConnectionType(TCUConnection.ConnectionString) = PublicVariables.TCUConnectionType.MSAccess Then
                imageFolder = System.IO.Path.GetDirectoryName(PathToAccessDatabase(TCUConnection.ConnectionString))
                imageFolder = System.IO.Path.Combine(imageFolder, "GoodsImages")
                If Not System.IO.Directory.Exists(imageFolder) Then
                    System.IO.Directory.CreateDirectory(imageFolder)
                End If
            End If

            ' Each *_dol price written later is the local price divided by this rate; for example,
            ' a price of 100 at a rate of 25 gives 4.
            Dim UsdRate As Double = TCUWCF.CurrencyRate(TCUConnection)

            ' When nakl has rows, the recordset stays on the first row, and that row's nakl_number
            ' receives every stock line. When it is empty, a document and two points are created
            ' below.
            Dim departmentRecordset As ADODB.Recordset = PublicVariables.OpenRecordset("select * from nakl", TCUConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.CursorLocationEnum.adUseClient, ADODB.LockTypeEnum.adLockOptimistic)
            Dim department1, department2 As Integer

            If departmentRecordset.EOF Then
                departmentRecordset.AddNew()
                Dim rstPoint As ADODB.Recordset
                ' The filtered query serves only as an updatable recordset that new point rows are
                ' added to.
                rstPoint = PublicVariables.OpenRecordset("select * from point where point_number=0", TCUConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.CursorLocationEnum.adUseClient, ADODB.LockTypeEnum.adLockOptimistic)


                rstPoint.AddNew()
                rstPoint.Fields("name_point").Value = "Department 1"
                rstPoint.Fields("post").Value = False
                rstPoint.Update()
                ' Resync after Update reloads the new row, so the point_number assigned by the
                ' database can be read on the next line.
                rstPoint.Resync(ADODB.AffectEnum.adAffectCurrent, ADODB.ResyncEnum.adResyncAllValues)
                department1 = rstPoint.Fields("point_number").Value

                rstPoint.AddNew()
                rstPoint.Fields("name_point").Value = "Import from Trade Accounting"
                rstPoint.Fields("post").Value = True
                rstPoint.Update()
                rstPoint.Resync(ADODB.AffectEnum.adAffectCurrent, ADODB.ResyncEnum.adResyncAllValues)
                department2 = rstPoint.Fields("point_number").Value
                rstPoint.Close()

                ' The new document links both points, gets doc number "1", uses today's date for
                ' both the document and approval dates, and has type 1.
                departmentRecordset.Fields("point1_number").Value = department1
                departmentRecordset.Fields("point2_number").Value = department2
                departmentRecordset.Fields("doc_number").Value = "1"
                departmentRecordset.Fields("date_nakl").Value = DateTime.Now.Date
                departmentRecordset.Fields("date_utv").Value = departmentRecordset.Fields("date_nakl").Value
                departmentRecordset.Fields("nakl_type").Value = 1
                departmentRecordset.Update()
                ' Resync reloads the saved document so its generated nakl_number is available to
                ' the stock lines written for each good.
                departmentRecordset.Resync(ADODB.AffectEnum.adAffectCurrent, ADODB.ResyncEnum.adResyncAllValues)
            End If

            ' First pass: insert each good with only its Id, name, category and unit. The second
            ' pass below fills in the other columns through the recordset.
            Dim insertStringTemplate As String = addSetIdentity(TCUConnection, "insert into [tovar] (tovar_number, tovar_name, kat_number, izmer_number) values({0}, '{1}', {2}, {3});")

            For Each item As Good In PartialList
                TCUConnection.Execute(String.Format(insertStringTemplate, item.Id.ToString, SqlText(item.Name), item.GoodsCategoryId, item.UOMId))
            Next

            Dim rst As ADODB.Recordset
            ' Loads the whole tovar table on the client. Find searches forward from the current
            ' row, so MoveFirst is needed before each search to cover every row. Goods that are
            ' not found reach EOF and are skipped.
            rst = PublicVariables.OpenRecordset("select * from tovar", TCUConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.CursorLocationEnum.adUseClient, ADODB.LockTypeEnum.adLockOptimistic)

            For Each goodItem As Good In PartialList
                rst.MoveFirst()
                rst.Find("tovar_number = " & goodItem.Id)
                If Not rst.EOF Then
                    WriteGoodsItemToRecordset(goodItem, TCUConnection, rst, imageFolder, departmentRecordset.Fields("nakl_number").Value, UsdRate)
                End If
            Next
            rst.Close()
            departmentRecordset.Close()

        Catch ex As Exception

            PublicVariables.ServiceListener.ExceptionRaise(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Throw
        Finally
            If TCUConnection IsNot Nothing Then TCUConnection.Close()
        End Try
    End Sub

    Public Sub PostUomList(ByVal PartialList As System.Collections.Generic.List(Of UOM)) Implements IConversion.PostUomList
        Dim TCUConnection As ADODB.Connection = Nothing
        Try


            TCUConnection = PublicVariables.OpenTCUConnection()
            Dim insertStringTemplate As String = addSetIdentity(TCUConnection, "insert into [izmer] (izmer_number, izmer_name) values({0},'{1}');")

            For Each uomItem In PartialList
                TCUConnection.Execute(String.Format(insertStringTemplate, uomItem.Id.ToString, SqlText(uomItem.Name)))
            Next

        Catch ex As Exception

            PublicVariables.ServiceListener.ExceptionRaise(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Throw
        Finally
            If TCUConnection IsNot Nothing Then TCUConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the current tovar row with the good's details. Each of the five prices gets a
    ''' *_dol counterpart equal to the price divided by currencyRate. Update and Resync run before
    ''' the image and stock steps, and the stock line reads tovar_number from this row.
    ''' </summary>
    Private Sub WriteGoodsItemToRecordset(ByVal item As Good, ByVal tcuConnection As ADODB.Connection, ByVal rst As ADODB.Recordset, ByVal pathToImageFolder As String, ByVal NaklNumber As Integer, ByVal currencyRate As Double)
        With item
            rst.Fields("tovar_name").Value = .Name
            rst.Fields("kat_number").Value = .GoodsCategoryId
            rst.Fields("izmer_number").Value = .UOMId
            rst.Fields("comment").Value = .Comment
            rst.Fields("tov_description").Value = .Description
            rst.Fields("kol_in_pak").Value = .QuantityInPack
            rst.Fields("kol_default").Value = .DefaultQuantity
            rst.Fields("articul").Value = .SKU
            rst.Fields("cena_rozn_sprav").Value = .Price1
            rst.Fields("cena_rozn_sprav_dol").Value = .Price1 / currencyRate
            rst.Fields("cena_rozn2").Value = .Price2
            rst.Fields("cena_rozn2_dol").Value = .Price2 / currencyRate
            rst.Fields("cena_rozn3").Value = .Price3
            rst.Fields("cena_rozn3_dol").Value = .Price3 / currencyRate
            rst.Fields("cena_rozn4").Value = .Price4
            rst.Fields("cena_rozn4_dol").Value = .Price4 / currencyRate
            rst.Fields("cena_rozn5").Value = .Price5
            rst.Fields("cena_rozn5_dol").Value = .Price5 / currencyRate
            rst.Fields("tovar_type").Value = 0
            rst.Update()
            rst.Resync(ADODB.AffectEnum.adAffectCurrent, ADODB.ResyncEnum.adResyncAllValues)

            Dim bImage() As Byte = Nothing
            ' Image1 holds Base64 text. Invalid text makes FromBase64String throw, and the
            ' exception reaches PostGoodsList's handler, which reports and rethrows it.
            If Not String.IsNullOrEmpty(.Image1) Then
                bImage = System.Convert.FromBase64String(.Image1)

                ' On MSSQL, the full image is saved to the image1 column. A copy resized and
                ' cropped to 192 by 168 is saved to image1_cash.
                If PublicVariables.GetConnectionType(tcuConnection.ConnectionString) = PublicVariables.TCUConnectionType.MSSQL Then
                    TCUWCF.SaveGoodImageToDB(rst.ActiveConnection, .Id, "image1", bImage)
                    bImage = ImageValueConverter.ResizeImageAndHorizontalCrop(bImage, 192, 168)
                    TCUWCF.SaveGoodImageToDB(rst.ActiveConnection, .Id, "image1_cash", bImage)
                Else
                    ' On other connection types, the bytes go to Image{Id}.jpg in the image
                    ' folder, so a repeated Id overwrites the earlier file. That path is then
                    ' stored in tov_picture.
                    Dim PathToPicture As String = System.IO.Path.Combine(pathToImageFolder, String.Format("Image{0}.jpg", .Id))
                    System.IO.File.WriteAllBytes(PathToPicture, bImage)
                    rst.Fields("tov_picture").Value = PathToPicture
                    rst.Update()
                    rst.Resync(ADODB.AffectEnum.adAffectCurrent, ADODB.ResyncEnum.adResyncAllValues)
                End If
            End If

            ' Each barcode is inserted with its own Id, and the identity wrapper is rebuilt for
            ' every barcode.
            For Each bc As Barcode In .listBarcodes
                tcuConnection.Execute(String.Format(addSetIdentity(tcuConnection, "insert into [tovar_code] (tovar_code_number, tovar_number, tovar_bar_code) values({0},{1},'{2}');"), bc.Id.ToString, item.Id.ToString, SqlText(bc.Name)))
            Next

            ' Only a positive quantity creates a stock line under the receiving document. The
            ' average purchase price fills both the purchase and wholesale columns. For example, a
            ' quantity of 5 at a price of 50 with a rate of 25 gives 2 in cena_zak_dol.
            If .Quantity > 0 Then
                ' The filtered query serves only as an updatable recordset for adding the new list
                ' row.
                Dim listRecordset As ADODB.Recordset = PublicVariables.OpenRecordset("select * from list where list_number=0", tcuConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.CursorLocationEnum.adUseClient, ADODB.LockTypeEnum.adLockOptimistic)

                listRecordset.AddNew()
                listRecordset.Fields("nakl_number").Value = NaklNumber
                listRecordset.Fields("tovar_number").Value = rst.Fields("tovar_number").Value
                listRecordset.Fields("kol").Value = .Quantity
                listRecordset.Fields("cena_zak").Value = .PurchasePriceMiddle
                listRecordset.Fields("cena_zak_dol").Value = .PurchasePriceMiddle / currencyRate
                listRecordset.Fields("cena_opt").Value = .PurchasePriceMiddle
                listRecordset.Fields("cena_opt_dol").Value = .PurchasePriceMiddle / currencyRate
                listRecordset.Fields("cena_rozn").Value = .Price1
                listRecordset.Fields("cena_dol").Value = .Price1 / currencyRate
                listRecordset.Update()
                listRecordset.Close()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the text after the first "Data Source=", up to the next ";" or the end of the
    ''' string. For "Provider=X;Data Source=C:\t.mdb", InStr finds the key at 1-based position 12.
    ''' Substring(12 + 12 - 1) then starts at 0-based index 23, just after the key. With no ";" in
    ''' the rest, the length becomes -1 and is replaced by the whole remainder, giving "C:\t.mdb".
    ''' </summary>
    Public Shared Function PathToAccessDatabase(ByVal connectionString As String) As String

        Dim subString As String = connectionString.Substring(InStr(connectionString, "Data Source=") + Len("Data Source=") - 1)
        Dim length As Integer = InStr(subString, ";") - 1
        If length < 0 Then length = subString.Length
        Return subString.Substring(0, length)
    End Function
End Class

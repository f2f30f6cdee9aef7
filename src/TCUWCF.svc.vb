Imports System.IO
Imports System.Reflection
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports ADODB

''' <summary>
''' Raises WCF's limit on serialized objects per message to Int32.MaxValue. Whole lists of goods
''' with base64 images, or contractors with their documents and detail lines, can then be returned
''' in one reply without hitting the default object-graph cap.
''' </summary>
<ServiceBehavior(MaxItemsInObjectGraph:=2147483647)> _
Public Class TCUWCF
    Implements ITCU

#Region "Declarations"

    ''' <summary>
    ''' Type codes stored as integers in tcu_par.param_type. SetTCUParam writes them and GetTCUParam
    ''' reads them back to pick text_value, bool_value, long_value or double_value. The values
    ''' follow declaration order (text 0, bool 1, integer 2, double 3), so reordering the members
    ''' would change how rows already in the table are read.
    ''' </summary>
    Public Enum ParamTypeEnum
        TCUParamText
        TCUParamBool
        TCUParamInteger
        TCUParamDouble
    End Enum

    ''' <summary>
    ''' Result of GetConnectionType: MSAccess when the connection string's Provider is the Jet OLE
    ''' DB provider, MSSQL for any other provider. GetNowFromDataBase uses it to choose between the
    ''' local clock and a server-side query.
    ''' </summary>
    Public Enum TCUConnectionType
        MSAccess
        MSSQL
    End Enum

#End Region

#Region "RestaurantTable"

    ''' <summary>
    ''' Returns the delive_point rows of one point as restaurant tables, with Id from
    ''' delive_point_number and Name from delive_address. It opens the database connection whatever
    ''' My.Settings.TCUConnectionType says. On any exception it reports to ServiceListener and
    ''' returns Nothing rather than an empty list.
    ''' </summary>
    Public Function GetRestaurantTablesList(PointId As Integer) As System.Collections.Generic.List(Of RestaurantTable) Implements ITCU.GetRestaurantTablesList
        Try
            Dim rst As Recordset = Nothing
            Dim cn As Connection = Nothing
            cn = OpenTCUConnection()
            ' PointId is typed Integer, so the concatenated text is only digits. The static,
            ' client-side, read-only cursor fetches the whole result, which lets the EOF walk
            ' below run after the query completes.
            rst = OpenRecordset("select delive_point.* from delive_point where point_number=" & PointId, cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            Dim lst As New List(Of RestaurantTable)
            Do Until rst.EOF
                Dim [single] As New RestaurantTable
                [single].Id = rst.Fields("delive_point_number").Value
                [single].Name = rst.Fields("delive_address").Value
                lst.Add([single])
                rst.MoveNext()
            Loop
            rst.Close()
            If cn IsNot Nothing Then
                cn.Close()
            End If
            ' The listener is told about the finished list before it is returned; nothing is
            ' reported when an exception is caught instead.
            ServiceListener.GetRestaurantTablesList(System.Reflection.MethodInfo.GetCurrentMethod().Name, lst)
            Return lst
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Barcodes"

#Region "UOM"

    ''' <summary>
    ''' Counts izmer rows through the shared GetCount helper. Any failure is reported and turned
    ''' into 0, so a caller cannot tell an error from an empty table.
    ''' </summary>
    Public Function UOMCount() As Integer Implements ITCU.UOMCount
        Try
            Return GetCount("izmer", "izmer_number", 0, "izmer")
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns one page of units of measure. StartIndex and ItemCount arrive as strings and are
    ''' converted with CInt, so non-numeric text raises, is reported, and the method returns
    ''' Nothing. In file-exchange mode the rows come from izmer_0.xml in the exchange folder instead
    ''' of the database.
    ''' </summary>
    Public Function GetUOMPartialList(StartIndex As String, ItemCount As String) As List(Of UOM) Implements ITCU.GetUOMPartialList
        Try
            Dim rst As Recordset = Nothing
            Dim cn As Connection = Nothing
            If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                cn = OpenTCUConnection()
                rst = OpenRecordset("select * from izmer", cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            Else
                rst = OpenXMLRecordset(TCUPathToExchange() & "izmer_0.xml")
            End If
            Dim lst As New List(Of UOM)
            ' A start index at or past the end returns an empty list after closing the recordset
            ' and any connection. For example, with 10 rows StartIndex "10" returns nothing. The
            ' guard also keeps AbsolutePosition from being set beyond the last record.
            If CInt(StartIndex) >= rst.RecordCount Then
                rst.Close()
                If cn IsNot Nothing Then cn.Close()
                Return lst
            End If
            ' ADO's AbsolutePosition is 1-based while StartIndex is 0-based, hence the +1:
            ' StartIndex "0" lands on the first record and "20" on the 21st.
            rst.AbsolutePosition = CInt(StartIndex) + 1
            Dim rcnt As Integer = CInt(ItemCount)
            Dim i As Integer = 0
            ' Stops after ItemCount records or at the end of the data, whichever comes first. With
            ' 12 records, StartIndex 10 and ItemCount 5, records 11 and 12 are read and two items
            ' are returned. An ItemCount of 0 or less returns an empty list.
            Do While Not rst.EOF And i < rcnt
                Dim [single] As New UOM
                [single].Id = rst.Fields("izmer_number").Value
                [single].Name = rst.Fields("izmer_name").Value
                lst.Add([single])
                rst.MoveNext()
                i += 1
            Loop
            rst.Close()
            If cn IsNot Nothing Then
                cn.Close()
            End If
            ServiceListener.GetUOMPartialList(System.Reflection.MethodInfo.GetCurrentMethod().Name, lst)
            Return lst
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

#End Region

#Region "GoodsCategory"

    ''' <summary>
    ''' Builds the category query for one agent. It reads the agent's point row, and if
    ''' agent_only_selected_categories is set, it limits the categories to those linked through
    ''' kat_agent; otherwise every kat row is selected. It opens and closes its own connection, so
    ''' callers need not hold one.
    ''' </summary>
    Protected Friend Shared Function getGoodsCategorySQLString(AgentId As String) As String
        ' The round trip through CInt normalizes the text (" 7" becomes "7") and throws on
        ' non-numeric input before the value is placed into any SQL string.
        AgentId = CInt(AgentId).ToString()
        Dim GoodsCategorySQLString As String
        Dim TCUConnection As Connection = OpenTCUConnection()
        Dim AgentOnlySelectedCategory As Boolean = False
        Dim pointRst As Recordset
        pointRst = OpenRecordset("select * from point where point_number=" & AgentId, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        ' With no point row, or a null flag, the flag stays False, so an unknown agent sees the
        ' full category list.
        If pointRst.RecordCount > 0 Then
            AgentOnlySelectedCategory = Nz(pointRst.Fields("agent_only_selected_categories").Value, False)
        End If
        pointRst.Close()
        TCUConnection.Close()
        If Not AgentOnlySelectedCategory Then
            GoodsCategorySQLString = "select kat.* from kat"
        Else
            GoodsCategorySQLString = String.Format("select kat.* from kat inner join kat_agent ON kat.kat_number = kat_agent.kat_number where (kat_agent.point_number = {0})", AgentId)
        End If
        Return GoodsCategorySQLString
    End Function

    ''' <summary>
    ''' The category query is wrapped as a derived table aliased GoodsCategorySQLString so GetCount
    ''' can count kat_number over it; SQL requires a name for a derived table. Errors yield 0.
    ''' </summary>
    Public Function GoodsCategoryCount(AgentId As String) As Integer Implements ITCU.GoodsCategoryCount
        Try
            Return GetCount("(" & getGoodsCategorySQLString(AgentId) & ") GoodsCategorySQLString", "kat_number", AgentId, "kat")
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns every category visible to the agent, optionally with an image. Database mode runs
    ''' getGoodsCategorySQLString; file mode reads kat_&lt;agent&gt;.xml. The image is sent as
    ''' base64 of the raw bytes. It is resized through ImageValueConverter first only when both
    ''' requested dimensions are positive.
    ''' </summary>
    Public Function GetGoodsCategoriesFullList(AgentId As String, ImageWidth As Integer, ImageHeight As Integer) As List(Of GoodsCategory) Implements ITCU.GetGoodsCategoriesFullList
        Try
            Dim rst As Recordset = Nothing
            Dim cn As Connection = Nothing
            If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                cn = OpenTCUConnection()
                rst = OpenRecordset(getGoodsCategorySQLString(AgentId), cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            Else
                rst = OpenXMLRecordset(TCUPathToExchange() & "kat_" & CInt(AgentId).ToString() & ".xml")
            End If
            Dim lst As New System.Collections.Generic.List(Of GoodsCategory)
            ' Reading a field that is not in the recordset throws, so the presence of kat_image is
            ' checked once, by scanning field names, before the row loop. Rows then skip the image
            ' when the column is absent or null.
            Dim ThereISkatImageField As Boolean = False
            For Each fld As Field In rst.Fields
                If fld.Name = "kat_image" Then
                    ThereISkatImageField = True
                    Exit For
                End If
            Next
            Do Until rst.EOF
                Dim [single] As New GoodsCategory
                With [single]
                    .Id = rst.Fields("kat_number").Value
                    .Name = rst.Fields("kat_name").Value
                    .FullPath = Nz(rst.Fields("ext_kat_name").Value, "")
                    If ThereISkatImageField AndAlso Not IsDBNull(rst.Fields("kat_image").Value) Then
                        ' With a connection, the image is re-read by category id through
                        ' getCategoryImage. Without one (file mode), the bytes come straight from
                        ' the current row. getCategoryImage returns Nothing on failure, which
                        ' leaves Image1 unset.
                        Dim Value As Byte() = If(cn Is Nothing, rst.Fields("kat_image").Value, getCategoryImage(cn, .Id))
                        If Value IsNot Nothing Then
                            ' Both dimensions must be positive to resize. For example, 128 by 0
                            ' sends the original bytes unchanged.
                            If ImageWidth > 0 AndAlso ImageHeight > 0 Then
                                .Image1 = Convert.ToBase64String(ImageValueConverter.ResizeImage(Value, ImageWidth, ImageHeight))
                            Else
                                .Image1 = Convert.ToBase64String(Value)
                            End If
                        End If
                    End If
                End With
                lst.Add([single])
                rst.MoveNext()
            Loop
            rst.Close()
            If cn IsNot Nothing Then
                cn.Close()
            End If
            Return lst
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pages in memory over the full category list, which is fetched with 0 by 0 so images are not
    ''' resized. When both StartIndex and ItemCount are 0 or less, the whole list is returned.
    ''' </summary>
    Public Function GetGoodsCategoryPartialList(AgentId As String, StartIndex As String, ItemCount As String) As List(Of GoodsCategory) Implements ITCU.GetGoodsCategoryPartialList
        Dim lst As List(Of GoodsCategory) = GetGoodsCategoriesFullList(AgentId, 0, 0)
        If CInt(StartIndex) <= 0 AndAlso CInt(ItemCount) <= 0 Then
            Return lst
        End If
        If lst Is Nothing Then
            Return Nothing
        End If
        ' The ItemCount string is converted to Integer implicitly on assignment; non-numeric text
        ' throws here, and this method has no handler.
        Dim TotalItemcount As Integer = ItemCount
        ' A start at or beyond the list size returns an empty list, which also keeps GetRange from
        ' being asked for an invalid index.
        If CInt(StartIndex) >= lst.Count Then
            Return New List(Of GoodsCategory)
        End If
        ' Clamps the count so GetRange stays in range. With 10 categories, StartIndex 8 and
        ' ItemCount 5, 8 + 5 = 13 exceeds 10, so TotalItemcount becomes 2 and items 8 and 9 are
        ' returned.
        If CInt(StartIndex) + TotalItemcount > lst.Count Then
            TotalItemcount = lst.Count - CInt(StartIndex)
        End If
        ServiceListener.GetGoodsCategoryPartialList(MethodInfo.GetCurrentMethod().Name, lst)
        Return lst.GetRange(CInt(StartIndex), TotalItemcount)
    End Function

    ''' <summary>
    ''' Reads kat_image for one category on a connection the caller owns; that connection is left
    ''' open. It returns Nothing when there is no row, the value is null, or any exception occurs.
    ''' </summary>
    Public Function getCategoryImage(ByVal TCUConnection As Connection, ByVal Id As Integer) As Byte()
        Dim retVal As Byte() = Nothing
        Try
            Dim rst As Recordset
            rst = OpenRecordset("select kat_number, kat_image from kat where kat_number=" & Id.ToString(), TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            If (rst.RecordCount > 0) Then
                Dim str As New ADODB.Stream
                str.Type = ADODB.StreamTypeEnum.adTypeBinary
                str.Open()
                Dim fld As Object = rst.Fields("kat_image").Value
                If Not IsDBNull(fld) Then
                    str.Write(fld)
                    retVal = fld
                End If
                str.Close()
            End If
            rst.Close()
        Catch
            retVal = Nothing
        End Try
        Return retVal
    End Function

#End Region

#Region "Good"

    ''' <summary>
    ''' Shared body of the two good counts. isOrdered is False because SQL Server rejects ORDER BY
    ''' inside a derived table without TOP. onlyExists is a string converted implicitly to the
    ''' Boolean parameter, so "True"/"False" work and other text throws. The default OnTime is the
    ''' sentinel that getGoodSQLString treats as no time filter.
    ''' </summary>
    Private Function GoodCountInner(ByVal AgentId As String, ByVal onlyExists As String, Optional OnTime As String = "1980-01-01 00:00:00") As Integer
        Return GetCount("(" & getGoodSQLString(AgentId, onlyExists, OnTime, False) & ") GoodSQLString", "tovar_number", AgentId, "tovar")
    End Function

    ''' <summary>
    ''' Counts all goods for the agent with no incremental filter; errors are reported and yield 0.
    ''' </summary>
    Public Function GoodCount(ByVal AgentId As String, ByVal onlyExists As String) As Integer Implements ITCU.GoodCount
        Try
            Return GoodCountInner(AgentId, onlyExists)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same count limited to goods changed at or after OnTime, for incremental downloads.
    ''' </summary>
    Public Function GoodCountOnTime(ByVal AgentId As String, ByVal onlyExists As String, ByVal OnTime As String) As Integer Implements ITCU.GoodCountOnTime
        Try
            Return GoodCountInner(AgentId, onlyExists, OnTime)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Builds the goods query. Each good is joined to its unit and category, then left-joined to a
    ''' per-good subquery. That subquery sums reestr quantities (null kol counted as 0) and takes
    ''' the latest reestr edit date across every point linked to the agent through point_agent. The
    ''' left join keeps goods with no stock rows; their kol comes back NULL.
    ''' </summary>
    Protected Friend Shared Function getGoodSQLString(ByVal AgentId As String, onlyExists As Boolean, OnTime As String, isOrdered As Boolean) As String
        AgentId = CInt(AgentId).ToString()
        Dim GoodSQLString As String
        ' The connection is needed only to read the agent's flag and to detect the connection type
        ' for date syntax; it is closed before the string is returned.
        Dim TCUConnection As Connection = OpenTCUConnection()
        Dim WhereStr As String = ""
        ' Keeps only goods whose summed stock is positive. Goods with no reestr rows have a NULL
        ' ree_kol, and NULL > 0 is not true in SQL, so they drop out as well.
        If onlyExists Then
            WhereStr = " (ree_access_point.ree_kol > 0) "
        End If
        Dim AgentOnlySelectedCategory As Boolean = False
        Dim pointRst As Recordset
        pointRst = OpenRecordset("select * from point where point_number=" & AgentId, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If pointRst.RecordCount > 0 Then
            AgentOnlySelectedCategory = Nz(pointRst.Fields("agent_only_selected_categories").Value, False)
        End If
        pointRst.Close()
        If Not AgentOnlySelectedCategory Then
            GoodSQLString = "SELECT kat.kat_name, tovar.tovar_name  AS t_name, izmer.izmer_name, tovar.ves, tovar.objem, tovar.produced_by, " & _
                            " ree_access_point.ree_kol AS kol, tovar.cena_rozn_sprav as cena_rozn, tovar.cena_rozn_sprav, tovar.kol_in_pak,  " & _
                            " tovar.cena_rozn2, tovar.cena_rozn3, tovar.cena_rozn4, tovar.cena_rozn5, tovar.kol_default, " & _
                            " tovar.tovar_number, kat.kat_number, izmer.izmer_number, tovar.comment, tovar.tov_description, tovar.articul, 0 as MostImportantGoodsItem" & _
                            " FROM (izmer INNER JOIN (kat INNER JOIN (tovar Left JOIN " & _
                            " (SELECT reestr.tovar_number, Sum(case when kol is Null then 0 else kol end) as ree_kol, Max(reestr.last_edit_date) as reestr_last_edit_date FROM tovar INNER JOIN (reestr INNER JOIN point_agent ON reestr.point_number = point_agent.point_number) ON tovar.tovar_number = reestr.tovar_number WHERE (point_agent.agent_number= " & AgentId & ") group by reestr.tovar_number) " & _
                            " AS ree_access_point ON tovar.tovar_number = ree_access_point.tovar_number) ON  kat.kat_number = tovar.kat_number) ON izmer.izmer_number = tovar.izmer_number) "
        Else
            ' Same column list and joins as the unrestricted query, plus an inner join to
            ' kat_agent. The agent's own kat_agent rows are selected by the condition added to
            ' WhereStr below.
            GoodSQLString = "SELECT kat.kat_name, tovar.tovar_name  AS t_name, izmer.izmer_name, tovar.ves, tovar.objem, tovar.produced_by, " & _
                            " ree_access_point.ree_kol AS kol, tovar.cena_rozn_sprav as cena_rozn, tovar.cena_rozn_sprav, tovar.kol_in_pak,  " & _
                            " tovar.cena_rozn2, tovar.cena_rozn3, tovar.cena_rozn4, tovar.cena_rozn5, tovar.kol_default, " & _
                            " tovar.tovar_number, kat.kat_number, izmer.izmer_number, tovar.comment, tovar.tov_description, tovar.articul, 0 as MostImportantGoodsItem" & _
                            " FROM (izmer INNER JOIN (kat INNER JOIN (tovar Left JOIN " & _
                            " (SELECT reestr.tovar_number, Sum(case when kol is Null then 0 else kol end) as ree_kol, Max(reestr.last_edit_date) as reestr_last_edit_date FROM tovar INNER JOIN (reestr INNER JOIN point_agent ON reestr.point_number = point_agent.point_number) ON tovar.tovar_number = reestr.tovar_number WHERE (point_agent.agent_number= " & AgentId & ") group by reestr.tovar_number) " & _
                            " AS ree_access_point ON tovar.tovar_number = ree_access_point.tovar_number) ON  kat.kat_number = tovar.kat_number) ON izmer.izmer_number = tovar.izmer_number) " & _
                            " INNER JOIN kat_agent ON kat.kat_number = kat_agent.kat_number "
            ' "and" is added only after an existing condition. For example, onlyExists with agent
            ' 5 gives " (ree_access_point.ree_kol > 0) and(kat_agent.point_number = 5)".
            If Not String.IsNullOrEmpty(WhereStr) Then
                WhereStr &= "and"
            End If
            WhereStr &= "(kat_agent.point_number = " & AgentId & ")"
        End If
        '/* Will add datetime condition for incremental download */
        If Not OnTime.Equals("1980-01-01 00:00:00", StringComparison.OrdinalIgnoreCase) Then
            ' Any OnTime other than the default sentinel adds an incremental filter. A good
            ' qualifies if either its own last_edit_date or the latest reestr edit date of its
            ' stock is at or after OnTime.
            If Not String.IsNullOrEmpty(WhereStr) Then
                WhereStr &= "and"
            End If
            ' SQL Server's convert style 20 reads the 'yyyy-mm-dd hh:mi:ss' form, so OnTime must
            ' already be in that layout. Single quotes are doubled to keep the value inside the
            ' literal.
            If ConnectionExt.ConnectionType(TCUConnection) = ConnectionTypeEnum.SqlServer Then
                WhereStr &= String.Format("((tovar.last_edit_date>=convert(datetime, '{0}',20)) or (reestr_last_edit_date>=convert(datetime, '{0}',20)))", OnTime.Replace("'", "''"))
            Else
                ' For Access, OnTime is parsed with the current culture. It is then formatted
                ' while the thread culture is en-US, so the '/' and ':' in the custom format come
                ' out as those literal characters rather than the culture's separators, inside
                ' Access # date delimiters. The original culture is restored right after.
                Dim dt As DateTime = CType(OnTime, Date)
                Dim ci As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                Dim stroftime As String = Format(dt, "yyyy/MM/dd HH:mm:ss")
                Threading.Thread.CurrentThread.CurrentCulture = ci
                WhereStr &= String.Format("((tovar.last_edit_date>=#{0}#) or (reestr_last_edit_date>=#{0}#))", stroftime)
            End If
        End If
        ' The WHERE keyword is added only when at least one condition was collected; with none,
        ' the query returns every good joined to a unit and category.
        If Not String.IsNullOrEmpty(WhereStr) Then
            WhereStr = " where" & WhereStr
        End If

        GoodSQLString &= WhereStr
        ' List queries are ordered by tovar_number so that successive pages by AbsolutePosition
        ' see the same row order.
        If isOrdered Then
            GoodSQLString &= " order by tovar.tovar_number"
        End If
        TCUConnection.Close()
        Return GoodSQLString
    End Function

    ''' <summary>
    ''' Returns a page of goods. Database mode runs the ordered goods query; file mode reads
    ''' tovar_&lt;agent&gt;.xml. Both StartIndex and ItemCount at 0 or less returns every row.
    ''' Images are requested at 256 by 192, which takes the cached-image path in
    ''' WriteToGoodsItemFromRecordset. The serviceListener parameter receives the notification, and
    ''' callers pass the shared ServiceListener.
    ''' </summary>
    Public Function GetGoodPartialListInner(ByVal AgentId As String, ByVal StartIndex As String, ByVal ItemCount As String, ByVal onlyExists As String, serviceListener As ExchangeListener,
                                            Optional OnTime As String = "1980-01-01 00:00:00") As List(Of Good)
        Dim rst As Recordset = Nothing
        Dim cn As Connection = Nothing
        If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
            cn = OpenTCUConnection()
            rst = OpenRecordset(getGoodSQLString(AgentId, onlyExists, OnTime, True), cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        Else
            rst = OpenXMLRecordset(TCUPathToExchange() & "tovar_" & CInt(AgentId).ToString() & ".xml")
        End If
        Dim lst As List(Of Good) = New List(Of Good)()
        ' Checked before the all-rows branch, so an empty result with StartIndex 0 also returns an
        ' empty list here.
        If CInt(StartIndex) >= rst.RecordCount Then
            rst.Close()
            If cn IsNot Nothing Then cn.Close()
            Return lst
        End If
        Dim rcnt As Integer = rst.RecordCount
        Dim i As Integer = 0
        ' Both values 0 or less means "everything": the loop runs from the first record up to
        ' RecordCount.
        If CInt(StartIndex) <= 0 AndAlso CInt(ItemCount) <= 0 Then
            rst.MoveFirst()
            rcnt = rst.RecordCount
            Do While Not rst.EOF And i < rcnt
                lst.Add(WriteToGoodsItemFromRecordset(cn, rst, True, 256, 192))
                rst.MoveNext()
                i += 1
            Loop
            rst.Close()
            If cn IsNot Nothing Then
                cn.Close()
            End If
            serviceListener.GetGoodPartialList(System.Reflection.MethodInfo.GetCurrentMethod().Name, lst)
            Return lst
        End If

        ' AbsolutePosition is 1-based: StartIndex "0" is the first record.
        rst.AbsolutePosition = CInt(StartIndex) + 1

        ' The ItemCount string is converted implicitly; the loop then reads at most that many rows
        ' or stops at EOF.
        rcnt = ItemCount
        Do While Not rst.EOF And i < rcnt
            lst.Add(WriteToGoodsItemFromRecordset(cn, rst, True, 256, 192))
            rst.MoveNext()
            i += 1
        Loop
        rst.Close()
        If cn IsNot Nothing Then
            cn.Close()
        End If
        serviceListener.GetGoodPartialList(System.Reflection.MethodInfo.GetCurrentMethod().Name, lst)
        Return lst
    End Function

    ''' <summary>
    ''' Wrapper without a time filter; errors are reported and return Nothing.
    ''' </summary>
    Public Function GetGoodPartialList(ByVal AgentId As String, ByVal StartIndex As String, ByVal ItemCount As String, ByVal onlyExists As String) As List(Of Good) Implements ITCU.GetGoodPartialList
        Try
            Return GetGoodPartialListInner(AgentId, StartIndex, ItemCount, onlyExists, ServiceListener)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Wrapper passing OnTime for incremental download; errors are reported and return Nothing.
    ''' </summary>
    Public Function GetGoodPartialListOnTime(ByVal AgentId As String, ByVal StartIndex As String, ByVal ItemCount As String, ByVal onlyExists As String, ByVal OnTime As String) As List(Of Good) Implements ITCU.GetGoodPartialListOnTime
        Try
            Return GetGoodPartialListInner(AgentId, StartIndex, ItemCount, onlyExists, ServiceListener, OnTime)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches good image bytes in a way that depends on the connection type. On SQL Server it
    ''' reads the FieldName column (image1 or image1_cash) as binary. Otherwise FieldName is
    ''' ignored: tov_picture holds a file path whose bytes are read from disk, and an empty path or
    ''' an unreadable file gives Nothing. Any other exception also gives Nothing.
    ''' </summary>
    Private Function getGoodImage(ByVal TCUConnection As Connection, ByVal Id As Integer, ByVal FieldName As String) As Byte()
        Dim retVal As Byte() = Nothing
        Try
            If ConnectionExt.ConnectionType(TCUConnection) = ConnectionTypeEnum.SqlServer Then
                Dim rst As Recordset
                rst = OpenRecordset(String.Format("select tovar_number, {0} from tovar where tovar_number={1}", FieldName, Id.ToString()), TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                If (rst.RecordCount > 0) Then
                    Dim str As New ADODB.Stream
                    str.Type = ADODB.StreamTypeEnum.adTypeBinary
                    str.Open()
                    Dim fld As Object = rst.Fields(FieldName).Value
                    If Not IsDBNull(fld) Then
                        str.Write(fld)
                        retVal = fld
                    End If
                    str.Close()
                End If
                rst.Close()
            Else
                Dim rst As Recordset
                rst = OpenRecordset(String.Format("select tovar_number, tov_picture from tovar where tovar_number={0}", Id.ToString()), TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                If (rst.RecordCount > 0) Then
                    Dim ImageFileName As String
                    ImageFileName = Nz(rst.Fields("tov_picture").Value, "")
                    Dim Value As Byte() = Nothing
                    If Not String.IsNullOrEmpty(ImageFileName) Then
                        Try
                            Value = File.ReadAllBytes(ImageFileName)
                        Catch ex As System.Exception

                        End Try
                    End If
                    retVal = Value
                End If
                rst.Close()
            End If
        Catch
            retVal = Nothing
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Writes bytes into the FieldName column of one tovar row through an optimistic-lock
    ''' recordset, using AppendChunk and Update. With no matching row nothing is written. Every
    ''' exception is swallowed, so a failed cache write does not interrupt the caller.
    ''' </summary>
    Public Shared Sub SaveGoodImageToDB(ByVal TCUConnection As Connection, ByVal Id As Integer, ByVal FieldName As String, MyImage As Byte())
        Try
            Dim rst As Recordset
            rst = OpenRecordset(String.Format("select tovar_number, {0} from tovar where tovar_number={1}", FieldName, Id.ToString()), TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
            If (rst.RecordCount > 0) Then
                rst.Fields(FieldName).AppendChunk(MyImage)
                rst.Update()
            End If
            rst.Close()
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Maps the current row to a Good. The row needs tovar_number, t_name, kat_number, izmer_number
    ''' and MostImportantGoodsItem, which the goods, restaurant and recipe queries provide. Optional
    ''' numeric and text columns go through Nz with 0 or empty-string fallbacks. Images and barcodes
    ''' are loaded only in database mode.
    ''' </summary>
    Private Function WriteToGoodsItemFromRecordset(ByVal TCUConnection As Connection, rst As Recordset, WithImages As Boolean, ImageWidth As Integer, ImageHeight As Integer) As Good
        Dim goodItem As New Good
        With goodItem
            .Id = rst.Fields("tovar_number").Value
            .Name = rst.Fields("t_name").Value
            .GoodsCategoryId = rst.Fields("kat_number").Value
            .UOMId = rst.Fields("izmer_number").Value
            .Volume = Nz(rst.Fields("objem").Value, 0.0)
            .Weight = Nz(rst.Fields("ves").Value, 0.0)
            .ProducedBy = Nz(rst.Fields("produced_by").Value, "")
            .Comment = Nz(rst.Fields("comment").Value, "")
            .Description = Nz(rst.Fields("tov_description").Value, "")
            .GoodType = GoodTypeAction.typRegularGood
            .Quantity = Nz(rst.Fields("kol").Value, 0.0)
            .QuantityInPack = Nz(rst.Fields("kol_in_pak").Value, 0.0)
            .DefaultQuantity = Nz(rst.Fields("kol_default").Value, 0.0)
            .SKU = Nz(rst.Fields("articul").Value, "")
            ' Price1 comes from cena_rozn_sprav; the queries also expose that column as cena_rozn,
            ' which this mapper does not read.
            .Price1 = Nz(rst.Fields("cena_rozn_sprav").Value, 0.0)
            .Price2 = Nz(rst.Fields("cena_rozn2").Value, 0.0)
            .Price3 = Nz(rst.Fields("cena_rozn3").Value, 0.0)
            .Price4 = Nz(rst.Fields("cena_rozn4").Value, 0.0)
            .Price5 = Nz(rst.Fields("cena_rozn5").Value, 0.0)
            .MostImportantGoodsItem = rst.Fields("MostImportantGoodsItem").Value
            Try
                Dim fld As Byte() = Nothing
                ' Image work is wrapped so that any error is reported and the good is still
                ' returned, just without Image1.
                If WithImages AndAlso My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                    ' 256 by 192 is the cached size. image1_cash is tried first. If it is missing,
                    ' image1 is loaded, resized and cropped, then stored back into image1_cash for
                    ' later calls. Other positive sizes are resized on each call without caching.
                    ' A zero dimension sends the original image1.
                    If ImageWidth = 256 AndAlso ImageHeight = 192 Then
                        ' Image reads use the recordset's own ActiveConnection rather than the
                        ' TCUConnection parameter; for the recipe query the two refer to the same
                        ' connection.
                        fld = getGoodImage(rst.ActiveConnection, .Id, "image1_cash")
                        If fld IsNot Nothing Then
                            fld = ImageValueConverter.ResizeImageAndHorizontalCrop(fld, ImageWidth, ImageHeight)
                        End If
                    End If
                    If fld Is Nothing Then
                        fld = getGoodImage(rst.ActiveConnection, .Id, "image1")
                        If fld IsNot Nothing Then
                            If ImageWidth = 256 AndAlso ImageHeight = 192 Then
                                fld = ImageValueConverter.ResizeImageAndHorizontalCrop(fld, ImageWidth, ImageHeight)
                                SaveGoodImageToDB(rst.ActiveConnection, .Id, "image1_cash", fld)
                            ElseIf ImageHeight > 0 AndAlso ImageWidth > 0 Then
                                fld = ImageValueConverter.ResizeImageAndHorizontalCrop(fld, ImageWidth, ImageHeight)
                            End If
                        End If
                    End If

                    If fld IsNot Nothing Then
                        .Image1 = Convert.ToBase64String(fld)
                    End If
                End If
            Catch ex As System.Exception
                ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name)
            End Try

            ' Barcodes come from tovar_code rows with closed=0 and chk_disable=0, and entries
            ' whose tovar_bar_code is empty are skipped. In file mode the list stays empty. This
            ' query uses the TCUConnection parameter, which database-mode callers open.
            .listBarcodes = New List(Of Barcode)
            If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                Dim rstBarCode As Recordset
                rstBarCode = OpenRecordset("select * from tovar_code where (tovar_number=" & .Id & ")and(closed=0)and(chk_disable=0)", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                Do Until rstBarCode.EOF
                    Dim singleBarcode = New Barcode With {
                        .GoodId = goodItem.Id,
                        .Id = Nz(rstBarCode.Fields("tovar_code_number").Value, 0),
                        .Name = Nz(rstBarCode.Fields("tovar_bar_code").Value, "")
                        }
                    If Not String.IsNullOrEmpty(singleBarcode.Name) Then
                        .listBarcodes.Add(singleBarcode)
                    End If
                    rstBarCode.MoveNext()
                Loop

            End If

            ' State 0 marks the item as freshly read from the store.
            .State = 0
        End With
        Return goodItem
    End Function

#End Region

#Region "RestaurantMenu"

    ''' <summary>
    ''' Menu query: goods that have an OrdersRedirection row for the restaurant. A GoodsCategoryId
    ''' of 0 disables the category filter because "{0}=0" becomes "0=0". For example, 0 gives
    ''' "(kat.kat_number=0 or 0=0)", which is true for every row, while 12 gives "(kat.kat_number=12
    ''' or 12=0)". kol is the constant 0, and the column names match the goods query so
    ''' WriteToGoodsItemFromRecordset reads both.
    ''' </summary>
    Protected Friend Shared Function getRestaurantMenuSqlString(PointId As Integer, GoodsCategoryId As Integer) As String
        Return String.Format("SELECT kat.kat_name, tovar.tovar_name AS t_name, izmer.izmer_name, tovar.ves, tovar.objem, tovar.produced_by, " & _
                             "tovar.cena_rozn_sprav AS cena_rozn, tovar.cena_rozn_sprav, tovar.kol_in_pak, tovar.kol_default, 0 AS kol, tovar.cena_rozn2, tovar.cena_rozn3, tovar.cena_rozn4, tovar.cena_rozn5," & _
                             " tovar.tovar_number, kat.kat_number, izmer.izmer_number, tovar.comment, tovar.tov_description, tovar.articul, 0 as MostImportantGoodsItem " & _
                             " FROM (izmer INNER JOIN (kat INNER JOIN tovar ON kat.kat_number = tovar.kat_number) ON izmer.izmer_number = tovar.izmer_number)" & _
                             " INNER JOIN OrdersRedirection ON tovar.tovar_number = OrdersRedirection.tovar_number " & _
                             " where ((kat.kat_number={0} or {0}=0))and(restaurant_number={1})", GoodsCategoryId, PointId)
    End Function

    ''' <summary>
    ''' Categories having at least one redirected good for the restaurant; GROUP BY on the three
    ''' selected columns yields each category once, even when it holds many goods.
    ''' </summary>
    Protected Friend Shared Function getRestaurantGoodsCategoriesSqlString(PointId As Integer) As String
        Return String.Format("SELECT kat.kat_number, kat.kat_name, kat.ext_kat_name FROM (izmer INNER JOIN (kat INNER JOIN tovar ON kat.kat_number = tovar.kat_number) ON izmer.izmer_number = tovar.izmer_number) INNER JOIN OrdersRedirection ON tovar.tovar_number = OrdersRedirection.tovar_number where restaurant_number={0} GROUP BY kat.kat_number, kat.kat_name, kat.ext_kat_name", PointId)
    End Function

    ''' <summary>
    ''' One good by id, with the same columns as the menu query but no redirection filter, so any
    ''' good can be fetched.
    ''' </summary>
    Protected Friend Shared Function getRestaurantGoodsItemSqlString(Id As Integer) As String
        Return String.Format("SELECT kat.kat_name, tovar.tovar_name  AS t_name, izmer.izmer_name, tovar.ves, tovar.objem, tovar.produced_by, " & _
                            " tovar.cena_rozn_sprav as cena_rozn, tovar.cena_rozn_sprav, tovar.kol_in_pak, tovar.kol_default, 0 as kol, tovar.cena_rozn2, tovar.cena_rozn3, tovar.cena_rozn4, tovar.cena_rozn5," & _
                            " tovar.tovar_number, kat.kat_number, izmer.izmer_number, tovar.comment, tovar.tov_description, tovar.articul, 0 as MostImportantGoodsItem" & _
                            " FROM (izmer INNER JOIN (kat INNER JOIN tovar " & _
                            " ON kat.kat_number = tovar.kat_number) ON izmer.izmer_number = tovar.izmer_number) " & _
                            " where (tovar.tovar_number={0})", Id)
    End Function

    ''' <summary>
    ''' Returns the restaurant's menu ordered by name, optionally with images at the requested size.
    ''' File mode reads RestaurantMenu_&lt;point&gt;.xml. Unlike most list methods, errors are
    ''' rethrown as a WebFaultException with status BadRequest carrying a SimpleException, so the
    ''' client sees the failure.
    ''' </summary>
    Public Function GetRestaurantMenu(PointId As Integer, GoodsCategoryId As Integer, WithImages As Boolean, ImageWidth As Integer, ImageHeight As Integer) As System.Collections.Generic.List(Of Good) Implements ITCU.GetRestaurantMenu
        Try
            Dim rst As Recordset = Nothing
            Dim cn As Connection = Nothing
            If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                cn = OpenTCUConnection()
                rst = OpenRecordset(getRestaurantMenuSqlString(PointId, GoodsCategoryId) & " order by t_name", cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            Else
                rst = OpenXMLRecordset(TCUPathToExchange() & "RestaurantMenu_" & PointId & ".xml")
            End If
            Dim goodItemList As List(Of Good) = New List(Of Good)()
            Do Until rst.EOF
                goodItemList.Add(WriteToGoodsItemFromRecordset(cn, rst, WithImages, ImageWidth, ImageHeight))
                rst.MoveNext()
            Loop
            rst.Close()
            If cn IsNot Nothing Then
                cn.Close()
            End If
            ServiceListener.GetGoodPartialList(MethodInfo.GetCurrentMethod().Name, goodItemList)
            Return goodItemList
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Throw New WebFaultException(Of SimpleException)(New SimpleException(ex), Net.HttpStatusCode.BadRequest)
        End Try
    End Function

    ''' <summary>
    ''' Returns one good with its recipe ingredients, or Nothing when the id is not found; the
    ''' connection is closed on both paths. There is no handler, so database errors propagate to
    ''' WCF. Only the first recipe row for the good is used to load ingredients.
    ''' </summary>
    Public Function GetRestaurantGoodsItem(GoodId As Integer, PointId As Integer, WithImages As Boolean, ImageWidth As Integer, ImageHeight As Integer) As Good Implements ITCU.GetRestaurantGoodsItem
        Dim rst As Recordset = Nothing
        Dim cn As Connection = OpenTCUConnection()
        rst = OpenRecordset(getRestaurantGoodsItemSqlString(GoodId), cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If rst.RecordCount > 0 Then
            Dim goodItem As Good = WriteToGoodsItemFromRecordset(cn, rst, WithImages, ImageWidth, ImageHeight)
            goodItem.Description = Nz(rst.Fields("tov_description").Value, "")

            goodItem.listRecipe = New List(Of Good)
            Dim rstRecipeList As Recordset
            rstRecipeList = OpenRecordset("select * from recipe where tovar_number=" & GoodId, cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            If rstRecipeList.RecordCount > 0 Then
                Dim rstRecipeGoodList As Recordset
                ' tovar.* supplies the columns the mapper reads; the t_name alias and the constant
                ' MostImportantGoodsItem are added because the mapper reads those names.
                ' recipe_list.kol becomes each ingredient's Quantity.
                rstRecipeGoodList = OpenRecordset("select tovar.*, tovar.tovar_name as t_name, recipe_list.kol, 0 as MostImportantGoodsItem from recipe_list inner join tovar on recipe_list.tovar_number=tovar.tovar_number where recipe_number=" & CInt(rstRecipeList.Fields("recipe_number").Value), cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                Do Until rstRecipeGoodList.EOF
                    ' Ingredients are built without images; with WithImages False the size
                    ' arguments are not used.
                    Dim goodItemRecipeItem As Good = WriteToGoodsItemFromRecordset(cn, rstRecipeGoodList, False, 1, 1)
                    goodItem.listRecipe.Add(goodItemRecipeItem)
                    rstRecipeGoodList.MoveNext()
                Loop
            End If
            cn.Close()
            Return goodItem
        Else
            cn.Close()
            Return Nothing
        End If
    End Function

#End Region

#End Region

#Region "Contractors"

#Region "ContractorGroup"

    ''' <summary>
    ''' Counts contractor groups among the contractors this agent can see; an agent id of 0 or less
    ''' returns 0 without querying. The inner grouping yields one row per group number and name, and
    ''' GetCount counts those rows.
    ''' </summary>
    Public Function ContractorGroupCount(AgentId As String) As Integer Implements ITCU.ContractorGroupCount
        Try
            If CInt(AgentId) <= 0 Then
                Return 0
            End If
            Return GetCount("( select cli_group_number, cli_group_name from(" & getContractorSQLString(AgentId, CanUseRoutes(AgentId), "1980-01-01 00:00:00") & ") ContractorGroupSQLString group by cli_group_number, cli_group_name ) CG_grouped ", "cli_group_number", AgentId, "cli_group")
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Groups are derived from the agent's visible contractors, so only groups with at least one
    ''' visible contractor appear. File mode reads cli_group_&lt;agent&gt;.xml. Paging follows the
    ''' same 0-based StartIndex and 1-based AbsolutePosition rule as the other partial lists.
    ''' </summary>
    Public Function GetContractorGroupPartialList(AgentId As String, StartIndex As String, ItemCount As String) As List(Of ContractorGroup) Implements ITCU.GetContractorGroupPartialList
        Try
            Dim rst As Recordset = Nothing
            Dim cn As Connection = Nothing
            If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                cn = OpenTCUConnection()
                rst = OpenRecordset("select cli_group_number, cli_group_name from (" & getContractorSQLString(AgentId, CanUseRoutes(AgentId), "1980-01-01 00:00:00") & ") ContractorGroupSQLString group by cli_group_number, cli_group_name ", cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            Else
                rst = OpenXMLRecordset(TCUPathToExchange() & "cli_group_" & CInt(AgentId).ToString() & ".xml")
            End If
            Dim lst As New List(Of ContractorGroup)
            If CInt(StartIndex) >= rst.RecordCount Then
                rst.Close()
                If cn IsNot Nothing Then cn.Close()
                Return lst
            End If
            rst.AbsolutePosition = CInt(StartIndex) + 1
            Dim rcnt As Integer = CInt(ItemCount)
            Dim i As Integer = 0
            Do While Not rst.EOF And i < rcnt
                Dim [single] As New ContractorGroup
                [single].Id = rst.Fields("cli_group_number").Value
                [single].Name = rst.Fields("cli_group_name").Value
                lst.Add([single])

                rst.MoveNext()
                i += 1
            Loop
            rst.Close()
            If cn IsNot Nothing Then
                cn.Close()
            End If
            ServiceListener.GetContractorGroupPartialList(MethodInfo.GetCurrentMethod().Name, lst)
            Return lst
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Contractor"

    ''' <summary>
    ''' Builds the contractor query. A route agent sees contractors that have a delivery point on
    ''' one of the agent's routes; DISTINCT removes repeats when several route points match one
    ''' contractor. Other agents see every point with post&lt;&gt;0. Both forms end in a WHERE
    ''' condition, so the incremental filter below can be appended directly with "and(".
    ''' </summary>
    Protected Friend Shared Function getContractorSQLString(AgentId As String, UseRoutes As Boolean, OnTime As String) As String
        Dim TCUConnection As Connection = OpenTCUConnection()
        Dim ContractorSQLString As String = ""
        If UseRoutes Then
            ContractorSQLString = "SELECT DISTINCT point.name_point AS client_name, point.address, point.telefon, point.email, point.fax, kredit_on, ind_num, " & _
                                 " point.saldo, point.point_number AS client_number, point.cli_group_number, cli_group_name, DayZad, DayZadOn, kredit, discount_card_percent, discount_type " & _
                                 " FROM ((cli_group INNER JOIN point on cli_group.cli_group_number=point.cli_group_number) inner join delive_point ON point.point_number = " & _
                                 " delive_point.point_number) INNER JOIN (route_agent INNER JOIN route_point ON " & _
                                 " route_agent.route_number = route_point.route_number) ON " & _
                                 " delive_point.delive_point_number = route_point.delive_point_number " & _
                                 " WHERE (route_agent.point_number = " & AgentId & ")"
        Else
            ContractorSQLString = "SELECT point.name_point AS client_name, point.address, point.telefon, point.email, point.fax, kredit_on, ind_num, " & _
                                 " point.saldo, point.point_number AS client_number, point.cli_group_number, cli_group_name, DayZad, DayZadOn, kredit, discount_card_percent, discount_type " & _
                                 " FROM cli_group INNER JOIN point on cli_group.cli_group_number=point.cli_group_number where (point.post<>0)"
        End If
        '/* Will add datetime condition for incremental download */
        If Not OnTime.Equals("1980-01-01 00:00:00", StringComparison.OrdinalIgnoreCase) Then
            ' An OnTime other than the sentinel adds last_edit_date >= OnTime: convert style 20 on
            ' SQL Server, or for Access an en-US MM/dd/yyyy HH:mm:ss literal inside # delimiters,
            ' with the thread culture restored afterwards.
            If ConnectionExt.ConnectionType(TCUConnection) = ConnectionTypeEnum.SqlServer Then
                ContractorSQLString &= "and(last_edit_date>= convert(datetime, '" & OnTime.Replace("'", "''") & "',20))"
            Else
                Dim dt As DateTime = CType(OnTime, Date)
                Dim ci As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                Dim stroftime As String = Format(dt, "MM/dd/yyyy HH:mm:ss")
                Threading.Thread.CurrentThread.CurrentCulture = ci
                ContractorSQLString &= "and(last_edit_date>=#" & stroftime & "#)"
            End If
        End If
        TCUConnection.Close()
        Return ContractorSQLString
    End Function

    ''' <summary>
    ''' Counts contractors for the agent; the query is wrapped as a derived table named
    ''' ContractorSQLString and counted on client_number.
    ''' </summary>
    Private Function ContractorCountInner(AgentId As String, Optional OnTime As String = "1980-01-01 00:00:00") As Integer
        Return GetCount("(" & getContractorSQLString(AgentId, CanUseRoutes(AgentId), OnTime) & ") ContractorSQLString", "client_number", AgentId, "contractor")
    End Function

    Public Function ContractorCountOnTime(AgentId As String, OnTime As String) As Integer Implements ITCU.ContractorCountOnTime
        Try
            Return ContractorCountInner(AgentId, OnTime)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function

    Public Function ContractorCount(AgentId As String) As Integer Implements ITCU.ContractorCount
        Try
            Return ContractorCountInner(AgentId)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Maps one row to a Contractor. client_number, client_name, cli_group_number, kredit_on and
    ''' DayZadOn are assigned without Nz, so those columns must be non-null. The remaining fields
    ''' fall back to 0 or an empty string. State 0 marks the item as unchanged.
    ''' </summary>
    Private Function GetContractorItemFromRecordset(rst As Recordset) As Contractor
        Dim [single] As New Contractor
        With [single]
            .Id = rst.Fields("client_number").Value
            .Name = rst.Fields("client_name").Value
            .ContractorGroupId = rst.Fields("cli_group_number").Value
            .Address = Nz(rst.Fields("address").Value, "")
            .DaysOfPendingPaymentMaxValue = Nz(rst.Fields("DayZad").Value, 0)
            .DebtLimitationMaxValue = Nz(rst.Fields("kredit").Value, 0.0)
            .DiscountPercent = Nz(rst.Fields("discount_card_percent").Value, 0.0)
            .DiscountType = Nz(rst.Fields("discount_type").Value, 0)
            .EMail = Nz(rst.Fields("email").Value, "")
            .Fax = Nz(rst.Fields("fax").Value, "")
            .IsDebtLimitationSet = rst.Fields("kredit_on").Value
            .IsPendingPaymentLimitationSet = rst.Fields("DayZadOn").Value
            .Saldo = Nz(rst.Fields("saldo").Value, 0.0)
            .TaxId = Nz(rst.Fields("ind_num").Value, "")
            .Telephone = Nz(rst.Fields("telefon").Value, "")
            .State = 0
        End With
        Return [single]
    End Function

    ''' <summary>
    ''' Writes the contractor into the recordset's current row, which may be new or existing, and
    ''' sets post to True so the row matches the post&lt;&gt;0 filters in the read queries. After
    ''' Update, Resync fetches the stored row so point_number, including a newly assigned one, is
    ''' copied into contractor.Id. Delivery points are then upserted under that Id, and their ids
    ''' are written back into the passed objects.
    ''' </summary>
    Private Sub WriteContractorItemToRecordset(rst As Recordset, contractor As Contractor, ByVal TCUConnection As Connection)
        With contractor
            rst.Fields("name_point").Value = .Name
            rst.Fields("post").Value = True
            rst.Fields("cli_group_number").Value = .ContractorGroupId
            rst.Fields("address").Value = .Address
            rst.Fields("DayZad").Value = .DaysOfPendingPaymentMaxValue
            rst.Fields("kredit").Value = .DebtLimitationMaxValue
            rst.Fields("discount_card_percent").Value = .DiscountPercent
            rst.Fields("discount_type").Value = .DiscountType
            rst.Fields("email").Value = .EMail
            rst.Fields("fax").Value = .Fax
            rst.Fields("kredit_on").Value = .IsDebtLimitationSet
            rst.Fields("DayZadOn").Value = .IsPendingPaymentLimitationSet
            rst.Fields("saldo").Value = .Saldo
            rst.Fields("ind_num").Value = .TaxId
            rst.Fields("telefon").Value = .Telephone
            ' last_edit_date feeds the OnTime filter in getContractorSQLString, so an edited
            ' contractor is included in the next incremental download.
            rst.Fields("last_edit_date").Value = GetNowFromDataBase(rst.ActiveConnection)
            rst.Update()
            rst.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
            contractor.Id = rst.Fields("point_number").Value
            If .listDeliveryPoints IsNot Nothing Then
                For Each dp As DeliveryPoint In .listDeliveryPoints
                    Dim rstDeliveryPointRecordset As Recordset
                    ' Matching on both the delivery point id and the owner means an id that
                    ' belongs to another contractor is not touched; a new row is added instead,
                    ' and its assigned id replaces dp.Id after Resync.
                    rstDeliveryPointRecordset = OpenRecordset("select * from delive_point where (delive_point_number=" & dp.Id & ")and(point_number=" & contractor.Id & ")", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                    If rstDeliveryPointRecordset.RecordCount <= 0 Then
                        rstDeliveryPointRecordset.AddNew()
                    End If
                    dp.ContractorId = contractor.Id
                    rstDeliveryPointRecordset.Fields("point_number").Value = dp.ContractorId
                    rstDeliveryPointRecordset.Fields("delive_address").Value = dp.Name
                    rstDeliveryPointRecordset.Update()
                    rstDeliveryPointRecordset.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
                    dp.Id = rstDeliveryPointRecordset.Fields("delive_point_number").Value
                    rstDeliveryPointRecordset.Close()
                    rstDeliveryPointRecordset = Nothing
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Access returns the local Date.Now; any other connection asks the server for getutcdate(),
    ''' which is UTC. The timestamps stored for the two kinds of store are therefore on different
    ''' clocks.
    ''' </summary>
    Private Function GetNowFromDataBase(ByVal TCUConnection As Connection) As DateTime
        If GetConnectionType(TCUConnection.ConnectionString) = TCUConnectionType.MSAccess Then
            Return Date.Now()
        Else
            Dim rst As Recordset
            rst = OpenRecordset("select getutcdate() as my_date", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            Return rst.Fields("my_date").Value
        End If
    End Function

    ''' <summary>
    ''' Reads agent_use_routes from the agent's point row. It returns False when there is no row and
    ''' in file mode. AgentId is an Integer, so string callers are converted implicitly. Finally
    ''' closes the recordset and connection even if reading the flag throws.
    ''' </summary>
    Private Function CanUseRoutes(AgentId As Integer) As Boolean
        If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
            Dim TCUConnection As Connection = OpenTCUConnection()
            Dim pointRst As Recordset
            pointRst = OpenRecordset("select * from point where point_number=" & AgentId, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            Try
                If pointRst.RecordCount > 0 Then
                    Return pointRst.Fields("agent_use_routes").Value
                Else
                    Return False
                End If
            Finally
                pointRst.Close()
                TCUConnection.Close()
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a page of contractors, each with its delivery points and with the approved documents
    ''' of recent days. DocumentPeriod sets the window length in days, and SettlementsByAgent limits
    ''' documents to the agent. LoadDocumentBody and LoadPurchasePrices control detail lines and
    ''' purchase amounts. Every flag and number arrives as text and is converted with CInt, CType or
    ''' CBool.
    ''' </summary>
    Private Function GetContractorPartialListInner(ByVal AgentId As String, ByVal StartIndex As String, ByVal ItemCount As String, ByVal DocumentPeriod As String, ByVal SettlementsByAgent As String,
                                                    Optional OnTime As String = "1980-01-01 00:00:00", Optional LoadDocumentBody As String = "True", Optional LoadPurchasePrices As String = "True") As List(Of Contractor)
        Dim contractorItemList As New List(Of Contractor)()
        If CInt(AgentId) <= 0 Then
            Return contractorItemList
        End If
        Dim rstc As Recordset = Nothing
        Dim cn As Connection = Nothing
        If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
            cn = OpenTCUConnection()
            rstc = OpenRecordset(getContractorSQLString(AgentId, CanUseRoutes(AgentId), OnTime), cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        Else
            rstc = OpenXMLRecordset(TCUPathToExchange() & "contractor_" & CInt(AgentId).ToString() & ".xml")
        End If
        ' A start past the end returns the empty list and closes what was opened.
        If CInt(StartIndex) >= rstc.RecordCount Then
            rstc.Close()
            If cn IsNot Nothing Then cn.Close()
            Return contractorItemList
        End If
        ' 1-based AbsolutePosition; i holds ItemCount and j counts rows taken.
        rstc.AbsolutePosition = CInt(StartIndex) + 1
        Dim i As Integer
        i = ItemCount
        Dim j As Integer = 0

        Dim rstdp As Recordset = Nothing
        If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
            rstdp = OpenRecordset("select * from delive_point", cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        End If
        ' DateTrue is 0 when there is no connection (file mode) or when the connection type
        ' compares equal to MSAccess, and -1 otherwise; it shifts the whole document window in OLE
        ' day numbers.
        Dim DateTrue As Integer = -1
        If cn Is Nothing OrElse ConnectionExt.ConnectionType(cn) = TCUConnectionType.MSAccess Then
            DateTrue = 0
        Else
            DateTrue = -1
        End If
        Dim dateTo, dateFROM As Double
        ' The window is expressed as OLE serial days. With DocumentPeriod "30" and DateTrue 0,
        ' dateTo is the serial of today's midnight and dateFROM that value minus 30. With DateTrue
        ' -1, both move one day earlier. Str writes the numbers with a '.' decimal point
        ' regardless of culture.
        dateTo = Date.Now().Date.ToOADate() + DateTrue
        dateFROM = Date.Now().Date.ToOADate() + DateTrue - CType(DocumentPeriod, Integer)
        Dim AgentString As String = ""
        ' When SettlementsByAgent converts to True, documents are further limited to agent_number
        ' equal to the agent; text that is not a Boolean throws.
        If CType(SettlementsByAgent, Boolean) Then
            AgentString = "and(agent_number=" & AgentId & ")"
        End If
        Dim rstd As Recordset = Nothing
        If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
            rstd = OpenRecordset("select * from nakl where (date_utv>= " & Str(dateFROM) & ")and(date_utv<= " & Str(dateTo) & ")and(utv<>0)" & AgentString & "and((nakl_type=0)or(nakl_type=1)or(nakl_type=7)or(nakl_type=8)or(nakl_type=16))", cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            Try
                Dim dummy As Integer = rstd.RecordCount
            Catch
            End Try
        End If


        Do While Not rstc.EOF And j < i
            Dim contractorItem As Contractor = GetContractorItemFromRecordset(rstc)
            With contractorItem
                If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                    ' In database mode each contractor's delivery points are queried separately.
                    ' In file mode delive_point_<agent>.xml is reopened for each contractor and
                    ' filtered by its id.
                    rstdp = OpenRecordset("select * from delive_point where point_number=" & .Id, cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                Else
                    rstdp = OpenXMLRecordset(TCUPathToExchange() & "delive_point_" & CInt(AgentId).ToString() & ".xml")
                    ' ADO's Filter narrows the visible rows, and RecordCount and EOF below respect
                    ' it.
                    rstdp.Filter = "point_number=" & .Id
                End If
                .listDeliveryPoints = New List(Of DeliveryPoint)
                If rstdp.RecordCount > 0 Then
                    Do While Not rstdp.EOF
                        .listDeliveryPoints.Add(New DeliveryPoint With {
                            .Id = rstdp.Fields("delive_point_number").Value,
                            .Name = Nz(rstdp.Fields("delive_address").Value, ""),
                            .ContractorId = Nz(rstdp.Fields("point_number").Value, 0)
                        })
                        rstdp.MoveNext()
                    Loop
                End If
                rstdp.Close()

                .listDocuments = New List(Of Document)
                If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                    ' Approved documents (utv<>0) for this contractor within the window, of types
                    ' 0, 1, 7, 8, 16 and 18; file mode reads nakl_vzr_<agent>.xml filtered by
                    ' point2_number.
                    rstd = OpenRecordset("select * from nakl where (date_utv>= " & Str(dateFROM) & ")and(date_utv<= " & Str(dateTo) & ")and(point2_number=" & .Id & ")and(utv<>0)" & AgentString & "and((nakl_type=0)or(nakl_type=1)or(nakl_type=7)or(nakl_type=8)or(nakl_type=16)or(nakl_type=18))", cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                Else
                    rstd = OpenXMLRecordset(TCUPathToExchange() & "nakl_vzr_" & CInt(AgentId).ToString() & ".xml")
                    rstd.Filter = "point2_number=" & .Id
                End If
                If rstd.RecordCount > 0 Then
                    Do While Not rstd.EOF
                        Dim Document As New Document
                        With Document
                            .ContractorId = Nz(contractorItem.Id, 0)
                            ' A null date_utv or date_nakl falls back to a fixed literal date;
                            ' both are sent as "yyyy-MM-dd HH:mm:ss" text.
                            Dim dateOfOperation As Date = Nz(rstd.Fields("date_utv").Value, CDate("01/01/1980"))
                            .DateOfApprove = Format(dateOfOperation, "yyyy-MM-dd HH:mm:ss")
                            Dim dateCreated As Date = Nz(rstd.Fields("date_nakl").Value, CDate("01/01/1980"))
                            .DateOfCreate = Format(dateCreated, "yyyy-MM-dd HH:mm:ss")
                            .DeliveryPointId = Nz(rstd.Fields("delive_point_number").Value, 0)
                            .DocumentNumber = Nz(rstd.Fields("doc_number").Value, "")
                            ' Maps nakl_type codes: 0 and 23 to sale, 1 and 16 to sale return, 7
                            ' to cash withdrawal, 8 to cash deposit, and 18 together with any
                            ' other code to customer order.
                            Select Case CInt(rstd.Fields("nakl_type").Value)
                                Case 0
                                    .DocumentType = DocumentTypeAction.typSale
                                Case 1
                                    .DocumentType = DocumentTypeAction.typSaleReturn
                                Case 7
                                    .DocumentType = DocumentTypeAction.typCashWithdrawal
                                Case 8
                                    .DocumentType = DocumentTypeAction.typCashDeposit
                                Case 16
                                    .DocumentType = DocumentTypeAction.typSaleReturn
                                Case 18
                                    .DocumentType = DocumentTypeAction.typCustomerOrder
                                Case 23
                                    .DocumentType = DocumentTypeAction.typSale
                                Case Else
                                    .DocumentType = DocumentTypeAction.typCustomerOrder
                            End Select

                            ' Customer orders take their amount from sum_rozn. Other documents
                            ' take sum_vzr, and when LoadPurchasePrices is True they also take
                            ' PurchaseAmount from sum_opt.
                            If .DocumentType = DocumentTypeAction.typCustomerOrder Then
                                .Amount = Nz(rstd.Fields("sum_rozn").Value, 0.0)
                            Else
                                .Amount = Nz(rstd.Fields("sum_vzr").Value, 0.0)
                                If CBool(LoadPurchasePrices) Then
                                    .PurchaseAmount = Nz(rstd.Fields("sum_opt").Value, 0.0)
                                End If
                            End If

                            ' AmountPaid is Amount minus sum_opl; for example, Amount 100 with
                            ' sum_opl 30 gives 70.
                            .AmountPaid = .Amount - Nz(rstd.Fields("sum_opl").Value, 0.0)
                            .Id = rstd.Fields("nakl_number").Value
                            .SourceDocumentId = Nz(rstd.Fields("source_number").Value, 0)

                            .Status = DocumentStatusAction.docOK

                            .SupportingDocument = Nz(rstd.Fields("osn").Value, "")

                            .Notes = Nz(rstd.Fields("prim").Value, "")
                            .TopDocumentId = Nz(rstd.Fields("bundle_nakl_number").Value, 0)
                            .detail = New List(Of DocumentDetail)
                            ' Detail lines are loaded only when LoadDocumentBody is True, in
                            ' database mode, and for orders, sales and returns. Cash documents and
                            ' file-mode documents keep an empty detail list.
                            If CBool(LoadDocumentBody) Then
                                If My.Settings.TCUConnectionType = TCUExchangeType.Database AndAlso (.DocumentType = DocumentTypeAction.typCustomerOrder Or .DocumentType = DocumentTypeAction.typSale Or .DocumentType = DocumentTypeAction.typSaleReturn) Then
                                    Dim rstLines As Recordset
                                    rstLines = OpenRecordset("select * from list where nakl_number=" & Document.Id, cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                                    Do Until rstLines.EOF
                                        Dim DocumentLine As DocumentDetail = New DocumentDetail()
                                        With DocumentLine
                                            .Id = Nz(rstLines.Fields("list_number").Value, 0)
                                            .CurrentQuantity = 0
                                            .Discount = Nz(rstLines.Fields("sum_skid").Value, 0.0)
                                            .DocumentId = Nz(rstLines.Fields("nakl_number").Value, 0)
                                            .GoodId = Nz(rstLines.Fields("tovar_number").Value, 0)
                                            ' Line purchase prices from cena_opt follow the same
                                            ' LoadPurchasePrices switch as the header's
                                            ' PurchaseAmount.
                                            If CBool(LoadPurchasePrices) Then
                                                .PurchasePrice = Nz(rstLines.Fields("cena_opt").Value, 0.0)
                                            End If
                                            .CurrentQuantity = Nz(rstLines.Fields("kol_current").Value, 0.0)
                                            .Quantity = Nz(rstLines.Fields("kol").Value, 0.0)
                                            .QuantityInPack = Nz(rstLines.Fields("kol_in_pak").Value, 0.0)
                                            .QuantityPack = Nz(rstLines.Fields("kol_pak").Value, 0.0)
                                            .QuantityAdd = Nz(rstLines.Fields("kol_add").Value, 0.0)
                                            .SalePrice = Nz(rstLines.Fields("cena_rozn").Value, 0.0)
                                        End With
                                        Document.detail.Add(DocumentLine)
                                        rstLines.MoveNext()
                                    Loop
                                    rstLines.Close()
                                End If
                            End If
                        End With
                        contractorItem.listDocuments.Add(Document)
                        rstd.MoveNext()
                    Loop
                End If
                rstd.Close()
            End With
            contractorItemList.Add(contractorItem)
            rstc.MoveNext()
            j += 1
        Loop
        rstc.Close()
        If cn IsNot Nothing Then cn.Close()
        ServiceListener.GetContractorPartialList(MethodInfo.GetCurrentMethod().Name, contractorItemList)
        Return contractorItemList
    End Function

    ''' <summary>
    ''' Wrapper with default OnTime and with both document-body and purchase-price loading on;
    ''' errors are reported and return Nothing.
    ''' </summary>
    Public Function GetContractorPartialList(ByVal AgentId As String, ByVal StartIndex As String, ByVal ItemCount As String, ByVal DocumentPeriod As String, ByVal SettlementsByAgent As String) As List(Of Contractor) Implements ITCU.GetContractorPartialList
        Try

            Return GetContractorPartialListInner(AgentId, StartIndex, ItemCount, DocumentPeriod, SettlementsByAgent)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Variant for incremental download. LoadDocumentBody and LoadPurchasePrices are text such as
    ''' "True" or "False", converted with CBool inside.
    ''' </summary>
    Public Function GetContractorPartialListOnTime(ByVal AgentId As String, ByVal StartIndex As String, ByVal ItemCount As String, ByVal DocumentPeriod As String, ByVal SettlementsByAgent As String,
                                        OnTime As String, LoadDocumentBody As String, LoadPurchasePrices As String) As List(Of Contractor) Implements ITCU.GetContractorPartialListOnTime
        Try
            Return GetContractorPartialListInner(AgentId, StartIndex, ItemCount, DocumentPeriod, SettlementsByAgent, OnTime, LoadDocumentBody, LoadPurchasePrices)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one contractor with post&lt;&gt;0, or Nothing when none matches. Errors propagate,
    ''' while Finally still closes the recordset and connection.
    ''' </summary>
    Public Function GetContractorItem(ContractorId As Integer) As Contractor Implements ITCU.GetContractorItem
        Dim rst As Recordset = Nothing
        Dim cn As Connection = OpenTCUConnection()
        rst = OpenRecordset(getContractorItemSqlString(ContractorId), cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        Try
            If rst.RecordCount > 0 Then
                Return GetContractorItemFromRecordset(rst)
            Else
                Return Nothing
            End If
        Finally
            rst.Close()
            cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' The aliases come before "*" so the mapper finds client_name and client_number alongside the
    ''' raw point columns it also reads.
    ''' </summary>
    Protected Friend Shared Function getContractorItemSqlString(Id As Integer) As String
        Return String.Format("SELECT name_point as client_name, point_number as client_number, * FROM point where (point_number={0})and(post<>0)", Id)
    End Function

#End Region

#End Region

#Region "Documents"

    ''' <summary>
    ''' The serializer is built from the runtime type (for example List(Of Document)) because
    ''' XmlSerializer cannot handle an interface type such as IEnumerable. File.CreateText replaces
    ''' any existing file of that name.
    ''' </summary>
    Private Sub SaveCollection(ByVal MyList As IEnumerable(Of BaseEntityClass), ByVal FileName As String)
        Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(MyList.[GetType]())
        Using sw As StreamWriter = File.CreateText(FileName)
            xmlSerializer.Serialize(sw, MyList)
        End Using
    End Sub


    ''' <summary>
    ''' Stores posted documents. In database mode each document's agent is checked, orders and sales
    ''' are split across the agent's points by stock, and each cash document becomes one record. In
    ''' file mode the whole list is serialized. Documents are written one by one, so those before a
    ''' failing one stay stored. The failure is reported and rethrown as BadRequest with a
    ''' PrxSimpleException carrying the version string.
    ''' </summary>
    Public Sub PostDocumentList(ByVal PartialList As System.Collections.Generic.List(Of Document)) Implements ITCU.PostDocumentList
        Try
            If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                Dim TCUConnection As Connection = OpenTCUConnection()
                Dim rstNakl As Recordset
                Dim rstList As Recordset
                ' The rate is read once per call; CurrencyRate never returns 0, so the dollar
                ' columns below can divide by it.
                Dim CurrencyRateValue As Double = CurrencyRate(TCUConnection)

                Dim strPointWhere As String = ""
                For Each Document As Document In PartialList
                    Dim intAgentId As Integer = Document.AgentId
                    ' A document without a positive agent id aborts the whole request with a
                    ' localized message.
                    If intAgentId <= 0 Then
                        Throw New Exception(My.Resources.CommonTranslator.msgAgentNotSet)
                    End If
                    Dim rstAgent As Recordset
                    rstAgent = OpenRecordset("select * from point where point_number=" & intAgentId, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                    If rstAgent.RecordCount <= 0 Then
                        Throw New Exception(String.Format(My.Resources.CommonTranslator.msgAgentNotFound, intAgentId.ToString()))
                    End If

                    If Document.DocumentType = DocumentTypeAction.typCustomerOrder Or Document.DocumentType = DocumentTypeAction.typSale Then
                        Dim rstPoint As Recordset
                        ' The agent's points are ordered by point_agent_number. That order decides
                        ' which point receives a newly created zero-stock reestr row: the point
                        ' whose pass runs first.
                        rstPoint = OpenRecordset("select * from point_agent where agent_number=" & intAgentId & " order by point_agent_number", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                        If rstPoint.RecordCount <= 0 Then
                            Throw New Exception(My.Resources.CommonTranslator.msgPointLIstNotSet)
                        End If
                        strPointWhere = ""
                        rstPoint.MoveFirst()
                        Do Until rstPoint.EOF
                            If strPointWhere <> "" Then
                                strPointWhere &= " or "
                            End If
                            ' For points 3 and 4 this builds "and((point_number=3) or
                            ' (point_number=4))", which restricts the stock lookup to the agent's
                            ' points.
                            strPointWhere &= "(point_number=" & CType(rstPoint.Fields("point_number").Value, Integer) & ")"
                            rstPoint.MoveNext()
                        Loop
                        If strPointWhere <> "" Then
                            strPointWhere = "and(" & strPointWhere & ")"
                        End If

                        rstPoint.MoveFirst()
                        Dim nakl_number As Integer = 0

                        ' One pass per point. nakl_number is reset so each point gets its own
                        ' header, which is created lazily when the first line is assigned to that
                        ' point. A point that receives no lines gets no document.
                        Do Until rstPoint.EOF
                            nakl_number = 0

                            For Each dItem As DocumentDetail In Document.detail
                                Dim rstReestr As Recordset
                                ' Reads stock rows for the good across all the agent's points,
                                ' largest kol first and ties broken by the newest reestr_number;
                                ' the top row decides which point fills the line. For example,
                                ' with the good at point 3 with kol 5 and at point 4 with kol 10,
                                ' the line goes to point 4's document and point 3's pass skips it.
                                rstReestr = OpenRecordset("select reestr.*, tovar.tovar_name, tovar.ves, tovar.objem from reestr inner join tovar on reestr.tovar_number=tovar.tovar_number where (reestr.tovar_number=" & dItem.GoodId & ")" & strPointWhere & " order by kol desc, reestr_number desc", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                                ' Crash 'less' search when there is no reestr
                                If rstReestr.RecordCount <= 0 Then
                                    ' With no stock row anywhere, a zero-quantity row is created
                                    ' at the point of the current pass, priced at the line's sale
                                    ' price, so the line can still be placed. Later passes find
                                    ' this row and do not create another.
                                    Dim rstr As ADODB._Recordset
                                    rstr = OpenRecordset("select * from reestr where reestr_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                                    rstr.AddNew()
                                    rstr.Fields("tovar_number").Value = dItem.GoodId
                                    rstr.Fields("point_number").Value = CType(rstPoint.Fields("point_number").Value, Integer)
                                    rstr.Fields("cena_rozn").Value = dItem.SalePrice
                                    rstr.Fields("cena_dol").Value = dItem.SalePrice / CurrencyRateValue
                                    rstr.Fields("kol").Value = 0
                                    rstr.Fields("last_edit_date").Value = GetNowFromDataBase(TCUConnection)
                                    rstr.Update()
                                    rstr.Close()
                                End If
                                ' Requery makes the newly added row visible to this recordset
                                ' before the top row is checked.
                                rstReestr.Requery()
                                If rstReestr.RecordCount > 0 Then
                                    rstReestr.MoveFirst()
                                    If CType(rstReestr.Fields("point_number").Value, Integer) = CType(rstPoint.Fields("point_number").Value, Integer) Then
                                        ' The header is created on the first line assigned to this
                                        ' point. An order becomes type 18 with approval taken from
                                        ' AutomaticallyApproveCustomerOrders and the agent's
                                        ' co_articl_number. A sale becomes type 0, unapproved,
                                        ' with si_articl_number.
                                        If nakl_number = 0 Then
                                            rstNakl = OpenRecordset("select * from nakl where nakl_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                                            rstNakl.AddNew()
                                            rstNakl.Fields("doc_number").Value = Document.DocumentNumber
                                            If Document.DocumentType = DocumentTypeAction.typCustomerOrder Then
                                                rstNakl.Fields("nakl_type").Value = 18
                                                rstNakl.Fields("utv").Value = My.Settings.AutomaticallyApproveCustomerOrders
                                                rstNakl.Fields("articl_number").Value = rstAgent.Fields("co_articl_number").Value
                                            Else
                                                rstNakl.Fields("nakl_type").Value = 0
                                                rstNakl.Fields("utv").Value = False
                                                rstNakl.Fields("articl_number").Value = rstAgent.Fields("si_articl_number").Value
                                            End If
                                            rstNakl.Fields("point1_number").Value = rstPoint.Fields("point_number").Value
                                            rstNakl.Fields("point2_number").Value = Document.ContractorId
                                            ' Both the approval date and the document date come
                                            ' from DateOfApprove, parsed with the server's current
                                            ' culture.
                                            rstNakl.Fields("date_utv").Value = Date.Parse(Document.DateOfApprove)
                                            rstNakl.Fields("date_nakl").Value = Date.Parse(Document.DateOfApprove)
                                            If Document.SupportingDocument = "" Then
                                                rstNakl.Fields("osn").Value = My.Resources.CommonTranslator.txtSupportingDocument
                                            Else
                                                rstNakl.Fields("osn").Value = Document.SupportingDocument
                                            End If
                                            If String.IsNullOrEmpty(Document.Notes) Then
                                                ' Empty notes are stored as a single space rather
                                                ' than an empty value.
                                                rstNakl.Fields("prim").Value = " "
                                            Else
                                                rstNakl.Fields("prim").Value = Document.Notes
                                            End If
                                            rstNakl.Fields("sum_rozn").Value = Document.Amount
                                            rstNakl.Fields("sum_dol").Value = Document.Amount / CurrencyRateValue
                                            rstNakl.Fields("kurs").Value = CurrencyRateValue
                                            rstNakl.Fields("sys_kurs").Value = CurrencyRateValue
                                            rstNakl.Fields("cena_rozn_select").Value = 0
                                            rstNakl.Fields("rash_prih").Value = Document.getDirection()
                                            rstNakl.Fields("delive_point_number").Value = Document.DeliveryPointId
                                            rstNakl.Fields("agent_number").Value = intAgentId
                                            rstNakl.Fields("bundle_nakl_number").Value = 0
                                            If Not String.IsNullOrEmpty(Document.DocumentGuid) Then
                                                Try
                                                    rstNakl.Fields("DocumentGuid").Value = "{" & Document.DocumentGuid & "}"
                                                Catch ex As System.Exception
                                                End Try
                                            End If
                                            If Not String.IsNullOrEmpty(Document.TopDocumentGuid) Then
                                                Try
                                                    rstNakl.Fields("TopDocumentGuid").Value = "{" & Document.TopDocumentGuid & "}"
                                                Catch ex As System.Exception
                                                End Try
                                            End If
                                            rstNakl.Update()
                                            ' Resync reads back the stored row so the assigned
                                            ' nakl_number can be used for the lines.
                                            rstNakl.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
                                            nakl_number = rstNakl.Fields("nakl_number").Value
                                            rstNakl.Close()
                                        End If
                                        rstList = OpenRecordset("select * from list where list_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                                        rstList.AddNew()
                                        rstList.Fields("nakl_number").Value = nakl_number
                                        rstList.Fields("tovar_number").Value = dItem.GoodId
                                        If Document.DocumentType = DocumentTypeAction.typSale Then
                                            ' Only sales link each line to the chosen stock row
                                            ' through reestr_number.
                                            rstList.Fields("reestr_number").Value = rstReestr.Fields("reestr_number").Value
                                        End If
                                        ' A non-positive pack size is replaced with 1 on the
                                        ' posted detail object itself, before the pack arithmetic.
                                        If dItem.QuantityInPack <= 0 Then
                                            dItem.QuantityInPack = 1
                                        End If
                                        rstList.Fields("kol_in_pak").Value = dItem.QuantityInPack
                                        rstList.Fields("kol_pak").Value = dItem.QuantityPack
                                        ' kol_add is the remainder beyond full packs. For example,
                                        ' Quantity 25 with 12 per pack and 2 packs gives 25 - 24 =
                                        ' 1.
                                        rstList.Fields("kol_add").Value = dItem.Quantity - dItem.QuantityInPack * dItem.QuantityPack
                                        rstList.Fields("kol").Value = dItem.Quantity
                                        If Document.DocumentType = DocumentTypeAction.typSale Then
                                            ' For a sale, new_rest is the stock left after the
                                            ' line: kol 10 minus quantity 3 stores 7. Orders store
                                            ' 0.
                                            rstList.Fields("new_rest").Value = CDbl(rstReestr.Fields("kol").Value) - dItem.Quantity
                                        Else
                                            rstList.Fields("new_rest").Value = 0
                                        End If
                                        rstList.Fields("cena_rozn").Value = dItem.SalePrice
                                        rstList.Fields("cena_dol").Value = dItem.SalePrice / CurrencyRateValue
                                        rstList.Fields("sum_skid").Value = dItem.Discount
                                        rstList.Fields("sum_skid_dol").Value = dItem.Discount / CurrencyRateValue
                                        rstList.Fields("volume").Value = Nz(rstReestr.Fields("objem").Value, 0.0)
                                        rstList.Fields("weight").Value = Nz(rstReestr.Fields("ves").Value, 0.0)
                                        rstList.Update()
                                        rstList.Close()
                                    End If
                                End If
                                rstReestr.Close()
                            Next
                            ' After all lines for this point, the header total is recomputed with
                            ' SumNakl (retail prices, not dollar, excluding tara rows), replacing
                            ' the client's Amount. sum_dol is derived from it, and the approval
                            ' flag is set again by the same rule as at creation.
                            If nakl_number > 0 Then
                                rstNakl = OpenRecordset("select * from nakl where nakl_number=" & nakl_number, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                                If CType(rstNakl.Fields("nakl_type").Value, Integer) = 18 Then
                                    rstNakl.Fields("utv").Value = My.Settings.AutomaticallyApproveCustomerOrders
                                Else
                                    rstNakl.Fields("utv").Value = False
                                End If
                                rstNakl.Fields("sum_rozn").Value = SumNakl(TCUConnection, nakl_number, True, False, True)
                                rstNakl.Fields("sum_dol").Value = CDbl(rstNakl.Fields("sum_rozn").Value) / CurrencyRateValue
                                rstNakl.Update()
                            End If
                            rstPoint.MoveNext()
                        Loop
                    End If
                    ' Cash documents become one record: type 7 for withdrawal, 8 for deposit. The
                    ' cash point comes from getCashPointNumber (0 when the agent has no valid
                    ' one), and the ledger article from pis_articl_number.
                    If Document.DocumentType = DocumentTypeAction.typCashWithdrawal Or Document.DocumentType = DocumentTypeAction.typCashDeposit Then
                        rstNakl = OpenRecordset("select * from nakl where nakl_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                        rstNakl.AddNew()
                        rstNakl.Fields("doc_number").Value = Document.DocumentNumber
                        If Document.DocumentType = DocumentTypeAction.typCashWithdrawal Then
                            rstNakl.Fields("nakl_type").Value = 7
                        Else
                            rstNakl.Fields("nakl_type").Value = 8
                        End If
                        rstNakl.Fields("point1_number").Value = getCashPointNumber(TCUConnection, intAgentId)
                        rstNakl.Fields("point2_number").Value = Document.ContractorId
                        rstNakl.Fields("date_utv").Value = Date.Parse(Document.DateOfApprove)
                        rstNakl.Fields("date_nakl").Value = Date.Parse(Document.DateOfApprove)
                        If Document.SupportingDocument = "" Then
                            rstNakl.Fields("osn").Value = My.Resources.CommonTranslator.txtSupportingDocument
                        Else
                            rstNakl.Fields("osn").Value = Document.SupportingDocument
                        End If
                        rstNakl.Fields("sum_rozn").Value = Document.Amount
                        rstNakl.Fields("sum_dol").Value = Document.Amount / CurrencyRateValue
                        rstNakl.Fields("kurs").Value = CurrencyRateValue
                        rstNakl.Fields("sys_kurs").Value = CurrencyRateValue
                        rstNakl.Fields("cena_rozn_select").Value = 0
                        rstNakl.Fields("rash_prih").Value = Document.getDirection()
                        rstNakl.Fields("delive_point_number").Value = Document.DeliveryPointId
                        rstNakl.Fields("articl_number").Value = rstAgent.Fields("pis_articl_number").Value
                        rstNakl.Fields("agent_number").Value = intAgentId
                        rstNakl.Fields("bundle_nakl_number").Value = 0
                        If Not String.IsNullOrEmpty(Document.DocumentGuid) Then
                            Try
                                rstNakl.Fields("DocumentGuid").Value = "{" & Document.DocumentGuid & "}"
                            Catch ex As System.Exception
                            End Try
                        End If
                        If Not String.IsNullOrEmpty(Document.TopDocumentGuid) Then
                            Try
                                rstNakl.Fields("TopDocumentGuid").Value = "{" & Document.TopDocumentGuid & "}"
                                ' Links the cash document to the sale (nakl_type 0) whose
                                ' DocumentGuid equals the upper-cased TopDocumentGuid. When one is
                                ' found, its nakl_number becomes bundle_nakl_number. Any error in
                                ' this step is ignored and the link stays 0.
                                Dim rstNakl_By_TopDocumentGuid As Recordset = OpenRecordset(String.Format("select * from nakl where DocumentGuid = '{0}' and nakl_type=0", Document.TopDocumentGuid.ToUpper().Replace("'", "''")), TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                                If rstNakl_By_TopDocumentGuid.RecordCount > 0 Then
                                    rstNakl.Fields("bundle_nakl_number").Value = rstNakl_By_TopDocumentGuid.Fields("nakl_number").Value
                                End If
                                rstNakl_By_TopDocumentGuid.Close()
                            Catch ex As System.Exception

                            End Try
                        End If
                        rstNakl.Update()
                        rstNakl.Close()

                    End If

                Next

            Else
                ' In file mode the agent id comes from the first document, or is 0 for an empty
                ' list. The whole list is then written to Documents_<agent>.xml, replacing any
                ' earlier file.
                Dim intAgentId As Integer = 0
                If PartialList.Count > 0 Then
                    intAgentId = PartialList(0).AgentId
                End If
                SaveCollection(PartialList, TCUPathToExchange() & "Documents_" & intAgentId.ToString() & ".xml")
            End If
            ServiceListener.PostDocumentList(MethodInfo.GetCurrentMethod().Name, PartialList)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Throw New WebFaultException(Of PrxSimpleException)(New PrxSimpleException(ex, ServiceUtils.VersionWithAllLibraries()), Net.HttpStatusCode.BadRequest)
        End Try
    End Sub

#End Region

#Region "Internal TCU functions"

    ''' <summary>
    ''' Total of one document from its lines. In VB CType(True, Integer) is -1, so s works out to 2
    ''' times opt_rozn plus r_dol, each counted as 0 or 1. That gives cena_zak for 0, cena_zak_dol
    ''' for 1, cena_rozn for 2 and cena_dol for 3. The chosen price is multiplied by kol and summed.
    ''' A missing header returns 0.
    ''' </summary>
    Public Shared Function SumNakl(ByVal TCUConnection As Connection, ByVal nakl_number As Integer, ByVal opt_rozn As Boolean, ByVal r_dol As Boolean, ByVal no_tara As Boolean) As Double
        Dim rst As Recordset, rst1 As Recordset
        Dim SumExpression As String = "", s As Byte
        s = Math.Abs(-CType(opt_rozn, Integer) * 2 + -CType(r_dol, Integer))
        Select Case s
            Case 0
                SumExpression = "[cena_zak]"
            Case 1
                SumExpression = "[cena_zak_dol]"
            Case 2
                SumExpression = "[cena_rozn]"
            Case 3
                SumExpression = "[cena_dol]"
        End Select
        SumExpression = SumExpression & "*[kol]"
        Dim TareCondition As String
        If no_tara Then
            TareCondition = "and(tara=0)"
        Else
            TareCondition = ""
        End If


        SumNakl = 0
        rst1 = OpenRecordset("select nakl_type, nakl_rash, nakl_rash_dol  from nakl where nakl_number=" & nakl_number, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If rst1.EOF Then
            rst1.Close()
            Exit Function
        End If
        Dim nakl_rash As Double = 0
        If CInt(rst1.Fields("nakl_type").Value) = 0 Or (CInt(rst1.Fields("nakl_type").Value) = 2 And opt_rozn) Then
            If r_dol = False Then
                nakl_rash = rst1.Fields("nakl_rash").Value
            Else
                nakl_rash = rst1.Fields("nakl_rash_dol").Value
            End If
        End If
        rst1.Close()

        rst = OpenRecordset("select sum(" & SumExpression & ") as sum_nakl from list where (nakl_number=" & nakl_number & ")" & TareCondition, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If rst.EOF Then
            rst.Close()
            Exit Function
        End If
        SumNakl = CDbl(rst.Fields("sum_nakl").Value) + nakl_rash
        rst.Close()

    End Function

    ''' <summary>
    ''' Reads the current_kurs parameter. It stays 1 when the row is missing or the value is 0 or
    ''' negative, so callers can divide by the result.
    ''' </summary>
    Public Shared Function CurrencyRate(ByVal TCUConnection As Connection) As Double
        CurrencyRate = 1
        Dim rst As Recordset
        rst = OpenRecordset("select * from tcu_par where param_name='current_kurs'", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If rst.RecordCount > 0 Then
            CurrencyRate = rst.Fields("double_value").Value
        End If

        If CurrencyRate <= 0 Then CurrencyRate = 1
        rst.Close()

        Return CurrencyRate
    End Function

    ''' <summary>
    ''' Returns the reestr_number of the good's largest-quantity stock row at the point, or 0 when
    ''' there is none; the restaurant order uses it to attach lines to stock.
    ''' </summary>
    Public Function GetReestrOfTovarNumber(ByVal TCUConnection As Connection, ByVal GoodId As Integer, ByVal point_number As Integer) As Integer

        Dim rst As Recordset
        rst = OpenRecordset("select reestr_number from reestr where (tovar_number=" & GoodId & ")and(point_number=" & point_number & ") order by kol desc", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If Not rst.EOF Then GetReestrOfTovarNumber = rst.Fields("reestr_number").Value Else GetReestrOfTovarNumber = 0
        rst.Close()

    End Function

    ''' <summary>
    ''' Returns the agent's cash_point_number only when that number names a point row with post=0; a
    ''' missing agent, an unset value or a failed check gives 0.
    ''' </summary>
    Public Function getCashPointNumber(ByVal TCUConnection As Connection, ByVal AgentId As Integer) As Integer
        getCashPointNumber = 0

        Dim rst As Recordset
        rst = OpenRecordset("select * from point where point_number=" & AgentId, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If rst.RecordCount > 0 Then
            getCashPointNumber = Nz(rst.Fields("cash_point_number").Value, 0)
            If getCashPointNumber > 0 Then
                Dim rst1 As Recordset
                rst1 = OpenRecordset("select * from point where (post=0)and(point_number=" & getCashPointNumber & ")", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                If rst1.RecordCount <= 0 Then
                    getCashPointNumber = 0
                End If
                rst1.Close()
            End If
        End If
        rst.Close()

    End Function

#End Region

#Region "Restaurant Menu"

    ''' <summary>
    ''' Delegates the login check to Authentication and returns its text result unchanged.
    ''' </summary>
    Public Function CheckAdminAuthentication(Login As String, Md5Password As String) As String Implements ITCU.CheckAdminAuthentication
        Return Authentication.CheckAdminAuthentication(Login, Md5Password)
    End Function

    ''' <summary>
    ''' Posts a restaurant order. It writes an approved type 18 order and its lines, then copies
    ''' them into an unapproved type 0 sale that accumulates orders for the same hall, contractor,
    ''' agent, day and table. For each point that goods are redirected to, it writes a type 21
    ''' transfer and its mirrored type 2 document. There is no handler, so errors propagate after
    ''' partial writes.
    ''' </summary>
    Public Function PostCustomerOrderFromRestaurantMenu(Order As RestaurantOrder) As Integer Implements ITCU.PostCustomerOrderFromRestaurantMenu
        Dim Document_Number As Integer = 0
        Dim TCUConnection As Connection = OpenTCUConnection()
        Dim rstNakl As Recordset
        Dim rstList As Recordset
        Dim CurrencyRateValue As Double = CurrencyRate(TCUConnection)

        Dim intAgentId As Integer = Order.AgentId
        If intAgentId <= 0 Then
            Throw New Exception(My.Resources.CommonTranslator.msgAgentNotSet)
        End If
        Dim rstAgent As Recordset
        rstAgent = OpenRecordset("select * from point where point_number=" & intAgentId, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If rstAgent.RecordCount <= 0 Then
            Throw New Exception(String.Format(My.Resources.CommonTranslator.msgAgentNotFound, intAgentId.ToString()))
        End If

        Dim intRestaurantHallId As Integer = Order.PointId
        If intRestaurantHallId <= 0 Then
            Throw New Exception(My.Resources.CommonTranslator.msgRestaurantHallIdNotSet)
        End If
        Dim rstRestaurantHall As Recordset
        rstRestaurantHall = OpenRecordset("select * from point where point_number=" & intRestaurantHallId, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If rstRestaurantHall.RecordCount <= 0 Then
            Throw New Exception(String.Format(My.Resources.CommonTranslator.msgRestaurantHallIdNotFound, intRestaurantHallId.ToString()))
        End If

        ' Filtering on nakl_number=0 opens an empty recordset that still carries the table's
        ' columns, ready for AddNew.
        rstNakl = OpenRecordset("select * from nakl where nakl_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
        rstNakl.AddNew()
        rstNakl.Fields("nakl_type").Value = 18
        rstNakl.Fields("utv").Value = True
        rstNakl.Fields("point1_number").Value = Order.PointId
        ' Document numbers come from a counter kept per document type and per point, and are saved
        ' as soon as they are taken.
        rstNakl.Fields("doc_number").Value = GetNewDocNumber(TCUConnection, rstNakl.Fields("nakl_type").Value, True, Order.PointId)
        rstNakl.Fields("delive_point_number").Value = Order.RestaurantTableId
        rstNakl.Fields("point2_number").Value = Order.ContractorId
        rstNakl.Fields("date_utv").Value = Date.Parse(Order.DateOfApprove)
        rstNakl.Fields("date_nakl").Value = Date.Parse(Order.DateOfApprove)
        If Order.SupportingDocument = "" Then
            rstNakl.Fields("osn").Value = My.Resources.CommonTranslator.txtSupportingDocument
        Else
            rstNakl.Fields("osn").Value = Order.SupportingDocument
        End If
        rstNakl.Fields("sum_rozn").Value = Order.Amount
        rstNakl.Fields("sum_dol").Value = Order.Amount / CurrencyRateValue
        rstNakl.Fields("kurs").Value = CurrencyRateValue
        rstNakl.Fields("sys_kurs").Value = CurrencyRateValue
        rstNakl.Fields("cena_rozn_select").Value = 0
        rstNakl.Fields("rash_prih").Value = Order.getDirection()
        rstNakl.Fields("articl_number").Value = rstAgent.Fields("co_articl_number").Value
        rstNakl.Fields("agent_number").Value = intAgentId
        rstNakl.Fields("bundle_nakl_number").Value = 0
        rstNakl.Update()
        rstNakl.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
        Document_Number = rstNakl.Fields("nakl_number").Value
        rstNakl.Close()

        ' Every order line is added through this one empty recordset, each with its own Update.
        rstList = OpenRecordset("select * from list where list_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
        For Each dItem As DocumentDetail In Order.detail
            rstList.AddNew()
            rstList.Fields("nakl_number").Value = Document_Number
            rstList.Fields("tovar_number").Value = dItem.GoodId
            If dItem.QuantityInPack <= 0 Then
                dItem.QuantityInPack = 1
            End If
            rstList.Fields("kol_in_pak").Value = dItem.QuantityInPack
            rstList.Fields("kol_pak").Value = dItem.QuantityPack
            rstList.Fields("kol_add").Value = dItem.Quantity - dItem.QuantityInPack * dItem.QuantityPack
            rstList.Fields("kol").Value = dItem.Quantity
            rstList.Fields("new_rest").Value = 0
            rstList.Fields("cena_rozn").Value = dItem.SalePrice
            rstList.Fields("cena_dol").Value = dItem.SalePrice / CurrencyRateValue
            rstList.Fields("sum_skid").Value = dItem.Discount
            rstList.Fields("sum_skid_dol").Value = dItem.Discount / CurrencyRateValue
            rstList.Update()
        Next
        rstList.Close()

        ' The stored order is reopened read-only so its fields can be copied into the accumulated
        ' sale and the transfer documents.
        rstNakl = OpenRecordset("select * from nakl where nakl_number=" & Document_Number, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        ' The order's date_utv as an OLE serial minus 2 is the exact date_utv value used to find
        ' the accumulated sale below.
        Dim DateTrue = CDate(rstNakl.Fields("date_utv").Value).ToOADate() - 2

        Dim rstNakl_rash As Recordset
        Dim rstList_rash As Recordset
        Dim rstList_prih As Recordset
        ' Looks for an unapproved sale with the same hall, contractor, agent, table and date
        ' value. Reusing it lets several orders accumulate into one sale instead of a new sale per
        ' order.
        rstNakl_rash = OpenRecordset("select * from nakl where (utv=0)and(nakl_type=0)and(point1_number=" & CInt(rstNakl.Fields("point1_number").Value) & ")and(point2_number=" & CInt(rstNakl.Fields("point2_number").Value) & ")and(agent_number=" & CInt(rstNakl.Fields("agent_number").Value) & ")and(date_utv=" & Str(DateTrue) & ")and(delive_point_number=" & CInt(rstNakl.Fields("delive_point_number").Value) & ")", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
        If rstNakl_rash.RecordCount <= 0 Then
            rstNakl_rash.AddNew()
            ' The new sale copies every field of the order except the first, then overrides type,
            ' number, approval, osn and zeroes its totals, which are increased below.
            For nCnt As Integer = 1 To rstNakl_rash.Fields.Count - 1
                rstNakl_rash.Fields(nCnt).Value = rstNakl.Fields(nCnt).Value
            Next
            rstNakl_rash.Fields("nakl_type").Value = 0
            rstNakl_rash.Fields("doc_number").Value = GetNewDocNumber(TCUConnection, rstNakl_rash.Fields("nakl_type").Value, True, Order.PointId)
            rstNakl_rash.Fields("utv").Value = False
            rstNakl_rash.Fields("osn").Value = My.Resources.CommonTranslator.AccumulatedFromOrders
            rstNakl_rash.Fields("sum_rozn").Value = 0
            rstNakl_rash.Fields("sum_dol").Value = 0
            rstNakl_rash.Update()
            rstNakl_rash.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
        End If

        ' The order's lines are re-read as stored, so copied values match what the database holds.
        rstList = OpenRecordset("select * from list where nakl_number=" & Document_Number, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        rstList_rash = OpenRecordset("select * from list where nakl_number=" & CInt(rstNakl_rash.Fields("nakl_number").Value), TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
        Do Until rstList.EOF
            rstList_rash.AddNew()
            ' Each copied line is retargeted to the sale and tied to the largest stock row of its
            ' good at the hall. When there is none, a zero-quantity stock row priced at the line
            ' price is created, and its number is read back after Resync.
            For nCnt As Integer = 1 To rstList_rash.Fields.Count - 1
                rstList_rash.Fields(nCnt).Value = rstList.Fields(nCnt).Value
            Next
            rstList_rash.Fields("nakl_number").Value = CType(rstNakl_rash.Fields("nakl_number").Value, Integer)
            rstList_rash.Fields("reestr_number").Value = GetReestrOfTovarNumber(TCUConnection, rstList_rash.Fields("tovar_number").Value, rstNakl_rash.Fields("point1_number").Value)
            If CType(rstList_rash.Fields("reestr_number").Value, Integer) <= 0 Then
                Dim rstReestr As Recordset
                rstReestr = OpenRecordset("select * from reestr where reestr_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                rstReestr.AddNew()
                rstReestr.Fields("tovar_number").Value = CType(rstList_rash.Fields("tovar_number").Value, Integer)
                rstReestr.Fields("point_number").Value = CType(rstNakl_rash.Fields("point1_number").Value, Integer)
                rstReestr.Fields("cena_rozn").Value = CType(rstList_rash.Fields("cena_rozn").Value, Double)
                rstReestr.Fields("cena_dol").Value = CType(rstList_rash.Fields("cena_rozn").Value, Double) / CurrencyRateValue
                rstReestr.Fields("kol").Value = 0
                rstReestr.Update()
                rstReestr.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
                rstList_rash.Fields("reestr_number").Value = rstReestr.Fields("reestr_number").Value
                rstReestr.Close()
            End If
            rstList_rash.Update()
            rstList.MoveNext()
        Loop
        ' The sale's osn gains " <order number>;" and its total grows by Order.Amount. For
        ' example, an existing 300 plus a new order of 120 gives 420, with sum_dol recomputed at
        ' the current rate.
        rstNakl_rash.Fields("osn").Value = CStr(rstNakl_rash.Fields("osn").Value) & " " & CType(rstNakl.Fields("nakl_number").Value, Integer) & ";"
        rstNakl_rash.Fields("sum_rozn").Value = CDbl(rstNakl_rash.Fields("sum_rozn").Value) + Order.Amount
        rstNakl_rash.Fields("sum_dol").Value = CDbl(rstNakl_rash.Fields("sum_rozn").Value) / CurrencyRateValue
        rstNakl_rash.Update()
        rstList_rash.Close()
        rstNakl_rash.Close()

        If rstList.RecordCount > 0 Then
            rstList.MoveFirst()
        End If

        Dim rstOrdersRedirection As Recordset
        ' One row per distinct point that this restaurant redirects goods to.
        rstOrdersRedirection = OpenRecordset("select point_number from OrdersRedirection where restaurant_number=" & Order.PointId & " group by point_number", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        Do Until rstOrdersRedirection.EOF
            Dim rstPointList As Recordset
            ' Lines of this order whose goods redirect to that point; a point with no matching
            ' lines gets no transfer.
            rstPointList = OpenRecordset("select list.* from OrdersRedirection inner join list on OrdersRedirection.tovar_number=list.tovar_number where (restaurant_number=" & Order.PointId & ")and(point_number=" & CType(rstOrdersRedirection.Fields("point_number").Value, Integer) & ")and(list.nakl_number=" & Document_Number & ")", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            If rstPointList.RecordCount > 0 Then
                Dim rstPointNakl_rash As Recordset
                rstPointNakl_rash = OpenRecordset("select * from nakl where nakl_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                rstPointNakl_rash.AddNew()
                For nCnt As Integer = 1 To rstNakl.Fields.Count - 1
                    rstPointNakl_rash.Fields(nCnt).Value = rstNakl.Fields(nCnt).Value
                Next
                rstPointNakl_rash.Fields("point1_number").Value = Order.PointId
                rstPointNakl_rash.Fields("point2_number").Value = CType(rstOrdersRedirection.Fields("point_number").Value, Integer)
                ' The type 21 transfer starts as a copy of the order, then runs from the
                ' restaurant to the redirect point under a new type 21 number.
                rstPointNakl_rash.Fields("nakl_type").Value = 21
                rstPointNakl_rash.Fields("doc_number").Value = GetNewDocNumber(TCUConnection, rstPointNakl_rash.Fields("nakl_type").Value, True, Order.PointId)
                rstPointNakl_rash.Fields("osn").Value = String.Format(My.Resources.CommonTranslator.txtTransferQueryRestaurant, CStr(rstNakl.Fields("doc_number").Value), CType(rstNakl.Fields("nakl_number").Value, Integer), GetNameOfPoint(rstNakl.Fields("point1_number").Value, TCUConnection))
                rstPointNakl_rash.Update()
                rstPointNakl_rash.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
                Dim rstPointNakl_prih As Recordset
                rstPointNakl_prih = OpenRecordset("select * from nakl where nakl_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                rstPointNakl_prih.AddNew()
                For nCnt As Integer = 1 To rstPointNakl_rash.Fields.Count - 1
                    rstPointNakl_prih.Fields(nCnt).Value = rstPointNakl_rash.Fields(nCnt).Value
                Next
                ' The type 2 document mirrors the transfer with the two points swapped, numbered
                ' under the redirect point's own counter.
                rstPointNakl_prih.Fields("nakl_type").Value = 2
                rstPointNakl_prih.Fields("point1_number").Value = rstPointNakl_rash.Fields("point2_number").Value
                rstPointNakl_prih.Fields("point2_number").Value = rstPointNakl_rash.Fields("point1_number").Value
                rstPointNakl_prih.Fields("doc_number").Value = GetNewDocNumber(TCUConnection, rstPointNakl_prih.Fields("nakl_type").Value, True, rstPointNakl_prih.Fields("point1_number").Value)
                rstPointNakl_prih.Update()
                rstPointNakl_prih.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
                Dim val_Sum_Nakl As Double = 0
                ' rstList_prih receives the lines of the type 21 transfer and rstList_rash those
                ' of the type 2 document; each line from rstPointList is copied into both.
                rstList_prih = OpenRecordset("select * from list where nakl_number=" & CType(rstPointNakl_rash.Fields("nakl_number").Value, Integer), TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                rstList_rash = OpenRecordset("select * from list where nakl_number=" & CType(rstPointNakl_prih.Fields("nakl_number").Value, Integer), TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                Do Until rstPointList.EOF
                    rstList_prih.AddNew()
                    For nCnt As Integer = 1 To rstList_prih.Fields.Count - 1
                        rstList_prih.Fields(nCnt).Value = rstPointList.Fields(nCnt).Value
                    Next
                    rstList_prih.Fields("nakl_number").Value = CType(rstPointNakl_rash.Fields("nakl_number").Value, Integer)
                    ' The transfer total is the sum of price times quantity, for example 3×50 +
                    ' 1×20 = 170, stored on both documents; the type 2 document is left
                    ' unapproved.
                    val_Sum_Nakl = val_Sum_Nakl + CType(rstList_prih.Fields("cena_rozn").Value, Double) * CType(rstList_prih.Fields("kol").Value, Double)
                    rstList_prih.Update()
                    rstList_prih.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
                    rstList_rash.AddNew()
                    For nCnt As Integer = 1 To rstList_prih.Fields.Count - 1
                        rstList_rash.Fields(nCnt).Value = rstPointList.Fields(nCnt).Value
                    Next
                    rstList_rash.Fields("nakl_number").Value = CType(rstPointNakl_prih.Fields("nakl_number").Value, Integer)
                    rstList_rash.Update()
                    rstList_rash.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
                    rstPointList.MoveNext()
                Loop
                rstList_prih.Close()
                rstPointNakl_rash.Fields("sum_rozn").Value = val_Sum_Nakl
                rstPointNakl_rash.Fields("sum_dol").Value = val_Sum_Nakl / CurrencyRateValue
                rstPointNakl_rash.Update()
                rstPointNakl_rash.Close()
                rstList_rash.Close()
                rstPointNakl_prih.Fields("sum_rozn").Value = val_Sum_Nakl
                rstPointNakl_prih.Fields("sum_dol").Value = val_Sum_Nakl / CurrencyRateValue
                rstPointNakl_prih.Fields("utv").Value = False
                rstPointNakl_prih.Update()
                rstPointNakl_prih.Close()
            End If
            rstPointList.Close()
            rstOrdersRedirection.MoveNext()
        Loop
        rstOrdersRedirection.Close()
        rstList.Close()
        rstNakl.Close()
        rstAgent.Close()
        rstRestaurantHall.Close()
        TCUConnection.Close()

        ' The caller gets the order's nakl_number, not its doc_number text.
        PostCustomerOrderFromRestaurantMenu = Document_Number
    End Function

#End Region

#Region "Restaurant GoodsCategory"

    ''' <summary>
    ''' Restaurant categories ordered by name. Images are always read through getCategoryImage on
    ''' the open connection, and resized when both dimensions are positive. Errors are reported and
    ''' return Nothing.
    ''' </summary>
    Public Function GetRestaurantGoodsCategoryList(PointId As Integer, ImageWidth As Integer, ImageHeight As Integer) As System.Collections.Generic.List(Of GoodsCategory) Implements ITCU.GetRestaurantGoodsCategoryList
        Try
            Dim rst As Recordset = Nothing
            Dim cn As Connection = Nothing
            cn = OpenTCUConnection()
            rst = OpenRecordset(getRestaurantGoodsCategoriesSqlString(PointId) & " order by kat_name", cn, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
            Dim lst As New System.Collections.Generic.List(Of GoodsCategory)
            Do Until rst.EOF
                Dim [single] As New GoodsCategory
                With [single]
                    .Id = rst.Fields("kat_number").Value
                    .Name = rst.Fields("kat_name").Value
                    .FullPath = Nz(rst.Fields("ext_kat_name").Value, "")
                    Dim Value As Byte() = getCategoryImage(cn, .Id)
                    If Value IsNot Nothing Then
                        If ImageWidth > 0 AndAlso ImageHeight > 0 Then
                            .Image1 = Convert.ToBase64String(ImageValueConverter.ResizeImage(Value, ImageWidth, ImageHeight))
                        Else
                            .Image1 = Convert.ToBase64String(Value)
                        End If
                    End If
                End With
                lst.Add([single])
                rst.MoveNext()
            Loop
            rst.Close()
            If cn IsNot Nothing Then
                cn.Close()
            End If
            Return lst
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Locations"

    ''' <summary>
    ''' Returns the point's name_point, or an empty string when the point does not exist; Finally
    ''' closes the recordset either way.
    ''' </summary>
    Private Function GetNameOfPoint(PointId As Integer, TCUConnection As Connection) As String
        Dim rstNameOfPoint As Recordset
        rstNameOfPoint = OpenRecordset("select name_point from point where point_number=" & PointId, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        Try
            If rstNameOfPoint.RecordCount > 0 Then
                Return rstNameOfPoint.Fields("name_point").Value
            Else
                Return ""
            End If
        Finally
            rstNameOfPoint.Close()
        End Try
    End Function

    ''' <summary>
    ''' The counter key is "NewDocNumber&lt;type&gt;Point&lt;point&gt;", for example
    ''' NewDocNumber18Point7. A stored "41" becomes Val 41 plus 1, returned as "42"; a missing key
    ''' uses the default 0 and gives "1". With SaveNewNumber the new value is written back as text.
    ''' </summary>
    Public Function GetNewDocNumber(ByVal TCUConnection As Connection, ByVal nakl_type As Integer, ByVal SaveNewNumber As Boolean, ByVal point_number As Integer) As String

        GetNewDocNumber = Val(GetTCUParam(TCUConnection, "NewDocNumber" & nakl_type & "Point" & point_number, 0)) + 1
        If SaveNewNumber Then SetTCUParam(TCUConnection, "NewDocNumber" & nakl_type & "Point" & point_number, ParamTypeEnum.TCUParamText, Trim(GetNewDocNumber))

    End Function

    ''' <summary>
    ''' Inserts or updates the parameter row by trimmed name, writing the value into the column
    ''' chosen by ParamType and recording that type so GetTCUParam can read it back.
    ''' </summary>
    Private Sub SetTCUParam(ByVal TCUConnection As Connection, ByVal ParamName As String, ByVal ParamType As ParamTypeEnum, ByVal ParamValue As Object)

        Dim rst As Recordset
        rst = OpenRecordset("select * from tcu_par where param_name='" & Trim(ParamName) & "'", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
        If rst.EOF Then rst.AddNew()
        rst.Fields("param_name").Value = ParamName
        rst.Fields("param_type").Value = ParamType
        Select Case ParamType
            Case ParamTypeEnum.TCUParamText
                rst.Fields("text_value").Value = ParamValue
            Case ParamTypeEnum.TCUParamBool
                rst.Fields("bool_value").Value = ParamValue
            Case ParamTypeEnum.TCUParamInteger
                rst.Fields("long_value").Value = ParamValue
            Case ParamTypeEnum.TCUParamDouble
                rst.Fields("double_value").Value = ParamValue
        End Select
        rst.Update()
        rst.Close()

    End Sub

    ''' <summary>
    ''' Returns DefValue when no row matches. Otherwise the stored param_type decides which column
    ''' is read and converted. Text values are trimmed, and an unknown type code also leaves
    ''' DefValue.
    ''' </summary>
    Public Function GetTCUParam(ByVal TCUConnection As Connection, ByVal ParamName As String, ByVal DefValue As Object) As Object

        GetTCUParam = DefValue
        Dim rst As Recordset
        rst = OpenRecordset("select * from tcu_par where param_name='" & Trim(ParamName) & "'", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
        If Not rst.EOF Then
            Select Case CType(rst.Fields("param_type").Value, ParamTypeEnum)
                Case ParamTypeEnum.TCUParamText
                    GetTCUParam = Trim(rst.Fields("text_value").Value)
                Case ParamTypeEnum.TCUParamBool
                    GetTCUParam = CBool(rst.Fields("bool_value").Value)
                Case ParamTypeEnum.TCUParamInteger
                    GetTCUParam = CInt(rst.Fields("long_value").Value)
                Case ParamTypeEnum.TCUParamDouble
                    GetTCUParam = CDbl(rst.Fields("double_value").Value)
            End Select
        End If

    End Function


#End Region

    ''' <summary>
    ''' Returns only the Id of the contractor stored by PostContractorWithFullReturn.
    ''' </summary>
    Public Function PostContractor(Contractor As Contractor) As Integer Implements ITCU.PostContractor
        Return PostContractorWithFullReturn(Contractor).Id
    End Function

    Public Function PostContractorWithFullReturn(Contractor As Contractor) As Contractor Implements ITCU.PostContractorWithFullReturn
        Try
            Dim TCUConnection As Connection = OpenTCUConnection()
            Dim rst As Recordset
            Dim strsql As String
            ' Bit 16 of State, or a non-positive Id, forces an insert, because point_number=0
            ' matches no row and AddNew follows. For example, State 17 gives 17 And 16 = 16, so a
            ' new row is added even when Id is 42. Otherwise an existing contractor with post<>0
            ' is edited, and when none matches, EOF leads to an insert as well.
            If (Contractor.State And 16) = 16 OrElse Contractor.Id <= 0 Then
                strsql = "select * from point where (point_number=0)"
            Else
                strsql = String.Format("select * from point where (point_number={0})and(post<>0)", Contractor.Id)
            End If
            rst = OpenRecordset(strsql, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
            If rst.EOF Then
                rst.AddNew()
            End If
            WriteContractorItemToRecordset(rst, Contractor, TCUConnection)
            rst.Close()
            Return Contractor
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stores one location and returns its new id; there is no handler, so database errors
    ''' propagate.
    ''' </summary>
    Public Function PostLocation(TCUMobileLocation As TCUMobileLocation) As Integer Implements ITCU.PostLocation
        Dim TCUConnection As Connection = OpenTCUConnection()
        Dim rstLocations As Recordset
        rstLocations = OpenRecordset("select * from location_list where location_list_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
        TCUMobileLocation.Id = WriteLocationToRecordset(rstLocations, TCUMobileLocation)
        rstLocations.Close()
        TCUConnection.Close()
        ServiceListener.PostLocation(MethodInfo.GetCurrentMethod().Name, TCUMobileLocation)
        Return TCUMobileLocation.Id
    End Function

    ''' <summary>
    ''' Adds one location row. The near-address coordinates start as the raw coordinates and are
    ''' later replaced by RouteDataCompleted. DeviceTime is parsed with the server culture, and
    ''' server_time and LastModified are UTC. Resync reads back the assigned location_list_number,
    ''' which is returned.
    ''' </summary>
    Private Function WriteLocationToRecordset(rstLocations As Recordset, location As TCUMobileLocation) As Integer
        rstLocations.AddNew()
        With rstLocations
            .Fields("longitude").Value = location.Longitude
            .Fields("latitude").Value = location.Latitude
            .Fields("agent_number").Value = location.AgentId
            .Fields("device_time").Value = CType(location.DeviceTime, Date)
            .Fields("server_time").Value = Date.UtcNow
            .Fields("provider").Value = location.Provider
            .Fields("accuracy").Value = location.Accuracy
            .Fields("near_address_longitude").Value = location.Longitude
            .Fields("near_address_latitude").Value = location.Latitude
            .Fields("LastModified").Value = Date.UtcNow
            .Update()
            .Resync(ADODB.AffectEnum.adAffectCurrent, ADODB.ResyncEnum.adResyncAllValues)
            WriteLocationToRecordset = .Fields("location_list_number").Value
        End With

    End Function

    ''' <summary>
    ''' Stores a batch of device locations for database mode and, where a previous point exists,
    ''' starts an address lookup for each new point. In file mode nothing is stored, and the
    ''' listener is told with False. Errors are reported and swallowed, so the client gets no fault.
    ''' </summary>
    Public Sub PostLocationList(PartialList As List(Of TCUMobileLocation)) Implements ITCU.PostLocationList
        Try
            If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                Dim CurrentDateTime As DateTime = DateTime.Now
                ' The time window applies when either setting is non-zero; each is a fraction of a
                ' day. For example, 0.375 is 09:00 and 0.75 is 18:00, so a call at 08:30 stores
                ' nothing. Skipped batches are still reported to the listener with True.
                If My.Settings.GpsStartTime <> 0.0 OrElse My.Settings.GpsEndTime <> 0.0 Then
                    Dim CurrentTime = CurrentDateTime.TimeOfDay
                    Dim StartTime = Date.FromOADate(My.Settings.GpsStartTime).TimeOfDay
                    If CurrentTime < StartTime Then
                        GoTo finished
                    End If
                    Dim EndTime = Date.FromOADate(My.Settings.GpsEndTime).TimeOfDay
                    If CurrentTime > EndTime Then
                        GoTo finished
                    End If
                End If
                Dim TCUConnection As Connection = OpenTCUConnection()
                Dim rstLocations As Recordset
                rstLocations = OpenRecordset("select * from location_list where location_list_number=0", TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                For Each location As TCUMobileLocation In PartialList
                    Dim strsql As String = ""
                    ' Finds the agent's latest stored point strictly before this device time; ties
                    ' on time are broken by the smaller location_list_number. SQL Server compares
                    ' against a quoted yyyy-MM-dd text, Access against an en-US # literal.
                    If ConnectionExt.ConnectionType(TCUConnection) = ConnectionTypeEnum.SqlServer Then
                        Dim StartDateTime As String = Format(CDate(location.DeviceTime), "yyyy-MM-dd HH:mm:ss")
                        strsql = "select * from location_list " & _
                                 "where (agent_number=" & location.AgentId & ")and(device_time<'" & StartDateTime & "') order by device_time desc, location_list_number"
                    Else
                        Dim ci As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                        Dim StartDateTime As String = Format(CDate(location.DeviceTime), "MM/dd/yyyy HH:mm:ss")
                        Threading.Thread.CurrentThread.CurrentCulture = ci
                        strsql = "select * from location_list " & _
                                 "where (agent_number=" & location.AgentId & ")and(device_time<#" & StartDateTime & "#) order by device_time desc, location_list_number"
                    End If
                    Dim StartLocation As TCUMobileLocation = Nothing
                    Dim rstRoute As Recordset = OpenRecordset(strsql, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockReadOnly)
                    If rstRoute.RecordCount > 0 Then
                        StartLocation = New TCUMobileLocation()
                        With StartLocation
                            .Accuracy = rstRoute.Fields("accuracy").Value
                            .AgentId = rstRoute.Fields("agent_number").Value
                            .DeviceTime = OleDbUtils.ToDate(rstRoute.Fields("device_time").Value).ToString()
                            .Id = rstRoute.Fields("location_list_number").Value
                            .IsUploaded = True
                            .Latitude = rstRoute.Fields("latitude").Value
                            .Longitude = rstRoute.Fields("longitude").Value
                        End With
                    End If
                    rstRoute.Close()

                    ' The new row is written before the RouteBuilder is created, so location.Id is
                    ' set and RouteDataCompleted can find the row through EndPoint.Id.
                    location.Id = WriteLocationToRecordset(rstLocations, location)
                    If StartLocation IsNot Nothing Then
                        ' One RouteBuilder is created per new point that has a predecessor, with
                        ' the handler attached before GetAddress is called.
                        Dim routeBuilder As RouteBuilder = New RouteBuilder(My.Settings.BingKey, New TrajectoryPart() With {.StartPoint = StartLocation, .EndPoint = location})
                        AddHandler routeBuilder.RouteDataCompleted, AddressOf Me.RouteDataCompleted
                        routeBuilder.GetAddress()
                    End If
                Next
                rstLocations.Close()
                TCUConnection.Close()
finished:
                ServiceListener.PostLocationList(MethodInfo.GetCurrentMethod().Name, PartialList, True)
            Else
                ServiceListener.PostLocationList(MethodInfo.GetCurrentMethod().Name, PartialList, False)
            End If
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Completion handler: copies the near coordinates and address from EndPoint onto its stored
    ''' row, records "Bing" as correction_service and stamps LastModified in UTC. Finally detaches
    ''' the handler and disposes the builder even when the update throws.
    ''' </summary>
    Private Sub RouteDataCompleted(sender As RouteBuilder, trajectoryPart As TrajectoryPart)
        Try
            If My.Settings.TCUConnectionType = TCUExchangeType.Database Then
                Dim TCUConnection As Connection = OpenTCUConnection()
                Dim EndLocation As TCUMobileLocation = trajectoryPart.EndPoint
                Dim rstLocations As Recordset
                rstLocations = OpenRecordset("select * from location_list where location_list_number=" & EndLocation.Id, TCUConnection, CursorTypeEnum.adOpenStatic, CursorLocationEnum.adUseClient, LockTypeEnum.adLockOptimistic)
                If rstLocations.RecordCount > 0 Then
                    rstLocations.Fields("correction_service").Value = "Bing"
                    rstLocations.Fields("near_address_longitude").Value = EndLocation.NearLongitude
                    rstLocations.Fields("near_address_latitude").Value = EndLocation.NearLatitude
                    rstLocations.Fields("near_address").Value = EndLocation.NearAddress
                    rstLocations.Fields("LastModified").Value = Date.UtcNow
                    rstLocations.Update()
                End If
                rstLocations.Close()
                TCUConnection.Close()
            End If
        Finally
            If sender IsNot Nothing Then
                RemoveHandler sender.RouteDataCompleted, AddressOf Me.RouteDataCompleted
                sender.Dispose()
            End If
        End Try
    End Sub

#Region "Local Helpers"

    ''' <summary>
    ''' Returns the value after "Name=" up to the next semicolon, or to the end when no semicolon
    ''' follows. For "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=x" and "Provider", InStr finds
    ''' position 1 and the text from position 10 is cut at its semicolon. A missing name returns "".
    ''' </summary>
    Public Function GetParameterFromConnection(ConnectionString As String, ParameterName As String) As String
        Dim retVal As String = ""
        Dim pos As Integer = InStr(ConnectionString, ParameterName & "=")
        If pos > 0 Then
            Dim inBuf As String = Mid(ConnectionString, pos + Len(ParameterName & "="))
            pos = InStr(inBuf, ";")
            If pos > 1 Then
                inBuf = Mid(inBuf, 1, pos - 1)
            End If
            retVal = inBuf
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Only a Provider equal to the Jet OLE DB 4.0 name, ignoring case, counts as MSAccess; any
    ''' other value, including an empty one, is treated as MSSQL.
    ''' </summary>
    Public Function GetConnectionType(ByVal ConnectionString As String) As TCUConnectionType
        If GetParameterFromConnection(ConnectionString, "Provider").Equals("Microsoft.Jet.OLEDB.4.0", StringComparison.OrdinalIgnoreCase) Then
            Return TCUConnectionType.MSAccess
        Else
            Return TCUConnectionType.MSSQL
        End If
    End Function

#End Region

#Region "PrintDocument"

    ''' <summary>
    ''' Prints HTML through a WebBrowser control. The DocumentCompleted handler is attached before
    ''' DocumentText is set, so finishing the load triggers PrintFile. The listener is notified
    ''' right after the assignment, before printing completes.
    ''' </summary>
    Public Sub PostHtmlDocumentForPrint(HtmlPrintDocument As HtmlPrintDocument) Implements ITCU.PostHtmlDocumentForPrint
        Try
            Dim htmlControl As New System.Windows.Forms.WebBrowser()
            AddHandler htmlControl.DocumentCompleted, AddressOf PrintFile
            htmlControl.DocumentText = HtmlPrintDocument.HtmlString

            ServiceListener.PostHtmlPrintDocument(MethodInfo.GetCurrentMethod().Name, HtmlPrintDocument)
        Catch ex As System.Exception
            ServiceListener.ExceptionRaise(ex, MethodInfo.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the loaded page, then detaches the handler and disposes the control in Finally, so
    ''' each WebBrowser is released after one print even if Print throws.
    ''' </summary>
    Private Sub PrintFile(sender As Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        Try
            CType(sender, System.Windows.Forms.WebBrowser).Print()
        Finally
            If sender IsNot Nothing Then
                RemoveHandler DirectCast(sender, System.Windows.Forms.WebBrowser).DocumentCompleted, AddressOf Me.PrintFile
                DirectCast(sender, System.Windows.Forms.WebBrowser).Dispose()
            End If
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Implementation of interface IInventoryList for WCF service processing binding. Provides access to inventory list data.
''' </summary>
Public Class InventoryListWCF
    Implements IInventoryList
    ''' <summary>
    ''' returns 1 item from the inventory list
    ''' </summary>
    Public Function GetItem(Index As String) As InventoryItem Implements IInventoryList.GetItem
        Try
            RstInventoryCreate()
            If RstInventory Is Nothing Then Return Nothing
            If Index >= RstInventory.RecordCount() Then Return Nothing
            RstInventory.AbsolutePosition = CInt(Index) + 1
            Dim Item As New InventoryItem
            Item.BarCode = CStr(RstInventory.Fields("BarCode").Value)
            Item.Description = CStr(RstInventory.Fields("Description").Value)
            Item.Quantity = CDbl(RstInventory.Fields("Quantity").Value)
            Item.Price = CDbl(RstInventory.Fields("Price").Value)
            If Index = (RstInventory.RecordCount - 1) Then
                'Всю таблицу передали
                RstInventory.Close()
                RstInventory = Nothing
            End If
            ServiceListener.GetItem(System.Reflection.MethodInfo.GetCurrentMethod.Name, Item)
            Return Item
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' returns list of <paramref name="ItemCount"/> items from begining inventory list starting with <paramref name="StartIndex"/>
    ''' </summary>
    ''' <param name="StartIndex">start index of list block</param>
    ''' <param name="ItemCount">number of items</param>
    Public Function GetPartialList(StartIndex As String, ItemCount As String) As System.Collections.Generic.List(Of InventoryItem) Implements IInventoryList.GetPartialList
        Try
            RstInventoryCreate()
            Dim ListItems As New List(Of InventoryItem)
            If RstInventory Is Nothing Then Return ListItems
            If CInt(StartIndex) >= RstInventory.RecordCount Then Return ListItems
            RstInventory.AbsolutePosition = CInt(StartIndex) + 1
            For i As Integer = 0 To CInt(ItemCount) - 1
                If RstInventory.EOF Then Exit For
                Dim Item As New InventoryItem
                Item.BarCode = CStr(RstInventory.Fields("BarCode").Value)
                Item.Description = CStr(RstInventory.Fields("Description").Value)
                Item.Quantity = CDbl(RstInventory.Fields("Quantity").Value)
                Item.Price = CDbl(RstInventory.Fields("Price").Value)
                ListItems.Add(Item)
                RstInventory.MoveNext()
            Next
            If RstInventory.EOF Then
                'Всю таблицу передали
                RstInventory.Close()
                RstInventory = Nothing
            End If
            ServiceListener.GetPartialList(System.Reflection.MethodInfo.GetCurrentMethod.Name, ListItems)
            Return ListItems
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' returns count of items inventory list
    ''' </summary>
    Public Function Count() As Integer Implements IInventoryList.Count
        Try
            RstInventory = Nothing
            RstInventoryCreate()
            If RstInventory Is Nothing Then Return 0
            ServiceListener.Count(System.Reflection.MethodInfo.GetCurrentMethod.Name, RstInventory.RecordCount)
            Return RstInventory.RecordCount
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' send item from handheld to host
    ''' </summary>
    Public Sub PostItem(Item As InventoryItem) Implements IInventoryList.PostItem
        Try
            RSTtoSaveCreate()
            With RstToSave
                .AddNew()
                .Fields("BarCode").Value = Item.BarCode
                .Fields("Description").Value = Item.Description
                .Fields("Quantity").Value = Item.Quantity
                .Fields("Price").Value = Item.Price
                .Update()
            End With
            ServiceListener.PostItem(System.Reflection.MethodInfo.GetCurrentMethod.Name, Item)
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' send list of items from handheld to host
    ''' </summary>
    ''' <param name="PartialList">send list in any order</param>
    Public Sub PostPartialList(PartialList As System.Collections.Generic.List(Of InventoryItem)) Implements IInventoryList.PostPartialList
        Try
            RSTtoSaveCreate()
            If PartialList Is Nothing Then Exit Sub
            For Each Item As InventoryItem In PartialList
                With RstToSave
                    .AddNew()
                    .Fields("BarCode").Value = Item.BarCode
                    If Item.Description = "" Then Item.Description = "Goods Item " & Item.BarCode
                    .Fields("Description").Value = Item.Description
                    .Fields("Quantity").Value = Item.Quantity
                    .Fields("Price").Value = Item.Price
                    .Update()
                End With
            Next
            ServiceListener.PostPartialList(System.Reflection.MethodInfo.GetCurrentMethod.Name, PartialList)
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' saves data by creating XML file on disk
    ''' </summary>
    Public Function Save() As Boolean Implements IInventoryList.Save
        Try
            If Defence.data_demo() Then
                If RstToSave Is Nothing Then Return False
                Dim FileName As String = PathToExchange() + "\InventoryListFromTCD.xml"
                If System.IO.File.Exists(FileName) Then System.IO.File.Delete(FileName)
                RstToSave.Save(FileName, ADODB.PersistFormatEnum.adPersistXML)
                ServiceListener.Save(System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Else
                'Функция не доступна
                ServiceListener.NotRegisteredRaise()
            End If
            RstToSave.Close()
            RstToSave = Nothing
            Return True
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' saves data by creating XML file on disk. 
    ''' </summary>
    ''' <param name="RandomTime">parameter is needed to correctly locate methods in WCF interface. It is not recommended for use.</param>
    Public Function SaveNoCash(RandomTime As String) As Boolean Implements IInventoryList.SaveNoCash
        Return Save()
    End Function
    ''' <summary>
    ''' works just like a bar code scanner: puts into active window (like a keyboard text of bar code with symbol condition)
    ''' </summary>
    Public Sub PostBarCodeScanner(Item As InventoryItem) Implements IInventoryList.PostBarCodeScanner
        Try
            System.Windows.Forms.SendKeys.Send(EscapeSendKeys(Item.BarCode) & "{Enter}")
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' wraps characters that SendKeys treats as special into braces so they are typed literally
    ''' </summary>
    Private Shared Function EscapeSendKeys(Text As String) As String
        If Text Is Nothing Then Return ""
        Dim Result As New System.Text.StringBuilder
        For Each C As Char In Text
            If "+^%~(){}[]".IndexOf(C) >= 0 Then
                Result.Append("{"c).Append(C).Append("}"c)
            Else
                Result.Append(C)
            End If
        Next
        Return Result.ToString()
    End Function
End Class

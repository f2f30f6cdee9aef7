' Stand-in for ADODB.Recordset (Microsoft ActiveX Data Objects): a client-side static cursor over
' either an XML file in ADO's persistence format (Provider=MSPersist) or a query on a Connection.
' A recordset on one table writes AddNew, Update, Delete and AppendChunk back through that
' table's key.
Imports System.Data
Imports Mono.Data.Sqlite

''' <summary>
''' The members that the program calls through the recordset's interface.
''' </summary>
Public Interface _Recordset
    ReadOnly Property Fields As Fields
    Sub AddNew()
    Sub Update()
    Sub Close()
End Interface

Friend Class Column
    Public Name As String
    Public Type As Type
    ''' <summary>The column of the base table, for writes.</summary>
    Public BaseName As String
    ''' <summary>The attribute that holds the column in a persisted file, with its schema.</summary>
    Public XmlName As String
    Public XmlSchema As XElement
End Class

Friend Class Row
    Public Values As Object()
    Public Deleted As Boolean
    Public IsNew As Boolean
    Public Changed As New HashSet(Of Integer)
End Class

''' <summary>
''' The rows and columns that a recordset and its clones share.
''' </summary>
Friend Class RowSet
    Public Columns As New List(Of Column)
    Public Rows As New List(Of Row)
    Public Table As String
    Public KeyIndex As Integer = -1
End Class

Public Class Recordset
    Implements _Recordset

    Private _data As RowSet
    Private _index As Integer
    Private _connection As Connection
    Private _source As String
    Private _filter As String = ""
    Private _filterColumn As Integer = -1
    Private _filterValue As String

    Public Property CursorType As CursorTypeEnum
    Public Property CursorLocation As CursorLocationEnum
    ''' <summary>
    ''' CursorType, CursorLocation and LockType are only stored here. The cursor is always a static
    ''' client-side one, and with adLockReadOnly, Update and Delete still write, where ADO refuses
    ''' them.
    ''' </summary>
    Public Property LockType As LockTypeEnum

    Public Sub Open(Source As Object, Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified,
                    Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = CommandTypeEnum.adCmdUnspecified)
        If CursorType <> CursorTypeEnum.adOpenUnspecified Then Me.CursorType = CursorType
        If LockType <> LockTypeEnum.adLockUnspecified Then Me.LockType = LockType
        _source = CStr(Source)
        ' Any ActiveConnection that is not a Connection, a connection string among them, makes
        ' Source be read as a persisted XML file, whereas ADO opens a connection from a string.
        ' Options, such as adCmdFile, is ignored.
        If TypeOf ActiveConnection Is Connection Then
            _connection = ActiveConnection
            Query()
        Else
            _data = PersistXml.Read(_source)
        End If
        MoveFirst()
    End Sub

    ''' <summary>
    ''' Jet's numbers are 32-bit, so SQLite's 64-bit integers read as Integer.
    ''' </summary>
    Private Sub Query()
        _data = New RowSet
        Using command = _connection.Prepare(_source), reader = command.ExecuteReader()
            Dim schema = reader.GetSchemaTable()
            Dim tables As New HashSet(Of String)
            For i = 0 To reader.FieldCount - 1
                Dim info = schema.Rows(i)
                Dim type = reader.GetFieldType(i)
                If reader.GetDataTypeName(i).ToUpperInvariant().Contains("DATE") Then type = GetType(Date)
                If type Is GetType(Long) Then type = GetType(Integer)
                _data.Columns.Add(New Column With {.Name = reader.GetName(i), .BaseName = ToText(info("BaseColumnName")), .Type = type})
                Dim table = ToText(info("BaseTableName"))
                If table <> "" Then tables.Add(table)
                If table <> "" AndAlso Not IsDBNull(info("IsKey")) AndAlso CBool(info("IsKey")) AndAlso _data.KeyIndex < 0 Then _data.KeyIndex = i
            Next
            If tables.Count = 1 Then _data.Table = tables.First()
            While reader.Read()
                Dim values(reader.FieldCount - 1) As Object
                For i = 0 To reader.FieldCount - 1
                    values(i) = ReadValue(reader, i, _data.Columns(i).Type)
                Next
                _data.Rows.Add(New Row With {.Values = values})
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Dates are kept as OADate numbers; 64-bit integers that fit read as Integer.
    ''' </summary>
    Private Shared Function ReadValue(reader As SqliteDataReader, ordinal As Integer, type As Type) As Object
        If reader.IsDBNull(ordinal) Then Return DBNull.Value
        If type Is GetType(Date) Then Return Date.FromOADate(reader.GetDouble(ordinal))
        Dim value = reader.GetValue(ordinal)
        If TypeOf value Is Long AndAlso CLng(value) <= Integer.MaxValue AndAlso CLng(value) >= Integer.MinValue Then Return CInt(value)
        Return value
    End Function

    Private Shared Function ToText(value As Object) As String
        Return If(IsDBNull(value), "", CStr(value))
    End Function

    Private ReadOnly Property Data As RowSet
        Get
            If _data Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Return _data
        End Get
    End Property

    Friend ReadOnly Property Columns As List(Of Column)
        Get
            Return Data.Columns
        End Get
    End Property

    Private ReadOnly Property Current As Row
        Get
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            Return Data.Rows(_index)
        End Get
    End Property

    Public ReadOnly Property Fields As Fields Implements _Recordset.Fields
        Get
            Return New Fields(Me)
        End Get
    End Property

    Friend Function GetValue(ordinal As Integer) As Object
        Return Current.Values(ordinal)
    End Function

    Friend Sub SetValue(ordinal As Integer, value As Object)
        Dim row = Current
        row.Values(ordinal) = Coerce(value, Data.Columns(ordinal).Type)
        row.Changed.Add(ordinal)
    End Sub

    ''' <summary>
    ''' A value takes the type of its column, as ADO converts it on assignment.
    ''' </summary>
    Friend Shared Function Coerce(value As Object, type As Type) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
        If type Is GetType(Date) AndAlso Not TypeOf value Is Date AndAlso IsNumeric(value) Then Return Date.FromOADate(CDbl(value))
        If type Is GetType(Object) OrElse type Is GetType(Byte()) Then Return value
        Return CompilerServices.Conversions.ChangeType(value, type)
    End Function

    Private Function Visible(row As Row) As Boolean
        If row.Deleted Then Return False
        If _filterColumn < 0 Then Return True
        Return Matches(row.Values(_filterColumn), _filterValue)
    End Function

    Private Shared Function Matches(value As Object, wanted As String) As Boolean
        If IsDBNull(value) Then Return False
        If IsNumeric(value) AndAlso IsNumeric(wanted) Then Return CDbl(value) = Val(wanted)
        Return String.Equals(CStr(value), wanted, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function NextVisible(start As Integer) As Integer
        Dim rows = Data.Rows
        For i = start To rows.Count - 1
            If Visible(rows(i)) Then Return i
        Next
        Return rows.Count
    End Function

    Public ReadOnly Property EOF As Boolean
        Get
            Return _index >= Data.Rows.Count
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            Return Data.Rows.Where(AddressOf Visible).Count()
        End Get
    End Property

    ''' <summary>
    ''' The 1-based place of the current row among the visible rows.
    ''' </summary>
    Public WriteOnly Property AbsolutePosition As Integer
        Set(value As Integer)
            ' In this stub the property can only be written, unlike ADO, where AbsolutePosition
            ' can also be read.
            If value < 1 Then Throw New ArgumentOutOfRangeException(NameOf(AbsolutePosition), "Arguments are of the wrong type, are out of acceptable range, or are in conflict with one another.")
            MoveFirst()
            For i = 2 To value
                MoveNext()
            Next
        End Set
    End Property

    Public ReadOnly Property ActiveConnection As Connection
        Get
            Return _connection
        End Get
    End Property

    Public Sub MoveFirst()
        _index = NextVisible(0)
    End Sub

    Public Sub MoveNext()
        _index = NextVisible(Math.Min(_index + 1, Data.Rows.Count))
    End Sub

    ''' <summary>
    ''' Shows only the rows whose field equals the value: "field=value".
    ''' </summary>
    Public Property Filter As String
        Get
            Return _filter
        End Get
        Set(value As String)
            _filter = value
            If String.IsNullOrEmpty(value) Then
                _filterColumn = -1
            Else
                ' Only one criterion of the form field=value is understood, split at the first
                ' equals sign. ADO also takes other comparison operators, LIKE, and criteria
                ' joined with AND or OR.
                ParseCriterion(value, _filterColumn, _filterValue)
            End If
            MoveFirst()
        End Set
    End Property

    ''' <summary>
    ''' Goes forward from the current row to the first row where "field = value"; EOF when none.
    ''' </summary>
    Public Sub Find(Criteria As String)
        Dim column As Integer, wanted As String = Nothing
        ' Only equality is searched, and only forward. ADO's Find also takes other operators and
        ' the SkipRows, SearchDirection and Start arguments, which this stub does not have.
        ParseCriterion(Criteria, column, wanted)
        Do Until EOF OrElse Matches(Data.Rows(_index).Values(column), wanted)
            MoveNext()
        Loop
    End Sub

    Private Sub ParseCriterion(criterion As String, ByRef column As Integer, ByRef wanted As String)
        Dim parts = criterion.Split({"="c}, 2)
        column = Fields.Ordinal(parts(0).Trim())
        wanted = parts(1).Trim().Trim("'"c, "#"c)
    End Sub

    Public Function Clone() As Recordset
        Dim copy As New Recordset With {._data = Data, ._connection = _connection, ._source = _source,
                                       .CursorType = CursorType, .CursorLocation = CursorLocation, .LockType = LockType}
        copy.MoveFirst()
        Return copy
    End Function

    Public Sub AddNew() Implements _Recordset.AddNew
        Dim values(Data.Columns.Count - 1) As Object
        For i = 0 To values.Length - 1
            values(i) = DBNull.Value
        Next
        Data.Rows.Add(New Row With {.Values = values, .IsNew = True})
        _index = Data.Rows.Count - 1
    End Sub

    Public Sub Update() Implements _Recordset.Update
        Dim row = Current
        If _connection IsNot Nothing Then
            Dim columns = row.Changed.ToList()
            Dim names = columns.Select(Function(c) "[" & Data.Columns(c).BaseName & "]").ToList()
            Dim sql As String
            If row.IsNew Then
                sql = If(columns.Count = 0, "insert into [" & WriteTable() & "] default values",
                         "insert into [" & WriteTable() & "] (" & String.Join(", ", names) & ") values (" & String.Join(", ", columns.Select(Function(c) "@p" & c)) & ")")
            ElseIf columns.Count > 0 Then
                sql = "update [" & WriteTable() & "] set " & String.Join(", ", columns.Select(Function(c, i) names(i) & " = @p" & c)) & KeyCondition()
            Else
                sql = Nothing
            End If
            If sql IsNot Nothing Then
                Using command = _connection.Sqlite.CreateCommand()
                    command.CommandText = sql
                    For Each c In columns
                        command.Parameters.Add(New SqliteParameter("@p" & c, ToDatabase(row.Values(c))))
                    Next
                    If Not row.IsNew Then command.Parameters.Add(New SqliteParameter("@key", row.Values(Data.KeyIndex)))
                    command.ExecuteNonQuery()
                End Using
                If row.IsNew Then
                    Using command = _connection.Sqlite.CreateCommand()
                        command.CommandText = "select last_insert_rowid()"
                        row.Values(Data.KeyIndex) = Coerce(command.ExecuteScalar(), Data.Columns(Data.KeyIndex).Type)
                    End Using
                End If
            End If
        End If
        row.IsNew = False
        row.Changed.Clear()
    End Sub

    Private Function WriteTable() As String
        If Data.Table Is Nothing OrElse Data.KeyIndex < 0 Then Throw New InvalidOperationException("Current Recordset does not support updating.")
        Return Data.Table
    End Function

    Private Function KeyCondition() As String
        Return " where [" & Data.Columns(Data.KeyIndex).BaseName & "] = @key"
    End Function

    ''' <summary>
    ''' Dates are kept as Jet keeps them, as OADate numbers.
    ''' </summary>
    Private Shared Function ToDatabase(value As Object) As Object
        If TypeOf value Is Date Then Return CDate(value).ToOADate()
        If TypeOf value Is Decimal Then Return CDbl(value)
        Return value
    End Function

    Public Sub Delete()
        Dim row = Current
        If _connection IsNot Nothing AndAlso Not row.IsNew Then
            Using command = _connection.Sqlite.CreateCommand()
                command.CommandText = "delete from [" & WriteTable() & "]" & KeyCondition()
                command.Parameters.Add(New SqliteParameter("@key", row.Values(Data.KeyIndex)))
                command.ExecuteNonQuery()
            End Using
        End If
        row.Deleted = True
    End Sub

    ''' <summary>
    ''' Reads the current row again from its table.
    ''' </summary>
    Public Sub Resync(AffectRecords As AffectEnum, ResyncValues As ResyncEnum)
        ' AffectRecords and ResyncValues are ignored, so the current row is always read again with
        ' all its values, as adAffectCurrent with adResyncAllValues does in ADO.
        Dim row = Current
        Using command = _connection.Sqlite.CreateCommand()
            command.CommandText = "select * from [" & WriteTable() & "]" & KeyCondition()
            command.Parameters.Add(New SqliteParameter("@key", row.Values(Data.KeyIndex)))
            Using reader = command.ExecuteReader()
                If reader.Read() Then
                    For i = 0 To Data.Columns.Count - 1
                        row.Values(i) = ReadValue(reader, reader.GetOrdinal(Data.Columns(i).BaseName), Data.Columns(i).Type)
                    Next
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Runs the query again.
    ''' </summary>
    Public Sub Requery()
        Query()
        MoveFirst()
    End Sub

    Public Sub Save(Destination As String, PersistFormat As PersistFormatEnum)
        ' PersistFormat is ignored and the file is always XML, whereas ADO writes its binary ADTG
        ' format when adPersistADTG is asked for.
        PersistXml.Write(Destination, Data.Columns, Data.Rows.Where(AddressOf Visible))
    End Sub

    Public Sub Close() Implements _Recordset.Close
        _data = Nothing
    End Sub
End Class

''' <summary>
''' The fields of the current row, by name or by index.
''' </summary>
Public Class Fields
    Implements IEnumerable

    Private ReadOnly _recordset As Recordset

    Friend Sub New(recordset As Recordset)
        _recordset = recordset
    End Sub

    Default Public ReadOnly Property Item(Index As Object) As Field
        Get
            Return New Field(_recordset, If(TypeOf Index Is String, Ordinal(CStr(Index)), CInt(Index)))
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _recordset.Columns.Count
        End Get
    End Property

    Friend Function Ordinal(name As String) As Integer
        Dim index = _recordset.Columns.FindIndex(Function(c) c.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
        If index < 0 Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
        Return index
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).GetEnumerator()
    End Function
End Class

Public Class Field
    Private ReadOnly _recordset As Recordset
    Private ReadOnly _ordinal As Integer

    Friend Sub New(recordset As Recordset, ordinal As Integer)
        If ordinal < 0 OrElse ordinal >= recordset.Columns.Count Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
        _recordset = recordset
        _ordinal = ordinal
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _recordset.Columns(_ordinal).Name
        End Get
    End Property

    Public Property Value As Object
        Get
            Return _recordset.GetValue(_ordinal)
        End Get
        Set(value As Object)
            _recordset.SetValue(_ordinal, value)
        End Set
    End Property

    ''' <summary>
    ''' Adds the bytes to the end of the field's value.
    ''' </summary>
    Public Sub AppendChunk(Data As Object)
        Dim before = _recordset.GetValue(_ordinal)
        Dim bytes As Byte() = Data
        ' Each call appends to the value already there. In ADO, the first AppendChunk on a field
        ' after other operations replaces the existing data, and only later calls append.
        If Not IsDBNull(before) Then bytes = CType(before, Byte()).Concat(bytes).ToArray()
        _recordset.SetValue(_ordinal, bytes)
    End Sub
End Class

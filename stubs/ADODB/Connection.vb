' Stand-in for ADODB.Connection (Microsoft ActiveX Data Objects). A Jet OLE DB connection string
' (Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<file>) is handed on to SQLite through
' Mono.Data.Sqlite, Data Source being the SQLite file; any other provider fails as ADO does.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class Connection
    Private Const JetProvider As String = "Microsoft.Jet.OLEDB.4.0"

    Friend Sqlite As SqliteConnection

    Public Property ConnectionString As String = ""

    ''' <summary>
    ''' The provider that the connection string names.
    ''' </summary>
    Public ReadOnly Property Provider As String
        Get
            Return Parameter("Provider")
        End Get
    End Property

    Public Sub Open(Optional ConnectionString As String = "")
        If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
        If Not Provider.Equals(JetProvider, StringComparison.OrdinalIgnoreCase) Then
            Throw New Runtime.InteropServices.COMException("Provider cannot be found. It may not be properly installed.", &H800A0E7A)
        End If
        Dim builder As New SqliteConnectionStringBuilder()
        builder.DataSource = Parameter("Data Source")
        builder.FailIfMissing = True
        builder.DefaultTimeout = 30
        builder.Enlist = False
        Sqlite = New SqliteConnection(builder.ConnectionString)
        Sqlite.Open()
    End Sub

    ''' <summary>
    ''' Runs a statement that returns no rows.
    ''' </summary>
    Public Sub Execute(CommandText As String)
        Using command = Prepare(CommandText)
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Close()
        If Sqlite IsNot Nothing Then Sqlite.Close()
        Sqlite = Nothing
    End Sub

    Friend Function Prepare(sql As String) As SqliteCommand
        If Sqlite Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        Dim command = Sqlite.CreateCommand()
        command.CommandText = ToSqlite(sql)
        Return command
    End Function

    Private Function Parameter(name As String) As String
        For Each part In ConnectionString.Split(";"c)
            Dim pair = part.Split({"="c}, 2)
            If pair.Length = 2 AndAlso pair(0).Trim().Equals(name, StringComparison.OrdinalIgnoreCase) Then Return pair(1).Trim()
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Puts what Jet reads and SQLite does not into SQLite's form: #date# literals outside strings
    ''' become the OADate numbers that dates are kept as, and SELECT TOP n becomes LIMIT n.
    ''' </summary>
    Friend Shared Function ToSqlite(sql As String) As String
        sql = Regex.Replace(sql, "'[^']*'|#([^#']+)#", Function(m) If(m.Groups(1).Success, Date.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture).ToOADate().ToString("R", CultureInfo.InvariantCulture), m.Value))
        Dim top = Regex.Match(sql, "^\s*select\s+(distinct\s+)?top\s+(\d+)\s+", RegexOptions.IgnoreCase)
        If top.Success Then
            sql = "select " & top.Groups(1).Value & sql.Substring(top.Length).TrimEnd().TrimEnd(";"c) & " limit " & top.Groups(2).Value
        End If
        Return sql
    End Function
End Class

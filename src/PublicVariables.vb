Imports Microsoft.Win32
Module PublicVariables
    Public ServiceListener As ExchangeListener
    Public RstToSave As ADODB.Recordset = Nothing
    Public MyMutex As System.Threading.Mutex
    Public RstInventory As ADODB.Recordset = Nothing

    ''' <summary>
    ''' Opens XML recordset file of inventory list for WCF service work
    ''' </summary>
    Sub RstInventoryCreate()
        Try
            If RstInventory Is Nothing Then
                RstInventory = New ADODB.Recordset
                RstInventory.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                Dim File As String = PathToExchange() + "\InventoryListToTCD.xml"
                RstInventory.Open(File, "Provider=MSPersist;", ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdFile)
            End If
        Catch ex As Exception
            RstInventory = Nothing
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    Function IsRstFieldExist(ByVal recordset As ADODB.Recordset, ByVal fieldName As String) As Boolean
        For Each field As ADODB.Field In recordset.Fields
            If field.Name = fieldName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Creates recordset of result list for WCF service work
    ''' </summary>
    Sub RSTtoSaveCreate()
        Try
            RstInventoryCreate()
            If RstToSave Is Nothing Then
                RstToSave = RstInventory.Clone()
                If RstToSave.RecordCount > 0 Then
                    RstToSave.MoveFirst()
                End If
                Do While Not RstToSave.EOF
                    RstToSave.Delete()
                    RstToSave.MoveNext()
                Loop
                RstInventory.Close()
                RstInventory = Nothing
                RstInventoryCreate()
            End If
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    Function PathToExchange() As String
        Try
            Dim Path As String = ""
            If My.Settings.PathToExchange = "" Then
                Path = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\BarCodeTerminalExchange"
            Else
                Path = My.Settings.PathToExchange
            End If
            If Not System.IO.Directory.Exists(Path) Then System.IO.Directory.CreateDirectory(Path)
            Return Path
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Return ""
        End Try
    End Function

    Function TCUPathToExchange() As String
        Try
            Dim Path As String = ""
            If My.Settings.TCUPathToExchange = "" Then
                Path = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\TCUExchange\"
            Else
                Path = My.Settings.TCUPathToExchange
            End If
            If Not System.IO.Directory.Exists(Path) Then System.IO.Directory.CreateDirectory(Path)
            Return Path
        Catch ex As Exception
            ServiceListener.ExceptionRaise(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Sets (unsets) the program to run when the system boots
    ''' </summary>
    Sub SetAutoRun(SetAuto As Boolean)
        Try
            Using rk As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                If SetAuto Then
                    If rk IsNot Nothing Then rk.SetValue(Application.ProductName, Application.ExecutablePath)
                Else
                    If rk.GetValue(Application.ProductName) IsNot Nothing Then rk.DeleteValue(Application.ProductName)
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the program to run when the system boots
    ''' </summary>
    Function GetAutoRun() As Boolean
        Try
            Using rk As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                If rk.GetValue(Application.ProductName) IsNot Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs the standard dialog box to connect to the database and returns the connection to the database
    ''' </summary>
    ''' <param name="ConnectionString">Initial connection string</param>
    ''' <returns>Open database connection</returns>
    Function OpenConnectionDialog(ConnectionString As String) As ADODB.Connection
        Dim MyLink As New MSDASC.DataLinks
        Dim myConnection As New ADODB.Connection
        myConnection.ConnectionString = ConnectionString
        If MyLink.PromptEdit(myConnection) = False Then
            Return Nothing
        Else
            Dim MyConnection2 As New ADODB.Connection
            MyConnection2.ConnectionString = myConnection.ConnectionString
            MyConnection2.Open()
            Return MyConnection2
        End If
    End Function
    ''' <summary>
    ''' Returns an open connection to the database defined at the Options Form. Throws EmptyConnectionStringException if the database connection string is empty
    ''' </summary>
    ''' <returns>open database connection</returns>
    Function OpenTCUConnection() As ADODB.Connection
        If My.Settings.TCUConnectionString = "" Then
            Throw New EmptyConnectionStringException
        End If
        Dim MyConnection As New ADODB.Connection
        MyConnection.Open(My.Settings.TCUConnectionString)
        Return MyConnection
    End Function

    ''' <summary>
    ''' Returns an open recordset for a given SQL query and connection to TCU
    ''' </summary>
    ''' <param name="SqlStr">The string containing the SQL command</param>
    ''' <param name="MyConnection">Declared database connection TCU</param>
    ''' <returns>Recordset for SQL request</returns>
    Function OpenRecordset(SqlStr As String, MyConnection As ADODB.Connection, Optional CursorType As ADODB.CursorTypeEnum = ADODB.CursorTypeEnum.adOpenStatic, Optional CursorLocation As ADODB.CursorLocationEnum = ADODB.CursorLocationEnum.adUseClient, Optional LockType As ADODB.LockTypeEnum = ADODB.LockTypeEnum.adLockOptimistic) As ADODB.Recordset
        Dim MyRst As New ADODB.Recordset
        MyRst.CursorType = CursorType
        MyRst.CursorLocation = CursorLocation
        MyRst.LockType = LockType
        MyRst.Open(CaseWhenToIIf(SqlStr), MyConnection)
        Return MyRst
    End Function

    ''' <summary>
    ''' Opens a recordset from XML file
    ''' </summary>
    ''' <param name="PathToXML">path to XML file</param>
    ''' <returns>XML-recordset</returns>
    Function OpenXMLRecordset(PathToXML As String) As ADODB.Recordset
        Dim MyRst As New ADODB.Recordset
        MyRst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        MyRst.Open(PathToXML, "Provider=MSPersist;", ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdFile)
        Return MyRst
    End Function

    ''' <summary>
    ''' Check the connection type to database based on provider name
    ''' </summary>
    ''' <param name="ConnectionString">Connection string to database</param>
    Function GetConnectionType(ConnectionString As String) As TCUConnectionType
        GetConnectionType = TCUConnectionType.MSAccess
        If GetParameterFromConnection(ConnectionString, "Provider") = "Microsoft.Jet.OLEDB.4.0" Then
            GetConnectionType = TCUConnectionType.MSAccess
        Else
            GetConnectionType = TCUConnectionType.MSSQL
        End If
    End Function

    ''' <summary>
    '''  Retrieves the database connection string parameter
    ''' </summary>
    ''' <param name="ConnectionString">connection string</param>
    ''' <param name="ParameterName">parameter name</param>
    Public Function GetParameterFromConnection(ConnectionString As String, ParameterName As String) As String
        GetParameterFromConnection = ""
        Dim MatchIndex As Integer = InStr(ConnectionString, ParameterName & "=")
        If MatchIndex > 0 Then
            Dim SearchString As String = Mid(ConnectionString, MatchIndex + Len(ParameterName & "="))
            Dim EndIndex = InStr(SearchString, ";")
            If EndIndex > 1 Then
                SearchString = Mid(SearchString, 1, EndIndex - 1)
            End If
            Return SearchString
        End If
    End Function

    ''' <summary>
    ''' Checks whether InputValue contains the Null and returns the DefValue if yes, and the InputValue otherwise
    ''' </summary>
    ''' <param name="InputValue">Value to check for Null</param>
    ''' <param name="DefValue">Default value returned by function if InputValue=Null</param>
    Public Function Nz(InputValue As Object, DefValue As Object) As Object
        If InputValue Is Nothing OrElse IsDBNull(InputValue) Then
            Nz = DefValue
        Else
            Nz = InputValue
        End If
    End Function

    ''' <summary>
    ''' Checks whether InputValue contains the Null and returns 0 if yes, and the InputValue otherwise
    ''' </summary>
    ''' <param name="InputValue">Value to check for Null</param>
    Public Function NZInt(InputValue As Integer?) As Integer
        If Not InputValue.HasValue OrElse IsDBNull(InputValue) Then
            NZInt = 0
        Else
            NZInt = InputValue
        End If
    End Function

    ''' <summary>
    ''' Checks whether InputValue contains the Null and returns 0 if yes, and the InputValue otherwise
    ''' </summary>
    ''' <param name="InputValue">Value to check for Null</param>
    Public Function NZDbl(InputValue As Double?) As Double
        If Not InputValue.HasValue OrElse IsDBNull(InputValue) Then
            NZDbl = 0
        Else
            NZDbl = InputValue
        End If
    End Function

    Public Function GetCount(TableName As String, KeyName As String, AgentId As Integer, FileName As String) As Integer
        If My.Settings.TCUConnectionType = PublicVariables.TCUExchangeType.Database Then
            'Работаем с базой
            Dim cn As ADODB.Connection = OpenTCUConnection()
            Dim SqlStr As String = "select count(" & KeyName & ") as count_records from " & TableName
            Dim rs As ADODB.Recordset = OpenRecordset(SqlStr, cn, , , ADODB.LockTypeEnum.adLockReadOnly)
            If rs.RecordCount > 0 Then
                GetCount = NZInt(rs.Fields("count_records").Value)
            Else
                GetCount = 0
            End If
            rs.Close()
            cn.Close()
        Else
            Dim rsTTNItems As ADODB.Recordset = OpenXMLRecordset(TCUPathToExchange() & FileName & "_" & AgentId & ".xml")
            GetCount = rsTTNItems.RecordCount
            rsTTNItems.Close()
        End If
    End Function

    ''' <summary>
    ''' Replaces conversion blocks CASE WHEN...ELSE...End construction with the plug-in IIF function
    ''' </summary>
    ''' <param name="MyString">SQL-query to replace string</param>
    Public Function CaseWhenToIIf(MyString As String) As String
        CaseWhenToIIf = MyString
        If GetConnectionType(My.Settings.TCUConnectionString) = TCUConnectionType.MSAccess Then
            ' Only whole keywords, in any case, are replaced; string literals stay as they are.
            Return Text.RegularExpressions.Regex.Replace(MyString, "'[^']*'|\bcase when\b|\bthen\b|\belse\b|\bend\b|\{ fn DAYOFWEEK\b|}",
                                                         Function(found) If(found.Value.StartsWith("'"), found.Value, AccessKeywords(found.Value)), Text.RegularExpressions.RegexOptions.IgnoreCase)
        End If
    End Function

    ''' <summary>
    ''' The Access forms of the keywords that CaseWhenToIIf replaces.
    ''' </summary>
    Private ReadOnly AccessKeywords As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"case when", "iif("}, {"then", ","}, {"else", ","}, {"end", ")"}, {"{ fn DAYOFWEEK", "weekday"}, {"}", ""}}

    Public Class EmptyConnectionStringException
        Inherits Exception
        Public Sub New()
            MyBase.New(My.Resources.CommonTranslator.msgTCUConnectionStringEmpty)
        End Sub
    End Class

    Public Enum TCUConnectionType
        MSAccess
        MSSQL
    End Enum

    Public Enum ExchangeFormatEnum
        XML
        CSV
        XLS
    End Enum

    Public Enum TCUExchangeType
        Database
        XML
    End Enum
End Module

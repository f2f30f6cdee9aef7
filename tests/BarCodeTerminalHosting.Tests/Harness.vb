Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization.Json
Imports System.Text
Imports BarCodeTerminalHosting
Imports Mono.Data.Sqlite

''' <summary>
''' The program as its tests meet it: one Form1, shown once on the test thread, whose hosts answer
''' on Port, with the accounting database and the exchange folders in a folder of the test run.
''' </summary>
Friend Module Harness
    Public Const Port As Integer = 18080
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "bcth-tests-" & Process.GetCurrentProcess().Id)
    ' Each test gets a folder of its own: SQLite must not meet a new file where one that the
    ' program still holds open was deleted.
    Public Work, Exchange, TcuExchange, Database As String
    Private _tests As Integer
    Private ReadOnly DataFolder As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "data")
    ''' <summary>The Bing Maps stand-in, which tests/run builds; http_proxy points the program at it.</summary>
    Public ReadOnly BingMaps As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "..", "stubs", "BingMaps", "bin", "Debug", "net48", "BingMaps.exe"))
    Private _program As Form1

    Public ReadOnly Property Settings As BarCodeTerminalHosting.My.MySettings
        Get
            Return BarCodeTerminalHosting.My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' The started program, with a new database made from stubs/tcu.sql and tests/data/tcu-fixture.sql,
    ''' empty exchange folders and the settings that the tests start from.
    ''' </summary>
    Function Fresh() As Form1
        _tests += 1
        Work = Path.Combine(Root, CStr(_tests))
        Exchange = Path.Combine(Work, "exchange")
        TcuExchange = Path.Combine(Work, "tcu") & Path.DirectorySeparatorChar
        Database = Path.Combine(Work, "tcu.db")
        Directory.CreateDirectory(Exchange)
        Directory.CreateDirectory(TcuExchange)
        File.WriteAllBytes(Database, {})
        Execute(File.ReadAllText(Path.Combine(DataFolder, "tcu.sql")) & File.ReadAllText(Path.Combine(DataFolder, "tcu-fixture.sql")))
        ' Form1's constructor upgrades the settings, so they are set after it.
        Dim starting = _program Is Nothing
        If starting Then _program = New Form1()
        With Settings
            .Port = Port
            .PathToExchange = Exchange
            .TCUPathToExchange = TcuExchange
            .TCUConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Database
            .TCUConnectionType = 0
            .AutomaticallyApproveCustomerOrders = False
            .GpsStartTime = 0
            .GpsEndTime = 0
            .AdminLogin = ""
            .AdminPassword = ""
            .DateEndPeriod = Date.Today.AddDays(30)
            .PeriodExpired = False
            .AnswerKey = ""
        End With
        PublicVariables.RstInventory = Nothing
        PublicVariables.RstToSave = Nothing
        For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(open) open IsNot _program).ToList()
            form.Dispose()
        Next
        If starting Then
            _program.Show()
            Pump(Function() Send("GET", "/TestConnection?Address=x").Status = 200)
        End If
        _program.MessageList.Clear()
        Return _program
    End Function

    ''' <summary>
    ''' Points the program at a new database that has the tables and no rows.
    ''' </summary>
    Sub EmptyDatabase()
        Database = Path.Combine(Work, "empty.db")
        File.WriteAllBytes(Database, {})
        Execute(File.ReadAllText(Path.Combine(DataFolder, "tcu.sql")))
        Settings.TCUConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Database
    End Sub

    ''' <summary>
    ''' A picture of the size, JPEG unless another format is given.
    ''' </summary>
    Function Picture(width As Integer, height As Integer, Optional format As Drawing.Imaging.ImageFormat = Nothing) As Byte()
        Using bitmap As New Drawing.Bitmap(width, height), stream As New MemoryStream()
            bitmap.Save(stream, If(format, Drawing.Imaging.ImageFormat.Jpeg))
            Return stream.ToArray()
        End Using
    End Function

    Function PictureSize(base64 As String) As Drawing.Size
        Using stream As New MemoryStream(Convert.FromBase64String(base64)), image = Drawing.Image.FromStream(stream)
            Return image.Size
        End Using
    End Function

    Sub CopyData(name As String, folder As String)
        File.Copy(Path.Combine(DataFolder, name), Path.Combine(folder, name), True)
    End Sub

    ''' <summary>
    ''' Runs the message loop until the condition holds; fails after the timeout.
    ''' </summary>
    Sub Pump(condition As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim deadline = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > deadline Then Assert.Fail("timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Class Reply
        Public Status As Integer
        Public Text As String
    End Class

    ''' <summary>
    ''' An HTTP call to the program; the message loop runs meanwhile, as the services run on it.
    ''' </summary>
    Function Send(method As String, pathAndQuery As String, Optional json As String = Nothing) As Reply
        Dim pending = Threading.Tasks.Task.Run(Function() Fetch(method, "http://localhost:" & Port & pathAndQuery, json))
        Pump(Function() pending.IsCompleted)
        Return pending.Result
    End Function

    Private Function Fetch(method As String, url As String, json As String) As Reply
        Dim request = CType(WebRequest.Create(url), HttpWebRequest)
        request.Method = method
        request.Proxy = Nothing
        If json IsNot Nothing Then
            request.ContentType = "application/json"
            Dim bytes = Encoding.UTF8.GetBytes(json)
            Using body = request.GetRequestStream()
                body.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        Catch ex As WebException
            Return New Reply With {.Status = 0, .Text = ex.Message}
        End Try
        Using reader As New StreamReader(response.GetResponseStream())
            Return New Reply With {.Status = CInt(response.StatusCode), .Text = reader.ReadToEnd()}
        End Using
    End Function

    Function GetJson(Of T)(pathAndQuery As String) As T
        Dim reply = Send("GET", pathAndQuery)
        Assert.That(reply.Status, [Is].EqualTo(200), reply.Text)
        Return FromJson(Of T)(reply.Text)
    End Function

    Function PostJson(pathAndQuery As String, json As String) As Reply
        Return Send("POST", pathAndQuery, json.Replace("'", """"))
    End Function

    Function FromJson(Of T)(json As String) As T
        Using stream As New MemoryStream(Encoding.UTF8.GetBytes(json))
            Return CType(New DataContractJsonSerializer(GetType(T)).ReadObject(stream), T)
        End Using
    End Function

    Sub Execute(sql As String, ParamArray values As Object())
        Using connection = OpenDatabase(), command = connection.CreateCommand()
            command.CommandText = sql
            For i = 0 To values.Length - 1
                command.Parameters.Add(New SqliteParameter("@p" & i, values(i)))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The rows of a query on the accounting database, as the tests check what the program wrote.
    ''' </summary>
    Function Rows(sql As String) As List(Of Object())
        Dim result As New List(Of Object())
        Using connection = OpenDatabase(), command = connection.CreateCommand()
            command.CommandText = sql
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    For i = 0 To reader.FieldCount - 1
                        values(i) = If(reader.GetDataTypeName(i).Contains("DATE") AndAlso Not reader.IsDBNull(i), reader.GetDouble(i), reader.GetValue(i))
                    Next
                    result.Add(values)
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' How many files the program holds open on the test's database: each connection that it
    ''' leaves open keeps one.
    ''' </summary>
    Function DatabaseHandles() As Integer
        Using list = Process.Start(New ProcessStartInfo("ls", "-l /proc/" & Process.GetCurrentProcess().Id & "/fd") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return list.StandardOutput.ReadToEnd().Split(ChrW(10)).Count(Function(line) line.EndsWith(" " & Database))
        End Using
    End Function

    Private Function OpenDatabase() As SqliteConnection
        Dim connection As New SqliteConnection("Data Source=" & Database & ";Enlist=False")
        connection.Open()
        Return connection
    End Function

    ''' <summary>
    ''' Runs the action while every message box that it opens is closed; answers their texts.
    ''' </summary>
    Function AnswerMessageBoxes(action As Action) As List(Of String)
        Return AnswerDialogs(action, Function(form)
                                         If form.GetType().Name <> "MessageBoxForm" Then Return Nothing
                                         Dim text = CStr(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
                                         form.Close()
                                         Return text
                                     End Function)
    End Function

    ''' <summary>
    ''' Runs the action while a timer hands each open form to the answer, which closes the dialogs
    ''' it knows and returns what it saw of them.
    ''' </summary>
    Function AnswerDialogs(action As Action, answer As Func(Of Form, String)) As List(Of String)
        Dim seen As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each form In Application.OpenForms.Cast(Of Form)().ToList()
                                           Dim text = answer(form)
                                           If text IsNot Nothing Then seen.Add(text)
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return seen
    End Function
End Module

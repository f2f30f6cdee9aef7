Imports System.Net
Imports BarCodeTerminalHosting

''' <summary>
''' The process that the Exit test starts: it prints the trial's end that it finds in the saved
''' settings, starts the program's window on its own port, prints "up" once the hosts answer and the
''' start is done, and clicks Exit in the tray menu, which must end the process.
''' </summary>
Module ExitDriver
    Private Const Port As Integer = 18090

    Sub Main()
        Dim program As New Form1()
        Console.WriteLine(BarCodeTerminalHosting.My.MySettings.Default.DateEndPeriod.ToString("yyyy-MM-dd"))
        BarCodeTerminalHosting.My.MySettings.Default.Port = Port
        program.Show()
        Dim deadline = Date.Now.AddSeconds(30)
        Do Until Answers() AndAlso program.Opacity = 1
            If Date.Now > deadline Then Exit Sub
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Console.WriteLine("up")
        program.MenuItemExit.PerformClick()
        Console.WriteLine("still running")
    End Sub

    Private Function Answers() As Boolean
        Dim pending = Threading.Tasks.Task.Run(Function()
                                                Try
                                                    Dim request = WebRequest.Create("http://localhost:" & Port & "/TestConnection?Address=x")
                                                    request.Proxy = Nothing
                                                    request.GetResponse().Close()
                                                    Return True
                                                Catch
                                                    Return False
                                                End Try
                                            End Function)
        Do Until pending.IsCompleted
            Application.DoEvents()
        Loop
        Return pending.Result
    End Function
End Module

Imports System.Net
''' <summary>
''' Service for testing and configuring the server connection
''' </summary>
Public Class TestConnectionWCF
    Implements IConnection
    Public Function TestConnection(Address As String) As ConnectionParameters Implements IConnection.TestConnection
        ' Resolves this machine's own name, so the reply describes the server that answers the
        ' call.
        Dim HostName As IPHostEntry = Dns.GetHostByName(Dns.GetHostName())
        Dim MySend As New BarCodeTerminalHosting.ConnectionParameters
        ' Only the first resolved address is sent. On a machine with several addresses, the
        ' resolver's order decides which one that is.
        MySend.Address = HostName.AddressList(0).ToString()
        ' The port comes from application settings, not from the request.
        MySend.Port = My.Settings.Port
        MySend.DNSName = Dns.GetHostName()
        Return MySend
    End Function
End Class

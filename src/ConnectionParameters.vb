Imports System.Runtime.Serialization

''' <summary>
''' Parameters of the connection to the host
''' </summary>
<DataContract()>
Public Class ConnectionParameters
    ''' <summary>
    ''' Holds the host's IP address as text; TestConnection fills it with the first address that the
    ''' local host name resolves to.
    ''' </summary>
    Private _Address As String
    <DataMember()>
    Public Property Address() As String
        Get
            Return _Address
        End Get
        Set(ByVal value As String)
            _Address = value
        End Set
    End Property
    ''' <summary>
    ''' Stores the port as text; TestConnection copies it from the application's Port setting.
    ''' </summary>
    Private _Port As String
    <DataMember()>
    Public Property Port() As String
        Get
            Return _Port
        End Get
        Set(ByVal value As String)
            _Port = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the server machine's host name, as returned by Dns.GetHostName in TestConnection.
    ''' </summary>
    Private _DNSName As String
    <DataMember()>
    Public Property DNSName() As String
        Get
            Return _DNSName
        End Get
        Set(ByVal value As String)
            _DNSName = value
        End Set
    End Property
End Class

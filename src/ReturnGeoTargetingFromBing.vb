' Asks the Bing Maps REST Locations service for the address at one location's latitude and
' longitude, and raises DownLoadCompleted with the JSON reply parsed into
' BingAddressResponse.AddressResponse. The caller builds it with a key and a location, subscribes
' to DownLoadCompleted, then calls RequestLocationInfo; the reply arrives later on the WebClient's
' completion callback. A download error or a parse failure raises no event at all.
Imports System.Globalization
Imports System.Net
Imports System.Runtime.Serialization.Json
Public Class ReturnGeoTargetingFromBing
    Implements IDisposable
    ''' <summary>
    ''' The client is created with the object itself, so the constructor can attach the handler at
    ''' once; Dispose releases it.
    ''' </summary>
    Private wClient As New WebClient()
    Private _BingKey As String
    Public ReadOnly Property BingKey() As String
        Get
            Return Me._BingKey
        End Get

    End Property

    Private _Location As TCUMobileLocation

    Public ReadOnly Property Location() As TCUMobileLocation
        Get
            Return Me._Location
        End Get
    End Property

    Public Event DownLoadCompleted(ByVal sender As ReturnGeoTargetingFromBing, ByVal returnedLocations As BingAddressResponse.AddressResponse)

    Public Sub Dispose() Implements IDisposable.Dispose
        If wClient IsNot Nothing Then
            wClient.Dispose()
            wClient = Nothing
        End If
    End Sub

    Sub New(ByVal bingKey As String, ByVal location As TCUMobileLocation)
        MyBase.New()
        _Location = location
        _BingKey = bingKey
        AddHandler wClient.DownloadDataCompleted, AddressOf wClient_DownloadDataCompleted
    End Sub

    Public Sub RequestLocationInfo()
        ' Fixed separators keep a latitude such as 51.5 from becoming "51,5" under a comma-decimal
        ' culture, which would blur the comma between latitude and longitude in the path.
        Dim nfi As New NumberFormatInfo
        nfi.NumberDecimalSeparator = "."
        nfi.NumberGroupSeparator = ""
        Dim vUri As New Uri(String.Format("http://dev.virtualearth.net/REST/v1/Locations/{0},{1}" _
                           & "?o=&key={2}" _
                           & "&c=uk", Me.Location.Latitude.ToString(nfi), Me.Location.Longitude.ToString(nfi), Me.BingKey))
        ' A WebClient runs one request at a time, so calling this again before completion throws
        ' instead of queuing.
        Me.wClient.DownloadDataAsync(vUri)
    End Sub

    Private Sub wClient_DownloadDataCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadDataCompletedEventArgs)
        ' After an error the handler stays attached and no event is raised.
        If e.Error Is Nothing Then
            Try
                Dim serializer As New DataContractJsonSerializer(GetType(BingAddressResponse.AddressResponse))
                Dim returnedLocations = CType(serializer.ReadObject(New IO.MemoryStream(e.Result)), BingAddressResponse.AddressResponse)
                RaiseEvent DownLoadCompleted(Me, returnedLocations)
            Catch ex As Exception
            Finally
                If Me.wClient IsNot Nothing Then
                    RemoveHandler Me.wClient.DownloadDataCompleted, AddressOf wClient_DownloadDataCompleted
                End If
            End Try
        End If
    End Sub

End Class

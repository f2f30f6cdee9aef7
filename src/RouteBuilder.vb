' Requests a driving route between a TrajectoryPart's start and end points from the Bing Maps REST
' Routes service, then looks up an address near the end point. BuildRoute starts the download, and
' wClient_DownloadDataCompleted raises DownLoadCompleted with the parsed reply. If that reply
' holds a route, it raises RouteCalculated and calls GetAddress, whose ReturnGeoTargetingFromBing
' reply fills the end point's Near fields and raises RouteDataCompleted. The route itself reaches
' callers only through DownLoadCompleted; the two later events pass the TrajectoryPart. When
' BoundCarPointsToRoute is False, RouteCalculated fires at once, with no request and no address
' lookup.
Imports System.Globalization
Imports System.Net
Imports System.Runtime.Serialization.Json

Public Class RouteBuilder
    Implements IDisposable
    Private wClient As WebClient
    Private _BingKey As String

    Public Property GetAddressForRoutePoints As Boolean = True
    Public Property BoundCarPointsToRoute As Boolean = True
    Public ReadOnly Property BingKey() As String
        Get
            Return Me._BingKey
        End Get
    End Property

    Public Event DownLoadCompleted(ByVal sender As RouteBuilder, ByVal returnedLocations As BingRoutingResponse.Response)
    Public Event RouteCalculated(ByVal sender As RouteBuilder, ByVal trajectoryPart As TrajectoryPart)
    Public Event RouteDataCompleted(ByVal sender As RouteBuilder, ByVal trajectoryPart As TrajectoryPart)

    Public Sub Dispose() Implements IDisposable.Dispose
        If wClient IsNot Nothing Then
            wClient.Dispose()
            wClient = Nothing
        End If
    End Sub
    Sub New(bingKey As String, trajectoryPart As TrajectoryPart)
        MyBase.New()
        _BingKey = bingKey
        _TrajectoryPart = trajectoryPart
        Me.wClient = New WebClient
        AddHandler wClient.DownloadDataCompleted, AddressOf wClient_DownloadDataCompleted
    End Sub

    Private _TrajectoryPart As TrajectoryPart
    Public ReadOnly Property TrajectoryPart As TrajectoryPart
        Get
            Return Me._TrajectoryPart
        End Get
    End Property
    Public Sub BuildRoute()

        ' The shortcut raises RouteCalculated synchronously, inside the call to BuildRoute, before
        ' it returns.
        If (Me.BoundCarPointsToRoute) Then
            Dim nfi As New NumberFormatInfo
            nfi.NumberDecimalSeparator = "."
            nfi.NumberGroupSeparator = ""
            ' Both points use a culture-independent number format, so decimals always use a dot.
            ' The Uri class escapes the space after each comma.
            Dim vUri As New Uri(String.Format("http://dev.virtualearth.net/REST/V1/Routes?wp.0={0}, {1}&wp.1={2}, {3}" _
                                              & "&o=&key={4}" _
                                              & "&c={5}", Me.TrajectoryPart.StartPoint.Latitude.ToString(nfi),
                                              Me.TrajectoryPart.StartPoint.Longitude.ToString(nfi),
                                              Me.TrajectoryPart.EndPoint.Latitude.ToString(nfi),
                                              Me.TrajectoryPart.EndPoint.Longitude.ToString(nfi),
                                              Me.BingKey, "uk"))
            Me.wClient.DownloadDataAsync(vUri)
        Else
            RaiseEvent RouteCalculated(Me, Me.TrajectoryPart)
        End If
    End Sub

    Private Sub wClient_DownloadDataCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadDataCompletedEventArgs)
        If e.Error Is Nothing Then
            Try
                Dim serializer As New DataContractJsonSerializer(GetType(BingRoutingResponse.Response))
                Dim result = CType(serializer.ReadObject(New IO.MemoryStream(e.Result)), BingRoutingResponse.Response)
                ' This event fires before the route check, so subscribers also see replies that
                ' contain no route.
                RaiseEvent DownLoadCompleted(Me, result)
                If result IsNot Nothing Then
                    ' Only the first resource set is searched. An empty ResourceSets makes the
                    ' index throw, which is caught, so no further events follow.
                    Dim route = result.ResourceSets(0).Resources.OfType(Of BingRoutingResponse.Route).FirstOrDefault
                    If route IsNot Nothing Then
                        RaiseEvent RouteCalculated(Me, Me.TrajectoryPart)
                        ' RouteCalculated fires before the lookup starts, so its handlers see the
                        ' end point before its Near fields are set.
                        Me.GetAddress()
                    End If
                End If
            Catch ex As Exception
            Finally
                ' Detaching after the first reply means a RouteBuilder builds at most one route.
                ' Dispose may already have set wClient to Nothing.
                If wClient IsNot Nothing Then RemoveHandler wClient.DownloadDataCompleted, AddressOf wClient_DownloadDataCompleted
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The field keeps the requester reachable, so the completion handler can detach from it and
    ''' dispose it.
    ''' </summary>
    Private addressRequester As ReturnGeoTargetingFromBing
    Public Sub GetAddress()

        Me.addressRequester = New ReturnGeoTargetingFromBing(BingKey, Me.TrajectoryPart.EndPoint)
        AddHandler Me.addressRequester.DownLoadCompleted, AddressOf bingAddressRequester_DownloadDataCompleted
        Me.addressRequester.RequestLocationInfo()

    End Sub

    Private Sub bingAddressRequester_DownloadDataCompleted(ByVal sender As ReturnGeoTargetingFromBing, ByVal result As BingAddressResponse.AddressResponse)
        Try
            ' Any exception in this block, from the reply or the chosen location, skips
            ' RouteDataCompleted, but the Finally block still detaches and disposes the requester.
            Dim location = result.getBestLocation()
            Dim pos As TCUMobileLocation = Me.TrajectoryPart.EndPoint

            pos.NearAddress = location.Name
            ' The first coordinate is stored as latitude and the second as longitude.
            pos.NearLatitude = location.Point.Coordinates(0)
            pos.NearLongitude = location.Point.Coordinates(1)

            RaiseEvent RouteDataCompleted(Me, Me.TrajectoryPart)

        Catch ex As Exception
        Finally
            ' Each requester serves a single lookup, so it is disposed here whether or not the
            ' reply could be used.
            If Me.addressRequester IsNot Nothing Then
                RemoveHandler Me.addressRequester.DownLoadCompleted, AddressOf bingAddressRequester_DownloadDataCompleted
                Me.addressRequester.Dispose()
            End If
        End Try
    End Sub

End Class

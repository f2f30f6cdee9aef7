''' <summary>
''' Pairs a start and an end location as one leg of a trajectory; RouteBuilder routes between the
''' two and looks up an address near the end point.
''' </summary>
Public Class TrajectoryPart
    Private _StartPoint As TCUMobileLocation
    Public Property StartPoint() As TCUMobileLocation
        Get
            Return Me._StartPoint
        End Get
        Set(ByVal value As TCUMobileLocation)
            Me._StartPoint = value
        End Set
    End Property

    Private _EndPoint As TCUMobileLocation
    Public Property EndPoint() As TCUMobileLocation
        Get
            Return Me._EndPoint
        End Get
        Set(ByVal value As TCUMobileLocation)
            Me._EndPoint = value
        End Set
    End Property

End Class

''' <summary>
''' A Document subtype that adds a point id and a table id. It inherits the header fields, the
''' detail list, getDirection and CalcAmount. The base constructor runs, so a new order also starts
''' with an empty detail list.
''' </summary>
<Serializable()> _
<Runtime.Serialization.DataContract()> _
Public Class RestaurantOrder
    Inherits Document

    Private _PointId As Integer
    Private _RestaurantTableId As Integer

    <Runtime.Serialization.DataMember()> _
    Public Property PointId() As Integer
        Get
            Return _PointId
        End Get
        Set(value As Integer)
            _PointId = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property RestaurantTableId() As Integer
        Get
            Return _RestaurantTableId
        End Get
        Set(value As Integer)
            _RestaurantTableId = value
        End Set
    End Property
End Class

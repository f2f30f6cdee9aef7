''' <summary>
''' A serializable data-contract record for one line of a Document, holding the good, several
''' quantity figures, two prices and a discount. Every property only stores and returns its backing
''' field, with no validation. Document.CalcAmount reads DocumentId, Quantity and SalePrice from
''' these lines, so changes to those three members affect the computed totals.
''' </summary>
<Serializable()> _
<Runtime.Serialization.DataContract()> _
Public Class DocumentDetail
    Inherits BaseEntityClass

    ''' <summary>
    ''' Document.CalcAmount groups lines by this value and totals only the first group, so every
    ''' line in one document's list needs the same id to count.
    ''' </summary>
    Private _DocumentId As Integer
    Private _GoodId As Integer
    Private _CurrentQuantity As Double
    ''' <summary>
    ''' The multiplier CalcAmount uses; no link to CurrentQuantity, QuantityInPack or QuantityPack
    ''' is kept in sync here.
    ''' </summary>
    Private _Quantity As Double
    Private _QuantityInPack As Double
    Private _QuantityPack As Double
    Private _QuantityAdd As Double
    ''' <summary>
    ''' The price CalcAmount multiplies by Quantity; PurchasePrice plays no part in that total.
    ''' </summary>
    Private _SalePrice As Double
    Private _PurchasePrice As Double
    ''' <summary>
    ''' Stored only; CalcAmount ignores it, so computed totals are before any discount.
    ''' </summary>
    Private _Discount As Double

    <Runtime.Serialization.DataMember()> _
    Public Property DocumentId() As Integer
        Get
            Return _DocumentId
        End Get
        Set(value As Integer)
            _DocumentId = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property GoodId() As Integer
        Get
            Return _GoodId
        End Get
        Set(value As Integer)
            _GoodId = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property CurrentQuantity() As Double
        Get
            Return _CurrentQuantity
        End Get
        Set(value As Double)
            _CurrentQuantity = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property Quantity() As Double
        Get
            Return _Quantity
        End Get
        Set(value As Double)
            _Quantity = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property QuantityInPack() As Double
        Get
            Return _QuantityInPack
        End Get
        Set(value As Double)
            _QuantityInPack = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property QuantityPack() As Double
        Get
            Return _QuantityPack
        End Get
        Set(value As Double)
            _QuantityPack = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property QuantityAdd() As Double
        Get
            Return _QuantityAdd
        End Get
        Set(value As Double)
            _QuantityAdd = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property SalePrice() As Double
        Get
            Return _SalePrice
        End Get
        Set(value As Double)
            _SalePrice = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property PurchasePrice() As Double
        Get
            Return _PurchasePrice
        End Get
        Set(value As Double)
            _PurchasePrice = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property Discount() As Double
        Get
            Return _Discount
        End Get
        Set(value As Double)
            _Discount = value
        End Set
    End Property
End Class

Imports System.Runtime.Serialization

''' <summary>
''' An inventory list item
''' </summary>
<DataContract()>
Public Class InventoryItem
    ''' <summary>
    ''' The bar code is kept as text, so leading zeros and non-digit symbols survive unchanged.
    ''' </summary>
    Private _BarCode As String
    ''' <summary>
    ''' DataMember sits on the property rather than the private field, so the serializer reads and
    ''' writes through the accessors under the name BarCode.
    ''' </summary>
    <DataMember()>
    Public Property BarCode() As String
        Get
            Return _BarCode
        End Get
        Set(ByVal value As String)
            _BarCode = value
        End Set
    End Property
    ''' <summary>
    ''' Free-text description; the setter applies no length or null check.
    ''' </summary>
    Private _Description As String
    <DataMember()>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    ''' <summary>
    ''' Quantity is a Double, so fractional amounts such as 1.5 fit, and nothing here rejects
    ''' negative values.
    ''' </summary>
    Private _Quantity As Double
    <DataMember()>
    Public Property Quantity() As Double
        Get
            Return _Quantity
        End Get
        Set(ByVal value As Double)
            _Quantity = value
        End Set
    End Property
    Private _Price As Double
    <DataMember()>
    Public Property Price() As Double
        Get
            Return _Price
        End Get
        Set(ByVal value As Double)
            _Price = value
        End Set
    End Property
End Class

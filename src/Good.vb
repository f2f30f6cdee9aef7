' Describes a serializable goods item on BaseDictionaryClass with unit, SKU, quantities, five
' price fields and descriptive data. It also carries nested barcode and recipe lists that are
' serialized with it.
Imports System.Runtime.Serialization
Imports System.Collections.Generic

<DataContract()> <Serializable()> _
Public Class Good
    Inherits BaseDictionaryClass

    <DataMember()> Public Property GoodsCategoryId As Integer
    ''' <summary>
    ''' The unit is held both as an id and as a UOM object, and nothing here keeps the two in step.
    ''' </summary>
    <DataMember()> Public Property UOMId As Integer
    <DataMember()> Public Property UOM As UOM

    <DataMember()> Public Property SKU As String
    <DataMember()> Public Property Quantity As Double
    <DataMember()> Public Property QuantityInPack As Double
    <DataMember()> Public Property DefaultQuantity As Double

    <DataMember()> Public Property PurchasePriceMiddle As Double
    <DataMember()> Public Property Price1 As Double
    <DataMember()> Public Property Price2 As Double
    <DataMember()> Public Property Price3 As Double
    <DataMember()> Public Property Price4 As Double
    <DataMember()> Public Property Price5 As Double
    <DataMember()> Public Property Comment As String
    <DataMember()> Public Property Volume As Double
    <DataMember()> Public Property Weight As Double
    <DataMember()> Public Property ProducedBy As String
    <DataMember()> Public Property State As Integer
    <DataMember()> Public Property GoodType As Integer
    <DataMember()> Public Property Image1 As String
    <DataMember()> Public Property Description As String
    <DataMember()> Public Property MostImportantGoodsItem As Integer

    ''' <summary>
    ''' Both lists start as Nothing because no constructor creates them.
    ''' </summary>
    <DataMember()> Public Property listBarcodes As List(Of Barcode)

    ''' <summary>
    ''' Recipe items are themselves Good instances, so the graph can nest. DataContract is declared
    ''' without IsReference, so a Good that reaches itself makes serialization fail.
    ''' </summary>
    <DataMember()> Public Property listRecipe As List(Of Good)
End Class

' Defines the serializable data-contract entities passed to the conversion service. Every entity
' has an integer Id, dictionary entities add a Name, and UOM, GoodsCategory and Barcode build on
' that base with their own extra fields.
Imports System.Runtime.Serialization

<Serializable()> _
<DataContract()> _
Public MustInherit Class BaseEntityClass

    <DataMember()> _
    Public Property Id As Integer

End Class

<Serializable()> _
<DataContract()> _
Public MustInherit Class BaseDictionaryClass

    Inherits BaseEntityClass

    <DataMember()> _
    Property Name() As String

End Class

#Region "DictionaryClasses"

<Serializable()> _
<DataContract()> _
Public Class UOM

    Inherits BaseDictionaryClass


End Class

<Serializable()> _
<DataContract()> _
Public Class GoodsCategory

    Inherits BaseDictionaryClass


    <DataMember()> _
    Property Image1 As String


    <DataMember()> _
    Property FullPath As String


End Class

<Serializable()> _
<DataContract()> _
Public Class Barcode

    Inherits BaseDictionaryClass


    ''' <summary>
    ''' Links the barcode to a good by that good's Id.
    ''' </summary>
    <DataMember()> _
    Property GoodId As Integer


End Class

#End Region

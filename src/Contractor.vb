' Defines serializable data contracts for contractors and their groups, both built on
' BaseDictionaryClass. ContractorGroup adds no members of its own. A Contractor refers to its
' group by ContractorGroupId and carries nested DeliveryPoint and Document lists. Those lists are
' serialized together with the contractor.
Imports System.Runtime.Serialization
Imports System.Collections.Generic

<DataContract()> <Serializable()> _
Public Class ContractorGroup
    Inherits BaseDictionaryClass

End Class

<DataContract()> <Serializable()> _
Public Class Contractor
    Inherits BaseDictionaryClass

    <DataMember()> Public Property ContractorGroupId As Integer
    <DataMember()> Public Property Saldo As Double
    <DataMember()> Public Property Patent As String
    <DataMember()> Public Property TaxId As String
    <DataMember()> Public Property Address As String
    <DataMember()> Public Property City As String
    <DataMember()> Public Property CountryState As String
    <DataMember()> Public Property Zip As String
    <DataMember()> Public Property Telephone As String
    <DataMember()> Public Property Fax As String
    <DataMember()> Public Property EMail As String
    <DataMember()> Public Property Notes As String
    <DataMember()> Public Property Description As String
    <DataMember()> Public Property HomePage As String

    ''' <summary>
    ''' Each flag and its maximum are stored as independent values, and nothing in this class checks
    ''' the flag before the maximum is read.
    ''' </summary>
    <DataMember()> Public Property IsPendingPaymentLimitationSet As Boolean
    <DataMember()> Public Property DaysOfPendingPaymentMaxValue As Integer
    <DataMember()> Public Property IsDebtLimitationSet As Boolean
    <DataMember()> Public Property DebtLimitationMaxValue As Double

    <DataMember()> Public Property CreditCardNumber As String
    <DataMember()> Public Property DiscountCardNumber As String
    <DataMember()> Public Property DiscountType As Integer
    <DataMember()> Public Property DiscountPercent As Double

    <DataMember()> Public Property State As Integer

    ''' <summary>
    ''' No constructor creates these lists, so they stay Nothing until a caller assigns them.
    ''' </summary>
    <DataMember()> Public Property listDeliveryPoints As List(Of DeliveryPoint)
    <DataMember()> Public Property listDocuments As List(Of Document)
End Class

' Serializable delivery point record that extends BaseDictionaryClass with a contractor id, which
' its constructor starts at 0.
Imports System.Runtime.Serialization

<DataContract()> <Serializable()> _
Public Class DeliveryPoint
    Inherits BaseDictionaryClass

    <DataMember()> Public Property ContractorId As Integer

    Public Sub New()
        MyBase.New()
        ContractorId = 0
    End Sub

End Class

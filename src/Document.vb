''' <summary>
''' A serializable data-contract record for a document header that owns a list of DocumentDetail
''' lines and adds two small calculations on top of its plain properties. Every property only stores
''' and returns its backing field, with no checks, so values arrive exactly as callers or the
''' serializer set them. The constructor starts the line list empty. getDirection turns DocumentType
''' into a Boolean. CalcAmount totals quantity times sale price over the lines. Neither method
''' writes back to any field, so stored totals such as Amount only change when a caller sets them.
''' </summary>
<Serializable()> _
<Runtime.Serialization.DataContract()> _
Public Class Document
    Inherits BaseEntityClass

    Private _DocumentNumber As String
    Private _TopDocumentId As Integer
    Private _ContractorId As Integer
    Private _DeliveryPointId As Integer
    Private _AgentId As Integer
    ''' <summary>
    ''' Both dates are kept as plain strings and never parsed here, so their format is whatever the
    ''' caller supplies.
    ''' </summary>
    Private _DateOfApprove As String
    Private _DateOfCreate As String
    Private _Status As Integer
    Private _PurchaseAmount As Double
    ''' <summary>
    ''' CalcAmount does not update this field; a caller that wants it to match the lines must assign
    ''' the result itself.
    ''' </summary>
    Private _Amount As Double
    Private _AmountPaid As Double
    Private _SupportingDocument As String
    Private _Notes As String
    Private _SourceDocumentId As Integer
    ''' <summary>
    ''' getDirection reads this code; only the values 1 and 16 give False there.
    ''' </summary>
    Private _DocumentType As Integer
    Private _DocumentGuid As String
    Private _TopDocumentGuid As String
    ''' <summary>
    ''' Backing list for detail; the setter accepts Nothing, which CalcAmount guards against.
    ''' </summary>
    Private _detail As List(Of DocumentDetail)

    Public Sub New()
        ' The constructor goes through the detail setter, so a new instance has an empty list and
        ' CalcAmount returns 0 for it. DataContractSerializer does not run constructors, so a
        ' deserialized instance with no detail member keeps this as Nothing.
        detail = New List(Of DocumentDetail)
    End Sub

    <Runtime.Serialization.DataMember()> _
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(value As String)
            _DocumentNumber = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property TopDocumentId() As Integer
        Get
            Return _TopDocumentId
        End Get
        Set(value As Integer)
            _TopDocumentId = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property ContractorId() As Integer
        Get
            Return _ContractorId
        End Get
        Set(value As Integer)
            _ContractorId = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property DeliveryPointId() As Integer
        Get
            Return _DeliveryPointId
        End Get
        Set(value As Integer)
            _DeliveryPointId = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property AgentId() As Integer
        Get
            Return _AgentId
        End Get
        Set(value As Integer)
            _AgentId = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property DateOfApprove() As String
        Get
            Return _DateOfApprove
        End Get
        Set(value As String)
            _DateOfApprove = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property DateOfCreate() As String
        Get
            Return _DateOfCreate
        End Get
        Set(value As String)
            _DateOfCreate = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property Status() As Integer
        Get
            Return _Status
        End Get
        Set(value As Integer)
            _Status = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property PurchaseAmount() As Double
        Get
            Return _PurchaseAmount
        End Get
        Set(value As Double)
            _PurchaseAmount = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property Amount() As Double
        Get
            Return _Amount
        End Get
        Set(value As Double)
            _Amount = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property AmountPaid() As Double
        Get
            Return _AmountPaid
        End Get
        Set(value As Double)
            _AmountPaid = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property SupportingDocument() As String
        Get
            Return _SupportingDocument
        End Get
        Set(value As String)
            _SupportingDocument = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(value As String)
            _Notes = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property SourceDocumentId() As Integer
        Get
            Return _SourceDocumentId
        End Get
        Set(value As Integer)
            _SourceDocumentId = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property DocumentType() As Integer
        Get
            Return _DocumentType
        End Get
        Set(value As Integer)
            _DocumentType = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property DocumentGuid() As String
        Get
            Return _DocumentGuid
        End Get
        Set(value As String)
            _DocumentGuid = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property TopDocumentGuid() As String
        Get
            Return _TopDocumentGuid
        End Get
        Set(value As String)
            _TopDocumentGuid = value
        End Set
    End Property

    ''' <summary>
    ''' Without a Name argument, DataMember uses the member name, so renaming this lowercase
    ''' property changes the serialized member name.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
    Public Property detail() As List(Of DocumentDetail)
        Get
            Return _detail
        End Get
        Set(value As List(Of DocumentDetail))
            _detail = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False only when DocumentType is 1 or 16. The values 2, 4 and 8 and every other
    ''' value, including the default 0, fall through to True; for example, 16 gives False and 32
    ''' gives True.
    ''' </summary>
    Public Function getDirection() As Boolean
        Select Case DocumentType
            Case 2
                Return True
            Case 8
                Return True
            Case 4
                Return True
            Case 1
                Return False
            Case 16
                Return False
            Case Else
                Return True
        End Select
    End Function
    Public Function CalcAmount() As Double
        If (Me.detail IsNot Nothing) Then

            ' Groups lines by DocumentId, sums Quantity * SalePrice within each group, and
            ' FirstOrDefault keeps only the first group's total. For example, lines (doc 5, 2 ×
            ' 3.5) and (doc 5, 1 × 4) give 11. If a third line carried DocumentId 6, its amount
            ' would form a second group and be left out. An empty list yields 0. Discount and
            ' QuantityAdd play no part.
            Return (From dtl In Me.detail
                    Group dtl By dtl.DocumentId Into ttl = Sum(dtl.Quantity * dtl.SalePrice)
                    Select ttl).FirstOrDefault
        Else
            ' A detail of Nothing gives the same 0 as an empty list.
            Return 0
        End If
    End Function

End Class

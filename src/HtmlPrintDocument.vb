''' <summary>
''' A serializable data-contract wrapper that carries one HTML string, stored and returned without
''' any processing.
''' </summary>
<Serializable()> _
<Runtime.Serialization.DataContract()> _
Public Class HtmlPrintDocument
    Inherits BaseEntityClass

    Private _HtmlString As String

    <Runtime.Serialization.DataMember()> _
    Public Property HtmlString() As String
        Get
            Return _HtmlString
        End Get
        Set(value As String)
            _HtmlString = value
        End Set
    End Property
End Class

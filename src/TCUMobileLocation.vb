''' <summary>
''' A serializable data-contract record for one reported position of an agent, with raw coordinates,
''' device time, provider and accuracy, an upload flag, and a separate nearby point with its
''' address. Every property only stores and returns its field, with no range checks on latitude,
''' longitude or accuracy. Nothing in this class relates the nearby values to the raw coordinates;
''' callers fill both sets independently.
''' </summary>
<Serializable()> _
<Runtime.Serialization.DataContract()> _
Public Class TCUMobileLocation
    Inherits BaseEntityClass

    Private _AgentId As Integer
    Private _Latitude As Double
    Private _Longitude As Double
    ''' <summary>
    ''' Stored as a string, not parsed, so its format is whatever the device side supplies.
    ''' </summary>
    Private _DeviceTime As String
    ''' <summary>
    ''' A plain flag with no logic here; it defaults to False until a caller sets it.
    ''' </summary>
    Private _IsUploaded As Boolean
    Private _Provider As String
    Private _Accuracy As Double
    ''' <summary>
    ''' Kept separately from Latitude and Longitude; none of the three Near members is derived or
    ''' checked in this class.
    ''' </summary>
    Private _NearLatitude As Double
    Private _NearLongitude As Double
    Private _NearAddress As String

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
    Public Property Latitude() As Double
        Get
            Return _Latitude
        End Get
        Set(value As Double)
            _Latitude = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property Longitude() As Double
        Get
            Return _Longitude
        End Get
        Set(value As Double)
            _Longitude = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property DeviceTime() As String
        Get
            Return _DeviceTime
        End Get
        Set(value As String)
            _DeviceTime = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property IsUploaded() As Boolean
        Get
            Return _IsUploaded
        End Get
        Set(value As Boolean)
            _IsUploaded = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property Provider() As String
        Get
            Return _Provider
        End Get
        Set(value As String)
            _Provider = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property Accuracy() As Double
        Get
            Return _Accuracy
        End Get
        Set(value As Double)
            _Accuracy = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property NearLatitude() As Double
        Get
            Return _NearLatitude
        End Get
        Set(value As Double)
            _NearLatitude = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property NearLongitude() As Double
        Get
            Return _NearLongitude
        End Get
        Set(value As Double)
            _NearLongitude = value
        End Set
    End Property

    <Runtime.Serialization.DataMember()> _
    Public Property NearAddress() As String
        Get
            Return _NearAddress
        End Get
        Set(value As String)
            _NearAddress = value
        End Set
    End Property
End Class

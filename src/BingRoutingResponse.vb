Imports System.Runtime.Serialization

''' <summary>
''' The JSON that the Bing Maps REST Routes call returns, with the members that the program reads.
''' </summary>
Namespace BingRoutingResponse

    <DataContract()>
    Public Class Response
        <DataMember(Name:="resourceSets")> Public Property ResourceSets As ResourceSet()
    End Class

    <DataContract()>
    Public Class ResourceSet
        <DataMember(Name:="resources")> Public Property Resources As Resource()
    End Class

    ''' <summary>
    ''' A resource names its kind in "__type", so a Route arrives as a Route.
    ''' </summary>
    <DataContract(Namespace:="http://schemas.microsoft.com/search/local/ws/rest/v1")>
    <KnownType(GetType(Route))>
    Public Class Resource
    End Class

    <DataContract(Namespace:="http://schemas.microsoft.com/search/local/ws/rest/v1")>
    Public Class Route
        Inherits Resource
    End Class

End Namespace

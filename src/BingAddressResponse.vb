Imports System.Runtime.Serialization

''' <summary>
''' The JSON that the Bing Maps REST Locations call returns, with the members that the program reads.
''' </summary>
Namespace BingAddressResponse

    <DataContract()>
    Public Class AddressResponse
        <DataMember(Name:="resourceSets")> Public Property ResourceSets As ResourceSet()

        ''' <summary>
        ''' The first location of the first resource set, the one that Bing ranks best.
        ''' </summary>
        Public Function getBestLocation() As Location
            Return ResourceSets(0).Resources(0)
        End Function
    End Class

    <DataContract()>
    Public Class ResourceSet
        <DataMember(Name:="resources")> Public Property Resources As Location()
    End Class

    <DataContract(Namespace:="http://schemas.microsoft.com/search/local/ws/rest/v1")>
    Public Class Location
        <DataMember(Name:="name")> Public Property Name As String
        <DataMember(Name:="point")> Public Property Point As Point
    End Class

    <DataContract()>
    Public Class Point
        <DataMember(Name:="coordinates")> Public Property Coordinates As Double()
    End Class

End Namespace

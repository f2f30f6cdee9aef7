' Declares RestaurantTable as a serializable data contract adding no members to
' BaseDictionaryClass.
Imports System.Runtime.Serialization

<DataContract()> <Serializable()> _
Public Class RestaurantTable
    Inherits BaseDictionaryClass

End Class

''' <summary>
''' Holds the parts of a postal address, from road to country code, as independent string properties
''' with no logic.
''' </summary>
Public Class OpenStreetAddress

    Public Property road As String
    Public Property suburb As String
    Public Property city As String
    Public Property state_district As String
    Public Property state As String
    Public Property postcode As String
    Public Property country As String
    Public Property country_code As String
End Class

''' <summary>
''' Same six members as the Adresse holders, with parent, value, type, subtype and hidden as strings
''' and time untyped.
''' </summary>
Public Class GeolocalisationLatitude
    Public Property parent As String
    Public Property value As String
    Public Property type As String
    Public Property subtype As String
    Public Property hidden As String
    Public Property time As Object
End Class

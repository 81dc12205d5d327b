''' <summary>
''' Same six members and types as AdresseAddress, with every field except time stored as a string.
''' </summary>
Public Class AdresseCity
    Public Property parent As String
    Public Property value As String
    Public Property type As String
    Public Property subtype As String
    Public Property hidden As String
    Public Property time As Object
End Class

''' <summary>
''' Property bag whose multiple and hidden flags are strings rather than Booleans, with
''' valuesAsArray as a string array and time as Object.
''' </summary>
Public Class EtatChantier
    Public Property value As String
    Public Property type As String
    Public Property valuesAsArray As String()
    Public Property multiple As String
    Public Property hidden As String
    Public Property path As String
    Public Property columns As String
    Public Property time As Object
End Class

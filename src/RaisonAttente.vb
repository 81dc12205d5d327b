''' <summary>
''' Same eight members and types as MotifAttente and EtatChantier, with its flags kept as strings
''' and time typed only as Object.
''' </summary>
Public Class RaisonAttente
    Public Property value As String
    Public Property type As String
    Public Property valuesAsArray As String()
    Public Property multiple As String
    Public Property hidden As String
    Public Property path As String
    Public Property columns As String
    Public Property time As Object
End Class

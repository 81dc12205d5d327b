''' <summary>
''' Same members and types as EtatChantier, so anything that fills or reads one shape fits the
''' other.
''' </summary>
Public Class EtatTicket
    Public Property value As String
    Public Property type As String
    Public Property valuesAsArray As String()
    Public Property multiple As String
    Public Property hidden As String
    Public Property path As String
    Public Property columns As String
    Public Property time As Object
End Class

''' <summary>
''' Identical in shape to IdProjet: eight auto-properties, valuesAsArray a String array, time an
''' Object.
''' </summary>
Public Class IdTicket
    Public Property value As String

    Public Property type As String

    Public Property valuesAsArray As String()

    Public Property multiple As String

    Public Property hidden As String

    Public Property path As String

    Public Property columns As String

    Public Property time As Object
End Class

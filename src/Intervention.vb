''' <summary>
''' Data holder pairing a value string with valuesAsArray; multiple and hidden stay unparsed
''' strings.
''' </summary>
Public Class Intervention
    Public Property value As String
    Public Property type As String
    Public Property valuesAsArray As String()
    Public Property multiple As String
    Public Property hidden As String
    Public Property path As String
    Public Property columns As String
    Public Property time As Object
End Class

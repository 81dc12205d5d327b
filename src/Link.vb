''' <summary>
''' One link entry: rel names the relation and href holds its target.
''' </summary>
Public Class Link
    Public Property rel As String
    Public Property href As String
End Class

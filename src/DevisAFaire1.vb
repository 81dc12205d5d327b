''' <summary>
''' Holds value, type and hidden as text, a real Boolean flag whose bracketed name escapes the
''' keyword, and an untyped time.
''' </summary>
Public Class DevisAFaire1
    Public Property value As String
    Public Property type As String
    Public Property [boolean] As Boolean
    Public Property hidden As String
    Public Property time As Object
End Class

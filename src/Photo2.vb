''' <summary>
''' Smaller holder with value, type, multiple and hidden as strings and an untyped time, with no
''' array or path members.
''' </summary>
Public Class Photo2
    Public Property value As String
    Public Property type As String
    Public Property multiple As String
    Public Property hidden As String
    Public Property time As Object
End Class

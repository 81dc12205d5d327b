''' <summary>
''' Unlike the string-valued holders, its value is a list of Value objects, with type, hidden and
''' time beside it.
''' </summary>
Public Class Equipements1
    Public Property value As List(Of Value)
    Public Property type As String
    Public Property hidden As String
    Public Property time As Object
End Class

''' <summary>
''' Unlike its siblings, value holds a List(Of Value), not a String.
''' </summary>
Public Class Equipements
    Public Property value As List(Of Value)
    Public Property type As String
    Public Property hidden As String
    Public Property time As Object
End Class

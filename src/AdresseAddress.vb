''' <summary>
''' Plain holder of six mutable properties: parent, value, type, subtype and hidden are strings, and
''' time is typed only as Object.
''' </summary>
Public Class AdresseAddress
    Public Property parent As String
    Public Property value As String
    Public Property type As String
    Public Property subtype As String
    Public Property hidden As String
    Public Property time As Object
End Class

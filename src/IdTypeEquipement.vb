''' <summary>
''' value, type, subtype and hidden are strings; time is Object.
''' </summary>
Public Class IdTypeEquipement
    Public Property value As String
    Public Property type As String
    Public Property subtype As String
    Public Property hidden As String
    Public Property time As Object
End Class

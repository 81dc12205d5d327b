''' <summary>
''' Has choice_type where its siblings have multiple, and has no path or columns properties.
''' </summary>
Public Class TypeDEquipement
    Public Property value As String
    Public Property type As String
    Public Property valuesAsArray As String()
    Public Property choice_type As String
    Public Property hidden As String
    Public Property time As Object
End Class

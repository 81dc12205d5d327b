''' <summary>
''' Same eight properties as Intervention and Marque3; flags like hidden stay text, never Booleans.
''' </summary>
Public Class NatureDeLEquipement
    Public Property value As String
    Public Property type As String
    Public Property valuesAsArray As String()
    Public Property multiple As String
    Public Property hidden As String
    Public Property path As String
    Public Property columns As String
    Public Property time As Object
End Class

''' <summary>
''' Same five-property shape as DateEtHeureDeFinDInterv: four strings, untyped time.
''' </summary>
Public Class DureeDeLIntervention
    Public Property value As String
    Public Property type As String
    Public Property subtype As String
    Public Property hidden As String
    Public Property time As Object
End Class

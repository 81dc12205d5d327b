''' <summary>
''' Plain data holder: four string properties plus an untyped time value.
''' </summary>
Public Class DateEtHeureDeFinDInterv
    Public Property value As String
    Public Property type As String
    Public Property subtype As String
    Public Property hidden As String
    Public Property time As Object
End Class

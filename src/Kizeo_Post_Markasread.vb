''' <summary>
''' Carries a list of integer ids under a single data_ids property.
''' </summary>
Public Class Kizeo_Post_Markasread
    Public Property data_ids As List(Of Integer)
End Class

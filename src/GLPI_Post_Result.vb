''' <summary>
''' Pairs a numeric id with a text message from a post reply.
''' </summary>
Public Class GLPI_Post_Result
    Public Property id As Integer
    Public Property message As String
End Class

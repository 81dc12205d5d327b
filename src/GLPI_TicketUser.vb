''' <summary>
''' Holds one user-to-ticket link record with its type and notification settings; it has no methods.
''' </summary>
Public Class GLPI_TicketUser
    Public Property id As Integer
    Public Property tickets_id As Integer
    Public Property users_id As Integer
    Public Property type As Integer
    Public Property use_notification As Integer
    Public Property alternative_email As String
    Public Property links As Link()

End Class

''' <summary>
''' Data shape of a change-user record as GLPI JSON: ids, a type code, a notification flag and an
''' alternative email.
''' </summary>
Public Class GLPI_Change_User
    Public Property id As Integer
    Public Property changes_id As Integer
    Public Property users_id As Integer
    Public Property type As Integer
    Public Property use_notification As Integer
    Public Property alternative_email As String
    Public Property links As Link()

    Public Sub New()

    End Sub
End Class

''' <summary>
''' Plain data holder for one rack type record: identifiers, name, comment, dates and links, with
''' only an empty constructor.
''' </summary>
Public Class GLPI_RackType
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property name As String
    Public Property comment As String
    Public Property date_creation As String
    Public Property date_mod As String
    Public Property links As Link()

    Public Sub New()

    End Sub

End Class

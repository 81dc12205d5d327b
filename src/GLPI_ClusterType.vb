''' <summary>
''' Plain data shape of a cluster type record: properties that map to JSON fields, with no network
''' code.
''' </summary>
Public Class GLPI_ClusterType
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property name As String
    Public Property comment As String
    Public Property date_creation As String
    Public Property date_mod As String
    Public Property links() As Link()
End Class

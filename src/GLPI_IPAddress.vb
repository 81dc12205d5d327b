''' <summary>
''' Plain data holder for an IP address record as deserialized from the API: owning item, main item
''' and entity ids, version, the address text in name, four Long binary parts, deletion and dynamic
''' flags, and related links; it has no behavior of its own.
''' </summary>
Public Class GLPI_IPAddress
    Public Sub New()

    End Sub
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property version As Integer
    Public Property name As String
    Public Property binary_0 As Long
    Public Property binary_1 As Long
    Public Property binary_2 As Long
    Public Property binary_3 As Long
    Public Property is_deleted As Integer
    Public Property is_dynamic As Integer
    Public Property mainitems_id As Integer
    Public Property mainitemtype As String
    Public Property links As Link()
End Class

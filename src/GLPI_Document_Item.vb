''' <summary>
''' Link between a document and another item, as returned by a document's Document_Item listing:
''' documents_id names the document, itemtype and items_id the linked object.
''' </summary>
Public Class GLPI_Document_Item
    Public Property id As Integer
    Public Property documents_id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property date_mod As String
    Public Property users_id As Integer
    Public Property timeline_position As Integer
    Public Property date_creation As String
    Public Property links As Link()
End Class

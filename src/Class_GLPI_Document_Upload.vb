''' <summary>
''' Holds the fields of a document upload, all typed as strings, nested under an input property so
''' the serialized wrapper has a single input key.
''' </summary>
Public Class GLPI_Document_Upload
    Public Property input As GLPI_Input_Document_Upload
End Class
Public Class GLPI_Input_Document_Upload
    Public Property name As String
    Public Property entities_id As String
    Public Property is_recursive As String
    Public Property documentcategories_id As String
    Public Property _filename As String
    Public Property items_id As String
    Public Property itemtype As String
End Class

''' <summary>
''' Plain data holder for a fields-plugin record keyed by itemtype and items_id; attentionfield is
''' Object, so any JSON value fits.
''' </summary>
Public Class GLPI_PluginFieldsItemtypesynoptique
    Public Property id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property plugin_fields_containers_id As Integer
    Public Property icnefield As String
    Public Property attentionfield As Object
    Public Property links As Link()

    Public Sub New()

    End Sub
End Class

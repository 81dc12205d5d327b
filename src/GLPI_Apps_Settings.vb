''' <summary>
''' Contenu du fichier GLPI_Apps_Settings.json publié sur le serveur de mise à jour.
''' </summary>
Public Class GLPI_Apps_Settings
    Public Property GLPIToolBox_VERSION As String
End Class

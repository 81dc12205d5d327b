''' <summary>
''' Copied from application settings when the module is first accessed.
''' </summary>
Module Variable_GLPI_Apps

#Region "VARIABLE API GLPI APP"

    Public GLPI_APPS_URL As String = My.Settings.GLPI_APPS_URL

#End Region

End Module

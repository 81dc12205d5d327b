''' <summary>
''' Folder paths start as Nothing until code at startup assigns them.
''' </summary>
Module Variable_Parametre_Systeme

#Region "Variables"

    Public Dossier_Temporaire As String
    Public Dossier_AppData As String

#End Region

End Module

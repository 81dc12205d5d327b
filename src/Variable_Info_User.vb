''' <summary>
''' Current user's identity; UtilisateurWindows is written into every Ecriture_Log entry.
''' </summary>
Module Variable_Info_User

#Region "Variables"

    Public NomUtilisateur As String = Nothing
    Public IdUtilisateur As String = Nothing
    Public InitialeUtilisateur As String = Nothing
    Public UtilisateurWindows As String

#End Region

End Module

Module Variable_Agenda

#Region "Structure"

    ''' <summary>
    ''' Members declared with Dim in a Structure are Public, and assignment copies the whole value.
    ''' </summary>
    Public Structure INFO_Contact
        Dim Nom As String
        Dim Prenom As String
        Dim Civilite As String
        Dim Societe As String
        Dim Fonction As String
        Dim Telephone As String
        Dim Portable As String
        Dim Courriel As String
    End Structure

    ''' <summary>
    ''' Journee is stored separately from Debut and Fin, so a whole-day flag and times can coexist.
    ''' </summary>
    Public Structure INFO_RDV
        Dim Titre As String
        Dim Description As String
        Dim Debut As DateTime
        Dim Fin As DateTime
        Dim Journee As Boolean
    End Structure

#End Region

End Module

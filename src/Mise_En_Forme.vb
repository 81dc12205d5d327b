''' <summary>
''' Shared fonts and colours read by drawing and interface code, grouped into borders, body and
''' title text, warnings, and an IU set. The fields are public, mutable and created once when the
''' module is first used, so every reader gets the same instances.
''' </summary>
Module Mise_En_Forme

#Region "VARIABLE MODELE PDF"

    ''' <summary>
    ''' FromArgb with three arguments gives an opaque colour with alpha 255.
    ''' </summary>
    Public Bordure_Couleur As Color = Color.FromArgb(255, 150, 0)
    Public Bordure_Taille As Integer = 2
    Public Bordure_Taille_Petite As Integer = 2

    ''' <summary>
    ''' These Font objects are shared by all callers, so disposing or replacing one affects every
    ''' later user.
    ''' </summary>
    Public Texte_Police_Mini As New Font("Calibri", 8.25, FontStyle.Regular)
    Public Texte_Police As New Font("Comic Sans MS", 10, FontStyle.Regular)
    Public Texte_Police_Titre As New Font("Calibri", 30, FontStyle.Bold)
    Public Texte_Police_Titre1 As New Font("Calibri", 12, FontStyle.Bold)
    Public Texte_Police_Citation As New Font("Microsoft Sans Serif", 8.25, FontStyle.Italic)
    Public Texte_Police_Avertissement As New Font("Calibri", 12, FontStyle.Italic)
    Public Texte_Couleur As Color = Color.FromArgb(0, 36, 57)
    Public Texte_Couleur_Avertissement As Color = Color.FromArgb(255, 128, 0)

    ''' <summary>
    ''' Strikeout variant has the same face and size as Texte_Police_IU.
    ''' </summary>
    Public Texte_Police_IU As New Font("Microsoft Sans Serif", 12, FontStyle.Regular)
    Public Texte_Police_Barre As New Font("Microsoft Sans Serif", 12, FontStyle.Strikeout)
    Public Texte_Couleur_IU As Color = Color.Black
    Public Texte_Couleur_BackIU As Color = Color.WhiteSmoke

#End Region

End Module

Imports System.IO
Imports PdfSharp.Fonts

''' <summary>
''' Résolveur de polices de PDFsharp : cherche le fichier .ttf de la police parmi les polices de la
''' machine (dossier Fonts de Windows, /usr/share/fonts sous Linux...), p. ex. Roboto-Bold.ttf pour
''' "Roboto" en gras.
''' </summary>
Public Class Police_Resolveur
    Implements IFontResolver

    Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        Dim style As String = If(bold, "Bold", "") & If(italic, "Italic", "")
        Dim dossiers = {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts", Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts")}
        Dim fichiers = dossiers.Where(Function(d) d <> "" AndAlso Directory.Exists(d)).SelectMany(Function(d) Directory.GetFiles(d, "*.ttf", SearchOption.AllDirectories))
        For Each nom In {familyName.Replace(" ", "") & "-" & If(style = "", "Regular", style), familyName.Replace(" ", "") & style}
            Dim fichier = fichiers.FirstOrDefault(Function(f) String.Equals(Path.GetFileNameWithoutExtension(f), nom, StringComparison.OrdinalIgnoreCase))
            If fichier IsNot Nothing Then Return New FontResolverInfo(fichier)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Le nom de la police donné par ResolveTypeface est le chemin de son fichier.
    ''' </summary>
    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
        Return File.ReadAllBytes(faceName)
    End Function

End Class

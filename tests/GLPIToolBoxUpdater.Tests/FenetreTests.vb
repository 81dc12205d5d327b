Imports System.IO

' J1, J4, J5 : la fenêtre IU_main, sa fermeture et le journal.
Public Class FenetreTests

    ''' <summary>
    ''' The form is shown and messages are pumped once so its load code runs before the labels,
    ''' images and styles are checked.
    ''' </summary>
    <Fact>
    Public Sub J1_La_Fenetre_Demarre_Avec_Version_Et_Styles()
        Using f As New IU_main
            f.Show()
            Application.DoEvents()
            Assert.Equal("GLPIToolBox Updater", f.Label1.Text)
            Assert.Equal("Version 1.0", f.LB_version.Text)
            Assert.NotNull(f.PB_logo.Image)
            Assert.NotNull(f.BT_close.Image)
            Assert.Equal(Texte_Police_Titre1, f.Label1.Font)
            Assert.Equal(Texte_Police_Citation, f.LB_version.Font)
            Assert.Equal(Color.White, f.BackColor)
            Assert.Equal(8, f.BT_installer.Button_BorderRadius)
            ' With Size equal to MaximumSize the window cannot be made larger than it opens.
            Assert.Equal(f.Size, f.MaximumSize)
        End Using
    End Sub

    <Fact>
    Public Sub J4_Le_Bouton_Fermer_Ferme_La_Fenetre()
        ' No Using block: the close button is expected to dispose the form itself, which
        ' IsDisposed checks.
        Dim f As New IU_main
        f.Show()
        Application.DoEvents()
        f.BT_close.PerformClick()
        ' The second DoEvents lets the close that PerformClick started finish before the form's
        ' state is read.
        Application.DoEvents()
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub J5_Ecriture_Log_Ajoute_Une_Entree()
        ' Le programme hôte des tests est testhost : le journal se met à côté de lui.
        Dim fichier = Path.Combine(Application.StartupPath, "GLPIToolBoxUpdater.log")
        ' File.Delete does nothing when the file is absent, so the log starts empty whether or not
        ' an earlier run left one.
        File.Delete(fichier)
        Ecriture_Log("Test J5", "premier")
        Ecriture_Log("Test J5", "second")
        Dim texte = File.ReadAllText(fichier)
        File.Delete(fichier)
        Assert.Contains("Action :Test J5" & Environment.NewLine & "Erreur :premier", texte)
        ' The second entry comes after the first, so each call appends instead of overwriting.
        Assert.True(texte.IndexOf("Erreur :second") > texte.IndexOf("Erreur :premier"))
        Assert.Contains(Date.Now.ToLongDateString(), texte)
    End Sub

End Class

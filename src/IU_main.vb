Imports System.ComponentModel
Imports System.Drawing
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp
Imports System.IO.Compression

Public Class IU_main

    Dim myMouseLocation As Point
    ''' <summary>
    ''' Installation root under the user profile; the installed program lives at
    ''' path\GLPIToolBox.exe\GLPIToolBox.exe, where "GLPIToolBox.exe" is a folder that holds the
    ''' extracted archive.
    ''' </summary>
    Dim path As String = Environment.GetEnvironmentVariable("USERPROFILE") & "\AppData\Local\GLPIToolBox"
    ''' <summary>
    ''' Seconds left before auto-close; the timer decrements it and nothing resets it.
    ''' </summary>
    Dim Temps_Fermeture As Integer = 10


    Private Sub IU_main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LB_version.Text = "Version " & Mid(Application.ProductVersion, 1, Len(Application.ProductVersion) - 4)
        LB_fermeture.Text = ""

        'Personalisation de l'interface
        P_Personalisation_IU(Me)
    End Sub

    Private Sub IU_main_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        'Verifie la presence du parametre -g=y éxecuté par cron (dans le cadre de la mise a jours automatique de la toolbox
        Dim ParaCMD As String() = System.Environment.GetCommandLineArgs()
        Dim update As Boolean = False

        ' Blanks the executable path so the joined string begins with the switches; String.Join
        ' writes Nothing as an empty string.
        ParaCMD(0) = Nothing
        ' Splitting on "-" isolates each switch, e.g. "app.exe -g=y" becomes " -g=y", then "-g=y",
        ' then {"", "g=y"}.
        ParaCMD = Split(Trim(String.Join(" ", ParaCMD)), "-")

        For i = 0 To ParaCMD.Length - 1

            ' Only the first letter picks the switch; for "g=y", Mid from position 3 yields "y".
            ' The test is case-sensitive, and a later -g overrides an earlier one.
            Select Case Mid(ParaCMD(i), 1, 1)
                Case "g"
                    'Verifie si le parametre est a Y alors on mets a jour automatiquement
                    If Trim(Mid(ParaCMD(i), 3)) = "y" Then
                        update = True
                    Else
                        update = False
                    End If

            End Select

        Next

        'Si le parametre de mise a jour automatique est present alors on lance l'installation
        If update Then
            ' Starts the same download chain as the install button, without any user action.
            P_Installer()
        End If
    End Sub

    Private Sub Software_Moving_Start(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        ' Stores the cursor offset inside the form; only presses on the form itself update it.
        myMouseLocation = e.Location
    End Sub

    ''' <summary>
    ''' Moves over the version label, Label1 and the logo drag the window too, reusing the offset
    ''' from the last press on the form.
    ''' </summary>
    Private Sub Software_Moving(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove, LB_version.MouseMove, Label1.MouseMove, PB_logo.MouseMove
        If e.Button = MouseButtons.Left Then
            Me.Location = New Point(MousePosition.X - myMouseLocation.X, MousePosition.Y - myMouseLocation.Y)
        End If
    End Sub

    ''' <summary>
    ''' Affiche les info deroulement dans le textbox info
    ''' </summary>
    ''' <param name="Texte">Texte a afficher</param>
    ''' <param name="titre">si True met le format a titre, false met le format a simple information</param>
    Public Sub P_Affichage_Info(Texte As String, Optional titre As Boolean = True)
        ' A line break is prepended, so the box starts with an empty line. Titles are timestamped
        ' and prefixed with "-- ", while details are tab-indented.
        TB_info.Text = TB_info.Text & vbCrLf & IIf(titre, "-- " & Date.Now & " : " & Texte, vbTab & Texte)
        TB_info.SelectionStart = Len(TB_info.Text)
        ' Moving the caret to the end first makes ScrollToCaret keep the newest line visible.
        TB_info.ScrollToCaret()
        ' Forces a repaint so each message shows while the handlers keep the UI thread busy.
        Me.Refresh()
    End Sub

    Private Sub T_Fermeture_Tick(sender As Object, e As EventArgs) Handles T_Fermeture.Tick
        Temps_Fermeture -= 1
        LB_fermeture.Text = "Fermeture dans " & Temps_Fermeture & " seconde(s)..."

        'Si le compteur descend en dessous de 0 alors on quitte la fenetre
        If Temps_Fermeture <= 0 Then
            Ecriture_Log("Fermeture application", "Fermeture de l'application")
            Close()
        End If
    End Sub

    '==================================== MISE A JOUR GLPIToolBox ========================================================
    ''' <summary>
    ''' Fonction d'install du logiciel
    ''' </summary>
    Private Sub Newtonsoft_Json_DownloadCompleted(sender As Object, e As AsyncCompletedEventArgs)
        'Téléchargement fichier Config
        Try
            'Téléchargement raté ou annulé : on s'arrête là
            If e.Error IsNot Nothing OrElse e.Cancelled Then Throw If(e.Error, New OperationCanceledException())
            P_Affichage_Info("Téléchargement GLPI_Apps_Settings...")

            Dim webClient As New System.Net.WebClient
            ' Second stage of the chain: the settings file triggers the version check when its
            ' download completes.
            AddHandler webClient.DownloadFileCompleted, AddressOf GLPI_Apps_Settings_DownloadCompleted
            webClient.DownloadFileAsync(New Uri(Variable_GLPI_Apps.GLPI_APPS_URL & "/GLPI_Apps_Settings.json"), path & "\GLPI_Apps_Settings.json")

            P_Affichage_Info("Téléchargement en cours...", False)
        Catch ex As Exception
            P_Affichage_Info("Téléchargement Echoué !", False)
            BT_installer.Enabled = True
        End Try
    End Sub

    Private Sub GLPI_Apps_Settings_DownloadCompleted(sender As Object, e As AsyncCompletedEventArgs)
        Dim fichierjson As GLPI_Apps_Settings
        Dim Update_soft As Boolean = False
        'Fin du téléchargement
        P_Affichage_Info("Téléchargement Terminé !", False)

        'Verification si le la fenetre Dialogue est a jours
        P_Affichage_Info("Verification version...")
        Try

            ' The settings are read and then deleted, so every run checks a fresh copy. If the
            ' file is absent, fichierjson stays Nothing, and reading its version later throws into
            ' a Catch.
            If System.IO.File.Exists(path & "\GLPI_Apps_Settings.json") Then
                'Recuperation de la config
                fichierjson = JsonConvert.DeserializeObject(Of GLPI_Apps_Settings)(System.IO.File.ReadAllText(path & "\GLPI_Apps_Settings.json"))
                My.Computer.FileSystem.DeleteFile(path & "\GLPI_Apps_Settings.json")
            End If

            If System.IO.File.Exists(path & "\GLPIToolBox.exe\GLPIToolBox.exe") Then
                'Verification si mise à jours nécessaire
                If FileVersionInfo.GetVersionInfo(path & "\GLPIToolBox.exe\GLPIToolBox.exe").FileVersion <> fichierjson.GLPIToolBox_VERSION Then Update_soft = True

            Else
                ' No installed executable means a first install, so a download is needed.
                Update_soft = True
            End If

            If Update_soft Then
                P_Affichage_Info("Mise à jour nécessaire", False)

                'Telechargement de la derniere version du logiciel
                Try
                    P_Affichage_Info("Téléchargement GLPIToolBox...")

                    Dim webClient As New System.Net.WebClient
                    AddHandler webClient.DownloadProgressChanged, AddressOf GLPIToolBox_ProgressChanged
                    AddHandler webClient.DownloadFileCompleted, AddressOf GLPIToolBox_DownloadCompleted
                    webClient.DownloadFileAsync(New Uri(Variable_GLPI_Apps.GLPI_APPS_URL & "/GLPIToolBoxV" & fichierjson.GLPIToolBox_VERSION & ".zip"), path & "\GLPIToolBox.zip")

                    P_Affichage_Info("Téléchargement en cours...", False)
                Catch ex As Exception
                    P_Affichage_Info("Téléchargement Echoué !", False)
                    BT_installer.Enabled = True
                End Try


            Else
                'Deja la derniere version
                P_Affichage_Info("Vous disposez de la dernière version de GLPIToolBox", False)

                ' Up-to-date path: the countdown starts and the installed program launches right
                ' away.
                BT_installer.Enabled = True

                LB_fermeture.Text = "Fermeture dans " & Temps_Fermeture & " seconde(s)..."
                T_Fermeture.Enabled = True

                Process.Start(path & "\GLPIToolBox.exe\GLPIToolBox.exe")
            End If
        Catch ex As Exception
            P_Affichage_Info("Verification version Echoué !", False)
            BT_installer.Enabled = True
        End Try

    End Sub

    Private Sub GLPIToolBox_ProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Final stage: replaces the installed folder with the archive contents, then adds a desktop
    ''' shortcut.
    ''' </summary>
    Private Sub GLPIToolBox_DownloadCompleted(sender As Object, e As AsyncCompletedEventArgs)
        ' The flag lets the code after the Try decide whether to launch, since every failure lands
        ' in the Catch.
        Dim Installation_Reussie As Boolean = False
        Try
            'Archive non téléchargée : l'ancienne version est gardée
            If e.Error IsNot Nothing OrElse e.Cancelled Then Throw If(e.Error, New OperationCanceledException())

            P_Affichage_Info("Téléchargement Terminé !", False)

            'Extration du zip
            P_Affichage_Info("Installation...")

            ' The old folder is removed recursively first, because ZipFile.ExtractToDirectory
            ' fails when a destination file already exists.
            If System.IO.Directory.Exists(path & "\GLPIToolBox.exe") Then
                P_Affichage_Info("Supression ancienne version...", False)
                System.IO.Directory.Delete(path & "\GLPIToolBox.exe", True)
            End If

            P_Affichage_Info("Extraction de l'application...", False)
            ZipFile.ExtractToDirectory(path & "\GLPIToolBox.zip", path & "\GLPIToolBox.exe")

            P_Affichage_Info("Supression de l'archive...", False)
            ' The archive is deleted only after a successful extraction; on failure it stays in
            ' the install folder.
            My.Computer.FileSystem.DeleteFile(path & "\GLPIToolBox.zip")

            P_Affichage_Info("Ajout de l'icone..", False)
            AjoutIcone()

            P_Affichage_Info("Installation Terminé !", False)
            Installation_Reussie = True

        Catch ex As Exception
            P_Affichage_Info("L'installation à échouée !", False)
        End Try

        ' Runs whatever the outcome: the button comes back and the countdown starts. Only a
        ' successful install launches the program.
        BT_installer.Enabled = True

        LB_fermeture.Text = "Fermeture dans " & Temps_Fermeture & " seconde(s)..."
        T_Fermeture.Enabled = True

        If Installation_Reussie Then Process.Start(path & "\GLPIToolBox.exe\GLPIToolBox.exe")


    End Sub

    ''' <summary>
    ''' Creates or overwrites a desktop shortcut through the Windows Script Host COM library,
    ''' pointing at the installed executable.
    ''' </summary>
    Sub AjoutIcone()

        ' Declared as Object, so TargetPath and Save are resolved by late binding at run time.
        Dim MonRaccourci As Object
        Dim DossiersSpeciaux As IWshRuntimeLibrary.IWshCollection
        Dim CheminBureau As String

        'Recuperation du chemin du bureau
        DossiersSpeciaux = New IWshRuntimeLibrary.WshShell().SpecialFolders
        ' Asks the shell for the current user's desktop folder instead of building the path by
        ' hand.
        CheminBureau = DossiersSpeciaux.Item("Desktop")

        'Création du raccourci
        MonRaccourci = New IWshRuntimeLibrary.WshShell().CreateShortcut(CheminBureau & "\GLPIToolBox.lnk")

        'Ajout d'un fichier
        MonRaccourci.TargetPath = path & "\GLPIToolBox.exe\GLPIToolBox.exe"
        MonRaccourci.Save()

    End Sub

    '==================================== MISE A JOUR GLPIToolBox ========================================================
    Private Sub P_Installer()
        ' Disabled while the chain runs, so clicks cannot start overlapping downloads. Each stage
        ' re-enables it on failure or at the end.
        BT_installer.Enabled = False

        'recherche arborescence local si necessaire creation
        P_Affichage_Info("Arborescence d'installation...")

        ' Creates the install root on first use, before any download writes into it.
        If Not System.IO.Directory.Exists(path) Then
            My.Computer.FileSystem.CreateDirectory(path)
        End If

        'Téléchargement newtonsoft json
        Try
            P_Affichage_Info("Téléchargement Newtonsoft_Json...")

            Dim webClient As New System.Net.WebClient
            AddHandler webClient.DownloadFileCompleted, AddressOf Newtonsoft_Json_DownloadCompleted
            ' First stage: the JSON library is saved next to the running application, not in the
            ' install folder. When it completes, the settings download starts.
            webClient.DownloadFileAsync(New Uri(Variable_GLPI_Apps.GLPI_APPS_URL & "/Newtonsoft.Json.dll"), Application.StartupPath & "\Newtonsoft.Json.dll")

            P_Affichage_Info("Téléchargement en cours...", False)
        Catch ex As Exception
            P_Affichage_Info("Téléchargement Echoué !", False)
            BT_installer.Enabled = True
        End Try
    End Sub

    Private Sub BT_installer_Click(sender As Object, e As EventArgs) Handles BT_installer.Click
        ' Runs the same chain as the -g=y switch.
        P_Installer()

    End Sub

    Private Sub BT_close_Click(sender As Object, e As EventArgs) Handles BT_close.Click
        Close()
    End Sub

End Class

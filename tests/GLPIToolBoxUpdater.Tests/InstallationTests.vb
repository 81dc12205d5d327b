Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Reflection.Emit

' J2, J3, J4 : le programme construit, lancé comme par ses utilisateurs (mono GLPIToolBoxUpdater.exe -g=y
' sous Xvfb), son adresse de mise à jour pointée par son .config sur python3 -m http.server de Debian.
Public Class InstallationTests
    Implements IDisposable

    Const VERSION_SERVEUR As String = "2.3.4.5"
    ''' <summary>
    ''' Each test instance gets its own temporary root, named with a fresh GUID in "N" form, so
    ''' repeated or parallel runs never share files; Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly dossier As String = Path.Combine(Path.GetTempPath(), "glpitb_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly serveur As String = Path.Combine(dossier, "serveur")
    Private ReadOnly appli As String = Path.Combine(dossier, "appli")
    Private ReadOnly profil As String = Path.Combine(dossier, "profil")
    ''' <summary>
    ''' Expected install path under the fake profile: the executable sits inside a folder that is
    ''' itself named GLPIToolBox.exe, which is why the shortcut check looks for
    ''' GLPIToolBox.exe\GLPIToolBox.exe.
    ''' </summary>
    Private ReadOnly installe As String = Path.Combine(profil, "AppData", "Local", "GLPIToolBox", "GLPIToolBox.exe", "GLPIToolBox.exe")
    ''' <summary>
    ''' The port is chosen once per instance and used twice, in the copied config and in the Python
    ''' server's arguments, so both sides agree on it.
    ''' </summary>
    Private ReadOnly port As Integer = HotesStandIn.PortLibre()
    ''' <summary>
    ''' Request lines are added from the asynchronous stderr callback and read from the test thread,
    ''' so every access goes through SyncLock on this list.
    ''' </summary>
    Private ReadOnly requetes As New List(Of String)
    Private http, programme As Process

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor prepares a full fixture every
    ''' time: the copied program, its patched config, and a server folder holding the settings JSON,
    ''' Newtonsoft.Json.dll and the zip archive.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(serveur)
        Directory.CreateDirectory(appli)
        Directory.CreateDirectory(Path.Combine(profil, "Desktop"))
        ' Le programme construit et ses DLL, copiés : il télécharge Newtonsoft.Json.dll à côté de lui.
        Dim sortie = AppDomain.CurrentDomain.BaseDirectory
        For Each f In Directory.GetFiles(sortie)
            ' Keeps every DLL plus any file whose name starts with GLPIToolBoxUpdater.exe, so the
            ' .config is copied too and the next lines can rewrite it.
            If f.EndsWith(".dll") OrElse Path.GetFileName(f).StartsWith("GLPIToolBoxUpdater.exe") Then File.Copy(f, Path.Combine(appli, Path.GetFileName(f)))
        Next
        Dim config = Path.Combine(appli, "GLPIToolBoxUpdater.exe.config")
        File.WriteAllText(config, File.ReadAllText(config).Replace("https://glpitoolbox.societe.example", "http://127.0.0.1:" & port))
        ' Les fichiers du serveur de mise à jour.
        File.Copy(Path.Combine(sortie, "Newtonsoft.Json.dll"), Path.Combine(serveur, "Newtonsoft.Json.dll"))
        File.WriteAllText(Path.Combine(serveur, "GLPI_Apps_Settings.json"), "{""GLPIToolBox_VERSION"":""" & VERSION_SERVEUR & """}")
        ' Must run before the zip is created, since the archive packs the GLPIToolBox.exe that
        ' this call emits into the temporary root.
        CreerGLPIToolBox()
        ' The archive name is built from the version, GLPIToolBoxV2.3.4.5.zip, which is the GET
        ' path J2_J3 expects to see in the log.
        Using z = ZipFile.Open(Path.Combine(serveur, "GLPIToolBoxV" & VERSION_SERVEUR & ".zip"), ZipArchiveMode.Create)
            z.CreateEntryFromFile(Path.Combine(dossier, "GLPIToolBox.exe"), "GLPIToolBox.exe")
        End Using
    End Sub

    ''' <summary>Petit GLPIToolBox.exe de version VERSION_SERVEUR qui, lancé, écrit GLPIToolBox.demarre dans le dossier courant.</summary>
    Private Sub CreerGLPIToolBox()
        ' Emits a real executable: a save-only dynamic assembly written into the temporary root,
        ' whose assembly version is VERSION_SERVEUR.
        Dim ab = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("GLPIToolBox") With {.Version = New Version(VERSION_SERVEUR)}, AssemblyBuilderAccess.Save, dossier)
        ' The file-version attribute, turned into a Win32 version resource by
        ' DefineVersionInfoResource, is what FileVersionInfo reads in the version assertions.
        ab.SetCustomAttribute(New CustomAttributeBuilder(GetType(AssemblyFileVersionAttribute).GetConstructor({GetType(String)}), {VERSION_SERVEUR}))
        ab.DefineVersionInfoResource()
        Dim tb = ab.DefineDynamicModule("GLPIToolBox", "GLPIToolBox.exe").DefineType("Programme", TypeAttributes.Public)
        Dim main = tb.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, Nothing, Type.EmptyTypes)
        Dim il = main.GetILGenerator()
        ' Main calls File.WriteAllText("GLPIToolBox.demarre", "ok") with a relative path, so the
        ' marker lands in the working directory of whoever starts it;
        ' Verifier_Demarrage_Et_Fermeture looks for it in appli.
        il.Emit(OpCodes.Ldstr, "GLPIToolBox.demarre")
        il.Emit(OpCodes.Ldstr, "ok")
        il.Emit(OpCodes.Call, GetType(File).GetMethod("WriteAllText", {GetType(String), GetType(String)}))
        il.Emit(OpCodes.Ret)
        tb.CreateType()
        ' The entry point is set after CreateType and before Save, as a console application.
        ab.SetEntryPoint(main, PEFileKinds.ConsoleApplication)
        ab.Save("GLPIToolBox.exe")
    End Sub

    Private Sub DemarrerServeur()
        Dim info As New ProcessStartInfo("/usr/bin/python3", "-m http.server --bind 127.0.0.1 " & port) With {
            .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True, .WorkingDirectory = serveur}
        ' Python's http.server writes one access-log line per request to stderr, which is why
        ' stderr and not stdout is read.
        http = Process.Start(info)
        AddHandler http.ErrorDataReceived, Sub(s, e)
                                               SyncLock requetes
                                                   ' e.Data is Nothing at end of stream. Only lines
                                                   ' with a quoted "GET are kept, such as one
                                                   ' containing "GET /GLPI_Apps_Settings.json
                                                   ' HTTP/1.1".
                                                   If e.Data IsNot Nothing AndAlso e.Data.Contains("""GET ") Then requetes.Add(e.Data)
                                               End SyncLock
                                           End Sub
        http.BeginErrorReadLine()
        HotesStandIn.AttendrePort(port)
    End Sub

    ''' <summary>Lance mono GLPIToolBoxUpdater.exe comme un utilisateur, profil et bureau dans le dossier temporaire.</summary>
    Private Sub Lancer(arguments As String)
        ' Runs in appli, so relative paths used by the updater resolve there.
        Dim info As New ProcessStartInfo("mono", "GLPIToolBoxUpdater.exe " & arguments) With {.UseShellExecute = False, .WorkingDirectory = appli}
        ' MONO_IOMAP=all makes Mono accept Windows-style backslashes and case-insensitive paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        ' USERPROFILE and HOME both point at the temporary profile, and the XDG variables are
        ' removed, so no inherited value can redirect the install or desktop folders away from it.
        info.EnvironmentVariables("USERPROFILE") = profil
        info.EnvironmentVariables("HOME") = profil
        info.EnvironmentVariables.Remove("XDG_CONFIG_HOME")
        info.EnvironmentVariables.Remove("XDG_DESKTOP_DIR")
        programme = Process.Start(info)
    End Sub

    Private Function Requetes_Serveur() As String
        SyncLock requetes
            ' Lines are joined with LF; the result is "" when nothing was requested, which J3
            ' relies on.
            Return String.Join(vbLf, requetes)
        End SyncLock
    End Function

    Private Sub Verifier_Demarrage_Et_Fermeture()
        ' Allows at most 60 s for the countdown and exit, then checks for the marker written by
        ' the emitted exe and for the closing entry in the updater's log.
        Assert.True(programme.WaitForExit(60000), "la fenêtre ne s'est pas fermée après le décompte")
        Assert.True(File.Exists(Path.Combine(appli, "GLPIToolBox.demarre")), "GLPIToolBox.exe n'a pas démarré")
        Assert.Contains("Action :Fermeture application", File.ReadAllText(Path.Combine(appli, "GLPIToolBoxUpdater.log")))
    End Sub

    <Fact>
    Public Sub J2_J3_Installe_Sur_Une_Nouvelle_Machine()
        DemarrerServeur()
        Lancer("-g=y")
        Verifier_Demarrage_Et_Fermeture()
        ' Only the emitted file carries this file version, so matching it shows the archive was
        ' really extracted to the install path.
        Assert.Equal(VERSION_SERVEUR, FileVersionInfo.GetVersionInfo(installe).FileVersion)
        Assert.False(File.Exists(Path.Combine(profil, "AppData", "Local", "GLPIToolBox", "GLPIToolBox.zip")))
        ' The shortcut is read as raw text; only the target path substring is checked.
        Dim raccourci = File.ReadAllText(Path.Combine(profil, "Desktop", "GLPIToolBox.lnk"))
        Assert.Contains("GLPIToolBox.exe\GLPIToolBox.exe", raccourci)
        Assert.Contains("GET /GLPIToolBoxV" & VERSION_SERVEUR & ".zip", Requetes_Serveur())
    End Sub

    <Fact>
    Public Sub J2_A_Jour_Demarre_Sans_Telecharger_L_Archive()
        Directory.CreateDirectory(Path.GetDirectoryName(installe))
        ' Installing the same version beforehand makes the announced and installed versions equal.
        File.Copy(Path.Combine(dossier, "GLPIToolBox.exe"), installe)
        DemarrerServeur()
        Lancer("-g=y")
        Verifier_Demarrage_Et_Fermeture()
        Assert.Contains("GET /GLPI_Apps_Settings.json", Requetes_Serveur())
        ' When the versions match, no archive is requested at all, and no shortcut is created
        ' either.
        Assert.DoesNotContain(".zip", Requetes_Serveur())
        Assert.False(File.Exists(Path.Combine(profil, "Desktop", "GLPIToolBox.lnk")))
    End Sub

    <Fact>
    Public Sub J2_Archive_Absente_Garde_L_Ancienne_Version()
        ' Le serveur annonce une autre version sans en avoir l'archive : l'installée doit rester.
        Directory.CreateDirectory(Path.GetDirectoryName(installe))
        File.Copy(Path.Combine(dossier, "GLPIToolBox.exe"), installe)
        File.WriteAllText(Path.Combine(serveur, "GLPI_Apps_Settings.json"), "{""GLPIToolBox_VERSION"":""2.3.4.6""}")
        DemarrerServeur()
        Lancer("-g=y")
        Assert.True(programme.WaitForExit(60000), "la fenêtre ne s'est pas fermée après le décompte")
        Assert.Contains("GET /GLPIToolBoxV2.3.4.6.zip", Requetes_Serveur())
        Assert.True(File.Exists(installe), "l'ancienne version a été supprimée")
        ' The file left in place still reports 2.3.4.5.
        Assert.Equal(VERSION_SERVEUR, FileVersionInfo.GetVersionInfo(installe).FileVersion)
    End Sub

    <Fact>
    Public Sub J2_Serveur_Injoignable_N_Installe_Rien()
        ' Personne n'écoute sur le port : le téléchargement de Newtonsoft.Json.dll échoue et
        ' l'installation s'arrête là ; rien n'est installé, la fenêtre reste ouverte.
        Lancer("-g=y")
        ' No server is started. False means the 8 s wait ran out while the process was still
        ' running.
        Assert.False(programme.WaitForExit(8000))
        Assert.False(File.Exists(installe))
        Assert.False(File.Exists(Path.Combine(profil, "Desktop", "GLPIToolBox.lnk")))
    End Sub

    <Fact>
    Public Sub J3_Sans_Parametre_Rien_Ne_Se_Passe()
        DemarrerServeur()
        Lancer("")
        ' With empty arguments the program stays open for the full 6 s and sends no request at
        ' all.
        Assert.False(programme.WaitForExit(6000))
        Assert.Equal("", Requetes_Serveur())
    End Sub

    ''' <summary>
    ''' Kills any process still running, the program and then the server, waiting up to 5 s for each
    ''' so that their files are released before the directory delete. An IOException from a file
    ''' that is still locked is swallowed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In {programme, http}
            If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill() : p.WaitForExit(5000)
        Next
        Try
            Directory.Delete(dossier, True)
        Catch ex As IOException
        End Try
    End Sub

End Class

Imports System.IO

' J13, J14 : Kizeo Forms et SOPlanning, servis par le stand-in HostsStandIn (Donnees/kizeo.json,
' Donnees/soplanning.json).
Public Class KizeoSOPlanningTests
    Implements IClassFixture(Of HotesStandIn), IDisposable

    ''' <summary>
    ''' Runs before every test: points both services at the HotesStandIn server and makes a fresh
    ''' temp folder, which Dispose deletes after the test.
    ''' </summary>
    Public Sub New(hotes As HotesStandIn)
        Kizeo_API_URL = hotes.Url & "/rest/v3"
        Kizeo_API_TOKEN = "kizeo-jeton-essai"
        SOPlanning_API_URL = hotes.Url & "/www/api/endpoint.php"
        SOPlanning_API_Value = "soplanning-cle-essai"
        ' Set through the module name here and read unqualified afterwards; both refer to the same
        ' module variable.
        Variable_Parametre_Systeme.Dossier_Temporaire = Path.Combine(Path.GetTempPath(), "j13_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dossier_Temporaire)
    End Sub

    <Fact>
    Public Sub J13_Marque_Lu_Et_Un_Mauvais_Jeton_Est_Refuse()
        ' Reads the "read" array of a response as integers.
        Dim lus = Function(reponse As String) Newtonsoft.Json.Linq.JObject.Parse(reponse)("read").Select(Function(l) CInt(l))
        ' Marking 90001 as read returns the list of ids read so far for form 812345.
        Assert.Equal({90001}, lus(F_Kizeo_MarkAsRead("812345", 90001)))
        Kizeo_API_TOKEN = "autre-jeton"
        ' With a wrong token the server's error text comes back as the return value, not as an
        ' exception.
        Assert.Contains("Invalid token", F_Kizeo_MarkAsRead("812345", 90002))
        Kizeo_API_TOKEN = "kizeo-jeton-essai"
        ' Le stand-in garde 90001 lu ; l'appel refusé n'a pas marqué 90002.
        Assert.Equal({90001, 90002}, lus(F_Kizeo_MarkAsRead("812345", 90002)))
    End Sub

    <Fact>
    Public Sub J13_Telecharge_Les_Photos_Nommees()
        ' Photo names come as one ", "-separated string; files are saved as title_n with the
        ' photo's extension, numbered from 1 in list order, with paths joined by "\".
        Dim chemins = F_Kizeo_Download_Photos("812345", "90001", "photo_avant.jpg, photo_apres.jpg", "titre")
        Assert.Equal({Dossier_Temporaire & "\titre_1.jpg", Dossier_Temporaire & "\titre_2.jpg"}, chemins)
        ' Each saved photo is compared byte for byte with the data the server sends.
        Assert.Equal(Convert.FromBase64String("/9j/4AAQSkZJRgABAQAAAQABAAD/2Q=="), File.ReadAllBytes(Path.Combine(Dossier_Temporaire, "titre_1.jpg")))
        Assert.Equal(Convert.FromBase64String("/9j/4AAQSkZJRgABAgAASABIAAD/2Q=="), File.ReadAllBytes(Path.Combine(Dossier_Temporaire, "titre_2.jpg")))
    End Sub

    <Fact>
    Public Sub J14_Projet_Modifie_Et_Tache_Creee()
        ' Loaded by project code; charge and status_id come back as strings.
        Dim projet As New SOPlanning_Project("CH042")
        Assert.Equal({"Chantier Ecole Jules Ferry", "12", "1"}, {projet.name, projet.charge, projet.status_id})
        projet.name = "Chantier Ecole Jules Ferry - tranche 2"
        projet.delivery = "2024-07-12"
        ' A fresh load shows the changes, and comment keeps its value although it was not set
        ' here.
        projet.Put_SOPlanning()
        Dim relu As New SOPlanning_Project("CH042")
        Assert.Equal({"CH042", "Chantier Ecole Jules Ferry - tranche 2", "2024-07-12", "Pose cameras"}, {relu.id, relu.name, relu.delivery, relu.comment})
        ' Un projet inconnu du serveur : la modification refusée lève.
        Assert.Throws(Of ArgumentException)(Sub() Call New SOPlanning_Project With {.id = "CH999", .name = "Inconnu"}.Put_SOPlanning())

        ' A new task has no id; Post_SOPlanning returns "ID" followed by the new id, here 8, which
        ' the Integer constructor then loads.
        Dim tache As New SOPlanning_Task With {.project_id = "CH042", .user_id = "TEC1", .start_date = "2024-07-01", .end_date = "2024-07-02", .start_time = "08:00", .end_time = "12:00", .title = "Pose"}
        Assert.Equal("ID8", tache.Post_SOPlanning())
        Dim lue As New SOPlanning_Task(8)
        Assert.Equal({"8", "CH042", "TEC1", "2024-07-01", "2024-07-02", "08:00", "12:00", "Pose"}, {lue.task_id, lue.project_id, lue.user_id, lue.start_date, lue.end_date, lue.start_time, lue.end_time, lue.title})
    End Sub

    ''' <summary>
    ''' Runs after every test and removes the folder made in the constructor.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dossier_Temporaire, True)
    End Sub

End Class

' J15 : envoi de courriel au serveur SMTP aiosmtpd de Debian, qui range les messages en Maildir.
Public Class CourrielTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own mailbox folder; the Mailbox handler stores messages as Maildir files
    ''' under its "new" subfolder.
    ''' </summary>
    Private ReadOnly boite As String = Path.Combine(Path.GetTempPath(), "j15_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly serveur As Process

    Public Sub New()
        Dim port = HotesStandIn.PortLibre()
        ' UseShellExecute is False so the server runs as a child process that Dispose can kill.
        serveur = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & port & " -c aiosmtpd.handlers.Mailbox " & boite) With {.UseShellExecute = False})
        SMTP_Host = "127.0.0.1"
        SMTP_Port = port
        SMTP_SSL = False
        ' Sends must wait until the server accepts connections on the port, at most ten seconds.
        HotesStandIn.AttendrePort(port)
    End Sub

    <Fact>
    Public Sub J15_Courriel_A_Deux_Destinataires_Avec_Copie_Et_Piece_Jointe()
        Dim pj = Path.Combine(Path.GetTempPath(), "rapport_j15.txt")
        File.WriteAllText(pj, "Compte rendu J15")
        ' Recipients are separated by ";", followed by subject, HTML body, copy recipient and
        ' attachment paths.
        P_Envoi_SMTP("a@exemple.test;b@exemple.test", "Objet J15", "<p>Contenu J15</p>", "c@exemple.test", New List(Of String) From {pj})
        ' Single() requires exactly one delivered message.
        Dim message = File.ReadAllText(Directory.GetFiles(Path.Combine(boite, "new")).Single())
        Assert.Contains("Subject: Objet J15", message)
        Assert.Contains("To: a@exemple.test, b@exemple.test" & vbLf & "Cc: c@exemple.test", message)
        ' X-RcptTo lists every envelope recipient, so the copy recipient was sent the message too,
        ' not only named in Cc.
        Assert.Contains("X-RcptTo: a@exemple.test, b@exemple.test, c@exemple.test", message)
        Assert.Contains("content-type: text/html", message)
        ' The subject is repeated as a heading, and the body is wrapped in a section with a line
        ' break before and after.
        Assert.Contains("<h1 style='color:dimgray;font-size:large;'>Objet J15</h1>", message)
        Assert.Contains("<section><br><p>Contenu J15</p><br></section>", message)
        ' The attachment's base64 content follows its header after one blank line.
        Assert.Contains("filename=rapport_j15.txt" & vbLf & vbLf & Convert.ToBase64String(File.ReadAllBytes(pj)), message)
    End Sub

    <Fact>
    Public Sub J15_Une_Partie_Vide_Dans_Les_Destinataires_Leve_Apres_Le_Journal()
        ' The log is deleted first so the content check covers only this call.
        Dim journal = Path.Combine(Application.StartupPath, "GLPIToolBoxUpdater.log")
        File.Delete(journal)
        ' The trailing ";" leaves an empty recipient, which raises ArgumentException after the
        ' action has been logged.
        Assert.Throws(Of ArgumentException)(Sub() P_Envoi_SMTP("a@exemple.test;", "Objet J15 vide", "<p>Rien</p>"))
        Assert.Contains("Action :Envoi courriel SMTP 'Objet J15 vide'", File.ReadAllText(journal))
        File.Delete(journal)
        ' The refused call delivered nothing to the mailbox.
        Assert.Empty(Directory.GetFiles(Path.Combine(boite, "new")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not serveur.HasExited Then serveur.Kill()
        ' Waiting for exit makes sure the server has stopped before its mailbox folder is deleted.
        serveur.WaitForExit()
        Directory.Delete(boite, True)
    End Sub

End Class

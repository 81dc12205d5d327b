Imports System.IO

' J13, J14 : Kizeo Forms et SOPlanning, servis par le stand-in HostsStandIn (Donnees/kizeo.json,
' Donnees/soplanning.json).
Public Class KizeoSOPlanningTests
    Implements IClassFixture(Of HotesStandIn)

    Public Sub New(hotes As HotesStandIn)
        Kizeo_API_URL = hotes.Url & "/rest/v3"
        Kizeo_API_TOKEN = "kizeo-jeton-essai"
        SOPlanning_API_URL = hotes.Url & "/www/api/endpoint.php"
        SOPlanning_API_Value = "soplanning-cle-essai"
        Variable_Parametre_Systeme.Dossier_Temporaire = Path.Combine(Path.GetTempPath(), "j13_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dossier_Temporaire)
    End Sub

    <Fact>
    Public Sub J13_Marque_Lu_Et_Un_Mauvais_Jeton_Est_Refuse()
        Dim lus = Function(reponse As String) Newtonsoft.Json.Linq.JObject.Parse(reponse)("read").Select(Function(l) CInt(l))
        Assert.Equal({90001}, lus(F_Kizeo_MarkAsRead("812345", 90001)))
        Kizeo_API_TOKEN = "autre-jeton"
        Assert.Contains("Invalid token", F_Kizeo_MarkAsRead("812345", 90002))
        Kizeo_API_TOKEN = "kizeo-jeton-essai"
        ' Le stand-in garde 90001 lu ; l'appel refusé n'a pas marqué 90002.
        Assert.Equal({90001, 90002}, lus(F_Kizeo_MarkAsRead("812345", 90002)))
    End Sub

    <Fact>
    Public Sub J13_Telecharge_Les_Photos_Nommees()
        Dim chemins = F_Kizeo_Download_Photos("812345", "90001", "photo_avant.jpg, photo_apres.jpg", "titre")
        Assert.Equal({Dossier_Temporaire & "\titre_1.jpg", Dossier_Temporaire & "\titre_2.jpg"}, chemins)
        Assert.Equal(Convert.FromBase64String("/9j/4AAQSkZJRgABAQAAAQABAAD/2Q=="), File.ReadAllBytes(Path.Combine(Dossier_Temporaire, "titre_1.jpg")))
        Assert.Equal(Convert.FromBase64String("/9j/4AAQSkZJRgABAgAASABIAAD/2Q=="), File.ReadAllBytes(Path.Combine(Dossier_Temporaire, "titre_2.jpg")))
    End Sub

    <Fact>
    Public Sub J14_Projet_Modifie_Et_Tache_Creee()
        Dim projet As New SOPlanning_Project("CH042")
        Assert.Equal("Chantier Ecole Jules Ferry", projet.name)
        projet.name = "Chantier Ecole Jules Ferry - tranche 2"
        projet.delivery = "2024-07-12"
        projet.Put_SOPlanning()
        Dim relu As New SOPlanning_Project("CH042")
        Assert.Equal({"CH042", "Chantier Ecole Jules Ferry - tranche 2", "2024-07-12", "Pose cameras"}, {relu.id, relu.name, relu.delivery, relu.comment})

        Dim tache As New SOPlanning_Task With {.project_id = "CH042", .user_id = "TEC1", .start_date = "2024-07-01", .end_date = "2024-07-02", .title = "Pose"}
        Assert.Equal("ID8", tache.Post_SOPlanning())
        Dim lue As New SOPlanning_Task(8)
        Assert.Equal({"8", "CH042", "TEC1", "2024-07-01", "2024-07-02", "Pose"}, {lue.task_id, lue.project_id, lue.user_id, lue.start_date, lue.end_date, lue.title})
    End Sub

End Class

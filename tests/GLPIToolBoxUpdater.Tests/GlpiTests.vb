' J6 à J9 : le client GLPI contre la partie GLPI du stand-in (objets de Donnees/glpi.json).
Public Class GlpiTests
    Implements IClassFixture(Of HotesStandIn)

    ''' <summary>
    ''' Runs before every test: opens a session with the technician token; the admin token is set
    ''' for the admin session opened in J6.
    ''' </summary>
    Public Sub New(hotes As HotesStandIn)
        GLPI_API_URL = hotes.Url & "/apirest.php"
        GLPI_API_APP_TOKEN = "jeton-application"
        GLPI_API_USER_TOKEN = "jeton-technicien"
        GLPI_API_ADMUSER_TOKEN = "jeton-admin"
        Assert.Equal("OK", F_GLPI_InitSession())
    End Sub

    <Fact>
    Public Sub J6_Session_Ouverte_Entite_Changee_Puis_Fermee()
        Assert.Equal("technicien", GLPI_API_SESSION.session.glpiname)
        Assert.Equal(GLPI_API_SESSION.session_token, GLPI_API_SESSION_TOKEN)
        ' "0" is passed explicitly here; the later calls use the default argument.
        Assert.Equal("OK", F_GLPI_ChangeActiveEntities("0"))
        ' Storing the admin session's token in the module variable makes the following calls run
        ' under that session.
        GLPI_API_SESSION_TOKEN = F_GLPI_InitSession_AdmUSR()
        Assert.Equal("OK", F_GLPI_ChangeActiveEntities())
        ' Once the session is killed, calls with its token get "Accès non autorisé", and an
        ' unknown user token cannot open a new one.
        Assert.True(F_GLPI_Kill_Session())
        Assert.Equal("Accès non autorisé", F_GLPI_ChangeActiveEntities())
        GLPI_API_USER_TOKEN = "jeton-inconnu"
        Assert.Equal("Accès non autorisé", F_GLPI_InitSession())
    End Sub

    <Fact>
    Public Sub J7_Lecture_Par_Id_Numero_De_Serie_Et_Inventaire()
        ' The Integer constructor loads by id; the String one matches a serial number or an
        ' inventory number (ph-cd-5678 gives 11, INV42 gives 10), and no match throws
        ' ArgumentException.
        Dim telephone As New GLPI_Phone(10)
        Assert.Equal(10, telephone.id)
        Assert.Equal("Poste accueil", telephone.name)
        Assert.Equal(11, New GLPI_Phone("ph-cd-5678").id)
        Assert.Equal(10, New GLPI_Phone("INV42").id)
        Assert.Throws(Of ArgumentException)(Function() New GLPI_Phone("INCONNU"))
        Assert.Equal("paul.martin@societe.example", New GLPI_User(2).SearchEmail())
    End Sub

    <Fact>
    Public Sub J7_Les_Chargeurs_Lisent_Leur_Objet_Et_Gardent_L_Id()
        ' Loaders of several types each keep the id they were asked for and fill their other
        ' fields from the server object.
        Assert.Equal(3, New GLPI_Manufacturer(3).id)
        Assert.Equal(20, New GLPI_NetworkPort(20).id)
        Assert.Equal("10.0.0.1", New GLPI_PluginFieldsNetworkPortTypeliaison(21).passerellefield)
        Assert.Equal(3, New GLPI_PendingReason(22).followups_before_resolution)
        Assert.Equal(22, New GLPI_PendingReason_Item(23).pendingreasons_id)
        Dim changement As New GLPI_Change(24)
        Assert.Equal(24, changement.id)
        Assert.Equal(1, changement.is_recursive)
        Assert.Equal(2, New GLPI_Entity(1).level)
        ' Par itemtype + items_id : la ligne dont l'items_id est exactement 1, après celle de 11 ; id 0 quand rien ne correspond.
        Assert.Equal("42", New GLPI_PluginFieldsEntitysoplanning("Entity", "1").soplanningidprojetfield)
        Assert.Equal(0, New GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca("PeripheralModel", 999).id)
    End Sub

    <Fact>
    Public Sub J8_Creation_Modification_Suppression()
        ' Post_GLPI stores the new id in the object and returns "ID" followed by that id.
        Dim regle As New GLPI_Rule With {.name = "Affectation atelier", .sub_type = "RuleTicket", .is_active = 1}
        Dim retour = regle.Post_GLPI()
        Assert.Equal("ID" & regle.id, retour)
        Assert.Equal("RuleTicket", New GLPI_Rule(regle.id).sub_type)
        regle.name = "Affectation accueil"
        regle.Put_GLPI()
        Assert.Equal("Affectation accueil", New GLPI_Rule(regle.id).name)
        ' An object loaded from the server and changed through With can be sent back the same way
        ' as one built locally.
        Dim chargee As New GLPI_Rule(regle.id) With {.is_active = 0}
        chargee.Put_GLPI()
        Assert.Equal(0, New GLPI_Rule(regle.id).is_active)
        regle.Delete_GLPI()
        ' Loading a deleted id gives an object with id 0 rather than an exception.
        Assert.Equal(0, New GLPI_Rule(regle.id).id)
        ' Une modification refusée (404, id inconnu) remonte à l'appelant.
        Assert.Throws(Of ArgumentException)(Sub() regle.Put_GLPI())
        Dim modele As New GLPI_PeripheralModel With {.name = "Caméra J8"}
        retour = modele.Post_GLPI()
        Assert.Equal("ID" & modele.id, retour)
        ' With an unknown session token, Post_GLPI returns the refusal text instead of throwing,
        ' unlike the refused Put above.
        GLPI_API_SESSION_TOKEN = "jeton-perime"
        Assert.Equal("Accès non autorisé", New GLPI_Rule With {.name = "Refusée"}.Post_GLPI())
    End Sub

    <Fact>
    Public Sub J9_Document_Envoye_Telecharge_Et_Image_Du_Modele()
        ' A Guid keeps this run's folder apart, and the Finally block deletes it whatever the
        ' outcome.
        Dim dossier = IO.Path.Combine(IO.Path.GetTempPath(), "glpi-j9-" & Guid.NewGuid().ToString("N"))
        Dim reception = IO.Directory.CreateDirectory(IO.Path.Combine(dossier, "reception")).FullName
        Dim source = IO.Path.Combine(dossier, "rapport.pdf")
        ' The file is compared byte for byte after download, so any change made in transfer is
        ' caught.
        IO.File.WriteAllBytes(source, {37, 80, 68, 70, 0, 255, 13, 10, 128})
        Try
            Dim envoi As New GLPI_Document With {.name = "Rapport J9", .itemtype = "Phone", .items_id = 11}
            ' The upload also links the document to Phone 11, which Get_Document_Item checks
            ' below.
            envoi.Upload_GLPI(source)
            ' Upload_GLPI ne rend pas l'id : on le cherche par son nom.
            Dim recherche As New RestSharp.RestRequest(RestSharp.Method.GET)
            ' searchText[name] filters documents by name, and the first result supplies the id.
            recherche.AddHeader("app-token", GLPI_API_APP_TOKEN).AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN).AddQueryParameter("searchText[name]", "Rapport J9")
            Dim trouve = Newtonsoft.Json.Linq.JArray.Parse(New RestSharp.RestClient(GLPI_API_URL & "/Document").Execute(recherche).Content)
            Dim document As New GLPI_Document(CInt(trouve(0)("id")))
            Assert.Equal("rapport.pdf", document.filename)
            ' The file is written into reception under the document's filename.
            document.Download_GLPI(reception)
            Assert.Equal(IO.File.ReadAllBytes(source), IO.File.ReadAllBytes(IO.Path.Combine(reception, "rapport.pdf")))
            Dim lien = Assert.Single(document.Get_Document_Item())
            Assert.Equal({"Phone", "11"}, {lien.itemtype, CStr(lien.items_id)})
            ' A filename that climbs out of the target folder with "..\" is refused with
            ' ArgumentException.
            document.filename = "..\rapport.pdf"
            Assert.Throws(Of ArgumentException)(Sub() document.Download_GLPI(reception))
            Dim modele As New GLPI_PeripheralModel
            ' Search fills the model from part of its name, and Download_GLPI saves its picture
            ' under its own file name.
            modele.Search("dome")
            modele.Download_GLPI(reception)
            Assert.Equal({137, 80, 78, 71}, IO.File.ReadAllBytes(IO.Path.Combine(reception, "camera_dome.png")).Take(4).Select(Function(o) CInt(o)))
            ' Session expirée : envoi et téléchargements refusés lèvent ArgumentException, les fichiers déjà reçus restent.
            GLPI_API_SESSION_TOKEN = "jeton-perime"
            Assert.Throws(Of ArgumentException)(Sub() envoi.Upload_GLPI(source))
            document.filename = "rapport.pdf"
            Assert.Throws(Of ArgumentException)(Sub() document.Download_GLPI(reception))
            Assert.Throws(Of ArgumentException)(Sub() modele.Download_GLPI(reception))
            ' Files received earlier are neither overwritten nor deleted by the refused downloads.
            Assert.Equal(IO.File.ReadAllBytes(source), IO.File.ReadAllBytes(IO.Path.Combine(reception, "rapport.pdf")))
            Assert.Equal(Convert.FromBase64String("iVBORw0KGgoBAgME"), IO.File.ReadAllBytes(IO.Path.Combine(reception, "camera_dome.png")))
        Finally
            IO.Directory.Delete(dossier, True)
        End Try
    End Sub

End Class

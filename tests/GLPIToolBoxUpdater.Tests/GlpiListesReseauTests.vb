Imports System.IO

' J10 à J12 : listes de référence, informations réseau et baies, équipements d'un projet, contre la
' partie GLPI du stand-in (objets de Donnees/glpi.json).
Public Class GlpiListesReseauTests
    Implements IClassFixture(Of HotesStandIn)

    ''' <summary>
    ''' Receives the type argument of each Progression event, in order, for comparison with Etapes.
    ''' </summary>
    Private ReadOnly evenements As New List(Of String)
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own Gestion_Listes and
    ''' event list, and the handler added in the constructor only sees that test's events.
    ''' </summary>
    Private ReadOnly listes As New Gestion_Listes

    ''' <summary>
    ''' Runs before every test: points the API at the HotesStandIn server, sets the tokens and opens
    ''' a session, failing the test at once if the session cannot be opened.
    ''' </summary>
    Public Sub New(hotes As HotesStandIn)
        GLPI_API_URL = hotes.Url & "/apirest.php"
        GLPI_API_APP_TOKEN = "jeton-application"
        GLPI_API_USER_TOKEN = "jeton-technicien"
        Assert.Equal("OK", F_GLPI_InitSession())
        AddHandler listes.Progression, Sub(info, type) evenements.Add(type)
    End Sub

    ''' <summary>Les noms d'une liste de n'importe quel type GLPI_*, joints par "|".</summary>
    Private Shared Function Noms(liste As IEnumerable) As String
        ' CStr(o.name) on Object is late bound, so any list whose elements have a name member can
        ' be passed.
        Return String.Join("|", liste.Cast(Of Object)().Select(Function(o) CStr(o.name)))
    End Function

    ''' <summary>
    ''' Repeats the init/exe/end triple and flattens it: Etapes(2) gives init, exe, end, init, exe,
    ''' end.
    ''' </summary>
    Private Shared Function Etapes(nombre As Integer) As IEnumerable(Of String)
        Return Enumerable.Repeat({"init", "exe", "end"}, nombre).SelectMany(Function(e) e)
    End Function

    ''' <summary>
    ''' Each loaded list must raise exactly one init/exe/end triple, in order, with no other events
    ''' in between.
    ''' </summary>
    <Fact>
    Public Sub J11_ChargementAll_Remplit_Chaque_Liste()
        GLPI_DT_Nature_Equipement = New DataTable
        listes.P_ChargementAll("all")

        ' Nature, 17 listes GLPI, 4 listes de champs personnalisés, 2 groupes de travaux.
        Assert.Equal(Etapes(24), evenements)
        ' The nature table is replaced by an empty one first, so the seven rows come from this
        ' load only.
        Assert.Equal(7, GLPI_DT_Nature_Equipement.Rows.Count)
        Assert.Equal("Racine|Agence", Noms(GLPI_List_Entity))
        Assert.Equal("chef.travaux|technicien", Noms(GLPI_List_User))
        Assert.Equal("Anixter|Axis", Noms(GLPI_List_Manufacturer))
        Assert.Equal("Coffret Vidéo|Coffret Contrôle d'accès", Noms(GLPI_List_EnclosureType))
        ' Each list is reduced to its names joined by "|" and compared in this fixed order.
        Assert.Equal({"Caméra", "Switch", "Onduleur", "Serveur", "Téléphone IP", "Baie 42U", "Pile de switchs",
                      "R640", "C9300", "Camera dome", "SMT1500", "T54W", "Coffret 19 pouces", "Cuivre|Fibre", "Genetec"},
                     {GLPI_List_PeripheralType, GLPI_List_NetworkEquipmentType, GLPI_List_PDUType, GLPI_List_ComputerType,
                      GLPI_List_PhoneType, GLPI_List_RackType, GLPI_List_ClusterType, GLPI_List_ComputerModel,
                      GLPI_List_NetworkEquipmentModel, GLPI_List_PeripheralModel, GLPI_List_PDUModel, GLPI_List_PhoneModel,
                      GLPI_List_EnclosureModel, GLPI_List_Itemtypeliaison, GLPI_List_Solutionlogicielle}.Select(AddressOf Noms))
        ' Distinct item types, sorted, so the check does not depend on the order the server
        ' returns them in.
        Assert.Equal({"ComputerType", "NetworkEquipmentType", "PDUType", "PeripheralType", "PhoneType"},
                     GLPI_List_Itemtypesynoptique.Select(Function(s) s.itemtype).Distinct().OrderBy(Function(t) t))
        ' Assert.Single fails unless the list has exactly one entry, whose id is then checked.
        Assert.Equal(46, Assert.Single(GLPI_List_Peripheralmodeltoolboxconfigurateurca).id)
        Assert.Equal({2}, GLPI_List_Group_User_RespTravaux.Select(Function(g) g.users_id))
        Assert.Equal({2, 3}, GLPI_List_Group_User_SuiviTravaux.Select(Function(g) g.users_id))
    End Sub

    ''' <summary>
    ''' Lists are set to Nothing first so the test can tell which ones "Sync_GLPI" fills: 17
    ''' triples, and the cleared lists outside its set stay Nothing.
    ''' </summary>
    <Fact>
    Public Sub J11_Sync_Glpi_Charge_Son_Propre_Jeu()
        GLPI_DT_Nature_Equipement = New DataTable
        GLPI_List_PendingReason = Nothing
        GLPI_List_ClusterType = Nothing
        GLPI_List_Itemtypeliaison = Nothing
        GLPI_List_Group_User_RespTravaux = Nothing
        listes.P_ChargementAll("Sync_GLPI")

        Assert.Equal(Etapes(17), evenements)
        Assert.Equal("Attente pièce", Noms(GLPI_List_PendingReason))
        Assert.Equal("T54W", Noms(GLPI_List_PhoneModel))
        ' The fresh table still has no columns, so this mode does not load the nature table.
        Assert.Equal(0, GLPI_DT_Nature_Equipement.Columns.Count)
        Assert.Null(GLPI_List_ClusterType)
        Assert.Null(GLPI_List_Itemtypeliaison)
        Assert.Null(GLPI_List_Group_User_RespTravaux)
    End Sub

    <Fact>
    Public Sub J11_P_Chargement_Une_Seule_Liste()
        ' Clearing an unrelated list as well shows that the "RackType" key loads only its own list
        ' and raises a single triple.
        GLPI_List_RackType = Nothing
        GLPI_List_Manufacturer = Nothing
        listes.P_Chargement("RackType")

        Assert.Equal(Etapes(1), evenements)
        Assert.Equal("Baie 42U", Noms(GLPI_List_RackType))
        Assert.Null(GLPI_List_Manufacturer)
    End Sub

    <Fact>
    Public Sub J11_En_Debug_Les_Listes_Sont_Ecrites_En_JSON()
        ' A Guid in the folder name keeps files from another run from satisfying the checks below.
        Dim dossier = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "glpi-j11-" & Guid.NewGuid().ToString("N"))).FullName
        ' The old folder is kept so the Finally block can restore the module variable for later
        ' tests.
        Dim ancien = Dossier_Temporaire
        Dossier_Temporaire = dossier
        ' With DEBUG_Appli on, each loaded list is also written as JSON into Dossier_Temporaire
        ' under the file names read below.
        My.MySettings.Default.DEBUG_Appli = True
        Try
            listes.P_Chargement("manufacturer")
            listes.P_Chargement("pluginfieldstypeliaison")

            ' The file is deserialized back into the same type, so the names must survive the JSON
            ' round trip.
            Dim fabricants = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of GLPI_Manufacturer))(File.ReadAllText(Path.Combine(dossier, "GLPI_Manufacturer.json")))
            Assert.Equal("Anixter|Axis", Noms(fabricants))
            Dim liaisons = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsTypedeliaisonfielddropdown))(File.ReadAllText(Path.Combine(dossier, "GLPI_PluginFieldstypesliaison.json")))
            Assert.Equal("Cuivre|Fibre", Noms(liaisons))
        Finally
            ' Settings and the temp folder are module-wide; restoring them here keeps them from
            ' leaking into the tests that run after this one.
            My.MySettings.Default.DEBUG_Appli = False
            Dossier_Temporaire = ancien
            Directory.Delete(dossier, True)
        End Try
    End Sub

    <Fact>
    Public Sub J11_Une_Liste_Dont_La_Requete_Echoue_Leve_ArgumentException()
        ' L'adresse de l'API mène à une page web : la réponse 200 n'est pas une liste JSON.
        Using page As New Net.HttpListener
            ' A free port gets a bare HttpListener in place of the HotesStandIn server.
            GLPI_API_URL = "http://127.0.0.1:" & HotesStandIn.PortLibre()
            page.Prefixes.Add(GLPI_API_URL & "/")
            page.Start()
            ' GetContextAsync completes on the first request, which gets status 200 and an HTML
            ' body instead of a JSON list.
            page.GetContextAsync().ContinueWith(Sub(t)
                                                    Dim octets = Text.Encoding.UTF8.GetBytes("<html>Connexion GLPI</html>")
                                                    t.Result.Response.OutputStream.Write(octets, 0, octets.Length)
                                                    t.Result.Response.Close()
                                                End Sub)
            ' A body that is not a JSON list must come out as ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() listes.P_Chargement("manufacturer"))
        End Using
        ' Only "init" was raised: the failure stops the load before "exe" and "end".
        Assert.Equal({"init"}, evenements)
    End Sub

    <Fact>
    Public Sub J11_Recherche_Servie_Par_Le_Cache_Ou_Chargee_Du_Serveur()
        ' Assert.Same requires the search to return the cached instance itself, not a new object
        ' with the same fields.
        listes.P_Chargement("manufacturer")
        Assert.Same(GLPI_List_Manufacturer.Single(Function(m) m.id = 3), F_SearchGLPI_Manufacturer(3))

        ' With an empty user cache id 4 is not found locally, so the search loads it from the
        ' server and adds that same object as the cache's only entry.
        GLPI_List_User = New List(Of GLPI_User)
        Dim externe = F_SearchGLPI_User(4)
        Assert.Equal("externe", externe.name)
        Assert.Same(externe, Assert.Single(GLPI_List_User))
    End Sub

    <Fact>
    Public Sub J10_Adresses_IP_Avec_Masque_Et_Passerelle_MAC_Et_Ports()
        ' By default only the address is returned; False as third argument appends the prefix
        ' length and gateway; a second False writes the prefix as a mask, /24 giving
        ' 255.255.255.0.
        Assert.Equal("192.168.1.20", F_ListGLPI_IPAddress("Computer", 50))
        Assert.Equal("192.168.1.20/24 - 192.168.1.254", F_ListGLPI_IPAddress("NetworkName", 52, False))
        Assert.Equal("192.168.1.20/255.255.255.0 - 192.168.1.254", F_ListGLPI_IPAddress("NetworkName", 52, False, False))
        ' Several MAC addresses are joined with ", ", in port order.
        Assert.Equal("aa:bb:cc:00:00:01, aa:bb:cc:00:00:02", F_ListGLPI_MACAddress("Computer", 50))
        Assert.Equal({"1 eth0", "2 eth1"}, F_ListGLPI_NetworkPort("Computer", 50).Select(Function(p) p.logical_number & " " & p.name))
    End Sub

    <Fact>
    Public Sub J10_Connexions_En_Texte_Et_En_Table()
        ' Port 24 du switch est le premier bout de son lien, port 23 le second.
        Assert.Equal("Port n°24 sur PC-Vidéo port n° 1, Port n°23 sur Caméra Hall port n° 1", F_ListGLPI_Connection("NetworkEquipment", 56))

        ' doe:=True gives a DataTable with one row per port; the type name is passed in lower case
        ' here.
        Dim table = F_GLPI_Connection("computer", 50, doe:=True)
        Assert.Equal({"Port", "IP", "MAC", "Connecté à"}, table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        ' The port column is "logical number (name)", and the IP column uses the same "/prefix -
        ' gateway" form as F_ListGLPI_IPAddress with False.
        Assert.Equal({"1 (eth0)", "192.168.1.20/24 - 192.168.1.254", "aa:bb:cc:00:00:01", "SW-Coeur port n° 24"}, table.Rows(0).ItemArray.Select(Function(v) CStr(v)))
        ' Port sans lien : sa propre MAC, puis une connexion vide.
        Assert.Equal({"2 (eth1)", "", "aa:bb:cc:00:00:02", ""}, table.Rows(1).ItemArray.Select(Function(v) v.ToString()))
        ' Both ports give a row, the one without a link included.
        Assert.Equal(2, table.Rows.Count)
    End Sub

    <Fact>
    Public Sub J10_Ce_Qui_Est_Dans_Une_Baie_Ou_Un_Coffret_Par_Position()
        ' Rows come ordered by position: column 0 is the position, column 1 the item name.
        Dim baie = F_GLPI_Element("rack", 66)
        Assert.Equal({"1 Onduleur baie", "2 PC-Vidéo", "3 SW-Coeur"}, baie.Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1)))
        ' Le PC du coffret a le nom de classe "Computer" pour itemtype, comme GLPI le renvoie.
        Assert.Equal({"1 Caméra Hall", "2 PC-Vidéo"}, F_GLPI_Element("enclosure", 71).Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1)))
    End Sub

    <Fact>
    Public Sub J12_Equipements_Crees_Avec_Ports_Et_IP_Puis_Lies_Au_Projet()
        ' Project 73 is loaded from the server; each row asks for devices of one type under a base
        ' name, with a starting IP, and the last value 59 links the existing item 59.
        Dim projet As New GLPI_Project(73)
        Dim equipements As New CL_Equipements_Projet
        equipements.DT_equipements.Rows.Add("computer", "Ordinateurs", "Poste", 34, 2, 2, "192.168.001.010", 0)
        equipements.DT_equipements.Rows.Add("peripheral", "Périphériques", "Caméra", 31, 1, 1, "", 59)
        ' Adresse non complétée de zéros, pour deux appareils.
        equipements.DT_equipements.Rows.Add("peripheral", "Périphériques", "Caméra", 31, 1, 2, "10.0.0.5", 0)
        equipements.P_Ajout_Equipement(projet)

        ' Les liens du projet, lus comme sous-objets du projet.
        Dim requete As New RestSharp.RestRequest(RestSharp.Method.GET)
        ' The links are read straight through REST with the session token, apart from the code
        ' that created them.
        requete.AddHeader("app-token", GLPI_API_APP_TOKEN).AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim liens = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of GLPI_ProjectItem))(
            New RestSharp.RestClient(GLPI_API_URL & "/Project/73/Item_Project").Execute(requete).Content)
        ' Links follow the row order, and within a row the creation order.
        Assert.Equal({"computer", "computer", "peripheral", "peripheral", "peripheral"}, liens.Select(Function(l) l.itemtype))
        Assert.Equal(59, liens(2).items_id)
        For i = 0 To 1
            Dim poste As New GLPI_Computer(liens(i).items_id)
            Assert.Equal({"Poste 0" & (i + 1), "1"}, {poste.name, CStr(poste.entities_id)})
            Assert.Equal({"01", "02"}, F_ListGLPI_NetworkPort("computer", poste.id).Select(Function(p) p.name))
            Assert.Equal("192.168.001.01" & i, F_ListGLPI_IPAddress("computer", poste.id))
        Next
        ' The first device keeps the address as given; the next one's last part is increased by
        ' one and written on three digits.
        Assert.Equal({"10.0.0.5", "10.0.0.006"}, liens.Skip(3).Select(Function(l) F_ListGLPI_IPAddress("peripheral", l.items_id)))
    End Sub

End Class

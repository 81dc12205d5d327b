Imports System.IO
Imports System.Security.Cryptography
Imports System.Data
Imports ZXing

' J17 à J21, J23 : QR codes et images, fichiers d'agenda, RSA, fonctions de texte et de table, portes et arbre, ouverture d'un programme.
Public Class OutilsTests

    <Fact>
    Public Sub J17_QRCode_A_La_Taille_Demandee_Se_Relit()
        ' Asks for 120×120 pixels. The image is decoded back with ZXing in PureBarcode mode, which
        ' expects an image holding only the code, unrotated.
        Dim image As Bitmap = F_QRCode_Generation("https://glpitoolbox.example/qr.php?item=computer&id=42", 120, 120)
        Assert.Equal(New Size(120, 120), image.Size)
        Dim lecteur As New BarcodeReader With {.Options = New Common.DecodingOptions With {.PureBarcode = True}}
        Assert.Equal("https://glpitoolbox.example/qr.php?item=computer&id=42", lecteur.Decode(image).Text)
    End Sub

    <Fact>
    Public Sub J17_Image_En_Octets_Et_Retour()
        Dim source As New Bitmap(40, 30)
        Using g = Graphics.FromImage(source)
            g.Clear(Color.FromArgb(200, 30, 30))
        End Using
        Dim octets = F_ImageToByteArray(source)
        ' FF D8 is the JPEG start-of-image marker, so F_ImageToByteArray encodes as JPEG. The
        ' bytes are cast to Integer so they compare with the literal array.
        Assert.Equal({&HFF, &HD8}, octets.Take(2).Select(Function(o) CInt(o)))
        Dim image As Bitmap = F_ByteArrayToImage(octets)
        Assert.Equal(New Size(40, 30), image.Size)
        ' JPEG perd un peu de la couleur.
        Dim pixel = image.GetPixel(20, 15)
        ' Allows ±15 around the 200 and 30 that were painted, for JPEG loss; blue is not checked.
        Assert.InRange(pixel.R, 185, 215)
        Assert.InRange(pixel.G, 15, 45)
    End Sub

    ''' <summary>
    ''' Uses a fixed name under the temp folder, wiped and then recreated, so files left by an
    ''' earlier run cannot satisfy the assertions; each test deletes it at the end.
    ''' </summary>
    Private Shared Function Dossier_Test(nom As String) As String
        Dim dossier = Path.Combine(Path.GetTempPath(), nom)
        If Directory.Exists(dossier) Then Directory.Delete(dossier, True)
        Directory.CreateDirectory(dossier)
        Return dossier
    End Function

    <Fact>
    Public Sub J18_VCard_Et_ICS_D_Une_Journee()
        Dim dossier = Dossier_Test("agenda_j18")
        P_Creation_VCard(dossier, New INFO_Contact With {.Nom = "Dupont", .Prenom = "Jean", .Civilite = "M.", .Societe = "Société A", .Fonction = "Technicien", .Telephone = "0102030405", .Portable = "0607080910", .Courriel = "jean.dupont@example.org"})
        ' The file is named "Prenom Nom.vcf", here "Jean Dupont.vcf".
        Dim carte = File.ReadAllLines(Path.Combine(dossier, "Jean Dupont.vcf"))
        Assert.Equal("BEGIN:VCARD", carte.First())
        Assert.Equal("END:VCARD", carte.Last())
        ' The N line is ordered Nom;Prenom;;Civilite. Each listed line must appear verbatim
        ' somewhere in the card.
        For Each ligne In {"N;LANGUAGE=fr:Dupont;Jean;;M.", "FN:Jean Dupont", "ORG:Société A", "TITLE:Technicien", "TEL;WORK;VOICE:0102030405", "TEL;CELL;VOICE:0607080910", "EMAIL;WORK;PREF;INTERNET:jean.dupont@example.org"}
            Assert.Contains(ligne, carte)
        Next

        ' All-day event: DTSTART and DTEND carry VALUE=DATE with no time, and DTEND is the day
        ' after Fin (20240306 for a Fin on the 5th). The whole line sequence is compared, so any
        ' extra line fails.
        P_Creation_ICS(dossier, New INFO_RDV With {.Titre = "Pose", .Description = "Pose des lecteurs", .Debut = New Date(2024, 3, 4), .Fin = New Date(2024, 3, 5), .Journee = True})
        Assert.Equal({"BEGIN:VCALENDAR", "VERSION:2.0", "BEGIN:VEVENT", "SUMMARY:Pose", "DESCRIPTION:Pose des lecteurs", "DTSTART;VALUE=DATE:20240304", "DTEND;VALUE=DATE:20240306", "END:VEVENT", "END:VCALENDAR"},
                     File.ReadAllLines(Path.Combine(dossier, "Pose.ics")))
        Directory.Delete(dossier, True)
    End Sub

    <Fact>
    Public Sub J18_ICS_D_Un_Rendez_Vous_A_L_Heure()
        Dim dossier = Dossier_Test("agenda_j18h")
        P_Creation_ICS(dossier, New INFO_RDV With {.Titre = "Visite", .Description = "Badges, lecteurs; portes" & vbCrLf & "2e étage", .Debut = New Date(2024, 3, 4, 9, 30, 0), .Fin = New Date(2024, 3, 4, 11, 0, 0)})
        Dim lignes = File.ReadAllLines(Path.Combine(dossier, "Visite.ics"))
        ' A comma or semicolon in text gains a backslash, and the CRLF becomes a literal \n.
        Assert.Contains("DESCRIPTION:Badges\, lecteurs\; portes\n2e étage", lignes)
        ' Timed events use the yyyyMMddTHHmmss form with no Z suffix.
        Assert.Contains("DTSTART:20240304T093000", lignes)
        Assert.Contains("DTEND:20240304T110000", lignes)
        Directory.Delete(dossier, True)
    End Sub

    <Fact>
    Public Sub J19_Chiffrer_Puis_Dechiffrer_Et_PEM_De_La_Cle_Publique()
        ' A fresh 2048-bit key: its public XML (False) encrypts and its private XML (True)
        ' decrypts. The accented plaintext round-trip also exercises the text encoding.
        Dim cle As New RSACryptoServiceProvider(2048)
        Dim outil As New RSA()
        Dim chiffre = outil.RSA_Encrypt("Mot de passe é", cle.ToXmlString(False))
        Assert.NotEqual("Mot de passe é", chiffre)
        Assert.Equal("Mot de passe é", outil.RSA_Decrypt(chiffre, cle.ToXmlString(True)))

        Dim pem = outil.XmlPublicKeyToPem(cle.ToXmlString(False))
        Assert.StartsWith("-----BEGIN PUBLIC KEY-----", pem)
        ' Parses the PEM back with BouncyCastle and compares modulus and exponent, building them
        ' from .NET's unsigned big-endian bytes with sign 1.
        Dim relue = CType(New Org.BouncyCastle.OpenSsl.PemReader(New StringReader(pem)).ReadObject(), Org.BouncyCastle.Crypto.Parameters.RsaKeyParameters)
        Dim parametres = cle.ExportParameters(False)
        Assert.Equal(New Org.BouncyCastle.Math.BigInteger(1, parametres.Modulus), relue.Modulus)
        Assert.Equal(New Org.BouncyCastle.Math.BigInteger(1, parametres.Exponent), relue.Exponent)
    End Sub

    <Fact>
    Public Sub J20_Fonctions_De_Texte_Et_De_Table()
        ' F_IN matches whole comma-separated items, not substrings: "b" is not found even though
        ' "bp" contains it. An empty list returns True.
        Assert.True(F_IN("bp", "do,bp,vr"))
        Assert.False(F_IN("b", "do,bp,vr"))
        Assert.True(F_IN("b", ""))

        Dim table As New DataTable()
        table.Columns.Add("id")
        table.Columns.Add("nom")
        table.Rows.Add("3", "Lyon")
        table.Rows.Add("7", "Nantes")
        ' Returns the nom of the row whose id equals the given value; when no row matches, the
        ' result is "".
        Assert.Equal("Nantes", F_SearchTable(table, "id", "7", "nom"))
        Assert.Equal("", F_SearchTable(table, "id", "9", "nom"))

        ' Only the accents are removed; case and punctuation are kept.
        Assert.Equal("Elephant a Noel, ca coute", F_RemoveDiacritics("Éléphant à Noël, ça coûte"))

        ' 3725 s = 3600 + 120 + 5, giving 1 hour and 2 minutes with the leftover seconds dropped.
        ' 7260 s is 2 hours and 1 minute, so each unit's plural follows its own count.
        Assert.Equal("1 heure et 2 minutes", F_SecondesToHeuresMinutes(3725))
        Assert.Equal("2 heures et 1 minute", F_SecondesToHeuresMinutes(7260))

        Assert.Equal("24", F_Convert_MasqueToDecimale("255.255.255.0"))
        Assert.Equal("20", F_Convert_MasqueToDecimale("255.255.240.0"))
        Assert.Equal("24", F_Convert_MasqueToDecimale("24"))
    End Sub

    <Fact>
    Public Sub J20_F_StripTags_Balises_Sauts_De_Ligne_Et_Entites()
        Dim html = "<p>Caf&eacute; <b>&amp;</b> th&eacute;</p><br>Fin <i>&laquo;ici&raquo;</i>"
        ' By default only the tags are removed: entities stay, and </p><br> adds nothing. With
        ' both flags True, entities are decoded and the </p><br> pair becomes two line feeds.
        Assert.Equal("Caf&eacute; &amp; th&eacute;Fin &laquo;ici&raquo;", F_StripTags(html))
        Assert.Equal("Café & thé" & vbLf & vbLf & "Fin «ici»", F_StripTags(html, True, True))
    End Sub

    <Fact>
    Public Sub J21_Porte_Compte_Entrees_Sorties_Et_Lecteurs()
        ' Par défaut : do, bp, vr et lb_in.
        Dim porte As New CA_Porte()
        ' The defaults give two entries (do, bp), one exit (vr) and one reader (lb_in).
        Assert.Equal(2, porte.Nb_Entree())
        Assert.Equal(1, porte.Nb_Sortie())
        Assert.Equal(1, porte.Nb_Lecteur())
        porte.bbg_info = True
        porte.avs = True
        porte.lb_out = True
        ' Setting bbg_info adds an entry, avs adds an exit and lb_out adds a reader.
        Assert.Equal(3, porte.Nb_Entree())
        Assert.Equal(2, porte.Nb_Sortie())
        Assert.Equal(2, porte.Nb_Lecteur())
    End Sub

    <Fact>
    Public Sub J21_Porte_Compte_Selon_Les_Listes_D_Utilisation()
        Dim porte As New CA_Porte With {.bbg_info = True, .avs = True}
        ' An empty list counts all three active entries: do, bp and bbg_info.
        Assert.Equal(3, porte.Nb_Entree(""))
        Assert.Equal(2, porte.Nb_Entree("do/BBG_Info/do"))
        Assert.Equal(1, porte.Nb_Entree("bp/Do"))
        ' Un segment vide compte chaque entrée active non nommée.
        Assert.Equal(3, porte.Nb_Entree("do/"))
        porte.bp = False
        Assert.Equal(1, porte.Nb_Entree("bp/bbg_info"))
        ' Nothing behaves like an empty list, counting both active exits, vr and avs.
        Assert.Equal(2, porte.Nb_Sortie(Nothing))
        Assert.Equal(1, porte.Nb_Sortie("AVS/avs"))
        Assert.Equal(2, porte.Nb_Sortie("vr/"))
        porte.vr = False
        Assert.Equal(1, porte.Nb_Sortie("vr/avs"))
    End Sub

    <Fact>
    Public Sub J21_Arbre_En_My_Node_Et_Retour()
        ' Builds a tree with nesting, a tag, a tooltip, a colour, a font and a childless node, so
        ' the round trip covers each of these properties.
        Dim arbre As New TreeView()
        Dim site = arbre.Nodes.Add("site", "Site A")
        site.Tag = "entite"
        site.ToolTipText = "Le site"
        site.ForeColor = Color.Red
        Dim porte = site.Nodes.Add("porte1", "Porte 1")
        porte.NodeFont = Texte_Police_IU
        porte.Nodes.Add("lecteur", "Lecteur").Tag = "lb_in"
        arbre.Nodes.Add("vide", "Sans enfant")

        Dim racine As New My_Node(arbre)
        ' A My_Node built from a TreeView is named "root"; to_treenodes returns its top-level
        ' nodes to rebuild a tree.
        Assert.Equal("root", racine.name)
        Dim copie As New TreeView()
        copie.Nodes.AddRange(racine.to_treenodes())

        ' Top-level names come back in their original order.
        Assert.Equal({"site", "vide"}, copie.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Name))
        Dim site2 = copie.Nodes("site")
        Assert.Equal({"Site A", "entite", "Le site"}, {site2.Text, CStr(site2.Tag), site2.ToolTipText})
        Assert.Equal(Color.Red, site2.ForeColor)
        Dim porte2 = site2.Nodes("porte1")
        Assert.Equal("Porte 1", porte2.Text)
        ' Assert.Same requires the very same Font instance, not an equal copy.
        Assert.Same(Texte_Police_IU, porte2.NodeFont)
        Assert.Equal("lb_in", porte2.Nodes("lecteur").Tag)
        ' The childless node comes back with an empty Nodes collection.
        Assert.Equal(0, copie.Nodes("vide").Nodes.Count)
    End Sub

    <Fact>
    Public Sub J23_P_Ouvrir_ExeRepFile_Demarre_Un_Programme()
        Dim script = Path.Combine(Path.GetTempPath(), "ouvrir_j23.sh")
        Dim marque = script & ".fait"
        File.Delete(marque)
        ' The shell script only touches a marker file. chmod +x makes it executable so
        ' P_Ouvrir_ExeRepFile can start it directly.
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "touch '" & marque & "'" & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()
        P_Ouvrir_ExeRepFile(script)
        ' The launch does not wait for the script, so the test polls every 50 ms for up to 10 s.
        Dim fin = Date.Now.AddSeconds(10)
        While Not File.Exists(marque) AndAlso Date.Now < fin
            Threading.Thread.Sleep(50)
        End While
        Assert.True(File.Exists(marque))
        File.Delete(marque)
        File.Delete(script)
    End Sub

End Class

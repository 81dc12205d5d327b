' Stand-in for GLPI's REST API (/apirest.php) as the program's GLPI client calls it (Fonctions_GLPI,
' the GLPI_* classes, Gestion_Listes): sessions that initSession makes and killSession ends, items of
' every type kept in memory as JSON objects (type names matched ignoring case), searchText / range /
' sort, sub-items, POST / PUT / DELETE, NetworkPort's _create_children, Document upload (multipart)
' and download, PeripheralModel pictures.
' Seed: glpi.json in the seed folder: app_token, utilisateurs (user_token and the session initSession
' gives back), items (lists by type) and fichiers (base64 bytes by "document/id" or picture path).
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports Newtonsoft.Json.Linq

Module Glpi

    Private amorce As JObject
    ''' <summary>Les objets par type en minuscules.</summary>
    Private ReadOnly magasin As New Dictionary(Of String, List(Of JObject))
    Private ReadOnly sessions As New Dictionary(Of String, JObject)
    Private ReadOnly fichiers As New Dictionary(Of String, Byte())
    Private dernierId As Integer

    Private Sub Amorcer(dossier As String)
        amorce = JObject.Parse(File.ReadAllText(Path.Combine(dossier, "glpi.json")))
        For Each type As JProperty In amorce("items")
            magasin(type.Name.ToLowerInvariant()) = type.Value.Cast(Of JObject).ToList()
            dernierId = Math.Max(dernierId, type.Value.Select(Function(o) o.Value(Of Integer)("id")).DefaultIfEmpty().Max())
        Next
        For Each f As JProperty In If(amorce("fichiers"), New JObject)
            fichiers(f.Name) = Convert.FromBase64String(f.Value.ToString())
        Next
    End Sub

    Public Sub Traiter(ctx As HttpListenerContext, dossier As String)
        If amorce Is Nothing Then Amorcer(dossier)
        Dim q = HttpUtility.ParseQueryString(ctx.Request.Url.Query)
        Dim parties = ctx.Request.Url.AbsolutePath.Substring("/apirest.php".Length).Trim("/"c).Split("/"c)
        If ctx.Request.Headers("App-Token") <> amorce.Value(Of String)("app_token") Then Repondre(ctx, 400, Erreur("ERROR_WRONG_APP_TOKEN_PARAMETER")) : Return
        If parties(0) = "initSession" Then
            ' Only the user_token query parameter opens a session here; GLPI also accepts a login
            ' and password sent in a Basic Authorization header.
            If String.IsNullOrEmpty(q("user_token")) Then Repondre(ctx, 400, Erreur("ERROR_LOGIN_PARAMETERS_MISSING")) : Return
            Dim utilisateur = amorce("utilisateurs").FirstOrDefault(Function(u) u.Value(Of String)("user_token") = q("user_token"))
            If utilisateur Is Nothing Then Repondre(ctx, 401, Erreur("ERROR_GLPI_LOGIN_USER_TOKEN")) : Return
            Dim nouveau = Guid.NewGuid().ToString("N")
            sessions(nouveau) = CType(utilisateur("session").DeepClone(), JObject)
            Repondre(ctx, 200, New JObject From {{"session_token", nouveau}, {"session", sessions(nouveau)}}.ToString())
            Return
        End If
        ' The session token is read only from the query string; GLPI also reads it from the
        ' Session-Token header.
        Dim jeton = q("session_token")
        If String.IsNullOrEmpty(jeton) Then Repondre(ctx, 400, Erreur("ERROR_SESSION_TOKEN_MISSING")) : Return
        If Not sessions.ContainsKey(jeton) Then Repondre(ctx, 401, Erreur("ERROR_SESSION_TOKEN_INVALID")) : Return
        ' Les ressources de session gardent leur casse ; seuls les types d'objets l'ignorent.
        Select Case parties(0)
            Case "killSession"
                sessions.Remove(jeton)
                Repondre(ctx, 200, "true")
            Case "changeActiveEntities"
                Dim entite = q("entities_id")
                If entite <> "all" AndAlso Not IsNumeric(entite) Then Repondre(ctx, 400, Erreur("ERROR_BAD_ARRAY")) : Return
                sessions(jeton)("glpishowallentities") = If(entite = "all", 1, 0)
                If entite <> "all" Then sessions(jeton)("glpiactive_entity") = CInt(entite)
                Repondre(ctx, 200, "true")
            Case Else
                Objets(ctx, parties, q)
        End Select
    End Sub

    ''' <summary>/{Type}, /{Type}/{id}, /{Type}/{id}/{SousType ou fichier}.</summary>
    Private Sub Objets(ctx As HttpListenerContext, parties As String(), q As NameValueCollection)
        Dim type = parties(0).ToLowerInvariant()
        Dim id = If(parties.Length > 1, CInt(Val(parties(1))), 0)
        Dim objet = Liste(type).FirstOrDefault(Function(o) o.Value(Of Integer)("id") = id)
        If parties.Length > 1 AndAlso objet Is Nothing Then Repondre(ctx, 404, Erreur("ERROR_ITEM_NOT_FOUND")) : Return
        If parties.Length = 1 AndAlso ctx.Request.HttpMethod <> "GET" AndAlso ctx.Request.HttpMethod <> "POST" Then Repondre(ctx, 400, Erreur("ERROR_BAD_ARRAY")) : Return
        Dim reponseOk = "[{""" & id & """:true,""message"":""""}]"
        Select Case ctx.Request.HttpMethod
            Case "GET"
                If If(ctx.Request.AcceptTypes, {}).Contains("application/octet-stream") Then
                    ' Le document : ses octets ; le modèle : l'image de picture_front ("dossier/fichier").
                    Dim cle = If(parties.Length > 2, objet.Value(Of String)("picture_front"), type & "/" & id)
                    If cle Is Nothing OrElse Not fichiers.ContainsKey(cle) OrElse (parties.Length > 2 AndAlso Not cle.EndsWith("/" & parties(2))) Then Repondre(ctx, 404, Erreur("ERROR_ITEM_NOT_FOUND")) : Return
                    Repondre(ctx, 200, fichiers(cle), "application/octet-stream")
                ElseIf parties.Length = 1 Then
                    Chercher(ctx, Liste(type), q)
                ElseIf parties.Length = 2 Then
                    Repondre(ctx, 200, objet.ToString())
                Else
                    ' Sous-objets : liés par la clé <type>s_id ou par itemtype + items_id.
                    Chercher(ctx, Liste(parties(2).ToLowerInvariant()).Where(Function(o) Texte(o, type & "s_id") = CStr(id) OrElse
                        (Texte(o, "itemtype").ToLowerInvariant() = type AndAlso Texte(o, "items_id") = CStr(id))), q)
                End If
            Case "POST"
                Dim entree As JObject
                If If(ctx.Request.ContentType, "").StartsWith("multipart/form-data") Then
                    ' The upload manifest is read only from the URL query, whereas GLPI also takes
                    ' uploadManifest as a field of the multipart body.
                    entree = LireEntree(q("uploadManifest"))
                    Dim nom As String = Nothing, octets = Fichier(ctx, nom)
                    If entree Is Nothing OrElse octets Is Nothing Then Repondre(ctx, 400, Erreur("ERROR_UPLOAD_FILE_TOO_BIG_POST_MAX_SIZE")) : Return
                    entree("filename") = nom
                    id = Ajouter(type, entree)
                    fichiers(type & "/" & id) = octets
                Else
                    entree = LireEntree(Corps(ctx))
                    If entree Is Nothing Then Repondre(ctx, 400, Erreur("ERROR_BAD_ARRAY")) : Return
                    id = Ajouter(type, entree)
                End If
                ' Ce que GLPI crée avec l'objet : le lien d'un document, le nom et les adresses d'un port.
                If type = "document" AndAlso entree("itemtype") IsNot Nothing AndAlso entree("items_id") IsNot Nothing Then
                    Ajouter("document_item", New JObject From {{"documents_id", id}, {"itemtype", entree("itemtype")}, {"items_id", entree("items_id")}})
                End If
                If type = "networkport" AndAlso entree.Value(Of Boolean)("_create_children") Then
                    Dim nom = Ajouter("networkname", New JObject From {{"name", If(entree("NetworkName_name"), "")}, {"itemtype", "NetworkPort"}, {"items_id", id}})
                    For Each ip As JProperty In If(entree("NetworkName__ipaddresses"), New JObject)
                        Ajouter("ipaddress", New JObject From {{"name", ip.Value}, {"itemtype", "NetworkName"}, {"items_id", nom},
                            {"mainitemtype", entree("itemtype")}, {"mainitems_id", entree("items_id")}})
                    Next
                End If
                Repondre(ctx, 201, New JObject From {{"id", id}, {"message", ""}}.ToString())
            Case "PUT"
                Dim entree = LireEntree(Corps(ctx))
                If entree Is Nothing Then Repondre(ctx, 400, Erreur("ERROR_BAD_ARRAY")) : Return
                entree.Remove("id")
                objet.Merge(entree)
                Repondre(ctx, 200, reponseOk)
            Case "DELETE"
                ' DELETE always removes the item for good; GLPI sends items that have a trash
                ' there unless force_purge is set.
                Liste(type).Remove(objet)
                Repondre(ctx, 200, reponseOk)
            Case Else
                Repondre(ctx, 405, Erreur("ERROR_METHOD_NOT_ALLOWED"))
        End Select
    End Sub

    ''' <summary>searchText[champ] (sous-chaîne sans casse, ET), sort puis range a-b (206 si coupé).</summary>
    Private Sub Chercher(ctx As HttpListenerContext, objets As IEnumerable(Of JObject), q As NameValueCollection)
        For Each cle In q.AllKeys.Where(Function(k) k IsNot Nothing AndAlso k.StartsWith("searchText["))
            Dim champ = cle.Substring(11).TrimEnd("]"c), valeur = q(cle)
            objets = objets.Where(Function(o) Texte(o, champ).IndexOf(valeur, StringComparison.OrdinalIgnoreCase) >= 0).ToList()
        Next
        ' Sorting is always ascending and the order parameter is ignored; without sort, items keep
        ' their stored order, whereas GLPI sorts by id by default.
        If q("sort") IsNot Nothing Then
            Dim champ = q("sort")
            objets = objets.OrderBy(Function(o) If(IsNumeric(Texte(o, champ)), CDbl(Texte(o, champ)), Double.MaxValue)).
                ThenBy(Function(o) Texte(o, champ), StringComparer.OrdinalIgnoreCase).ToList()
        End If
        Dim tous = objets.ToList(), premier = 0, dernier = tous.Count - 1
        ' Without range every match is returned; GLPI applies 0-50 when range is missing.
        If q("range") IsNot Nothing Then
            Dim bornes = q("range").Split("-"c)
            premier = CInt(bornes(0)) : dernier = Math.Min(CInt(bornes(1)), tous.Count - 1)
        End If
        Dim page = tous.Skip(premier).Take(Math.Max(0, dernier - premier + 1)).ToList()
        ctx.Response.AddHeader("Content-Range", premier & "-" & dernier & "/" & tous.Count)
        Repondre(ctx, If(page.Count < tous.Count, 206, 200), New JArray(page).ToString())
    End Sub

    Private Function Liste(type As String) As List(Of JObject)
        If Not magasin.ContainsKey(type) Then magasin(type) = New List(Of JObject)
        Return magasin(type)
    End Function

    ''' <summary>Range l'objet sous un nouvel id, sans les champs de commande (_x, Type__x).</summary>
    Private Function Ajouter(type As String, entree As JObject) As Integer
        Dim objet = CType(entree.DeepClone(), JObject)
        For Each champ In objet.Properties().Where(Function(p) p.Name.StartsWith("_") OrElse p.Name.Contains("__")).ToList()
            champ.Remove()
        Next
        ' One counter serves every type, so ids run on across types, unlike GLPI, where each table
        ' numbers its own rows.
        dernierId += 1
        objet("id") = dernierId
        Liste(type).Add(objet)
        Return dernierId
    End Function

    ''' <summary>Le champ "input" d'un corps {"input":{...}}, ou Nothing.</summary>
    Private Function LireEntree(texte As String) As JObject
        Try
            Return TryCast(JObject.Parse(texte)("input"), JObject)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>La partie filename[0] d'un corps multipart/form-data : ses octets et le nom du fichier.</summary>
    Private Function Fichier(ctx As HttpListenerContext, ByRef nom As String) As Byte()
        Dim latin = Encoding.GetEncoding("ISO-8859-1")
        Dim tampon As New MemoryStream
        ctx.Request.InputStream.CopyTo(tampon)
        Dim frontiere = "--" & Regex.Match(ctx.Request.ContentType, "boundary=""?([^"";]+)").Groups(1).Value
        For Each partie In latin.GetString(tampon.ToArray()).Split({frontiere}, StringSplitOptions.None)
            Dim fin = partie.IndexOf(vbCrLf & vbCrLf)
            If fin > 0 AndAlso partie.Substring(0, fin).Contains("name=""filename[0]""") Then
                nom = Regex.Match(partie.Substring(0, fin), "filename=""([^""]*)""").Groups(1).Value
                Return latin.GetBytes(partie.Substring(fin + 4, partie.Length - fin - 6))
            End If
        Next
        Return Nothing
    End Function

    Private Function Texte(o As JObject, champ As String) As String
        Return If(o(champ)?.ToString(), "")
    End Function

    Private Function Erreur(code As String) As String
        Return New JArray(code, "").ToString()
    End Function

End Module

' Stand-in de Kizeo Forms REST v3 (Kizeo_API_URL = <url>/rest/v3), partie de HostsStandIn :
' marque des enregistrements comme lus (POST /forms/{formId}/markasread) et sert les médias d'un
' enregistrement (GET /forms/{formId}/data/{dataId}/medias/{mediaName}). Amorçage : kizeo.json
' (jeton attendu, formulaires, enregistrements et leurs médias en base64), gardé en mémoire.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json.Linq

Module Kizeo

    Private amorce As JObject

    Public Sub Traiter(ctx As HttpListenerContext, chemin As String, dossier As String)
        If amorce Is Nothing Then amorce = JObject.Parse(File.ReadAllText(Path.Combine(dossier, "kizeo.json")))
        If ctx.Request.Headers("Authorization") <> amorce.Value(Of String)("token") Then
            Repondre(ctx, 401, "{""status"":""error"",""message"":""Invalid token""}")
            Return
        End If

        ' forms/{formId}/markasread ou forms/{formId}/data/{dataId}/medias/{mediaName}
        Dim parties = chemin.Substring("/rest/v3".Length).Trim("/"c).Split("/"c).Select(Function(p) Uri.UnescapeDataString(p)).ToArray()
        Dim formulaire As JObject = If(parties.Length > 1 AndAlso parties(0) = "forms", amorce("forms")(parties(1)), Nothing)
        If formulaire Is Nothing Then
            Repondre(ctx, 404, "{""status"":""error"",""message"":""Form not found""}")

        ElseIf parties.Length = 3 AndAlso parties(2) = "markasread" AndAlso ctx.Request.HttpMethod = "POST" Then
            Dim ids = JObject.Parse(Corps(ctx))("data_ids")
            If ids Is Nothing OrElse ids.Any(Function(id) formulaire("data")(id.ToString()) Is Nothing) Then
                Repondre(ctx, 404, "{""status"":""error"",""message"":""Data not found""}")
                Return
            End If
            If formulaire("read") Is Nothing Then formulaire("read") = New JArray()
            Dim lus As JArray = formulaire("read")
            For Each id In ids
                If Not lus.Any(Function(l) l.ToString() = id.ToString()) Then lus.Add(CInt(id))
            Next
            Repondre(ctx, 200, New JObject(New JProperty("status", "ok"), New JProperty("message", "Data marked as read"), New JProperty("read", lus)).ToString())

        ElseIf parties.Length = 6 AndAlso parties(2) = "data" AndAlso parties(4) = "medias" AndAlso ctx.Request.HttpMethod = "GET" Then
            Dim media = formulaire("data")(parties(3))?("medias")?(parties(5))
            If media Is Nothing Then
                Repondre(ctx, 404, "{""status"":""error"",""message"":""Media not found""}")
            Else
                Repondre(ctx, 200, Convert.FromBase64String(media.ToString()), "image/jpeg")
            End If

        Else
            Repondre(ctx, 404, "{""status"":""error"",""message"":""Unknown route""}")
        End If
    End Sub

End Module

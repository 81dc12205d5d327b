' Stand-in du point d'entrée REST de SOPlanning (SOPlanning_API_URL = <url>/www/api/endpoint.php),
' partie de HostsStandIn : lit et modifie les projets (GET/PUT /projects/{id}), crée et lit les
' tâches (POST /tasks, GET /tasks/{id}), champs passés en paramètres de requête, clé dans l'en-tête
' SOPLANNING-API. Amorçage : soplanning.json (clé attendue, projets, tâches), gardé en mémoire.
Imports System.IO
Imports System.Net
Imports System.Web
Imports Newtonsoft.Json.Linq

Module SOPlanning

    Private amorce As JObject

    Public Sub Traiter(ctx As HttpListenerContext, chemin As String, dossier As String)
        If amorce Is Nothing Then amorce = JObject.Parse(File.ReadAllText(Path.Combine(dossier, "soplanning.json")))
        If ctx.Request.Headers("SOPLANNING-API") <> amorce.Value(Of String)("key") Then
            Repondre(ctx, 401, "{""status"":401,""message"":""Invalid API key""}")
            Return
        End If

        ' projects/{id}, tasks ou tasks/{id}
        Dim parties = chemin.Substring("/www/api/endpoint.php".Length).Trim("/"c).Split("/"c).Select(Function(p) Uri.UnescapeDataString(p)).ToArray()
        Dim champs = HttpUtility.ParseQueryString(ctx.Request.Url.Query)
        Dim methode = ctx.Request.HttpMethod
        Dim taches As JObject = amorce("tasks")

        If parties(0) = "tasks" AndAlso parties.Length = 1 AndAlso methode = "POST" Then
            Dim numero = If(taches.Properties().Any(), taches.Properties().Max(Function(t) CInt(t.Name)), 0) + 1
            Dim tache As New JObject(New JProperty("task_id", numero.ToString()))
            For Each cle As String In champs.Keys
                If cle <> "task_id" Then tache(cle) = champs(cle)
            Next
            taches(numero.ToString()) = tache
            Repondre(ctx, 200, Enveloppe(tache))
            Return
        End If

        Dim element As JObject = Nothing
        If parties.Length = 2 AndAlso (parties(0) = "projects" OrElse parties(0) = "tasks") Then element = amorce(parties(0))(parties(1))
        If element Is Nothing Then
            Repondre(ctx, 404, "{""status"":404,""message"":""Not found""}")
        ElseIf methode = "GET" Then
            Repondre(ctx, 200, Enveloppe(element))
        ElseIf methode = "PUT" AndAlso parties(0) = "projects" Then
            For Each cle As String In champs.Keys
                If cle <> "id" Then element(cle) = champs(cle)
            Next
            Repondre(ctx, 200, Enveloppe(element))
        Else
            Repondre(ctx, 404, "{""status"":404,""message"":""Unknown route""}")
        End If
    End Sub

    Private Function Enveloppe(donnees As JObject) As String
        Return New JObject(New JProperty("status", 200), New JProperty("data", donnees)).ToString()
    End Function

End Module

' Registers a link between a ticket and an item through the REST API at GLPI_API_URL. Post_GLPI
' wraps the current object in a GLPI_Input, serializes it to JSON and POSTs it to /Item_Ticket,
' authenticating with the shared app token header and session token query parameter. On a 201
' Created reply the id from the response body is written back into id, so the object then carries
' its server-side id. Other replies become a status message, and exceptions become a logged
' ArgumentException.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class GLPI_ItemTicket
    Public Property id As Integer
    Public Property itemtype As String
    Public Property items_id As Integer
    Public Property tickets_id As Integer
    Public Property links As Link()


    Public Function Post_GLPI() As String
        Dim Client As RestSharp.RestClient = New RestSharp.RestClient(GLPI_API_URL + "/Item_Ticket")
        Dim Request As RestSharp.RestRequest = New RestSharp.RestRequest(RestSharp.Method.POST)
        Dim Response As RestSharp.IRestResponse = Nothing
        Dim Message_Renvoyé As String
        Dim data As GLPI_Input = New GLPI_Input

        'Create Request
        Request.AddHeader("Accept", "application/json")
        Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'submit data
        data.input = Me
        ' Null and default values are left out of the body. Nothing strings, a Nothing links array
        ' and any Integer still at 0, such as id before creation, are never sent.
        Dim Settings = New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }
        Request.AddJsonBody(JsonConvert.SerializeObject(data, Formatting.Indented, Settings))

        Try
            'Recuperation de la réponse de la requete
            Response = Client.Execute(Request)
            Select Case Response.StatusCode
                Case Net.HttpStatusCode.Created
                    'Deserialisation et recuperation de l'ID
                    Dim jobj As JObject = JObject.Parse(Response.Content)
                    ' Val reads the id text as a number. For example, a body {"id": 42} sets id to
                    ' 42 and makes the method return "ID42", so callers can recognise success by
                    ' the ID prefix.
                    id = Val(jobj.GetValue("id").ToString)
                    Message_Renvoyé = "ID" + jobj.GetValue("id").ToString
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString())

                    Message_Renvoyé = "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString())
                    Message_Renvoyé = "Accès non autorisé"
                Case Else
                    Message_Renvoyé = Response.StatusCode.ToString()
            End Select
        Catch ex As Exception
            ' Any exception ends up here, including a parse failure or a 201 body with no id key,
            ' where GetValue gives Nothing and ToString fails. It is logged and replaced by an
            ' ArgumentException carrying the id, which is still 0 if creation never succeeded. The
            ' inner message is added only when DEBUG_Appli is on.
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try

        Return Message_Renvoyé
    End Function
End Class

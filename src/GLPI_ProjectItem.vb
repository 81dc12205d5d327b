' Links an item to a project through a POST to the GLPI REST API's Item_Project endpoint. This
' instance is wrapped in a GLPI_Input and serialized with unset values left out. The request
' carries the shared app token and session token. On HTTP 201 the object takes the id the server
' assigns.
Imports System.Net
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_ProjectItem
    Public Property id As Integer
    Public Property projects_id As Integer
    Public Property itemtype As String
    Public Property items_id As Integer
    Public Property links As Link()
    ''' <summary>
    ''' On success the result is "ID" followed by the new id, for example "ID7". A 400 or 401 logs
    ''' the response body and returns a French message. Other codes return the status name without
    ''' logging.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim client As New RestClient(GLPI_API_URL & "/Item_Project")
        Dim request As RestRequest
        Dim response As IRestResponse = Nothing
        request = New RestRequest(Method.POST)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim Myinput As New GLPI_Input
        Myinput.input = Me
        Dim SerializerSettings = New Newtonsoft.Json.JsonSerializerSettings
        SerializerSettings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        ' With DefaultValueHandling.Ignore, an items_id or projects_id of 0 is left out of the
        ' body rather than sent as 0. Likewise, id stays out until a create has set it.
        SerializerSettings.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(Myinput, Newtonsoft.Json.Formatting.Indented, SerializerSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.Created
                    Dim ReponseJson = JObject.Parse(response.Content)
                    ' Val parses the id text to a number that is then stored in the Integer id, so
                    ' "15" becomes 15.
                    id = Val(ReponseJson.GetValue("id").ToString)
                    Post_GLPI = "ID" & ReponseJson.GetValue("id").ToString
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    Post_GLPI = "Erreur de requête"
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    Post_GLPI = "Accès non autorisé"
                Case Else
                    Post_GLPI = response.StatusCode.ToString
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' Rethrown as ArgumentException whatever the cause, so callers see one exception type
            ' for transport, parsing or missing-id failures.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Function
End Class

' Creates and updates a ticket task through the REST API at GLPI_API_URL. Each request wraps the
' object in GLPI_Input, serializes it without null or default values, and sends it with the
' app-token header and the session_token query parameter. Post_GLPI POSTs to /TicketTask and, on
' 201 Created, writes the returned id into id. Put_GLPI then PUTs to /TicketTask/{id}, so id must
' be set first, either by Post_GLPI or by the caller. Failures are logged through Ecriture_Log and
' surface as an ArgumentException.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class GLPI_TicketTask
    Public Property id As Integer
    Public Property uuid As String
    Public Property tickets_id As Integer
    Public Property taskcategories_id As Integer
    Public Property [date] As String
    Public Property users_id As Integer
    Public Property users_id_editor As Integer
    Public Property content As String
    Public Property is_private As Integer
    Public Property actiontime As Integer
    Public Property begin As String
    Public Property [end] As String
    Public Property state As Integer
    Public Property users_id_tech As Integer
    Public Property groups_id_tech As Integer
    Public Property date_mod As String
    Public Property date_creation As String
    Public Property tasktemplates_id As Integer
    Public Property timeline_position As Integer
    Public Property sourceitems_id As Integer
    Public Property links As Link()

    Public Function Post_GLPI() As String
        Dim Client As RestSharp.RestClient = New RestSharp.RestClient(GLPI_API_URL + "/TicketTask")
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
        ' Because default values are skipped, fields such as is_private, state or actiontime left
        ' at 0 are omitted from the body rather than sent as 0.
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
                    ' A 201 reply such as {"id": 7} sets id to 7 and returns "ID7". Put_GLPI later
                    ' relies on that id to build its URL.
                    id = Val(jobj.GetValue("id").ToString)
                    Message_Renvoyé = "ID" + jobj.GetValue("id").ToString
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString())

                    Message_Renvoyé = "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString())
                    Message_Renvoyé = "Accès non autorisé"
                ' Any other status is returned as its enum name without logging the body; for
                ' example, a 404 returns "NotFound".
                Case Else
                    Message_Renvoyé = Response.StatusCode.ToString()
            End Select

        Catch ex As Exception
            ' Request, parse and missing-id failures end up here. The id in the message is
            ' whatever was set before the call, so it is 0 for a task that was never created.
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
        Return Message_Renvoyé
    End Function

    ''' <summary>
    ''' Sends the current field values as an update. Since 0 and Nothing fields are dropped from the
    ''' body, this cannot set a field to 0 or empty; it only sends fields holding non-default
    ''' values.
    ''' </summary>
    Public Sub Put_GLPI()
        ' If id is still 0, the URL ends in /TicketTask/0, so Post_GLPI or an assignment of id
        ' must come first.
        Dim Client As RestSharp.RestClient = New RestSharp.RestClient(GLPI_API_URL + "/TicketTask/" + id.ToString())
        Dim Request As RestSharp.RestRequest = New RestSharp.RestRequest(RestSharp.Method.PUT)
        Dim Response As RestSharp.IRestResponse = Nothing
        Dim data As GLPI_Input = New GLPI_Input

        'Create Request
        Request.AddHeader("Accept", "application/json")
        Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'submit data
        data.input = Me
        Dim Settings = New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }
        Request.AddJsonBody(JsonConvert.SerializeObject(data, Formatting.Indented, Settings))

        Try
            'Recuperation de la réponse de la requete
            Response = Client.Execute(Request)
            Select Case Response.StatusCode
                Case Net.HttpStatusCode.OK
                ' Only 200 OK counts as success. Any other status logs the body and throws, and
                ' that exception is caught just below and rethrown as an ArgumentException, so
                ' failed requests reach callers as ArgumentException.
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString())
                    Throw New Exception(Response.StatusCode.ToString)
            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub
End Class

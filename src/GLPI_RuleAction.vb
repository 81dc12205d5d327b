' Creates, updates and reads one rule action record through the REST API at GLPI_API_URL.
' Post_GLPI sends the object wrapped in a GLPI_Input and stores the id the server returns in
' Me.id, which Put_GLPI then uses to build its URL. The Id constructor fills the fields from a GET
' reply. Each request carries the app token as a header and a session token as a query parameter,
' and only Post_GLPI accepts one from the caller. Exceptions raised during a call are logged
' through Ecriture_Log and rethrown as ArgumentException.
Imports RestSharp
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class GLPI_RuleAction
    Public Property id As Integer
    Public Property rules_id As Integer
    Public Property action_type As String
    Public Property field As String
    Public Property value As String
    Public Property links As Link()

    ''' <summary>
    ''' Returns a status string rather than throwing for HTTP errors. It gives "ID" plus the new id
    ''' on 200 or 201, a fixed French message on 400 or 401, and the status name, such as
    ''' "NotFound", for any other status.
    ''' </summary>
    Public Function Post_GLPI(Optional session_token As String = "") As String

        Dim client_API = New RestClient(GLPI_API_URL + "/ruleaction")
        Dim request_API = New RestRequest(Method.POST)
        Dim response_API As IRestResponse = Nothing
        Dim result As String

        request_API.AddHeader("Accept", "application/json")
        request_API.AddHeader("app-token", GLPI_API_APP_TOKEN)
        ' An empty session_token falls back to the shared GLPI_API_SESSION_TOKEN.
        If session_token = "" Then
            request_API.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Else
            request_API.AddQueryParameter("session_token", session_token)
        End If

        Dim GLPI_Input = New GLPI_Input()
        GLPI_Input.input = Me

        Dim SerializerSettings = New JsonSerializerSettings
        ' Ignoring nulls and default values keeps unset fields out of the body, so a new action
        ' with id 0 and links Nothing omits both. Any integer deliberately set to 0 is omitted as
        ' well.
        SerializerSettings.NullValueHandling = NullValueHandling.Ignore
        SerializerSettings.DefaultValueHandling = DefaultValueHandling.Ignore

        request_API.AddJsonBody(JsonConvert.SerializeObject(GLPI_Input, Formatting.Indented, SerializerSettings))

        Try
            response_API = client_API.Execute(request_API)
            Select Case response_API.StatusCode
                Case System.Net.HttpStatusCode.OK, System.Net.HttpStatusCode.Created
                    Dim jsonResponse = JObject.Parse(response_API.Content)
                    ' Val reads the leading number of the id text, so an id of 42 gives Me.id = 42
                    ' and the result "ID42". Text with no leading digits gives 0.
                    Me.id = CInt(Val(jsonResponse.GetValue("id").ToString()))
                    result = "ID" + jsonResponse.GetValue("id").ToString()
                Case System.Net.HttpStatusCode.BadRequest
                    Ecriture_Log(Me.GetType().Name + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, response_API.Content.ToString())
                    result = "Erreur de requête"
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(Me.GetType().Name + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, response_API.Content.ToString())
                    result = "Accès non autorisé"
                ' Other statuses are returned without being logged.
                Case Else
                    result = response_API.StatusCode.ToString()
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + Me.GetType().Name + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + Me.GetType().Name + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString + " " + Me.GetType().Name + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Updates the record whose id is in Me.id. A status other than 200 is logged and raised as
    ''' ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()

        ' Me.id must already hold the target id, taken from Post_GLPI or the Id constructor. With
        ' the default 0 the URL ends in /ruleaction/0. Unlike Post_GLPI, this always uses the
        ' shared session token.
        Dim client_API = New RestClient(GLPI_API_URL + "/ruleaction/" + Me.id.ToString())
        Dim request_API = New RestRequest(Method.PUT)
        Dim response_API As IRestResponse = Nothing

        request_API.AddHeader("Accept", "application/json")
        request_API.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request_API.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim GLPI_Input = New GLPI_Input()
        GLPI_Input.input = Me

        Dim SerializerSettings = New JsonSerializerSettings
        SerializerSettings.NullValueHandling = NullValueHandling.Ignore
        ' These are the same settings as Post_GLPI, so only non-default fields are sent and a
        ' field cannot be reset to 0 or Nothing this way. A non-zero id also goes into the body.
        SerializerSettings.DefaultValueHandling = DefaultValueHandling.Ignore

        request_API.AddJsonBody(JsonConvert.SerializeObject(GLPI_Input, Formatting.Indented, SerializerSettings))


        Try
            response_API = client_API.Execute(request_API)
            Select Case response_API.StatusCode
                Case System.Net.HttpStatusCode.OK
                ' A 200 reply needs no handling, and the object is not refreshed from the
                ' response.
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response_API.Content.ToString())
                    ' This throw is caught by the Catch just below, which wraps the status name
                    ' into the ArgumentException.
                    Throw New Exception(response_API.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Fills id, rules_id, action_type, field and value from a GET of /ruleaction/Id, and links is
    ''' not copied. A non-200 reply is only logged and every field keeps its default, so Me.id
    ''' staying 0 shows the load failed.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)

        Dim client = New RestClient(GLPI_API_URL + "/ruleaction/" & Id)
        Dim request = New RestRequest(Method.GET)
        Dim response As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.OK
                    ' The late-bound Object needs Option Strict off, and each json member is
                    ' resolved at run time.
                    Dim json As Object = JsonConvert.DeserializeObject(Of GLPI_RuleAction)(response.Content.ToString())
                    Me.id = json.id
                    Me.rules_id = json.rules_id
                    Me.action_type = json.action_type
                    Me.field = json.field
                    Me.value = json.value
                Case System.Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' Only exceptions from Execute or deserialization reach this point. The exception
            ' detail is appended only when DEBUG_Appli is set.
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub

End Class

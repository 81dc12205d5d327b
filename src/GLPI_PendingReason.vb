' Maps one GLPI pending-reason record to the REST API with RestSharp: Post_GLPI creates it,
' Put_GLPI updates it and the Integer constructor loads it. Each call builds its own client from
' GLPI_API_URL, sends the app token as a header and the session token as a query parameter, so
' both globals must be set and a session already open. Post writes the new id back into the
' object, and Put builds its URL from that id. Failures are logged through Ecriture_Log, and
' exceptions leave as ArgumentException.
Imports System.Net
Imports Newtonsoft
Imports Newtonsoft.Json
Imports RestSharp

''' <summary>
''' Property names double as the JSON keys, since no attributes or naming settings are used, so
''' renaming a property changes the field sent and read.
''' </summary>
Public Class GLPI_PendingReason

    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property name As String
    Public Property followup_frequency As Integer
    Public Property followups_before_resolution As Integer
    Public Property itilfollowuptemplates_id As Integer
    Public Property solutiontemplates_id As Integer
    Public Property comment As String
    Public Property links As Link()

    ''' <summary>
    ''' On 201 Created a body {"id": 42} sets id to 42 and returns "ID42". On 400 or 401 the body is
    ''' logged and a French message is returned. Any other status returns its name, such as
    ''' "NotFound", so callers must test the "ID" prefix rather than rely on an exception.
    ''' </summary>
    Public Function Post_GLPI() As String
        'Déclaration des Rest
        Dim CLIENT_REST As New RestClient(GLPI_API_URL + "/PendingReason")
        Dim REQUETE_REST As New RestRequest(Method.POST)
        Dim REPONSE_REST As IRestResponse = Nothing

        REQUETE_REST.AddHeader("Accept", "application/json")
        REQUETE_REST.AddHeader("app-token", GLPI_API_APP_TOKEN)
        REQUETE_REST.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' Serializing the wrapper puts these fields under its input property instead of at the top
        ' level.
        Dim _input As New GLPI_Input
        _input.input = Me

        'the JSON serializer will include null values in the serialized JSON, except if the Newtonsoft.Json.JsonSerializerSettings is set differently
        Dim JsonSetting As New Newtonsoft.Json.JsonSerializerSettings
        JsonSetting.NullValueHandling = NullValueHandling.Ignore
        ' With Ignore, every Integer still 0 and every String still Nothing is left out, so id 0
        ' is never sent and a field set to 0 cannot be sent either.
        JsonSetting.DefaultValueHandling = DefaultValueHandling.Ignore
        REQUETE_REST.AddJsonBody(JsonConvert.SerializeObject(_input, Formatting.Indented, JsonSetting))

        'Execute la requete REST
        Try
            REPONSE_REST = CLIENT_REST.Execute(REQUETE_REST)
            Select Case REPONSE_REST.StatusCode
                Case HttpStatusCode.Created
                    Dim JO As Linq.JObject = Linq.JObject.Parse(REPONSE_REST.Content)
                    ' Val gives 0 for text that does not start with a number. If the body has no
                    ' id key, GetValue returns Nothing and ToString throws, which lands in the
                    ' Catch below.
                    Me.id = Val(JO.GetValue("id").ToString)
                    Return "ID" + JO.GetValue("id").ToString
                Case HttpStatusCode.BadRequest 'Erreur 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, REPONSE_REST.Content.ToString)
                    Return "Erreur de requête"
                Case HttpStatusCode.Unauthorized 'Erreur 401
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, REPONSE_REST.Content.ToString)
                    Return "Accès non autorisé"
                ' Not logged. When RestSharp reports status 0 for a transport failure, the caller
                ' gets "0".
                Case Else
                    Return REPONSE_REST.StatusCode.ToString()
            End Select
        Catch ex As Exception
            ' Only exceptions reach here, such as a parse failure on a 201 body. The logged id is
            ' whatever id holds, which is 0 on a fresh object.
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' The inner message is appended only when DEBUG_Appli is on. Otherwise the caller sees
            ' just the class, method and id.
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' Updates the record at /PendingReason/{id}. A non-200 reply is logged and raised as
    ''' ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()
        'Déclaration des Rest
        Dim CLIENT_REST As New RestClient(GLPI_API_URL + "/PendingReason" + "/" + id.ToString)
        Dim REQUETE_REST As New RestRequest(Method.PUT)
        Dim REPONSE_REST As IRestResponse = Nothing

        REQUETE_REST.AddHeader("Accept", "application/json")
        REQUETE_REST.AddHeader("app-token", GLPI_API_APP_TOKEN)
        REQUETE_REST.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim _input As New GLPI_Input
        _input.input = Me

        'the JSON serializer will include null values in the serialized JSON, except if the Newtonsoft.Json.JsonSerializerSettings is set differently
        Dim JsonSetting As New Newtonsoft.Json.JsonSerializerSettings
        JsonSetting.NullValueHandling = NullValueHandling.Ignore
        JsonSetting.DefaultValueHandling = DefaultValueHandling.Ignore
        REQUETE_REST.AddJsonBody(JsonConvert.SerializeObject(_input, Formatting.Indented, JsonSetting))

        'Execute la requete REST
        Try
            REPONSE_REST = CLIENT_REST.Execute(REQUETE_REST)
            ' Only 200 OK counts as success, and its empty branch simply leaves the Try.
            Select Case REPONSE_REST.StatusCode
                Case HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, REPONSE_REST.Content.ToString)
                    ' Caught just below and rewrapped, so a 404 reaches the caller as
                    ' ArgumentException whose text ends in ": NotFound" only with DEBUG_Appli on.
                    Throw New Exception(REPONSE_REST.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' JsonConvert uses this parameterless constructor when deserializing, so a load does not
    ''' recurse into the Integer constructor and issue another GET.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' On any non-200 status the body is only logged, so the instance keeps its defaults and id
    ''' stays 0, the only sign of failure the caller gets.
    ''' </summary>
    Public Sub New(IdRecherche As Integer)
        'Déclaration des Rest
        Dim Client_Rest As New RestClient(GLPI_API_URL + "/PendingReason" + "/" & IdRecherche)
        Dim Requete_Rest As New RestRequest(Method.GET)

        Requete_Rest.AddHeader("Accept", "application/json")
        Requete_Rest.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete_Rest.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing

        'Execute la requete REST et récupération de la réponse 
        Try
            response = Client_Rest.Execute(Requete_Rest)
            Select Case response.StatusCode
                Case HttpStatusCode.OK

                    ' The result is held as Object, so the reads below are late-bound and resolved
                    ' at runtime.
                    Dim ResultGLPI As Object = JsonConvert.DeserializeObject(Of GLPI_PendingReason)(response.Content.ToString)

                    ' is_recursive and links are not copied, so they keep their defaults after a
                    ' load.
                    Me.id = ResultGLPI.id
                    Me.name = ResultGLPI.name
                    Me.entities_id = ResultGLPI.entities_id
                    Me.followup_frequency = ResultGLPI.followup_frequency
                    Me.followups_before_resolution = ResultGLPI.followups_before_resolution
                    Me.itilfollowuptemplates_id = ResultGLPI.itilfollowuptemplates_id
                    Me.solutiontemplates_id = ResultGLPI.solutiontemplates_id
                    Me.comment = ResultGLPI.comment
                Case HttpStatusCode.BadRequest 'Erreur 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case HttpStatusCode.Unauthorized 'Erreur 401
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & IdRecherche)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & IdRecherche & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

' Mirrors one criterion of a GLPI rule and reads, creates and updates it through the /rulecriteria
' endpoint, with the same request pattern as GLPI_Rule. Each call builds its own RestSharp client
' from the shared Variable_GLPI settings. Post_GLPI stores the server's id in the object so that
' Put_GLPI can address the criterion afterwards. rules_id ties the criterion to its parent rule.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_RuleCriteria
    Public Property id As Integer
    ''' <summary>
    ''' Id of the parent rule, such as a GLPI_Rule.id set by its Post_GLPI. At 0 it is absent from
    ''' request bodies.
    ''' </summary>
    Public Property rules_id As Integer
    Public Property criteria As String
    ''' <summary>
    ''' Nullable, so Nothing is the value the serializer leaves out. Unlike the Integer fields, a 0
    ''' here (the "is" comparison) is sent.
    ''' </summary>
    Public Property condition As Integer?
    Public Property pattern As String
    ''' <summary>
    ''' Not copied by New(Identifiant), so it stays Nothing after a fetch and is omitted from later
    ''' bodies.
    ''' </summary>
    Public Property links As Link()

    ''' <summary>
    ''' Creates the criterion and returns a status string rather than raising: "ID" plus the new id
    ''' on 200 or 201, a French message on 400 or 401, otherwise the status name. Only an exception
    ''' while sending or reading the reply becomes ArgumentException.
    ''' </summary>
    Public Function Post_GLPI(Optional session_token As String = "") As String
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL + "/rulecriteria")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)

        'Utilise le token de session global s'il n'est pas spécifique
        If session_token = "" Then
            request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        Else
            ' Lets a caller use a session other than the global one. A token of Nothing counts as
            ' empty too.
            request.AddQueryParameter("session_token", session_token)
        End If

        'Ajoute l'input
        Dim input As New GLPI_Input
        ' The criterion is sent nested in a GLPI_Input wrapper, not as the top-level object.
        input.input = Me
        Dim jsonserializers As New JsonSerializerSettings
        jsonserializers.NullValueHandling = NullValueHandling.Ignore
        ' Nothing values and Integer zeros are dropped, so id or rules_id at 0 are absent from
        ' the body. condition is nullable, so its 0 is sent.
        jsonserializers.DefaultValueHandling = DefaultValueHandling.Ignore
        request.AddJsonBody(JsonConvert.SerializeObject(input, Formatting.Indented, jsonserializers))

        Try
            'Exécute la requête
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.Created 'Code 200 et 201
                    Dim responseobject As JObject = JObject.Parse(response.Content)
                    ' Storing the returned id is what lets Put_GLPI target the new criterion. A
                    ' reply without an id key raises here and goes to the Catch.
                    id = Val(responseobject.GetValue("id").ToString())
                    'gestion du debogage
                    Return "ID" + responseobject.GetValue("id").ToString()

                Case HttpStatusCode.BadRequest
                    'Code 400
                    Ecriture_Log(Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, response.Content.ToString)
                    ' Statuses 400 and 401 are logged and returned as text, never raised.
                    Return "Erreur de requête"

                Case HttpStatusCode.Unauthorized
                    'Code 401
                    Ecriture_Log(Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, response.Content.ToString)
                    Return "Accès non autorisé"

                Case Else
                    ' Other statuses are neither logged nor raised, and the caller gets only the
                    ' name, such as "Forbidden".
                    Return response.StatusCode.ToString()
            End Select
        Catch ex As Exception
            'gestion du debogage
            Ecriture_Log(Me.ToString() + " " + Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString() + " " + Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message)
            ' The inner exception text is added only when DEBUG_Appli is on, and the original
            ' exception is not kept as an inner exception.
            Throw New ArgumentException(Me.ToString() + " " + Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " - " + "Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' Updates the criterion at the current id, which must already be set. It always uses the
    ''' global session token. Non-200 statuses are logged and raised as ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()
        ' id goes into the path as it is, so an unset id sends /rulecriteria/0.
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL + "/rulecriteria/" + id.ToString)
        Dim request As New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)

        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        'Ajoute l'input
        Dim input As New GLPI_Input
        input.input = Me
        Dim jsonserializers As New JsonSerializerSettings
        jsonserializers.NullValueHandling = NullValueHandling.Ignore
        ' Integer zeros are dropped here too, so an update cannot set rules_id to 0. condition is
        ' nullable, so its 0 is sent.
        jsonserializers.DefaultValueHandling = DefaultValueHandling.Ignore
        request.AddJsonBody(JsonConvert.SerializeObject(input, Formatting.Indented, jsonserializers))

        Try
            'Exécute la requête
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.OK 'Code 200

                Case Else
                    'gestion du debogage
                    Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod().Name, response.Content.ToString)
                    ' Raised only so the Catch logs it and rewraps it as ArgumentException, with
                    ' the status name as its message.
                    Throw New Exception(response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            'gestion du debogage
            Ecriture_Log(Me.ToString() + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString() + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " - " + "Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Empty record to fill in before Post_GLPI. It is also the constructor Json.NET uses in
    ''' New(Identifiant), so deserialization sends no request.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Fetches the criterion by id. On 200 its fields are copied in. Any other status is only
    ''' logged, and the object stays empty with id 0, so that failure is not raised.
    ''' </summary>
    Public Sub New(Identifiant As Integer)
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL + "/rulecriteria/" & Identifiant)
        Dim request As New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)

        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        Dim response As IRestResponse = Nothing
        Try
            'Exécute la requête
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.OK 'Code 200
                    ' A separate instance is deserialized and then copied field by field, because
                    ' a constructor cannot replace Me.
                    Dim responseobject = JsonConvert.DeserializeObject(Of GLPI_RuleCriteria)(response.Content.ToString)
                    Me.id = responseobject.id
                    Me.rules_id = responseobject.rules_id
                    Me.criteria = responseobject.criteria
                    Me.condition = responseobject.condition
                    Me.pattern = responseobject.pattern
                Case HttpStatusCode.BadRequest 'Code 400
                    Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod().Name, response.Content.ToString)
                Case HttpStatusCode.Unauthorized 'Code 401
                    Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod().Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod().Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            'gestion du debogage
            Ecriture_Log(Me.ToString() + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, "Erreur ID" & Identifiant)
            ' Identifiant is logged rather than id, which may still be 0 at this point.
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString() + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " - " + "Erreur ID" & Identifiant & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub
End Class

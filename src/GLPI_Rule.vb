' Mirrors one rule record of the GLPI REST API and reads, creates, updates and deletes it through
' the /rule endpoint with RestSharp. Each call builds its own client from the shared Variable_GLPI
' URL and app token and sends a session token as a query parameter. New(Identifiant) loads a
' record, and Post_GLPI stores a new one and writes the returned id back into the object. Put_GLPI
' and Delete_GLPI then address the record by that id. Post_GLPI reports every HTTP status as a
' returned string, while Put_GLPI and Delete_GLPI raise ArgumentException on any non-200 status.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

''' <summary>
''' Property names are written as the record's JSON keys, so Json.NET maps them both when building
''' request bodies and when reading a fetched record in New(Identifiant).
''' </summary>
Public Class GLPI_Rule
    ''' <summary>
    ''' Stays 0 until New(Identifiant) or Post_GLPI sets it. Put_GLPI and Delete_GLPI put it in the
    ''' URL, and at 0 it is left out of request bodies.
    ''' </summary>
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property sub_type As String
    Public Property ranking As Integer
    Public Property name As String
    Public Property description As String
    Public Property [match] As String
    ''' <summary>
    ''' Nullable, so Nothing is the value the serializer leaves out. Unlike the Integer fields, a 0
    ''' here is sent: a rule can be deactivated.
    ''' </summary>
    Public Property is_active As Integer?
    Public Property comment As String
    Public Property date_mod As String
    Public Property is_recursive As Integer
    Public Property uuid As String
    ''' <summary>
    ''' Nullable like is_active, so a condition of 0 is sent.
    ''' </summary>
    Public Property condition As Integer?
    Public Property date_creation As String
    ''' <summary>
    ''' New(Identifiant) does not copy this, date_mod, uuid or date_creation, so after a fetch they
    ''' stay Nothing and are left out of later bodies.
    ''' </summary>
    Public Property links As Link()

    ''' <summary>
    ''' Creates the rule and returns a status string: "ID" plus the new id on 200 or 201, a French
    ''' message on 400 or 401, otherwise the status name, such as "NotFound" for 404. Only an
    ''' exception while sending or reading the reply is raised, as ArgumentException. For example, a
    ''' reply of {"id": 42} sets id to 42 and returns "ID42".
    ''' </summary>
    Public Function Post_GLPI(Optional session_token As String = "") As String
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL + "/rule")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)

        'Utilise le token de session global s'il n'est pas spécifique
        If session_token = "" Then
            ' In Visual Basic a token of Nothing also compares equal to "", so it falls back to
            ' the global token as well.
            request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        Else
            request.AddQueryParameter("session_token", session_token)
        End If

        'Ajoute l'input
        Dim input As New GLPI_Input
        ' The record is sent nested in a GLPI_Input wrapper rather than as the top-level object.
        input.input = Me
        Dim jsonserializers As New JsonSerializerSettings
        jsonserializers.NullValueHandling = NullValueHandling.Ignore
        ' Fields at their default value are left out: every Integer at 0 (id, ranking, and so
        ' on) and every Nothing. is_active and condition are nullable, so their 0 is sent.
        jsonserializers.DefaultValueHandling = DefaultValueHandling.Ignore
        request.AddJsonBody(JsonConvert.SerializeObject(input, Formatting.Indented, jsonserializers))

        Try
            'Exécute la requête
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.Created 'Code 200 et 201
                    Dim responseobject As JObject = JObject.Parse(response.Content)
                    ' Val reads the leading number of the id text, so "42" gives 42. If the reply
                    ' has no id key, GetValue returns Nothing and the ToString call raises, which
                    ' ends in the Catch below.
                    id = Val(responseobject.GetValue("id").ToString())

                    'gestion du debogage
                    Return "ID" + responseobject.GetValue("id").ToString()

                Case HttpStatusCode.BadRequest 'Code 400
                    ' Statuses 400 and 401 are logged with the response body and returned as text,
                    ' not raised, so callers must check the returned string.
                    Ecriture_Log(Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, response.Content.ToString)

                    'gestion du debogage
                    Return "Erreur de requête"

                Case HttpStatusCode.Unauthorized 'Code 401
                    Ecriture_Log(Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, response.Content.ToString)

                    'gestion du debogage
                    Return "Accès non autorisé"

                Case Else
                    'gestion du debogage
                    Return response.StatusCode.ToString()
            End Select
        Catch ex As Exception
            'gestion du debogage
            Ecriture_Log(Me.ToString() + " " + Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, "Erreur ID" & id)
            ' The underlying message is logged, and added to the raised message, only when the
            ' DEBUG_Appli setting is on.
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString() + " " + Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message)
            ' id here is its value at the failure, so it reads 0 for a record that had none before
            ' the call. The original exception is not attached as an inner exception.
            Throw New ArgumentException(Me.ToString() + " " + Me.GetType.Name + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " - " + "Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' Updates the record at the current id, so id must already come from Post_GLPI or
    ''' New(Identifiant). It always uses the global session token. Only 200 counts as success; other
    ''' statuses are logged and raised as ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()
        ' id is put into the path as it is, so an unset id addresses /rule/0.
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL + "/rule/" + id.ToString)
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
        ' As in Post_GLPI, Integer properties at 0 are dropped, so this update cannot send 0 for
        ' ranking, entities_id or is_recursive. Only is_active and condition can carry a 0.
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
                    ' Thrown only so the Catch below logs it and rewraps it as ArgumentException.
                    ' Its message is the status name, such as "NotFound".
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
    ''' Deletes the record at the current id. Non-200 statuses are logged and raised as
    ''' ArgumentException.
    ''' </summary>
    Public Sub Delete_GLPI()
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL + "/rule/" + id.ToString)
        ' No body is sent, so the record is chosen by id alone.
        Dim request As New RestRequest(Method.DELETE)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)

        ' Delete sends only the global session token.
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        Try
            'Exécute la requête
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.OK 'Code 200
                Case Else
                    'gestion du debogage
                    Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod().Name, response.Content.ToString)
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
    ''' Builds an empty record to fill in before Post_GLPI. Json.NET also uses this parameterless
    ''' constructor when deserializing, so that step sends no request of its own.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads the rule by id over GET. On 200 the listed fields are copied in. On any other status
    ''' the body is only logged and the object keeps its defaults, so id stays 0. Only an exception
    ''' while sending or deserializing raises ArgumentException.
    ''' </summary>
    Public Sub New(Identifiant As Integer)
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL + "/rule/" & Identifiant)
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
                    ' A second instance is deserialized and then copied field by field, because a
                    ' constructor cannot replace Me.
                    Dim responseobject = JsonConvert.DeserializeObject(Of GLPI_Rule)(response.Content.ToString)
                    Me.id = responseobject.id
                    Me.entities_id = responseobject.entities_id
                    Me.sub_type = responseobject.sub_type
                    Me.ranking = responseobject.ranking
                    Me.name = responseobject.name
                    Me.description = responseobject.description
                    Me.match = responseobject.match
                    Me.is_active = responseobject.is_active
                    Me.comment = responseobject.comment
                    Me.is_recursive = responseobject.is_recursive
                    Me.condition = responseobject.condition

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
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString() + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() + " " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " - " + "Erreur ID" & Identifiant & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try

    End Sub
End Class

' Mirrors a GLPI cluster record and moves it to and from the server over RestSharp, reading the
' URL, app token and session token from the shared Variable_GLPI values on every call. New(Id)
' fetches a record with GET and copies part of it onto the new instance. Post_GLPI creates a
' record and writes the returned id back to Me.id. Put_GLPI sends the current fields to the record
' at Me.id, so it needs an id from one of the other two first. Failures are logged and surface as
' ArgumentException, though Post_GLPI returns HTTP error statuses as strings.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_Cluster

    ''' <summary>
    ''' Server key: it is 0 until New(Id) or Post_GLPI sets it, and Put_GLPI puts it in the URL.
    ''' </summary>
    Public Property id As Integer

    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property name As String
    Public Property uuid As String
    Public Property version As String
    ''' <summary>
    ''' users_id_tech, groups_id_tech and is_deleted: Nullable, so Nothing is the value the
    ''' serializer leaves out. Unlike the Integer fields, a 0 here is sent.
    ''' </summary>
    Public Property users_id_tech As Integer?
    Public Property groups_id_tech As Integer?
    Public Property is_deleted As Integer?
    Public Property states_id As Integer
    Public Property comment As String
    Public Property clustertypes_id As Integer
    Public Property autoupdatesystems_id As Integer
    Public Property date_mod As String
    Public Property date_creation As String
    Public Property links() As Link()

    ''' <summary>
    ''' Creates the record and returns a status string rather than throwing on an HTTP error. On 201
    ''' Created it returns "ID" plus the new id, for example "ID42", and stores 42 in Me.id. 400 and
    ''' 401 log the body and return fixed French messages. Any other status returns its name, such
    ''' as "NotFound", without logging.
    ''' </summary>
    Public Overloads Function Post_GLPI() As String

        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL & "/Cluster")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing

        'add header
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        'Body entete
        Dim inp As New GLPI_Input
        inp.input = Me

        ' Null values and zero integers are left out of the body, so id 0 is never sent on
        ' create. users_id_tech, groups_id_tech and is_deleted are nullable, so their 0 is sent.
        Dim jsetting As New JsonSerializerSettings
        jsetting.NullValueHandling = NullValueHandling.Ignore
        jsetting.DefaultValueHandling = DefaultValueHandling.Ignore

        request.AddJsonBody(JsonConvert.SerializeObject(inp, Formatting.Indented, jsetting))

        Try
            response = client.Execute(request)

            Select Case response.StatusCode
                Case HttpStatusCode.Created
                    Dim joResponse As JObject = JObject.Parse(response.Content)
                    ' Val turns the id text into a number. If the response has no id, GetValue
                    ' returns Nothing and ToString throws, and the Catch turns that into an
                    ' ArgumentException.
                    Me.id = Val(joResponse.GetValue("id").ToString)
                    Return "ID" & joResponse.GetValue("id").ToString
                Case HttpStatusCode.BadRequest 'Erreur dans les paramètres
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Return "Erreur de requête"
                Case HttpStatusCode.Unauthorized 'Accès non autorisé : Session token invalide
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Return "Accès non autorisé"
                Case Else
                    Return response.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' Any exception, a failed JSON parse included, is logged with the current id and
            ' rethrown as ArgumentException. The inner message is added only when DEBUG_Appli is
            ' on.
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' Updates the record at Me.id; an id of 0 still builds a URL ending in /Cluster/0. Zero
    ''' Integer fields are left out of the body, so this call cannot set them to 0; only the three
    ''' nullable fields can carry 0.
    ''' </summary>
    Public Overloads Sub Put_GLPI()
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL & "/Cluster/" & Me.id.ToString)
        Dim request As New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing

        'add header
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        'Body entete
        Dim inp As New GLPI_Input
        inp.input = Me

        Dim jsetting As New JsonSerializerSettings
        jsetting.NullValueHandling = NullValueHandling.Ignore
        jsetting.DefaultValueHandling = DefaultValueHandling.Ignore

        request.AddJsonBody(JsonConvert.SerializeObject(inp, Formatting.Indented, jsetting))

        Try
            response = client.Execute(request)

            Select Case response.StatusCode
                Case HttpStatusCode.OK
                ' Any status but 200 OK logs the body and throws, and the Catch below rewraps it,
                ' so the caller only ever sees ArgumentException.
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Throw New Exception(response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub


    ''' <summary>
    ''' Json.NET uses this public parameterless constructor when deserializing, so the GET in
    ''' New(Id) does not call itself again.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Loads the record with GET /Cluster/{Id}. Other statuses are only logged and do not throw, so
    ''' the caller gets an instance with id 0; check id to tell a miss from a hit.
    ''' </summary>
    Public Sub New(Id As Integer)

        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL & "/Cluster/" & Id)
        Dim request As New RestRequest(Method.GET)
        Dim response As IRestResponse = Nothing

        'add header
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        Try
            response = client.Execute(request)

            Select Case response.StatusCode
                Case HttpStatusCode.OK
                    ' Declared As Object, so the property reads below are late-bound on the
                    ' deserialized GLPI_Cluster.
                    Dim jsonResponse As Object = JsonConvert.DeserializeObject(Of GLPI_Cluster)(response.Content.ToString)
                    ' Only these fields are copied. Every other property keeps its default.
                    Me.id = jsonResponse.id
                    Me.name = jsonResponse.name
                    Me.clustertypes_id = jsonResponse.clustertypes_id
                    Me.comment = jsonResponse.comment
                    Me.entities_id = jsonResponse.entities_id
                    Me.users_id_tech = jsonResponse.users_id_tech
                    Me.groups_id_tech = jsonResponse.groups_id_tech
                    Me.is_deleted = jsonResponse.is_deleted
                Case HttpStatusCode.BadRequest 'Erreur dans les paramètres
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case HttpStatusCode.Unauthorized 'Accès non autorisé : Session token invalide
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

' Reads, creates, updates and purges one enclosure-placement record through the GLPI REST endpoint
' Item_Enclosure, using the shared API URL, app token and session token. The id-taking constructor
' loads a record into the properties. Post_GLPI sends the current properties and stores the id the
' server assigns, and Put_GLPI and Delete_GLPI put that id in their URL, so an object must be
' loaded or posted before it is updated or deleted. Each of the four request methods catches any
' failure, logs it with Ecriture_Log and rethrows it as an ArgumentException.
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_EnclosureItem
    Property id As Integer
    Property enclosures_id As Integer
    Property itemtype As String
    Property items_id As Integer
    Property position As Integer
    ''' <summary>
    ''' Set only by the caller or by deserialization: the loading constructor does not copy it, and
    ''' Post_GLPI and Put_GLPI send it whenever it is not Nothing.
    ''' </summary>
    Property links() As Link()

    ''' <summary>
    ''' Leaves every property at its default so a caller can fill them in before Post_GLPI.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' A non-OK response only logs the body and returns, leaving every property at its default, so
    ''' id stays 0 when nothing was loaded.
    ''' </summary>
    Public Sub New(itemId As Integer)
        Dim client As New RestClient(GLPI_API_URL + "/Item_Enclosure/" & itemId)
        Dim request As New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' The JSON goes into a temporary instance and its fields are copied one by
                    ' one, because a constructor cannot replace Me.
                    Dim N = JsonConvert.DeserializeObject(Of GLPI_EnclosureItem)(response.Content.ToString)
                    id = N.id
                    enclosures_id = N.enclosures_id
                    itemtype = N.itemtype
                    items_id = N.items_id
                    position = N.position
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)

            End Select
        Catch ex As Exception
            ' The logged id is the field, not itemId, so it still holds 0 unless the failure came
            ' after the copy above. DEBUG_Appli decides whether the exception text is logged and
            ' appended to the rethrown message.
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - " + "Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub
    Public Function Post_GLPI() As String
        Dim retour As String
        Dim client As New RestClient(GLPI_API_URL + "/Item_Enclosure")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        '////// renvoi un JSON avec le message d'erreur :{"0":"ERROR_RIGHT_MISSING","1":"Missing rights"}


        Dim InputBody As New GLPI_Input
        ' The object is wrapped in the input property of GLPI_Input, so its properties are sent
        ' nested under that key rather than at the top level of the body.
        InputBody.input = Me
        Dim jsonSettings As New JsonSerializerSettings
        ' Ignoring nulls and defaults drops every property equal to Nothing or 0, so an unset id
        ' is not posted, and neither is a position of 0.
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        jsonSettings.DefaultValueHandling = DefaultValueHandling.Ignore
        request.AddJsonBody(JsonConvert.SerializeObject(InputBody, Formatting.Indented, jsonSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.Created
                    ' GLPI a crée le périphérique avec succès.
                    'retourne {"id":<id>, "message":"élément ajouté avec succès"}  
                    Dim json As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(response.Content)
                    ' For a body such as {"id":42,...} this sets id to 42 and returns "ID42"; Val
                    ' turns the text into a number before it is stored in the Integer field.
                    id = Val(json.GetValue("id").ToString)
                    retour = "ID" + json.GetValue("id").ToString
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    retour = "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    retour = "Accès non autorisé"
                Case Else
                    ' Any other status is returned by name, for example "NotFound", without being
                    ' logged, so a caller can tell success only by the "ID" prefix.
                    retour = response.StatusCode.ToString

            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - " + "Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
        Return retour
    End Function

    Public Sub Put_GLPI()
        ' The URL uses the current id, so it must already hold the server's id from the loading
        ' constructor or from Post_GLPI.
        Dim client As New RestClient(GLPI_API_URL + "/Item_Enclosure/" + id.ToString)
        Dim request As New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim InputBody As New GLPI_Input
        InputBody.input = Me
        Dim jsonSettings As New JsonSerializerSettings
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        ' These are the same serializer settings as in Post_GLPI: a property at 0 or Nothing is
        ' not sent, so this call cannot set a field back to 0.
        jsonSettings.DefaultValueHandling = DefaultValueHandling.Ignore
        request.AddJsonBody(JsonConvert.SerializeObject(InputBody, Formatting.Indented, jsonSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    ' The handler below catches this exception and rethrows it as an
                    ' ArgumentException; the status name appears in that message only when
                    ' DEBUG_Appli is on.
                    Throw New Exception(response.StatusCode.ToString)

            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - " + "Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub
    Public Sub Delete_GLPI()

        Dim client As New RestClient(GLPI_API_URL + "/Item_Enclosure/" + id.ToString)
        Dim request As New RestRequest(Method.DELETE)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' force_purge asks GLPI to remove the record permanently instead of moving it to the
        ' trash.
        request.AddQueryParameter("force_purge", "true")
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    Throw New Exception(response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - " + "Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub

End Class

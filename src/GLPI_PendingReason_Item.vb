' Maps one GLPI PendingReason_Item record to the REST API with RestSharp. The record holds a
' pendingreasons_id, an itemtype/items_id pair and bump counters. Post_GLPI creates the record and
' stores the returned id in the object, Put_GLPI sends the object to a URL built from that id, and
' the Integer constructor fills a new instance with a GET. Every call needs GLPI_API_URL,
' GLPI_API_APP_TOKEN and a valid GLPI_API_SESSION_TOKEN, and each one logs failures through
' Ecriture_Log before raising ArgumentException for exceptions.
Imports System.Net
Imports Newtonsoft
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_PendingReason_Item
    Public Property id As Integer
    Public Property pendingreasons_id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property followup_frequency As Integer
    Public Property followups_before_resolution As Integer
    Public Property bump_count As Integer
    ''' <summary>
    ''' Kept as the raw JSON string, since nothing here parses it as a date. Nothing is left out
    ''' when sending.
    ''' </summary>
    Public Property last_bump_date As String
    Public Property links As Link()

    ''' <summary>
    ''' 201 sets id and returns "ID" plus the id, for example "ID7". 400 and 401 log the body and
    ''' return a French message. Other statuses return the status name without logging, so check the
    ''' "ID" prefix.
    ''' </summary>
    Public Function Post_GLPI() As String
        'Déclaration des Rest
        Dim CLIENT_REST As New RestClient(GLPI_API_URL + "/PendingReason_Item")
        Dim REQUETE_REST As New RestRequest(Method.POST)
        Dim REPONSE_REST As IRestResponse = Nothing

        REQUETE_REST.AddHeader("Accept", "application/json")
        REQUETE_REST.AddHeader("app-token", GLPI_API_APP_TOKEN)
        REQUETE_REST.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' The fields go out under the wrapper's input property.
        Dim _input As New GLPI_Input
        _input.input = Me

        'the JSON serializer will include null values in the serialized JSON, except if the Newtonsoft.Json.JsonSerializerSettings is set differently
        Dim JsonSetting As New Newtonsoft.Json.JsonSerializerSettings
        JsonSetting.NullValueHandling = NullValueHandling.Ignore
        ' Every 0 and Nothing is dropped, so bump_count = 0 or followup_frequency = 0 is never
        ' sent, and Put cannot reset such a field to 0 through this body.
        JsonSetting.DefaultValueHandling = DefaultValueHandling.Ignore
        REQUETE_REST.AddJsonBody(JsonConvert.SerializeObject(_input, Formatting.Indented, JsonSetting))

        'Execute la requete REST
        Try
            REPONSE_REST = CLIENT_REST.Execute(REQUETE_REST)
            Select Case REPONSE_REST.StatusCode
                Case HttpStatusCode.Created
                    Dim JO As Linq.JObject = Linq.JObject.Parse(REPONSE_REST.Content)
                    ' Val converts the id text, and non-numeric text becomes 0. A missing id key
                    ' makes GetValue return Nothing, and the ToString call then throws into the
                    ' Catch.
                    Me.id = Val(JO.GetValue("id").ToString)
                    Return "ID" + JO.GetValue("id").ToString
                Case HttpStatusCode.BadRequest 'Erreur 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, REPONSE_REST.Content.ToString)
                    Return "Erreur de requête"
                Case HttpStatusCode.Unauthorized 'Erreur 401
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, REPONSE_REST.Content.ToString)
                    Return "Accès non autorisé"
                Case Else
                    Return REPONSE_REST.StatusCode.ToString()
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' Every exception type, including a NullReferenceException from parsing, becomes
            ' ArgumentException. The inner message is added only with DEBUG_Appli.
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' Needs an id from Post_GLPI or from a load; with id 0 the URL ends in "/0". A non-200 reply
    ''' is logged and raised as ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()
        'Déclaration des Rest
        Dim CLIENT_REST As New RestClient(GLPI_API_URL + "/PendingReason_Item" + "/" + id.ToString)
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
            ' Any status other than 200, including 201, is treated as failure.
            Select Case REPONSE_REST.StatusCode
                Case HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, REPONSE_REST.Content.ToString)
                    ' The status name, such as "Unauthorized", becomes the message that the Catch
                    ' below rewraps. It is visible to the caller only with DEBUG_Appli.
                    Throw New Exception(REPONSE_REST.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Gives JsonConvert a parameterless constructor, so deserializing does not run the GET in the
    ''' Integer constructor.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' On 400, 401 or any other non-200 status the GET is only logged, and every field keeps its
    ''' default. An id of 0 therefore tells the caller nothing was loaded.
    ''' </summary>
    Public Sub New(IdRecherche As Integer)
        'Déclaration des Rest
        Dim Client_Rest As New RestClient(GLPI_API_URL + "/PendingReason_Item" + "/" & IdRecherche)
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

                    ' The reads below are late-bound on Object, so each member is looked up at
                    ' runtime on the result.
                    Dim ResultGLPI As Object = JsonConvert.DeserializeObject(Of GLPI_PendingReason_Item)(response.Content.ToString)

                    ' links is not copied and keeps its default.
                    Me.id = ResultGLPI.id
                    Me.pendingreasons_id = ResultGLPI.pendingreasons_id
                    Me.items_id = ResultGLPI.items_id
                    Me.itemtype = ResultGLPI.itemtype
                    Me.followup_frequency = ResultGLPI.followup_frequency
                    Me.followups_before_resolution = ResultGLPI.followups_before_resolution
                    Me.bump_count = ResultGLPI.bump_count
                    Me.last_bump_date = ResultGLPI.last_bump_date
                Case HttpStatusCode.BadRequest 'Erreur 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case HttpStatusCode.Unauthorized 'Erreur 401
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            ' The id in this text is Me.id, which is still 0 unless the copy above ran before the
            ' exception.
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

' Creates, updates and loads a record that links two network ports through the REST API, with
' networkports_id_1 and networkports_id_2 holding the two port ids. Post_GLPI and Put_GLPI
' serialize Me inside a GLPI_Input wrapper, leaving out null and zero-valued fields. Post_GLPI
' sends it to the collection and Put_GLPI sends it to the record at Me.id, while the Id
' constructor reads a record back. Post_GLPI fills Me.id from the 201 answer, which is the value
' Put_GLPI then needs in its URL. Every request carries the app token header and the session token
' query parameter, and exceptions are logged and rethrown as ArgumentException.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_NetworkPort_NetworkPort
    Public Property id As Integer
    Public Property networkports_id_1 As Integer
    Public Property networkports_id_2 As Integer
    ''' <summary>
    ''' Not copied by the Id constructor, and left out of request bodies when it is Nothing.
    ''' </summary>
    Public Property links As Link()
    ''' <summary>
    ''' Reports HTTP outcomes as a string instead of throwing: "ID" plus the new id on 201, a French
    ''' message on 400 or 401, and otherwise the status name, such as "NotFound". Only failures
    ''' during execution or parsing raise an exception.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim Retour As String

        Dim _Client As New RestClient(GLPI_API_URL & "/NetworkPort_NetworkPort")
        Dim _Requete As New RestRequest(Method.POST)
        Dim _Response As IRestResponse = Nothing

        'Header
        _Requete.AddHeader("Accept", "application/json")
        _Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)

        'Query paramater
        _Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Body parameter
        Dim _GLPI_Input As New GLPI_Input
        ' Me is the payload, so whatever fields are set on this instance are what gets posted.
        _GLPI_Input.input = Me
        Dim _setting As New JsonSerializerSettings()
        _setting.NullValueHandling = NullValueHandling.Ignore
        ' Ignoring defaults drops any Integer equal to 0. A new link with id 0, networkports_id_1
        ' = 5 and networkports_id_2 = 9 sends only the two port ids, and a port id left at 0 is
        ' not sent at all.
        _setting.DefaultValueHandling = DefaultValueHandling.Ignore
        _Requete.AddJsonBody(JsonConvert.SerializeObject(_GLPI_Input, Formatting.Indented, _setting))
        Try
            'Execute request
            _Response = _Client.Execute(_Requete)

            'Explore response
            Select Case _Response.StatusCode
                Case HttpStatusCode.Created : 'Code 201 http
                    Dim _Obj As JObject = JObject.Parse(_Response.Content)
                    ' Val parses the id text to a Double that is narrowed to Integer, and the same
                    ' token is reused for the returned string; for example, an id of 42 gives
                    ' Me.id = 42 and "ID42".
                    Me.id = Val(_Obj.GetValue("id").ToString())
                    Retour = "ID" & _Obj.GetValue("id").ToString()
                Case HttpStatusCode.BadRequest : 'Code 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Response.Content.ToString)
                    Retour = "Erreur de requête"
                Case HttpStatusCode.Unauthorized : 'Code 401
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Response.Content.ToString)
                    Retour = "Accès non autorisé"
                ' Any other status is returned by name without being logged.
                Case Else
                    Retour = _Response.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' id here is Me.id, which is 0 unless the 201 branch had already set it.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
        Return Retour
    End Function
    ''' <summary>
    ''' Updates the record at Me.id, so id must be set first. Answers other than 200 are logged
    ''' and raised as ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()
        Dim _Client As New RestClient(GLPI_API_URL & "/NetworkPort_NetworkPort/" & Me.id.ToString)
        Dim _Requete As New RestRequest(Method.PUT)
        Dim _Response As IRestResponse = Nothing

        'Header
        _Requete.AddHeader("Accept", "application/json")
        _Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)

        'Query paramater
        _Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Body parameter
        Dim _GLPI_Input As New GLPI_Input
        ' With a nonzero id, the id is sent in the body as well as in the URL, since only zero
        ' values are dropped.
        _GLPI_Input.input = Me
        Dim _setting As New JsonSerializerSettings()
        _setting.NullValueHandling = NullValueHandling.Ignore
        _setting.DefaultValueHandling = DefaultValueHandling.Ignore
        _Requete.AddJsonBody(JsonConvert.SerializeObject(_GLPI_Input, Formatting.Indented, _setting))
        Try
            'Execute request
            _Response = _Client.Execute(_Requete)

            'Explore response
            Select Case _Response.StatusCode
                ' Nothing to do on success; the instance is not refreshed from the response.
                Case HttpStatusCode.OK : 'Code 200 http

                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Response.Content.ToString)
                    ' Thrown inside the Try, so the Catch below logs it a second time and wraps
                    ' it. The status name survives in the ArgumentException message only when
                    ' DEBUG_Appli is on.
                    Throw New Exception(_Response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Needed by JsonConvert to build instances, and by callers that set the port ids before
    ''' calling Post_GLPI.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Reads /NetworkPort_NetworkPort/{Id} and copies id and both port ids. A 400 or 401 answer is
    ''' only logged, and any other non-200 status leaves the fields at 0.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)


        'Client http
        Dim _Client As New RestClient(GLPI_API_URL & "/NetworkPort_NetworkPort/" & Id)

        'Requete http
        Dim _Requete As New RestRequest(Method.GET)

        'Header
        _Requete.AddHeader("Accept", "application/json")
        _Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)

        'Query paramater
        _Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim _Response As IRestResponse = Nothing

        Try
            'Execute request
            _Response = _Client.Execute(_Requete)

            'Explore response
            Select Case _Response.StatusCode

                Case HttpStatusCode.OK : 'Code 200 http
                    ' Late-bound through Object, so the three reads below are resolved at runtime.
                    Dim _Obj As Object = JsonConvert.DeserializeObject(Of GLPI_NetworkPort_NetworkPort)(_Response.Content.ToString)
                    Me.id = _Obj.id
                    Me.networkports_id_1 = _Obj.networkports_id_1
                    Me.networkports_id_2 = _Obj.networkports_id_2

                Case HttpStatusCode.BadRequest : 'Code 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Response.Content.ToString)

                Case HttpStatusCode.Unauthorized : 'Code 401
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Response.Content.ToString)

            End Select
        Catch ex As Exception
            ' Unlike the other handlers in this file, this one logs the Id argument, so the
            ' requested id appears even when nothing was loaded.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub

End Class

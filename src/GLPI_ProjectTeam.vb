' Creates and updates project team members through the GLPI REST API's ProjectTeam endpoint.
' Post_GLPI and Put_GLPI build the same authenticated request and serialize this instance inside a
' GLPI_Input, leaving out nulls and default values. They differ in method, URL and result
' handling. Post_GLPI stores the id the server assigns, and Put_GLPI targets the record with that
' id, so a create, or a caller setting id, must come before an update.
Imports System.Net
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_ProjectTeam
    Public Property id As Integer
    Public Property projects_id As Integer
    Public Property itemtype As String
    Public Property items_id As Integer
    Public Property links As Link()
    ''' <summary>
    ''' Reports its outcome as a string rather than by throwing for HTTP errors. "ID" plus the id
    ''' means the record was created, and other values are an error message or a status name.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim client As New RestClient(GLPI_API_URL & "/ProjectTeam")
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
        ' Because zero values are dropped, a team member with items_id 0 is posted without that
        ' field at all.
        SerializerSettings.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(Myinput, Newtonsoft.Json.Formatting.Indented, SerializerSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.Created
                    Dim ReponseJson = JObject.Parse(response.Content)
                    ' After this assignment, the same instance can be passed straight to Put_GLPI.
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
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Function
    Public Sub Put_GLPI()
        ' The record is addressed by id in the path. With id 5 the URL ends in "/ProjectTeam/5",
        ' and with id 0 it ends in "/ProjectTeam/0".
        Dim client As New RestClient(GLPI_API_URL & "/ProjectTeam" & "/" & id.ToString)
        Dim request As RestRequest
        Dim response As IRestResponse = Nothing
        request = New RestRequest(Method.PUT)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim Myinput As New GLPI_Input
        Myinput.input = Me
        Dim SerializerSettings = New Newtonsoft.Json.JsonSerializerSettings
        SerializerSettings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        SerializerSettings.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        ' A non-zero id is serialized into the body as well as the URL, since only default values
        ' are skipped.
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(Myinput, Newtonsoft.Json.Formatting.Indented, SerializerSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                ' Only HTTP 200 counts as success, so any other code, even a 2xx one, is treated
                ' as a failure.
                Case HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    ' This throw is caught by the Catch below, so a failed update reaches the
                    ' caller as an ArgumentException. The status name only appears in its message
                    ' when DEBUG_Appli is set.
                    Throw New Exception(response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            ' The log entry names the type, the method and the record id, so a failed update can
            ' be traced to the row it targeted.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub
End Class

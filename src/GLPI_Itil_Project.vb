' Posts this object to the GLPI REST API's Itil_Project endpoint to link an ITIL item (itemtype
' plus items_id) to a project. Post_GLPI wraps the instance in a GLPI_Input and serializes it to
' JSON. It authenticates with the app token header and the session token query parameter, which
' come from shared values that must be set before the call. On success it writes the id the server
' returns back into this object.
Imports System.Net
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_Itil_Project
    Public Property id As Integer
    Public Property itemtype As String
    Public Property items_id As Integer
    Public Property projects_id As Integer
    Public Property links As Link()
    ''' <summary>
    ''' Returns "ID" plus the new id on HTTP 201 (id 42 gives "ID42"). It returns a fixed French
    ''' message for 400 or 401, and the bare status name for any other code. Callers must test for
    ''' the "ID" prefix, because only exceptions thrown inside the Try are rethrown.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim client As New RestClient(GLPI_API_URL & "/Itil_Project")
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
        ' Ignoring nulls and defaults keeps unset fields out of the body. A new object with id 0
        ' and links Nothing sends neither, so the server picks the id.
        SerializerSettings.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(Myinput, Newtonsoft.Json.Formatting.Indented, SerializerSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.Created
                    Dim ReponseJson = JObject.Parse(response.Content)
                    ' If the response has no "id" property, GetValue returns Nothing and ToString
                    ' throws, which the Catch turns into an ArgumentException.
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
            ' Serialization above the Try is not covered by this handler. The exception message
            ' carries ex.Message only when DEBUG_Appli is on.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Function
End Class

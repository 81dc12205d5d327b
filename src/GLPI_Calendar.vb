' Loads one calendar record by id from the REST API at GLPI_API_URL, sending the app token as a
' header and the session token as a query parameter. The parameterless constructor leaves an empty
' object, and the Id constructor fills it from the GET reply.
Imports RestSharp
Imports Newtonsoft.Json
Public Class GLPI_Calendar
    Public Property id As Integer
    Public Property name As String
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property comment As String
    Public Property date_mod As String
    Public Property cache_duration As String
    Public Property date_creation As String
    Public Property links As Link()

    Public Sub New()
    End Sub

    Public Sub New(ByVal Id As Integer)

        Dim client = New RestClient(GLPI_API_URL + "/calendar/" & Id)
        Dim request = New RestRequest(RestSharp.Method.GET)
        Dim response As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.OK
                    ' The late-bound Object needs Option Strict off. Only id, entities_id,
                    ' is_recursive, name and comment are copied, so date_mod, cache_duration,
                    ' date_creation and links keep their defaults.
                    Dim json As Object = JsonConvert.DeserializeObject(Of GLPI_Calendar)(response.Content.ToString())
                    Me.id = json.id
                    Me.entities_id = json.entities_id
                    Me.is_recursive = json.is_recursive
                    Me.name = json.name
                    Me.comment = json.comment
                ' A status other than 200 is only logged, not raised, so the caller gets back an
                ' object whose id is still 0.
                Case System.Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' A network or parse failure becomes an ArgumentException naming the requested Id, and
            ' the inner message is appended only when DEBUG_Appli is set.
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try

    End Sub

End Class

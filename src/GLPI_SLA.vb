' Models a GLPI SLA record and loads one from the REST API. The parameterless constructor serves
' JSON deserialization. The Id constructor GETs /sla/{Id}, deserializes the reply into a temporary
' instance and copies its fields into itself. Failed statuses are only logged, which leaves the
' object at its defaults, and exceptions are logged and then rethrown as ArgumentException.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_SLA
    Property id As Integer
    Property name As String
    Property entities_id As Integer
    Property is_recursive As Integer
    Property type As Integer
    Property comment As String
    Property number_time As Integer
    Property calendars_id As Integer
    Property date_mod As String
    Property definition_time As String
    Property end_of_working_day As Integer
    Property date_creation As String
    Property slms_id As Integer
    Property links() As Link()

    ''' <summary>
    ''' JsonConvert needs this constructor to build the temporary instance without calling the
    ''' fetching constructor, which would send another request.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(Id As Integer)
        Dim client As New RestSharp.RestClient(GLPI_API_URL & "/sla/" & Id)
        Dim request As New RestSharp.RestRequest(Method:=RestSharp.Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing

        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' tmp_SLA is declared As Object, so the member reads below are late-bound.
                    ' date_mod, date_creation and links are not copied and stay Nothing.
                    Dim tmp_SLA As Object = JsonConvert.DeserializeObject(Of GLPI_SLA)(response.Content.ToString)

                    Me.id = tmp_SLA.id
                    Me.entities_id = tmp_SLA.entities_id
                    Me.is_recursive = tmp_SLA.is_recursive
                    Me.type = tmp_SLA.type
                    Me.name = tmp_SLA.name
                    Me.comment = tmp_SLA.comment
                    Me.number_time = tmp_SLA.number_time
                    Me.definition_time = tmp_SLA.definition_time
                    Me.calendars_id = tmp_SLA.calendars_id
                    Me.end_of_working_day = tmp_SLA.end_of_working_day
                    Me.slms_id = tmp_SLA.slms_id

                ' Both branches only log the reply body, so the object keeps id 0, and a zero id
                ' is the sign of a failed load.
                Case System.Net.HttpStatusCode.BadRequest, System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur ID" & Me.id)

            If My.Settings.DEBUG_Appli = True Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If

            ' The message includes id, which is usually still 0 here because the field copy only
            ' runs after parsing succeeds.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

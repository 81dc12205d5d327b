' Represents a manufacturer record read from the GLPI REST API, with an empty constructor for
' building one in code and an Id constructor that fetches one. The fetching constructor uses the
' shared GLPI_API_URL, GLPI_API_APP_TOKEN and GLPI_API_SESSION_TOKEN values, so those must be set
' before it runs.
Imports RestSharp
Imports Newtonsoft.Json

Public Class GLPI_Manufacturer
    Property id As Integer
    Property name As String
    Property comment As String
    Property date_mod As String
    Property date_creation As String
    Sub New()

    End Sub

    Sub New(Id As Integer)
        Dim client = New RestClient(GLPI_API_URL & "/Manufacturer/" & Id)
        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing
        ' An Id of 0 sends no request: id stays 0 and name becomes an empty string.
        If Id = 0 Then
            name = ""
        Else
            Try
                response = client.Execute(request)
                Select Case response.StatusCode
                    Case Net.HttpStatusCode.OK
                        ' The reply is deserialized into a second instance and only id, name and
                        ' comment are copied across, so date_mod and date_creation stay Nothing.
                        Dim GLPI_Manufacturer_JSON As Object = JsonConvert.DeserializeObject(Of GLPI_Manufacturer)(response.Content.ToString)
                        Me.id = GLPI_Manufacturer_JSON.id
                        name = GLPI_Manufacturer_JSON.name
                        comment = GLPI_Manufacturer_JSON.comment
                    ' Any non-OK status is only logged, leaving the object with default values
                    ' instead of raising.
                    Case Net.HttpStatusCode.BadRequest
                        Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    Case Net.HttpStatusCode.Unauthorized
                        Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    Case Else
                        Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                End Select

            Catch ex As Exception
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
                If My.Settings.DEBUG_Appli Then
                    Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
                End If
                ' Inside this constructor id resolves to the Id parameter, because Visual Basic
                ' names are case-insensitive and the parameter shadows the property.
                Throw New System.ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
            End Try
        End If

    End Sub
End Class

' Creates a link between a contract and an item on the GLPI REST API. Post_GLPI wraps the object
' in a GLPI_Input under its input property, serializes it to JSON and POSTs it to the
' Contract_Item endpoint with the app and session tokens. On success the server-assigned id is
' written back into the object and returned as text. Other outcomes become status strings, or a
' logged ArgumentException.
Imports RestSharp
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class GLPI_ContractItem

    Property id As Integer
    Property contracts_id As Integer
    Property items_id As Integer
    Property itemtype As String
    Property links() As Link()

    Public Function Post_GLPI() As String
        '   ------------------------------------------------------------------------------------------
        '   Objets : Post_GLPI
        '   Acteur : GLPI
        '   ------------------------------------------------------------------------------------------

        Dim client As New RestSharp.RestClient(GLPI_API_URL & "/Contract_Item")
        Dim request As New RestSharp.RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' The fields must be nested under an input property in the JSON body, and GLPI_Input
        ' provides that wrapper.
        Dim aux As New GLPI_Input
        aux.input = Me

        ' Ignore for both, so null and default fields such as id 0 are not sent
        ' and the server assigns the id.
        request.AddJsonBody(JsonConvert.SerializeObject(aux, Formatting.Indented, New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore, .DefaultValueHandling = DefaultValueHandling.Ignore}))

        '------------------------------------------------
        'Execution de la requete
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.Created
                    Dim tmp_jobj As JObject = JObject.Parse(response.Content)

                    ' Val turns the id text into a number, so a reply of {"id": 17} sets id to 17
                    ' and returns "ID17"; the ID prefix is what marks a successful result.
                    Me.id = Val(tmp_jobj.GetValue("id").ToString)
                    Return "ID" & tmp_jobj.GetValue("id").ToString
                Case System.Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                    Return "Erreur de requête"
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                    Return "Accès non autorisé"
                Case Else
                    ' Any other status, such as NotFound, is returned as its enum name and is not
                    ' logged.
                    Return response.StatusCode.ToString
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur ID" & Me.id)

            If My.Settings.DEBUG_Appli = True Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If

            ' The original exception is replaced. The new message carries id, which is still 0
            ' unless it was set earlier, and includes ex.Message only when DEBUG_Appli is set.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try

    End Function


End Class

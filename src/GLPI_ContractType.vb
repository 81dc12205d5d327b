''' <summary>
''' Holds one GLPI contract type and can load it by id from the GLPI REST API. The id-taking
''' constructor sends a GET with the shared app and session tokens, deserializes the reply into a
''' temporary instance and copies id, name and comment into itself, while the two date fields stay
''' unset.
''' </summary>
Public Class GLPI_ContractType
    Public Property id As Integer
    Public Property name As String
    Public Property comment As String
    Public Property date_mod As String
    Public Property date_creation As String

#Region "Gestion Objet via API"
    ''' <summary>
    ''' Lets Newtonsoft.Json create the temporary instance without calling the loading constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Non-OK replies are only logged, which leaves id at 0 and name and comment at Nothing;
    ''' exceptions during the request or deserialization become ArgumentException.
    ''' </summary>
    Public Sub New(contractType_Id As Integer)
        Dim client As RestSharp.RestClient
        Dim request As RestSharp.RestRequest
        Dim Reponse As RestSharp.IRestResponse = Nothing

        ' This path segment is written ContractType with capitals, unlike the lowercase contract
        ' path in GLPI_Contract.
        Dim url_link As String = GLPI_API_URL & $"/ContractType/" & contractType_Id
        'Construction requete
        client = New RestSharp.RestClient(url_link)
        request = New RestSharp.RestRequest(RestSharp.Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Try
            Reponse = client.Execute(request)
            Select Case Reponse.StatusCode
                Case Net.HttpStatusCode.OK
                    Dim tmp_obj = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_ContractType)(Reponse.Content.ToString)
                    id = tmp_obj.id
                    name = tmp_obj.name
                    comment = tmp_obj.comment
                Case Net.HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log($"{MyClass.ToString} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", $"Erreur ID{id}")
            If My.Settings.DEBUG_Appli Then Ecriture_Log($"{MyClass.ToString} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", ex.Message)
            Throw New ArgumentException($"{MyClass.ToString} {System.Reflection.MethodInfo.GetCurrentMethod.Name} - Erreur ID{id}" & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub
#End Region

End Class

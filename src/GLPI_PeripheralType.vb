' Loads one peripheral type record from the GLPI REST API by its id, copying id, name and comment
' into the new object, while the parameterless constructor leaves everything empty for
' deserialization. Failure statuses are only logged; exceptions during the request or parsing are
' logged and rethrown as ArgumentException.
Imports Newtonsoft.Json
Imports RestSharp
Public Class GLPI_PeripheralType
    Public Property id As Int32
    Public Property name As String
    Public Property comment As String
    Public Property date_mod As String
    Public Property date_creation As String
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Unlike GLPI_PeripheralModel, an Id of 0 gets no special case and is sent to the server as
    ''' is.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)
        Dim CLIENT As New RestClient(GLPI_API_URL + "/PeripheralType/" & Id)
        Dim REQUETE As New RestRequest(Method.GET)
        REQUETE.AddHeader("Accept", "application/json")
        REQUETE.AddHeader("app-token", GLPI_API_APP_TOKEN)
        REQUETE.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim retour As IRestResponse = Nothing
        Try
            retour = CLIENT.Execute(REQUETE)
            Select Case retour.StatusCode
                Case Net.HttpStatusCode.OK
                    'Retour OK

                    Dim OBJET_JSON = JsonConvert.DeserializeObject(Of GLPI_PeripheralType)(retour.Content.ToString)
                    ' date_mod and date_creation are not copied and stay Nothing.
                    Me.id = OBJET_JSON.id
                    Me.name = OBJET_JSON.name
                    Me.comment = OBJET_JSON.comment

                Case Net.HttpStatusCode.BadRequest
                    'Erreur de syntaxe dans la methode
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, retour.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    'Erreur d'authentification
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, retour.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, retour.Content.ToString)
            End Select
        Catch ex As Exception
            ' Me.id is still 0 here unless the copy from the response already ran, so the message
            ' may not show the requested Id.
            Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub
End Class

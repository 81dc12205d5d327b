''' <summary>
''' Maps one network equipment type record of the GLPI REST API. The Id constructor requests that
''' record by GET with the app token header and session token parameter from Variable_GLPI, then
''' copies part of the parsed reply onto itself, and the empty constructor serves Json.NET for that
''' parsing.
''' </summary>
Public Class GLPI_NetworkEquipmentType
    Public Property id As Integer
    Public Property name As String
    Public Property comment As String
    Public Property date_mod As String
    Public Property date_creation As String

    Sub New()

    End Sub
    ''' <summary>
    ''' A request is sent for every Id, 0 included, since no Id is skipped here.
    ''' </summary>
    Sub New(Id As Integer)

        Dim client = New RestSharp.RestClient(Variable_GLPI.GLPI_API_URL + "/NetworkEquipmentType/" & Id)
        Dim request = New RestSharp.RestRequest(Method:=RestSharp.Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        Dim reponse_API As RestSharp.IRestResponse = Nothing
        Try
            reponse_API = client.Execute(request)
            Select Case reponse_API.StatusCode



                Case Net.HttpStatusCode.OK
                    ' Only id, name and comment are copied; date_mod and date_creation stay
                    ' Nothing.
                    Dim myObject = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_NetworkEquipmentType)(reponse_API.Content.ToString)
                    Me.id = myObject.id
                    Me.name = myObject.name
                    Me.comment = myObject.comment

                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_API.content.ToString)

                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_API.content.ToString)

                ' Any non-OK status logs the reply body and leaves the instance unfilled without
                ' raising an error.
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_API.content.ToString)

            End Select


        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli = True Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' Exceptions become ArgumentException, carrying the original message only in debug
            ' mode.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try


    End Sub
End Class

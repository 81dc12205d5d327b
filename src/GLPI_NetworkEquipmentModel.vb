''' <summary>
''' Maps one network equipment model record of the GLPI REST API, with one property per JSON field.
''' The Id constructor fetches that record by GET, authenticating with the app token header and
''' session token parameter from Variable_GLPI, and fills part of itself from the reply. Failed
''' statuses are only logged, while exceptions are logged and rethrown as ArgumentException.
''' </summary>
Public Class GLPI_NetworkEquipmentModel
    Public Property id As Integer
    Public Property name As String
    Public Property comment As String
    Public Property product_number As String
    Public Property weight As Integer
    Public Property required_units As Integer
    Public Property depth As Double
    Public Property power_connections As Integer
    Public Property power_consumption As Integer
    Public Property is_half_rack As Integer
    Public Property picture_front As Object
    Public Property picture_rear As Object
    Public Property date_mod As String
    Public Property date_creation As String

    ''' <summary>
    ''' Json.NET builds deserialized instances through this empty constructor, so the temporary copy
    ''' parsed in the Id constructor sends no request of its own.
    ''' </summary>
    Sub New()

    End Sub
    Sub New(Id As Integer)
        Dim client = New RestSharp.RestClient(Variable_GLPI.GLPI_API_URL + "/NetworkEquipmentModel/" & Id)
        Dim request = New RestSharp.RestRequest(Method:=RestSharp.Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        Dim reponse_API As RestSharp.IRestResponse = Nothing
        ' Id 0 stands for no model: name becomes empty, the other fields keep their defaults, and
        ' no request is sent.
        If Id = 0 Then
            Me.name = ""
            Exit Sub
        End If
        Try
            reponse_API = client.Execute(request)
            Select Case reponse_API.StatusCode

                Case Net.HttpStatusCode.OK

                    ' Only id, name, comment and picture_front are copied from the parsed reply;
                    ' weight, depth, dates and the remaining fields stay at their defaults.
                    Dim myObject = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_NetworkEquipmentModel)(reponse_API.Content.ToString)
                    Me.id = myObject.id
                    Me.name = myObject.name
                    Me.comment = myObject.comment
                    Me.picture_front = myObject.picture_front

                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_API.content.ToString)

                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_API.content.ToString)

                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_API.content.ToString)

            End Select


        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli = True Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' Any failure, network or JSON, reaches the caller as ArgumentException; the
            ' underlying message is appended only when DEBUG_Appli is on.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try


    End Sub
End Class

' Loads one enclosure model from the GLPI REST endpoint EnclosureModel using the shared URL and
' tokens; the id-taking constructor is the only place that sends a request. From the response it
' copies only id, name and comment into this object.
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_EnclosureModel
    Property id As Integer
    Property name As String
    Property comment As String
    Property product_number As String
    Property weight As Integer
    Property required_units As Integer
    Property depth As Integer
    Property power_connections As Integer
    Property power_consumption As Integer
    Property is_half_rack As Integer
    ''' <summary>
    ''' These two are declared without a type, so they hold Object and take whatever value
    ''' deserialization gives them.
    ''' </summary>
    Property picture_front
    Property picture_rear
    Property date_mod As String
    Property date_creation As String

    Public Sub New()

    End Sub
    Public Sub New(itemId As Integer)
        Dim client As New RestClient(GLPI_API_URL + "/EnclosureModel/" & itemId)
        Dim request As New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing
        ' An id of 0 returns before any request is sent: the model keeps id 0 with an empty name
        ' and comment, so a caller can build an unset model without a network call.
        If itemId = 0 Then
            id = 0
            name = ""
            comment = ""

            Return
        End If
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' Only three fields are copied from the deserialized instance; weight, depth
                    ' and the other properties stay at 0 or Nothing on this object.
                    Dim N = JsonConvert.DeserializeObject(Of GLPI_EnclosureModel)(response.Content.ToString)
                    id = N.id
                    name = N.name
                    comment = N.comment
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)

            End Select
        Catch ex As Exception
            ' The logged id is the field, which is still 0 when the request itself failed. The
            ' exception is rethrown as an ArgumentException, and its text is appended only when
            ' DEBUG_Appli is on.
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - " + "Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub


End Class

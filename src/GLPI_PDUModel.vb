' Loads a PDU model record from a REST API, using RestSharp for the call and Newtonsoft.Json to
' parse it. The Id constructor sends a GET to the PDUModel path with the app token in a header and
' the session token as a query parameter. It parses the reply into a temporary instance and copies
' four fields into the current one.
Imports RestSharp
Imports Newtonsoft.Json

Public Class GLPI_PDUModel
    Public Property id As Integer
    Public Property name As String
    Public Property comment As String
    Public Property product_number As String
    Public Property weight As Integer
    Public Property required_units As Integer
    Public Property depth As Double
    Public Property power_connections As Integer
    Public Property max_power As Integer
    Public Property is_half_rack As Integer
    Public Property picture_front As Object
    Public Property picture_rear As Object
    Public Property is_rackable As Integer
    Public Property date_mod As String
    Public Property date_creation As String

    ''' <summary>
    ''' The Id constructor parses the JSON through this empty constructor, so building the temporary
    ''' object sends no further request.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal Id As Integer)
        Dim client As New RestClient(GLPI_API_URL & "/PDUModel/" & Id)
        Dim request As New RestRequest(Method.GET)
        Dim response As IRestResponse = Nothing
        Dim ResultGLPI As Object
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' An Id of 0 sends no request: id, name, comment and picture_front are blanked and all
        ' other fields keep their defaults.
        If Id = 0 Then
            Me.id = 0
            Me.name = ""
            Me.comment = ""
            Me.picture_front = ""
            Exit Sub
        End If
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' ResultGLPI is declared as Object, so the member reads below are late bound,
                    ' and fields such as weight or depth are never copied.
                    ResultGLPI = JsonConvert.DeserializeObject(Of GLPI_PDUModel)(response.Content.ToString)
                    Me.id = ResultGLPI.id
                    Me.name = ResultGLPI.name
                    Me.comment = ResultGLPI.comment
                    Me.picture_front = ResultGLPI.picture_front
                ' Any non-OK status only logs the response body and throws nothing, so the caller
                ' gets an object with default values.
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' Request or parse errors are rethrown as ArgumentException; ex.Message is appended
            ' only when DEBUG_Appli is set.
            Throw New ArgumentException(Me.ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

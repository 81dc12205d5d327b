' Fetches one computer model record by id from a REST API and copies its id, name and comment into
' the new instance. The parameterless constructor leaves every property at its default and is what
' JsonConvert uses when it deserializes the response body. The id constructor builds a GET request
' from the shared API URL and tokens, skips the call for id 0, and maps the HTTP status to either
' a field copy or a log entry. An exception in that path is logged and thrown again as an
' ArgumentException.
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_ComputerModel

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
    Public Property picture_front As String
    Public Property picture_rear As Object
    Public Property date_mod As String
    Public Property date_creation As String

    ''' <summary>
    ''' Constructeur par défaut de l'objet
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Constructeur d'un objet avec un ID connu
    ''' </summary>
    ''' <param name="Id">ID de l'objet à récupéré</param>
    Sub New(ByVal Id As Integer)
        ' VB's + binds tighter than &, so the base URL and path join first and then the id; for id
        ' 12 the URL is the base URL followed by "/ComputerModel/12".
        Dim client As New RestClient(GLPI_API_URL + "/ComputerModel/" & Id)
        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        ' The app token travels as a header, but the session token goes in the query string.
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim reponse_ComputerModel As IRestResponse = Nothing
        ' Id 0 returns before any request is sent and leaves name and comment as empty strings
        ' rather than Nothing.
        If Id = 0 Then
            Me.id = 0
            Me.name = ""
            Me.comment = ""
            Return
        End If
        Try
            reponse_ComputerModel = client.Execute(request)
            Select Case reponse_ComputerModel.StatusCode
                Case HttpStatusCode.OK
                    ' The result is typed Object, so the member reads below are late bound; only
                    ' id, name and comment are copied, and all other deserialized properties are
                    ' dropped.
                    Dim _glpi_ComputerModel As Object = JsonConvert.DeserializeObject(Of GLPI_ComputerModel)(reponse_ComputerModel.Content.ToString)
                    Me.id = _glpi_ComputerModel.id
                    Me.name = _glpi_ComputerModel.name
                    Me.comment = _glpi_ComputerModel.comment
                ' These non-OK statuses are only logged, so the caller gets an object whose
                ' properties are still at their defaults and no exception.
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_ComputerModel.Content.ToString)
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_ComputerModel.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_ComputerModel.Content.ToString)
            End Select

        Catch ex As Exception
            ' Me.id reads the property, not the Id parameter, so it holds the fetched id only if
            ' the OK branch already assigned it; otherwise it is 0.
            Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' The response text or exception message is added to the thrown message only when
            ' DEBUG_Appli is set.
            Throw New ArgumentException(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub

End Class

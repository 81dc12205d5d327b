' Fetches one computer type record by id from a REST API and fills this instance's id, name and
' comment from the JSON reply. The empty constructor is the one JsonConvert uses to build the
' temporary copy read from the response. The id constructor sends the GET request, then either
' copies the fields or logs the response body, depending on the status code. Failures inside the
' request or the copy are logged and thrown again as an ArgumentException.
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_ComputerType

    ''' <summary>
    ''' ID de l'objet
    ''' </summary>
    Public Property id As Integer
    ''' <summary>
    ''' Nom de l'objet
    ''' </summary>
    Public Property name As String
    ''' <summary>
    ''' Commentaire
    ''' </summary>
    Public Property comment As String
    ''' <summary>
    ''' Date de dernière modification
    ''' </summary>
    Public Property date_mod As String
    ''' <summary>
    ''' Date de création
    ''' </summary>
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
        ' VB's + binds tighter than &, so for id 7 the URL is the base URL followed by
        ' "/ComputerType/7".
        Dim client As New RestClient(GLPI_API_URL + "/ComputerType/" & Id)
        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim reponse_ComputerType As IRestResponse = Nothing

        ' Unlike the computer model constructor, there is no early return for id 0, so id 0 sends
        ' a request for "/ComputerType/0".
        Try
            reponse_ComputerType = client.Execute(request)
            Select Case reponse_ComputerType.StatusCode
                Case HttpStatusCode.OK
                    ' Late binding through Object copies only id, name and comment, so date_mod
                    ' and date_creation stay Nothing.
                    Dim _glpi_ComputerType As Object = JsonConvert.DeserializeObject(Of GLPI_ComputerType)(reponse_ComputerType.Content.ToString)
                    Me.id = _glpi_ComputerType.id
                    Me.name = _glpi_ComputerType.name
                    Me.comment = _glpi_ComputerType.comment
                ' Non-OK replies are logged with the method name and leave the object's properties
                ' unset, with no exception raised.
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_ComputerType.Content.ToString)
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_ComputerType.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, reponse_ComputerType.Content.ToString)
            End Select

        Catch ex As Exception
            ' Me.id is the property, still 0 unless the OK branch set it before the failure, not
            ' the requested Id.
            Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If

            ' The exception message is appended only when DEBUG_Appli is on.
            Throw New ArgumentException(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub


End Class

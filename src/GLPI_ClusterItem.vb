' Holds a GLPI Item_Cluster record: a cluster id, an item type and an item id. It loads the record
' by id over RestSharp, with the URL and tokens read from the shared Variable_GLPI values.
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_ClusterItem

    Public Property id As Integer

    Public Property clusters_id As Integer
    Public Property itemtype As String
    Public Property items_id As Integer
    Public Property links() As Link()

    ''' <summary>
    ''' Json.NET uses this parameterless constructor when deserializing, so the GET constructor is
    ''' not entered again.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sends GET /Item_Cluster/{Id}. On 200 OK it copies every field except links. Other statuses
    ''' are only logged and leave id at 0. Exceptions are logged and rethrown as ArgumentException.
    ''' </summary>
    Public Sub New(Id As Integer)

        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL & "/Item_Cluster/" & Id)
        Dim request As New RestRequest(Method.GET)
        Dim response As IRestResponse = Nothing

        'add header
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        Try
            response = client.Execute(request)

            Select Case response.StatusCode
                Case HttpStatusCode.OK
                    Dim jsonResponse As Object = JsonConvert.DeserializeObject(Of GLPI_ClusterItem)(response.Content.ToString)
                    Me.id = jsonResponse.id
                    Me.clusters_id = jsonResponse.clusters_id
                    Me.itemtype = jsonResponse.itemtype
                    Me.items_id = jsonResponse.items_id
                Case HttpStatusCode.BadRequest 'Erreur dans les paramètres
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case HttpStatusCode.Unauthorized 'Accès non autorisé : Session token invalide
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            ' The error text carries Me.id, which is set only once the OK branch has copied it, so
            ' an earlier failure reports 0 rather than the requested Id.
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

' Reads one project type from the GLPI REST API by id, using the URL and tokens from
' Variable_GLPI. The constructor taking an Id copies only id, name and comment from the response,
' while the parameterless one leaves every property at its default.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports RestSharp
Imports Newtonsoft.Json
Imports System.Net
Imports Newtonsoft.Json.Linq

Public Class GLPI_ProjectType
    Public Property id As Integer
    Public Property name As String
    Public Property comment As String
    Public Property date_mod As String
    Public Property date_creation As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' On 200 the body is deserialized into a temporary GLPI_ProjectType and three fields are
    ''' copied; date_mod and date_creation remain Nothing. Other statuses are only logged and leave
    ''' id at 0. Exceptions are logged and rethrown as ArgumentException, with the exception text
    ''' added only when DEBUG_Appli is set.
    ''' </summary>
    Public Sub New(Id As Integer)

        Dim Client = New RestClient(Variable_GLPI.GLPI_API_URL & "/ProjectType/" & Id)
        Dim Requete = New RestRequest(Method.GET)

        'Construction de la requète
        'En tête requete
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        Dim Reponse As IRestResponse = Nothing
        Try
            Reponse = Client.Execute(Requete)
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK 'Si GLPI retourne OK 
                    'Récupération du contenu retourné par GLPI en JSON
                    Dim DeserialisationGLPI As Object = JsonConvert.DeserializeObject(Of GLPI_ProjectType)(Reponse.Content.ToString)
                    Me.id = DeserialisationGLPI.id
                    Me.name = DeserialisationGLPI.name
                    Me.comment = DeserialisationGLPI.comment


                ' Each non-200 status only logs the response body, so no exception reaches the
                ' caller for a missing or refused type.
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(MethodInfo.GetCurrentMethod().Name, Reponse.Content.ToString)
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(MethodInfo.GetCurrentMethod().Name, Reponse.Content.ToString)
                Case Else
                    Ecriture_Log(MethodInfo.GetCurrentMethod().Name, Reponse.Content.ToString)
            End Select
        Catch ex As Exception
            'Log de l'erreur
            Ecriture_Log(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name, ex.Message)
            'Remontée de l'erreur
            Throw New ArgumentException(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name & " - " & "Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

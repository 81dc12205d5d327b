' Maps one entry of a GLPI fields-plugin dropdown and can load it through the GLPI REST API. The
' Id constructor sends a GET with the module-level URL and token values and deserializes a 200
' reply into a temporary instance. It then copies only id, entities_id, is_recursive, name and
' comment onto itself. Other status codes are only logged and leave the object at its defaults.
' Exceptions are logged and rethrown as ArgumentException.
Imports System.Net
Imports System.Reflection
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_PluginFieldsSolutionlogiciellefield
    Public Property id As Integer
    Public Property name As String
    Public Property completename As String
    Public Property comment As String
    Public Property plugin_fields_solutionlogiciellefielddropdowns_id As Integer
    Public Property level As Integer
    Public Property ancestors_cache As String
    Public Property sons_cache As String
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property links As Link()
    ''' <summary>
    ''' This constructor lets JsonConvert build the temporary instance without calling the Id
    ''' constructor, which would send another request.
    ''' </summary>
    Public Sub New()
    End Sub
    'Constructeur par ID

    Public Sub New(Id As Integer)
        ' The Id is appended to the dropdown endpoint path, so Id 5 requests
        ' ".../PluginFieldsSolutionlogiciellefielddropdown/5".
        Dim client As RestClient = New RestClient(GLPI_API_URL & "/PluginFieldsSolutionlogiciellefielddropdown/" & Id)

        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        ' The app token goes in a header, while the session token travels as a query parameter.
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing

        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.OK
                    '200
                    Dim GLPI_Element = JsonConvert.DeserializeObject(Of GLPI_PluginFieldsSolutionlogiciellefield)(response.Content.ToString())
                    ' Completename, level, the caches, the parent dropdown id and links are not
                    ' copied and keep their default values.
                    Me.id = GLPI_Element.id
                    Me.entities_id = GLPI_Element.entities_id
                    Me.is_recursive = GLPI_Element.is_recursive
                    Me.name = GLPI_Element.name
                    Me.comment = GLPI_Element.comment
                ' The 400, 401 and other branches throw nothing, so callers get an object with id
                ' 0 and must check it.
                Case HttpStatusCode.BadRequest
                    '400
                    Log.Ecriture_Log([MethodBase].GetCurrentMethod.Name, response.Content.ToString())
                Case HttpStatusCode.Unauthorized
                    '401
                    Log.Ecriture_Log([MethodBase].GetCurrentMethod.Name, response.Content.ToString())
                Case Else
                    'Message non pris en charge
                    Log.Ecriture_Log([MethodBase].GetCurrentMethod.Name, response.Content.ToString())
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString & " " & [MethodBase].GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(Me.ToString & " " & [MethodBase].GetCurrentMethod.Name, ex.Message())
            End If

            ' Transport or deserialization failures end here, and ex.Message is appended only when
            ' DEBUG_Appli is true.
            Throw New ArgumentException(Me.ToString & " " & [MethodBase].GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))

        End Try


    End Sub

End Class

' Fetches GLPI phone types and phone models by ID over the REST API and fills matching property
' objects. Each Id constructor sends a GET to GLPI_API_URL plus the item path. It passes the app
' token as a header and the session token as a query parameter, both from shared settings. On HTTP
' 200 it deserializes the JSON into a second instance of the same class and copies some fields
' across. Other status codes are only logged and leave default values; exceptions are logged and
' rethrown as ArgumentException. Only PhoneModel treats ID 0 as empty and makes no server call.
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

''' <summary>
''' Property names follow the field names in GLPI's JSON, so Json.NET fills them during
''' deserialization.
''' </summary>
Public Class GLPI_PhoneType
    Public Property id() As Integer
    Public Property name() As String
    Public Property comment() As String
    Public Property date_mod() As String
    Public Property date_creation() As String

    ''' Constructeur de la class
    Public Sub New()
    End Sub

    ''' Constructeur de la class
    ''' Remplis automatiquement lees propriétés avec les information récupéré depuis le GLPi
    ''' <param name="Id">ID de GLPI</param>
    Public Sub New(Id As Integer)

        ' For example, Id 5 gives GLPI_API_URL & "/PhoneType/5".
        Dim _client As New RestClient(GLPI_API_URL & "/PhoneType/" & Id)
        Dim _request As New RestRequest(Method.GET)

        _request.AddHeader("Accept", "application/json")
        _request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        _request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' Stays Nothing if Execute throws, which is why the Catch block logs only the ID and never
        ' reads the response.
        Dim _Contenu As IRestResponse = Nothing

        Try
            '# Execute the query
            _Contenu = _client.Execute(_request)

            '# Analyse du retour de la connection
            Select Case _Contenu.StatusCode
                Case HttpStatusCode.OK
                    ' The result is typed Object, so the copies below are late-bound. Only id,
                    ' name and comment are copied, so date_mod and date_creation stay Nothing even
                    ' when the server returns them.
                    Dim _Retour_GLPI As Object = JsonConvert.DeserializeObject(Of GLPI_PhoneType)(_Contenu.Content.ToString())
                    Me.id = _Retour_GLPI.id
                    Me.name = _Retour_GLPI.name
                    Me.comment = _Retour_GLPI.comment
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Contenu.Content.ToString())
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Contenu.Content.ToString())
                ' A non-200 status does not throw. The caller gets an object with id 0 and Nothing
                ' strings, so id is the way to detect failure.
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Contenu.Content.ToString())
            End Select

        Catch ex As Exception
            Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli = True Then Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' The message includes ex.Message only when DEBUG_Appli is on. ToString() yields the
            ' type name because the class does not override it.
            Throw New ArgumentException(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli = True, ": " + ex.Message, ""))
        End Try


    End Sub

End Class
''' <summary>
''' Follows the same request pattern as GLPI_PhoneType, with an extra product_number property.
''' </summary>
Public Class GLPI_PhoneModel
    Public Property id() As Integer
    Public Property name() As String
    Public Property comment() As String
    Public Property product_number() As String
    Public Property date_mod() As String
    Public Property date_creation() As String

    ''' Constructeur de la class
    Public Sub New()
    End Sub

    ''' Constructeur de la class
    ''' Remplis automatiquement lees propriétés avec les information récupéré depuis le GLPi
    ''' <param name="Id">ID de GLPI</param>
    Public Sub New(Id As Integer)

        Dim _client As New RestClient(GLPI_API_URL & "/PhoneModel/" & Id)
        Dim _request As New RestRequest(Method.GET)

        _request.AddHeader("Accept", "application/json")
        _request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        _request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim _Contenu As IRestResponse = Nothing

        ' ID 0 stands for no model. It sets empty strings and returns before Execute, so no
        ' request is sent even though the client was already built.
        If Id = 0 Then
            Me.id = 0
            Me.name = ""
            Me.comment = ""
            Exit Sub
        End If

        Try
            '# Execute the query
            _Contenu = _client.Execute(_request)

            '# Analyse du retour de la connection
            Select Case _Contenu.StatusCode
                Case HttpStatusCode.OK
                    ' Only id, name and comment are copied, so product_number, date_mod and
                    ' date_creation remain Nothing.
                    Dim _Retour_GLPI As Object = JsonConvert.DeserializeObject(Of GLPI_PhoneModel)(_Contenu.Content.ToString())
                    Me.id = _Retour_GLPI.id
                    Me.name = _Retour_GLPI.name
                    Me.comment = _Retour_GLPI.comment
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Contenu.Content.ToString())
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Contenu.Content.ToString())
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Contenu.Content.ToString())
            End Select

        Catch ex As Exception
            ' The ID is always logged, the exception text only in debug mode, and then the error
            ' is rethrown so the caller never gets a half-filled object silently.
            Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli = True Then Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli = True, ": " + ex.Message, ""))
        End Try


    End Sub

End Class

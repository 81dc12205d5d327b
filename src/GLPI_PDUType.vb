''' <summary>
''' Holds a PDU type record of the GLPI REST API and can load one by number with a GET over
''' RestSharp, reading the shared API URL, app token and session token. Only id, name and comment
''' are copied from the answer, and the other fields remain at their defaults. Exceptions are logged
''' and rethrown as ArgumentException.
''' </summary>
Public Class GLPI_PDUType
    Private _id As Integer
    Private _entities_id As Integer
    Private _is_recursive As Integer
    Private _name As String
    Private _comment As String
    Private _date_creation As String
    Private _date_mod As String
    Private _links As Link()

    Public Property id As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property

    Public Property entities_id As Integer
        Get
            Return _entities_id
        End Get
        Set(value As Integer)
            _entities_id = value
        End Set
    End Property

    Public Property is_recursive As Integer
        Get
            Return _is_recursive
        End Get
        Set(value As Integer)
            _is_recursive = value
        End Set
    End Property

    Public Property name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Property comment As String
        Get
            Return _comment
        End Get
        Set(value As String)
            _comment = value
        End Set
    End Property

    Public Property date_creation As String
        Get
            Return _date_creation
        End Get
        Set(value As String)
            _date_creation = value
        End Set
    End Property

    Public Property date_mod As String
        Get
            Return _date_mod
        End Get
        Set(value As String)
            _date_mod = value
        End Set
    End Property

    Public Property links As Link()
        Get
            Return _links
        End Get
        Set(value As Link())
            _links = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves all fields at their defaults. Json.NET needs it to build the object that the loading
    ''' constructor deserializes into.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' On any status other than 200 the answer is only logged and no field is set, so id stays 0
    ''' and callers can test it to detect a failed load.
    ''' </summary>
    Public Sub New(Id As Integer)
        Dim client As New RestSharp.RestClient(GLPI_API_URL & "/" & "PDUType" & "/" & Id)
        Dim request As New RestSharp.RestRequest(RestSharp.Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim Retour As RestSharp.IRestResponse = Nothing
        Try
            Retour = client.Execute(request)
            Select Case Retour.StatusCode
                Case System.Net.HttpStatusCode.OK
                    ' 200 OK
                    Dim myObject = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_PDUType)(Retour.Content.ToString)
                    ' Me is required because VB ignores case, so a bare id would refer to the
                    ' parameter Id.
                    Me.id = myObject.id
                    Me.name = myObject.name
                    Me.comment = myObject.comment
                Case System.Net.HttpStatusCode.BadRequest
                    ' 400 Erreur Bad Request 
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Retour.Content.ToString)
                Case System.Net.HttpStatusCode.Unauthorized
                    ' 401 Session_token invalide
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Retour.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Retour.Content.ToString)
            End Select
        Catch Ex As Exception
            ' Here id resolves to the parameter, so the log holds the requested number even though
            ' nothing was loaded.
            Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, Ex.Message)
            ' The error text includes Ex.Message only when DEBUG_Appli is set. The original
            ' exception is not attached as an inner exception.
            Throw New ArgumentException(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & Ex.Message, ""))
        End Try
    End Sub
End Class

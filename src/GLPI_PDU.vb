''' <summary>
''' Mirrors a PDU record of the GLPI REST API and moves it over HTTP with RestSharp and Json.NET.
''' The constructors taking a number or a search text load a record with GET and copy part of the
''' answer onto the new object. Post_GLPI creates a record from the current fields and stores the
''' returned number in id, which Put_GLPI then needs in its URL. Every call reads the shared
''' GLPI_API_URL, app token and session token, so these must be set before any request is made.
''' Exceptions are logged and rethrown as ArgumentException, while some non-success answers are only
''' logged or returned as text.
''' </summary>
Public Class GLPI_PDU
    Private _id As Integer
    Private _name As String
    Private _entities_id As Integer
    Private _is_recursive As Integer
    Private _locations_id As Integer
    Private _serial As String
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so the ignore-null and ignore-default
    ''' serializer settings used by Post_GLPI and Put_GLPI still send it unless it is set to
    ''' Nothing.
    ''' </summary>
    Private _otherserial As String = ""
    ''' <summary>
    ''' Nullable, so Nothing stands for no model and is dropped from the JSON body by the
    ''' ignore-null setting.
    ''' </summary>
    Private _pdumodels_id As Nullable(Of Integer)
    Private _users_id_tech As Integer
    Private _groups_id_tech As Integer
    Private _is_template As Integer
    Private _template_name As Object
    Private _is_deleted As Integer
    Private _states_id As Integer
    Private _comment As String
    Private _manufacturers_id As Integer
    Private _pdutypes_id As Integer
    Private _date_mod As String
    Private _date_creation As String
    Private _links As Link()

    Public Property id As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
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

    Public Property locations_id As Integer
        Get
            Return _locations_id
        End Get
        Set(value As Integer)
            _locations_id = value
        End Set
    End Property

    Public Property serial As String
        Get
            Return _serial
        End Get
        Set(value As String)
            _serial = value
        End Set
    End Property

    Public Property otherserial As String
        Get
            Return _otherserial
        End Get
        Set(value As String)
            _otherserial = value
        End Set
    End Property

    Public Property pdumodels_id As Integer?
        Get
            Return _pdumodels_id
        End Get
        Set(value As Integer?)
            _pdumodels_id = value
        End Set
    End Property

    Public Property users_id_tech As Integer
        Get
            Return _users_id_tech
        End Get
        Set(value As Integer)
            _users_id_tech = value
        End Set
    End Property

    Public Property groups_id_tech As Integer
        Get
            Return _groups_id_tech
        End Get
        Set(value As Integer)
            _groups_id_tech = value
        End Set
    End Property

    Public Property is_template As Integer
        Get
            Return _is_template
        End Get
        Set(value As Integer)
            _is_template = value
        End Set
    End Property

    Public Property template_name As Object
        Get
            Return _template_name
        End Get
        Set(value As Object)
            _template_name = value
        End Set
    End Property

    Public Property is_deleted As Integer
        Get
            Return _is_deleted
        End Get
        Set(value As Integer)
            _is_deleted = value
        End Set
    End Property

    Public Property states_id As Integer
        Get
            Return _states_id
        End Get
        Set(value As Integer)
            _states_id = value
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

    Public Property manufacturers_id As Integer
        Get
            Return _manufacturers_id
        End Get
        Set(value As Integer)
            _manufacturers_id = value
        End Set
    End Property

    Public Property pdutypes_id As Integer
        Get
            Return _pdutypes_id
        End Get
        Set(value As Integer)
            _pdutypes_id = value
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

    Public Property date_creation As String
        Get
            Return _date_creation
        End Get
        Set(value As String)
            _date_creation = value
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
    ''' Creates a new record from the current fields and returns text: "ID" followed by the new
    ''' number on 201, a French message on 400 or 401, or the status name for any other code. Only
    ''' the 201 branch changes the object, by setting id.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim Reponse As String
        Dim client As New RestSharp.RestClient(GLPI_API_URL & "/" & "PDU")
        Dim request As New RestSharp.RestRequest(RestSharp.Method.POST)
        Dim Retour As RestSharp.IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' The fields go out wrapped in a GLPI_Input object under its input member rather than as a
        ' bare object.
        Dim root As New GLPI_Input
        root.input = Me

        Dim JSetting As New Newtonsoft.Json.JsonSerializerSettings
        ' Together with the next line, this leaves out properties that are Nothing or equal to
        ' their type's default, so an Integer field left at 0 is absent from the body rather than
        ' sent as 0.
        JSetting.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        JSetting.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(root, Newtonsoft.Json.Formatting.Indented, JSetting))

        Try
            Retour = client.Execute(request)
            Select Case Retour.StatusCode
                Case System.Net.HttpStatusCode.Created
                    ' 201 OK
                    Dim json As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(Retour.Content)
                    ' Val turns the returned id text into a number. For example, a body holding
                    ' "id": 42 sets id to 42 and the result to "ID42". If the body has no id,
                    ' GetValue returns Nothing and ToString fails, which ends in the Catch.
                    id = Val(json.GetValue("id").ToString)
                    Reponse = "ID" & json.GetValue("id").ToString
                Case System.Net.HttpStatusCode.BadRequest
                    ' 400 Erreur Bad Request 
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Retour.Content.ToString)
                    Reponse = "Erreur de requête"
                Case System.Net.HttpStatusCode.Unauthorized
                    ' 401 Session_token invalide
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Retour.Content.ToString)
                    Reponse = "Accès non autorisé"
                ' Any other status returns its enumeration name, so a 404 gives "NotFound".
                ' Nothing is logged on this path.
                Case Else
                    Reponse = Retour.StatusCode.ToString
            End Select
        Catch Ex As Exception
            ' The id in these messages is the object's current number, which is still 0 for a
            ' record that was never posted.
            Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, Ex.Message)
            ' Ex.Message is added to the raised text only when DEBUG_Appli is on. The original
            ' exception is not passed on as an inner exception.
            Throw New ArgumentException(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & Ex.Message, ""))
        End Try
        ' Only the non-throwing branches reach this point, and each of them sets Reponse.
        Return Reponse
    End Function

    ''' <summary>
    ''' Updates the record whose number is in id, so id must come from Post_GLPI or a loading
    ''' constructor. With the same settings as Post_GLPI, fields at 0 or Nothing are not sent. A
    ''' non-200 answer is logged and raised as ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()
        Dim client As New RestSharp.RestClient(GLPI_API_URL & "/" & "PDU" & "/" & id.ToString)
        Dim request As New RestSharp.RestRequest(RestSharp.Method.PUT)
        Dim Retour As RestSharp.IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim root As New GLPI_Input
        root.input = Me
        Dim JSetting As New Newtonsoft.Json.JsonSerializerSettings
        JSetting.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        JSetting.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(root, Newtonsoft.Json.Formatting.Indented, JSetting))

        Try
            Retour = client.Execute(request)
            Select Case Retour.StatusCode
                Case System.Net.HttpStatusCode.OK
                    ' 200 OK
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Retour.Content.ToString)
                    ' This throw is caught by the Catch below, which logs a second time and turns
                    ' it into the ArgumentException the caller sees. The status name reaches that
                    ' message only when DEBUG_Appli is on.
                    Throw New Exception(Retour.StatusCode.ToString)
            End Select
        Catch Ex As Exception
            Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, Ex.Message)
            Throw New ArgumentException(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & Ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Leaves every field at its default. Json.NET uses it when the other constructors deserialize
    ''' answers, and it also serves to build a record that Post_GLPI will create.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Loads record Id with a GET. On 200 only the identity, name, comment, serial, type, model and
    ''' manufacturer fields are copied, so location, technicians, state and the rest stay at 0 or
    ''' Nothing, and a later Put_GLPI omits them. On any other status the answer is only logged and
    ''' the object keeps id 0, which callers can test.
    ''' </summary>
    Public Sub New(Id As Integer)
        Dim client As New RestSharp.RestClient(GLPI_API_URL & "/" & "PDU" & "/" & Id)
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
                    Dim myObject = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_PDU)(Retour.Content.ToString)
                    ' Me is needed here because VB names are case-insensitive, so a bare id would
                    ' mean the parameter Id. For the same reason the Catch below logs the
                    ' requested number.
                    Me.id = myObject.id
                    Me.entities_id = myObject.entities_id
                    Me.name = myObject.name
                    Me.comment = myObject.comment
                    Me.serial = myObject.serial
                    Me.otherserial = myObject.otherserial
                    Me.pdutypes_id = myObject.pdutypes_id
                    ' Unlike the search constructor, this one passes the model number through Val
                    ' and Int before storing it.
                    Me.pdumodels_id = Int(Val(myObject.pdumodels_id))
                    Me.manufacturers_id = myObject.manufacturers_id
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
            Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, Ex.Message)
            Throw New ArgumentException(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & Ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first PDU whose serial matches searchText, or whose inventory number matches when
    ''' the text starts with inv. It then copies the same fields as New(Id).
    ''' </summary>
    Public Sub New(searchText As String)
        Dim client As New RestSharp.RestClient(GLPI_API_URL & "/" & "PDU")
        Dim request As New RestSharp.RestRequest(RestSharp.Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)

        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' The range 0-0 asks for a single item, so only the first match is read.
        request.AddQueryParameter("range", "0-0")
        searchText = Trim(searchText)
        ' LCase makes the prefix test case-insensitive. For "INV123", Mid from position 4 gives
        ' "123", which is numeric and is padded to "0000123". For "INVAB1", the text "AB1" is sent
        ' unpadded, and a bare "inv" searches with an empty string.
        If LCase(searchText) Like "inv*" Then
            If IsNumeric(Mid(searchText, 4)) Then
                request.AddQueryParameter("searchText[otherserial]", Format(Val(Mid(searchText, 4)), "0000000"))
            Else
                request.AddQueryParameter("searchText[otherserial]", Mid(searchText, 4))
            End If
        Else
            ' Any other text, already trimmed, is searched in the serial field as it stands.
            request.AddQueryParameter("searchText[serial]", searchText)
        End If


        Dim Retour As RestSharp.IRestResponse = Nothing
        Try
            Retour = client.Execute(request)
            Select Case Retour.StatusCode
                ' 206 is accepted as well as 200, because a ranged request can be answered with
                ' partial content.
                Case System.Net.HttpStatusCode.OK, System.Net.HttpStatusCode.PartialContent
                    ' 200 OK
                    Dim myObjectT = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_PDU())(Retour.Content.ToString)
                    ' An empty result array makes this index throw, so a search with no match ends
                    ' as an ArgumentException rather than an empty object.
                    Dim myObject = myObjectT(0)
                    Me.id = myObject.id
                    Me.entities_id = myObject.entities_id
                    Me.name = myObject.name
                    Me.comment = myObject.comment
                    Me.serial = myObject.serial
                    Me.otherserial = myObject.otherserial
                    Me.pdutypes_id = myObject.pdutypes_id
                    Me.pdumodels_id = myObject.pdumodels_id
                    Me.manufacturers_id = myObject.manufacturers_id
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
            ' Here id is the object's own number, which is still 0 when no match was copied.
            Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then Log.Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, Ex.Message)
            Throw New ArgumentException(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & Ex.Message, ""))
        End Try
    End Sub
End Class

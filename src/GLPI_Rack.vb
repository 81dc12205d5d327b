' Reads and writes rack records through the REST API at GLPI_API_URL, with every request sending
' the app token as a header and the session token as a query parameter. The two parameterised
' constructors load a rack by id or by serial search and copy a subset of fields into the new
' object. Post_GLPI creates the rack and stores the returned id, which Put_GLPI then uses to
' address updates. Errors are logged through Ecriture_Log and rethrown as ArgumentException.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_Rack
    Public Property id As Integer
    Public Property name As String
    Public Property comment As String
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property locations_id As Integer
    Public Property serial As String
    Public Property otherserial As String
    ''' <summary>
    ''' Nullable so a JSON null can be read; the loading constructors always store a plain value
    ''' here.
    ''' </summary>
    Public Property rackmodels_id As Nullable(Of Integer)
    Public Property manufacturers_id As Integer
    Public Property racktypes_id As Integer
    Public Property states_id As Integer
    Public Property users_id_tech As Integer
    Public Property groups_id_tech As Integer
    Public Property width As Integer
    Public Property height As Integer
    Public Property depth As Integer
    Public Property number_units As Integer
    Public Property is_template As Integer
    Public Property template_name As Object
    Public Property is_deleted As Integer
    Public Property dcrooms_id As Integer
    Public Property room_orientation As Integer
    Public Property position As Object
    Public Property bgcolor As String
    Public Property max_power As Integer
    Public Property mesured_power As Integer
    Public Property max_weight As Integer
    Public Property date_mod As String
    Public Property date_creation As String
    Public Property links As Link()

    ''' <summary>
    ''' Creates the rack from the current fields. On 201 Created it stores the reply's id in Me.id
    ''' and returns it prefixed, e.g. {"id":42} gives Me.id = 42 and "ID42". A 400 or 401 is logged
    ''' and returns a French message; any other status returns its enum name, such as "NotFound".
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim Result As String
        Dim Client As RestClient = New RestClient(GLPI_API_URL + "/Rack")
        Dim Request As RestRequest = New RestRequest(Method.POST)
        Dim Response As IRestResponse = Nothing
        Dim json_object As String

        Request.AddHeader("Accept", "application/json")
        Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' The rack is sent as the input member of a GLPI_Input wrapper, not as the top-level
        ' object.
        Dim reqJson As GLPI_Input = New GLPI_Input
        reqJson.input = Me

        Dim settings As New JsonSerializerSettings
        ' Nulls and default values are both dropped, so an unset id of 0 never reaches the server,
        ' and no field can be set to 0 through this body.
        settings.NullValueHandling = NullValueHandling.Ignore
        settings.DefaultValueHandling = DefaultValueHandling.Ignore

        json_object = JsonConvert.SerializeObject(reqJson, Formatting.Indented, settings)

        Request.AddJsonBody(json_object)

        Try
            Response = Client.Execute(Request)
            Select Case Response.StatusCode
                Case Net.HttpStatusCode.Created
                    Dim RestJson As JObject
                    RestJson = JObject.Parse(Response.Content)
                    ' If the reply has no id, GetValue returns Nothing and ToString throws into
                    ' the Catch below.
                    Me.id = CInt(Val(RestJson.GetValue("id").ToString))
                    Result = "ID" + RestJson.GetValue("id").ToString

                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                    Result = "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                    Result = "Accès non autorisé"
                Case Else
                    Result = Response.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' Me.ToString yields the type name, since the class does not override it.
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' Any exception inside the Try leaves as ArgumentException; the original message is
            ' appended only when DEBUG_Appli is on.
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Updates the record addressed by Me.id; only 200 OK counts as success. Other statuses are
    ''' logged and thrown, then caught below and rethrown as ArgumentException, whose debug message
    ''' ends with the status name.
    ''' </summary>
    Public Sub Put_GLPI()
        ' Me.id must already hold the server id, from a load or from Post_GLPI.
        Dim Client As RestClient = New RestClient(GLPI_API_URL + "/Rack/" + Me.id.ToString)
        Dim Request As RestRequest = New RestRequest(Method.PUT)
        Dim Response As IRestResponse = Nothing
        Dim json_object As String

        Request.AddHeader("Accept", "application/json")
        Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim reqJson As GLPI_Input = New GLPI_Input
        reqJson.input = Me

        Dim settings As New JsonSerializerSettings
        settings.NullValueHandling = NullValueHandling.Ignore
        settings.DefaultValueHandling = DefaultValueHandling.Ignore

        json_object = JsonConvert.SerializeObject(reqJson, Formatting.Indented, settings)

        Request.AddJsonBody(json_object)

        Try
            Response = Client.Execute(Request)
            Select Case Response.StatusCode
                Case Net.HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                    Throw New Exception(Response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' JsonConvert uses this parameterless constructor when deserializing replies; callers use it
    ''' to build a rack before Post_GLPI.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Loads rack Id. Only id, entities_id, name, comment, serial, otherserial, racktypes_id,
    ''' rackmodels_id and manufacturers_id are copied, and the other fields keep their defaults.
    ''' Non-200 statuses are logged, not thrown, so id stays 0 and callers must check it.
    ''' </summary>
    Public Sub New(Id As Integer)
        Dim Client As RestClient
        Client = New RestClient(GLPI_API_URL + "/Rack/" & Id)
        Dim Request As RestRequest = New RestRequest(Method.GET)
        Request.AddHeader("Accept", "application/json")
        Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim Response As IRestResponse = Nothing
        Try
            Response = Client.Execute(Request)
            Select Case Response.StatusCode
                Case Net.HttpStatusCode.OK
                    Dim json_data = JsonConvert.DeserializeObject(Of GLPI_Rack)(Response.Content.ToString)

                    Me.id = json_data.id
                    Me.entities_id = json_data.entities_id
                    Me.name = json_data.name
                    Me.comment = json_data.comment
                    Me.serial = json_data.serial
                    Me.otherserial = json_data.otherserial
                    Me.racktypes_id = json_data.racktypes_id
                    ' Int truncates any fraction and CInt gives a plain integer, so rackmodels_id
                    ' always has a value after a load.
                    Me.rackmodels_id = CInt(Int(Val(json_data.rackmodels_id)))
                    Me.manufacturers_id = json_data.manufacturers_id

                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first rack whose serial matches, or whose otherserial matches when the trimmed
    ''' text starts with "inv" in any case.
    ''' </summary>
    Public Sub New(searchText As String)
        Dim Client As RestClient
        Dim Request As RestRequest
        Dim Response As IRestResponse

        Client = New RestClient(GLPI_API_URL + "/Rack")
        Request = New RestRequest(Method.GET)
        Request.AddHeader("Accept", "application/json")
        Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Asks for one row only; the server may then answer 206 PartialContent, which is accepted
        ' below like 200.
        Request.AddQueryParameter("range", "0-0")
        searchText = Trim(searchText)
        If LCase(searchText) Like "inv*" Then
            ' A numeric remainder is padded to seven digits, e.g. " INV123" trims to "INV123", Mid
            ' from 4 gives "123" and the query sends "0000123"; other remainders go unchanged, and
            ' plain "inv" sends an empty search.
            If IsNumeric(Mid(searchText, 4)) Then
                Request.AddQueryParameter("searchText[otherserial]", Format(Val(Mid(searchText, 4)), "0000000"))
            Else
                Request.AddQueryParameter("searchText[otherserial]", Mid(searchText, 4))
            End If

        Else
            Request.AddQueryParameter("searchText[serial]", searchText)
        End If
        Response = Nothing
        Try
            Response = Client.Execute(Request)
            Select Case Response.StatusCode
                Case Net.HttpStatusCode.OK, Net.HttpStatusCode.PartialContent
                    ' Only the first match is used. An empty array makes json_data(0) throw, which
                    ' the Catch turns into ArgumentException.
                    Dim json_data = JsonConvert.DeserializeObject(Of GLPI_Rack())(Response.Content.ToString)

                    Me.id = json_data(0).id
                    Me.entities_id = json_data(0).entities_id
                    Me.name = json_data(0).name
                    Me.comment = json_data(0).comment
                    Me.serial = json_data(0).serial
                    Me.otherserial = json_data(0).otherserial
                    Me.racktypes_id = json_data(0).racktypes_id
                    Me.rackmodels_id = CInt(Int(Val(json_data(0).rackmodels_id)))
                    Me.manufacturers_id = json_data(0).manufacturers_id
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

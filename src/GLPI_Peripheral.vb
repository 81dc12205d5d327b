''' <summary>
''' Mirrors a peripheral record of the remote REST API and moves it to and from the server through
''' its /Peripheral endpoint. Each request carries the app token as a header and the session token
''' as a query parameter, and the code then branches on the HTTP status. Post_GLPI creates a record
''' from the current values and stores the returned id. Put_GLPI needs that id in its URL to update
''' the same record. The two loading constructors fill a subset of fields, either by id or from the
''' first match of a serial or inventory-number search. Failures inside each request are logged
''' through Ecriture_Log and rethrown as ArgumentException, and the exception text is appended only
''' when the DEBUG_Appli setting is on.
''' </summary>
Public Class GLPI_Peripheral
    ''' <summary>
    ''' Stays 0 until Post_GLPI or a loading constructor sets it. Because the serializer skips
    ''' default values, a new record is posted with no id key at all.
    ''' </summary>
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property name As String
    Public Property date_mod As String
    ''' <summary>
    ''' Typed as Object so the JSON value can arrive as null or as text; when it is Nothing it is
    ''' left out of the bodies sent by Post_GLPI and Put_GLPI.
    ''' </summary>
    Public Property contact As Object
    Public Property contact_num As Object
    Public Property users_id_tech As Integer
    Public Property groups_id_tech As Integer
    Public Property comment As Object
    Public Property serial As Object
    Public Property otherserial As String
    Public Property locations_id As Integer
    Public Property peripheraltypes_id As Integer
    ''' <summary>
    ''' Nullable, so a JSON null deserializes to Nothing instead of 0, and the null-ignoring
    ''' settings then drop it from outgoing bodies.
    ''' </summary>
    Public Property peripheralmodels_id As Integer?
    Public Property brand As Object
    Public Property manufacturers_id As Integer
    Public Property is_global As Integer
    Public Property is_deleted As Integer
    Public Property is_template As Integer
    Public Property template_name As Object
    Public Property users_id As Integer
    Public Property groups_id As Integer
    Public Property states_id As Integer
    Public Property ticket_tco As String
    Public Property is_dynamic As Integer
    Public Property date_creation As String
    Public Property is_recursive As Integer
    Public Property links As Link()

    Function Post_GLPI() As String
        ' Every branch of the Select assigns this, so the Return always has a value unless the
        ' Catch rethrows.
        Dim return_Post_GLPI As String
        'Creation du client REST
        Dim client As RestSharp.RestClient = New RestSharp.RestClient(GLPI_API_URL & "/Peripheral")
        'Creation de la requete
        Dim request As RestSharp.RestRequest = New RestSharp.RestRequest(RestSharp.Method.POST)
        'Ajout des header a la requete
        Dim InterfaceRest As RestSharp.IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        'creation de l'input a partir de l'objet courant
        Dim json_input = New GLPI_Input()
        ' The current object is placed under the input property of the wrapper, so the body is the
        ' wrapper and not the bare record.
        json_input.input = Me
        'creation du JSON a partir de l'input
        Dim TMP_jsonsetting = New Newtonsoft.Json.JsonSerializerSettings()
        With TMP_jsonsetting
            .NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
            ' Ignoring defaults drops every property at its type default. An Integer of 0, such as
            ' users_id, is left out, and so is any Nothing value, so only fields that were set
            ' reach the server.
            .DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        End With
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(json_input, Newtonsoft.Json.Formatting.Indented, TMP_jsonsetting))
        Try
            'Execution de la requete
            InterfaceRest = client.Execute(request)
            Select Case InterfaceRest.StatusCode
                Case Net.HttpStatusCode.Created
                    Dim data As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(InterfaceRest.Content)
                    ' Storing the parsed id here lets a following Put_GLPI address the record just
                    ' created. For example, a response {"id":42} sets id to 42 and returns "ID42".
                    id = Val(data.GetValue("id").ToString)
                    return_Post_GLPI = "ID" + data.GetValue("id").ToString
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, InterfaceRest.Content.ToString)
                    return_Post_GLPI = "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, InterfaceRest.Content.ToString)
                    return_Post_GLPI = "Accès non autorisé"
                Case Else
                    ' Other statuses return only the enum name, for example "NotFound" for 404, so
                    ' callers tell success apart by the "ID" prefix.
                    return_Post_GLPI = InterfaceRest.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' Also reached on transport errors and when the response has no id key, because
            ' GetValue then returns Nothing and ToString fails.
            Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' The caller always gets an ArgumentException naming the class, the method and the id;
            ' the inner message is added only in debug mode.
            Throw New ArgumentException(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " + ex.Message, ""))
        End Try
        Return return_Post_GLPI
    End Function
    ''' <summary>
    ''' Needs id to be set first, since the URL is built as /Peripheral/{id}; with id still 0 the
    ''' request goes to /Peripheral/0.
    ''' </summary>
    Sub Put_GLPI()
        'Creation du client REST
        Dim client As RestSharp.RestClient = New RestSharp.RestClient(GLPI_API_URL & "/Peripheral/" & id.ToString)
        'Creation de la requete
        Dim request As RestSharp.RestRequest = New RestSharp.RestRequest(RestSharp.Method.PUT)
        Dim InterfaceRest As RestSharp.IRestResponse = Nothing
        'Ajout des header a la requete
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        'creation de l'input a partir de l'objet courant
        Dim json_input = New GLPI_Input()
        json_input.input = Me
        'creation du JSON a partir de l'input
        Dim TMP_jsonsetting = New Newtonsoft.Json.JsonSerializerSettings With {.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore, .DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore}
        ' The same ignore rules as Post_GLPI apply, so fields equal to 0 or Nothing are not part
        ' of the update body.
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(json_input, Newtonsoft.Json.Formatting.Indented, TMP_jsonsetting))
        Try
            'Execution de la requete
            InterfaceRest = client.Execute(request)
            Select Case InterfaceRest.StatusCode
                ' OK needs no action. Any other status is logged and raised.
                Case Net.HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, InterfaceRest.Content.ToString)
                    ' This Throw is caught by the Catch just below, so callers receive it as an
                    ' ArgumentException that shows the status name only in debug mode.
                    Throw New Exception(InterfaceRest.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " + ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Used when DeserializeObject builds temporary instances in the loading constructors, and by
    ''' callers who fill a record before Post_GLPI.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' New avec ID
    ''' </summary>
    Sub New(Id As Integer)
        'Creation du client REST
        Dim client As RestSharp.RestClient = New RestSharp.RestClient(GLPI_API_URL & "/Peripheral/" & Id)
        'Creation de la requete
        Dim request As RestSharp.RestRequest = New RestSharp.RestRequest(RestSharp.Method.GET)
        Dim InterfaceRest As RestSharp.IRestResponse = Nothing
        'Ajout des header a la requete
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Try
            'Execution de la requete
            InterfaceRest = client.Execute(request)
            Select Case InterfaceRest.StatusCode
                Case Net.HttpStatusCode.OK
                    ' The response is deserialized into a temporary object, and then only the ten
                    ' fields below are copied. Everything else, such as users_id or states_id,
                    ' keeps its default.
                    Dim JSONReturn As Object = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_Peripheral)(InterfaceRest.Content.ToString)
                    With JSONReturn
                        Me.id = .id
                        Me.entities_id = .entities_id
                        Me.locations_id = .locations_id
                        Me.name = .name
                        Me.comment = .comment
                        Me.serial = .serial
                        Me.otherserial = .otherserial
                        Me.peripheraltypes_id = .peripheraltypes_id
                        Me.peripheralmodels_id = .peripheralmodels_id
                        Me.manufacturers_id = .manufacturers_id
                    End With
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, InterfaceRest.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, InterfaceRest.Content.ToString)
                ' Non-OK statuses are only logged and nothing is thrown, so the object comes back
                ' with id 0; callers must check id to know whether loading worked.
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, InterfaceRest.Content.ToString)
            End Select
        Catch ex As Exception
            ' Me.id is set only once the copy succeeds, so a failure before that point logs
            ' "Erreur ID0" rather than the requested Id.
            Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " + ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' New avec mot clé de recherche 
    ''' </summary>
    Sub New(searchText As String)
        'Creation du client REST
        Dim client As RestSharp.RestClient = New RestSharp.RestClient(GLPI_API_URL & "/Peripheral")
        Dim request As RestSharp.RestRequest = New RestSharp.RestRequest(RestSharp.Method.GET)
        Dim InterfaceRest As RestSharp.IRestResponse = Nothing
        'Ajout des header a la requete
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Asks the server for only the first matching item. A larger match set may come back as
        ' PartialContent, which is why that status is accepted below alongside OK.
        request.AddQueryParameter("range", "0-0")
        'retrait des espaces en trop
        searchText = Trim(searchText)
        ' Lowercasing first lets "INV", "Inv" and "inv" all match the prefix pattern. Trimming
        ' above keeps leading spaces from hiding the prefix.
        If LCase(searchText) Like "inv*" Then
            If IsNumeric(Mid(searchText, 4)) Then
                ' A numeric remainder is padded to seven digits; for example, "inv42" and "INV 42"
                ' both query otherserial "0000042".
                request.AddQueryParameter("searchText[otherserial]", Format(Val(Mid(searchText, 4)), "0000000"))
            Else
                ' A non-numeric remainder is sent as is, so "invAB12" queries "AB12". A bare "inv"
                ' sends an empty string, because IsNumeric("") is False.
                request.AddQueryParameter("searchText[otherserial]", Mid(searchText, 4))
            End If
        Else
            ' Any text without the prefix is matched against the serial number, unchanged apart
            ' from the trim.
            request.AddQueryParameter("searchText[serial]", searchText)
        End If
        Try
            'Execution de la requete
            InterfaceRest = client.Execute(request)
            Select Case InterfaceRest.StatusCode
                Case Net.HttpStatusCode.OK, Net.HttpStatusCode.PartialContent
                    Dim JSONReturn As Object = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_Peripheral())(InterfaceRest.Content.ToString)
                    ' An empty result array makes index 0 fail, and the Catch turns that into an
                    ' ArgumentException. Nine fields are copied here, without locations_id, unlike
                    ' the Id constructor.
                    With JSONReturn(0)
                        Me.id = .id
                        Me.entities_id = .entities_id
                        Me.name = .name
                        Me.comment = .comment
                        Me.serial = .serial
                        Me.otherserial = .otherserial
                        Me.peripheraltypes_id = .peripheraltypes_id
                        Me.peripheralmodels_id = .peripheralmodels_id
                        Me.manufacturers_id = .manufacturers_id
                    End With
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, InterfaceRest.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, InterfaceRest.Content.ToString)
                ' As in the Id constructor, other statuses only log, leaving id at 0 and the
                ' remaining fields at their defaults.
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, InterfaceRest.Content.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then Ecriture_Log(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(ToString() + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " + ex.Message, ""))
        End Try
    End Sub

End Class

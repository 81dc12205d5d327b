''' <summary>
''' Holds one GLPI contract record and moves it to and from the GLPI REST API through RestSharp and
''' Newtonsoft.Json. The id-taking constructor fetches a contract with GET and copies most fields
''' from a temporary deserialized copy. Post_GLPI creates the record and stores the id the server
''' assigns, and Put_GLPI sends the current values back to that id's URL. All three calls read the
''' shared GLPI_API_URL, GLPI_API_APP_TOKEN and GLPI_API_SESSION_TOKEN values, so a session must
''' exist before any of them runs. Request bodies wrap the object under an input key and leave out
''' null and default-valued properties.
''' </summary>
Public Class GLPI_Contract
    ''' <summary>
    ''' Zero means unset: because default values are ignored, it is left out of POST and PUT bodies,
    ''' and Post_GLPI fills it from the reply.
    ''' </summary>
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property name As String
    Public Property num As String
    Public Property contracttypes_id As Integer
    ''' <summary>
    ''' Dates and hours are kept as the strings the API returns and are sent back unchanged; nothing
    ''' here parses them.
    ''' </summary>
    Public Property begin_date As String
    Public Property duration As Integer
    Public Property notice As Integer
    Public Property periodicity As Integer
    Public Property billing As Integer
    Public Property comment As String
    Public Property accounting_number As String
    Public Property is_deleted As Integer
    Public Property week_begin_hour As String
    Public Property week_end_hour As String
    Public Property saturday_begin_hour As String
    Public Property saturday_end_hour As String
    Public Property use_saturday As Integer
    Public Property monday_begin_hour As String
    Public Property monday_end_hour As String
    Public Property use_monday As Integer
    Public Property max_links_allowed As Integer
    Public Property alert As Integer
    Public Property renewal As Integer
    ''' <summary>
    ''' Typed as Object so any JSON value the API returns can deserialize; the loading constructor
    ''' does not copy it.
    ''' </summary>
    Public Property template_name As Object
    Public Property is_template As Integer
    Public Property states_id As Integer
    Public Property date_mod As String
    Public Property date_creation As String
    ''' <summary>
    ''' Serialized into request bodies whenever it is not Nothing; the loading constructor leaves it
    ''' at Nothing.
    ''' </summary>
    Public Property links() As Link()

#Region "Gestion Objet via API"

    ''' <summary>
    ''' Pousse/creer l'objet dans GLPI
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim client As RestSharp.RestClient
        Dim request As RestSharp.RestRequest
        Dim Reponse As RestSharp.IRestResponse = Nothing

        'Construction requete
        client = New RestSharp.RestClient(GLPI_API_URL & $"/contract")
        request = New RestSharp.RestRequest(RestSharp.Method.POST)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' The fields are sent under an input key, and GLPI_Input supplies that wrapper around this
        ' instance.
        Dim Obj_JSON As New GLPI_Input With {
            .input = Me
        }
        Dim settings = New Newtonsoft.Json.JsonSerializerSettings
        settings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        ' Ignoring defaults drops every Integer equal to 0 and every null string, so a field
        ' cannot be set to 0 through this body, and the unset id of a new object is left out too.
        settings.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(Obj_JSON, Newtonsoft.Json.Formatting.Indented, settings))

        Try
            Reponse = client.Execute(request)
            Select Case Reponse.StatusCode
                Case Net.HttpStatusCode.OK, Net.HttpStatusCode.Created
                    ' Parsing throws if the content is not a JSON object, and a missing id key
                    ' throws on ToString; the Catch turns both into ArgumentException.
                    Dim jsonResponse As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(Reponse.Content)
                    ' Val turns the text into a Double that is narrowed into id, e.g. "42" gives
                    ' 42, so a later Put_GLPI targets /contract/42.
                    id = Val(jsonResponse.GetValue("id").ToString)
                    ' Success is the only outcome whose return starts with ID, e.g. ID42, which
                    ' lets callers tell it from the French error texts and status names below.
                    Return "ID" & jsonResponse.GetValue("id").ToString()
                Case Net.HttpStatusCode.BadRequest
                    Log.Ecriture_Log($"{Me.GetType.Name} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", Reponse.Content.ToString)
                    Return "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    Log.Ecriture_Log($"{Me.GetType.Name} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", Reponse.Content.ToString)
                    Return "Accès non autorisé"
                Case Else
                    ' Any other status returns its enum name, e.g. NotFound, without logging or
                    ' throwing.
                    Return Reponse.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' Only exceptions raised while executing or parsing reach here; HTTP error codes were
            ' already turned into return values above.
            Ecriture_Log($"{MyClass.ToString} {Me.GetType.Name} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", $"Erreur ID{id}")
            If My.Settings.DEBUG_Appli Then Ecriture_Log($"{MyClass.ToString} {Me.GetType.Name} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", ex.Message)
            ' The message includes ex.Message only when DEBUG_Appli is set, matching the extra log
            ' line above it.
            Throw New ArgumentException($"{MyClass.ToString} {Me.GetType.Name} {System.Reflection.MethodInfo.GetCurrentMethod.Name} - Erreur ID{id}" & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' Maj l'objet dans GLPI
    ''' </summary>
    Public Sub Put_GLPI()
        ' Needs id set by a load or by Post_GLPI; with id 0 the URL ends in /contract/0. A non-OK
        ' reply is logged and raised as ArgumentException.
        Dim client As RestSharp.RestClient
        Dim request As RestSharp.RestRequest
        Dim Reponse As RestSharp.IRestResponse = Nothing

        'Construction requete
        client = New RestSharp.RestClient(GLPI_API_URL & $"/contract/" & id.ToString)
        request = New RestSharp.RestRequest(RestSharp.Method.PUT)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim Obj_JSON As New GLPI_Input With {
            .input = Me
        }
        Dim settings = New Newtonsoft.Json.JsonSerializerSettings
        settings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        ' These are the same settings as in Post_GLPI, so only non-zero and non-null values go
        ' into the update body.
        settings.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(Obj_JSON, Newtonsoft.Json.Formatting.Indented, settings))

        Try
            Reponse = client.Execute(request)
            Select Case Reponse.StatusCode
                ' OK is the only success; the empty branch falls through and the Sub returns
                ' normally.
                Case Net.HttpStatusCode.OK
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
                    ' The Catch below catches this Throw, so in debug mode the caller's
                    ' ArgumentException text ends with the status name, e.g. ": NotFound".
                    Throw New Exception(Reponse.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log($"{MyClass.ToString} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", $"Erreur ID{id}")
            If My.Settings.DEBUG_Appli Then Ecriture_Log($"{MyClass.ToString} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", ex.Message)
            Throw New ArgumentException($"{MyClass.ToString} {System.Reflection.MethodInfo.GetCurrentMethod.Name} - Erreur ID{id}" & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Newtonsoft.Json builds instances through this parameterless constructor, including the
    ''' temporary copy in New(contract_Id); without it the serializer would fall back to the
    ''' constructor that calls the API.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads a contract by id with a GET. Only an OK reply fills the fields; other statuses are
    ''' only logged, and the object keeps its defaults with id 0, so a following Put_GLPI would
    ''' target /contract/0.
    ''' </summary>
    Public Sub New(contract_Id As Integer)
        Dim client As RestSharp.RestClient
        Dim request As RestSharp.RestRequest
        Dim Reponse As RestSharp.IRestResponse = Nothing

        Dim url_link As String = GLPI_API_URL & $"/contract/" & contract_Id
        'Construction requete
        client = New RestSharp.RestClient(url_link)
        request = New RestSharp.RestRequest(RestSharp.Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Try
            Reponse = client.Execute(request)
            Select Case Reponse.StatusCode
                Case Net.HttpStatusCode.OK
                    ' The reply goes into a separate object that is then copied field by field,
                    ' because a constructor cannot replace Me.
                    Dim tmp_obj = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_Contract)(Reponse.Content.ToString)
                    ' Only the listed fields are copied; is_recursive, is_deleted, template_name,
                    ' is_template, date_mod, date_creation and links keep their default values.
                    id = tmp_obj.id
                    entities_id = tmp_obj.entities_id
                    name = tmp_obj.name
                    num = tmp_obj.num
                    contracttypes_id = tmp_obj.contracttypes_id
                    begin_date = tmp_obj.begin_date
                    duration = tmp_obj.duration
                    notice = tmp_obj.notice
                    periodicity = tmp_obj.periodicity
                    billing = tmp_obj.billing
                    comment = tmp_obj.comment
                    accounting_number = tmp_obj.accounting_number
                    week_begin_hour = tmp_obj.week_begin_hour
                    week_end_hour = tmp_obj.week_end_hour
                    saturday_begin_hour = tmp_obj.saturday_begin_hour
                    saturday_end_hour = tmp_obj.saturday_end_hour
                    use_saturday = tmp_obj.use_saturday
                    monday_begin_hour = tmp_obj.monday_begin_hour
                    monday_end_hour = tmp_obj.monday_end_hour
                    use_monday = tmp_obj.use_monday
                    max_links_allowed = tmp_obj.max_links_allowed
                    alert = tmp_obj.alert
                    renewal = tmp_obj.renewal
                    states_id = tmp_obj.states_id
                Case Net.HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select
        Catch ex As Exception
            ' If deserialization fails, id has not been assigned yet, so the log reads Erreur ID0.
            Ecriture_Log($"{MyClass.ToString} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", $"Erreur ID{id}")
            If My.Settings.DEBUG_Appli Then Ecriture_Log($"{MyClass.ToString} {System.Reflection.MethodInfo.GetCurrentMethod.Name}", ex.Message)
            Throw New ArgumentException($"{MyClass.ToString} {System.Reflection.MethodInfo.GetCurrentMethod.Name} - Erreur ID{id}" & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

#End Region

End Class

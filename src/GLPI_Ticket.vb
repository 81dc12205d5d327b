' Holds one ticket record from the ticket REST endpoint at GLPI_API_URL and moves it over HTTP
' with RestSharp. The parameterless constructor gives an empty ticket to fill and create with
' Post_GLPI, the Integer constructor loads an existing one by GET, and Put_GLPI updates one whose
' id is known. Every request carries the app-token header and the session_token query parameter
' from shared values, so a session token must already exist. Failures are logged through
' Ecriture_Log and rethrown as ArgumentException, with the inner message added only when
' My.Settings.DEBUG_Appli is true.
Imports RestSharp
Imports System.Reflection
Imports Newtonsoft.Json
Imports System.Net
Imports Newtonsoft.Json.Linq

Public Class GLPI_Ticket
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property name As String
    ''' <summary>
    ''' Brackets are needed because Date is a Visual Basic keyword; the property still serializes as
    ''' "date".
    ''' </summary>
    Public Property [date] As String
    Property closedate As String
    Public Property solvedate As String
    Property date_mod As String
    Property users_id_lastupdater As Integer
    Public Property status As Integer
    Public Property users_id_recipient As Integer
    Public Property requesttypes_id As Integer
    Property content As String
    Public Property urgency As Integer
    Property impact As Integer
    Public Property priority As Integer
    Public Property itilcategories_id As Integer
    Public Property type As Integer
    Public Property global_validation As Integer
    Public Property slas_id_ttr As Integer
    Public Property slas_id_tto As Integer
    Public Property slalevels_id_ttr As Integer
    Public Property time_to_resolve As String
    Public Property time_to_own As String
    Public Property begin_waiting_date As String
    Public Property sla_waiting_duration As Integer
    Public Property ola_waiting_duration As Integer
    Public Property olas_id_tto As Integer
    Public Property olas_id_ttr As Integer
    Public Property olalevels_id_ttr As Integer
    ''' <summary>
    ''' Typed Object so that any JSON shape, including null, can be held; the loading constructor
    ''' does not copy this or the next two, so they stay Nothing on a fetched ticket.
    ''' </summary>
    Private _ola_ttr_begin_date As Object
    Public Property ola_ttr_begin_date() As Object
        Get
            Return _ola_ttr_begin_date
        End Get
        Set(ByVal value As Object)
            _ola_ttr_begin_date = value
        End Set
    End Property
    Private _internal_time_to_resolve As Object
    Public Property internal_time_to_resolve() As Object
        Get
            Return _internal_time_to_resolve
        End Get
        Set(ByVal value As Object)
            _internal_time_to_resolve = value
        End Set
    End Property
    Private _internal_time_to_own As Object
    Public Property internal_time_to_own() As Object
        Get
            Return _internal_time_to_own
        End Get
        Set(ByVal value As Object)
            _internal_time_to_own = value
        End Set
    End Property
    Public Property waiting_duration As Integer
    Public Property close_delay_stat As Integer
    Public Property solve_delay_stat As Integer
    Public Property takeintoaccount_delay_stat As Integer
    Public Property actiontime As Integer
    Public Property is_deleted As Integer
    Public Property locations_id As Integer
    Public Property validation_percent As Integer
    Public Property date_creation As String
    Public Property links As Link()
    ''' <summary>
    ''' Creates the ticket by POST. On 201 Created it stores the new id on this instance and returns
    ''' "ID" plus that id; for example, a reply {"id":42} sets id to 42 and returns "ID42". On 400
    ''' or 401 it logs the body and returns a French message, and any other status returns only the
    ''' status name, without logging.
    ''' </summary>
    Function Post_GLPI() As String
        Dim client As New RestClient(GLPI_API_URL + "/Ticket")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim body As New GLPI_Input()
        ' The ticket is sent inside GLPI_Input's input member rather than as the top-level object.
        body.input = Me

        Dim jsonSettings = New JsonSerializerSettings
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        ' Ignoring defaults drops every Integer equal to 0, such as an unset id or a status of 0,
        ' so such values are never sent and the server applies its own.
        jsonSettings.DefaultValueHandling = DefaultValueHandling.Ignore
        request.AddJsonBody(JsonConvert.SerializeObject(body, Formatting.Indented, jsonSettings))

        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.Created
                    Dim JsonResult As JObject = JObject.Parse(response.Content)
                    ' Val returns a Double, which is narrowed into the Integer id; the same token
                    ' is then used for the return text.
                    id = Val(JsonResult.GetValue("id").ToString)
                    Post_GLPI = "ID" + JsonResult.GetValue("id").ToString
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Post_GLPI = "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Post_GLPI = "Accès non autorisé"
                Case Else
                    ' Returns the enum name, for example "InternalServerError", and writes nothing
                    ' to the log.
                    Post_GLPI = response.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' The Catch also covers a reply body that JObject.Parse rejects. The log entry starts
            ' with this object's ToString, and the id shown is 0 if the POST had not set it yet.
            Ecriture_Log(ToString + " " + MethodBase.GetCurrentMethod.Name, "Erreur ID" + CStr(id))
            If My.Settings.DEBUG_Appli Then Ecriture_Log(ToString + " " + MethodBase.GetCurrentMethod.Name, ex.Message)
            ' IIf evaluates both branches, but only the chosen one is appended, so the exception
            ' text stays short when debugging is off.
            Throw New ArgumentException(ToString + " " + MethodBase.GetCurrentMethod.Name + " - Erreur ID" + CStr(id) & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Function
    ''' <summary>
    ''' Sends the set fields to the ticket at id, so id must be set first. Failures are logged and
    ''' raised as ArgumentException.
    ''' </summary>
    Sub Put_GLPI()
        ' The id goes into the path; if it is 0, the request goes to "/Ticket/0".
        Dim client As New RestClient(GLPI_API_URL + "/Ticket/" + id.ToString())
        Dim request As New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim body As New GLPI_Input()
        body.input = Me

        Dim jsonSettings = New JsonSerializerSettings
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        ' Because zero and Nothing fields are skipped, the PUT sends only fields with non-default
        ' values, and it cannot reset a field to 0 or to an empty value.
        jsonSettings.DefaultValueHandling = DefaultValueHandling.Ignore
        request.AddJsonBody(JsonConvert.SerializeObject(body, Formatting.Indented, jsonSettings))

        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                ' Success needs no further action; nothing is read from the reply.
                Case Net.HttpStatusCode.OK

                Case Else
                    Ecriture_Log(MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    ' This throw is caught by the method's own Catch, so a failure such as 404 is
                    ' logged twice. It is then rethrown as an ArgumentException, ending with ":
                    ' NotFound" in debug mode.
                    Throw New Exception(response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(ToString + " " + MethodBase.GetCurrentMethod.Name, "Erreur ID" + CStr(id))
            If My.Settings.DEBUG_Appli Then Ecriture_Log(ToString + " " + MethodBase.GetCurrentMethod.Name, ex.Message)
            Throw New ArgumentException(ToString + " " + MethodBase.GetCurrentMethod.Name + " - Erreur ID" + CStr(id) & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Newtonsoft uses this constructor when it deserializes in the loading constructor. Without
    ''' it, the Integer constructor could be chosen instead, which would issue another GET.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Loads a ticket by GET. A non-200 reply is only logged, so the instance keeps its defaults,
    ''' with id 0, and no exception reaches the caller. Only a transport failure or a
    ''' deserialization error throws.
    ''' </summary>
    Public Sub New(Id As Integer)
        Dim client_Appelant As New RestClient(GLPI_API_URL + "/Ticket/" + CStr(Id))
        Dim request_Appelant As New RestRequest(Method.GET)
        request_Appelant.AddHeader("Accept", "application/json")
        request_Appelant.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request_Appelant.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response_Appelant As IRestResponse = Nothing
        Try
            response_Appelant = client_Appelant.Execute(request_Appelant)
            Select Case response_Appelant.StatusCode
                Case Net.HttpStatusCode.OK
                    ' raw is declared Object, so the member reads below are late-bound. The OLA
                    ' fields, waiting_duration and links are not copied and keep their defaults.
                    Dim raw As Object = JsonConvert.DeserializeObject(Of GLPI_Ticket)(response_Appelant.Content.ToString)
                    Me.id = raw.id
                    Me.name = raw.name
                    Me.entities_id = raw.entities_id
                    Me.date = raw.date
                    Me.closedate = raw.closedate
                    Me.solvedate = raw.solvedate
                    Me.date_mod = raw.date_mod
                    Me.users_id_lastupdater = raw.users_id_lastupdater
                    Me.status = raw.status
                    Me.users_id_recipient = raw.users_id_recipient
                    Me.requesttypes_id = raw.requesttypes_id
                    Me.content = raw.content
                    Me.urgency = raw.urgency
                    Me.impact = raw.impact
                    Me.priority = raw.priority
                    Me.itilcategories_id = raw.itilcategories_id
                    Me.type = raw.type
                    Me.global_validation = raw.global_validation
                    Me.slas_id_ttr = raw.slas_id_ttr
                    Me.slas_id_tto = raw.slas_id_tto
                    Me.slalevels_id_ttr = raw.slalevels_id_ttr
                    Me.time_to_resolve = raw.time_to_resolve
                    Me.time_to_own = raw.time_to_own
                    Me.begin_waiting_date = raw.begin_waiting_date
                    Me.sla_waiting_duration = raw.sla_waiting_duration
                    Me.close_delay_stat = raw.close_delay_stat
                    Me.solve_delay_stat = raw.solve_delay_stat
                    Me.takeintoaccount_delay_stat = raw.takeintoaccount_delay_stat
                    Me.actiontime = raw.actiontime
                    Me.is_deleted = raw.is_deleted
                    Me.locations_id = raw.locations_id
                    Me.validation_percent = raw.validation_percent
                    Me.date_creation = raw.date_creation
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(MethodBase.GetCurrentMethod.Name, response_Appelant.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(MethodBase.GetCurrentMethod.Name, response_Appelant.Content.ToString)
                Case Else
                    Ecriture_Log(MethodBase.GetCurrentMethod.Name, response_Appelant.Content.ToString)
            End Select
        Catch ex As Exception
            ' Me.id is logged rather than the Id argument, so a failure before the copy reports
            ' "Erreur ID0".
            Ecriture_Log(ToString + " " + MethodBase.GetCurrentMethod.Name, "Erreur ID" + CStr(Me.id))
            If My.Settings.DEBUG_Appli Then Ecriture_Log(ToString + " " + MethodBase.GetCurrentMethod.Name, ex.Message)
            Throw New ArgumentException(ToString + " " + MethodBase.GetCurrentMethod.Name + " - Erreur ID" + CStr(Me.id) & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub
End Class

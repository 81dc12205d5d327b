' Maps a single GLPI Entity record, read from the REST API, onto properties whose names match the
' keys of the JSON that Newtonsoft.Json deserializes. The parameterless constructor leaves every
' property at its default and is the one the JSON deserializer uses. The constructor taking an id
' performs a GET on the Entity endpoint, deserializes the body into a temporary GLPI_Entity and
' copies each property onto the instance being built. Non-OK HTTP answers are only logged, while
' exceptions are logged and rethrown as ArgumentException. The API URL, app token and session
' token must already hold valid values before that constructor runs.
Imports System.Net
Imports Newtonsoft.Json

''' <summary>
''' Any JSON key without a matching property is ignored, and any property whose key is absent keeps
''' its default: 0 for Integer and Nothing for String or Object.
''' </summary>
Public Class GLPI_Entity
    Public Property id As Integer
    Public Property name As String
    ''' <summary>
    ''' Typed as String even though it holds a parent id, so a numeric JSON value arrives as its
    ''' text, for example 0 becomes "0".
    ''' </summary>
    Public Property entities_id As String
    Public Property completename As String
    Public Property comment As String
    Public Property level As Integer
    Public Property sons_cache As String
    Public Property ancestors_cache As String
    Public Property address As String
    Public Property postcode As String
    Public Property town As String
    Public Property [state] As String
    Public Property country As String
    Public Property website As String
    Public Property phonenumber As String
    ''' <summary>
    ''' Properties typed As Object accept whatever the JSON holds, including null, and
    ''' Newtonsoft.Json stores non-null values as JToken instances rather than .NET primitives.
    ''' </summary>
    Public Property fax As Object
    Public Property email As Object
    Public Property admin_email As Object
    Public Property admin_email_name As Object
    Public Property admin_reply As Object
    Public Property admin_reply_name As Object
    Public Property notification_subject_tag As Object
    Public Property ldap_dn As Object
    Public Property tag As Object
    Public Property authldaps_id As Integer
    Public Property mail_domain As Object
    Public Property entity_ldapfilter As Object
    Public Property mailing_signature As Object
    Public Property cartridges_alert_repeat As Integer
    Public Property consumables_alert_repeat As Integer
    Public Property use_licenses_alert As Integer
    Public Property send_licenses_alert_before_delay As Integer
    Public Property use_certificates_alert As Integer
    Public Property send_certificates_alert_before_delay As Integer
    Public Property use_contracts_alert As Integer
    Public Property send_contracts_alert_before_delay As Integer
    Public Property use_infocoms_alert As Integer
    Public Property send_infocoms_alert_before_delay As Integer
    Public Property use_reservations_alert As Integer
    Public Property use_domains_alert As Integer
    Public Property send_domains_alert_close_expiries_delay As Integer
    Public Property send_domains_alert_expired_delay As Integer
    Public Property autoclose_delay As Integer
    Public Property autopurge_delay As Integer
    Public Property notclosed_delay As Integer
    Public Property calendars_id As Integer
    Public Property auto_assign_mode As Integer
    Public Property tickettype As Integer
    ''' <summary>
    ''' Dates are kept as the raw text the API returns and are not parsed into Date values here.
    ''' </summary>
    Public Property max_closedate As String
    Public Property inquest_config As Integer
    Public Property inquest_rate As Integer
    Public Property inquest_delay As Integer
    Public Property inquest_URL As Object
    Public Property autofill_warranty_date As String
    Public Property autofill_use_date As String
    Public Property autofill_buy_date As String
    Public Property autofill_delivery_date As String
    Public Property autofill_order_date As String
    Public Property tickettemplates_id As Integer
    Public Property changetemplates_id As Integer
    Public Property problemtemplates_id As Integer
    Public Property entities_id_software As Integer
    Public Property default_contract_alert As Integer
    Public Property default_infocom_alert As Integer
    Public Property default_cartridges_alarm_threshold As Integer
    Public Property default_consumables_alarm_threshold As Integer
    Public Property delay_send_emails As Integer
    Public Property is_notif_enable_default As Integer
    Public Property inquest_duration As Integer
    Public Property date_mod As String
    Public Property date_creation As String
    Public Property autofill_decommission_date As String
    Public Property suppliers_as_private As Integer
    Public Property anonymize_support_agents As Integer
    Public Property enable_custom_css As Integer
    Public Property custom_css_code As Object
    Public Property latitude As String
    Public Property longitude As String
    Public Property altitude As Object
    ''' <summary>
    ''' Filled from the JSON "links" array, and left as Nothing when the key is missing.
    ''' </summary>
    Public Property links As Link()

    ''' <summary>
    ''' Kept deliberately: because a public parameterless constructor exists, JsonConvert uses it to
    ''' build instances. Without it, Newtonsoft.Json could pick the id constructor below, so every
    ''' deserialization would trigger another HTTP call.
    ''' </summary>
    Public Sub New()
        'New instance
    End Sub

    ''' <summary>
    ''' Produces a populated entity only on HTTP 200. On any other status the object is still
    ''' created, with id 0 and default values, so callers can only recognise a failed load by those
    ''' defaults or by the log.
    ''' </summary>
    Public Sub New(ByVal EntityId As Integer)
        'Init the connection build the URI
        Dim client As New RestSharp.RestClient(GLPI_API_URL & "/Entity/" & EntityId)

        'Set the REST request.
        Dim request As New RestSharp.RestRequest(RestSharp.Method.GET)

        'Add request header (content-type + App-Token)
        request.AddHeader("Accept", "application/json")
        ' The app-token header and the session_token query parameter together authenticate the
        ' call. For EntityId 7 the request is a GET on GLPI_API_URL followed by
        ' "/Entity/7?session_token=…".
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)

        'Add the parameters in the URI (Session Token)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Declared outside the Try so it exists before Execute runs, though the Catch block never
        ' reads it.
        Dim response As RestSharp.IRestResponse = Nothing
        ' Everything up to End Select is guarded, so a deserialization error on malformed JSON
        ' also ends up in the Catch below.
        Try
            'Execute Query in REST and get result in JSON
            response = client.Execute(request)
            'Manage HTML Code return by REST query
            Select Case response.StatusCode
                ' JSON that fails to deserialize throws, while a body of "null" yields Nothing,
                ' and the first copy below then fails on it. Both cases reach the Catch.
                Case HttpStatusCode.OK
                    'Deserialize the JSON result to a class GLPI_Entity
                    Dim TmpClass As Object = JsonConvert.DeserializeObject(Of GLPI_Entity)(response.Content.ToString)
                    'Start filling the GLPI_Entity class in this instance (with Me->)
                    Me.id = TmpClass.id
                    Me.name = TmpClass.name
                    Me.entities_id = TmpClass.entities_id
                    Me.completename = TmpClass.completename
                    Me.comment = TmpClass.comment
                    Me.level = TmpClass.level
                    Me.sons_cache = TmpClass.sons_cache
                    Me.ancestors_cache = TmpClass.ancestors_cache
                    Me.address = TmpClass.address
                    Me.postcode = TmpClass.postcode
                    Me.town = TmpClass.town
                    Me.state = TmpClass.state
                    Me.country = TmpClass.country
                    Me.website = TmpClass.website
                    Me.phonenumber = TmpClass.phonenumber
                    Me.fax = TmpClass.fax
                    Me.email = TmpClass.email
                    Me.admin_email = TmpClass.admin_email
                    Me.admin_email_name = TmpClass.admin_email_name
                    Me.admin_reply = TmpClass.admin_reply
                    Me.admin_reply_name = TmpClass.admin_reply_name
                    Me.notification_subject_tag = TmpClass.notification_subject_tag
                    Me.ldap_dn = TmpClass.ldap_dn
                    Me.tag = TmpClass.tag
                    Me.authldaps_id = TmpClass.authldaps_id
                    Me.mail_domain = TmpClass.mail_domain
                    Me.entity_ldapfilter = TmpClass.entity_ldapfilter
                    Me.mailing_signature = TmpClass.mailing_signature
                    Me.cartridges_alert_repeat = TmpClass.cartridges_alert_repeat
                    Me.consumables_alert_repeat = TmpClass.consumables_alert_repeat
                    Me.use_licenses_alert = TmpClass.use_licenses_alert
                    Me.send_licenses_alert_before_delay = TmpClass.send_licenses_alert_before_delay
                    Me.use_certificates_alert = TmpClass.use_certificates_alert
                    Me.send_certificates_alert_before_delay = TmpClass.send_certificates_alert_before_delay
                    Me.use_contracts_alert = TmpClass.use_contracts_alert
                    Me.send_contracts_alert_before_delay = TmpClass.send_contracts_alert_before_delay
                    Me.use_infocoms_alert = TmpClass.use_infocoms_alert
                    Me.send_infocoms_alert_before_delay = TmpClass.send_infocoms_alert_before_delay
                    Me.use_reservations_alert = TmpClass.use_reservations_alert
                    Me.use_domains_alert = TmpClass.use_domains_alert
                    Me.send_domains_alert_close_expiries_delay = TmpClass.send_domains_alert_close_expiries_delay
                    Me.send_domains_alert_expired_delay = TmpClass.send_domains_alert_expired_delay
                    Me.autoclose_delay = TmpClass.autoclose_delay
                    Me.autopurge_delay = TmpClass.autopurge_delay
                    Me.notclosed_delay = TmpClass.notclosed_delay
                    Me.calendars_id = TmpClass.calendars_id
                    Me.auto_assign_mode = TmpClass.auto_assign_mode
                    Me.tickettype = TmpClass.tickettype
                    Me.max_closedate = TmpClass.max_closedate
                    Me.inquest_config = TmpClass.inquest_config
                    Me.inquest_rate = TmpClass.inquest_rate
                    Me.inquest_delay = TmpClass.inquest_delay
                    Me.inquest_URL = TmpClass.inquest_URL
                    Me.autofill_warranty_date = TmpClass.autofill_warranty_date
                    Me.autofill_use_date = TmpClass.autofill_use_date
                    Me.autofill_buy_date = TmpClass.autofill_buy_date
                    Me.autofill_delivery_date = TmpClass.autofill_delivery_date
                    Me.autofill_order_date = TmpClass.autofill_order_date
                    Me.tickettemplates_id = TmpClass.tickettemplates_id
                    Me.changetemplates_id = TmpClass.changetemplates_id
                    Me.problemtemplates_id = TmpClass.problemtemplates_id
                    Me.entities_id_software = TmpClass.entities_id_software
                    Me.default_contract_alert = TmpClass.default_contract_alert
                    Me.default_infocom_alert = TmpClass.default_infocom_alert
                    Me.default_cartridges_alarm_threshold = TmpClass.default_cartridges_alarm_threshold
                    Me.default_consumables_alarm_threshold = TmpClass.default_consumables_alarm_threshold
                    Me.delay_send_emails = TmpClass.delay_send_emails
                    Me.is_notif_enable_default = TmpClass.is_notif_enable_default
                    Me.inquest_duration = TmpClass.inquest_duration
                    Me.date_mod = TmpClass.date_mod
                    Me.date_creation = TmpClass.date_creation
                    Me.autofill_decommission_date = TmpClass.autofill_decommission_date
                    Me.suppliers_as_private = TmpClass.suppliers_as_private
                    Me.anonymize_support_agents = TmpClass.anonymize_support_agents
                    Me.enable_custom_css = TmpClass.enable_custom_css
                    Me.custom_css_code = TmpClass.custom_css_code
                    Me.latitude = TmpClass.latitude
                    Me.longitude = TmpClass.longitude
                    Me.altitude = TmpClass.altitude
                    ' When adding a property to the class, a matching copy line must be added
                    ' here. Otherwise the new property stays at its default on instances built
                    ' through this constructor, even though the temporary object received it.
                    Me.links = TmpClass.links
                ' The log source is only the method name, which is ".ctor" inside a constructor,
                ' so these entries do not carry the type name or the requested id.
                Case HttpStatusCode.BadRequest
                    'Write Log and switch to the next Entity
                    Call Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                ' Handled exactly like BadRequest. The separate case only keeps the status visible
                ' in the code.
                Case HttpStatusCode.Unauthorized
                    'Write Log and switch to the next Entity
                    Call Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                ' Catches every status other than 200, 400 and 401, including the zero status
                ' RestSharp reports when no HTTP answer was received. In that case Content may be
                ' empty, and only that empty text is logged.
                Case Else 'Other Code
                    Call Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            'Write Log and raise up an exception
            Call Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & EntityId)
            ' IIf evaluates both branches, so ex.Message is read even when debug mode is off. Only
            ' the debug setting decides whether it appears in the log and in the new message,
            ' which reads like "<full type name> .ctor - Erreur ID7: <message>".
            If My.Settings.DEBUG_Appli Then Call Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' The original exception is not kept as the inner exception, and its message appears
            ' only in debug mode.
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & EntityId & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub
End Class

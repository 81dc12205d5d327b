' Maps a user record from the GLPI REST API onto properties and fetches it over HTTP with
' RestSharp. The constructor that takes an id sends a GET to the user resource and deserializes
' the JSON with Newtonsoft. It then copies a subset of fields onto the new instance. SearchEmail
' uses that id to query the user's default email sub-resource. Both calls read the API URL, app
' token and session token from Variable_GLPI, so a session must already be open. HTTP errors are
' logged through Log and give empty results, while exceptions are logged and rethrown as
' ArgumentException.
Imports RestSharp
Public Class GLPI_User
    ''' <summary>
    ''' id is the key placed in both request URLs, so SearchEmail needs it set first, either by the
    ''' id constructor or by deserialization.
    ''' </summary>
    Public Property id As Integer
    Public Property name As String
    Public Property password_last_update As String
    Public Property phone As String
    Public Property phone2 As String
    Public Property mobile As String
    Public Property realname As String
    Public Property firstname As String
    Public Property locations_id As Integer
    ''' <summary>
    ''' Object-typed properties accept whatever JSON value the server sends (string, number or null)
    ''' without making deserialization fail.
    ''' </summary>
    Public Property language As Object
    Public Property use_mode As Integer
    ''' <summary>
    ''' Nullable so that a JSON null deserializes to Nothing instead of raising an error.
    ''' </summary>
    Public Property list_limit As Integer?
    Public Property is_active As Integer
    Public Property comment As String
    Public Property auths_id As Integer
    Public Property authtype As Integer
    Public Property last_login As String
    Public Property date_mod As String
    Public Property date_sync As Object
    Public Property is_deleted As Integer
    Public Property profiles_id As Integer
    Public Property entities_id As Integer
    Public Property usertitles_id As Integer
    Public Property usercategories_id As Integer
    Public Property date_format As Object
    Public Property number_format As Object
    Public Property names_format As Object
    Public Property csv_delimiter As Object
    Public Property is_ids_visible As Object
    Public Property use_flat_dropdowntree As Object
    Public Property show_jobs_at_login As Object
    Public Property priority_1 As Object
    Public Property priority_2 As Object
    Public Property priority_3 As Object
    Public Property priority_4 As Object
    Public Property priority_5 As Object
    Public Property priority_6 As Object
    Public Property followup_private As Object
    Public Property task_private As Object
    Public Property default_requesttypes_id As Object
    Public Property password_forget_token As String
    Public Property password_forget_token_date As String
    Public Property user_dn As Object
    Public Property registration_number As String
    Public Property show_count_on_tabs As Object
    Public Property refresh_views As Object
    Public Property set_default_tech As Object
    Public Property personal_token_date As String
    Public Property api_token_date As String
    Public Property cookie_token_date As String
    Public Property display_count_on_home As Object
    Public Property notification_to_myself As Object
    Public Property duedateok_color As Object
    Public Property duedatewarning_color As Object
    Public Property duedatecritical_color As Object
    Public Property duedatewarning_less As Object
    Public Property duedatecritical_less As Object
    Public Property duedatewarning_unit As Object
    Public Property duedatecritical_unit As Object
    Public Property display_options As String
    Public Property is_deleted_ldap As Integer
    Public Property pdffont As Object
    Public Property picture As String
    Public Property begin_date As String
    Public Property end_date As String
    Public Property keep_devices_when_purging_item As Object
    Public Property privatebookmarkorder As String
    Public Property backcreated As Object
    Public Property task_state As Object
    Public Property layout As Object
    Public Property palette As Object
    Public Property set_default_requester As Object
    Public Property lock_autolock_mode As Object
    Public Property lock_directunlock_notification As Object
    Public Property date_creation As String
    Public Property highcontrast_css As Integer?
    Public Property plannings As String
    Public Property sync_field As Object
    Public Property groups_id As Integer
    Public Property users_id_supervisor As Integer
    Public Property timezone As Object
    Public Property default_dashboard_central As Object
    Public Property default_dashboard_assets As Object
    Public Property default_dashboard_helpdesk As Object
    Public Property default_dashboard_mini_ticket As Object
    ''' <summary>
    ''' Filled from the JSON "links" array when present; the id constructor does not copy it onto
    ''' the instance.
    ''' </summary>
    Public Property links() As Link()


    ''' <summary>
    ''' Recherche de la valeur EMail de l'utilisateur
    ''' </summary>
    ''' <returns>String : Adresse EMail de l'utilisateur</returns>
    Public Function SearchEmail() As String
        ' With id 7, the request goes to GLPI_API_URL followed by /User/7/Useremail.
        Dim client = New RestClient(Variable_GLPI.GLPI_API_URL & "/User/" & id & "/Useremail")
        Dim request = New RestRequest(Method.GET)
        Dim Response As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        ' Asks the server to filter the user's email entries on the is_default flag set to 1.
        request.AddQueryParameter("searchText[is_default]", "1")

        Try
            Response = client.Execute(request)

            Select Case Response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' The body is a JSON array, and (0) takes its first entry. An empty array
                    ' makes (0) throw, so the error goes to the Catch and surfaces as an
                    ' ArgumentException instead of "".
                    Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_Useremail())(Response.Content.ToString())(0).email

                ' Bad request and unauthorized log the server body under the method name and
                ' return an empty string; any other non-OK status also returns "" but writes no
                ' log.
                Case Net.HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                    Return ""
                Case Net.HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                    Return ""
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            ' The Catch also covers a Response with no content or a body that does not parse; the
            ' log line carries only the id unless DEBUG_Appli is set.
            Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' The original exception is not attached as inner exception, so callers see only this
            ' message, which includes ex.Message only in debug mode.
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' A public parameterless constructor lets Newtonsoft create GLPI_User instances when
    ''' deserializing; without it, Newtonsoft would pick the id constructor and start another HTTP
    ''' request.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initilisation d'un objet user
    ''' </summary>
    ''' <param name="IdUser">Integer : id du user</param>
    Public Sub New(IdUser As Integer)
        ' The fetch runs inside the constructor, so creating an instance this way is a blocking
        ' network call.
        Dim Client As RestClient = New RestClient(Variable_GLPI.GLPI_API_URL & "/User/" & IdUser)

        Dim Request As RestRequest = New RestRequest(Method.GET)
        Request.AddHeader("Accept", "application/json")
        Request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        Request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        Dim Response As IRestResponse
        Response = Nothing

        Try
            Response = Client.Execute(Request)

            Select Case Response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' Deserializes into a temporary instance, then copies ten fields onto Me;
                    ' every other property, such as password dates, profiles_id or links, keeps
                    ' its default of 0 or Nothing.
                    Dim user = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_User)(Response.Content.ToString())
                    Me.id = user.id
                    Me.name = user.name
                    Me.phone = user.phone
                    Me.phone2 = user.phone2
                    Me.comment = user.comment
                    Me.end_date = user.end_date
                    Me.firstname = user.firstname
                    Me.locations_id = user.locations_id
                    Me.realname = user.realname
                    Me.entities_id = user.entities_id
                ' On bad request or unauthorized, the body is logged and the instance keeps its
                ' defaults. Other non-OK statuses do the same with no log, so id staying 0 is the
                ' only sign the load did not happen.
                Case Net.HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Response.Content.ToString)
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' Same failure path as SearchEmail: log, then throw ArgumentException, so the New
            ' expression fails and no instance reaches the caller.
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, ""))
        End Try
    End Sub
End Class

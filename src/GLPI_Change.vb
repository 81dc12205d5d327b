' Models three GLPI REST items and sends them to the API with RestSharp: a change, a link from a
' change to another item, and a link from a change to a ticket. Each class serializes itself
' inside the input member of a GLPI_Input wrapper. Every request reads GLPI_API_URL,
' GLPI_API_APP_TOKEN and GLPI_API_SESSION_TOKEN, so these must be set before any call. Post_GLPI
' writes the server-assigned id back into the object, and GLPI_Change.Put_GLPI addresses
' /Change/{id}, so a change must be posted or loaded through the Id constructor before it can be
' updated. Exceptions are logged with Ecriture_Log and rethrown as ArgumentException.
Imports System.Net
Imports System.Reflection
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

''' <summary>
''' Change record whose property names serve as the JSON keys for the /Change endpoint, both when
''' sending and when deserializing the GET reply.
''' </summary>
Public Class GLPI_Change

    ''' <summary>
    ''' Stays 0 until Post_GLPI or the Id constructor fills it, and because default values are
    ''' skipped when serializing, a zero id is never written into a body.
    ''' </summary>
    Property id As Integer
    Property name As String
    Property entities_id As Integer
    Property is_recursive As Integer
    Property is_deleted As Integer
    Property status As Integer
    Property content As String
    Property date_mod As String
    Property [date] As String
    Property solvedate As String
    Property closedate As String
    Property time_to_resolve As String
    Property users_id_recipient As Integer
    Property users_id_lastupdater As Integer
    Property urgency As Integer
    Property impact As Integer
    Property priority As Integer
    Property itilcategories_id As Integer
    ''' <summary>
    ''' Declared without a type, so these are Object; left as Nothing they are dropped from request
    ''' bodies.
    ''' </summary>
    Property impactcontent
    Property controlistcontent
    Property rolloutplancontent
    Property backoutplancontent
    Property checklistcontent
    Property global_validation As Integer
    Property validation_percent As Integer
    Property actiontime As Integer
    Property begin_waiting_date
    Property waiting_duration As Integer
    Property close_delay_stat As Integer
    Property solve_delay_stat As Integer
    Property date_creation As String
    ''' <summary>
    ''' Neither set nor copied anywhere in this class, so it stays Nothing and is omitted from
    ''' posted bodies.
    ''' </summary>
    Property links As Link()

    ''' <summary>
    ''' Creates the change from the current property values. On 200 or 201, a reply of {"id":15}
    ''' sets id to 15 and returns "ID15". On 400 or 401 the body is logged and a French message is
    ''' returned. Any other status returns its enum name, such as "NotFound", without setting id.
    ''' </summary>
    Public Function Post_GLPI() As String

        Dim client As New RestClient(GLPI_API_URL & "/Change")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing

        ' The app token travels as a header while the session token travels in the query string;
        ' both come from shared values.
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Pour un objet imbriqué
        Dim InputBody As New GLPI_Input
        ' With the settings below, Nothing and zero-valued properties are left out, so a new
        ' change with only name and status = 1 set sends just those two keys under input.
        InputBody.input = Me

        'Ignore les méthodes vides
        Dim ChangeSettings = New JsonSerializerSettings() With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        'On converti l'objet en Json
        request.AddJsonBody(JsonConvert.SerializeObject(InputBody, Formatting.Indented, ChangeSettings))

        Try
            ' Exceptions raised while executing or parsing go to the Catch; this includes a reply
            ' without an "id" key, where GetValue returns Nothing and ToString throws.
            response = client.Execute(request)

            Select Case response.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.Created
                    Dim ParsedResponse As JObject = JObject.Parse(response.Content)

                    ' Val turns the id text into a number, e.g. "15" becomes 15, and storing it
                    ' lets a later Put_GLPI address /Change/15.
                    Me.id = Val(ParsedResponse.GetValue("id").ToString)

                    Post_GLPI = "ID" & ParsedResponse.GetValue("id").ToString

                Case HttpStatusCode.BadRequest
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
                    Post_GLPI = "Erreur de requête"
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
                    Post_GLPI = "Accès non autorisé"
                Case Else
                    Post_GLPI = response.StatusCode.ToString
            End Select

        Catch ex As Exception
            ' The exception is logged with the current id and a new ArgumentException is thrown
            ' without the original as InnerException; its message includes ex.Message only when
            ' DEBUG_Appli is on.
            Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", $"Erreur ID{Me.id}")
            If My.Settings.DEBUG_Appli Then Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", ex.Message)
            Throw New ArgumentException($"{ToString()} {MethodBase.GetCurrentMethod().Name} - Erreur ID{Me.id}{IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, "")}")
        End Try

    End Function

    ''' <summary>
    ''' Sends the current values to /Change/{id}, so id must already hold the server id. Because
    ''' zero values are skipped, a property cannot be reset to 0 this way: setting is_recursive = 0
    ''' simply leaves it out of the body.
    ''' </summary>
    Public Sub Put_GLPI()

        Dim client As New RestClient(GLPI_API_URL & "/Change/" & Me.id.ToString)
        Dim request As New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Pour un objet imbriqué
        Dim InputBody As New GLPI_Input
        InputBody.input = Me

        'Ignore les méthodes vides
        Dim ChangeSettings = New JsonSerializerSettings() With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        'On converti l'objet en Json
        request.AddJsonBody(JsonConvert.SerializeObject(InputBody, Formatting.Indented, ChangeSettings))

        Try
            response = client.Execute(request)

            ' Only 200 counts as success. Any other status is logged and thrown here, then caught
            ' by the Catch below. The caller therefore receives an ArgumentException in which the
            ' status name appears only when DEBUG_Appli is on.
            Select Case response.StatusCode
                Case HttpStatusCode.OK
                Case Else
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
                    Throw New Exception(response.StatusCode.ToString)
            End Select

        Catch ex As Exception
            Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", $"Erreur ID{Me.id}")
            If My.Settings.DEBUG_Appli Then Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", ex.Message)
            Throw New ArgumentException($"{ToString()} {MethodBase.GetCurrentMethod().Name} - Erreur ID{Me.id}{IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, "")}")
        End Try

    End Sub

    ''' <summary>
    ''' Parameterless constructor used to build a new change before Post_GLPI; it also gives the
    ''' deserializer in the Id constructor a way to create an instance without sending a request.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Requête dans GLPI pour avoir les informations sur un changement
    ''' </summary>
    ''' <param name="Id">ID du changement à interroger dans GLPI</param>
    Sub New(Id As Integer)

        ' Id is appended directly to the path, so 42 targets GLPI_API_URL/Change/42.
        Dim client As RestClient = New RestClient(GLPI_API_URL & "/Change/" & Id)
        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim response As IRestResponse = Nothing


        Try
            response = client.Execute(request)

            ' Non-200 replies are only logged, not thrown, leaving the object with id 0 and
            ' default values; callers can test id to tell whether the load succeeded.
            Select Case response.StatusCode
                Case HttpStatusCode.OK
                    ' The body is used through late binding.
                    ' Only the fields copied below are filled; all others keep their defaults.
                    Dim json As Object = JsonConvert.DeserializeObject(Of GLPI_Change)(response.Content.ToString())
                    ' A Put_GLPI on a change loaded this way omits entities_id, urgency, impact
                    ' and the other uncopied fields from its body, since their zero or Nothing
                    ' values are skipped.
                    Me.id = json.id
                    Me.name = json.name
                    Me.status = json.status
                    Me.priority = json.priority
                    Me.content = json.content
                    Me.date = json.date
                    Me.solvedate = json.solvedate
                    Me.closedate = json.closedate
                    Me.time_to_resolve = json.time_to_resolve
                    Me.users_id_recipient = json.users_id_recipient
                    Me.itilcategories_id = json.itilcategories_id
                    Me.is_recursive = json.is_recursive

                Case HttpStatusCode.BadRequest
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
                Case Else
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
            End Select

        Catch ex As Exception
            ' The log and message use the requested Id parameter, because Me.id may not have been
            ' filled yet.
            Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", $"Erreur ID{Id}")
            If My.Settings.DEBUG_Appli Then Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", ex.Message)
            Throw New ArgumentException($"{ToString()} {MethodBase.GetCurrentMethod().Name} - Erreur ID{Id}{IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, "")}")
        End Try
    End Sub

End Class

''' <summary>
''' Link between a change (changes_id) and another item named by itemtype and items_id, created
''' through /Change_Item.
''' </summary>
Public Class GLPI_ItemChange

    Property id As Integer
    Property changes_id As Integer
    Property itemtype As String
    Property items_id As Integer
    Property links As Link()

    ''' <summary>
    ''' Follows the same flow as GLPI_Change.Post_GLPI, except that only 201 Created counts as
    ''' success. A 200 reply falls to Case Else, returns "OK" and leaves id at 0.
    ''' </summary>
    Public Function Post_GLPI() As String

        Dim client As New RestClient(GLPI_API_URL & "/Change_Item")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Pour un objet imbriqué
        Dim InputBody As New GLPI_Input
        ' Both ids must be non-zero to be sent at all, since the ignore settings drop zero values.
        InputBody.input = Me

        'Ignore les méthodes vides
        Dim ChangeSettings = New JsonSerializerSettings() With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        'On converti l'objet en Json
        request.AddJsonBody(JsonConvert.SerializeObject(InputBody, Formatting.Indented, ChangeSettings))

        Try
            response = client.Execute(request)

            Select Case response.StatusCode
                Case HttpStatusCode.Created
                    Dim ParsedResponse As JObject = JObject.Parse(response.Content)

                    Me.id = Val(ParsedResponse.GetValue("id").ToString)

                    Post_GLPI = "ID" & ParsedResponse.GetValue("id").ToString

                Case HttpStatusCode.BadRequest
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
                    Post_GLPI = "Erreur de requête"
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
                    Post_GLPI = "Accès non autorisé"
                Case Else
                    Post_GLPI = response.StatusCode.ToString
            End Select

        Catch ex As Exception
            Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", $"Erreur ID{Me.id}")
            If My.Settings.DEBUG_Appli Then Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", ex.Message)
            Throw New ArgumentException($"{ToString()} {MethodBase.GetCurrentMethod().Name} - Erreur ID{Me.id}{IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, "")}")
        End Try

    End Function

End Class

''' <summary>
''' Link between a change and a ticket, created through /Change_Ticket from changes_id and
''' tickets_id.
''' </summary>
Public Class GLPI_Change_Ticket

    Property id As Integer
    Property changes_id As Integer
    Property tickets_id As Integer
    Property links As Link()

    ''' <summary>
    ''' Success again requires 201 Created, and a created link returns "ID" plus its new id. The
    ''' other statuses and exceptions are handled exactly as in GLPI_ItemChange.Post_GLPI.
    ''' </summary>
    Public Function Post_GLPI() As String

        Dim client As New RestClient(GLPI_API_URL & "/Change_Ticket")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Pour un objet imbriqué
        Dim InputBody As New GLPI_Input
        InputBody.input = Me

        'Ignore les méthodes vides
        Dim ChangeSettings = New JsonSerializerSettings() With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        'On converti l'objet en Json
        request.AddJsonBody(JsonConvert.SerializeObject(InputBody, Formatting.Indented, ChangeSettings))

        Try
            response = client.Execute(request)

            Select Case response.StatusCode
                Case HttpStatusCode.Created
                    Dim ParsedResponse As JObject = JObject.Parse(response.Content)

                    ' The stored id is the id of the link record itself, not the change or the
                    ' ticket.
                    Me.id = Val(ParsedResponse.GetValue("id").ToString)

                    Post_GLPI = "ID" & ParsedResponse.GetValue("id").ToString

                Case HttpStatusCode.BadRequest
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
                    Post_GLPI = "Erreur de requête"
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log($"{MethodBase.GetCurrentMethod().Name}", response.Content.ToString)
                    Post_GLPI = "Accès non autorisé"
                Case Else
                    Post_GLPI = response.StatusCode.ToString
            End Select

        Catch ex As Exception
            Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", $"Erreur ID{Me.id}")
            If My.Settings.DEBUG_Appli Then Ecriture_Log($"{ToString()} {MethodBase.GetCurrentMethod().Name}", ex.Message)
            Throw New ArgumentException($"{ToString()} {MethodBase.GetCurrentMethod().Name} - Erreur ID{Me.id}{IIf(My.Settings.DEBUG_Appli, ": " + ex.Message, "")}")
        End Try

    End Function

End Class

Imports Newtonsoft.Json
Imports RestSharp
Imports System.Net

''' <summary>
''' Wraps the GLPI REST API through RestSharp: it opens and closes sessions, switches active
''' entities, and reads IP and MAC addresses, network ports, port-to-port links and rack or
''' enclosure contents for one device. F_GLPI_InitSession has to run first, because every later
''' request reads GLPI_API_SESSION_TOKEN and GLPI_API_APP_TOKEN from module-level globals shared
''' with the rest of the program. The query functions follow one path: build a RestRequest with
''' searchText filters, deserialize the JSON array with Json.NET, filter again on the exact owner
''' id, and turn what is left into a comma-joined string or a DataTable. Deeper details come from
''' the constructors of GLPI_ classes that take an id. The F_SearchGLPI_ helpers keep reference
''' records in global lists, so repeated lookups reuse one object.
''' </summary>
Module Fonctions_GLPI

    ''' <summary>
    ''' Must run before any other call in this module, because it stores the session token that
    ''' every request below sends. Returns "OK" on success, a French message on 400 or 401, and
    ''' Nothing for any other status.
    ''' </summary>
    Public Function F_GLPI_InitSession() As String
        ' No session token exists yet at this point. Only the app token and the user token go with
        ' this call, which is why it has to come before every other request in the module.
        Dim client As New RestClient(GLPI_API_URL & "/initSession")
        Dim request As New RestRequest(Method.GET)

        ' Declared before the Try so that the Catch block can read the response body.
        Dim queryresult As IRestResponse = Nothing

        ' Asks for JSON, which the JsonConvert.DeserializeObject calls depend on. Every request in
        ' this module sends the same header.
        request.AddHeader("Accept", "application/json")
        ' Every request in the module sends the app-token header, alongside either a user token or
        ' a session token.
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        ' GLPI_API_USER_TOKEN is what separates this call from F_GLPI_InitSession_AdmUSR, which is
        ' otherwise built the same way but sends GLPI_API_ADMUSER_TOKEN.
        request.AddQueryParameter("user_token", GLPI_API_USER_TOKEN)
        ' get_full_session makes the response carry the whole session, which is deserialized into
        ' GLPI_API_SESSION.
        request.AddQueryParameter("get_full_session", "True")

        Try
            ' RestSharp's Execute reports HTTP error statuses through StatusCode rather than by
            ' throwing, so 400 and 401 reach the Select below and do not reach the Catch.
            queryresult = client.Execute(request)

            Select Case queryresult.StatusCode
                Case HttpStatusCode.OK
                    ' Both globals are replaced. A session that was already open is not closed
                    ' here, so call F_GLPI_Kill_Session first if one exists.
                    GLPI_API_SESSION = JsonConvert.DeserializeObject(Of GLPI_Session)(queryresult.Content.ToString)
                    ' session_token is taken from the parsed session and kept as a plain String,
                    ' because each later request adds it as a query parameter.
                    GLPI_API_SESSION_TOKEN = GLPI_API_SESSION.session_token.ToString
                    ' The token itself is not returned; later calls read it from
                    ' GLPI_API_SESSION_TOKEN.
                    Return queryresult.StatusCode.ToString
                Case HttpStatusCode.BadRequest
                    ' Logs the server's raw body under this method's name. The name is taken by
                    ' reflection, so the log entry follows the function even if it is renamed.
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    ' Callers tell failure from success by comparing against "OK", so these French
                    ' texts are only for display.
                    Return "Erreur de requête"
                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Return "Accès non autorisé"
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
            ' Rethrows after logging, unlike the list functions below, which swallow errors and
            ' return empty results.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Opens a second session with the admin user token and returns its token without touching the
    ''' global session. The error texts come back through the same String, so callers must tell a
    ''' token apart from "Erreur de requête" or "Accès non autorisé". Any other status returns
    ''' Nothing. Close this session with F_GLPI_Kill_Session(token).
    ''' </summary>
    Public Function F_GLPI_InitSession_AdmUSR() As String
        ' Same request as F_GLPI_InitSession apart from the token it sends and where the result
        ' goes.
        Dim client As New RestClient(GLPI_API_URL & "/initSession")
        Dim request As New RestRequest(Method.GET)

        ' Kept local, so the parsed session is dropped once its token is read and GLPI_API_SESSION
        ' keeps describing the user session.
        Dim session As GLPI_Session
        Dim queryresult As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        ' The admin token is the only difference in the request from the ordinary session opener.
        request.AddQueryParameter("user_token", GLPI_API_ADMUSER_TOKEN)
        request.AddQueryParameter("get_full_session", "True")

        Try
            queryresult = client.Execute(request)

            Select Case queryresult.StatusCode
                Case HttpStatusCode.OK
                    session = JsonConvert.DeserializeObject(Of GLPI_Session)(queryresult.Content.ToString)
                    ' Only the token leaves this function. None of the requests in this module
                    ' take it as a parameter, so a caller has to pass it back explicitly, for
                    ' example to F_GLPI_Kill_Session.
                    Return session.session_token.ToString

                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Return "Erreur de requête"

                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Return "Accès non autorisé"

            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' An empty token closes the global session. Pass a token to close another session, such as one
    ''' from F_GLPI_InitSession_AdmUSR. The global token variable is not cleared afterwards.
    ''' </summary>
    Public Function F_GLPI_Kill_Session(Optional session_token As String = "") As Boolean
        ' Each call builds its own client and request; nothing is shared with the other functions
        ' except the global tokens.
        Dim client As New RestClient(GLPI_API_URL & "/killSession")
        Dim request As New RestRequest(Method.GET)

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)

        ' Nothing and "" both take this branch, because VB's string = treats Nothing as equal to
        ' the empty string.
        If session_token = "" Then
            request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Else
            request.AddQueryParameter("session_token", session_token)
        End If

        Try
            ' The response status is not read, so True is returned whatever the server answers.
            ' Only an exception from Execute stops it.
            client.Execute(request)

            Return True

        Catch ex As Exception
            ' Rethrows without logging, unlike the session-opening functions, which write the
            ' response body to the log first.
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' "all" is the default and is sent unchanged as the entities_id parameter. Both session and
    ''' user tokens are sent. Returns "OK" on success; statuses other than 400 and 401 return
    ''' Nothing.
    ''' </summary>
    Public Function F_GLPI_ChangeActiveEntities(Optional entities_id As String = "all") As String
        Dim client As New RestClient(GLPI_API_URL & "/changeActiveEntities")
        Dim request As New RestRequest(Method.GET)

        Dim queryresult As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        ' Needs an open session, because the token comes from the global that F_GLPI_InitSession
        ' sets.
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        request.AddQueryParameter("user_token", GLPI_API_USER_TOKEN)
        ' The value travels as text, so a single entity id is given as its string form, for
        ' example "3", and "all" needs no conversion.
        request.AddQueryParameter("entities_id", entities_id)


        Try
            queryresult = client.Execute(request)

            Select Case queryresult.StatusCode
                Case HttpStatusCode.OK
                    ' Success changes the active entities only on the server. GLPI_API_SESSION is
                    ' not updated, so it still holds the entity data read at login.
                    Return queryresult.StatusCode.ToString
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Return "Erreur de requête"
                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Return "Accès non autorisé"

            End Select


        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' With mainitem True, addresses are searched by their owning device
    ''' (mainitemtype/mainitems_id) and returned bare. With False, they are searched by their direct
    ''' owner, normally a NetworkName, and each gets "/mask - gateway" appended. CIDR chooses
    ''' between a prefix length ("/24") and the dotted mask.
    ''' </summary>
    Public Function F_ListGLPI_IPAddress(itemtype As String, items_id As Integer, Optional mainitem As Boolean = True, Optional CIDR As Boolean = True) As String
        ' One search request is made here; when mainitem is False, F_GLPI_MasquePasserelle adds
        ' further loads for each matched address.
        Dim client As New RestClient(GLPI_API_URL & "/IPAddress")
        Dim request As New RestRequest(Method.GET)

        Dim queryresult As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' mainitem picks which pair of owner columns the searchText filter applies to, and the
        ' loop below checks that same pair again.
        If mainitem Then
            request.AddQueryParameter("searchText[mainitemtype]", itemtype)
            request.AddQueryParameter("searchText[mainitems_id]", items_id)
        Else
            request.AddQueryParameter("searchText[itemtype]", itemtype)
            request.AddQueryParameter("searchText[items_id]", items_id)
        End If

        ' Starts as Nothing and is only appended to with &=, which treats Nothing as an empty
        ' string, so the first address needs no special case.
        Dim str_IPAddress As String

        Try
            'Execution de la request
            queryresult = client.Execute(request)

            Select Case queryresult.StatusCode
                Case HttpStatusCode.OK
                    ' An empty JSON array makes the loop below do nothing, which leaves the result
                    ' Nothing.
                    Dim Result_IPAddress() As GLPI_IPAddress = JsonConvert.DeserializeObject(Of GLPI_IPAddress())(queryresult.Content.ToString)
                    For Each item As GLPI_IPAddress In Result_IPAddress
                        If mainitem Then
                            ' The searchText result is checked again for the exact id, so only
                            ' addresses of this item are kept.
                            If item.mainitems_id = items_id Then
                                str_IPAddress &= item.name & ", "
                            End If
                        Else
                            If item.items_id = items_id Then
                                str_IPAddress &= item.name & "/" & F_GLPI_MasquePasserelle(item.items_id, CIDR) & ", "
                            End If
                        End If
                    Next

                    ' Drops the trailing ", ". When nothing matched, the string is still Nothing,
                    ' which compares equal to "", so Nothing is returned.
                    If str_IPAddress <> "" Then str_IPAddress = Mid(str_IPAddress, 1, str_IPAddress.Length - 2)

                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    ' Error branches set "" explicitly, while a successful reply with no match
                    ' leaves Nothing. Callers that compare with = "" see both the same way.
                    str_IPAddress = ""

                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    str_IPAddress = ""

                ' Every status other than 200, 400 and 401 lands here, for example 404 or 500, so
                ' a failed HTTP reply always yields "".
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    str_IPAddress = ""

            End Select

        Catch ex As Exception
            ' Any failure, including one thrown while building the mask, gives "" instead of an
            ' exception.
            Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur GET GLPI")
            ' The exception text goes to the log only when the DEBUG_Appli setting is on;
            ' otherwise only the generic line above is written.
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            str_IPAddress = ""
        End Try

        Return str_IPAddress
    End Function

    ''' <summary>
    ''' Walks from the NetworkName to its NetworkPort, then to the plugin field record of that port,
    ''' and returns "mask - gateway". Each step is a separate object load.
    ''' </summary>
    Public Function F_GLPI_MasquePasserelle(networkname_id As Integer, Optional CIDR As Boolean = True) As String
        Dim str_MasquePasserelle As String
        ' Loads the NetworkName by id; its items_id is then treated as the id of the NetworkPort
        ' that owns it.
        Dim Interface_reseaux As New GLPI_NetworkName(networkname_id)

        ' The port is loaded only to get its id for the plugin field lookup on the next line.
        Dim Port_reseaux As New GLPI_NetworkPort(Interface_reseaux.items_id)
        ' The plugin record is looked up by the pair ("NetworkPort", port id), not by the
        ' NetworkName id.
        Dim Port_reseaux_liaison As New GLPI_PluginFieldsNetworkPortTypeliaison("NetworkPort", Port_reseaux.id)
        If IsNothing(Port_reseaux_liaison) Then
            str_MasquePasserelle = ""
        Else
            ' Only a Nothing mask is caught here. An empty-string mask goes on to
            ' F_Convert_MasqueToDecimale, which returns it unchanged, giving " - gateway".
            If IsNothing(Port_reseaux_liaison.masquedesousrseaufield) Then
                ' A missing mask is shown as "xx" so that the gateway still appears in its place.
                str_MasquePasserelle = "xx" & " - " & Port_reseaux_liaison.passerellefield
            Else
                If CIDR Then
                    str_MasquePasserelle = F_Convert_MasqueToDecimale(Port_reseaux_liaison.masquedesousrseaufield) & " - " & Port_reseaux_liaison.passerellefield
                Else
                    str_MasquePasserelle = Port_reseaux_liaison.masquedesousrseaufield & " - " & Port_reseaux_liaison.passerellefield
                End If
            End If
        End If
        Return str_MasquePasserelle
    End Function

    ''' <summary>
    ''' Turns a dotted mask into a prefix length as a string. Anything that does not split into
    ''' exactly four parts, such as an already numeric "24", is returned unchanged.
    ''' </summary>
    Public Function F_Convert_MasqueToDecimale(masque As String) As String
        Dim masquearray() As String = masque.Split(".")
        If masquearray.Count = 4 Then
            Return (F_SumBinary(CInt(masquearray(0))) + F_SumBinary(CInt(masquearray(1))) + F_SumBinary(CInt(masquearray(2))) + F_SumBinary(CInt(masquearray(3)))).ToString
        Else
            Return masque
        End If


    End Function

    ''' <summary>
    ''' Counts the 1 bits of dec by halving it again and again: each pass reads the remainder mod 2
    ''' as the lowest bit, then drops that bit. Zero skips the loop and returns 0, the function's
    ''' default value.
    ''' </summary>
    Public Function F_SumBinary(dec As Integer) As Integer
        Dim bit As Integer

        While dec <> 0
            ' An even value has a low bit of 0 and an odd value a low bit of 1.
            If dec Mod 2 = 0 Then
                bit = 0
            Else
                bit = 1
            End If
            ' Integer division removes the bit just read. For 240 the sequence is 240, 120, 60,
            ' 30, 15, 7, 3, 1, 0, with remainders 0, 0, 0, 0, 1, 1, 1, 1.
            dec \= 2
            ' F_SumBinary is the function's implicit return variable and starts at 0, so the total
            ' here is what the function returns when the loop ends; for 240 that is 4.
            F_SumBinary += bit
        End While

    End Function

    ''' <summary>
    ''' Returns a comma-separated MAC list for all ports owned by the item, for example
    ''' "aa:bb:cc:dd:ee:01, aa:bb:cc:dd:ee:02". The result is "" on error and Nothing when no port
    ''' matches.
    ''' </summary>
    Public Function F_ListGLPI_MACAddress(itemtype As String, items_id As Integer) As String
        'Préparation de la requête
        Dim client As New RestClient(GLPI_API_URL & "/NetworkPort")
        ' Sends one request only; the MACs come straight from the port records, with no further
        ' loads.
        Dim request As New RestRequest(Method.GET)

        Dim queryresult As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Filters ports by their owner item, the same searchText pair that F_ListGLPI_NetworkPort
        ' and F_ListGLPI_Connection use.
        request.AddQueryParameter("searchText[itemtype]", itemtype)
        request.AddQueryParameter("searchText[items_id]", items_id)

        ' Nothing until the first MAC is appended with &=.
        Dim str_macaddress As String

        Try
            'Execution de la request
            queryresult = client.Execute(request)

            Select Case queryresult.StatusCode
                Case HttpStatusCode.OK
                    Dim Result_Port() As GLPI_NetworkPort = JsonConvert.DeserializeObject(Of GLPI_NetworkPort())(queryresult.Content.ToString)
                    For Each item As GLPI_NetworkPort In Result_Port
                        ' The searchText result is checked again for the exact owner id.
                        If item.items_id = items_id Then
                            ' MACs appear in the order the server returned the ports, with no
                            ' sorting or de-duplication, so two ports that share a MAC list it
                            ' twice.
                            str_macaddress &= item.mac & ", "
                        End If
                    Next

                    ' Mid is 1-based. Taking Length - 2 characters from position 1 removes only
                    ' the final ", ".
                    If str_macaddress <> "" Then str_macaddress = Mid(str_macaddress, 1, str_macaddress.Length - 2)

                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    str_macaddress = ""

                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    str_macaddress = ""

                ' Every other status also gives "", so an empty string alone does not tell a
                ' failure apart from an item with empty MACs.
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    str_macaddress = ""

            End Select


        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur GET GLPI")
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            str_macaddress = ""
        End Try

        Return str_macaddress
    End Function

    ''' <summary>
    ''' entities_id -1 means no entity filter. Returns Nothing on any error or non-OK status, and an
    ''' empty list when no port matches, so callers must test for Nothing before iterating.
    ''' </summary>
    Public Function F_ListGLPI_NetworkPort(itemtype As String, items_id As Integer, Optional entities_id As Integer = -1) As List(Of GLPI_NetworkPort)
        'Préparation de la requête
        Dim client As New RestClient(GLPI_API_URL & "/NetworkPort")
        ' This is the only list function that returns the port records themselves rather than
        ' formatted text.
        Dim request As New RestRequest(Method.GET)

        Dim queryresult As IRestResponse = Nothing

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        request.AddQueryParameter("searchText[itemtype]", itemtype)
        request.AddQueryParameter("searchText[items_id]", items_id)
        ' -1 is the marker for no filter, so an entities_id of 0 is still sent as a real filter
        ' value.
        If entities_id <> -1 Then request.AddQueryParameter("searchText[entities_id]", entities_id)


        Try
            'Execution de la request
            queryresult = client.Execute(request)

            Select Case queryresult.StatusCode
                Case HttpStatusCode.OK
                    ' Parsed as a List rather than an array so that FindAll can filter it. The
                    ' returned list is new and holds the same port objects.
                    Dim Result_Port As List(Of GLPI_NetworkPort) = JsonConvert.DeserializeObject(Of List(Of GLPI_NetworkPort))(queryresult.Content.ToString)
                    ' Filtered again by exact items_id, since only exact owners should be
                    ' returned.
                    Return Result_Port.FindAll(Function(x As GLPI_NetworkPort) x.items_id = items_id)
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    ' Nothing here, set against an empty list on success, is how callers tell a
                    ' failed query from an item that has no ports.
                    Return Nothing

                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Return Nothing
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Return Nothing

            End Select
        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur GET GLPI")
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns one comma-separated string of links for the item's ports, for example "Port n°1 sur
    ''' sw-a port n° 24, Port n°2 sur pc-b port n° 1". The cost is one port query, two link queries
    ''' per port, and two object loads per link.
    ''' </summary>
    Public Function F_ListGLPI_Connection(itemtype As String, items_id As Integer, Optional entities_id As Integer = -1) As String
        'Préparation de la requête
        Dim client As New RestClient(GLPI_API_URL & "/NetworkPort")
        ' The first request lists the item's ports; the request and client variables are then
        ' reused for the link queries made for each port.
        Dim request As New RestRequest(Method.GET)

        Dim queryresult As IRestResponse = Nothing


        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        request.AddQueryParameter("searchText[itemtype]", itemtype)
        request.AddQueryParameter("searchText[items_id]", items_id)
        ' The optional entity filter works as in F_ListGLPI_NetworkPort, with -1 meaning no
        ' filter.
        If entities_id <> -1 Then request.AddQueryParameter("searchText[entities_id]", entities_id)

        ' Starts as Nothing and grows with &= for each recognised link, in either direction.
        Dim Varconnection As String

        Try
            'Execution de la request
            queryresult = client.Execute(request)

            Select Case queryresult.StatusCode
                Case HttpStatusCode.OK
                    ' Only the ports of the item; the links of each port are fetched inside the
                    ' loop.
                    Dim Result_Port() As GLPI_NetworkPort = JsonConvert.DeserializeObject(Of GLPI_NetworkPort())(queryresult.Content.ToString)
                    Dim Result_Port_NetworkPort() As GLPI_NetworkPort_NetworkPort
                    For Each Port As GLPI_NetworkPort In Result_Port
                        ' Ports whose owner id is not exactly items_id are skipped, so they
                        ' trigger no link queries.
                        If Port.items_id = items_id Then
                            '################# Sens du lien 1 vers 2 ################
                            client = New RestClient(GLPI_API_URL & "/NetworkPort_NetworkPort")
                            ' A new client and request replace the outer ones, since the outer
                            ' port list is already parsed and no longer needs them.
                            request = New RestRequest(Method.GET)

                            request.AddHeader("Accept", "application/json")
                            request.AddHeader("app-token", GLPI_API_APP_TOKEN)
                            request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
                            ' Links where this port is stored as the first end. The query after
                            ' this loop covers the opposite column.
                            request.AddQueryParameter("searchText[networkports_id_1]", Port.id)

                            ' This reply's status is not checked before parsing. A body that is
                            ' not a JSON array makes DeserializeObject throw, which ends the whole
                            ' function in the outer Catch and returns "", dropping the links
                            ' gathered so far.
                            queryresult = client.Execute(request)
                            Result_Port_NetworkPort = JsonConvert.DeserializeObject(Of GLPI_NetworkPort_NetworkPort())(queryresult.Content.ToString)

                            For Each Port1_Port2 As GLPI_NetworkPort_NetworkPort In Result_Port_NetworkPort
                                ' The exact check on networkports_id_1 keeps only links stored
                                ' with this port as the first end; the far end is then
                                ' networkports_id_2.
                                If Port1_Port2.networkports_id_1 = Port.id Then
                                    ' The far port is loaded to learn its owner type, its owner id
                                    ' and its logical number.
                                    Dim idport_link As New GLPI_NetworkPort(Port1_Port2.networkports_id_2)
                                    ' LCase makes the type match case-insensitive. Only these six
                                    ' owner types are rendered; a link to any other type is left
                                    ' out of the string without notice.
                                    Select Case LCase(idport_link.itemtype)
                                        Case "networkequipment"
                                            ' Each branch loads the owning device by
                                            ' idport_link.items_id only to read its name; the six
                                            ' branches differ only in the class they build.
                                            Dim E_reseau_link As New GLPI_NetworkEquipment(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & E_reseau_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "computer"
                                            Dim Computer_link As New GLPI_Computer(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & Computer_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "peripheral"
                                            Dim Peripheral_link As New GLPI_Peripheral(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & Peripheral_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "pdu"
                                            Dim PDU_link As New GLPI_PDU(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & PDU_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "phone"
                                            Dim Phone_link As New GLPI_Phone(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & Phone_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "enclosure"
                                            Dim Enclosure_link As New GLPI_Enclosure(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & Enclosure_link.name & " port n° " & idport_link.logical_number & ", "
                                    End Select
                                End If
                            Next

                            '################# Sens du lien 2 vers 1 ################
                            client = New RestClient(GLPI_API_URL & "/NetworkPort_NetworkPort")
                            request = New RestRequest(Method.GET)

                            request.AddHeader("Accept", "application/json")
                            request.AddHeader("app-token", GLPI_API_APP_TOKEN)
                            request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
                            ' Second pass over the same link table with the columns swapped, so a
                            ' link is found whichever column holds this port.
                            request.AddQueryParameter("searchText[networkports_id_2]", Port.id)

                            queryresult = client.Execute(request)
                            Result_Port_NetworkPort = JsonConvert.DeserializeObject(Of GLPI_NetworkPort_NetworkPort())(queryresult.Content.ToString)

                            For Each Port1_Port2 As GLPI_NetworkPort_NetworkPort In Result_Port_NetworkPort
                                ' Here this port is the second end, so the far port id comes from
                                ' networkports_id_1.
                                If Port1_Port2.networkports_id_2 = Port.id Then
                                    Dim idport_link As New GLPI_NetworkPort(Port1_Port2.networkports_id_1)
                                    ' Uses the same six owner types and the same text format as
                                    ' the first pass, so the output does not show which way a link
                                    ' was stored.
                                    Select Case LCase(idport_link.itemtype)
                                        Case "networkequipment"
                                            Dim E_reseau_link As New GLPI_NetworkEquipment(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & E_reseau_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "computer"
                                            Dim Computer_link As New GLPI_Computer(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & Computer_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "peripheral"
                                            Dim Peripheral_link As New GLPI_Peripheral(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & Peripheral_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "pdu"
                                            Dim PDU_link As New GLPI_PDU(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & PDU_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "phone"
                                            Dim Phone_link As New GLPI_Phone(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & Phone_link.name & " port n° " & idport_link.logical_number & ", "
                                        Case "enclosure"
                                            Dim Enclosure_link As New GLPI_Enclosure(idport_link.items_id)
                                            Varconnection &= "Port n°" & Port.logical_number & " sur " & Enclosure_link.name & " port n° " & idport_link.logical_number & ", "
                                    End Select
                                End If
                            Next

                        End If
                    Next

                    ' Mid with length minus 2 drops the trailing ", ". If nothing matched, the
                    ' variable is still Nothing, which VB compares equal to "". The trim is then
                    ' skipped and Nothing is returned.
                    If Varconnection <> "" Then Varconnection = Mid(Varconnection, 1, Varconnection.Length - 2)
                ' Error statuses give "", while a successful reply with no recognised links gives
                ' Nothing.
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Varconnection = ""
                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Varconnection = ""
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)
                    Varconnection = ""
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur GET GLPI")
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Varconnection = ""
        End Try

        Return Varconnection

    End Function

    ''' <summary>
    ''' Builds one row per link of each Ethernet port of the item. The server cost is one port
    ''' query, plus one name query per port when IPs are shown, plus two link queries per port, plus
    ''' one object load per link end.
    ''' </summary>
    Public Function F_GLPI_Connection(itemtype As String, items_id As Integer, Optional doe As Boolean = False, Optional entities_id As Integer = -1) As DataTable

        'Préparation de la requête
        Dim client As New RestClient(GLPI_API_URL & "/NetworkPort")
        ' The top-level port query; the IP and link queries for each port reuse these variables
        ' later.
        Dim request As New RestRequest(Method.GET)

        Dim queryresult As IRestResponse = Nothing


        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        request.AddQueryParameter("searchText[itemtype]", itemtype)
        request.AddQueryParameter("searchText[items_id]", items_id)
        ' Restricts the search to Ethernet ports; other kinds of port on the item are not listed.
        request.AddQueryParameter("searchText[instantiation_type]", "NetworkPortEthernet")
        If entities_id <> -1 Then request.AddQueryParameter("searchText[entities_id]", entities_id)

        Dim match As Boolean = False

        ' The table is built before any request and returned on every path, so callers always get
        ' its columns, possibly with no rows.
        Dim Dt_Connection As New DataTable
        ' Records whether the IP column exists. Every Rows.Add below uses it to pick the matching
        ' number of values.
        Dim donneeip As Boolean = False
        Dt_Connection.Columns.Add("Port", GetType(String))
        ' The column set depends on the exact lowercase itemtype: only "computer" and "peripheral"
        ' get an IP column, plus a MAC column when doe is set. Every Rows.Add below passes values
        ' by position, so each branch must follow this order: Port, IP, MAC, Connecté à.
        If itemtype = "computer" Or itemtype = "peripheral" Then
            ' The comparison with itemtype is case-sensitive, so "Computer" gets neither an IP nor
            ' a MAC column.
            Dt_Connection.Columns.Add("IP", GetType(String))
            donneeip = True
            ' doe only adds a column together with the IP column; for other itemtypes no MAC
            ' column appears even when doe is True.
            If doe Then
                Dt_Connection.Columns.Add("MAC", GetType(String))
            End If
        End If

        ' Example layouts: computer with doe gives four columns (Port, IP, MAC, Connecté à),
        ' computer without doe gives three, and any other itemtype gives two.
        Dt_Connection.Columns.Add("Connecté à", GetType(String))

        Try
            'Execution de la request
            queryresult = client.Execute(request)

            ' Evaluated once, on the first response. The inner requests later overwrite
            ' queryresult but do not change the branch taken.
            Select Case queryresult.StatusCode
                Case HttpStatusCode.OK
                    ' Each port in this array is handled on its own: an optional IP lookup, then
                    ' two link queries, then a fallback row if needed.
                    Dim Result_Port() As GLPI_NetworkPort = JsonConvert.DeserializeObject(Of GLPI_NetworkPort())(queryresult.Content.ToString)
                    Dim Result_Port_NetworkPort() As GLPI_NetworkPort_NetworkPort

                    For Each Port As GLPI_NetworkPort In Result_Port
                        ' Only exact owners are handled, as in the other port functions.
                        If Port.items_id = items_id Then
                            ' Reset for each port so that a port gets at most one fallback row. A
                            ' port with several links gets one row per link instead.
                            match = False
                            ' Reset to "" for each port, so a port whose IP lookup fails or finds
                            ' no name shows an empty IP cell instead of the previous port's
                            ' address.
                            Dim ipaddress As String = ""
                            'Search IP

                            If donneeip Then
                                ' Runs only when an IP column exists; other itemtypes skip this
                                ' request entirely.
                                client = New RestClient(GLPI_API_URL & "/NetworkName")
                                request = New RestRequest(Method.GET)

                                request.AddHeader("Accept", "application/json")
                                request.AddHeader("app-token", GLPI_API_APP_TOKEN)
                                request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
                                request.AddQueryParameter("searchText[itemtype]", "NetworkPort")
                                ' NetworkName records are searched by their owner: itemtype
                                ' NetworkPort with this port's id.
                                request.AddQueryParameter("searchText[items_id]", Port.id)

                                ' This inner Try keeps an IP lookup failure local: it is logged
                                ' and the port is still listed, with an empty IP.
                                Try
                                    queryresult = client.Execute(request)
                                    ' The NetworkName reply's status is not checked; a body that
                                    ' is not a JSON array throws into the inner Catch just below.
                                    Dim networkname() As GLPI_NetworkName = JsonConvert.DeserializeObject(Of GLPI_NetworkName())(queryresult.Content.ToString)

                                    ' Only the first network name of the port is used.
                                    ' F_ListGLPI_IPAddress formats it as "ip/prefix - gateway",
                                    ' because CIDR defaults to True.
                                    If networkname.Length > 0 Then
                                        ipaddress = F_ListGLPI_IPAddress("NetworkName", networkname(0).id, False)

                                    End If
                                Catch ex As Exception
                                    ' Logged under F_GLPI_Connection with its own message, "Erreur
                                    ' GET GLPI IP"; in debug mode the second entry's name gets the
                                    ' " IP" suffix.
                                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur GET GLPI IP")
                                    If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name & " IP", ex.Message)
                                End Try
                            End If

                            '################# Sens du lien 1 vers 2 ################
                            client = New RestClient(GLPI_API_URL & "/NetworkPort_NetworkPort")
                            request = New RestRequest(Method.GET)

                            request.AddHeader("Accept", "application/json")
                            request.AddHeader("app-token", GLPI_API_APP_TOKEN)
                            request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
                            request.AddQueryParameter("searchText[networkports_id_1]", Port.id)

                            ' As in F_ListGLPI_Connection, the link reply is parsed without a
                            ' status check. A parse failure here ends the function in the outer
                            ' Catch, which returns the table with the rows added so far.
                            queryresult = client.Execute(request)
                            Result_Port_NetworkPort = JsonConvert.DeserializeObject(Of GLPI_NetworkPort_NetworkPort())(queryresult.Content.ToString)

                            For Each Port1_Port2 As GLPI_NetworkPort_NetworkPort In Result_Port_NetworkPort
                                If Port1_Port2.networkports_id_1 = Port.id Then
                                    ' The far port of a link stored as (this, other); its owner
                                    ' type picks the branch below.
                                    Dim idport_link As New GLPI_NetworkPort(Port1_Port2.networkports_id_2)
                                    ' Accepts the same six owner types as F_ListGLPI_Connection. A
                                    ' link to any other type adds no row and leaves match
                                    ' unchanged.
                                    Select Case LCase(idport_link.itemtype)
                                        Case "networkequipment"
                                            Dim E_reseau_link As New GLPI_NetworkEquipment(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    ' With doe set, the local port's own MAC fills the
                                                    ' MAC column, not the MAC of the linked port.
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, E_reseau_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    ' Three values for the three-column layout (Port,
                                                    ' IP, Connecté à). Example Port cell: logical number
                                                    ' 3 and name "eth0" give "3 (eth0)".
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, E_reseau_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                ' Two values for the two-column layout used by
                                                ' itemtypes other than computer and peripheral.
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", E_reseau_link.name & " port n° " & idport_link.logical_number)
                                            End If
                                            ' Set after any recognised link in either direction;
                                            ' once set, this port gets no fallback row.
                                            match = True

                                        Case "computer"
                                            Dim Computer_link As New GLPI_Computer(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, Computer_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Computer_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                ' Same positional layout as the networkequipment
                                                ' branch; only the class that supplies the name
                                                ' differs.
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", Computer_link.name & " port n° " & idport_link.logical_number)
                                            End If
                                            match = True
                                        Case "peripheral"
                                            Dim Peripheral_link As New GLPI_Peripheral(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, Peripheral_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Peripheral_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", Peripheral_link.name & " port n° " & idport_link.logical_number)
                                            End If
                                            match = True
                                        Case "pdu"
                                            Dim PDU_link As New GLPI_PDU(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, PDU_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, PDU_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                ' The same two-column form, for a link to a PDU.
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", PDU_link.name & " port n° " & idport_link.logical_number)

                                            End If
                                            match = True
                                        Case "phone"
                                            Dim Phone_link As New GLPI_Phone(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, Phone_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Phone_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", Phone_link.name & " port n° " & idport_link.logical_number)
                                            End If
                                            match = True
                                        Case "enclosure"
                                            Dim Enclosure_link As New GLPI_Enclosure(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, Enclosure_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Enclosure_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", Enclosure_link.name & " port n° " & idport_link.logical_number)

                                            End If
                                            ' Each recognised type sets match the same way, so the
                                            ' fallback below depends only on whether some row was
                                            ' added.
                                            match = True
                                    End Select
                                End If
                            Next

                            '################# Sens du lien 2 vers 1 ################
                            client = New RestClient(GLPI_API_URL & "/NetworkPort_NetworkPort")
                            request = New RestRequest(Method.GET)

                            request.AddHeader("Accept", "application/json")
                            request.AddHeader("app-token", GLPI_API_APP_TOKEN)
                            request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
                            ' Second direction: links stored with this port as networkports_id_2.
                            ' These rows follow the first direction's rows for the same port.
                            request.AddQueryParameter("searchText[networkports_id_2]", Port.id)

                            ' Parsed without a status check, just like the first direction's
                            ' query.
                            queryresult = client.Execute(request)
                            Result_Port_NetworkPort = JsonConvert.DeserializeObject(Of GLPI_NetworkPort_NetworkPort())(queryresult.Content.ToString)

                            For Each Port1_Port2 As GLPI_NetworkPort_NetworkPort In Result_Port_NetworkPort
                                If Port1_Port2.networkports_id_2 = Port.id Then
                                    ' Here the far port id comes from networkports_id_1.
                                    Dim idport_link As New GLPI_NetworkPort(Port1_Port2.networkports_id_1)
                                    Select Case LCase(idport_link.itemtype)
                                        Case "networkequipment"
                                            Dim E_reseau_link As New GLPI_NetworkEquipment(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, E_reseau_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, E_reseau_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", E_reseau_link.name & " port n° " & idport_link.logical_number)

                                            End If
                                            ' Set in this pass too, so a link found only in this
                                            ' direction still suppresses the fallback row.
                                            match = True
                                        Case "computer"
                                            Dim Computer_link As New GLPI_Computer(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, Computer_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Computer_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", Computer_link.name & " port n° " & idport_link.logical_number)
                                            End If
                                            match = True
                                        Case "peripheral"
                                            Dim Peripheral_link As New GLPI_Peripheral(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, Peripheral_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Peripheral_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", Peripheral_link.name & " port n° " & idport_link.logical_number)
                                            End If
                                            ' Each branch here adds one row per link, using the
                                            ' same layout choice as the first pass.
                                            match = True
                                        Case "pdu"
                                            Dim PDU_link As New GLPI_PDU(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, PDU_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, PDU_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", PDU_link.name & " port n° " & idport_link.logical_number)
                                            End If
                                            match = True
                                        Case "phone"
                                            Dim Phone_link As New GLPI_Phone(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, Phone_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Phone_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", Phone_link.name & " port n° " & idport_link.logical_number)
                                            End If
                                            match = True
                                        Case "enclosure"
                                            Dim Enclosure_link As New GLPI_Enclosure(idport_link.items_id)
                                            If donneeip Then
                                                If doe Then
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, Enclosure_link.name & " port n° " & idport_link.logical_number)
                                                Else
                                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Enclosure_link.name & " port n° " & idport_link.logical_number)
                                                End If
                                            Else
                                                Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", Enclosure_link.name & " port n° " & idport_link.logical_number)
                                            End If
                                            ' Last recognised type; any other owner type falls out
                                            ' of the Select without a row.
                                            match = True
                                    End Select
                                End If
                            Next

                            ' A port with no link to a recognised device type still gets one row,
                            ' with an empty connection.
                            If Not match Then
                                ' The fallback row uses the same layout choice as the link rows,
                                ' with "" as the connection.
                                If donneeip Then
                                    If doe Then
                                        ' The MAC column gets the port's own mac here too, so a
                                        ' port with no links still shows its address.
                                        Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, Port.mac, "")
                                    Else
                                        Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", ipaddress, "")
                                    End If
                                Else
                                    ' Two-column fallback: only the port label and an empty
                                    ' connection.
                                    Dt_Connection.Rows.Add(Port.logical_number & " (" & Port.name & ")", "")
                                End If

                            End If

                        End If
                    Next

                ' Error statuses only log; the table is returned with its columns and no rows.
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)

                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)

            End Select
        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur GET GLPI")
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        ' Rows follow the server's port order. Within one port, rows found with the port as first
        ' end come before those found with it as second end.
        Return Dt_Connection

    End Function

    ''' <summary>
    ''' Lists what sits in an enclosure or a rack as a table of a running position and an equipment
    ''' name. The endpoint comes from itemtype in proper case: "rack" queries /Item_Rack and
    ''' "enclosure" queries /Item_Enclosure.
    ''' </summary>
    Public Function F_GLPI_Element(itemtype As String, items_id As Integer) As DataTable
        'Préparation de la requête
        Dim client As New RestClient(GLPI_API_URL & "/Item_" & StrConv(itemtype, VbStrConv.ProperCase))
        Dim request As New RestRequest(Method.GET)

        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' The filter column is itemtype plus "s_id", for example "racks_id" for "rack". So
        ' itemtype must be the lowercase singular name, matching both this column and the
        ' case-sensitive Select Case below.
        request.AddQueryParameter("searchText[" & itemtype & "s_id]", items_id)


        ' Only the exact lowercase values add the sort; other text sends no sort parameter.
        Select Case itemtype
            Case "enclosure", "rack"
                ' Sorting by position makes the running counter follow physical order rather than
                ' record order.
                request.AddQueryParameter("sort", "position")
        End Select

        Dim queryresult As IRestResponse = Nothing


        ' Position is a running counter in the order the server returns rows, not the slot stored
        ' on the server. It also advances for item types skipped below, so the numbering keeps a
        ' gap wherever such an item sits.
        Dim Compteur As Integer = 1
        ' Returned on every path, so a failed or unrecognised call yields this table with its two
        ' columns and no rows.
        Dim Dt_Element As New DataTable
        Dt_Element.Columns.Add("Position", GetType(Integer))
        Dt_Element.Columns.Add("Equipement", GetType(String))

        Try
            ' One request lists the contents; each recognised entry then costs one more object
            ' load to get its name.
            queryresult = client.Execute(request)

            Select Case queryresult.StatusCode
                Case HttpStatusCode.OK
                    ' Late-bound so that one loop can walk either list type. Only "enclosure" and
                    ' "rack" assign it. Any other itemtype leaves it Nothing, the loop throws into
                    ' the catch, and an empty two-column table comes back.
                    Dim rackitem
                    Select Case itemtype
                        Case "enclosure"
                            ' Parsed into the enclosure-specific list type; the loop below reads
                            ' itemtype and items_id from its elements by late binding.
                            rackitem = JsonConvert.DeserializeObject(Of List(Of GLPI_EnclosureItem))(queryresult.Content.ToString)
                        Case "rack"
                            rackitem = JsonConvert.DeserializeObject(Of List(Of GLPI_RackItem))(queryresult.Content.ToString)
                    End Select

                    ' item is typed Object, so itemtype and items_id are resolved at run time by
                    ' late binding, which the language only allows with Option Strict Off.
                    For Each item In rackitem
                        ' Compared after LCase, like the port links, so class names such as
                        ' "Computer" match too.
                        Select Case LCase(item.itemtype)
                            Case "networkequipment"
                                ' Convert.ToInt32 takes the id whether the list element holds it
                                ' as a number or as numeric text.
                                Dim E_reseau As New GLPI_NetworkEquipment(Convert.ToInt32(item.items_id))
                                Dt_Element.Rows.Add(Compteur, E_reseau.name)
                            Case "computer"
                                Dim Computer As New GLPI_Computer(Convert.ToInt32(item.items_id))
                                Dt_Element.Rows.Add(Compteur, Computer.name)
                            Case "peripheral"
                                Dim Peripheral As New GLPI_Peripheral(Convert.ToInt32(item.items_id))
                                Dt_Element.Rows.Add(Compteur, Peripheral.name)
                            Case "pdu"
                                Dim PDU As New GLPI_PDU(Convert.ToInt32(item.items_id))
                                Dt_Element.Rows.Add(Compteur, PDU.name)
                            Case "phone"
                                Dim Phone As New GLPI_Phone(Convert.ToInt32(item.items_id))
                                Dt_Element.Rows.Add(Compteur, Phone.name)
                            Case "enclosure"
                                Dim Enclosure As New GLPI_Enclosure(Convert.ToInt32(item.items_id))
                                Dt_Element.Rows.Add(Compteur, Enclosure.name)
                        End Select
                        ' Runs for every entry, recognised or not. Example: entries of types
                        ' computer, monitor and pdu give rows (1, name) and (3, name), with
                        ' position 2 skipped.
                        Compteur += 1
                    Next
                ' As in the other functions, error statuses only log and leave the table empty.
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)

                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, queryresult.Content.ToString)

            End Select
        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur GET GLPI")
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return Dt_Element

    End Function

    ''' <summary>
    ''' Find-or-load cache. The first request for an id loads the record from the server and keeps
    ''' it in GLPI_List_Entity, and later calls reuse it. Nothing here evicts or refreshes entries,
    ''' so server changes are not seen until the list is cleared. The functions below follow the
    ''' same pattern with their own lists.
    ''' </summary>
    Public Function F_SearchGLPI_Entity(search_id As Integer) As GLPI_Entity
        ' List.Find scans the list in order, so each lookup takes time that grows with the number
        ' of records already cached.
        Dim entity As GLPI_Entity = GLPI_List_Entity.Find(Function(x As GLPI_Entity) x.id = search_id)
        ' Find returns Nothing when no cached record has this id, which is the only case that
        ' builds a new one.
        If IsNothing(entity) Then
            ' Whatever the id constructor fills in is cached as it is, and later calls for this id
            ' return that same object.
            entity = New GLPI_Entity(search_id)
            ' Added after construction, so a constructor that throws leaves the list unchanged and
            ' the exception reaches the caller.
            GLPI_List_Entity.Add(entity)
        End If
        Return entity
    End Function

    ''' <summary>
    ''' Keyed by id within its own list, so a manufacturer and an entity with the same number do not
    ''' clash.
    ''' </summary>
    Public Function F_SearchGLPI_Manufacturer(search_id As Integer) As GLPI_Manufacturer
        Dim manufacturer As GLPI_Manufacturer = GLPI_List_Manufacturer.Find(Function(x As GLPI_Manufacturer) x.id = search_id)
        If IsNothing(manufacturer) Then
            manufacturer = New GLPI_Manufacturer(search_id)
            GLPI_List_Manufacturer.Add(manufacturer)
        End If
        Return manufacturer
    End Function

    ''' <summary>
    ''' The cached object is handed out by reference; a caller that changes it changes what every
    ''' later lookup for this id returns.
    ''' </summary>
    Public Function F_SearchGLPI_ComputerType(search_id As Integer) As GLPI_ComputerType
        Dim computertype As GLPI_ComputerType = GLPI_List_ComputerType.Find(Function(x As GLPI_ComputerType) x.id = search_id)
        If IsNothing(computertype) Then
            computertype = New GLPI_ComputerType(search_id)
            GLPI_List_ComputerType.Add(computertype)
        End If
        Return computertype
    End Function

    Public Function F_SearchGLPI_PeripheralType(search_id As Integer) As GLPI_PeripheralType
        Dim peripheraltype As GLPI_PeripheralType = GLPI_List_PeripheralType.Find(Function(x As GLPI_PeripheralType) x.id = search_id)
        If IsNothing(peripheraltype) Then
            peripheraltype = New GLPI_PeripheralType(search_id)
            GLPI_List_PeripheralType.Add(peripheraltype)
        End If
        Return peripheraltype
    End Function

    ''' <summary>
    ''' Type and model records sit in separate lists, so a NetworkEquipmentType and a
    ''' NetworkEquipmentModel with the same id are cached independently.
    ''' </summary>
    Public Function F_SearchGLPI_NetworkEquipmentType(search_id As Integer) As GLPI_NetworkEquipmentType
        Dim networkequipmenttype As GLPI_NetworkEquipmentType = GLPI_List_NetworkEquipmentType.Find(Function(x As GLPI_NetworkEquipmentType) x.id = search_id)
        If IsNothing(networkequipmenttype) Then
            networkequipmenttype = New GLPI_NetworkEquipmentType(search_id)
            GLPI_List_NetworkEquipmentType.Add(networkequipmenttype)
        End If
        Return networkequipmenttype
    End Function
    ''' <summary>
    ''' Same shape as the other cached lookups, over its own global list.
    ''' </summary>
    Public Function F_SearchGLPI_PDUType(search_id As Integer) As GLPI_PDUType
        Dim pdutype As GLPI_PDUType = GLPI_List_PDUType.Find(Function(x As GLPI_PDUType) x.id = search_id)
        If IsNothing(pdutype) Then
            pdutype = New GLPI_PDUType(search_id)
            GLPI_List_PDUType.Add(pdutype)
        End If
        Return pdutype
    End Function

    Public Function F_SearchGLPI_PhoneType(search_id As Integer) As GLPI_PhoneType
        Dim phonetype As GLPI_PhoneType = GLPI_List_PhoneType.Find(Function(x As GLPI_PhoneType) x.id = search_id)
        If IsNothing(phonetype) Then
            phonetype = New GLPI_PhoneType(search_id)
            GLPI_List_PhoneType.Add(phonetype)
        End If
        Return phonetype
    End Function

    Public Function F_SearchGLPI_PhoneModel(search_id As Integer) As GLPI_PhoneModel
        Dim phonemodel As GLPI_PhoneModel = GLPI_List_PhoneModel.Find(Function(x As GLPI_PhoneModel) x.id = search_id)
        If IsNothing(phonemodel) Then
            phonemodel = New GLPI_PhoneModel(search_id)
            GLPI_List_PhoneModel.Add(phonemodel)
        End If
        Return phonemodel
    End Function

    Public Function F_SearchGLPI_PDUModel(search_id As Integer) As GLPI_PDUModel
        Dim pdumodel As GLPI_PDUModel = GLPI_List_PDUModel.Find(Function(x As GLPI_PDUModel) x.id = search_id)
        If IsNothing(pdumodel) Then
            pdumodel = New GLPI_PDUModel(search_id)
            GLPI_List_PDUModel.Add(pdumodel)
        End If
        Return pdumodel
    End Function

    ''' <summary>
    ''' As with the types, models of different device classes have separate lists, so ids only need
    ''' to be unique within one class.
    ''' </summary>
    Public Function F_SearchGLPI_ComputerModel(search_id As Integer) As GLPI_ComputerModel
        Dim computermodel As GLPI_ComputerModel = GLPI_List_ComputerModel.Find(Function(x As GLPI_ComputerModel) x.id = search_id)
        If IsNothing(computermodel) Then
            computermodel = New GLPI_ComputerModel(search_id)
            GLPI_List_ComputerModel.Add(computermodel)
        End If
        Return computermodel
    End Function

    Public Function F_SearchGLPI_NetworkEquipmentModel(search_id As Integer) As GLPI_NetworkEquipmentModel
        Dim networkequipmentmodel As GLPI_NetworkEquipmentModel = GLPI_List_NetworkEquipmentModel.Find(Function(x As GLPI_NetworkEquipmentModel) x.id = search_id)
        If IsNothing(networkequipmentmodel) Then
            networkequipmentmodel = New GLPI_NetworkEquipmentModel(search_id)
            GLPI_List_NetworkEquipmentModel.Add(networkequipmentmodel)
        End If
        Return networkequipmentmodel
    End Function

    Public Function F_SearchGLPI_PeripheralModel(search_id As Integer) As GLPI_PeripheralModel
        Dim peripheralmodel As GLPI_PeripheralModel = GLPI_List_PeripheralModel.Find(Function(x As GLPI_PeripheralModel) x.id = search_id)
        If IsNothing(peripheralmodel) Then
            peripheralmodel = New GLPI_PeripheralModel(search_id)
            GLPI_List_PeripheralModel.Add(peripheralmodel)
        End If
        Return peripheralmodel
    End Function

    Public Function F_SearchGLPI_EnclosureModel(search_id As Integer) As GLPI_EnclosureModel
        Dim enclosuremodel As GLPI_EnclosureModel = GLPI_List_EnclosureModel.Find(Function(x As GLPI_EnclosureModel) x.id = search_id)
        If IsNothing(enclosuremodel) Then
            enclosuremodel = New GLPI_EnclosureModel(search_id)
            GLPI_List_EnclosureModel.Add(enclosuremodel)
        End If
        Return enclosuremodel
    End Function

    ''' <summary>
    ''' Users are cached by id like the reference records, so a user's details stay as they were
    ''' when first loaded.
    ''' </summary>
    Public Function F_SearchGLPI_User(search_id As Integer) As GLPI_User
        Dim user As GLPI_User = GLPI_List_User.Find(Function(x As GLPI_User) x.id = search_id)
        If IsNothing(user) Then
            user = New GLPI_User(search_id)
            GLPI_List_User.Add(user)
        End If
        Return user
    End Function

    ''' <summary>
    ''' Lookup only. A miss returns a new empty object that is neither loaded from the server nor
    ''' cached, so GLPI_List_Itemtypesynoptique must be filled beforehand. Matching uses items_id
    ''' plus itemtype, ignoring case.
    ''' </summary>
    Public Function F_SearchGLPI_Itemtypesynoptique(items_id As Integer, itemtype As String) As GLPI_PluginFieldsItemtypesynoptique
        Dim Itemtypesynoptique As GLPI_PluginFieldsItemtypesynoptique = GLPI_List_Itemtypesynoptique.Find(Function(x As GLPI_PluginFieldsItemtypesynoptique) x.items_id = items_id And LCase(x.itemtype) = LCase(itemtype))
        If IsNothing(Itemtypesynoptique) Then
            ' The placeholder comes from the parameterless constructor, so its items_id and
            ' itemtype are whatever that constructor sets, not the values searched for.
            Itemtypesynoptique = New GLPI_PluginFieldsItemtypesynoptique
        End If
        Return Itemtypesynoptique
    End Function
    ''' <summary>
    ''' Same lookup-only rule. A miss gives a default record with garantiemoisfield = 12, also not
    ''' cached, so every miss builds a fresh default.
    ''' </summary>
    Public Function F_SearchGLPI_ItemModelgarantie(items_id As Integer, itemtype As String) As GLPI_PluginFieldsItemModelgarantie
        Dim itemgarantie As GLPI_PluginFieldsItemModelgarantie = GLPI_List_ItemModelgarantie.Find(Function(x As GLPI_PluginFieldsItemModelgarantie) x.items_id = items_id And LCase(x.itemtype) = LCase(itemtype))
        If IsNothing(itemgarantie) Then
            itemgarantie = New GLPI_PluginFieldsItemModelgarantie
            ' Only garantiemoisfield is set on the default; items_id and itemtype keep the
            ' constructor's values, not the ones searched for.
            itemgarantie.garantiemoisfield = 12
        End If
        Return itemgarantie
    End Function

    ''' <summary>
    ''' Unlike the two lookups above, a miss is loaded by id and added to the cache.
    ''' </summary>
    Public Function F_SearchGLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca(search_id As Integer) As GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca
        ' Keyed by the record's own id, unlike the two lookups above, which are keyed by owner
        ' item and type.
        Dim object_result As GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca = GLPI_List_Peripheralmodeltoolboxconfigurateurca.Find(Function(x As GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca) x.id = search_id)
        If IsNothing(object_result) Then
            ' Built through the id constructor and then cached, like the entity and model lookups.
            object_result = New GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca(search_id)
            GLPI_List_Peripheralmodeltoolboxconfigurateurca.Add(object_result)
        End If
        Return object_result
    End Function

End Module

' Mirrors a GLPI network port and moves it to and from the REST API: Post_GLPI creates it,
' Put_GLPI updates it, and two constructors load it either by its own id or by searching for the
' port attached to a given item. Every call builds its own RestClient from the shared API URL, app
' token and session token. Post_GLPI stores the new id on the instance and Put_GLPI puts that id
' in its URL, so an update needs an id from a create or a load first. Network and parsing
' exceptions are logged and rethrown as ArgumentException, while unexpected status codes are only
' logged or returned, except in Put_GLPI, which raises.
Imports RestSharp
Imports Newtonsoft.Json

Public Class GLPI_NetworkPort
    Property id As Integer
    Property items_id As Integer
    Property itemtype As String
    Property entities_id As Integer
    Property is_recursive As Integer
    Property logical_number As Integer
    Property name As String
    Property instantiation_type As String
    Property mac As String
    Property comment As String
    Property is_deleted As Integer
    Property is_dynamic As Integer
    Property date_mod As String
    Property date_creation As String
    ''' <summary>
    ''' Holds string pairs that are serialized under this exact property name when posting; Nothing
    ''' leaves it out of the body.
    ''' </summary>
    Property NetworkName__ipaddresses As Dictionary(Of String, String)
    ''' <summary>
    ''' Sent only when True, because Post_GLPI drops default values while serializing.
    ''' </summary>
    Property _create_children As Boolean
    Property links() As Link()


    ''' <summary>
    ''' Creates the port and returns "ID" followed by the new id on success, or a short French error
    ''' text or the status name otherwise; only exceptions are rethrown.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim retour As String
        Dim client = New RestClient(GLPI_API_URL & "/NetworkPort")
        Dim request As RestRequest = New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim GLPI_Input = New GLPI_Input
        GLPI_Input.input = Me
        ' Null and default values are dropped, so unset strings, zero integers (id 0 included) and
        ' False booleans never reach the server; a field cannot be posted as 0 this way.
        Dim JsonSerializerSettings = New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore, .DefaultValueHandling = DefaultValueHandling.Ignore}
        request.AddJsonBody(JsonConvert.SerializeObject(GLPI_Input, Formatting.Indented, JsonSerializerSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.Created
                    Dim result As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(response.Content)
                    ' Val reads the leading number of the id text, e.g. a reply {"id": 57, ...}
                    ' sets id to 57 and makes the method return "ID57".
                    id = Val(result.GetValue("id").ToString)
                    retour = "ID" & result.GetValue("id").ToString()
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    retour = "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    retour = "Accès non autorisé"
                ' Other statuses are returned by name, such as "NotFound", without a log entry.
                Case Else
                    retour = response.StatusCode.ToString()
            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New System.ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
        Return retour
    End Function
    ''' <summary>
    ''' Updates only the mac of the port named by the current id, which must already be set by
    ''' Post_GLPI or a loading constructor.
    ''' </summary>
    Public Sub Put_GLPI()
        Dim client = New RestClient(GLPI_API_URL & "/NetworkPort/" & Me.id.ToString)
        Dim request As RestRequest = New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' With id 42 and mac "aa:bb:cc:dd:ee:ff" the body is {"input":{"id": "42","mac":
        ' "aa:bb:cc:dd:ee:ff"}}; no other field is sent.
        request.AddJsonBody("{""input"":{""id"": """ & id & """,""mac"":  """ & mac & """}}")
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    ' This exception is caught by the Catch below, so any non-OK status reaches
                    ' the caller as an ArgumentException after a second log entry.
                    Throw New Exception(response.StatusCode.ToString)
            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New System.ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    Sub New()

    End Sub
    ''' <summary>
    ''' Loads a port by id; a 400 or 401 is logged, any other non-OK status is ignored, and in both
    ''' cases the fields keep their defaults.
    ''' </summary>
    Sub New(Id As Integer)
        Dim client = New RestClient(GLPI_API_URL & "/NetworkPort/" & Id)
        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' Only id, owner fields, mac, logical_number, name and instantiation_type are
                    ' copied from the deserialized copy; comment, the flags and the dates stay
                    ' unset.
                    Dim GLPI_NetworkPort_JSON As Object = JsonConvert.DeserializeObject(Of GLPI_NetworkPort)(response.Content.ToString)
                    Me.id = GLPI_NetworkPort_JSON.id
                    instantiation_type = GLPI_NetworkPort_JSON.instantiation_type
                    items_id = GLPI_NetworkPort_JSON.items_id
                    itemtype = GLPI_NetworkPort_JSON.itemtype
                    entities_id = GLPI_NetworkPort_JSON.entities_id
                    mac = GLPI_NetworkPort_JSON.mac
                    logical_number = GLPI_NetworkPort_JSON.logical_number
                    name = GLPI_NetworkPort_JSON.name
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)

                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)

            End Select

        Catch ex As Exception
            ' Me.id logs the property, which is still 0 if the failure came before the copy, while
            ' id in the thrown message resolves to the Id parameter through case-insensitive
            ' lookup.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New System.ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub


    ''' <summary>
    ''' Finds the port belonging to the item given by itemtype and items_id; the parameters shadow
    ''' the properties of the same names, hence the Me. prefix when copying into them.
    ''' </summary>
    Sub New(itemtype As String, items_id As Integer)
        Dim client = New RestClient(GLPI_API_URL & "/NetworkPort")
        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        request.AddQueryParameter("searchText[itemtype]", itemtype)
        request.AddQueryParameter("searchText[items_id]", items_id)
        Dim response As IRestResponse = Nothing
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' The list reply is deserialized as an array and walked late-bound, since the
                    ' variable is typed Object.
                    Dim GLPI_NetworkPort_JSON As Object = JsonConvert.DeserializeObject(Of GLPI_NetworkPort())(response.Content.ToString)

                    For Each NetworkPort In GLPI_NetworkPort_JSON
                        ' Each result is rechecked for an exact items_id match and the first match
                        ' wins; with items_id 12 and results for items 112 and 12, only the second
                        ' is copied. itemtype is not rechecked, instantiation_type is not copied,
                        ' and with no match every field keeps its default, id included.
                        If NetworkPort.items_id = items_id Then
                            id = NetworkPort.id
                            Me.items_id = NetworkPort.items_id
                            Me.itemtype = NetworkPort.itemtype
                            entities_id = NetworkPort.entities_id
                            mac = NetworkPort.mac
                            logical_number = NetworkPort.logical_number
                            name = NetworkPort.name
                            Exit For
                        End If
                    Next
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)

                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New System.ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

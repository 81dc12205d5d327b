' Maps one GLPI Fields-plugin record attached to another item and moves it to and from the GLPI
' REST API through RestSharp and Json.NET. The two loading constructors fill an instance by GET,
' either by record id or by searching on the owning item's type and id. Post_GLPI creates a record
' from the current values and stores the returned id, and Put_GLPI needs that id to address its
' update. Each request carries GLPI_API_APP_TOKEN as the app-token header and
' GLPI_API_SESSION_TOKEN as a query parameter. Failures are written through Ecriture_Log and
' rethrown as ArgumentException.
Imports RestSharp

Public Class GLPI_PluginFieldsPeripheralinformationscamra

    ''' <summary>
    ''' Server-side key. It is 0 until a load or Post_GLPI sets it, and because zero values are left
    ''' out of the JSON body, a new record is posted without an id.
    ''' </summary>
    Public Property id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    ''' <summary>
    ''' Neither loading constructor copies this value, so after a load it stays 0 and is left out of
    ''' any later body.
    ''' </summary>
    Public Property plugin_fields_containers_id As Integer
    Public Property plugin_fields_rsolutionfielddropdowns_id As Integer
    Public Property objectiffield As String
    Public Property accessibilitfield As String
    Public Property transmissionfield As String
    Public Property typedecblefield As String
    Public Property encodagefield As String
    Public Property fluiditfield As String
    Public Property controlemcaniquefield As String
    Public Property controledelimagefield As String
    ''' <summary>
    ''' Like plugin_fields_containers_id, ttfield and links are not copied by the loading
    ''' constructors, so they stay Nothing and are omitted from bodies sent later.
    ''' </summary>
    Public Property ttfield As Object
    Public Property links As Link()


    ''' <summary>
    ''' Creates the record from the current property values. On 201 Created it returns "ID" followed
    ''' by the new id, for example "ID42". It returns a French message on 400 or 401, and otherwise
    ''' the status name, such as "Conflict". Callers can test for the "ID" prefix. Only exceptions
    ''' raised during the call or while parsing are rethrown.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim client As RestClient = New RestClient(GLPI_API_URL & "/PluginFieldsPeripheralinformationscamra")
        Dim request As RestRequest = New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ''objet principal
        'creation du input
        Dim input_Json As GLPI_Input = New GLPI_Input
        ' GLPI expects the fields under an input key, so the instance is wrapped instead of being
        ' serialized directly.
        input_Json.input = Me

        ' Ignoring nulls and default values keeps unset strings, zero integers and a Nothing links
        ' array out of the body, so only filled properties reach the server.
        Dim jsonSettings As New Newtonsoft.Json.JsonSerializerSettings With {
        .NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore,
        .DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
    }

        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(input_Json, Newtonsoft.Json.Formatting.Indented, jsonSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.Created
                    Dim reponse_json = Newtonsoft.Json.Linq.JObject.Parse(response.Content)
                    ' Val parses the id text to a number, which is narrowed to Integer. A later
                    ' Put_GLPI on this same instance then addresses the newly created record.
                    Me.id = Val(reponse_json.GetValue("id").ToString)
                    Return "ID" & reponse_json.GetValue("id").ToString
                Case System.Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    Return "Erreur de requête"
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    Return "Accès non autorisé"
                Case Else
                    ' Any other status is returned by name and is not logged.
                    Return response.StatusCode.ToString()
            End Select
        Catch ex As Exception
            ' Me.ToString yields the type name, which prefixes the log entry. The exception
            ' message is logged, and added to the rethrown text, only when DEBUG_Appli is on.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Function

    ''' <summary>
    ''' Me.id must already hold the server id because it forms the URL. Non-OK replies are logged
    ''' and raised as ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()
        Dim client As RestClient = New RestClient(GLPI_API_URL & "/PluginFieldsPeripheralinformationscamra/" & Me.id.ToString)
        Dim request As RestRequest = New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'creation du input
        Dim input_Json As GLPI_Input = New GLPI_Input
        input_Json.input = Me

        ' Because defaults are dropped, a property set to 0 or Nothing is not sent, and the server
        ' keeps whatever value it already stores for that field.
        Dim jsonSettings As New Newtonsoft.Json.JsonSerializerSettings With {
        .NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore,
        .DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
    }

        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(input_Json, Newtonsoft.Json.Formatting.Indented, jsonSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                ' OK is the only accepted reply, and the empty branch lets the method return
                ' normally.
                Case System.Net.HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    ' This throw is caught by the Catch below. A non-OK reply is therefore logged
                    ' twice and surfaces as an ArgumentException whose text includes the status
                    ' name only in debug mode.
                    Throw New Exception(response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Json.NET uses this parameterless constructor when the loading constructors deserialize the
    ''' reply, so building those temporary instances sends no further request.
    ''' </summary>
    Sub New()

    End Sub
    ''' <summary>
    ''' Loads one record by id. On any non-OK reply the response body is logged and the instance
    ''' keeps its default values, with id 0, instead of throwing. Only exceptions raised during the
    ''' call or while parsing become ArgumentException.
    ''' </summary>
    Sub New(Id As Integer)
        Dim client As RestClient = New RestClient(GLPI_API_URL & "/PluginFieldsPeripheralinformationscamra/" & Id)
        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' Resultat is typed Object, so the property reads below are late bound at run
                    ' time.
                    Dim Resultat As Object = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_PluginFieldsPeripheralinformationscamra)(response.Content.ToString)
                    Me.id = Resultat.id
                    Me.items_id = Resultat.items_id
                    Me.itemtype = Resultat.itemtype
                    Me.plugin_fields_rsolutionfielddropdowns_id = Resultat.plugin_fields_rsolutionfielddropdowns_id
                    Me.objectiffield = Resultat.objectiffield
                    Me.accessibilitfield = Resultat.accessibilitfield
                    Me.transmissionfield = Resultat.transmissionfield
                    Me.typedecblefield = Resultat.typedecblefield
                    Me.encodagefield = Resultat.encodagefield
                    Me.fluiditfield = Resultat.fluiditfield
                    Me.controlemcaniquefield = Resultat.controlemcaniquefield
                    Me.controledelimagefield = Resultat.controledelimagefield

                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Loads the record attached to the given item, matched on itemtype and items_id. If the reply
    ''' is not OK, or no row matches items_id exactly, nothing is copied and id stays 0, which
    ''' callers can test for.
    ''' </summary>
    Sub New(itemtype As String, items_id As String)
        Dim client As RestClient = New RestClient(GLPI_API_URL & "/PluginFieldsPeripheralinformationscamra")
        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' searchText matches items_id as a substring (59 also finds 159), so every matching row is
        ' fetched and the loop below keeps the exact one.
        request.AddQueryParameter("range", GLPI_API_GET_Range)
        request.AddQueryParameter("searchText[items_id]", items_id)
        request.AddQueryParameter("searchText[itemtype]", itemtype)
        Dim response As IRestResponse = Nothing
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' The search reply is a JSON array of rows, so it is read as an array of this
                    ' class.
                    Dim Resultat = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_PluginFieldsPeripheralinformationscamra())(response.Content.ToString)
                    For Each objet In Resultat
                        ' items_id is a String compared with an Integer, so VB converts it and
                        ' compares the numbers. "59" therefore equals 59 but not 159.
                        If objet.items_id = items_id Then
                            Me.id = objet.id
                            Me.items_id = objet.items_id
                            Me.itemtype = objet.itemtype
                            Me.plugin_fields_rsolutionfielddropdowns_id = objet.plugin_fields_rsolutionfielddropdowns_id
                            Me.objectiffield = objet.objectiffield
                            Me.accessibilitfield = objet.accessibilitfield
                            Me.transmissionfield = objet.transmissionfield
                            Me.typedecblefield = objet.typedecblefield
                            Me.encodagefield = objet.encodagefield
                            Me.fluiditfield = objet.fluiditfield
                            Me.controlemcaniquefield = objet.controlemcaniquefield
                            Me.controledelimagefield = objet.controledelimagefield
                            ' The first exact match wins, and any later rows with the same
                            ' items_id are ignored.
                            Exit For
                        End If
                    Next

                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            ' The logged id is Me.id, which is still 0 unless a matching row was already copied
            ' before the failure.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub
End Class

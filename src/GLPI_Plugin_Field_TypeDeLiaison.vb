' Sends one GLPI plugin fields record to the REST API with RestSharp and reads it back, using
' Newtonsoft.Json for the JSON. Every request carries the app token as a header and the session
' token as a query parameter, both taken from shared values. The constructors fill the object from
' the server, either by record id or by searching on item type and item id. Post_GLPI creates a
' record and stores the returned id in Me.id, and Put_GLPI updates the record named by Me.id, so
' Me.id must be set before Put_GLPI. Failures are logged through Log.Ecriture_Log and raised as
' ArgumentException.
Imports System.Reflection
Imports RestSharp

Public Class GLPI_PluginFieldsNetworkPortTypeliaison
    Public Property id() As Integer
    Public Property items_id() As Integer
    Public Property itemtype() As String

    Public Property plugin_fields_containers_id() As Integer

    ''' <summary>
    ''' Newtonsoft matches these property names to the API's JSON keys by name, so renaming one
    ''' would drop it from both requests and responses.
    ''' </summary>
    Public Property plugin_fields_typedeliaisonfielddropdowns_id() As Integer
    Public Property typedeliaisonfield() As Integer

    Public Property masquedesousrseaufield() As String
    Public Property passerellefield() As String

    ''' <summary>
    ''' Filled only when the object comes from deserialized server JSON; while it is Nothing, the
    ''' null setting below keeps it out of the body.
    ''' </summary>
    Public Property links() As Link()
    Public Function Post_GLPI() As String
        ' The create URL has no id; the server assigns one and returns it in the response.
        Dim restClient = New RestSharp.RestClient(GLPI_API_URL & "/PluginFieldsNetworkPortTypeliaison")
        Dim requestRest = New RestSharp.RestRequest(RestSharp.Method.POST)
        Dim response As IRestResponse = Nothing

        ' Ajoute l'entête
        requestRest.AddHeader("Accept", "application/json")
        requestRest.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestRest.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim gLPI_Input As New GLPI_Input
        gLPI_Input.input = Me
        Dim _JSONSerializerSetting As New Newtonsoft.Json.JsonSerializerSettings
        _JSONSerializerSetting.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        ' With both settings, any property holding Nothing or its type's default is left out of
        ' the JSON, so a new object whose id is 0 sends no id at all.
        _JSONSerializerSetting.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        ' The fields go in as the wrapper's input property rather than at the top level of the
        ' body.
        requestRest.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(gLPI_Input, Newtonsoft.Json.Formatting.Indented, _JSONSerializerSetting))
        Dim Status As String
        Try
            response = restClient.Execute(requestRest)

            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.Created
                    ' Example: a Created response whose content is {"id":42} sets Me.id to 42, and
                    ' the method returns "ID42".
                    Dim jsonResults = Newtonsoft.Json.Linq.JObject.Parse(response.Content)
                    'Récupère l'id de l'entité
                    Me.id = Val(jsonResults.GetValue("id").ToString)

                    Status = "ID" & jsonResults.GetValue("id").ToString

                Case System.Net.HttpStatusCode.BadRequest
                    'Message mal formé
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Status = ("Erreur de requête")
                Case System.Net.HttpStatusCode.Unauthorized
                    ' Doit s'authentifier
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Status = ("Accès non autorisé")
                Case Else
                    ' Any other code returns the enum name, so a 404 gives "NotFound"; only the
                    ' success case starts with "ID".
                    Status = (response.StatusCode.ToString)
            End Select

        Catch ex As Exception
            ' Reached when Execute throws or when the Created content cannot be parsed; the raised
            ' message includes ex.Message only when DEBUG_Appli is on.
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & (IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, "")))

        End Try

        Return Status
    End Function
    Public Sub Put_GLPI()
        ' The record id goes into the path, so with Me.id still at 0 the request targets /0.
        Dim restClient = New RestSharp.RestClient(GLPI_API_URL & "/PluginFieldsNetworkPortTypeliaison/" & Me.id.ToString)
        Dim requestRest = New RestSharp.RestRequest(RestSharp.Method.PUT)
        Dim response As IRestResponse = Nothing

        ' Ajoute l'entête
        requestRest.AddHeader("Accept", "application/json")
        requestRest.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestRest.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim gLPI_Input As New GLPI_Input
        gLPI_Input.input = Me
        Dim _JSONSerializerSetting As New Newtonsoft.Json.JsonSerializerSettings
        _JSONSerializerSetting.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        ' As in Post_GLPI, a field holding 0 or Nothing is not sent in the update body.
        _JSONSerializerSetting.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        requestRest.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(gLPI_Input, Newtonsoft.Json.Formatting.Indented, _JSONSerializerSetting))

        Try
            response = restClient.Execute(requestRest)

            Select Case response.StatusCode
                ' Only 200 counts as success; every other code goes to the Case Else below.
                Case System.Net.HttpStatusCode.OK
                    'Item mis à jour

                Case Else

                    ' A failed update is logged and raised through the Catch below as
                    ' ArgumentException.
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Throw New Exception(response.StatusCode.ToString)

            End Select

        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & (IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, "")))
        End Try

    End Sub

    ''' <summary>
    ''' Newtonsoft calls this constructor when it deserializes the API's JSON. It is also the one to
    ''' use when building a record for Post_GLPI.
    ''' </summary>
    Public Sub New()
        'Ne rien faire dans ce cas    
    End Sub
    ''' <summary>
    ''' Loads one record by its server id. Error statuses are only logged, not raised, so the object
    ''' then keeps its defaults, with id 0.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)
        ' Cas d'un objet transmis par l'API

        Dim restClient = New RestSharp.RestClient(GLPI_API_URL & "/PluginFieldsNetworkPortTypeliaison/" & Id)

        Dim requestRest = New RestSharp.RestRequest(RestSharp.Method.GET)
        requestRest.AddHeader("Accept", "application/json")
        requestRest.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestRest.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Retour
        Dim response As IRestResponse = Nothing

        Try
            response = restClient.Execute(requestRest)

            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.OK

                    ' Declared without a type, so the members read below are resolved at run time
                    ' against the result.
                    Dim TypeLiaison
                    ' Deserializing into this class goes through the parameterless constructor, so
                    ' no further request is made.
                    TypeLiaison = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_PluginFieldsNetworkPortTypeliaison)(response.Content.ToString())
                    ' Only these six fields are copied; plugin_fields_containers_id,
                    ' typedeliaisonfield and links stay at their defaults.
                    Me.id = TypeLiaison.id
                    Me.items_id = TypeLiaison.items_id
                    Me.itemtype = TypeLiaison.itemtype
                    Me.plugin_fields_typedeliaisonfielddropdowns_id = TypeLiaison.plugin_fields_typedeliaisonfielddropdowns_id
                    Me.masquedesousrseaufield = TypeLiaison.masquedesousrseaufield
                    Me.passerellefield = TypeLiaison.passerellefield

                Case System.Net.HttpStatusCode.BadRequest
                    'Message mal formé
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case System.Net.HttpStatusCode.Unauthorized
                    ' Doit s'authentifier
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Id & (IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, "")))
        End Try

    End Sub
    Public Sub New(ByVal itemtype As String, ByVal items_id As Integer)
        ' Récupère les informations à partir de l'item

        Dim restClient = New RestSharp.RestClient(GLPI_API_URL & "/PluginFieldsNetworkPortTypeliaison")

        Dim requestRest = New RestSharp.RestRequest(RestSharp.Method.GET)
        requestRest.AddHeader("Accept", "application/json")
        requestRest.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestRest.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' The server is asked to filter on item type and item id. The loop below still checks
        ' items_id itself before taking a row.
        requestRest.AddQueryParameter("searchText[itemtype]", itemtype)
        requestRest.AddQueryParameter("searchText[items_id]", items_id)

        'Retour
        Dim response As IRestResponse = Nothing

        Try
            response = restClient.Execute(requestRest)

            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.OK

                    Dim Info

                    Info = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_PluginFieldsNetworkPortTypeliaison())(response.Content.ToString())
                    ' These defaults hold when no row matches, so id 0 shows that no existing
                    ' record was found for the item, and the dropdown id starts at 1.
                    Me.id = 0
                    Me.items_id = items_id
                    Me.itemtype = itemtype
                    Me.plugin_fields_typedeliaisonfielddropdowns_id = 1
                    ' Only items_id is compared, exactly, and the first match wins. Example: with
                    ' rows whose items_id are 7 and 12 and an argument of 12, the second row's id
                    ' and fields are copied. An empty array leaves the defaults above.
                    For Each Item In Info
                        If Item.items_id = items_id Then
                            Me.id = Item.id
                            Me.items_id = Item.items_id
                            Me.itemtype = Item.itemtype
                            Me.plugin_fields_typedeliaisonfielddropdowns_id = Item.plugin_fields_typedeliaisonfielddropdowns_id
                            Me.masquedesousrseaufield = Item.masquedesousrseaufield
                            Me.passerellefield = Item.passerellefield
                            Exit For
                        End If
                    Next


                Case System.Net.HttpStatusCode.BadRequest
                    'Message mal formé
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case System.Net.HttpStatusCode.Unauthorized
                    ' Doit s'authentifier
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
            End Select

        Catch ex As Exception
            ' If the failure happened before the loop, Me.id may still be 0 in this message.
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & (IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, "")))
        End Try
    End Sub
End Class
''' <summary>
''' Plain data shape for one dropdown entry, with properties only and no request code.
''' </summary>
Public Class GLPI_PluginFieldsTypedeliaisonfielddropdown
    Public Property id As Integer
    Public Property name As String
    Public Property completename As String
    Public Property comment As String
    Public Property plugin_fields_typedeliaisonfielddropdowns_id As Integer
    Public Property level As Integer
    Public Property ancestors_cache As String
    Public Property sons_cache As String
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property links As Link()
End Class

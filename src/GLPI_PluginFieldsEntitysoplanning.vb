' Maps one GLPI plugin-fields record that ties an item (itemtype plus items_id) to a
' soplanningidprojetfield value, and moves it to and from the GLPI REST API through RestSharp.
' Every request targets Variable_GLPI.GLPI_API_URL and sends the app-token header and the
' session_token query parameter, so a session token must exist before any call. Post_GLPI creates
' the record and stores the returned id, Put_GLPI updates the record by that id, and the two
' loading constructors fill the object by id or by searching itemtype and items_id. Failures are
' logged with Ecriture_Log and rethrown as ArgumentException, with the inner message added only
' when DEBUG_Appli is on.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_PluginFieldsEntitysoplanning
    Public Property id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    ''' <summary>
    ''' Sent on Post and Put when non-zero, but neither loading constructor copies it back from the
    ''' server.
    ''' </summary>
    Public Property plugin_fields_containers_id As Integer
    Public Property soplanningidprojetfield As String
    ''' <summary>
    ''' Serialized on Post and Put when not Nothing, but never filled by the loading constructors.
    ''' </summary>
    Public Property links As Link()

    ''' <summary>
    ''' Post l'objet dans GLPI 
    ''' </summary>
    ''' <returns>Retourne le message renvoyé par GLPI</returns>
    Public Function Post_GLPI() As String
        Dim Result_String As String
        Dim MyRestClient As RestClient = New RestClient(Variable_GLPI.GLPI_API_URL & "/PluginFieldsEntitysoplanning")
        Dim Req As RestRequest = New RestRequest(Method.POST)
        Dim MyResponse As IRestResponse = Nothing

        Req.AddHeader("Accept", "application/json")
        Req.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        Req.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        Dim InputBody As GLPI_Input = New GLPI_Input
        ' The record is wrapped in GLPI_Input.input, so the JSON body carries these fields under
        ' that member rather than at the top level.
        InputBody.input = Me

        'Avant la conversion en JSON, supprimer les propriétés vides
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        ' Ignoring default values also drops integer zeros, so a new object sends no id, and a
        ' field set back to 0 is not sent at all.
        settings.DefaultValueHandling = DefaultValueHandling.Ignore
        Req.AddJsonBody(JsonConvert.SerializeObject(InputBody,
                                Formatting.Indented,
                                settings))

        Try
            MyResponse = MyRestClient.Execute(Req)
            Select Case MyResponse.StatusCode
                Case HttpStatusCode.OK,
                     HttpStatusCode.Created
                    Dim myJson As JObject = JObject.Parse(MyResponse.Content)
                    ' Val parses the id text, so a body of {"id": 42} sets id to 42 and returns
                    ' "ID42"; a body without "id" makes GetValue return Nothing, and the ToString
                    ' call throws into the Catch below.
                    id = Val(myJson.GetValue("id").ToString)
                    Result_String = "ID" & myJson.GetValue("id").ToString
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, MyResponse.Content.ToString)
                    Result_String = "Erreur de requête"
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, MyResponse.Content.ToString)
                    Result_String = "Accès non autorisé"
                Case Else
                    ' Any other status returns only the enum name, such as "NotFound", without
                    ' being logged.
                    Result_String = MyResponse.StatusCode.ToString
            End Select

        Catch ex As Exception
            ' Me.id is still 0 here when the create failed, so the log reads "Erreur ID0".
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If

            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                         " - Erreur ID" & Me.id &
                                         IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
        Return Result_String
    End Function

    ''' <summary>
    ''' Met à Jour un objet distant. 
    ''' </summary>
    Public Sub Put_GLPI()
        ' The URL is built from Me.id, so Post_GLPI or a loading constructor must have set id
        ' first; with id 0 the request goes to /0.
        Dim MyRestClient As RestClient = New RestClient(Variable_GLPI.GLPI_API_URL & "/PluginFieldsEntitysoplanning/" & Me.id.ToString)
        Dim Req As RestRequest = New RestRequest(Method.PUT)
        Dim MyResponse As IRestResponse = Nothing

        Req.AddHeader("Accept", "application/json")
        Req.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        Req.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        Dim InputBody As GLPI_Input = New GLPI_Input
        InputBody.input = Me
        'Avant la conversion en JSON, supprimer les propriétés vides
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        settings.DefaultValueHandling = DefaultValueHandling.Ignore
        ' Because of the default-value rule, zero-valued fields are omitted, so an update can
        ' change them only to non-zero values.
        Req.AddJsonBody(JsonConvert.SerializeObject(InputBody,
                                Formatting.Indented,
                                settings))

        Try
            MyResponse = MyRestClient.Execute(Req)
            Select Case MyResponse.StatusCode
                ' Only 200 counts as success. Any other status is logged and raised through the
                ' Catch below as ArgumentException.
                Case HttpStatusCode.OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, MyResponse.Content.ToString)
                    Throw New Exception(MyResponse.StatusCode.ToString)
            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If

            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                         " - Erreur ID" & Me.id &
                                         IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub

    ''' <summary>
    ''' Used to build a new record before Post_GLPI, and by Json.NET when the loading constructors
    ''' deserialize responses.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Loads one record by id. On any non-200 status it only logs, leaving every field at its
    ''' default with id 0, which callers can test.
    ''' </summary>
    Public Sub New(Id As Integer)
        Dim MyRestClient As RestClient = New RestClient(Variable_GLPI.GLPI_API_URL & "/PluginFieldsEntitysoplanning/" & Id)
        Dim Req As RestRequest = New RestRequest(Method.GET)

        Req.AddHeader("Accept", "application/json")
        Req.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        Req.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        Dim MyResponse As IRestResponse = Nothing

        Try
            MyResponse = MyRestClient.Execute(Req)
            Select Case MyResponse.StatusCode
                Case HttpStatusCode.OK
                    ' Deserialization goes through the parameterless constructor, so this GET is
                    ' not repeated for the temporary object.
                    Dim tempSoplanning = JsonConvert.DeserializeObject(Of GLPI_PluginFieldsEntitysoplanning)(MyResponse.Content.ToString)
                    Me.id = tempSoplanning.id
                    Me.items_id = tempSoplanning.items_id
                    Me.itemtype = tempSoplanning.itemtype
                    ' plugin_fields_containers_id and links are not copied, so they stay at their
                    ' defaults after loading.
                    Me.soplanningidprojetfield = tempSoplanning.soplanningidprojetfield

                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, MyResponse.Content.ToString)
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, MyResponse.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, MyResponse.Content.ToString)
            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If


            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " - Erreur ID" & Id &
                                        IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))

        End Try
    End Sub


    ''' <summary>
    ''' Finds the record for an item. If nothing matches or the status is not 200, the fields keep
    ''' their defaults and id stays 0.
    ''' </summary>
    Public Sub New(itemtype As String, items_id As String)
        Dim MyRestClient As RestClient = New RestClient(Variable_GLPI.GLPI_API_URL & "/PluginFieldsEntitysoplanning")
        Dim Req As RestRequest = New RestRequest(Method.GET)
        Req.AddHeader("Accept", "application/json")
        Req.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        Req.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        ' searchText matches items_id as a substring (1 also finds 11), so every matching row is
        ' fetched and the loop below keeps the exact one.
        Req.AddQueryParameter("range", GLPI_API_GET_Range)
        Req.AddQueryParameter("searchText[items_id]", items_id)
        Req.AddQueryParameter("searchText[itemtype]", itemtype)

        Dim MyResponse As IRestResponse = Nothing

        Try
            MyResponse = MyRestClient.Execute(Req)
            Select Case MyResponse.StatusCode
                Case HttpStatusCode.OK
                    ' A response that is not a JSON array makes this throw, which the Catch turns
                    ' into ArgumentException.
                    Dim Resultats = JsonConvert.DeserializeObject(Of GLPI_PluginFieldsEntitysoplanning())(MyResponse.Content.ToString)

                    For Each UnArticle In Resultats
                        ' The Integer field is compared with the String parameter after
                        ' conversion, so "11" matches 11 but not 1 or 111. itemtype is not checked
                        ' again here, and the first match wins because of Exit For.
                        If UnArticle.items_id = items_id Then
                            Me.id = UnArticle.id
                            Me.items_id = UnArticle.items_id
                            Me.itemtype = UnArticle.itemtype
                            Me.soplanningidprojetfield = UnArticle.soplanningidprojetfield
                            Exit For
                        End If
                    Next


                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, MyResponse.Content.ToString)
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, MyResponse.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, MyResponse.Content.ToString)
            End Select

        Catch ex As Exception
            ' Me.id is 0 here unless the loop had already copied a match before the failure.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If

            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " - Erreur ID" & Me.id &
                                        IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))

        End Try
    End Sub


End Class

Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_PluginFieldsDocumentgenerationtoolbox
    Public Property id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property plugin_fields_containers_id As Integer
    Public Property plugin_fields_typedegenerationfielddropdowns_id As Integer
    ''' <summary>
    ''' Neither constructor copies links from the response, so it stays Nothing.
    ''' </summary>
    Public Property links As Link()

    ''' <summary>
    ''' Json.NET builds instances through this parameterless constructor when deserializing, so it
    ''' must stay empty and send no request.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(itemId As Integer)
        ' The record id goes into the path, so itemId 12 requests
        ' /PluginFieldsDocumentgenerationtoolbox/12 under GLPI_API_URL.
        Dim client = New RestClient(GLPI_API_URL & "/PluginFieldsDocumentgenerationtoolbox/" & itemId)
        Dim request = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim RestResponse As IRestResponse = Nothing
        Try
            ' RestSharp's Execute reports transport failures as a response with status 0 instead
            ' of throwing, so here they reach the Case Else log.
            RestResponse = client.Execute(request)

            ' Answers other than 200 are only logged; the object comes back with default values
            ' and no exception.
            Select Case RestResponse.StatusCode
                Case Net.HttpStatusCode.OK ' Ok
                    ' A constructor cannot replace Me, so the reply is parsed into a second
                    ' instance built by the empty constructor, and its fields are copied one by
                    ' one. Content that is not a matching JSON object throws and lands in the
                    ' Catch.
                    Dim Obj_GLPI_PluginFieldsDocumentgenerationtoolbox = JsonConvert.DeserializeObject(Of GLPI_PluginFieldsDocumentgenerationtoolbox)(RestResponse.Content.ToString)
                    id = Obj_GLPI_PluginFieldsDocumentgenerationtoolbox.id
                    items_id = Obj_GLPI_PluginFieldsDocumentgenerationtoolbox.items_id
                    itemtype = Obj_GLPI_PluginFieldsDocumentgenerationtoolbox.itemtype
                    plugin_fields_containers_id = Obj_GLPI_PluginFieldsDocumentgenerationtoolbox.plugin_fields_containers_id
                    plugin_fields_typedegenerationfielddropdowns_id = Obj_GLPI_PluginFieldsDocumentgenerationtoolbox.plugin_fields_typedegenerationfielddropdowns_id

                Case Net.HttpStatusCode.BadRequest 'Bad Request
                    ' GetCurrentMethod().Name inside a constructor is ".ctor", so these entries
                    ' carry no class name, unlike the Catch entries that prefix Me.ToString.
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, RestResponse.Content.ToString)

                Case Net.HttpStatusCode.Unauthorized 'Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, RestResponse.Content.ToString)

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, RestResponse.Content.ToString)

            End Select
        Catch ex As Exception
            ' itemId is logged even when the request itself succeeded and only parsing failed.
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & itemId)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' The exception text is included only when DEBUG_Appli is on.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & itemId & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub
    Public Sub New(ByVal itemtype As String, ByVal items_id As Integer)
        Dim client = New RestClient(GLPI_API_URL & "/PluginFieldsDocumentgenerationtoolbox")
        Dim request = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' The two searchText filters narrow the list on the server. The reply may still hold rows
        ' whose items_id merely contains the number, such as 112 for 12, which the exact
        ' comparison below discards.
        request.AddQueryParameter("searchText[itemtype]", itemtype)
        request.AddQueryParameter("searchText[items_id]", items_id)
        Dim RestResponse As IRestResponse = Nothing
        Try
            RestResponse = client.Execute(request)

            Select Case RestResponse.StatusCode
                Case Net.HttpStatusCode.OK ' Ok
                    ' The search answers with a JSON array. A literal null body leaves Resultats
                    ' as Nothing, and the For Each then throws, which the Catch turns into an
                    ' ArgumentException.
                    Dim Resultats = JsonConvert.DeserializeObject(Of GLPI_PluginFieldsDocumentgenerationtoolbox())(RestResponse.Content.ToString)

                    For Each x In Resultats
                        ' Only the first row whose items_id matches exactly is copied; if none
                        ' matches, the properties keep their defaults.
                        If x.items_id = items_id Then
                            id = x.id
                            ' Me. is required here because the parameters itemtype and items_id
                            ' hide the properties of the same name; id needs none.
                            Me.items_id = x.items_id
                            Me.itemtype = x.itemtype
                            Me.plugin_fields_containers_id = x.plugin_fields_containers_id
                            Me.plugin_fields_typedegenerationfielddropdowns_id = x.plugin_fields_typedegenerationfielddropdowns_id
                            Exit For
                        End If
                    Next

                Case Net.HttpStatusCode.BadRequest 'Bad Request
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, RestResponse.Content.ToString)

                Case Net.HttpStatusCode.Unauthorized 'Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, RestResponse.Content.ToString)

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, RestResponse.Content.ToString)

            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub
End Class

' Loads, creates and updates purchase and warranty records (Infocom) through the REST service at
' GLPI_API_URL, using RestSharp for HTTP and Newtonsoft.Json for the bodies. Two constructors load
' a record: one by its id, one by searching for the item it belongs to. Both copy a subset of
' fields into the new object. Post_GLPI creates a record from the current property values and
' stores the returned id, which Put_GLPI then uses to address its update. Every request sends the
' app-token header and the session_token query parameter from shared values, so those must hold
' valid tokens before any call. Failures are logged and rethrown as ArgumentException.
Imports Newtonsoft.Json.Linq
Imports RestSharp
Public Class GLPI_Infocom 
    ''' <summary>
    ''' Stays 0 until a constructor or Post_GLPI fills it. Put_GLPI builds its URL from it, and
    ''' request bodies leave it out while it is 0.
    ''' </summary>
    Public Property id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    ''' <summary>
    ''' Several fields are typed Object rather than String so they can hold whatever the JSON
    ''' deserializer produces for them, including null, which the serializer then skips.
    ''' </summary>
    Public Property buy_date As Object
    Public Property use_date As String
    Public Property warranty_duration As Integer
    Public Property warranty_info As Object
    Public Property suppliers_id As Integer
    Public Property order_number As Object
    Public Property delivery_number As Object
    Public Property immo_number As Object
    Public Property value As String
    Public Property warranty_value As String
    Public Property sink_time As Integer
    Public Property sink_type As Integer
    Public Property sink_coeff As Integer
    Public Property comment As Object
    Public Property bill As Object
    Public Property budgets_id As Integer
    Public Property alert As Integer
    Public Property order_date As Object
    Public Property delivery_date As Object
    Public Property inventory_date As Object
    Public Property warranty_date As String
    Public Property date_mod As String
    Public Property date_creation As String
    Public Property decommission_date As Object
    Public Property businesscriticities_id As Integer
    Public Property links As Link()

    ''' <summary>
    ''' Returns "ID" followed by the new id on 201 Created, a French message on 400 or 401, or the
    ''' status code name for any other status. Exceptions reach the caller as ArgumentException.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim Resultat As String

        Dim REST = New RestClient(GLPI_API_URL + "/Infocom")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing

        ' Requete HTTP en mode POST

        ' AddHeader() : Add header to request
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)

        ' AddParameter() : Add parameter to request. These will be appended to the query string if GET, otherwise form-encoded in the body (POST, etc).
        ' Session_token
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' AddJsonBody() : Set JSON body of request
        Dim json As New GLPI_Input
        ' The record travels inside GLPI_Input's input property rather than as the top-level
        ' object.
        json.input = Me
        Dim settings As New Newtonsoft.Json.JsonSerializerSettings
        ' Null properties are dropped, so unset Object and String fields are not sent.
        settings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        ' Properties equal to their type's default are dropped too. An Integer field set to 0 is
        ' therefore never sent by Post_GLPI or Put_GLPI, so these methods cannot set a value to 0.
        settings.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(json, Newtonsoft.Json.Formatting.Indented, settings))
        Try
            response = REST.Execute(request)

            Select Case response.StatusCode

                Case System.Net.HttpStatusCode.Created
                    Dim ParsedResponse As JObject = JObject.Parse(response.Content)
                    ' For a response {"id":42}, Val turns "42" into 42 for the id, and the method
                    ' returns "ID42". If the body has no id member, GetValue returns Nothing, the
                    ' call throws, and control lands in the Catch below.
                    Me.id = Val(ParsedResponse.GetValue("id").ToString)
                    Resultat = "ID" & ParsedResponse.GetValue("id").ToString
                Case System.Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                    Resultat = "Erreur de requête"
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                    Resultat = "Accès non autorisé"
                ' Other statuses are not logged; a 404, for example, returns "NotFound".
                Case Else
                    Resultat = response.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' ToString() is not overridden in this class, so it yields the type name. The rethrown
            ' message includes ex.Message only when DEBUG_Appli is set.
            Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
        Return Resultat
    End Function

    ''' <summary>
    ''' Updates the record at Infocom/{id}, so id must already be set, for example by Post_GLPI or a
    ''' loading constructor. Only 200 OK counts as success.
    ''' </summary>
    Public Sub Put_GLPI()
        Dim REST = New RestClient(GLPI_API_URL + "/Infocom/" + Me.id.ToString)
        Dim request As New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing

        ' Requete HTTP en mode PUT

        ' AddHeader() : Add header to request
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)

        ' AddParameter() : Add parameter to request. These will be appended to the query string if GET, otherwise form-encoded in the body (POST, etc).

        ' Session_token
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' AddJsonBody() : Set JSON body of request
        Dim json As New GLPI_Input
        json.input = Me
        Dim settings As New Newtonsoft.Json.JsonSerializerSettings
        settings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        settings.DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Ignore
        request.AddJsonBody(Newtonsoft.Json.JsonConvert.SerializeObject(json, Newtonsoft.Json.Formatting.Indented, settings))
        Try
            response = REST.Execute(request)

            Select Case response.StatusCode

                Case System.Net.HttpStatusCode.OK
                    Exit Select
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                    ' This Throw is caught by the Catch below. A non-OK status therefore reaches
                    ' the caller as ArgumentException, and the status name appears in its message
                    ' only in debug mode.
                    Throw New Exception(response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub
    ''' <summary>
    ''' The deserializer uses this parameterless constructor to build the temporary objects in the
    ''' other constructors, so building them sends no request of its own.
    ''' </summary>
    Sub New()

    End Sub
    ''' <summary>
    ''' Loads one record by id. On 200 only nine fields are copied, and the rest keep their
    ''' defaults, so a later Put_GLPI sends just those non-default values. On 400 or 401 the body is
    ''' logged and the object stays with id 0. Other statuses are neither logged nor raised.
    ''' </summary>
    Sub New(Id As Integer)
        '///////// Connexion API REST GPLI
        Dim REST = New RestClient(GLPI_API_URL & "/Infocom/" & Id)
        Dim request As New RestRequest(Method.GET)

        ' Requete HTTP en mode Get

        ' AddHeader() : Add header to request
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)

        '' Session_token
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim response As IRestResponse = Nothing
        Try
            response = REST.Execute(request)
            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.OK
                    Dim tempInfocom = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_Infocom)(response.Content.ToString())
                    Me.id = tempInfocom.id
                    Me.items_id = tempInfocom.items_id
                    Me.itemtype = tempInfocom.itemtype
                    Me.entities_id = tempInfocom.entities_id
                    Me.buy_date = tempInfocom.buy_date
                    Me.use_date = tempInfocom.use_date
                    Me.warranty_duration = tempInfocom.warranty_duration
                    Me.warranty_date = tempInfocom.warranty_date
                    Me.inventory_date = tempInfocom.inventory_date
                Case System.Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
            End Select
        Catch ex As Exception
            ' Me.id is still 0 here unless the copy above already ran, so the requested Id does
            ' not appear in this log entry.
            Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Searches Infocom records with searchText filters on itemtype and items_id. The entities_id
    ''' filter is added only when it is non-zero, so the default 0 means no entity filter.
    ''' </summary>
    Sub New(itemtype As String, items_id As Integer, Optional entities_id As Integer = 0)
        '///////// Connexion API REST GPLI
        Dim REST = New RestClient(GLPI_API_URL & "/Infocom")
        Dim request As New RestRequest(Method.GET)

        ' Requete HTTP en mode Get

        ' AddHeader() : Add header to request
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)

        '' Session_token
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Item 
        request.AddQueryParameter("searchText[itemtype]", itemtype)
        request.AddQueryParameter("searchText[items_id]", items_id)
        If entities_id <> 0 Then
            request.AddQueryParameter("searchText[entities_id]", entities_id)
        End If

        Dim response As IRestResponse = Nothing
        Try
            response = REST.Execute(request)
            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.OK
                    ' The body must be a JSON array of records. Any other shape makes
                    ' deserialization throw and ends in the Catch.
                    Dim SearchJson = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_Infocom())(response.Content.ToString())

                    For Each element In SearchJson
                        ' Only items_id is checked, with exact equality, and the first hit wins.
                        ' If the response lists items 112 then 12 for items_id 12, the second is
                        ' copied. With no match or an empty array, the object keeps id 0 and no
                        ' error is raised.
                        If element.items_id = items_id Then
                            Me.id = element.id
                            Me.items_id = element.items_id
                            Me.itemtype = element.itemtype
                            Me.entities_id = element.entities_id
                            Me.buy_date = element.buy_date
                            Me.use_date = element.use_date
                            Me.warranty_duration = element.warranty_duration
                            Me.warranty_date = element.warranty_date
                            Me.inventory_date = element.inventory_date
                            Exit For
                        End If
                    Next
                ' As in the id constructor, 400 and 401 are only logged, and any other status
                ' leaves the object empty without notice.
                Case System.Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
            End Select
        Catch ex As Exception
            Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub
End Class

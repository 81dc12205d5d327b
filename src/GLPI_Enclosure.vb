' Mirrors one enclosure record of the REST API at GLPI_API_URL, with one property per JSON key.
' Post_GLPI creates the record and writes the returned id back into id. Put_GLPI updates the
' record addressed by id. The Integer constructor loads a record by id, and the String constructor
' loads the first match of a serial or inventory-number search. Every call reads the shared
' GLPI_API_URL, GLPI_API_APP_TOKEN and GLPI_API_SESSION_TOKEN values, so a session token must
' already be set. Exceptions are logged and rethrown as ArgumentException carrying the id, plus
' the inner message when DEBUG_Appli is on.
Imports System.Net
Imports RestSharp
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class GLPI_Enclosure

    Public Property id As Integer
    Public Property name As String
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property locations_id As Integer
    Public Property serial As String
    Public Property otherserial As String
    ''' <summary>
    ''' Typed String, yet both loading constructors store the integer part of the returned value
    ''' here, so a returned 3 becomes "3", and a non-numeric value becomes "0".
    ''' </summary>
    Public Property enclosuremodels_id As String
    Public Property users_id_tech As Integer
    Public Property groups_id_tech As Integer
    Public Property is_template As Integer
    Public Property template_name As Object
    Public Property is_deleted As Integer
    Public Property orientation As Object
    Public Property power_supplies As Integer
    Public Property states_id As Integer
    Public Property comment As String
    Public Property manufacturers_id As Integer
    Public Property date_mod As String
    Public Property date_creation As String
    ''' <summary>
    ''' The empty parentheses after the name are a parameter list, so this is an array of Link; the
    ''' loading constructors never fill it.
    ''' </summary>
    Public Property links() As Link()

    ''' <summary>
    ''' Returns "ID" followed by the new id on 201, a French message on 400 or 401, and otherwise
    ''' the status name, for example "NotFound", without logging.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim Result_str As String

        Dim client = New RestClient(GLPI_API_URL & "/Enclosure")
        Dim request = New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing


        'ajout des headers
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        ' The session token travels as a query parameter, while the app token goes in a header.
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' The object is wrapped so the body takes the shape {"input": {...}}.
        Dim _input As New GLPI_Input
        _input.input = Me

        Dim serializerSettings As New JsonSerializerSettings()
        serializerSettings.NullValueHandling = NullValueHandling.Ignore
        ' Together with the line above, this omits null strings and every Integer left at 0, so a
        ' field cannot be set to 0 this way; is_deleted = 0, for example, is simply not sent.
        serializerSettings.DefaultValueHandling = DefaultValueHandling.Ignore

        'ajout du parametre JSON
        request.AddJsonBody(JsonConvert.SerializeObject(_input, Formatting.Indented, serializerSettings))


        Try
            ' Only exceptions reach the Catch below; HTTP error codes are handled by the Select.
            response = client.Execute(request)

            Select Case response.StatusCode

                Case HttpStatusCode.Created 'New Enclosure Success
                    Dim objResultApi As JObject
                    objResultApi = JObject.Parse(response.Content)
                    ' Val parses the id text, so "42" gives 42. A 201 body without a parseable id
                    ' throws here and ends in the Catch.
                    id = Val(objResultApi.GetValue("id").ToString)
                    Result_str = "ID" & objResultApi.GetValue("id").ToString

                Case HttpStatusCode.BadRequest 'Bad request (with error message)
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                    Result_str = "Erreur de requête"

                Case HttpStatusCode.Unauthorized 'Bad credentials
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                    Result_str = "Accès non autorisé"

                Case Else
                    'Erreur inconnue
                    Result_str = response.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' id is still 0 here unless the failure happened after it was set.
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            ' IIf evaluates both branches, but both are plain strings, so this only decides
            ' whether ex.Message is appended.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
        Return Result_str
    End Function

    ''' <summary>
    ''' Requires id to be set already, either by a loading constructor or by Post_GLPI. The whole
    ''' object is serialized under the same null and default rules as Post_GLPI, so id itself is
    ''' sent as well.
    ''' </summary>
    Public Sub Put_GLPI()
        Dim client = New RestClient(GLPI_API_URL & "/Enclosure/" & id.ToString)
        Dim request = New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing

        'ajout des headers
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim _input As New GLPI_Input
        _input.input = Me

        Dim serializerSettings As New JsonSerializerSettings()
        serializerSettings.NullValueHandling = NullValueHandling.Ignore
        serializerSettings.DefaultValueHandling = DefaultValueHandling.Ignore

        'ajout du parametre JSON
        request.AddJsonBody(JsonConvert.SerializeObject(_input, Formatting.Indented, serializerSettings))

        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                ' 200 is the only success. Any other code is logged and thrown, and the Catch
                ' turns it into an ArgumentException whose debug text is the status name.
                Case HttpStatusCode.OK '200
                Case Else
                    'BadRequest - 400 le serveur n'a pas compris la requête car la syntaxe est incorrecte.
                    'Unauthorized - 401 authentification est requise mais a échoué.
                    '404 Not Found - non trouvé
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                    Throw New Exception(response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try

    End Sub

    ''' <summary>
    ''' Starts a new record before Post_GLPI. Json.NET also uses this parameterless constructor when
    ''' the loading constructors deserialize, so deserializing does not call back into them.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' On any non-200 answer the code only logs, leaving every field at its default and id at 0, so
    ''' callers must check id to know whether a record loaded.
    ''' </summary>
    Sub New(Id As Integer)
        Dim client = New RestClient(GLPI_API_URL & "/Enclosure/" & Id)
        Dim request = New RestRequest(Method.GET)

        'ajout des headers
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)


        Dim response As IRestResponse = Nothing
        Try
            response = client.Execute(request)

            Select Case response.StatusCode

                Case HttpStatusCode.OK '200
                    ' Declared As Object, so the member reads below are late-bound.
                    Dim tempEnclosure As Object = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_Enclosure)(response.Content.ToString)

                    ' Only these fields are copied. is_recursive, the tech user and group ids, the
                    ' template fields, is_deleted, the dates and links keep their defaults, and a
                    ' later Put_GLPI will not send them.
                    Me.id = tempEnclosure.id
                    Me.name = tempEnclosure.name
                    Me.entities_id = tempEnclosure.entities_id
                    Me.locations_id = tempEnclosure.locations_id
                    Me.serial = tempEnclosure.serial
                    Me.otherserial = tempEnclosure.otherserial
                    ' Int(Val(...)) keeps the integer part, which is then stored back as text.
                    Me.enclosuremodels_id = Int(Val(tempEnclosure.enclosuremodels_id))
                    Me.orientation = tempEnclosure.orientation
                    Me.power_supplies = tempEnclosure.power_supplies
                    Me.states_id = tempEnclosure.states_id
                    Me.comment = tempEnclosure.comment
                    Me.manufacturers_id = tempEnclosure.manufacturers_id

                Case HttpStatusCode.BadRequest '400 - Bad request with the error message returned
                    'le serveur n'a pas compris la requête car la syntaxe est incorrecte.
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                Case HttpStatusCode.Unauthorized '401 - Bad credentials
                    'authentification est requise mais a échoué.
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                Case Else '?? - Error
                    'Le code HTTP n'est pas reconnu.
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)

            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Searches by text and loads the first hit into this instance. The response handling matches
    ''' the Integer constructor.
    ''' </summary>
    Sub New(searchText As String)

        Dim client = New RestClient(GLPI_API_URL & "/Enclosure")
        Dim request = New RestRequest(Method.GET)

        'ajout des headers
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
            'Limite le range de réponse
            request.AddQueryParameter("range", "0-0")

            ' Case is ignored for the prefix test because the text is lowercased first.
            searchText = Trim(searchText)
            'Filtres
            If LCase(searchText) Like "inv*" Then
                If IsNumeric(Mid(searchText, 4)) = True Then
                    request.AddQueryParameter("searchText[otherserial]", Format(Val(Mid(searchText, 4)), "0000000"))
                Else
                    request.AddQueryParameter("searchText[otherserial]", Mid(searchText, 4))
                End If
            Else
                request.AddQueryParameter("searchText[serial]", searchText)
            End If

            Dim response As IRestResponse = Nothing
        Try
            response = client.Execute(request)
            Select Case response.StatusCode

                Case HttpStatusCode.OK, HttpStatusCode.PartialContent '200, 206
                    ' With no match the array is empty and indexing element 0 throws. That lands
                    ' in the Catch, so a failed search raises ArgumentException instead of leaving
                    ' id at 0.
                    Dim tempEnclosure As Object = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_Enclosure())(response.Content.ToString)(0)
                    Me.id = tempEnclosure.id
                    Me.name = tempEnclosure.name
                    Me.entities_id = tempEnclosure.entities_id
                    Me.locations_id = tempEnclosure.locations_id
                    Me.serial = tempEnclosure.serial
                    Me.otherserial = tempEnclosure.otherserial
                    Me.enclosuremodels_id = Int(Val(tempEnclosure.enclosuremodels_id))
                    Me.orientation = tempEnclosure.orientation
                    Me.power_supplies = tempEnclosure.power_supplies
                    Me.states_id = tempEnclosure.states_id
                    Me.comment = tempEnclosure.comment
                    Me.manufacturers_id = tempEnclosure.manufacturers_id

                Case HttpStatusCode.BadRequest '400 -  Bad request with the error message returned
                    'le serveur n'a pas compris la requête car la syntaxe est incorrecte.
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                Case HttpStatusCode.Unauthorized '401 - Bad credentials
                    'authentification est requise mais a échoué.
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
                Case Else   '?? - Error
                    'Le code HTTP n'est pas reconnu.
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, response.Content.ToString)
            End Select

        Catch ex As Exception
            ' id is 0 here unless element 0 was read before the failure.
            Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try

        
    End Sub
End Class

''' <summary>
''' Holds only an id and a name; no code in this file creates or fills it.
''' </summary>
Public Class GLPI_EnclosureType
    Sub New()

    End Sub

    Public Property id As Integer

    Public Property name As String
End Class

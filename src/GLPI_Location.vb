' Maps a GLPI location record onto properties and moves it to and from the GLPI REST API through
' RestSharp. Each call builds its own RestClient on GLPI_API_URL, sends the app-token header and
' the session_token query parameter from shared values, and branches on the HTTP status. Post_GLPI
' creates the record and stores the returned id on the instance, while Delete_GLPI builds its URL
' from that id, so the id must be set first by creation or by a loading constructor. Two
' constructors fill the instance from a GET, by id or by name search. Exceptions inside each
' request block are logged and rethrown as ArgumentException.
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_Location
    'Location principal propriety
    Public Property id As Int32
    Public Property entities_id As Int32
    Public Property is_recursive As Int32
    Public Property name As String
    Public Property locations_id As Int32
    Public Property completename As String
    Public Property comment As String
    Public Property level As Int32
    Public Property ancestors_cache As String
    Public Property sons_cache As String
    Public Property address As String
    Public Property postcode As String
    Public Property town As String
    Public Property state As String
    Public Property country As String
    Public Property building As String
    Public Property room As String
    Public Property latitude As String
    Public Property longitude As String
    Public Property altitude As String
    Public Property date_mod As String
    Public Property date_creation As String
    ''' <summary>
    ''' Filled only when a whole record is deserialized; neither loading constructor copies it onto
    ''' the instance.
    ''' </summary>
    Public Property links() As Link()

    ''' <summary>Créer la locaion dans GLPI</summary>
    ''' <returns>Message de retour</returns>
    Public Function Post_GLPI() As String
        Dim client As New RestClient(GLPI_API_URL & "/location")
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' The instance is sent nested under input rather than as the top-level JSON object.
        Dim serialize_objet As New GLPI_Input With {
            .input = Me
        }

        'preparation du json pour la creation de l'objet
        Dim jsonParams = New JsonSerializerSettings() With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }
        ' Null members and members at their default value are left out. A new location with only
        ' name set serializes to just its name under input, since id 0 and the other Int32 zeros
        ' are dropped. A deliberate 0, such as is_recursive = 0, is therefore never sent either.
        request.AddJsonBody(JsonConvert.SerializeObject(serialize_objet, Formatting.Indented, jsonParams))


        Try
            'execution de la requete
            response = client.Execute(request)

            ' The server may answer 201 or 200, and both are read the same way. The body is parsed
            ' only to take the new id.
            Select Case response.StatusCode
                Case HttpStatusCode.Created
                    Dim result_obj As GLPI_Post_Result = JsonConvert.DeserializeObject(Of GLPI_Post_Result)(response.Content.ToString)
                    ' Storing the id lets a later Delete_GLPI on this same instance reach the
                    ' created record.
                    Me.id = result_obj.id
                    ' A returned id of 42 gives "ID42". Every other branch returns plain text, so
                    ' callers tell success apart by the ID prefix.
                    Return "ID" & result_obj.id

                Case HttpStatusCode.OK
                    Dim result_obj As GLPI_Post_Result = JsonConvert.DeserializeObject(Of GLPI_Post_Result)(response.Content.ToString)
                    Me.id = result_obj.id
                    Return "ID" & result_obj.id

                Case HttpStatusCode.BadRequest

                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Return "Erreur de requête"

                Case HttpStatusCode.Unauthorized

                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Return "Accès non autorisé"

                ' Other statuses are not logged and come back as the enum name, for example
                ' "Forbidden" or "InternalServerError".
                Case Else
                    Return response.StatusCode.ToString
            End Select

        Catch ex As Exception
            ' Me.ToString gives the type name here because the class does not override it. Me.id
            ' is still its value from before the call, usually 0 for a new location. The exception
            ' text carries ex.Message only when DEBUG_Appli is on.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' Suprime la location GLPI
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Function Delete_GLPI() As Boolean

        ' With id still 0, the request goes to /location/0.
        Dim client As New RestClient(GLPI_API_URL & "/location/" & Me.id)
        Dim request As New RestRequest(Method.DELETE)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Try
            'execution de la requete
            response = client.Execute(request)

            ' Returns True only on 200 or 201. Of the failure statuses, only 400 and 401 write the
            ' response body to the log.
            Select Case response.StatusCode
                Case HttpStatusCode.Created
                    Return True

                Case HttpStatusCode.OK
                    Return True

                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Return False

                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Return False

                Case Else
                    Return False

            End Select


        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try


    End Function

    ''' <summary>
    ''' Used to build a location before Post_GLPI. Newtonsoft also uses this public parameterless
    ''' constructor for the DeserializeObject calls below, so the request-making overloads are not
    ''' called again during parsing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Création de l'objet location GLPI avec son ID
    ''' </summary>
    ''' <param name="Id">ID de la location GLPI</param>
    Public Sub New(ByVal Id As Int32)

        ' Loads a single location by its id.
        Dim client As New RestClient(GLPI_API_URL & "/location/" & Id)
        Dim request As New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing

        Try
            'execution de la requete
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.OK
                    ' Only a subset of fields is copied from the parsed record: id, name,
                    ' entities_id, comment, address, postcode, town, latitude, longitude and
                    ' is_recursive. Properties such as completename, level or building stay unset.
                    Dim tempLocation = JsonConvert.DeserializeObject(Of GLPI_Location)(response.Content.ToString)

                    Me.id = tempLocation.id
                    Me.name = tempLocation.name
                    Me.entities_id = tempLocation.entities_id
                    Me.comment = tempLocation.comment

                    Me.address = tempLocation.address
                    Me.postcode = tempLocation.postcode
                    Me.town = tempLocation.town

                    Me.latitude = tempLocation.latitude
                    Me.longitude = tempLocation.longitude
                    Me.comment = tempLocation.comment
                    Me.is_recursive = tempLocation.is_recursive

                ' Failure statuses are logged but do not throw, so the object is still built with
                ' id 0.
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)

                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)

                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)

            End Select


        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            ' Any exception here, including a parse failure, escapes the constructor, and no
            ' object is returned to the caller.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))

        End Try

    End Sub

    ''' <summary>Créaion de l'objet location avec une recherche par son nom</summary>
    ''' <param name="searchText">Nom à renseigner pour la recherche</param>
    Public Sub New(ByVal searchText As String)


        Dim client As New RestClient(GLPI_API_URL & "/location")
        Dim request As New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Passes the search text as a name filter, so the server answers with a JSON array of
        ' matches rather than a single object.
        request.AddQueryParameter("searchText[name]", searchText)
        Dim response As IRestResponse = Nothing

        Try
            'execution de la requete
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.OK
                    Dim objet_json = JsonConvert.DeserializeObject(Of GLPI_Location())(response.Content.ToString)
                    ' No match is not treated as an error. The instance gets id 0 and empty name
                    ' and comment, and the caller has to check the id.
                    If objet_json.Length = 0 Then
                        Me.id = 0
                        Me.name = ""
                        Me.comment = ""
                        Me.is_recursive = 0
                    Else
                        ' When several locations match, only the first one in the server's order
                        ' is used.
                        Dim tempLocation = objet_json(0)

                        Me.id = tempLocation.id
                        Me.name = tempLocation.name
                        Me.entities_id = tempLocation.entities_id
                        Me.comment = tempLocation.comment

                        Me.address = tempLocation.address
                        Me.postcode = tempLocation.postcode
                        Me.town = tempLocation.town

                        Me.latitude = tempLocation.latitude
                        Me.longitude = tempLocation.longitude
                        Me.comment = tempLocation.comment
                        Me.is_recursive = tempLocation.is_recursive
                    End If


                ' Failure statuses only log the response body, which leaves id at 0 as in the
                ' id-based constructor.
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)

                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)

                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            ' Thrown when the request or the array parse fails. Me.id is normally still 0 at this
            ' point, so the message carries "Erreur ID0".
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

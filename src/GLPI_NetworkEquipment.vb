' Maps a GLPI network equipment record to properties and exchanges it with the GLPI REST API's
' NetworkEquipment endpoint. The constructors load a record, either by numeric id or by a search
' text, and copy a subset of its fields into the new instance. Post_GLPI creates a record from the
' current instance and stores the returned id; Put_GLPI sends the current instance to the record
' named by id. Every call reads the API URL, app token and session token from Variable_GLPI, so
' those must be set before any request. Failures are logged through Ecriture_Log, and exceptions
' are rethrown as ArgumentException, with the inner message only when My.Settings.DEBUG_Appli is
' on.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_NetworkEquipment
    ' Champs API GLPI
    Public Property id As Integer
    ''' <summary>
    ''' Integer fields still at 0 are left out of the POST and PUT bodies because serialization uses
    ''' DefaultValueHandling.Ignore, so a PUT cannot set a link back to 0.
    ''' </summary>
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property name As String
    ''' <summary>
    ''' Object-typed fields take whatever the JSON holds, null included; a null value is dropped
    ''' from sent bodies by NullValueHandling.Ignore.
    ''' </summary>
    Public Property ram As Object
    Public Property serial As Object
    Public Property otherserial As String
    Public Property contact As Object
    Public Property contact_num As Object
    Public Property users_id_tech As Integer
    Public Property groups_id_tech As Integer
    Public Property date_mod As String
    Public Property comment As Object
    Public Property locations_id As Integer
    Public Property domains_id As Integer
    Public Property networks_id As Integer
    Public Property networkequipmenttypes_id As Integer
    ''' <summary>
    ''' Nullable so that an absent model stays Nothing and is omitted from the serialized body
    ''' instead of being sent as 0.
    ''' </summary>
    Public Property networkequipmentmodels_id As Nullable(Of Integer)
    Public Property manufacturers_id As Integer
    Public Property is_deleted As Integer
    Public Property is_template As Integer
    Public Property template_name As Object
    Public Property users_id As Integer
    Public Property groups_id As Integer
    Public Property states_id As Integer
    Public Property ticket_tco As String
    Public Property is_dynamic As Integer
    Public Property date_creation As String
    ''' <summary>
    ''' Only filled when JSON is deserialized into this type; none of the constructors copy it.
    ''' </summary>
    Public Property links() As Link()


#Region "API GLPI - NetworkEquipment"
    ''' <summary>
    ''' Créer un matériel réseau sur GLPI
    ''' </summary>
    ''' <returns>Id du matériel réseau créé ou l'erreur</returns>
    Public Function Post_GLPI() As String


        'Création d'un client REST
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL & "/NetworkEquipment")

        'Création d'une requete
        Dim request As New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing

        'Chargement des Headers dans la requete
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        ' The session token goes in the query string while the app token goes in a header; all
        ' requests in this class send both the same way.
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        ' Création des données d'ajout de demandes instance de la classe GLPI_Input
        Dim InputBody As New GLPI_Input
        ' The instance itself becomes the input member, so the body carries every non-null,
        ' non-default property of this object.
        InputBody.input = Me

        'Ajout des données à la requete
        Dim JsonSerialized = JsonConvert.SerializeObject(InputBody, Formatting.Indented, New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore, .DefaultValueHandling = DefaultValueHandling.Ignore})
        request.AddJsonBody(JsonSerialized)

        Try
            'Execution de la requete
            response = client.Execute(request)

            'Traitement des erreurs HTTP
            Select Case response.StatusCode
                ' Only 201 counts as success: the id is read from the response, stored on the
                ' instance and returned with an "ID" prefix, e.g. {"id":42} sets id to 42 and
                ' returns "ID42".
                Case System.Net.HttpStatusCode.Created 'Code 201 : OK
                    Dim jsonObject As JObject = JObject.Parse(response.Content)
                    ' Val yields a Double that is narrowed to Integer on assignment.
                    id = Val(jsonObject.GetValue("id").ToString)
                    Return ("ID" & jsonObject.GetValue("id").ToString)
                Case System.Net.HttpStatusCode.BadRequest 'Code 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                    Return "Erreur de requête"
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                    Return "Accès non autorisé"
                ' Other statuses return the status name, e.g. "Forbidden", without logging;
                ' callers tell success apart by the "ID" prefix.
                Case Else
                    Return response.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' id is still 0 here if the failure came before a 201 response was parsed.
            Ecriture_Log(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' The exception text carries ex.Message only in debug mode; otherwise it holds just
            ' the type, method name and id.
            Throw New ArgumentException(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Function


    ''' <summary>
    ''' Mise à jour d'un matériel réseau sur GLPI
    ''' </summary>
    Public Sub Put_GLPI()

        'Création d'un client REST
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL & "/NetworkEquipment/" & id.ToString)

        'Création d'une requete
        Dim request As New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing

        'Chargement des Headers dans la requete
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        ' Création des données d'ajout de demandes instance de la classe GLPI_Input
        Dim NetworkEquipment As New GLPI_Input
        ' Same wrapping as in Post_GLPI; id must already hold the target record, since it also
        ' forms the URL.
        NetworkEquipment.input = Me

        'Ajout des données à la requete
        Dim JsonSerialized = JsonConvert.SerializeObject(NetworkEquipment, Formatting.Indented, New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore, .DefaultValueHandling = DefaultValueHandling.Ignore})
        request.AddJsonBody(JsonSerialized)

        Try
            'Execution de la requete
            response = client.Execute(request)

            'Traitement des erreurs HTTP
            Select Case response.StatusCode
                ' 200 is the only accepted answer; nothing is read back from the response body.
                Case System.Net.HttpStatusCode.OK 'Code 200 : OK
                'all is OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                    ' This throw is caught by the Catch below, so callers always receive an
                    ' ArgumentException, whose message holds the status name only in debug mode.
                    Throw New Exception(response.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Ecriture_Log(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless constructor, used by Json.NET when it deserializes responses into this type.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Loads one record by id with a GET; on any non-200 status the response is only logged and the
    ''' instance keeps default values, with id at 0.
    ''' </summary>
    Sub New(ByVal IdEquipment As Integer)
        'Création d'un client REST
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL & "/NetworkEquipment/" & IdEquipment)

        'Création d'une requete
        Dim request As New RestRequest(Method.GET)

        'Chargement des Headers dans la requete
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing
        Try
            'Execution de la requete
            response = client.Execute(request)

            'Traitement des erreurs HTTP
            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.OK 'Code 200
                    'Creation de l'objet Materiel

                    Dim NetworkEquipment As Object = JsonConvert.DeserializeObject(Of GLPI_NetworkEquipment)(response.Content.ToString)

                    id = NetworkEquipment.id
                    entities_id = NetworkEquipment.entities_id
                    name = NetworkEquipment.name
                    comment = NetworkEquipment.comment
                    serial = NetworkEquipment.serial
                    otherserial = NetworkEquipment.otherserial
                    networkequipmenttypes_id = NetworkEquipment.networkequipmenttypes_id
                    networkequipmentmodels_id = NetworkEquipment.networkequipmentmodels_id
                    manufacturers_id = NetworkEquipment.manufacturers_id

                ' 400, 401 and all other statuses are logged identically and raise nothing, so
                ' callers must check id to detect a failed load.
                Case System.Net.HttpStatusCode.BadRequest 'Code 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
            End Select
        Catch ex As Exception
            Ecriture_Log(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub
    ''' <summary>
    ''' Loads the first record matching a serial number or an inventory number, using GLPI's
    ''' searchText filter.
    ''' </summary>
    Sub New(ByVal searchText As String)

        'Création d'un client REST
        Dim client As New RestClient(Variable_GLPI.GLPI_API_URL & "/NetworkEquipment")

        'Création d'une requete
        Dim request As New RestRequest(Method.GET)

        'Chargement des Headers dans la requete
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        ' On ne récupère que le premier de la liste
        request.AddQueryParameter("range", "0-0")

        ' Example: " INV123 " trims to "INV123"; lowercased, it matches "inv*", Mid from position
        ' 4 gives "123", which is numeric and is padded to "0000123" for an otherserial search.
        searchText = Trim(searchText)
        If LCase(searchText) Like "inv*" Then
            If IsNumeric(Mid(searchText, 4)) Then
                ' Val then Format pads to seven digits, so "inv42" and "inv0000042" both search
                ' "0000042".
                request.AddQueryParameter("searchText[otherserial]", Format(Val(Mid(searchText, 4)), "0000000"))
            Else
                ' A non-numeric remainder such as "inv-A" is searched as "-A", unpadded.
                request.AddQueryParameter("searchText[otherserial]", Mid(searchText, 4))
            End If
        Else
            ' Text without the "inv" prefix, e.g. "SN42", is searched as the serial.
            request.AddQueryParameter("searchText[serial]", searchText)
        End If

        Dim response As IRestResponse = Nothing

        Try
            'Execution de la requete
            response = client.Execute(request)

            'Traitement des erreurs HTTP
            Select Case response.StatusCode
                ' 206 is accepted because the range restricts the answer to part of the full
                ' result set.
                Case System.Net.HttpStatusCode.OK,
                     System.Net.HttpStatusCode.PartialContent 'Code 200 ou 206
                    'Creation de l'objet Materiel
                    'Renvoie un tableau et non un objet


                    Dim NetworkEquipment_tableau As Object = JsonConvert.DeserializeObject(Of GLPI_NetworkEquipment())(response.Content.ToString)

                    ' Only the first match is used; an empty array makes this index fail, which
                    ' ends in the Catch and an ArgumentException.
                    Dim NetworkEquipment As Object = NetworkEquipment_tableau(0)

                    id = NetworkEquipment.id
                    entities_id = NetworkEquipment.entities_id
                    name = NetworkEquipment.name
                    comment = NetworkEquipment.comment
                    serial = NetworkEquipment.serial
                    otherserial = NetworkEquipment.otherserial
                    networkequipmenttypes_id = NetworkEquipment.networkequipmenttypes_id
                    networkequipmentmodels_id = NetworkEquipment.networkequipmentmodels_id
                    manufacturers_id = NetworkEquipment.manufacturers_id

                Case System.Net.HttpStatusCode.BadRequest 'Code 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case System.Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
                Case Else
                    ' As with the id constructor, failure statuses are only logged, and the
                    ' instance stays at default values.
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString())
            End Select
        Catch ex As Exception
            ' id is usually still 0 here, because it is only set after a successful parse.
            Ecriture_Log(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(MyBase.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub
#End Region


End Class

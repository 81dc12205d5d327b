' Maps a phone record of the GLPI REST API and moves it to and from the server through RestSharp.
' Each call builds a request from the shared GLPI_API_URL, app token and session token, so a
' session must be open before any member here runs. Two constructors load a record, either by
' numeric ID or by serial or inventory text, and copy a subset of its fields into the new
' instance. Post_GLPI creates a record from the current properties and stores the id the server
' returns, while Put_GLPI sends the properties to the record at the current id. Exceptions are
' logged through Ecriture_Log and rethrown as ArgumentException, which carries the inner message
' only when DEBUG_Appli is on.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_Phone
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property name As String
    Public Property date_mod As String
    Public Property contact As String
    Public Property contact_num As String
    Public Property users_id_tech As Integer
    Public Property groups_id_tech As Integer
    Public Property comment As String
    Public Property serial As String
    Public Property otherserial As String
    Public Property locations_id As Integer
    Public Property phonetypes_id As Integer
    ''' <summary>
    ''' This is the one nullable ID, so Nothing is left out of the JSON by NullValueHandling.Ignore,
    ''' whereas the plain Integer fields are left out when they are 0 by
    ''' DefaultValueHandling.Ignore.
    ''' </summary>
    Public Property phonemodels_id As Integer?
    Public Property brand As String
    Public Property phonepowersupplies_id As Integer
    Public Property number_line As String
    Public Property have_headset As Integer
    Public Property have_hp As Integer
    Public Property manufacturers_id As Integer
    Public Property is_global As Integer
    Public Property is_deleted As Integer
    Public Property is_template As Integer
    Public Property template_name As Object
    Public Property users_id As Integer
    Public Property groups_id As Integer
    Public Property states_id As Integer
    Public Property ticket_tco As String
    Public Property is_dynamic As Integer
    Public Property date_creation As String
    Public Property is_recursive As Integer
    ''' <summary>
    ''' Neither loading constructor copies this array, so it stays Nothing on loaded instances and
    ''' is therefore omitted when serialized.
    ''' </summary>
    Public Property links As Link()

    Public Function Post_GLPI() As String
        'content-type: Application/JSON
        Dim retour_fonction As String
        'Création du POST
        Dim client = New RestClient(GLPI_API_URL & "/Phone")
        Dim MyRequest = New RestRequest(Method.POST)
        Dim response As IRestResponse = Nothing
        MyRequest.AddHeader("Accept", "application/json")
        MyRequest.AddHeader("app-token", GLPI_API_APP_TOKEN)
        MyRequest.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Wraps Me in the input member, so the body is an object whose input member holds this
        ' phone's non-default properties.
        Dim POSTGLPI As New GLPI_Input With {.input = Me}

        Dim SERIALISATION As New JsonSerializerSettings
        SERIALISATION.NullValueHandling = NullValueHandling.Ignore
        ' Defaults are skipped, so 0 integers and Nothing strings are never sent. For example a
        ' new instance with id 0 posts no id, and a Put can never set users_id back to 0.
        SERIALISATION.DefaultValueHandling = DefaultValueHandling.Ignore
        MyRequest.AddJsonBody(JsonConvert.SerializeObject(POSTGLPI, Formatting.Indented, SERIALISATION))
        Try
            'Execute Request
            response = client.Execute(MyRequest)

            ' Only Created counts as success here. Other statuses return a text instead of
            ' throwing, so callers must check whether the result starts with "ID".
            Select Case response.StatusCode
                Case Net.HttpStatusCode.Created
                    Dim ParsedResponse As JObject = JObject.Parse(response.Content)
                    'Maj de l'ID
                    id = Val(ParsedResponse.GetValue("id").ToString)

                    retour_fonction = "ID" & ParsedResponse.GetValue("id").ToString
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    retour_fonction = "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    retour_fonction = "Accès non autorisé"
                Case Else
                    ' Returns the enum name, for example "InternalServerError", without logging
                    ' the body.
                    retour_fonction = response.StatusCode.ToString
            End Select
        Catch ex As Exception
            'Gestion erreur
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End If
            ' id is usually still 0 here, because it is only set on a successful Created response.
            Throw New System.ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

        Return retour_fonction
    End Function
    Public Sub Put_GLPI()
        'content-type: Application/JSON
        'Création du PUT
        Dim client = New RestClient(GLPI_API_URL & "/Phone/" & id.ToString)
        Dim MyRequest = New RestRequest(Method.PUT)
        MyRequest.AddHeader("Accept", "application/json")
        MyRequest.AddHeader("app-token", GLPI_API_APP_TOKEN)
        MyRequest.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim POSTGLPI As New GLPI_Input With {.input = Me}

        Dim SERIALISATION As New JsonSerializerSettings
        SERIALISATION.NullValueHandling = NullValueHandling.Ignore
        SERIALISATION.DefaultValueHandling = DefaultValueHandling.Ignore
        MyRequest.AddJsonBody(JsonConvert.SerializeObject(POSTGLPI, Formatting.Indented, SERIALISATION))
        Dim response As IRestResponse = Nothing
        Try
            'Execute Request
            response = client.Execute(MyRequest)

            ' Any status other than OK logs the body and throws. The Catch below then wraps that
            ' exception, so a caller always receives an ArgumentException on failure.
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK

                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                    Throw New Exception(response.StatusCode.ToString)

            End Select
        Catch ex As Exception
            'Gestion erreur
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New System.ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub

    ''' <summary>
    ''' Builds an empty phone for Post_GLPI. It also gives the DeserializeObject calls in the other
    ''' constructors a plain constructor to use instead of one of the parameterized ones.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Creation objet par recuperation API via ID
    ''' </summary>
    ''' <param name="Id">ID GLPI</param>
    Public Sub New(ByVal Id As Integer)
        'Création du GET
        Dim client = New RestSharp.RestClient(GLPI_API_URL & "/Phone/" & Id)
        Dim MyRequest = New RestSharp.RestRequest(Method.GET)
        MyRequest.AddHeader("Accept", "application/json")
        MyRequest.AddHeader("app-token", GLPI_API_APP_TOKEN)
        MyRequest.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Creation Objet
        Dim response As IRestResponse = Nothing
        Try
            'Execute Request
            response = client.Execute(MyRequest)

            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' Deserializes into a temporary instance and copies only nine fields. All
                    ' other properties keep their defaults, so a later Put_GLPI omits them.
                    Dim tempPhone = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GLPI_Phone)(response.Content.ToString)

                    ' Visual Basic names are not case-sensitive, so a bare id here would mean the
                    ' parameter Id. Me. is needed to reach the property.
                    Me.id = tempPhone.id
                    entities_id = tempPhone.entities_id
                    name = tempPhone.name
                    comment = tempPhone.comment
                    serial = tempPhone.serial
                    otherserial = tempPhone.otherserial
                    phonetypes_id = tempPhone.phonetypes_id
                    phonemodels_id = tempPhone.phonemodels_id
                    manufacturers_id = tempPhone.manufacturers_id


                ' Statuses other than OK are only logged. The constructor then returns normally
                ' with id 0 and empty fields, so callers must test id.
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            'Gestion erreur
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New System.ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))

        End Try

    End Sub


    ''' <summary>
    ''' Creation objet par recuperation API par NUM INV ou NUM SERIE
    ''' </summary>
    ''' <param name="searchText">Serial ou INV Numéro</param>
    Public Sub New(ByVal searchText As String)
        'Création du GET
        Dim client = New RestClient(GLPI_API_URL & "/Phone")
        Dim MyRequest = New RestRequest(Method.GET)
        MyRequest.AddHeader("Accept", "application/json")
        MyRequest.AddHeader("app-token", GLPI_API_APP_TOKEN)
        MyRequest.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Asks the API for only the first match. A partial result can come back as PartialContent,
        ' which is why that status is accepted below.
        MyRequest.AddQueryParameter("range", "0-0")


        searchText = Trim(searchText)
        ' Matching is case-insensitive after LCase. "INV123" keeps "123", which is numeric and is
        ' padded to "0000123". "INVABC" keeps "ABC" and is searched as is.
        If LCase(searchText) Like "inv*" Then
            'RECHERCHE PAR NUM INV
            If IsNumeric(Mid(searchText, 4)) Then
                'CONTIENT UN NUMERO
                MyRequest.AddQueryParameter("searchText[otherserial]", Format(Val(Mid(searchText, 4)), "0000000"))
            Else
                'CONTIENT PAS DE NUMERO
                MyRequest.AddQueryParameter("searchText[otherserial]", Mid(searchText, 4))
            End If

        Else
            'RECHERCHE PAR NUM SERIE
            MyRequest.AddQueryParameter("searchText[serial]", searchText)

        End If

        'Creation Objet
        Dim response As IRestResponse = Nothing
        Try
            'Execute Request
            response = client.Execute(MyRequest)

            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK, Net.HttpStatusCode.PartialContent
                    ' Takes element (0) of the returned array. An empty array throws here, and the
                    ' Catch turns that into an ArgumentException.
                    Dim tempPhone = Newtonsoft.Json.JsonConvert.
                        DeserializeObject(Of GLPI_Phone())(response.Content.ToString)(0)

                    id = tempPhone.id
                    entities_id = tempPhone.entities_id
                    name = tempPhone.name
                    comment = tempPhone.comment
                    serial = tempPhone.serial
                    otherserial = tempPhone.otherserial
                    phonetypes_id = tempPhone.phonetypes_id
                    phonemodels_id = tempPhone.phonemodels_id
                    manufacturers_id = tempPhone.manufacturers_id


                ' As in the ID constructor, these statuses only log, and the instance is left with
                ' id 0.
                Case Net.HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod.Name, response.Content.ToString)
            End Select
        Catch ex As Exception
            'Gestion erreur
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New System.ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod.Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))

        End Try
    End Sub

End Class

' Holds one GLPI ProjectTaskTeam record, which ties a project task (projecttasks_id) to an item
' named by itemtype and items_id, and sends it to the ProjectTaskTeam endpoint. Post_GLPI creates
' the row and stores the server's number in id, and Put_GLPI updates the row at that id. Both use
' the shared API URL and tokens, and both serialize this object inside a GLPI_Input with null and
' default values left out.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_ProjectTaskTeam
    Private _id As Integer
    Public Property id As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property

    ''' <summary>
    ''' Zero is omitted from the body by the ignore settings, so a POST with no task number set
    ''' sends no projecttasks_id at all.
    ''' </summary>
    Private _projecttasks_id As Integer
    Public Property projecttasks_id As Integer
        Get
            Return _projecttasks_id
        End Get
        Set(value As Integer)
            _projecttasks_id = value
        End Set
    End Property

    ''' <summary>
    ''' Sent as given unless it is Nothing. Its partner items_id is dropped when 0, like any other
    ''' default.
    ''' </summary>
    Private _itemtype As String
    Public Property itemtype As String
        Get
            Return _itemtype
        End Get
        Set(value As String)
            _itemtype = value
        End Set
    End Property

    Private _items_id As Integer
    Public Property items_id As Integer
        Get
            Return _items_id
        End Get
        Set(value As Integer)
            _items_id = value
        End Set
    End Property

    Private _links As Link()
    Public Property links As Link()
        Get
            Return _links
        End Get
        Set(value As Link())
            _links = value
        End Set
    End Property

    ''' <summary>
    ''' Mirrors GLPI_ProjectTask.Post_GLPI: HTTP errors come back as a message string, and only
    ''' exceptions while sending or parsing are rethrown as ArgumentException. On 201, a reply of
    ''' {"id": 8} sets id to 8 and returns ID8.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim client = New RestClient(GLPI_API_URL & "/ProjectTaskTeam")
        Dim request = New RestRequest(Method.POST)
        Dim msg As String
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim Post_Object As New GLPI_Input With {
            .input = Me
        }
        'ignore les valeurs nulles et celles par défaut lors du SerializeObject
        Dim JsonSettings = New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        request.AddJsonBody(JsonConvert.SerializeObject(Post_Object, Formatting.Indented, JsonSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.Created 'Status 201 = Post Ok
                    Dim Jobj = JObject.Parse(response.Content)
                    ' Val turns the id text into a number, and the Integer property takes it by
                    ' implicit conversion.
                    id = Val(Jobj.GetValue("id").ToString)
                    msg = "ID" & Jobj.GetValue("id").ToString
                Case Net.HttpStatusCode.BadRequest 'Status 400
                    'Erreur lors du POST
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    msg = "Erreur de requête" 'Erreur format données
                Case Net.HttpStatusCode.Unauthorized 'Status 401
                    'Session token invalide
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    msg = "Accès non autorisé"
                ' Any other status, 200 included, returns its enum name and leaves id unchanged.
                Case Else
                    msg = response.StatusCode.ToString()
            End Select

        Catch ex As Exception
            'Erreur lors du post
            Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            ' Exception detail is added to the log and to the thrown message only when DEBUG_Appli
            ' is set.
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' Needs id set first. A status other than 200 is logged and raised as ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()
        ' With id still 0, the request targets ProjectTaskTeam/0.
        Dim client = New RestClient(GLPI_API_URL & "/ProjectTaskTeam/" & id.ToString)
        Dim request = New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim Put_Object As New GLPI_Input With {
            .input = Me
        }
        'ignore les valeurs nulles et celles par défaut lors du SerializeObject
        Dim JsonSettings = New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        request.AddJsonBody(JsonConvert.SerializeObject(Put_Object, Formatting.Indented, JsonSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK 'Status 200 = Modif OK
                'Modif OK
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, response.Content.ToString)
                    ' Caught by the enclosing Try and rethrown as ArgumentException, which carries
                    ' this status name only in debug mode.
                    Throw New Exception(response.StatusCode.ToString)

            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub

    ''' <summary>
    ''' Fields start at 0 or Nothing, which the serializer omits, so none of a fresh instance's own
    ''' values are serialized.
    ''' </summary>
    Public Sub New()

    End Sub
End Class

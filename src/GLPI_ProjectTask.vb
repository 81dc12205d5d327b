' Holds one GLPI project task as a plain set of properties and sends it to the REST API, creating
' it with Post_GLPI or changing it with Put_GLPI. Both methods build a RestSharp request to the
' ProjectTask endpoint with the app-token header and the session_token query parameter, wrap this
' object in a GLPI_Input, and serialize it with null and default values left out. Post_GLPI writes
' the server's new number into id, and Put_GLPI puts id in its URL, so a task created here can
' then be updated without setting id by hand. Both methods read the shared GLPI_API_URL and token
' values rather than holding connection state of their own.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Public Class GLPI_ProjectTask
    ''' <summary>
    ''' Stays 0 until Post_GLPI gets a 201 reply or a caller sets it. While it is 0 the serializer
    ''' leaves it out of the body. Once it is nonzero it is sent in the body as well as in the
    ''' Put_GLPI URL.
    ''' </summary>
    Private _id As Integer
    Public Property id As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property

    Private _uuid As String
    Public Property uuid As String
        Get
            Return _uuid
        End Get
        Set(value As String)
            _uuid = value
        End Set
    End Property

    Private _name As String
    Public Property name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Private _content As String
    Public Property content As String
        Get
            Return _content
        End Get
        Set(value As String)
            _content = value
        End Set
    End Property

    Private _comment As String
    Public Property comment As String
        Get
            Return _comment
        End Get
        Set(value As String)
            _comment = value
        End Set
    End Property

    Private _entities_id As Integer
    Public Property entities_id As Integer
        Get
            Return _entities_id
        End Get
        Set(value As Integer)
            _entities_id = value
        End Set
    End Property

    ''' <summary>
    ''' Flags like this one are Integer rather than Boolean. Because default values are ignored when
    ''' serializing, 0 is never sent, so a PUT can set such a flag to a nonzero value but cannot
    ''' write 0.
    ''' </summary>
    Private _is_recursive As Integer
    Public Property is_recursive As Integer
        Get
            Return _is_recursive
        End Get
        Set(value As Integer)
            _is_recursive = value
        End Set
    End Property

    Private _projects_id As Integer
    Public Property projects_id As Integer
        Get
            Return _projects_id
        End Get
        Set(value As Integer)
            _projects_id = value
        End Set
    End Property

    Private _projecttasks_id As Integer
    Public Property projecttasks_id As Integer
        Get
            Return _projecttasks_id
        End Get
        Set(value As Integer)
            _projecttasks_id = value
        End Set
    End Property

    Private _date As String
    Public Property [date] As String
        Get
            Return _date
        End Get
        Set(value As String)
            _date = value
        End Set
    End Property

    Private _date_mod As String
    Public Property date_mod As String
        Get
            Return _date_mod
        End Get
        Set(value As String)
            _date_mod = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object so it can hold Nothing or any value supplied; Nothing is dropped from the JSON
    ''' body by NullValueHandling.Ignore.
    ''' </summary>
    Private _plan_start_date As Object
    Public Property plan_start_date As Object
        Get
            Return _plan_start_date
        End Get
        Set(value As Object)
            _plan_start_date = value
        End Set
    End Property

    Private _plan_end_date As Object
    Public Property plan_end_date As Object
        Get
            Return _plan_end_date
        End Get
        Set(value As Object)
            _plan_end_date = value
        End Set
    End Property

    Private _real_start_date As String
    Public Property real_start_date As String
        Get
            Return _real_start_date
        End Get
        Set(value As String)
            _real_start_date = value
        End Set
    End Property

    Private _real_end_date As String
    Public Property real_end_date As String
        Get
            Return _real_end_date
        End Get
        Set(value As String)
            _real_end_date = value
        End Set
    End Property

    Private _planned_duration As Integer
    Public Property planned_duration As Integer
        Get
            Return _planned_duration
        End Get
        Set(value As Integer)
            _planned_duration = value
        End Set
    End Property

    Private _effective_duration As Integer
    Public Property effective_duration As Integer
        Get
            Return _effective_duration
        End Get
        Set(value As Integer)
            _effective_duration = value
        End Set
    End Property

    Private _projectstates_id As Integer
    Public Property projectstates_id As Integer
        Get
            Return _projectstates_id
        End Get
        Set(value As Integer)
            _projectstates_id = value
        End Set
    End Property

    Private _projecttasktypes_id As Integer
    Public Property projecttasktypes_id As Integer
        Get
            Return _projecttasktypes_id
        End Get
        Set(value As Integer)
            _projecttasktypes_id = value
        End Set
    End Property

    Private _users_id As Integer
    Public Property users_id As Integer
        Get
            Return _users_id
        End Get
        Set(value As Integer)
            _users_id = value
        End Set
    End Property

    ''' <summary>
    ''' Sent only when nonzero: a task at 40 is written as 40, but setting it to 0 leaves the field
    ''' out of the PUT body entirely.
    ''' </summary>
    Private _percent_done As Integer
    Public Property percent_done As Integer
        Get
            Return _percent_done
        End Get
        Set(value As Integer)
            _percent_done = value
        End Set
    End Property

    Private _auto_percent_done As Integer
    Public Property auto_percent_done As Integer
        Get
            Return _auto_percent_done
        End Get
        Set(value As Integer)
            _auto_percent_done = value
        End Set
    End Property

    Private _is_milestone As Integer
    Public Property is_milestone As Integer
        Get
            Return _is_milestone
        End Get
        Set(value As Integer)
            _is_milestone = value
        End Set
    End Property

    Private _projecttasktemplates_id As Integer
    Public Property projecttasktemplates_id As Integer
        Get
            Return _projecttasktemplates_id
        End Get
        Set(value As Integer)
            _projecttasktemplates_id = value
        End Set
    End Property

    Private _is_template As Integer
    Public Property is_template As Integer
        Get
            Return _is_template
        End Get
        Set(value As Integer)
            _is_template = value
        End Set
    End Property

    Private _template_name As Object
    Public Property template_name As Object
        Get
            Return _template_name
        End Get
        Set(value As Object)
            _template_name = value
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
    ''' Creates the task on the server and reports HTTP errors as a returned message rather than
    ''' throwing. On 201 the id from the reply is stored in id and the result is ID followed by that
    ''' number. On 400 or 401 the server body is logged and a fixed French message is returned. Any
    ''' other status returns its enum name. Only a failure while sending the request or reading the
    ''' reply reaches the catch.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim client = New RestClient(GLPI_API_URL & "/ProjectTask")
        Dim request = New RestRequest(Method.POST)
        Dim msg As String
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Me is passed directly, so every public property of this object, links included, is a
        ' candidate for serialization under the wrapper's input member.
        Dim Post_Object As New GLPI_Input With {
            .input = Me
        }
        'ignore les valeurs nulles et celles par défaut lors du SerializeObject
        Dim JsonSettings = New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        ' Indented formatting only adds whitespace. With both ignore settings, a new object with
        ' only name and projects_id set yields an input holding just those two values.
        request.AddJsonBody(JsonConvert.SerializeObject(Post_Object, Formatting.Indented, JsonSettings))
        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                Case Net.HttpStatusCode.Created 'Status 201 = Post Ok
                    ' Worked case: a reply of {"id": 57} sets id to 57 through Val, which reads
                    ' the leading number in the text, and returns ID57. If the reply has no id
                    ' key, GetValue gives Nothing and ToString throws, which lands in the catch.
                    Dim Jobj = JObject.Parse(response.Content)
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
                ' Statuses other than 201, 400 and 401 are returned as their name; for example,
                ' 403 gives Forbidden. A 200 reply also lands here, returning OK without updating
                ' id.
                Case Else
                    msg = response.StatusCode.ToString()
            End Select

        Catch ex As Exception
            'Erreur lors du post
            Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            ' The exception text is logged, and included in the rethrown message, only when
            ' DEBUG_Appli is on. Otherwise the caller sees just the class name, the method name
            ' and id, which is 0 for a task never created.
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' Every caught failure becomes an ArgumentException without the original attached as
            ' its inner exception; msg is not returned on this path.
            Throw New ArgumentException(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' Updates the task whose number is in id, so id must already be set. A status other than
    ''' 200 is logged and raised as ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()
        ' The URL uses id as it stands, so with id still 0 the request goes to ProjectTask/0.
        Dim client = New RestClient(GLPI_API_URL & "/ProjectTask/" & id.ToString)
        Dim request = New RestRequest(Method.PUT)
        Dim response As IRestResponse = Nothing
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Uses the same wrapper and ignore settings as Post_GLPI, so only nonzero, non-null
        ' properties reach the server. Once set, id travels in the body as well.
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
                    ' This throw sits inside the Try, so it is caught just below and replaced by
                    ' ArgumentException. The status name reaches the caller's message only when
                    ' DEBUG_Appli is on.
                    Throw New Exception(response.StatusCode.ToString)

            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try


    End Sub

    ''' <summary>
    ''' Leaves every field at its type default (0 or Nothing), and the serializer settings omit all
    ''' of these from request bodies.
    ''' </summary>
    Public Sub New()

    End Sub
End Class

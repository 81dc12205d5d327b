' Mirrors a project record of the GLPI REST API and moves it to and from the server. The
' parameterless constructor builds an empty record to fill and send with Post_GLPI, which creates
' it and stores the id returned. Put_GLPI then updates the record at /project/{id}, so id must be
' set first. The constructor taking an Id reads a project with a GET and copies only some of its
' fields. Every call takes the URL, app token and session token from Variable_GLPI, so those
' values must be set before any call.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports RestSharp
Imports Newtonsoft.Json
Imports System.Net
Imports Newtonsoft.Json.Linq


Public Class GLPI_Project
    Public Property id As Integer
    Public Property name As String
    Public Property code As String
    Public Property priority As Integer
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property projects_id As Integer
    Public Property projectstates_id As Integer
    Public Property projecttypes_id As Integer
    ''' <summary>
    ''' Bracketed because Date is a Visual Basic keyword; the JSON name is still date.
    ''' </summary>
    Public Property [date] As String
    Public Property date_mod As String
    Public Property users_id As Integer
    Public Property groups_id As Integer
    Public Property plan_start_date As String
    Public Property plan_end_date As String
    Public Property real_start_date As String
    ''' <summary>
    ''' Typed Object, so whatever JSON value arrives is kept as read, with no conversion to a fixed
    ''' type.
    ''' </summary>
    Public Property real_end_date As Object
    Public Property percent_done As Integer
    Public Property auto_percent_done As Integer
    Public Property show_on_global_gantt As Integer
    Public Property content As String
    Public Property comment As String
    Public Property is_deleted As Integer
    Public Property date_creation As String
    Public Property projecttemplates_id As Integer
    Public Property is_template As Integer
    Public Property template_name As Object
    Public Property links As Link()


    ''' <summary>
    ''' Creates the project on the server from the current property values. On success it returns
    ''' "ID" followed by the new id (e.g. "ID42", after which Me.id is 42). A 400 or 401 returns a
    ''' fixed message and any other status returns its name. Only an exception raised during the
    ''' call is thrown, as an ArgumentException.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim Client = New RestClient(Variable_GLPI.GLPI_API_URL & "/project")
        Dim Requete = New RestRequest(Method.POST)
        Dim Reponse As IRestResponse = Nothing

        'Construction de la requète
        'En-tête requete
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        ' The session token travels as a query string parameter, while the app token goes in a
        ' header.
        Requete.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        'Ajout du contenu JSON
        'Selon https://github.com/glpi-project/glpi/blob/master/src/Project.php
        Dim InputGLPI = New GLPI_Input
        ' The project is wrapped in a GLPI_Input, so the body carries it under that object's input
        ' property.
        InputGLPI.input = Me
        Dim jsonSerialiseReglages = New JsonSerializerSettings()
        jsonSerialiseReglages.NullValueHandling = NullValueHandling.Ignore
        ' With both settings, values that are Nothing or equal to their type default are left out
        ' of the JSON. So id 0, any Integer field at 0 and any unset string are not sent, and no
        ' field can be set to 0 or cleared through this body.
        jsonSerialiseReglages.DefaultValueHandling = DefaultValueHandling.Ignore
        Requete.AddJsonBody(JsonConvert.SerializeObject(InputGLPI, Formatting.Indented, jsonSerialiseReglages)) 'Ajoute le contenu à la requete


        Try
            Reponse = Client.Execute(Requete)
            Select Case Reponse.StatusCode
                ' Both 200 and 201 count as success here.
                Case HttpStatusCode.OK, HttpStatusCode.Created 'Si GLPI retourne OK 
                    Dim jsonResponse As JObject = JObject.Parse(Reponse.Content)
                    ' Val reads the leading number of the id text and the result is narrowed to
                    ' Integer. This lets the same object go straight to Put_GLPI afterwards.
                    Me.id = Val(jsonResponse.GetValue("id").ToString)
                    Return "ID" & jsonResponse.GetValue("id").ToString

                Case HttpStatusCode.BadRequest
                    Ecriture_Log(MethodInfo.GetCurrentMethod().Name, Reponse.Content.ToString)
                    Return "Erreur de requête"
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(MethodInfo.GetCurrentMethod().Name, Reponse.Content.ToString)
                    Return "Accès non autorisé"
                Case Else
                    ' Any other code returns the enum name without logging, for example "NotFound"
                    ' for 404.
                    Return Reponse.StatusCode.ToString
            End Select
        Catch ex As Exception
            'Log de l'erreur
            Ecriture_Log(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name, "Erreur ID" & id)
            ' The exception text is logged, and added to the rethrown message, only when
            ' DEBUG_Appli is set.
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name, ex.Message)
            'Remontée de l'erreur
            Throw New ArgumentException(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name & " - " & "Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try


    End Function

    ''' <summary>
    ''' Sends the current values to /project/{id}, returns nothing on 200 and throws on any other
    ''' status. Because default values are skipped, only non-zero, non-Nothing fields are sent.
    ''' After a load with New(Id), that is at most the nine fields that constructor copies.
    ''' </summary>
    Public Sub Put_GLPI()
        Dim Client = New RestClient(Variable_GLPI.GLPI_API_URL & "/project/" & Me.id.ToString)
        Dim Requete = New RestRequest(Method.PUT)
        Dim Reponse As IRestResponse = Nothing

        'Construction de la requète
        'En-tête requete
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        'Ajout du contenu JSON
        'Selon https://github.com/glpi-project/glpi/blob/master/src/Project.php
        Dim InputGLPI = New GLPI_Input
        InputGLPI.input = Me
        Dim jsonSerialiseReglages = New JsonSerializerSettings()
        jsonSerialiseReglages.NullValueHandling = NullValueHandling.Ignore
        jsonSerialiseReglages.DefaultValueHandling = DefaultValueHandling.Ignore
        Requete.AddJsonBody(JsonConvert.SerializeObject(InputGLPI, Formatting.Indented, jsonSerialiseReglages)) 'Ajoute le contenu à la requete


        Try
            Reponse = Client.Execute(Requete)

            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK
                Case Else
                    Ecriture_Log(MethodInfo.GetCurrentMethod().Name, Reponse.Content.ToString)
                    ' The thrown status falls into the Catch below, which logs it and rethrows it
                    ' as an ArgumentException carrying the id.
                    Throw New Exception(Reponse.StatusCode.ToString)
            End Select
        Catch ex As Exception
            'Log de l'erreur
            Ecriture_Log(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name, ex.Message)
            'Remontée de l'erreur
            Throw New ArgumentException(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name & " - " & "Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Empty project with every property at its default, ready to be filled before Post_GLPI.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Loads project Id with a GET. On 200 it copies only id, name, code, priority, entities_id,
    ''' the state and type ids, content and comment; every other property keeps its default. Any
    ''' other status is only logged and leaves id at 0, so callers must test id to know whether the
    ''' load worked.
    ''' </summary>
    Public Sub New(Id As Integer)

        Dim Client = New RestClient(Variable_GLPI.GLPI_API_URL & "/Project/" & Id)
        Dim Requete = New RestRequest(Method.GET)

        'Construction de la requète
        'En tête requete
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", Variable_GLPI.GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", Variable_GLPI.GLPI_API_SESSION_TOKEN)

        Dim Reponse As IRestResponse = Nothing
        Try
            Reponse = Client.Execute(Requete)
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK 'Si GLPI retourne OK 
                    'Récupération du contenu retourné par GLPI en JSON
                    Dim DeserialisationGLPI As Object = JsonConvert.DeserializeObject(Of GLPI_Project)(Reponse.Content.ToString)
                    Me.id = DeserialisationGLPI.id
                    Me.name = DeserialisationGLPI.name
                    Me.code = DeserialisationGLPI.code
                    Me.priority = DeserialisationGLPI.priority
                    Me.entities_id = DeserialisationGLPI.entities_id
                    ' CInt turns the late-bound value into an Integer before it is stored.
                    Me.projectstates_id = CInt(DeserialisationGLPI.projectstates_id)
                    Me.projecttypes_id = CInt(DeserialisationGLPI.projecttypes_id)
                    Me.content = DeserialisationGLPI.content
                    Me.comment = DeserialisationGLPI.comment

                Case HttpStatusCode.BadRequest
                    Ecriture_Log(MethodInfo.GetCurrentMethod().Name, Reponse.Content.ToString)
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(MethodInfo.GetCurrentMethod().Name, Reponse.Content.ToString)
                Case Else
                    Ecriture_Log(MethodInfo.GetCurrentMethod().Name, Reponse.Content.ToString)
            End Select
        Catch ex As Exception
            'Log de l'erreur
            Ecriture_Log(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then Ecriture_Log(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name, ex.Message)
            'Remontée de l'erreur
            Throw New ArgumentException(Me.ToString & " " & MethodInfo.GetCurrentMethod().Name & " - " & "Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

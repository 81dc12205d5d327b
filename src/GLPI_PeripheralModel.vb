' Wraps one peripheral model record of the GLPI REST API. The properties mirror the JSON fields;
' the Id constructor and Search fill the object from the server, Post_GLPI creates the record
' there, and Download_GLPI saves its front picture to disk. Each call builds its own RestSharp
' client from GLPI_API_URL and sends the app token as a header and the session token as a query
' parameter, so those shared values must be set before any call. Download_GLPI relies on id and
' picture_front, which only the Id constructor or Search fill in. Failures are logged through
' Log.Ecriture_Log and, inside the Try blocks, rethrown as ArgumentException.
Imports Newtonsoft.Json
Imports RestSharp
Imports System.Net
Imports Newtonsoft.Json.Linq

Public Class GLPI_PeripheralModel

    ''' <summary>
    ''' Property names match the JSON field names, so Json.NET binds them by name both when reading
    ''' responses and when posting.
    ''' </summary>
    Public Property id As Int32
    Public Property name As String
    Public Property comment As String
    Public Property product_number As String
    Public Property weight As Int32
    Public Property required_units As Int32
    Public Property depth As Double
    Public Property power_connections As Int32
    Public Property power_consumption As Int32
    Public Property is_half_rack As Int32
    ''' <summary>
    ''' Holds a relative path such as "folder/file"; the text after its first slash names the file
    ''' that Download_GLPI fetches and writes.
    ''' </summary>
    Public Property picture_front As Object
    Public Property picture_rear As Object
    Public Property date_mod As String
    Public Property date_creation As String

    ''' <summary>
    ''' Requires id and a picture_front containing a slash, otherwise the Split index fails. For id
    ''' 7 and picture_front "abc/front.png" it requests .../PeripheralModel/7/front.png and writes
    ''' Repertoire\front.png.
    ''' </summary>
    Public Sub Download_GLPI(ByVal Repertoire As String)
        Dim CLIENT As New RestClient(GLPI_API_URL + "/PeripheralModel/" & id & "/" + picture_front.ToString.Split("/"c)(1))
        Dim REQUETE As New RestRequest(Method.GET)
        REQUETE.AddHeader("Accept", "application/octet-stream")
        REQUETE.AddHeader("Content-Type", "application/json")
        REQUETE.AddHeader("app-token", GLPI_API_APP_TOKEN)
        REQUETE.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Both paths go through GetFullPath so ".." segments are resolved before the check; the
        ' target must lie strictly inside Repertoire, so an empty name or one climbing out of the
        ' folder throws before any request is sent.
        Dim Base As String = IO.Path.GetFullPath(Repertoire + "\")
        Dim Chemin As String = IO.Path.GetFullPath(Repertoire + "\" + Mid(picture_front, InStr(picture_front, "/") + 1))
        If Chemin.Length <= Base.Length OrElse Not Chemin.StartsWith(Base, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Nom de fichier invalide")
        End If
        Dim Retour As IRestResponse = CLIENT.Execute(REQUETE)
        ' Any status other than 200 throws, and nothing is written to disk.
        If Retour.StatusCode <> Net.HttpStatusCode.OK Then
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id)
        End If
        ' An existing file with the same name is overwritten.
        IO.File.WriteAllBytes(Chemin, Retour.RawBytes)
    End Sub

    ''' <summary>
    ''' Filters by name through the searchText[name] query parameter and keeps only the first match;
    ''' only id, name, comment and picture_front are copied, the other properties keep their prior
    ''' values.
    ''' </summary>
    Public Sub Search(ByVal Nom As String)

        Dim CLIENT As New RestClient(GLPI_API_URL + "/PeripheralModel")
        Dim REQUETE As New RestRequest(Method.GET)
        REQUETE.AddHeader("Accept", "application/json")
        REQUETE.AddHeader("app-token", GLPI_API_APP_TOKEN)
        REQUETE.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        REQUETE.AddQueryParameter("searchText[name]", Nom)
        Dim retour As IRestResponse = Nothing
        Try
            retour = CLIENT.Execute(REQUETE)
            Select Case retour.StatusCode
                Case Net.HttpStatusCode.OK
                    'Retour OK
                    Dim OBJET_JSON = JsonConvert.DeserializeObject(Of GLPI_PeripheralModel())(retour.Content.ToString)(0)
                    id = OBJET_JSON.id
                    name = OBJET_JSON.name
                    comment = OBJET_JSON.comment
                    picture_front = OBJET_JSON.picture_front
                ' Non-OK statuses are only logged; the object stays unchanged and no exception
                ' reaches the caller.
                Case Net.HttpStatusCode.BadRequest
                    'Erreur de syntaxe dans la methode
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, retour.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    'Erreur d'authentification
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, retour.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, retour.Content.ToString)
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Posts this object as the input of a GLPI_Input wrapper and reports HTTP outcomes as a
    ''' returned text rather than an exception; exceptions raised inside the Try are rethrown as
    ''' ArgumentException.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim CLIENT As New RestClient(GLPI_API_URL + "/PeripheralModel")
        Dim REQUETE As New RestRequest(Method.POST)
        Dim Retour_du_post As IRestResponse = Nothing
        REQUETE.AddHeader("Accept", "application/json")
        REQUETE.AddHeader("app-token", GLPI_API_APP_TOKEN)
        REQUETE.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim sauvegarde As New GLPI_Input
        sauvegarde.input = Me
        Dim MyJsonSerializerSettings As New JsonSerializerSettings()
        ' Ignoring nulls and default values drops an id of 0 and any unset string or number from
        ' the body, so a fresh object posts only the filled fields; a real zero, such as weight 0,
        ' is left out too.
        MyJsonSerializerSettings.NullValueHandling = NullValueHandling.Ignore
        MyJsonSerializerSettings.DefaultValueHandling = DefaultValueHandling.Ignore
        REQUETE.AddJsonBody(JsonConvert.SerializeObject(sauvegarde, Formatting.Indented, MyJsonSerializerSettings))
        Try
            Retour_du_post = CLIENT.Execute(REQUETE)
            Select Case Retour_du_post.StatusCode
                ' On 201 the new id is stored in Me.id and returned with a prefix: a body
                ' {"id":42} sets id to 42 and returns "ID42".
                Case Net.HttpStatusCode.Created
                    Dim jsonObject As JObject = JObject.Parse(Retour_du_post.Content)
                    Me.id = Val(jsonObject.GetValue("id").ToString)
                    Return "ID" & jsonObject.GetValue("id").ToString
                Case Net.HttpStatusCode.BadRequest
                    'Erreur de syntaxe dans la methode
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Retour_du_post.Content.ToString)
                    Return "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    'Erreur d'authentification
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Retour_du_post.Content.ToString)
                    Return "Accès non autorisé"
                ' Any other status returns the enum name, for example "NotFound", without logging.
                Case Else
                    Return Retour_du_post.StatusCode.ToString
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' Gives Json.NET a parameterless constructor, so deserializing a response does not go through
    ''' the fetching constructor below.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Fetches the record with the given Id and copies the same four properties as Search; non-OK
    ''' statuses are only logged and leave the object empty.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)
        Dim CLIENT As New RestClient(GLPI_API_URL + "/PeripheralModel/" & Id)
        Dim REQUETE As New RestRequest(Method.GET)
        REQUETE.AddHeader("Accept", "application/json")
        REQUETE.AddHeader("app-token", GLPI_API_APP_TOKEN)
        REQUETE.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim retour As IRestResponse = Nothing
        ' Id 0 stands for no record: name becomes an empty string and no request is sent.
        If Id = 0 Then
            name = ""
            Exit Sub
        End If
        Try
            retour = CLIENT.Execute(REQUETE)
            Select Case retour.StatusCode
                Case Net.HttpStatusCode.OK
                    'Retour OK

                    Dim OBJET_JSON = JsonConvert.DeserializeObject(Of GLPI_PeripheralModel)(retour.Content.ToString)
                    Me.id = OBJET_JSON.id
                    Me.name = OBJET_JSON.name
                    Me.comment = OBJET_JSON.comment
                    Me.picture_front = OBJET_JSON.picture_front

                Case Net.HttpStatusCode.BadRequest
                    'Erreur de syntaxe dans la methode
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, retour.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    'Erreur d'authentification
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, retour.Content.ToString)
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, retour.Content.ToString)
            End Select
        Catch ex As Exception
            ' Logs the requested Id parameter, since Me.id may not be set yet.
            Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then
                Log.Ecriture_Log(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name + " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

End Class

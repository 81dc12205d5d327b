' Document record whose properties mirror the JSON the REST API returns for a document, plus the
' calls that read, download and upload documents through RestSharp. Every request is built from
' GLPI_API_URL and carries the app-token header and the session_token query parameter, so those
' shared values must be set before any call. The constructor that takes an id fetches a record and
' copies its fields onto the new instance; Download_GLPI and Get_Document_Item then build their
' URLs from that id, and Download_GLPI also uses filename. Upload_GLPI works the other way,
' serializing the instance itself as the manifest of a multipart POST. Exceptions are logged and
' rethrown as ArgumentException, and the original message is appended only when DEBUG_Appli is on.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_Document
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property name As String
    Public Property filename As String
    Public Property filepath As String
    Public Property documentcategories_id As Integer
    Public Property mime As String
    Public Property date_mod As String
    ''' <summary>
    ''' Declared as Object so the deserializer accepts whatever JSON value the server sends here,
    ''' null included.
    ''' </summary>
    Public Property comment As Object
    Public Property is_deleted As Integer
    Public Property link As Object
    Public Property users_id As Integer
    Public Property tickets_id As Integer
    Public Property sha1sum As String
    Public Property is_blacklisted As Integer
    Public Property tag As String
    Public Property date_creation As String
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property links As Link()

#Region "Methode HttpClient Téléchargement"
    ''' <summary>
    ''' Writes the document's file content into Repertoire under its stored filename and replaces
    ''' any existing file there once the server has answered OK. Any failure, including a rejected
    ''' filename or an error status, is rethrown as ArgumentException.
    ''' </summary>
    Public Sub Download_GLPI(Repertoire As String)
        ' The URL is built from Me.id, so an instance that was never loaded requests document 0.
        Dim ClientGET = New RestClient(GLPI_API_URL & "/Document/" & CStr(Me.id))
        Dim requestGet = New RestRequest(Method.GET)
        ' Asking for octet-stream makes the endpoint return the file's bytes instead of the JSON
        ' metadata.
        requestGet.AddHeader("Accept", "application/octet-stream")
        requestGet.AddHeader("Content-Type", "application/json")
        requestGet.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestGet.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Call REST API     
        Try
            ' The target path is checked before the request is sent, so a rejected filename fails
            ' without any network call.
            Dim CheminFichier As String = Chemin_Local(Repertoire)
            Dim response As IRestResponse = ClientGET.Execute(requestGet)
            ' A non-OK status becomes an exception here, so an existing local file is only touched
            ' after a successful response.
            If response.StatusCode <> HttpStatusCode.OK Then Throw New Exception(response.StatusCode.ToString)
            If (File.Exists(CheminFichier)) Then
                File.Delete(CheminFichier)
            End If
            ' The response body is written byte for byte, with no decoding.
            File.WriteAllBytes(CheminFichier, response.RawBytes)
        Catch ex As Exception
            ' ToString is not overridden, so the log prefix is the class's type name followed by
            ' the method name.
            Log.Ecriture_Log(ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If (My.Settings.DEBUG_Appli) Then
                Log.Ecriture_Log(ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' The original exception is not attached as an inner exception, so callers get only
            ' this text, which includes the underlying message only in debug mode.
            Throw New ArgumentException($"{ToString() & " " + Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id}{IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, "")}")
        End Try
    End Sub

    ''' <summary>
    ''' Resolves Repertoire plus filename to a full path and rejects any result that leaves the
    ''' folder or names the folder itself. For example, with Repertoire "C:\Docs", filename
    ''' "..\DocsOther\a" resolves to "C:\DocsOther\a". That path does not start with "C:\Docs\",
    ''' because the base keeps its trailing backslash, so it throws. An empty or Nothing filename
    ''' resolves to "C:\Docs\", the same length as the base, and is also rejected.
    ''' </summary>
    Private Function Chemin_Local(Repertoire As String) As String
        Dim Base As String = Path.GetFullPath(Repertoire & "\")
        Dim Cible As String = Path.GetFullPath(Repertoire & "\" & Me.filename)
        ' The comparison ignores case, matching how Windows compares paths.
        If (Not Cible.StartsWith(Base, StringComparison.OrdinalIgnoreCase)) OrElse Cible.Length = Base.Length Then
            Throw New IOException("Nom de fichier invalide : " & Me.filename)
        End If
        Return Cible
    End Function
#End Region

#Region "Methode HttpClient POST Upload GLPI"
    ''' <summary>
    ''' Chemin is the local file to send. The document's own properties form the manifest that
    ''' describes the new record.
    ''' </summary>
    Public Sub Upload_GLPI(Chemin As String)
        Dim TempGLPI_Document_Input As GLPI_Input = New GLPI_Input
        Dim ClientPOST = New RestClient(GLPI_API_URL & "/Document")
        Dim requestPost = New RestRequest(Method.POST)
        requestPost.AddHeader("Accept", "application/json")
        requestPost.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestPost.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        requestPost.AddHeader("Content-Type", "multipart/form-data")

        ' The instance itself becomes the manifest payload, so any fields set on it before the
        ' call are sent.
        TempGLPI_Document_Input.input = Me
        Dim settings As JsonSerializerSettings = New JsonSerializerSettings
        ' Ignoring null and default values drops unset strings, the empty links array and every
        ' integer still at 0, id included. A new instance with only name set produces a manifest
        ' containing just name.
        settings.NullValueHandling = NullValueHandling.Ignore
        settings.DefaultValueHandling = DefaultValueHandling.Ignore
        requestPost.AlwaysMultipartFormData = True
        ' The manifest travels in the URL query string, while the file goes in the multipart body.
        requestPost.AddQueryParameter("uploadManifest", JsonConvert.SerializeObject(TempGLPI_Document_Input, Formatting.Indented, settings))
        ' The form field name uses index 0, the first entry of the upload array.
        requestPost.AddFile("filename[0]", Chemin)


        'Call REST API     
        Try
            Dim response As IRestResponse = ClientPOST.Execute(requestPost)
            ' Only 201 Created counts as success. The response body is not read, so Me.id is not
            ' updated with the new record's id.
            If response.StatusCode <> HttpStatusCode.Created Then Throw New Exception(response.StatusCode.ToString)
        Catch ex As Exception
            Log.Ecriture_Log(ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If (My.Settings.DEBUG_Appli) Then
                Log.Ecriture_Log(ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If

            Throw New ArgumentException($"{ToString() & " " + Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id}{IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, "")}")
        End Try
    End Sub
#End Region


#Region "Methode HttpClient GET GLPI_Document"
    ''' <summary>
    ''' Returns the item links of this document. It returns Nothing, without throwing, when the
    ''' server answers with any status other than 200 or 206.
    ''' </summary>
    Public Function Get_Document_Item() As GLPI_Document_Item()
        Dim Objet_GLPI_Document_Item As GLPI_Document_Item() = Nothing
        Dim ClientGet = New RestClient(GLPI_API_URL & "/Document/" & Me.id & "/Document_Item")
        Dim requestGet = New RestRequest(Method.GET)
        requestGet.AddHeader("Accept", "application/json")
        requestGet.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestGet.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing

        'Call REST API     
        Try
            response = ClientGet.Execute(requestGet)

            ' 206 means the server sent only part of the list. That partial array is returned as
            ' is, with no further requests.
            Select Case response.StatusCode
                Case HttpStatusCode.OK
                    Objet_GLPI_Document_Item = JsonConvert.DeserializeObject(Of GLPI_Document_Item())(response.Content.ToString())
                Case HttpStatusCode.PartialContent
                    Objet_GLPI_Document_Item = JsonConvert.DeserializeObject(Of GLPI_Document_Item())(response.Content.ToString())
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(MethodInfo.GetCurrentMethod().Name, response.Content.ToString())
                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(MethodInfo.GetCurrentMethod().Name, response.Content.ToString())
                ' Every other status is logged with the raw body and the result stays Nothing.
                Case Else
                    Log.Ecriture_Log(MethodInfo.GetCurrentMethod().Name, response.Content.ToString())
            End Select

        Catch ex As Exception
            ' Network or JSON parsing failures reach this handler and are wrapped, unlike error
            ' statuses, which are only logged.
            Log.Ecriture_Log(ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If (My.Settings.DEBUG_Appli) Then
                Log.Ecriture_Log(ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If

            Throw New ArgumentException($"{ToString() & " " + Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id}{IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, "")}")
        End Try
        Return Objet_GLPI_Document_Item
    End Function
#End Region

    ''' <summary>
    ''' Newtonsoft uses this public parameterless constructor when deserializing, so building the
    ''' temporary copy does not trigger the fetching constructor.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "Methode HttpClient GET GLPI_Document"
    ''' <summary>
    ''' Loads document Id_Document from the API into this new instance.
    ''' </summary>
    Public Sub New(Id_Document As Integer)
        Dim ClientGet = New RestClient(GLPI_API_URL & "/Document/" & Id_Document)
        Dim requestGet = New RestRequest(Method.GET)
        requestGet.AddHeader("Accept", "application/json")
        requestGet.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestGet.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Dim response As IRestResponse = Nothing

        'Call REST API     
        Try
            response = ClientGet.Execute(requestGet)
            Select Case response.StatusCode
                Case HttpStatusCode.OK
                    ' Declared as Object, so the assignments below use late-bound member access on
                    ' the deserialized copy.
                    Dim TempGLPI_Document As Object = JsonConvert.DeserializeObject(Of GLPI_Document)(response.Content.ToString())
                    Me.comment = TempGLPI_Document.comment
                    Me.date_creation = TempGLPI_Document.date_creation
                    Me.date_mod = TempGLPI_Document.date_mod
                    Me.documentcategories_id = TempGLPI_Document.documentcategories_id
                    Me.entities_id = TempGLPI_Document.entities_id
                    Me.filename = TempGLPI_Document.filename
                    Me.filepath = TempGLPI_Document.filepath
                    Me.id = TempGLPI_Document.id
                    Me.is_blacklisted = TempGLPI_Document.is_blacklisted
                    Me.is_deleted = TempGLPI_Document.is_deleted
                    Me.is_recursive = TempGLPI_Document.is_recursive
                    Me.link = TempGLPI_Document.link
                    Me.links = TempGLPI_Document.links
                    Me.mime = TempGLPI_Document.mime
                    Me.name = TempGLPI_Document.name
                    Me.sha1sum = TempGLPI_Document.sha1sum
                    Me.tag = TempGLPI_Document.tag
                    Me.tickets_id = TempGLPI_Document.tickets_id
                    Me.users_id = TempGLPI_Document.users_id
                ' On a non-OK status the instance keeps its default values, id 0, and no exception
                ' is raised.
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(MethodInfo.GetCurrentMethod().Name, response.Content.ToString())
                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(MethodInfo.GetCurrentMethod().Name, response.Content.ToString())
                Case Else
                    Log.Ecriture_Log(MethodInfo.GetCurrentMethod().Name, response.Content.ToString())
            End Select
        Catch ex As Exception
            ' Id_Document is logged instead of Me.id because the fields may not have been filled
            ' yet.
            Log.Ecriture_Log(ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id_Document)
            If (My.Settings.DEBUG_Appli) Then
                Log.Ecriture_Log(ToString & " " & Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException($"{ToString() & " " + Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Id_Document}{IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, "")}")
        End Try
    End Sub
#End Region

End Class

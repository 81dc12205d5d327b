Imports System.Net
Imports Newtonsoft.Json
''' <summary>
''' Objet GLPI Item_Rack : élément placé dans une baie
''' </summary>
Public Class GLPI_RackItem

#Region "Properties"
    Public Property id As Integer
    Public Property racks_id As Integer
    Public Property itemtype As String
    Public Property items_id As Integer
    Public Property position As Integer
    ''' <summary>
    ''' orientation, hpos and is_reserved: Nullable, so Nothing is the value the serializer leaves
    ''' out. Unlike the Integer fields, a 0 here is sent.
    ''' </summary>
    Public Property orientation As Integer?
    Public Property bgcolor As String
    Public Property hpos As Integer?
    Public Property is_reserved As Integer?

    Public Property links As Link()
#End Region

#Region "Methodes"

    ''' <summary>
    ''' Ajouter un item dans une baie
    ''' </summary>
    ''' <returns>Message d'erreur</returns>
    Public Function Post_GLPI() As String
        Dim GLPI_API_Rest_Client = New RestSharp.RestClient(GLPI_API_URL & "/Item_Rack")
        Dim GLPI_API_Rest_Request = New RestSharp.RestRequest(RestSharp.Method.POST)
        Dim GLPI_API_Response_Body As RestSharp.IRestResponse = Nothing
        GLPI_API_Rest_Request.AddHeader("Accept", "application/json")
        GLPI_API_Rest_Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        ' The session token goes in the query string on every call, so a session must already
        ' be open before any of these methods runs.
        GLPI_API_Rest_Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        ' The item goes into the body as the input member of the wrapper, not as the top-level
        ' object.
        Dim Myinput As New GLPI_Input
        Myinput.input = Me
        ' DefaultValueHandling.Ignore leaves out every property still at 0 or Nothing, so id 0
        ' on a new item is not sent, and neither is a position of 0. orientation, hpos and
        ' is_reserved are nullable, so their 0 is sent.
        Dim GLPI_API_Rest_Request_Object_JSON = JsonConvert.SerializeObject(Myinput, Formatting.Indented, New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore, .DefaultValueHandling = DefaultValueHandling.Ignore})
        GLPI_API_Rest_Request.AddJsonBody(GLPI_API_Rest_Request_Object_JSON)

        Try
            GLPI_API_Response_Body = GLPI_API_Rest_Client.Execute(GLPI_API_Rest_Request)

            Select Case GLPI_API_Response_Body.StatusCode
                Case Net.HttpStatusCode.Created
                    'Retour Statut 201 - Création de ressource OK
                    Dim GLPI_API_Response_Object_JSON As Newtonsoft.Json.Linq.JObject
                    GLPI_API_Response_Object_JSON = Newtonsoft.Json.Linq.JObject.Parse(GLPI_API_Response_Body.Content)
                    ' Val reads the leading number of the returned text, for example "42"
                    ' gives 42, so a later Put_GLPI or Delete_GLPI targets the new record.
                    Me.id = Val(GLPI_API_Response_Object_JSON.GetValue("id").ToString)
                    ' On success the result is "ID" followed by the new id, for example
                    ' "ID42". Every other result is an error text or a status name.
                    Return "ID" & GLPI_API_Response_Object_JSON.GetValue("id").ToString
                Case Net.HttpStatusCode.BadRequest
                    'Retour Statut 400 - Erreur dans le contenu de la requete
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, GLPI_API_Response_Body.Content.ToString)
                    Return "Erreur de requête"
                Case Net.HttpStatusCode.Unauthorized
                    'Retour Statut 401 - Accès à la ressource non authorisé
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, GLPI_API_Response_Body.Content.ToString)
                    Return "Accès non autorisé"
                Case Else
                    Return GLPI_API_Response_Body.StatusCode.ToString
            End Select
        Catch ex As Exception
            'Erreur avec la commande REST - Affichage d'un Log pour information puis levée d'une exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' Whatever the original exception type, an ArgumentException is thrown. Its
            ' message holds the id, plus the original message only when DEBUG_Appli is on.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Function

    ''' <summary>
    ''' Modifier un item dans une baie
    ''' </summary>
    Public Sub Put_GLPI()
        ' Me.id must hold the record's id, taken from the loading constructor or from
        ' Post_GLPI. With 0 the URL ends in "/Item_Rack/0".
        Dim GLPI_API_Rest_Client = New RestSharp.RestClient(GLPI_API_URL & "/Item_Rack/" & Me.id.ToString)
        Dim GLPI_API_Rest_Request = New RestSharp.RestRequest(RestSharp.Method.PUT)
        Dim GLPI_API_Response_Body As RestSharp.IRestResponse = Nothing
        GLPI_API_Rest_Request.AddHeader("Accept", "application/json")
        GLPI_API_Rest_Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        GLPI_API_Rest_Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim Myinput As New GLPI_Input
        Myinput.input = Me
        ' Same settings as Post_GLPI: a property set to Nothing, or an Integer set to 0, is left
        ' out of the body.
        Dim GLPI_API_Rest_Request_Object_JSON = JsonConvert.SerializeObject(Myinput, Formatting.Indented, New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore, .DefaultValueHandling = DefaultValueHandling.Ignore})
        GLPI_API_Rest_Request.AddJsonBody(GLPI_API_Rest_Request_Object_JSON)

        Try
            GLPI_API_Response_Body = GLPI_API_Rest_Client.Execute(GLPI_API_Rest_Request)

            Select Case GLPI_API_Response_Body.StatusCode
                Case Net.HttpStatusCode.OK
                    'Retour Statut 200 - Modification de ressource OK
                Case Else
                    'Statut Autre que 200 - KO
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, GLPI_API_Response_Body.Content.ToString)
                    Throw New Exception(GLPI_API_Response_Body.StatusCode.ToString)
            End Select
        Catch ex As Exception
            'Erreur avec la commande REST - Affichage d'un Log pour information puis levée d'une exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Supprimer un item sur une baie
    ''' </summary>
    Public Sub Delete_GLPI()
        ' Me.id picks which record is purged, so it must be set before the call.
        Dim GLPI_API_Rest_Client = New RestSharp.RestClient(GLPI_API_URL & "/Item_Rack/" & Me.id.ToString)
        Dim GLPI_API_Rest_Request = New RestSharp.RestRequest(RestSharp.Method.DELETE)
        Dim GLPI_API_Response_Body As RestSharp.IRestResponse = Nothing
        GLPI_API_Rest_Request.AddHeader("Accept", "application/json")
        GLPI_API_Rest_Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        GLPI_API_Rest_Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' force_purge asks the server to delete the placement permanently rather than keep it
        ' as a deleted record.
        GLPI_API_Rest_Request.AddQueryParameter("force_purge", "true")

        Try
            GLPI_API_Response_Body = GLPI_API_Rest_Client.Execute(GLPI_API_Rest_Request)

            Select Case GLPI_API_Response_Body.StatusCode
                Case Net.HttpStatusCode.OK
                    'Retour Statut 200 - Suppression de ressource OK
                Case Else
                    'Statut Autre que 200 - KO
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, GLPI_API_Response_Body.Content.ToString)
                    Throw New Exception(GLPI_API_Response_Body.StatusCode.ToString)
            End Select
        Catch ex As Exception
            'Erreur avec la commande REST - Affichage d'un Log pour information puis levée d'une exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Chargement d'un Item sur baie
    ''' </summary>
    ''' <param name="Id"></param>
    Public Sub New(ByVal Id As Integer)

        'Construction de l'url du endpoint de chargement d'un item de baie
        Dim GLPI_API_Rest_Client = New RestSharp.RestClient(GLPI_API_URL & "/Item_Rack/" & Id)
        'Construction de l'entete du endpoint de chargement d'un item de baie
        Dim GLPI_API_Rest_Request = New RestSharp.RestRequest(RestSharp.Method.GET)
        'Ajout des params necessaires à la construction de l'entête au endpoint
        GLPI_API_Rest_Request.AddHeader("Accept", "application/json")
        GLPI_API_Rest_Request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        GLPI_API_Rest_Request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        'Préparation de l'objet Body de retour par le endpoint
        Dim GLPI_API_Response_Body As RestSharp.IRestResponse = Nothing 'Objet retourné par l'End Point; contient la réponse de GLPI Server

        Try
            'Execution de la commande REST
            GLPI_API_Response_Body = GLPI_API_Rest_Client.Execute(GLPI_API_Rest_Request)

            ' For any status other than 200, nothing is thrown and no field is set, so the
            ' caller gets an object whose id is still 0.
            Select Case GLPI_API_Response_Body.StatusCode
                Case Net.HttpStatusCode.OK
                    'Retour Statut 200 - Chargement de ressource OK
                    Dim Myitem As Object = JsonConvert.DeserializeObject(Of GLPI_RackItem)(GLPI_API_Response_Body.Content.ToString)
                    Me.id = Myitem.id
                    Me.racks_id = Myitem.racks_id
                    Me.itemtype = Myitem.itemtype
                    Me.items_id = Myitem.items_id
                    Me.position = Myitem.position
                    Me.orientation = Myitem.orientation
                    Me.bgcolor = Myitem.bgcolor
                    Me.hpos = Myitem.hpos
                    Me.is_reserved = Myitem.is_reserved
                    Me.links = Myitem.links
                Case Net.HttpStatusCode.BadRequest
                    'Retour Statut 400 - Erreur dans le contenu de la requete
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, GLPI_API_Response_Body.Content.ToString)
                Case Net.HttpStatusCode.Unauthorized
                    'Retour Statut 401 - Accès à la ressource non authorisé
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, GLPI_API_Response_Body.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, GLPI_API_Response_Body.Content.ToString)
            End Select
        Catch ex As Exception
            'Erreur avec la commande REST - Affichage d'un Log pour information puis levée d'une exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Creation d'un Item sur baie
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

End Class

' Loads one network name record over the REST API into the current instance, either by its id or
' by searching for the record attached to a given item type and item id. Both loading constructors
' build a GET request that carries the app token header and the session token query parameter,
' execute it synchronously, and copy a subset of the deserialized fields onto Me. Bodies of 400
' and 401 answers are logged. Any exception is logged and rethrown as ArgumentException, with the
' inner message only when DEBUG_Appli is on.
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

Public Class GLPI_NetworkName
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property name As String
    ''' <summary>
    ''' Typed Object, so Json.NET keeps whatever JSON token arrives here; neither loading
    ''' constructor copies it.
    ''' </summary>
    Public Property comment As Object
    Public Property fqdns_id As Integer
    Public Property is_deleted As Integer
    Public Property is_dynamic As Integer
    Public Property date_mod As String
    Public Property date_creation As String
    Public Property links As Link()
    ''' <summary>
    ''' Needed by JsonConvert, which creates instances through it when deserializing a single record
    ''' or an array of them.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Fetches the record at /NetworkName/{Id}. On 200 it copies only id, items_id, itemtype,
    ''' entities_id and name, so fqdns_id, the flags, dates, comment and links stay at their
    ''' defaults. A status other than 200, 400 or 401 leaves the instance empty without any log
    ''' line.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)

        'Client http
        Dim _Client As New RestClient(GLPI_API_URL & "/NetworkName/" & Id)

        'Requete http
        Dim _Requete As New RestRequest(Method.GET)

        'Header
        _Requete.AddHeader("Accept", "application/json")
        _Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)

        'Query paramater
        _Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim _Response As IRestResponse = Nothing

        Try
            'Execute request
            _Response = _Client.Execute(_Requete)

            'Explore response
            Select Case _Response.StatusCode
                Case HttpStatusCode.OK : 'Code 200 http
                    ' Declared Object, so the property reads below are late-bound at runtime
                    ' rather than checked at compile time.
                    Dim _Obj As Object = JsonConvert.DeserializeObject(Of GLPI_NetworkName)(_Response.Content.ToString)
                    Me.id = _Obj.id
                    Me.items_id = _Obj.items_id
                    Me.itemtype = _Obj.itemtype
                    Me.entities_id = _Obj.entities_id
                    Me.name = _Obj.name
                Case HttpStatusCode.BadRequest : 'Code 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Response.Content.ToString)
                Case HttpStatusCode.Unauthorized : 'Code 401
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Response.Content.ToString)
            End Select
        Catch ex As Exception
            ' Logs Me.id, which stays 0 unless the field copy above had already run before the
            ' failure.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' The exception detail is appended only in debug mode; otherwise callers see just the
            ' method name and the id.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub
    ''' <summary>
    ''' Lists NetworkName records with searchText filters on itemtype and items_id, then keeps the
    ''' first returned entry whose items_id equals the argument. The itemtype is not compared again
    ''' locally.
    ''' </summary>
    Public Sub New(ByVal itemtype As String, ByVal items_id As Integer)

        'Client http
        Dim _Client As New RestClient(GLPI_API_URL & "/NetworkName")

        'Requete http
        Dim _Requete As New RestRequest(Method.GET)

        'Header
        _Requete.AddHeader("Accept", "application/json")
        _Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)

        'Query paramater
        _Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        _Requete.AddQueryParameter("searchText[itemtype]", itemtype)
        _Requete.AddQueryParameter("searchText[items_id]", items_id)

        Dim _Response As IRestResponse = Nothing

        Try
            'Execute request
            _Response = _Client.Execute(_Requete)

            'Explore response
            Select Case _Response.StatusCode

                Case HttpStatusCode.OK : 'Code 200 http
                    Dim _Obj As GLPI_NetworkName() = JsonConvert.DeserializeObject(Of GLPI_NetworkName())(_Response.Content.ToString)
                    For Each _Name As GLPI_NetworkName In _Obj
                        ' Exact comparison: if the returned array holds entries with items_id 112
                        ' and then 12 and the argument is 12, the first entry is skipped and the
                        ' second is copied. If nothing matches, every field stays at its default.
                        If _Name.items_id = items_id Then
                            Me.id = _Name.id
                            Me.items_id = _Name.items_id
                            Me.itemtype = _Name.itemtype
                            Me.entities_id = _Name.entities_id
                            Me.name = _Name.name

                            ' Stops at the first match, so any later entry with the same items_id
                            ' is ignored.
                            Exit For
                        End If
                    Next

                Case HttpStatusCode.BadRequest : 'Code 400
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Response.Content.ToString)

                Case HttpStatusCode.Unauthorized : 'Code 401
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, _Response.Content.ToString)

            End Select
        Catch ex As Exception
            ' With no parameter named id in this constructor, id resolves to Me.id, which is 0
            ' unless a match was already copied.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub
End Class

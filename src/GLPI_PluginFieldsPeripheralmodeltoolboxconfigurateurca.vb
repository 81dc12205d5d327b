Imports System.Net
Imports System.Reflection
Imports Newtonsoft.Json
Imports RestSharp

''' <summary>
''' Custom-field values attached to one item. They load either by record id or by itemtype and
''' items_id.
''' </summary>
Public Class GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca
    ''' <summary>
    ''' Record key copied from the service; it stays 0 when a load ends on a non-200 status or when
    ''' no row matches, so callers can test it for 0.
    ''' </summary>
    Public Property id As Integer
    ''' <summary>
    ''' Item the values belong to; the search constructor matches it exactly against each returned
    ''' row.
    ''' </summary>
    Public Property items_id As Integer
    Public Property itemtype As String
    ''' <summary>
    ''' Neither loading constructor sets this, so outside plain deserialization it stays 0.
    ''' </summary>
    Public Property plugin_fields_containers_id As Integer
    Public Property plugin_fields_solutionlogiciellefielddropdowns_id As Integer
    ''' <summary>
    ''' The field values are kept as strings exactly as the service returns them; Json.NET fills
    ''' them by matching JSON names to these property names.
    ''' </summary>
    Public Property nombredeportipfield As String
    Public Property nombredebusrsfoureightfivefield As String
    Public Property nombredelecteursparbusrsfoureightfivefield As String
    Public Property nombredepanneauxdeporteparbusrsfoureightfivefield As String
    Public Property nombredentrefield As String
    Public Property utilisationdesentrefield As String
    Public Property nombredesortiefield As String
    Public Property utilisationdessortyfield As String
    Public Property codificationentressortyfield As String
    Public Property nombredeportbuslecteursurlacartefield As String
    Public Property links As Link()
    ''' <summary>
    ''' Json.NET uses this parameterless constructor, so neither loading constructor runs while a
    ''' response is deserialized.
    ''' </summary>
    Public Sub New()
    End Sub
    'Constructeur par ID

    Public Sub New(Id As Integer)
        ' The record id is appended to the resource path, so Id 42 asks for
        ' ".../PluginFieldsPeripheralmodeltoolboxconfigurateurca/42".
        Dim client As RestClient = New RestClient(GLPI_API_URL & "/PluginFieldsPeripheralmodeltoolboxconfigurateurca/" & Id)

        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        ' The app token goes in a header and the session token in the query string; both globals
        ' must already hold valid values before any instance is built.
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Declared outside the Try so it exists whichever branch runs.
        Dim response As IRestResponse = Nothing

        Try
            ' RestSharp usually reports transport failures through the response instead of
            ' throwing, so a lost connection mostly reaches Case Else with status 0 rather than
            ' the Catch block.
            response = client.Execute(request)
            Select Case response.StatusCode
                Case HttpStatusCode.OK
                    '200
                    Dim GLPI_Element = JsonConvert.DeserializeObject(Of GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca)(response.Content.ToString())
                    ' plugin_fields_containers_id and links are not copied and keep their defaults.
                    Me.id = GLPI_Element.id
                    ' A constructor cannot replace Me with the deserialized instance, so each
                    ' value is copied across one by one.
                    Me.items_id = GLPI_Element.items_id
                    Me.itemtype = GLPI_Element.itemtype
                    Me.plugin_fields_solutionlogiciellefielddropdowns_id = GLPI_Element.plugin_fields_solutionlogiciellefielddropdowns_id
                    Me.nombredeportipfield = GLPI_Element.nombredeportipfield
                    Me.nombredebusrsfoureightfivefield = GLPI_Element.nombredebusrsfoureightfivefield
                    Me.nombredelecteursparbusrsfoureightfivefield = GLPI_Element.nombredelecteursparbusrsfoureightfivefield
                    Me.nombredepanneauxdeporteparbusrsfoureightfivefield = GLPI_Element.nombredepanneauxdeporteparbusrsfoureightfivefield
                    Me.nombredentrefield = GLPI_Element.nombredentrefield
                    Me.utilisationdesentrefield = GLPI_Element.utilisationdesentrefield
                    Me.nombredesortiefield = GLPI_Element.nombredesortiefield
                    Me.utilisationdessortyfield = GLPI_Element.utilisationdessortyfield
                    Me.codificationentressortyfield = GLPI_Element.codificationentressortyfield
                    Me.nombredeportbuslecteursurlacartefield = GLPI_Element.nombredeportbuslecteursurlacartefield
                ' Non-200 statuses are only logged. The object keeps default values, including id
                ' 0.
                Case HttpStatusCode.BadRequest
                    '400
                    Log.Ecriture_Log([MethodBase].GetCurrentMethod.Name, response.Content.ToString())
                ' With a 401 the object comes back empty instead of raising an error, so a caller
                ' that skips the id check sees no sign of a rejected session.
                Case HttpStatusCode.Unauthorized
                    '401
                    Log.Ecriture_Log([MethodBase].GetCurrentMethod.Name, response.Content.ToString())
                ' Any other status, 404 included, takes this branch and is only logged.
                Case Else
                    'Message non pris en charge
                    Log.Ecriture_Log([MethodBase].GetCurrentMethod.Name, response.Content.ToString())

            End Select

        Catch ex As Exception
            ' The caller's Id is logged, which identifies the failing record even though nothing
            ' was copied.
            Log.Ecriture_Log(Me.ToString & " " & [MethodBase].GetCurrentMethod.Name, "Erreur ID" & Id)
            ' The exception text is written only in debug mode; otherwise the log holds just the
            ' id line above.
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(Me.ToString & " " & [MethodBase].GetCurrentMethod.Name, ex.Message())
            End If

            ' Every exception, including JSON errors, is rethrown as ArgumentException. ex.Message
            ' is added only when DEBUG_Appli is set.
            Throw New ArgumentException(Me.ToString & " " & [MethodBase].GetCurrentMethod.Name & " - Erreur ID" & Id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))

        End Try


    End Sub

    ''' <summary>
    ''' Loads the values for one item by searching the whole collection instead of fetching by key.
    ''' </summary>
    Public Sub New(itemtype As String, items_id As Integer)


        Dim client As RestClient = New RestClient(GLPI_API_URL & "/PluginFieldsPeripheralmodeltoolboxconfigurateurca")
        Dim request As RestRequest = New RestRequest(Method.GET)
        request.AddHeader("Accept", "application/json")
        request.AddHeader("app-token", GLPI_API_APP_TOKEN)
        request.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Both values go to the service as searchText filters. The loop below still checks
        ' items_id for an exact match.
        request.AddQueryParameter("searchText[itemtype]", itemtype)
        ' items_id is an Integer that VB converts to text for the query, so 15 is sent as "15".
        request.AddQueryParameter("searchText[items_id]", items_id)
        ' As in the other constructor, declared here so the Try and Catch blocks can both use it.
        Dim response As IRestResponse = Nothing


        Try
            response = client.Execute(request)
            Select Case response.StatusCode
                ' A 200 body is read as an array; a body that is a single object or not JSON
                ' throws and ends in the Catch block.
                Case HttpStatusCode.OK
                    '200
                    Dim GLPI_List = JsonConvert.DeserializeObject(Of GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca())(response.Content.ToString())
                    ' The first element with an equal items_id is used, and itemtype is not
                    ' compared again. If none match, every field keeps its default and id stays 0.
                    For Each GLPI_Element In GLPI_List
                        ' If the service returns rows with items_id 150 and 15 for a search on 15,
                        ' the row with 150 is skipped and the row with 15 is copied.
                        If GLPI_Element.items_id = items_id Then
                            Me.id = GLPI_Element.id
                            Me.items_id = GLPI_Element.items_id
                            Me.itemtype = GLPI_Element.itemtype
                            Me.plugin_fields_solutionlogiciellefielddropdowns_id = GLPI_Element.plugin_fields_solutionlogiciellefielddropdowns_id
                            Me.nombredeportipfield = GLPI_Element.nombredeportipfield
                            Me.nombredebusrsfoureightfivefield = GLPI_Element.nombredebusrsfoureightfivefield
                            Me.nombredelecteursparbusrsfoureightfivefield = GLPI_Element.nombredelecteursparbusrsfoureightfivefield
                            Me.nombredepanneauxdeporteparbusrsfoureightfivefield = GLPI_Element.nombredepanneauxdeporteparbusrsfoureightfivefield
                            Me.nombredentrefield = GLPI_Element.nombredentrefield
                            Me.utilisationdesentrefield = GLPI_Element.utilisationdesentrefield
                            Me.nombredesortiefield = GLPI_Element.nombredesortiefield
                            Me.utilisationdessortyfield = GLPI_Element.utilisationdessortyfield
                            Me.codificationentressortyfield = GLPI_Element.codificationentressortyfield
                            Me.nombredeportbuslecteursurlacartefield = GLPI_Element.nombredeportbuslecteursurlacartefield
                            ' Stops at the first match, so later rows with the same items_id are
                            ' ignored.
                            Exit For
                        End If
                    Next
                ' Error statuses are logged just as in the Id constructor, leaving id at 0.
                Case HttpStatusCode.BadRequest
                    '400
                    Log.Ecriture_Log([MethodBase].GetCurrentMethod.Name, response.Content.ToString())
                Case HttpStatusCode.Unauthorized
                    '401
                    Log.Ecriture_Log([MethodBase].GetCurrentMethod.Name, response.Content.ToString())
                Case Else
                    'Message non pris en charge
                    Log.Ecriture_Log([MethodBase].GetCurrentMethod.Name, response.Content.ToString())
            End Select

        Catch ex As Exception
            ' The message uses Me.id, not the searched items_id, so it shows 0 unless the failure
            ' came after a match was copied.
            Log.Ecriture_Log(Me.ToString & " " & [MethodBase].GetCurrentMethod.Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(Me.ToString & " " & [MethodBase].GetCurrentMethod.Name, ex.Message())
            End If

            ' Same ArgumentException pattern as the Id constructor, so callers can handle both
            ' loaders alike.
            Throw New ArgumentException(Me.ToString & " " & [MethodBase].GetCurrentMethod.Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))

        End Try

    End Sub
End Class

' Holds data models for GLPI REST records and the calls that read, create and update Computer
' items. A GLPI_Computer is filled by one of its constructors (by numeric id, or by a serial or
' inventory-number search), created with Post_GLPI or updated with Put_GLPI. Every call builds a
' RestSharp request from the shared GLPI_API_URL, GLPI_API_APP_TOKEN and GLPI_API_SESSION_TOKEN,
' so those must hold a live session before any of these members run. Bodies wrap the object in a
' GLPI_Input under "input". Transport or parsing failures are logged through Log.Ecriture_Log and
' rethrown as ArgumentException, with the inner message added only when My.Settings.DEBUG_Appli is
' on.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

''' <summary>
''' Shape of one plugin-fields record tied to an item through itemtype and items_id; nothing in this
''' file fills or sends it.
''' </summary>
Public Class GLPI_PluginFieldsItemModelgarantie
    Public Property id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property plugin_fields_containers_id As Integer
    Public Property garantiemoisfield As String
    Public Property links As Link()
End Class

#Region "GLPI_Computers"
''' <summary>
''' Mirrors a GLPI Computer record; the loading constructors copy only id, entities_id, name,
''' comment, serial, otherserial, computertypes_id, computermodels_id and manufacturers_id, so every
''' other property keeps its default after a load.
''' </summary>
Public Class GLPI_Computer
    Public Property id As Integer
    Public Property entities_id As Integer
    Public Property name As String
    Public Property serial As String
    Public Property otherserial As String
    Public Property contact As Object
    Public Property contact_num As Object
    Public Property users_id_tech As Integer
    Public Property groups_id_tech As Integer
    Public Property comment As Object
    Public Property date_mod As String
    Public Property autoupdatesystems_id As Integer
    Public Property locations_id As Integer
    Public Property domains_id As Integer
    Public Property networks_id As Integer
    ''' <summary>
    ''' Nullable so a JSON null model deserializes, and with NullValueHandling.Ignore a Nothing
    ''' value is left out of POST and PUT bodies.
    ''' </summary>
    Public Property computermodels_id As Integer?
    Public Property computertypes_id As Integer
    Public Property is_template As Integer
    Public Property template_name As Object
    Public Property manufacturers_id As Integer
    Public Property is_deleted As Integer
    Public Property is_dynamic As Integer
    Public Property users_id As Integer
    Public Property groups_id As Integer
    Public Property states_id As Integer
    Public Property ticket_tco As String
    Public Property uuid As Object
    Public Property date_creation As String
    Public Property is_recursive As Integer
    Public Property links As Link()

    ''' <summary>
    ''' Creates the computer; on 201 the new id is read from the reply, stored in Me.id and returned
    ''' with an "ID" prefix, e.g. {"id":42} gives id 42 and "ID42". Replies of 400 and 401 are
    ''' logged and returned as French messages, any other status is returned as its enum name, and
    ''' only exceptions are raised.
    ''' </summary>
    Public Function Post_GLPI() As String
        Dim Message_Renvoyé As String

        Dim clientREST As New RestClient(GLPI_API_URL & "/Computer")
        Dim requestREST As New RestRequest(Method.POST)
        Dim responseREST As IRestResponse = Nothing

        requestREST.AddHeader("Accept", "application/json")
        requestREST.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestREST.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim GLPI_INPUT As New GLPI_Input : GLPI_INPUT.input = Me
        ' DefaultValueHandling.Ignore drops every property equal to its default, so id 0 on a new
        ' object is not sent, and neither is any integer field holding 0.
        Dim MyJsonSerialiserSettings As New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        requestREST.AddJsonBody(JsonConvert.SerializeObject(GLPI_INPUT, Formatting.Indented, MyJsonSerialiserSettings))


        Try
            responseREST = clientREST.Execute(requestREST)

            Select Case responseREST.StatusCode
                Case HttpStatusCode.Created
                    Dim ParsedResponse As JObject
                    ParsedResponse = JObject.Parse(responseREST.Content)

                    ' Val reads the leading number of the id text before CInt narrows it; a reply
                    ' without "id" makes GetValue return Nothing and the ToString call lands in
                    ' the Catch below.
                    Me.id = CInt(Val(ParsedResponse.GetValue("id").ToString))
                    Message_Renvoyé = "ID" & ParsedResponse.GetValue("id").ToString
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, responseREST.Content.ToString())
                    Message_Renvoyé = "Erreur de requête"
                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, responseREST.Content.ToString())
                    Message_Renvoyé = "Accès non autorisé"
                Case Else
                    Message_Renvoyé = responseREST.StatusCode.ToString
            End Select
        Catch ex As Exception
            ' Me.id is still 0 here when creation fails before a reply is parsed.
            Log.Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            ' IIf evaluates both branches, so ex.Message is always built even when debug is off;
            ' it only reaches the message when DEBUG_Appli is true.
            Throw New ArgumentException(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

        Return Message_Renvoyé
    End Function

    ''' <summary>
    ''' Sends an update to /Computer/{id}, so id must already be set by a load or a Post_GLPI. A
    ''' non-200 reply is logged and raised as ArgumentException.
    ''' </summary>
    Public Sub Put_GLPI()

        Dim clientREST As New RestClient(GLPI_API_URL & "/Computer/" & Me.id.ToString)
        Dim requestREST As New RestRequest(Method.PUT)
        Dim responseREST As IRestResponse = Nothing

        requestREST.AddHeader("Accept", "application/json")
        requestREST.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestREST.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim GLPI_INPUT As New GLPI_Input : GLPI_INPUT.input = Me
        Dim MyJsonSerialiserSettings As New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore,
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        requestREST.AddJsonBody(JsonConvert.SerializeObject(GLPI_INPUT, Formatting.Indented, MyJsonSerialiserSettings))


        Try
            responseREST = clientREST.Execute(requestREST)
            Select Case responseREST.StatusCode
                ' Only 200 counts as success; this branch leaves the object untouched.
                Case HttpStatusCode.OK
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, responseREST.Content.ToString())
                    ' Thrown inside the Try, so the Catch below logs it and rewraps it as
                    ' ArgumentException; the status name reaches the caller only in debug mode.
                    Throw New Exception(responseREST.StatusCode.ToString)
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub

    ''' <summary>
    ''' An id of 0 marks an object not yet in GLPI, and the serializer settings keep it out of the
    ''' POST body.
    ''' </summary>
    Public Sub New()
        Me.id = 0
    End Sub

    ''' <summary>
    ''' Loads /Computer/{Id}; id is reset to 0 first so any non-200 reply, which is only logged,
    ''' leaves id at 0, and callers must test id to tell a failed load from a found one.
    ''' </summary>
    Public Sub New(Id As Integer)
        Me.id = 0
        Dim clientREST As New RestClient(GLPI_API_URL & "/Computer/" & Id)
        Dim requestREST As New RestRequest(Method.GET)

        requestREST.AddHeader("Accept", "application/json")
        requestREST.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestREST.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)

        Dim ResponseREST As IRestResponse = Nothing

        Try
            ResponseREST = clientREST.Execute(requestREST)

            Select Case ResponseREST.StatusCode
                Case HttpStatusCode.OK
                    ' Json.NET builds the temporary object through the parameterless constructor,
                    ' so deserializing here makes no second request.
                    Dim tempComputer = JsonConvert.DeserializeObject(Of GLPI_Computer)(ResponseREST.Content.ToString)
                    Me.id = tempComputer.id
                    Me.entities_id = tempComputer.entities_id
                    Me.name = tempComputer.name
                    Me.comment = tempComputer.comment
                    Me.serial = tempComputer.serial
                    Me.otherserial = tempComputer.otherserial
                    Me.computertypes_id = tempComputer.computertypes_id
                    Me.computermodels_id = tempComputer.computermodels_id
                    Me.manufacturers_id = tempComputer.manufacturers_id
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, ResponseREST.Content.ToString())
                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, ResponseREST.Content.ToString())
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, ResponseREST.Content.ToString())
            End Select
        Catch ex As Exception
            Log.Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the first computer matching a serial or an inventory number, filling the same
    ''' subset of fields as the id constructor and leaving id at 0 when the reply is an error
    ''' status.
    ''' </summary>
    Public Sub New(searchText As String)
        Me.id = 0
        Dim clientREST As New RestClient(GLPI_API_URL & "/Computer")
        Dim requestREST As New RestRequest(Method.GET)

        requestREST.AddHeader("Accept", "application/json")
        requestREST.AddHeader("app-token", GLPI_API_APP_TOKEN)
        requestREST.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Range 0-0 asks for just the first matching row; GLPI may answer 206 when more rows
        ' exist, which is why both 200 and 206 are accepted below.
        requestREST.AddQueryParameter("range", "0-0")

        searchText = Trim(searchText)
        ' Text beginning with "inv" in any case searches otherserial with the remainder; a numeric
        ' remainder is zero-padded to seven digits, e.g. "INV123" gives Mid "123", Val 123 and
        ' "0000123", while "invAB" searches "AB".
        If LCase(searchText) Like "inv*" Then
            If IsNumeric(Mid(searchText, 4)) Then
                requestREST.AddQueryParameter("searchText[otherserial]", Format(Val(Mid(searchText, 4)), "0000000"))
            Else
                requestREST.AddQueryParameter("searchText[otherserial]", Mid(searchText, 4))
            End If
        Else
            ' Any other text is matched against serial as trimmed, unchanged.
            requestREST.AddQueryParameter("searchText[serial]", searchText)
        End If

        Dim responseREST As IRestResponse = Nothing

        Try

            responseREST = clientREST.Execute(requestREST)

            Select Case responseREST.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    Dim tempComputer_Array = JsonConvert.DeserializeObject(Of GLPI_Computer())(responseREST.Content.ToString)
                    ' If the returned array is empty, indexing fails and the Catch turns it into
                    ' ArgumentException, so a search with no match raises rather than leaving id
                    ' at 0.
                    Dim tempComputer = tempComputer_Array(0)
                    Me.id = tempComputer.id
                    Me.entities_id = tempComputer.entities_id
                    Me.name = tempComputer.name
                    Me.comment = tempComputer.comment
                    Me.serial = tempComputer.serial
                    Me.otherserial = tempComputer.otherserial
                    Me.computertypes_id = tempComputer.computertypes_id
                    Me.computermodels_id = tempComputer.computermodels_id
                    Me.manufacturers_id = tempComputer.manufacturers_id
                Case HttpStatusCode.BadRequest
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, responseREST.Content.ToString())
                Case HttpStatusCode.Unauthorized
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, responseREST.Content.ToString())
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, responseREST.Content.ToString())
            End Select
        Catch ex As Exception
            ' Me.id here is 0 unless the failure came after the found record's id was copied.
            Log.Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli Then Log.Ecriture_Log(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            Throw New ArgumentException(Me.ToString() & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli, ": " & ex.Message, ""))
        End Try

    End Sub

End Class
#End Region

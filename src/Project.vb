' Reads, creates and updates SOPlanning projects and tasks over its REST API, using RestSharp for
' the HTTP calls and Newtonsoft.Json to read responses. The parameterized constructors send a GET
' and copy the fields of the returned data object onto the new instance. Put_SOPlanning and
' Post_SOPlanning go the other way, turning each non-Nothing property into a query parameter
' through reflection. Every request takes its base URL and its authentication header from
' Variable_SOPlanning. Exceptions are passed to Ecriture_Log and rethrown as ArgumentException,
' whose text includes the caught message only when My.Settings.DEBUG_Appli is True.
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

''' <summary>
''' Holds one project's fields as strings whose names match the API keys; Put_SOPlanning uses the
''' property names as query parameter names, so renaming a property changes what is sent.
''' </summary>
Public Class SOPlanning_Project
    Public Property id As String
    Public Property group_id As String
    Public Property name As String
    Public Property status As String
    Public Property status_id As String
    Public Property charge As String
    Public Property delivery As String
    Public Property color As String
    Public Property link As String
    Public Property owner_id As String
    Public Property comment As String
    'Project put

    Public Sub Put_SOPlanning()

        ' The id property goes into the URL path, so it must be set before calling; an id of
        ' Nothing concatenates as empty and gives a URL ending in /projects/.
        Dim client = New RestClient(Variable_SOPlanning.SOPlanning_API_URL & "/projects/" & id)
        Dim request = New RestRequest(Method.PUT)
        Dim Result_Statut As IRestResponse = Nothing
        client.Encoding = System.Text.Encoding.Default
        ' Both the header name and its value come from Variable_SOPlanning, so authentication for
        ' every request in this file is configured there.
        request.AddHeader(Variable_SOPlanning.SOPlanning_API_Key, Variable_SOPlanning.SOPlanning_API_Value)
        request.AddHeader("Accept", "application/json")
        ' GetProperties does not guarantee any order, so the query parameters may come out in any
        ' order; nothing here relies on it.
        Dim memberArray As System.Reflection.PropertyInfo() = Me.GetType().GetProperties()
        For Each member In memberArray
            ' id is skipped because it is already in the path, and properties left Nothing are
            ' omitted rather than sent empty, so a partly filled object sends only the fields it
            ' holds.
            If Not IsNothing(member.GetValue(Me)) And member.Name <> "id" Then
                request.AddQueryParameter(member.Name, member.GetValue(Me).ToString)
            End If
        Next
        Try
            Result_Statut = client.Execute(request)
            ' Any status other than OK is logged, then raised through the Catch below.
            Select Case Result_Statut.StatusCode
                Case HttpStatusCode.OK

                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Result_Statut.Content.ToString)
                    Throw New Exception(Result_Statut.StatusCode.ToString)
            End Select
        Catch ex As Exception
            ' This Catch also receives the exception thrown for a non-OK status, so every failure
            ' of the PUT ends as one ArgumentException; only the original message survives, and
            ' only in debug mode.
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & id)
            If My.Settings.DEBUG_Appli = True Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            ' For id "12" with DEBUG_Appli False the message ends in " - Erreur ID12"; with it
            ' True, ": " and the caught message are added, for example the status name NotFound.
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub


    ''' <summary>
    ''' Newtonsoft.Json uses this public parameterless constructor when it builds the data object,
    ''' so deserializing a response does not start another GET.
    ''' </summary>
    Sub New()
    End Sub
    ''' <summary>
    ''' Fetches the project with GET /projects/{Id} and fills this instance from it. Only exceptions
    ''' such as network or deserialization errors reach the Catch; a non-OK status is just handed to
    ''' Ecriture_Log and leaves every property Nothing.
    ''' </summary>
    Public Sub New(ByVal Id As String)

        Dim client As RestClient = New RestClient(Variable_SOPlanning.SOPlanning_API_URL & "/projects/" & Id)
        Dim request = New RestRequest(Method.GET)
        client.Encoding = System.Text.Encoding.Default
        Dim SOPlanning_Statut As IRestResponse = Nothing
        request.AddHeader(Variable_SOPlanning.SOPlanning_API_Key, Variable_SOPlanning.SOPlanning_API_Value)
        request.AddHeader("Accept", "application/json")
        Try
            SOPlanning_Statut = client.Execute(request)
            Select Case SOPlanning_Statut.StatusCode
                Case HttpStatusCode.OK
                    ' The body is read as an envelope whose data member is a SOPlanning_Project,
                    ' and its fields are copied one by one because a constructor cannot replace
                    ' Me; a new property must also be copied here.
                    Dim Projectdata_values As SOPlanning_Project = JsonConvert.DeserializeObject(Of SOPlanning_Result_ProjectID)(SOPlanning_Statut.Content.ToString).data
                    Me.id = Projectdata_values.id
                    Me.color = Projectdata_values.color
                    Me.group_id = Projectdata_values.group_id
                    Me.owner_id = Projectdata_values.owner_id
                    Me.delivery = Projectdata_values.delivery
                    Me.link = Projectdata_values.link
                    Me.status = Projectdata_values.status
                    Me.status_id = Projectdata_values.status_id
                    Me.charge = Projectdata_values.charge
                    Me.name = Projectdata_values.name
                    Me.comment = Projectdata_values.comment
                ' BadRequest, Unauthorized and every other status are handled the same way.
                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, SOPlanning_Statut.Content.ToString)
                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, SOPlanning_Statut.Content.ToString)
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, SOPlanning_Statut.Content.ToString)
            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & Me.id)
            If My.Settings.DEBUG_Appli = True Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & Me.id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub
End Class
''' <summary>
''' Envelope for a single task response: a numeric status plus the task under data, matched to the
''' JSON keys by name.
''' </summary>
Public Class SOPlanning_Result_TaskID

    Public Property status As Integer
    Public Property data As SOPlanning_Task
End Class
''' <summary>
''' Holds one task's fields, all strings named after the API keys, so dates, hours and durations
''' stay as the text the service sends.
''' </summary>
Public Class SOPlanning_Task


    Public Property task_id As String
    Public Property project_id As String
    Public Property user_id As String
    Public Property link_id As String
    Public Property status_id As String
    Public Property start_date As String
    Public Property end_date As String
    Public Property start_hour As String
    Public Property start_time As String
    Public Property end_hour As String
    Public Property end_time As String
    Public Property duration As String
    Public Property title As String
    Public Property comment As String
    Public Property link As String
    Public Property resource_id As String
    Public Property place_id As String
    Public Property milestone As String
    Public Property creator_id As String
    Public Property creation_date As String
    Public Property last_modifier_id As String
    Public Property modification_date As String
    Public Property custom_field As String

    'Task creation
    Public Function Post_SOPlanning() As String

        Dim client = New RestClient(Variable_SOPlanning.SOPlanning_API_URL & "/tasks")
        Dim request = New RestRequest(Method.POST)
        Dim Result_Statut As IRestResponse = Nothing
        client.Encoding = System.Text.Encoding.Default
        request.AddHeader(Variable_SOPlanning.SOPlanning_API_Key, Variable_SOPlanning.SOPlanning_API_Value)
        request.AddHeader("Accept", "application/json")
        ' Unlike the project PUT, no property is excluded here, so a task_id that is already set
        ' is sent as a parameter too.
        Dim memberArray As System.Reflection.PropertyInfo() = Me.GetType().GetProperties()
        For Each member In memberArray
            If Not IsNothing(member.GetValue(Me)) Then
                request.AddQueryParameter(member.Name, member.GetValue(Me).ToString)
            End If
        Next
        Try
            Result_Statut = client.Execute(request)
            ' A non-OK status is logged, then raised through the Catch below.
            Select Case Result_Statut.StatusCode
                Case HttpStatusCode.OK
                    ' The response's data object supplies the new task's task_id, which is stored
                    ' on this instance; a returned task_id of "42" makes the result "ID42".
                    Dim Taskdata_values As SOPlanning_Task = JsonConvert.DeserializeObject(Of SOPlanning_Result_TaskID)(Result_Statut.Content.ToString).data
                    Me.task_id = Taskdata_values.task_id
                    Return "ID" & Me.task_id
                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, Result_Statut.Content.ToString)
                    Throw New Exception(Result_Statut.StatusCode.ToString)
            End Select
        Catch ex As Exception
            ' Non-OK statuses also land here; task_id is still Nothing unless the caller set it
            ' before posting, so the message often reads just "Erreur ID".
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & task_id)
            If My.Settings.DEBUG_Appli = True Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & task_id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Function

    'Get Task
    Sub New()
    End Sub
    ''' <summary>
    ''' Loads a task with GET /tasks/{Id}, with the Integer written into the URL, so 7 gives
    ''' .../tasks/7. As with projects, a non-OK status only reaches Ecriture_Log and leaves the
    ''' properties Nothing, while exceptions are rethrown as ArgumentException.
    ''' </summary>
    Sub New(ByVal Id As Integer)


        Dim client As RestClient = New RestClient(Variable_SOPlanning.SOPlanning_API_URL & "/tasks/" & Id)
        Dim request = New RestRequest(Method.GET)
        client.Encoding = System.Text.Encoding.Default
        request.AddHeader(Variable_SOPlanning.SOPlanning_API_Key, Variable_SOPlanning.SOPlanning_API_Value)
        request.AddHeader("Accept", "application/json")
        Dim SOPlanning_Statut As IRestResponse = Nothing
        Try
            SOPlanning_Statut = client.Execute(request)

            Select Case SOPlanning_Statut.StatusCode
                Case HttpStatusCode.OK
                    ' All 23 fields are copied from the envelope's data; a property added to the
                    ' class must be copied here too or it stays Nothing after loading.
                    Dim SOPlanningdata_values As SOPlanning_Task = JsonConvert.DeserializeObject(Of SOPlanning_Result_TaskID)(SOPlanning_Statut.Content.ToString).data

                    Me.task_id = SOPlanningdata_values.task_id
                    Me.project_id = SOPlanningdata_values.project_id
                    Me.user_id = SOPlanningdata_values.user_id
                    Me.link_id = SOPlanningdata_values.link_id
                    Me.status_id = SOPlanningdata_values.status_id
                    Me.start_date = SOPlanningdata_values.start_date
                    Me.end_date = SOPlanningdata_values.end_date
                    Me.start_hour = SOPlanningdata_values.start_hour
                    Me.start_time = SOPlanningdata_values.start_time
                    Me.end_hour = SOPlanningdata_values.end_hour
                    Me.end_time = SOPlanningdata_values.end_time
                    Me.duration = SOPlanningdata_values.duration
                    Me.title = SOPlanningdata_values.title
                    Me.comment = SOPlanningdata_values.comment
                    Me.link = SOPlanningdata_values.link
                    Me.resource_id = SOPlanningdata_values.resource_id
                    Me.place_id = SOPlanningdata_values.place_id
                    Me.milestone = SOPlanningdata_values.milestone
                    Me.creator_id = SOPlanningdata_values.creator_id
                    Me.creation_date = SOPlanningdata_values.creation_date
                    Me.last_modifier_id = SOPlanningdata_values.last_modifier_id
                    Me.modification_date = SOPlanningdata_values.modification_date
                    Me.custom_field = SOPlanningdata_values.custom_field

                Case HttpStatusCode.BadRequest
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, SOPlanning_Statut.Content.ToString)

                Case HttpStatusCode.Unauthorized
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, SOPlanning_Statut.Content.ToString)

                Case Else
                    Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, SOPlanning_Statut.Content.ToString)

            End Select

        Catch ex As Exception
            Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ID" & task_id)
            If My.Settings.DEBUG_Appli = True Then
                Ecriture_Log(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
            End If
            Throw New ArgumentException(Me.ToString & " " & System.Reflection.MethodBase.GetCurrentMethod().Name & " - Erreur ID" & task_id & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub
End Class

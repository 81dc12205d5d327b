' Loads the reference lists the rest of the program reads, mostly by fetching GLPI REST resources
' with RestSharp and turning the JSON into typed lists with Newtonsoft, while a few lists are
' built in code. P_ChargementAll runs a fixed sequence of loaders picked by an application name,
' and P_Chargement runs one loader picked by a list name. Each loader stores its result in a
' variable not declared in this class, such as GLPI_List_Entity, instead of returning it. Loaders
' report through the Progression event with "init", "exe" and "end" messages, and most of them
' append the JSON they handled to a file in the temporary folder when DEBUG_Appli is on. An
' exception inside a request or its parsing is logged and turned into an ArgumentException, which
' stops whatever sequence is running.
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

''' <summary>
''' Holds only request state and the progress event; the loaded data lives in outside variables, so
''' a caller creates an instance, handles Progression, then asks it to load.
''' </summary>
Public Class Gestion_Listes
    ''' <summary>
    ''' Every loader replaces this client with a new one bound to a single resource URL, so after a
    ''' load it only reflects the last request. Because this field and the two below are overwritten
    ''' by each loader, two loads must not run on the same instance at the same time.
    ''' </summary>
    Dim API_CLient As RestClient
    ''' <summary>
    ''' Rebuilt from scratch for every request, so headers and query parameters from one resource
    ''' never carry over to the next.
    ''' </summary>
    Dim Requete As RestRequest
    ''' <summary>
    ''' Last answer received; the Select Case on its StatusCode decides whether the target list is
    ''' replaced or left alone.
    ''' </summary>
    Dim Reponse As IRestResponse

    ''' <summary>
    ''' Progress feed: Type is "init" when a list starts, "exe" with Info "--&gt; n" giving the
    ''' number of items loaded (or "--&gt; 0" on a rejected answer), and "end" when the list is
    ''' done. Handlers run synchronously on the loading thread, and an exception thrown by a handler
    ''' travels back through the loader like any other.
    ''' </summary>
    Public Event Progression(ByVal Info As String, ByVal Type As String)


    ''' <summary>
    ''' Runs a whole set of loaders one after another. None of the calls is wrapped in a Try, so the
    ''' first loader that throws stops the sequence and every list after it keeps whatever it held
    ''' before; callers should expect an ArgumentException from here.
    ''' </summary>
    Sub P_ChargementAll(Optional Application As String = "all")
        ' LCase makes the match case-insensitive, so "GLPIToolbox" or "Sync_GLPI" pick the same
        ' branch as their lowercase forms.
        Select Case LCase(Application)
            Case "glpitoolbox"
                ' The glpitoolbox set starts with the NatureEquipement table built in code, then
                ' the GLPI lists, the PluginFields lists and finally the two group member lists;
                ' it does not load pending reasons.
                P_Chargement_NatureEquipement()

                'GLPi
                P_Chargement_GLPI_Entity()
                P_Chargement_GLPI_User()
                P_Chargement_GLPI_Manufacturer()
                P_Chargement_GLPI_PeripheralType()
                P_Chargement_GLPI_NetworkEquipmentType()
                P_Chargement_GLPI_PDUType()
                P_Chargement_GLPI_ComputerType()
                P_Chargement_GLPI_PhoneType()
                P_Chargement_GLPI_EnclosueType()
                P_Chargement_GLPI_RackType()
                P_Chargement_GLPI_ClusterType()
                P_Chargement_GLPI_ComputerModel()
                P_Chargement_GLPI_NetworkEquipmentModel()
                P_Chargement_GLPI_PeripheralModel()
                P_Chargement_GLPI_PDUModel()
                P_Chargement_GLPI_PhoneModel()
                P_Chargement_GLPI_EnclosureModel()

                P_Chargement_GLPI_PluginFieldstypesynoptique()
                P_Chargement_GLPI_PluginFieldstypeliaison()
                P_Chargement_GLPI_PluginFieldsSolutionlogiciellefield()
                P_Chargement_GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca()

                ' Last in the set; it sends two requests and can throw from either one, after
                ' every other list of this set has already been refreshed.
                P_Chargement_GLPI_Group_User_Travaux()


            ' The sync_glpi set loads core GLPI lists only: it adds pending reasons, which no
            ' other branch loads, and leaves out NatureEquipement, cluster types, the PluginFields
            ' lists and the group member lists.
            Case "sync_glpi"
                'GLPi
                P_Chargement_GLPI_Entity()
                P_Chargement_GLPI_User()
                P_Chargement_GLPI_Manufacturer()
                ' The only place in P_ChargementAll where pending reasons are loaded.
                P_Chargement_GLPI_PendingReason()
                P_Chargement_GLPI_PeripheralType()
                P_Chargement_GLPI_NetworkEquipmentType()
                P_Chargement_GLPI_PDUType()
                P_Chargement_GLPI_ComputerType()
                P_Chargement_GLPI_PhoneType()
                P_Chargement_GLPI_EnclosueType()
                P_Chargement_GLPI_RackType()
                P_Chargement_GLPI_ComputerModel()
                P_Chargement_GLPI_NetworkEquipmentModel()
                P_Chargement_GLPI_PeripheralModel()
                P_Chargement_GLPI_PDUModel()
                P_Chargement_GLPI_PhoneModel()
                P_Chargement_GLPI_EnclosureModel()

            ' Any value other than the two names above, including the default "all", an empty
            ' string or a misspelt name, lands here and runs the same loaders in the same order as
            ' glpitoolbox.
            Case Else 'all
                P_Chargement_NatureEquipement()

                'GLPi
                P_Chargement_GLPI_Entity()
                P_Chargement_GLPI_User()
                P_Chargement_GLPI_Manufacturer()
                P_Chargement_GLPI_PeripheralType()
                P_Chargement_GLPI_NetworkEquipmentType()
                P_Chargement_GLPI_PDUType()
                P_Chargement_GLPI_ComputerType()
                P_Chargement_GLPI_PhoneType()
                P_Chargement_GLPI_EnclosueType()
                P_Chargement_GLPI_RackType()
                P_Chargement_GLPI_ClusterType()
                P_Chargement_GLPI_ComputerModel()
                P_Chargement_GLPI_NetworkEquipmentModel()
                P_Chargement_GLPI_PeripheralModel()
                P_Chargement_GLPI_PDUModel()
                P_Chargement_GLPI_PhoneModel()
                P_Chargement_GLPI_EnclosureModel()

                P_Chargement_GLPI_PluginFieldstypesynoptique()
                P_Chargement_GLPI_PluginFieldstypeliaison()
                P_Chargement_GLPI_PluginFieldsSolutionlogiciellefield()
                P_Chargement_GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca()

                P_Chargement_GLPI_Group_User_Travaux()
        End Select
    End Sub

    ''' <summary>
    ''' Reloads a single list by its lowercase name. A name that is not listed does nothing at all
    ''' and raises no event; NatureEquipement, ClusterType and PluginFieldsSolutionlogiciellefield
    ''' have no key here, so they can only be loaded through P_ChargementAll.
    ''' </summary>
    Sub P_Chargement(liste As String)
        ' Keys go through LCase, so "Entity" and "entity" both match; as in P_ChargementAll, an
        ' exception from the chosen loader reaches the caller.
        Select Case LCase(liste)
            Case "entity"
                P_Chargement_GLPI_Entity()
            Case "user"
                P_Chargement_GLPI_User()
            Case "manufacturer"
                P_Chargement_GLPI_Manufacturer()
            Case "pendingreason"
                P_Chargement_GLPI_PendingReason()
            Case "peripheraltype"
                P_Chargement_GLPI_PeripheralType()
            Case "networkequipmenttype"
                P_Chargement_GLPI_NetworkEquipmentType()
            Case "pdutype"
                P_Chargement_GLPI_PDUType()
            Case "computertype"
                P_Chargement_GLPI_ComputerType()
            Case "phonetype"
                P_Chargement_GLPI_PhoneType()
            Case "enclosuretype"
                ' The key "enclosuretype" maps to P_Chargement_GLPI_EnclosueType, which builds its
                ' list in code instead of asking the API.
                P_Chargement_GLPI_EnclosueType()
            Case "racktype"
                P_Chargement_GLPI_RackType()
            Case "computermodel"
                P_Chargement_GLPI_ComputerModel()
            Case "networkequipmentmodel"
                P_Chargement_GLPI_NetworkEquipmentModel()
            Case "peripheralmodel"
                P_Chargement_GLPI_PeripheralModel()
            Case "pdumodel"
                P_Chargement_GLPI_PDUModel()
            Case "phonemodel"
                P_Chargement_GLPI_PhoneModel()
            Case "enclosuremodel"
                P_Chargement_GLPI_EnclosureModel()


            Case "pluginfieldstypesynoptique"
                P_Chargement_GLPI_PluginFieldstypesynoptique()
            Case "pluginfieldstypeliaison"
                P_Chargement_GLPI_PluginFieldstypeliaison()

            'UTL CA
            Case "pluginfieldsperipheralmodeltoolboxconfigurateurca", "utl_ca"
                P_Chargement_GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca()

            Case "group_user_travaux"
                P_Chargement_GLPI_Group_User_Travaux()

        End Select
    End Sub

    ''' <summary>
    ''' Fills the GLPI_DT_Nature_Equipement table with seven fixed equipment categories; nothing is
    ''' requested from the API. Each row holds a category key, a display label, a colour written as
    ''' a "#RRGGBB" string and a second label in the libelleKizeo column.
    ''' </summary>
    Private Sub P_Chargement_NatureEquipement()
        Dim Ressources As String = "Nature Equipement"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")

        ' Columns are added, not replaced: DataTable.Columns.Add throws DuplicateNameException
        ' when a column of that name already exists, so this method can only run once on a given
        ' table.
        GLPI_DT_Nature_Equipement.Columns.Add("categorie", GetType(String))
        GLPI_DT_Nature_Equipement.Columns.Add("libelle", GetType(String))
        GLPI_DT_Nature_Equipement.Columns.Add("couleur", GetType(String))
        GLPI_DT_Nature_Equipement.Columns.Add("libelleKizeo", GetType(String))

        ' Values fill the columns positionally in the order added above, so for the "pdu" row
        ' "pdu" goes to categorie and "#E1D5E7" to couleur; adding a column means updating every
        ' row call.
        GLPI_DT_Nature_Equipement.Rows.Add("peripheral", "Périphériques", "#FFCC99", "Périphérique")
        GLPI_DT_Nature_Equipement.Rows.Add("computer", "Ordinateurs", "#D5E8D4", "Ordinateur")
        GLPI_DT_Nature_Equipement.Rows.Add("networkequipment", "Matériels réseau", "#A9C4EB", "Equipement Réseau")
        GLPI_DT_Nature_Equipement.Rows.Add("phone", "Téléphones", "#CC99FF", "Téléphone")
        GLPI_DT_Nature_Equipement.Rows.Add("pdu", "Onduleurs / PDU", "#E1D5E7", "Distribution d'énergie")
        GLPI_DT_Nature_Equipement.Rows.Add("enclosure", "Châssis / Coffrets", "#D3D3D3", "Chassis")
        GLPI_DT_Nature_Equipement.Rows.Add("cluster", "Cluster / Stack", "#5BC0DE", "Cluster")

        ' Only DefaultView is sorted; Rows keeps insertion order with "peripheral" first, while
        ' readers of the default view get the rows ordered by libelle, starting with "Châssis /
        ' Coffrets".
        GLPI_DT_Nature_Equipement.DefaultView.Sort = "libelle"

        ' After a first call on an empty table this reports "--> 7".
        RaiseEvent Progression("--> " & GLPI_DT_Nature_Equipement.Rows.Count, "exe")

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        ' Holds the calling thread for 300 ms after the "end" event; no other loader here pauses.
        Threading.Thread.Sleep(300)
    End Sub

#Region "GLPI"
    ''' <summary>
    ''' Replaces GLPI_List_Entity with GLPI entities. Most loaders below follow this same shape: a
    ''' new client for GLPI_API_URL plus "/" plus the resource, a JSON Accept header, the app-token
    ''' header, then session_token and range in the query string. These connection values are read
    ''' at call time, so they must be set before any loader runs.
    ''' </summary>
    Private Sub P_Chargement_GLPI_Entity()
        Dim Ressources As String = "Entity"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        ' For Ressources "Entity" the client targets GLPI_API_URL followed by "/Entity"; the same
        ' string also names the progress messages and the debug file.
        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        ' range bounds how many items this single request can bring back; no further page is asked
        ' for, so the list holds at most one range worth of entities.
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        ' Entities are ordered by completename, whereas every other sorted list in this class uses
        ' name.
        Requete.AddQueryParameter("sort", "completename")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                ' 200 and 206 both count as success; 206 is the status a ranged answer can carry,
                ' and it is handled exactly like 200, with nothing in the events showing that more
                ' items might exist beyond the range.
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' On success the whole list is replaced, not merged. Invalid JSON makes
                    ' DeserializeObject throw, and a body that parses to Nothing makes the Count
                    ' below throw; both end in the Catch.
                    GLPI_List_Entity = JsonConvert.DeserializeObject(Of List(Of GLPI_Entity))(Reponse.Content.ToString())

                    ' The file gets the list serialized back with indentation, so it shows what
                    ' the program understood from the answer rather than the raw body.
                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_Entity, Formatting.Indented))
                    End If

                    ' With 12 entities parsed, Info reads "--> 12".
                    RaiseEvent Progression("--> " & GLPI_List_Entity.Count, "exe")

                ' Any other status, such as 401 or 500, lands here: the body is logged, but
                ' GLPI_List_Entity is not assigned, so it keeps the items of any earlier
                ' successful load while the event reports "--> 0".
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        ' On a rejected answer the raw body goes to the same GLPI_Entity.json file
                        ' used on success, appended after whatever earlier runs wrote there.
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            ' Reached for exceptions from Execute, from parsing, from the debug file write or from
            ' a Progression handler inside the Try. The "end" event above is then never raised, so
            ' a listener sees "init" with no matching "end".
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            ' The new exception does not carry the original one as its inner exception. With
            ' DEBUG_Appli off the message is "Erreur P_Chargement_GLPI_Entity"; with it on, ": "
            ' and ex.Message follow. IIf evaluates both branches, which does no harm here since
            ' ex.Message is always available.
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub


    ''' <summary>
    ''' Replaces GLPI_List_User with GLPI users sorted by name, using the same request shape, status
    ''' handling and error conversion as the entity loader.
    ''' </summary>
    Private Sub P_Chargement_GLPI_User()
        Dim Ressources As String = "User"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        ' Adds a searchText filter on entities_id with the text "0"; apart from the group loader,
        ' this is the only single-resource loader that narrows what GLPI returns.
        Requete.AddQueryParameter("searchText[entities_id]", "0")
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_User = JsonConvert.DeserializeObject(Of List(Of GLPI_User))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_User, Formatting.Indented))
                    End If

                    ' The count only covers users that passed the filter and fit inside the range.
                    RaiseEvent Progression("--> " & GLPI_List_User.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_Manufacturer with manufacturers sorted by name; every branch of
    ''' P_ChargementAll calls it, as does the key "manufacturer".
    ''' </summary>
    Private Sub P_Chargement_GLPI_Manufacturer()
        Dim Ressources As String = "Manufacturer"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_Manufacturer = JsonConvert.DeserializeObject(Of List(Of GLPI_Manufacturer))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_Manufacturer, Formatting.Indented))
                    End If

                    ' Reports the size of the list just stored, so the number always matches what
                    ' readers of GLPI_List_Manufacturer will find.
                    RaiseEvent Progression("--> " & GLPI_List_Manufacturer.Count, "exe")

                Case Else
                    ' The log entry is keyed by the method name obtained through reflection, so
                    ' renaming this method changes how its errors are filed in the log.
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_PendingReason with pending reasons sorted by name. Only the sync_glpi
    ''' branch and the key "pendingreason" reach it, so a glpitoolbox or default load leaves this
    ''' list as it was.
    ''' </summary>
    Private Sub P_Chargement_GLPI_PendingReason()
        Dim Ressources As String = "PendingReason"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        ' sort=name asks GLPI for the order; nothing here sorts again, so the list keeps the order
        ' of the answer.
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_PendingReason = JsonConvert.DeserializeObject(Of List(Of GLPI_PendingReason))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_PendingReason, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_PendingReason.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_PeripheralType with peripheral types sorted by name; every
    ''' P_ChargementAll branch calls it, as does the key "peripheraltype".
    ''' </summary>
    Private Sub P_Chargement_GLPI_PeripheralType()
        Dim Ressources As String = "PeripheralType"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_PeripheralType = JsonConvert.DeserializeObject(Of List(Of GLPI_PeripheralType))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_PeripheralType, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_PeripheralType.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        ' Success dumps and error bodies share the name GLPI_PeripheralType.json,
                        ' so in debug mode both kinds interleave in a single appended file.
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_NetworkEquipmentType with network equipment types sorted by name;
    ''' reachable from every branch and the key "networkequipmenttype".
    ''' </summary>
    Private Sub P_Chargement_GLPI_NetworkEquipmentType()
        Dim Ressources As String = "NetworkEquipmentType"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        ' The resource string feeds the URL, the progress text and the debug file name at once, so
        ' changing it changes all three together.
        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_NetworkEquipmentType = JsonConvert.DeserializeObject(Of List(Of GLPI_NetworkEquipmentType))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_NetworkEquipmentType, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_NetworkEquipmentType.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_PDUType with PDU types sorted by name; reachable from every branch and
    ''' the key "pdutype".
    ''' </summary>
    Private Sub P_Chargement_GLPI_PDUType()
        Dim Ressources As String = "PDUType"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        ' Only these five query parameters are sent; no filter, so every PDU type up to the range
        ' limit comes back.
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                ' The element type given to DeserializeObject decides which JSON fields are kept;
                ' with Json.NET's default settings, fields that match no member are ignored rather
                ' than rejected.
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_PDUType = JsonConvert.DeserializeObject(Of List(Of GLPI_PDUType))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_PDUType, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_PDUType.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_ComputerType with computer types sorted by name; reachable from every
    ''' branch and the key "computertype".
    ''' </summary>
    Private Sub P_Chargement_GLPI_ComputerType()
        Dim Ressources As String = "ComputerType"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_ComputerType = JsonConvert.DeserializeObject(Of List(Of GLPI_ComputerType))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_ComputerType, Formatting.Indented))
                    End If

                    ' Raised only on success; the rejected branch raises its own "--> 0" instead,
                    ' so exactly one "exe" event follows each "init" when no exception occurs.
                    RaiseEvent Progression("--> " & GLPI_List_ComputerType.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub


    ''' <summary>
    ''' Replaces GLPI_List_PhoneType with phone types sorted by name; reachable from every branch
    ''' and the key "phonetype".
    ''' </summary>
    Private Sub P_Chargement_GLPI_PhoneType()
        Dim Ressources As String = "PhoneType"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")


        ' Only Execute and what follows it are guarded; the "init" event and the building of
        ' client and request happen before the Try, so an exception there reaches the caller as it
        ' is, not as an ArgumentException.
        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_PhoneType = JsonConvert.DeserializeObject(Of List(Of GLPI_PhoneType))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_PhoneType, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_PhoneType.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds GLPI_List_EnclosureType from two entries written in code, without calling the API,
    ''' so its "exe" message always reads "--&gt; 2". The label keeps the spelling "EnclosueType" in
    ''' progress messages. There is no Try and no debug dump, so an exception from a Progression
    ''' handler reaches the caller unchanged.
    ''' </summary>
    Private Sub P_Chargement_GLPI_EnclosueType()
        Dim Ressources As String = "EnclosueType"
        Dim enclosuretype As GLPI_EnclosureType

        ' A new list is assigned before adding, so repeated calls never pile up duplicate entries.
        GLPI_List_EnclosureType = New List(Of GLPI_EnclosureType)

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        ' The ids are set in code, not read from GLPI, so they stay 1 and 2 on every run.
        enclosuretype = New GLPI_EnclosureType With {
                .id = 1,
                .name = "Coffret Vidéo"
            }
        GLPI_List_EnclosureType.Add(enclosuretype)

        enclosuretype = New GLPI_EnclosureType With {
                .id = 2,
                .name = "Coffret Contrôle d'accès"
            }
        GLPI_List_EnclosureType.Add(enclosuretype)

        ' Counted after both Add calls, so the value reported is 2.
        RaiseEvent Progression("--> " & GLPI_List_EnclosureType.Count, "exe")


        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")
    End Sub
    ''' <summary>
    ''' Replaces GLPI_List_RackType with rack types sorted by name; reachable from every branch and
    ''' the key "racktype".
    ''' </summary>
    Private Sub P_Chargement_GLPI_RackType()
        Dim Ressources As String = "RackType"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_RackType = JsonConvert.DeserializeObject(Of List(Of GLPI_RackType))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_RackType, Formatting.Indented))
                    End If

                    ' No filter is sent, so n here is the number of rack types GLPI returned
                    ' within the range.
                    RaiseEvent Progression("--> " & GLPI_List_RackType.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_ClusterType with cluster types sorted by name. The sync_glpi set skips it
    ''' and P_Chargement has no key for it, so only the glpitoolbox and default sets refresh this
    ''' list.
    ''' </summary>
    Private Sub P_Chargement_GLPI_ClusterType()
        Dim Ressources As String = "ClusterType"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' After a sync_glpi load, GLPI_List_ClusterType still holds whatever an
                    ' earlier glpitoolbox or default load put there.
                    GLPI_List_ClusterType = JsonConvert.DeserializeObject(Of List(Of GLPI_ClusterType))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_ClusterType, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_ClusterType.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub


    ''' <summary>
    ''' Replaces GLPI_List_ComputerModel with computer models sorted by name; reachable from every
    ''' branch and the key "computermodel".
    ''' </summary>
    Private Sub P_Chargement_GLPI_ComputerModel()
        Dim Ressources As String = "ComputerModel"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")


        ' Only exceptions stop a load; an HTTP error answer goes to Case Else, is logged, and the
        ' calling sequence carries on with the next loader.
        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_ComputerModel = JsonConvert.DeserializeObject(Of List(Of GLPI_ComputerModel))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_ComputerModel, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_ComputerModel.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Replaces GLPI_List_NetworkEquipmentModel with network equipment models sorted by name;
    ''' reachable from every branch and the key "networkequipmentmodel".
    ''' </summary>
    Private Sub P_Chargement_GLPI_NetworkEquipmentModel()
        Dim Ressources As String = "NetworkEquipmentModel"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")


        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' The answer must be a JSON array to map onto a List; a JSON object body makes
                    ' Json.NET throw, which ends in the Catch.
                    GLPI_List_NetworkEquipmentModel = JsonConvert.DeserializeObject(Of List(Of GLPI_NetworkEquipmentModel))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_NetworkEquipmentModel, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_NetworkEquipmentModel.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_PeripheralModel with peripheral models sorted by name; reachable from
    ''' every branch and the key "peripheralmodel".
    ''' </summary>
    Private Sub P_Chargement_GLPI_PeripheralModel()
        Dim Ressources As String = "PeripheralModel"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")


        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_PeripheralModel = JsonConvert.DeserializeObject(Of List(Of GLPI_PeripheralModel))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_PeripheralModel, Formatting.Indented))
                    End If

                    ' With DEBUG_Appli on, every reload appends another indented copy to
                    ' GLPI_PeripheralModel.json, so the last array in that file is the most recent
                    ' load.
                    RaiseEvent Progression("--> " & GLPI_List_PeripheralModel.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Replaces GLPI_List_PDUModel with PDU models sorted by name; reachable from every branch and
    ''' the key "pdumodel".
    ''' </summary>
    Private Sub P_Chargement_GLPI_PDUModel()
        Dim Ressources As String = "PDUModel"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")


        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' Assignment swaps in a new List object; code still holding the previous
                    ' object keeps the old items, because that list is not cleared.
                    GLPI_List_PDUModel = JsonConvert.DeserializeObject(Of List(Of GLPI_PDUModel))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_PDUModel, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_PDUModel.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Replaces GLPI_List_PhoneModel with phone models sorted by name; reachable from every branch
    ''' and the key "phonemodel".
    ''' </summary>
    Private Sub P_Chargement_GLPI_PhoneModel()
        Dim Ressources As String = "PhoneModel"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_PhoneModel = JsonConvert.DeserializeObject(Of List(Of GLPI_PhoneModel))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_PhoneModel, Formatting.Indented))
                    End If

                    ' The count only travels inside the Info text, so a listener wanting per-list
                    ' totals has to read the digits after "--> ".
                    RaiseEvent Progression("--> " & GLPI_List_PhoneModel.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Replaces GLPI_List_EnclosureModel with enclosure models sorted by name, fetched from the API
    ''' even though enclosure types are built in code; reachable from every branch and the key
    ''' "enclosuremodel".
    ''' </summary>
    Private Sub P_Chargement_GLPI_EnclosureModel()
        Dim Ressources As String = "EnclosureModel"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)
        Requete.AddQueryParameter("sort", "name")

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' Stored as returned, with no check that a model's type matches one of the two
                    ' enclosure types built in code.
                    GLPI_List_EnclosureModel = JsonConvert.DeserializeObject(Of List(Of GLPI_EnclosureModel))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_EnclosureModel, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_EnclosureModel.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try
    End Sub


    ''' <summary>
    ''' Loads the members of two GLPI groups from the Group_User resource in two separate requests:
    ''' groups_id 13 fills GLPI_List_Group_User_RespTravaux, and groups_id 19 fills
    ''' GLPI_List_Group_User_SuiviTravaux. Each request raises its own init, exe and end events, and
    ''' neither sends a sort parameter, so members come in the order GLPI returns them.
    ''' </summary>
    Private Sub P_Chargement_GLPI_Group_User_Travaux()
        Dim Ressources As String = "Group_User"

        'Responsable Travaux
        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & " - Groupe Responsable Travaux) ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' The group is picked by id, not by name, so the result depends on that id existing in the
        ' GLPI instance; the id is sent as the text "13".
        Requete.AddQueryParameter("searchText[groups_id]", "13")
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' Replaces only the first group's list; the second request writes a separate
                    ' variable.
                    GLPI_List_Group_User_RespTravaux = JsonConvert.DeserializeObject(Of List(Of GLPI_Group_User))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        ' Both requests dump under GLPI_Group_User.json, and since saving appends,
                        ' a debug run leaves the first group's array followed by the second's in
                        ' one file.
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_Group_User_RespTravaux, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_Group_User_RespTravaux.Count, "exe")

                ' A rejected answer does not stop the method; the second request still runs and
                ' the first list keeps its earlier contents.
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & " - Groupe Responsable Travaux) > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur  - Groupe Responsable Travaux")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            ' An exception in the first request rethrows from here, so the second group is never
            ' requested and its list keeps whatever it held before.
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " (Groupe Responsable Travaux)" & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try

        'Suivi Travaux
        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & " - Groupe Suivi Travaux) ...", "init")


        API_CLient = New RestClient(GLPI_API_URL & "/" & Ressources)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' Same request with groups_id 19; client and request are rebuilt, so no filter from the
        ' first query carries over.
        Requete.AddQueryParameter("searchText[groups_id]", "19")
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' Filled only from this second answer; the two lists never share items through
                    ' this code.
                    GLPI_List_Group_User_SuiviTravaux = JsonConvert.DeserializeObject(Of List(Of GLPI_Group_User))(Reponse.Content.ToString())

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_Group_User_SuiviTravaux, Formatting.Indented))
                    End If

                    RaiseEvent Progression("--> " & GLPI_List_Group_User_SuiviTravaux.Count, "exe")

                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)

                    If My.Settings.DEBUG_Appli = True Then
                        P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, Reponse.Content.ToString)
                    End If

                    'MAJ progress bar
                    RaiseEvent Progression("--> 0", "exe")
            End Select

            'MAJ progress bar
            RaiseEvent Progression("Chargement liste (" & Ressources & " - Groupe Suivi Travaux) > terminé", "end")

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur  - Groupe Suivi Travaux")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            ' The suffix in parentheses tells which of the two requests failed, since both report
            ' the same method name.
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " (Groupe Suivi Travaux)" & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try


    End Sub


#End Region

#Region "Champs personnalisés"
    ''' <summary>
    ''' Builds GLPI_List_Itemtypesynoptique by merging the answers of several per-itemtype
    ''' PluginFields resources, all parsed into GLPI_PluginFieldsItemtypesynoptique. Progress is
    ''' reported once for the whole merge, and the debug file GLPI_PluginFieldstypesynoptique.json
    ''' is written once after all requests.
    ''' </summary>
    Private Sub P_Chargement_GLPI_PluginFieldstypesynoptique()
        Dim Ressources As String = "PluginFieldstypesynoptique"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")

        ' Emptied at the start and only added to afterwards, so a rejected request just adds
        ' nothing, and after an exception the list holds what was merged before the failing
        ' request.
        GLPI_List_Itemtypesynoptique = New List(Of GLPI_PluginFieldsItemtypesynoptique)

        ' Holds the resource being fetched, so log lines and the thrown message name the request
        ' that failed.
        Dim RessourcesTemp As String

        'Itemtypesynoptique (PluginFieldsComputertypesynoptique)
        RessourcesTemp = "PluginFieldsComputertypesynoptique"
        API_CLient = New RestClient(GLPI_API_URL & "/" & RessourcesTemp)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        ' No sort parameter: items keep GLPI's order within each resource, and resources follow
        ' the order of the requests below.
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' AddRange appends instead of replacing; a body that parses to Nothing makes
                    ' AddRange throw ArgumentNullException, which the Catch converts.
                    GLPI_List_Itemtypesynoptique.AddRange(JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsItemtypesynoptique))(Reponse.Content.ToString()))
                ' Unlike the single-list loaders, a rejected answer raises no "--> 0" here; it is
                ' only logged, and the final count covers what the other requests added.
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur " & RessourcesTemp)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            ' If the second resource throws, the message reads "Erreur
            ' P_Chargement_GLPI_PluginFieldstypesynoptique
            ' (PluginFieldsNetworkequipmenttypesynoptique)".
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " (" & RessourcesTemp & ")" & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try

        'Itemtypesynoptique (PluginFieldsNetworkequipmenttypesynoptique)
        RessourcesTemp = "PluginFieldsNetworkequipmenttypesynoptique"
        ' The URL is fixed when the client is created, so a new client is needed for each resource
        ' rather than reusing the previous one.
        API_CLient = New RestClient(GLPI_API_URL & "/" & RessourcesTemp)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_Itemtypesynoptique.AddRange(JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsItemtypesynoptique))(Reponse.Content.ToString()))
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur " & RessourcesTemp)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " (" & RessourcesTemp & ")" & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try

        'Itemtypesynoptique (PluginFieldsPeripheraltypesynoptique)
        RessourcesTemp = "PluginFieldsPeripheraltypesynoptique"
        API_CLient = New RestClient(GLPI_API_URL & "/" & RessourcesTemp)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_Itemtypesynoptique.AddRange(JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsItemtypesynoptique))(Reponse.Content.ToString()))
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur " & RessourcesTemp)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " (" & RessourcesTemp & ")" & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try


        'Itemtypesynoptique (PluginFieldsPeripheraltypesynoptique)
        RessourcesTemp = "PluginFieldsPeripheraltypesynoptique"
        API_CLient = New RestClient(GLPI_API_URL & "/" & RessourcesTemp)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_Itemtypesynoptique.AddRange(JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsItemtypesynoptique))(Reponse.Content.ToString()))
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur " & RessourcesTemp)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " (" & RessourcesTemp & ")" & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try

        'Itemtypesynoptique (PluginFieldsPDUtypesynoptique)
        RessourcesTemp = "PluginFieldsPDUtypesynoptique"
        API_CLient = New RestClient(GLPI_API_URL & "/" & RessourcesTemp)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_Itemtypesynoptique.AddRange(JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsItemtypesynoptique))(Reponse.Content.ToString()))
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur " & RessourcesTemp)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " (" & RessourcesTemp & ")" & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try

        'Itemtypesynoptique (PluginFieldsPhonetypesynoptique)
        RessourcesTemp = "PluginFieldsPhonetypesynoptique"
        ' Last resource of the merge; its items end up at the tail of the list.
        API_CLient = New RestClient(GLPI_API_URL & "/" & RessourcesTemp)
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_Itemtypesynoptique.AddRange(JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsItemtypesynoptique))(Reponse.Content.ToString()))
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur " & RessourcesTemp)
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " (" & RessourcesTemp & ")" & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try


        ' The dump and the count only run when no request threw, because each Catch above
        ' rethrows.
        If My.Settings.DEBUG_Appli = True Then
            P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_Itemtypesynoptique, Formatting.Indented))
        End If

        ' With answers of 4, 3 and 0 items and the rest rejected, Info reads "--> 7".
        RaiseEvent Progression("--> " & GLPI_List_Itemtypesynoptique.Count, "exe")


        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_Itemtypeliaison with the entries of the
    ''' PluginFieldsTypedeliaisonfielddropdown resource. The label "PluginFieldstypesliaison" used
    ''' for progress and for the debug file differs from both the method name and the endpoint, so
    ''' the dump is GLPI_PluginFieldstypesliaison.json.
    ''' </summary>
    Private Sub P_Chargement_GLPI_PluginFieldstypeliaison()
        Dim Ressources As String = "PluginFieldstypesliaison"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")

        ' Reset before the request, so a rejected answer leaves an empty list and the count below
        ' reports "--> 0", unlike the core loaders, which keep their previous list.
        GLPI_List_Itemtypeliaison = New List(Of GLPI_PluginFieldsTypedeliaisonfielddropdown)


        ' The endpoint is written here directly instead of being built from Ressources, so
        ' renaming the label does not change the URL.
        API_CLient = New RestClient(GLPI_API_URL & "/" & "PluginFieldsTypedeliaisonfielddropdown")
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    GLPI_List_Itemtypeliaison.AddRange(JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsTypedeliaisonfielddropdown))(Reponse.Content.ToString()))
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            ' The message has no resource in parentheses, since this method sends a single
            ' request.
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try


        If My.Settings.DEBUG_Appli = True Then
            P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_Itemtypeliaison, Formatting.Indented))
        End If

        ' Runs only when the request ended without an exception; the number is the size of the
        ' single answer, or 0 after a rejected one.
        RaiseEvent Progression("--> " & GLPI_List_Itemtypeliaison.Count, "exe")


        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")
    End Sub

    ''' <summary>
    ''' Replaces GLPI_List_Solutionlogicielle with the entries of
    ''' PluginFieldsSolutionlogiciellefielddropdown. Only the glpitoolbox and default sets of
    ''' P_ChargementAll reach it, because P_Chargement has no key for it.
    ''' </summary>
    Private Sub P_Chargement_GLPI_PluginFieldsSolutionlogiciellefield()
        Dim Ressources As String = "PluginFieldsSolutionlogiciellefield"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")

        GLPI_List_Solutionlogicielle = New List(Of GLPI_PluginFieldsSolutionlogiciellefield)


        ' The endpoint ends in "dropdown", while the progress label and the debug file use the
        ' shorter name without it.
        API_CLient = New RestClient(GLPI_API_URL & "/" & "PluginFieldsSolutionlogiciellefielddropdown")
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' Appended to the list emptied just above, so the list ends up holding exactly
                    ' this answer's items.
                    GLPI_List_Solutionlogicielle.AddRange(JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsSolutionlogiciellefield))(Reponse.Content.ToString()))
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try


        If My.Settings.DEBUG_Appli = True Then
            P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_Solutionlogicielle, Formatting.Indented))
        End If

        RaiseEvent Progression("--> " & GLPI_List_Solutionlogicielle.Count, "exe")


        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")
    End Sub


    ''' <summary>
    ''' Replaces GLPI_List_Peripheralmodeltoolboxconfigurateurca with the entries of the resource of
    ''' the same name; P_Chargement reaches it through its full lowercase name or "utl_ca".
    ''' </summary>
    Private Sub P_Chargement_GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca()
        Dim Ressources As String = "PluginFieldsPeripheralmodeltoolboxconfigurateurca"

        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") ...", "init")

        ' Emptied first, so after the call the list holds one answer's items or none, never a mix
        ' with an earlier load.
        GLPI_List_Peripheralmodeltoolboxconfigurateurca = New List(Of GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca)


        API_CLient = New RestClient(GLPI_API_URL & "/" & "PluginFieldsPeripheralmodeltoolboxconfigurateurca")
        Requete = New RestRequest()
        Requete.AddHeader("Accept", "application/json")
        Requete.AddHeader("app-token", GLPI_API_APP_TOKEN)
        Requete.AddQueryParameter("session_token", GLPI_API_SESSION_TOKEN)
        Requete.AddQueryParameter("range", GLPI_API_GET_Range)

        Try
            'Initialisation de la liste
            Reponse = API_CLient.Execute(Requete)

            'Traitement de la réponse
            Select Case Reponse.StatusCode
                Case HttpStatusCode.OK, HttpStatusCode.PartialContent
                    ' Only one AddRange can run here, so the list and the answer have the same
                    ' item count.
                    GLPI_List_Peripheralmodeltoolboxconfigurateurca.AddRange(JsonConvert.DeserializeObject(Of List(Of GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca))(Reponse.Content.ToString()))
                Case Else
                    Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, Reponse.Content.ToString)
            End Select

        Catch ex As Exception
            Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, "Erreur")
            If My.Settings.DEBUG_Appli = True Then
                Log.Ecriture_Log(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End If
            Throw New ArgumentException("Erreur " & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(My.Settings.DEBUG_Appli = True, ": " & ex.Message, ""))
        End Try


        If My.Settings.DEBUG_Appli = True Then
            P_Sauvagarde_Liste_JSON("GLPI_" & Ressources, JsonConvert.SerializeObject(GLPI_List_Peripheralmodeltoolboxconfigurateurca, Formatting.Indented))
        End If

        ' As in the other PluginFields loaders, this count comes after the debug dump and is
        ' skipped when the request threw.
        RaiseEvent Progression("--> " & GLPI_List_Peripheralmodeltoolboxconfigurateurca.Count, "exe")


        'MAJ progress bar
        RaiseEvent Progression("Chargement liste (" & Ressources & ") > terminé", "end")
    End Sub

#End Region


    ''' <summary>
    ''' Appends JSON_String to a file named after Liste with a .json extension in
    ''' Variable_Parametre_Systeme.Dossier_Temporaire; Liste "GLPI_Entity" gives GLPI_Entity.json
    ''' there. The True argument means append, so files grow across calls and runs, and after two
    ''' loads one file holds two JSON documents back to back. A file system error propagates to the
    ''' caller; in the core loaders that lands in their Catch, while in the PluginFields loaders the
    ''' dump sits outside any Try.
    ''' </summary>
    Private Sub P_Sauvagarde_Liste_JSON(Liste As String, JSON_String As String)
        My.Computer.FileSystem.WriteAllText(Variable_Parametre_Systeme.Dossier_Temporaire & "\" & Liste & ".json", JSON_String, True)
    End Sub

End Class

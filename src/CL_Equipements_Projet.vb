''' <summary>
''' Holds the equipment lines of a project and turns them into items attached to that project.
''' </summary>
Public Class CL_Equipements_Projet
#Region "Evènements"
    ''' <summary>
    ''' Shared event, so handlers subscribe on the class and receive messages from every instance.
    ''' </summary>
    Public Shared Event Log(Log As String)
#End Region

#Region "Variables"
    ''' <summary>
    ''' Backing store for DT_equipements. The constructor fills it with the column layout that
    ''' P_Ajout_Equipement expects, and the property setter can replace it.
    ''' </summary>
    Private _DT_equipements As DataTable


#End Region
    ''' <summary>
    ''' P_Ajout_Equipement reads these columns by name, so renaming or retyping one here breaks it.
    ''' A row with device_id 0 creates devices; any other value links that existing device.
    ''' </summary>
    Public Sub New()
        ' The constructor builds only the empty table and its columns; adding the rows is left to
        ' the caller.
        Me.DT_equipements = New DataTable
        Me.DT_equipements.Columns.Add("categorie_glpi", GetType(String))
        Me.DT_equipements.Columns.Add("categorie", GetType(String))
        Me.DT_equipements.Columns.Add("type", GetType(String))
        ' type_id is copied into the category's own type field for peripheral, computer, network
        ' equipment, PDU and phone rows.
        Me.DT_equipements.Columns.Add("type_id", GetType(Integer))
        ' nb_d_port counts ports for each device of the row, not for the whole row: with nombre 3
        ' and nb_d_port 4, the row yields 12 ports.
        Me.DT_equipements.Columns.Add("nb_d_port", GetType(Integer))
        Me.DT_equipements.Columns.Add("nombre", GetType(Integer))
        ' IP is the address given to the first device of the row. Later devices of the same row
        ' get its last part raised by their position, as traced in P_Ajout_Equipement.
        Me.DT_equipements.Columns.Add("IP", GetType(String))
        Me.DT_equipements.Columns.Add("device_id", GetType(Integer))
    End Sub


#Region "Propriétés"

    ''' <summary>
    ''' Callers fill this table before calling P_Ajout_Equipement, which reads the rows and writes
    ''' nothing back into them.
    ''' </summary>
    Public Property DT_equipements As DataTable
        Get
            Return _DT_equipements
        End Get
        Set(value As DataTable)
            ' A table given here replaces the one built by the constructor. It must carry the same
            ' column names and types, or the reads by name in P_Ajout_Equipement fail.
            _DT_equipements = value
        End Set
    End Property


#End Region


#Region "Methode"
    ''' <summary>
    ''' Processes each row in table order. Each new device is posted first, then its ports, then its
    ''' project link. Nothing here catches a failing Post_GLPI, so items already posted stay in
    ''' place and the remaining rows are not processed.
    ''' </summary>
    Public Sub P_Ajout_Equipement(Projet As GLPI_Project)

        ' Each row is handled on its own. Nothing from one row is carried into the next except the
        ' project passed in.
        For Each Row As DataRow In Me.DT_equipements.Rows
            ' The message names the row's type before any post, so the last message logged before
            ' a failure points to the row being processed.
            RaiseEvent Log("GLPI Ajout des équipements... (" & Row("type") & ")")

            ' The integer is read as a condition, so 0 means create and anything else means link.
            ' The column must hold a number: a DBNull device_id cannot convert and throws.
            If Row("device_id") Then
                ' In linking mode no device and no port is created. Only the project item pointing
                ' at the existing id is posted.
                Dim Project_item As GLPI_ProjectItem = New GLPI_ProjectItem
                ' Here categorie_glpi must name the kind of the existing item, because it is sent
                ' unchanged as the itemtype.
                Project_item.itemtype = Row("categorie_glpi")
                Project_item.items_id = Row("device_id")
                ' Projet.id is read for every link, so the project passed in must already carry
                ' its id.
                Project_item.projects_id = Projet.id
                Project_item.Post_GLPI()

            Else

                ' Creates nombre devices numbered from 1. A value of 0 or less creates nothing,
                ' and DBNull throws.
                For index As Integer = 1 To Row("nombre")
                    ' categorie_glpi is used both to pick the class and as the itemtype of ports
                    ' and links. A value not listed below creates nothing for the row and logs no
                    ' error.
                    Select Case Row("categorie_glpi")
                        Case "peripheral"
                            ' A new object is built on each pass of the index loop, so every pass
                            ' posts a separate device.
                            Dim Materiel As GLPI_Peripheral = New GLPI_Peripheral
                            Materiel.entities_id = Projet.entities_id
                            ' Example: type "Switch" with index 3 gives "Switch 03". From 100
                            ' upward the number simply grows to three digits.
                            Materiel.name = Row("type").ToString & " " & Format(index, "00")
                            Materiel.peripheraltypes_id = Row("type_id")
                            ' Every created device gets the fixed state id 7, whatever the row
                            ' holds; the table has no column for it.
                            Materiel.states_id = 7
                            Materiel.is_recursive = 0
                            ' Ports and the project link read Materiel.id, so they must come after
                            ' this Post_GLPI.
                            Materiel.Post_GLPI()


                            ' The same port and link steps are repeated in every category branch
                            ' below, so a change to one must be copied to all of them.
                            If Row("nb_d_port") <> 0 Then
                                'Creation des ports réseau
                                For port As Integer = 1 To Row("nb_d_port")
                                    ' A new port object is made for each port number. Because
                                    ' _create_children is set only for port 1 and never reset,
                                    ' reusing one object would carry it onto later ports.
                                    Dim Port_reseau = New GLPI_NetworkPort
                                    Port_reseau.entities_id = Projet.entities_id
                                    Port_reseau.is_recursive = 0
                                    ' All ports get the Ethernet instantiation type; the table has
                                    ' no column to change it.
                                    Port_reseau.instantiation_type = "NetworkPortEthernet"
                                    ' Port names and logical numbers run 01..nb_d_port and
                                    ' 1..nb_d_port, one per device.
                                    Port_reseau.name = Format(port, "00")
                                    Port_reseau.logical_number = port
                                    ' The port is tied to its device by itemtype and items_id
                                    ' together, so both must match the device posted just above.
                                    Port_reseau.itemtype = Row("categorie_glpi")
                                    Port_reseau.items_id = Materiel.id

                                    ' Only port 1 receives an address, and only when IP is set. A
                                    ' DBNull IP gives "" through ToString, so no address is added.
                                    If Row("IP").ToString <> "" And port = 1 Then
                                        Port_reseau.NetworkName__ipaddresses = New Dictionary(Of String, String) From {
                                            {"-1", If(index = 1, Row("IP").ToString, Mid(Row("IP").ToString, 1, InStrRev(Row("IP").ToString, ".")) & Format(Int(Mid(Row("IP").ToString, InStrRev(Row("IP").ToString, ".") + 1)) + (index - 1), "000"))}
                                        }
                                        ' Set only together with an address, so ports without an
                                        ' address are posted without it.
                                        Port_reseau._create_children = True
                                    End If
                                    ' Each port is posted before the next one is built, so ports
                                    ' are created in the order 01, 02 and so on.
                                    Port_reseau.Post_GLPI()
                                Next
                            End If

                            ' Links this new device to the project once all of its ports are
                            ' posted.
                            Dim Project_item As GLPI_ProjectItem = New GLPI_ProjectItem
                            ' The project link uses the same itemtype as the device's ports, so
                            ' both refer to the device by one category name.
                            Project_item.itemtype = Row("categorie_glpi")
                            Project_item.items_id = Materiel.id
                            Project_item.projects_id = Projet.id
                            Project_item.Post_GLPI()

                        ' The computer branch follows the peripheral steps. Only the class
                        ' differs, and type_id goes into computertypes_id.
                        Case "computer"
                            Dim Materiel As GLPI_Computer = New GLPI_Computer
                            Materiel.entities_id = Projet.entities_id
                            Materiel.name = Row("type").ToString & " " & Format(index, "00")
                            Materiel.computertypes_id = Row("type_id")
                            Materiel.states_id = 7
                            Materiel.is_recursive = 0
                            ' This post must come before the ports, since Materiel.id is read
                            ' right after it.
                            Materiel.Post_GLPI()


                            ' With nb_d_port 0 the port loop is skipped, so no port exists to
                            ' carry an IP and the IP column has no effect for such rows.
                            If Row("nb_d_port") <> 0 Then
                                'Creation des ports réseau
                                For port As Integer = 1 To Row("nb_d_port")
                                    Dim Port_reseau = New GLPI_NetworkPort
                                    Port_reseau.entities_id = Projet.entities_id
                                    Port_reseau.is_recursive = 0
                                    Port_reseau.instantiation_type = "NetworkPortEthernet"
                                    Port_reseau.name = Format(port, "00")
                                    Port_reseau.logical_number = port
                                    Port_reseau.itemtype = Row("categorie_glpi")
                                    Port_reseau.items_id = Materiel.id
                                    ' The IP is computed per device from index, so in a row with
                                    ' nombre 4 each device's port 1 gets its own address.
                                    If Row("IP").ToString <> "" And port = 1 Then
                                        Port_reseau.NetworkName__ipaddresses = New Dictionary(Of String, String) From {
                                            {"-1", If(index = 1, Row("IP").ToString, Mid(Row("IP").ToString, 1, InStrRev(Row("IP").ToString, ".")) & Format(Int(Mid(Row("IP").ToString, InStrRev(Row("IP").ToString, ".") + 1)) + (index - 1), "000"))}
                                        }
                                        Port_reseau._create_children = True
                                    End If
                                    Port_reseau.Post_GLPI()
                                Next
                            End If

                            ' The link is posted only after the device and all of its ports, so a
                            ' port failure leaves the device created but not linked to the
                            ' project.
                            Dim Project_item As GLPI_ProjectItem = New GLPI_ProjectItem
                            Project_item.itemtype = Row("categorie_glpi")
                            Project_item.items_id = Materiel.id
                            Project_item.projects_id = Projet.id
                            Project_item.Post_GLPI()

                        ' Network equipment follows the same steps, with type_id going into
                        ' networkequipmenttypes_id.
                        Case "networkequipment"
                            Dim Materiel As GLPI_NetworkEquipment = New GLPI_NetworkEquipment
                            Materiel.entities_id = Projet.entities_id
                            Materiel.name = Row("type").ToString & " " & Format(index, "00")
                            Materiel.networkequipmenttypes_id = Row("type_id")
                            Materiel.states_id = 7
                            Materiel.is_recursive = 0
                            ' Materiel.id is only read after this call, by the ports and the
                            ' project link below.
                            Materiel.Post_GLPI()


                            If Row("nb_d_port") <> 0 Then
                                'Creation des ports réseau
                                For port As Integer = 1 To Row("nb_d_port")
                                    Dim Port_reseau = New GLPI_NetworkPort
                                    Port_reseau.entities_id = Projet.entities_id
                                    Port_reseau.is_recursive = 0
                                    Port_reseau.instantiation_type = "NetworkPortEthernet"
                                    Port_reseau.name = Format(port, "00")
                                    Port_reseau.logical_number = port
                                    Port_reseau.itemtype = Row("categorie_glpi")
                                    Port_reseau.items_id = Materiel.id

                                    ' Both sides of And are evaluated even when port is not 1,
                                    ' which is harmless here because both are plain tests.
                                    If Row("IP").ToString <> "" And port = 1 Then
                                        Port_reseau.NetworkName__ipaddresses = New Dictionary(Of String, String) From {
                                            {"-1", If(index = 1, Row("IP").ToString, Mid(Row("IP").ToString, 1, InStrRev(Row("IP").ToString, ".")) & Format(Int(Mid(Row("IP").ToString, InStrRev(Row("IP").ToString, ".") + 1)) + (index - 1), "000"))}
                                        }
                                        Port_reseau._create_children = True
                                    End If
                                    Port_reseau.Post_GLPI()
                                Next
                            End If

                            ' One project item is posted per created device, so a row with nombre
                            ' 5 adds five items to the project.
                            Dim Project_item As GLPI_ProjectItem = New GLPI_ProjectItem
                            Project_item.itemtype = Row("categorie_glpi")
                            Project_item.items_id = Materiel.id
                            Project_item.projects_id = Projet.id
                            Project_item.Post_GLPI()

                        ' PDU and phone also send a model id of 0 besides the type.
                        Case "pdu"
                            ' The PDU branch is the first whose class also takes a model field,
                            ' set to 0 below.
                            Dim Materiel As GLPI_PDU = New GLPI_PDU
                            Materiel.entities_id = Projet.entities_id
                            Materiel.name = Row("type").ToString & " " & Format(index, "00")
                            Materiel.pdutypes_id = Row("type_id")
                            Materiel.states_id = 7
                            ' Model is sent as 0, and the type comes from type_id.
                            Materiel.pdumodels_id = 0
                            Materiel.is_recursive = 0
                            ' The type comes from type_id and the model is fixed at 0, so only the
                            ' type varies between PDU rows.
                            Materiel.Post_GLPI()


                            If Row("nb_d_port") <> 0 Then
                                'Creation des ports réseau
                                For port As Integer = 1 To Row("nb_d_port")
                                    Dim Port_reseau = New GLPI_NetworkPort
                                    Port_reseau.entities_id = Projet.entities_id
                                    Port_reseau.is_recursive = 0
                                    Port_reseau.instantiation_type = "NetworkPortEthernet"
                                    Port_reseau.name = Format(port, "00")
                                    Port_reseau.logical_number = port
                                    Port_reseau.itemtype = Row("categorie_glpi")
                                    Port_reseau.items_id = Materiel.id

                                    ' Only port 1 of each PDU receives an address; further ports
                                    ' are posted without one.
                                    If Row("IP").ToString <> "" And port = 1 Then
                                        Port_reseau.NetworkName__ipaddresses = New Dictionary(Of String, String) From {
                                            {"-1", If(index = 1, Row("IP").ToString, Mid(Row("IP").ToString, 1, InStrRev(Row("IP").ToString, ".")) & Format(Int(Mid(Row("IP").ToString, InStrRev(Row("IP").ToString, ".") + 1)) + (index - 1), "000"))}
                                        }
                                        Port_reseau._create_children = True
                                    End If
                                    Port_reseau.Post_GLPI()
                                Next
                            End If

                            ' This link step is the same as in every other creating branch.
                            Dim Project_item As GLPI_ProjectItem = New GLPI_ProjectItem
                            Project_item.itemtype = Row("categorie_glpi")
                            Project_item.items_id = Materiel.id
                            Project_item.projects_id = Projet.id
                            Project_item.Post_GLPI()

                        ' The phone branch mirrors the PDU branch: type from type_id, model fixed
                        ' at 0.
                        Case "phone"
                            Dim Materiel As GLPI_Phone = New GLPI_Phone
                            Materiel.entities_id = Projet.entities_id
                            Materiel.name = Row("type").ToString & " " & Format(index, "00")
                            Materiel.phonetypes_id = Row("type_id")
                            Materiel.states_id = 7
                            Materiel.phonemodels_id = 0
                            Materiel.is_recursive = 0
                            ' The same device post followed by ports and link as above;
                            ' phonemodels_id is 0 for every phone created.
                            Materiel.Post_GLPI()


                            If Row("nb_d_port") <> 0 Then
                                'Creation des ports réseau
                                For port As Integer = 1 To Row("nb_d_port")
                                    Dim Port_reseau = New GLPI_NetworkPort
                                    Port_reseau.entities_id = Projet.entities_id
                                    Port_reseau.is_recursive = 0
                                    Port_reseau.instantiation_type = "NetworkPortEthernet"
                                    Port_reseau.name = Format(port, "00")
                                    Port_reseau.logical_number = port
                                    Port_reseau.itemtype = Row("categorie_glpi")
                                    Port_reseau.items_id = Materiel.id

                                    ' The address for phones follows the same per-index derivation
                                    ' traced in the peripheral branch.
                                    If Row("IP").ToString <> "" And port = 1 Then
                                        Port_reseau.NetworkName__ipaddresses = New Dictionary(Of String, String) From {
                                            {"-1", If(index = 1, Row("IP").ToString, Mid(Row("IP").ToString, 1, InStrRev(Row("IP").ToString, ".")) & Format(Int(Mid(Row("IP").ToString, InStrRev(Row("IP").ToString, ".") + 1)) + (index - 1), "000"))}
                                        }
                                        Port_reseau._create_children = True
                                    End If
                                    Port_reseau.Post_GLPI()
                                Next
                            End If

                            ' Each phone is linked to the project after its own ports, before the
                            ' next index starts.
                            Dim Project_item As GLPI_ProjectItem = New GLPI_ProjectItem
                            Project_item.itemtype = Row("categorie_glpi")
                            Project_item.items_id = Materiel.id
                            Project_item.projects_id = Projet.id
                            Project_item.Post_GLPI()

                        ' Enclosures and clusters take no type, so type_id is ignored for these
                        ' rows.
                        Case "enclosure"
                            ' The enclosure branch has no type field, so the type column serves
                            ' only as the name prefix.
                            Dim Materiel As GLPI_Enclosure = New GLPI_Enclosure
                            Materiel.entities_id = Projet.entities_id
                            Materiel.name = Row("type").ToString & " " & Format(index, "00")
                            Materiel.states_id = 7
                            ' Like PDU and phone, the enclosure model is sent as 0.
                            Materiel.enclosuremodels_id = 0
                            Materiel.is_recursive = 0
                            ' Ports may still be created for an enclosure when nb_d_port is set,
                            ' using the enclosure's new id.
                            Materiel.Post_GLPI()


                            If Row("nb_d_port") <> 0 Then
                                'Creation des ports réseau
                                For port As Integer = 1 To Row("nb_d_port")
                                    Dim Port_reseau = New GLPI_NetworkPort
                                    Port_reseau.entities_id = Projet.entities_id
                                    Port_reseau.is_recursive = 0
                                    Port_reseau.instantiation_type = "NetworkPortEthernet"
                                    Port_reseau.name = Format(port, "00")
                                    Port_reseau.logical_number = port
                                    Port_reseau.itemtype = Row("categorie_glpi")
                                    Port_reseau.items_id = Materiel.id

                                    ' Address handling is the same as in the other branches: port
                                    ' 1 only, derived from index.
                                    If Row("IP").ToString <> "" And port = 1 Then
                                        Port_reseau.NetworkName__ipaddresses = New Dictionary(Of String, String) From {
                                            {"-1", If(index = 1, Row("IP").ToString, Mid(Row("IP").ToString, 1, InStrRev(Row("IP").ToString, ".")) & Format(Int(Mid(Row("IP").ToString, InStrRev(Row("IP").ToString, ".") + 1)) + (index - 1), "000"))}
                                        }
                                        Port_reseau._create_children = True
                                    End If
                                    Port_reseau.Post_GLPI()
                                Next
                            End If

                            ' The enclosure is linked to the project after its ports.
                            Dim Project_item As GLPI_ProjectItem = New GLPI_ProjectItem
                            Project_item.itemtype = Row("categorie_glpi")
                            Project_item.items_id = Materiel.id
                            Project_item.projects_id = Projet.id
                            Project_item.Post_GLPI()

                        ' Only name, entity, state and recursion are sent. type_id is not used.
                        Case "cluster"
                            ' The cluster branch sends neither a type nor a model field.
                            Dim Materiel As GLPI_Cluster = New GLPI_Cluster
                            Materiel.entities_id = Projet.entities_id
                            Materiel.name = Row("type").ToString & " " & Format(index, "00")
                            Materiel.states_id = 7
                            Materiel.is_recursive = 0
                            ' The cluster is posted with entity, name, state and recursion only,
                            ' before its ports read its id.
                            Materiel.Post_GLPI()

                            ' A cluster row with nb_d_port set still gets Ethernet ports tied to
                            ' the cluster by itemtype "cluster".
                            If Row("nb_d_port") <> 0 Then
                                'Creation des ports réseau
                                For port As Integer = 1 To Row("nb_d_port")
                                    Dim Port_reseau = New GLPI_NetworkPort
                                    Port_reseau.entities_id = Projet.entities_id
                                    Port_reseau.is_recursive = 0
                                    Port_reseau.instantiation_type = "NetworkPortEthernet"
                                    Port_reseau.name = Format(port, "00")
                                    Port_reseau.logical_number = port
                                    Port_reseau.itemtype = Row("categorie_glpi")
                                    Port_reseau.items_id = Materiel.id

                                    If Row("IP").ToString <> "" And port = 1 Then
                                        Port_reseau.NetworkName__ipaddresses = New Dictionary(Of String, String) From {
                                            {"-1", If(index = 1, Row("IP").ToString, Mid(Row("IP").ToString, 1, InStrRev(Row("IP").ToString, ".")) & Format(Int(Mid(Row("IP").ToString, InStrRev(Row("IP").ToString, ".") + 1)) + (index - 1), "000"))}
                                        }
                                        Port_reseau._create_children = True
                                    End If
                                    ' Ports are posted one by one, and the address derivation
                                    ' matches the other branches.
                                    Port_reseau.Post_GLPI()
                                Next
                            End If

                            Dim Project_item As GLPI_ProjectItem = New GLPI_ProjectItem
                            Project_item.itemtype = Row("categorie_glpi")
                            Project_item.items_id = Materiel.id
                            Project_item.projects_id = Projet.id
                            ' This is the last post for a cluster device; after it the index loop
                            ' moves on, then the next row starts.
                            Project_item.Post_GLPI()
                    End Select
                Next
            End If
        Next
    End Sub

#End Region
End Class

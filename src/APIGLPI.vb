''' <summary>
''' Describes a door as a set of optional input, output and reader points, and counts how many of
''' them are in use. Each flag on CA_Porte is paired with a Guid, and the whole door has a
''' CA_Porte_Config value that defaults to Sans. My_Node copies a WinForms TreeView into plain
''' objects recursively, and to_treenodes rebuilds TreeNode arrays from them. CA_Porte_Infos holds
''' project and solution identifiers, a centralised-usage flag, and a CA_convention_nommage with one
''' naming string per point type plus a global prefix.
''' </summary>
Public Class CA_Porte
    Property id As Guid
    Property nom As String
    Property prefixe As String
    Property description As String = ""
    Property [do] As Boolean = True
    Property do_config As Guid
    Property bp As Boolean = True
    Property bp_config As Guid
    Property bbg_info As Boolean = False
    Property bbg_info_config As Guid
    Property vr As Boolean = True
    Property vr_config As Guid
    Property avs As Boolean = False
    Property avs_config As Guid
    Property lb_in As Boolean = True
    Property lb_in_config As Guid
    Property lb_out As Boolean = False
    Property lb_out_config As Guid
    Property config As CA.CA_Porte_Config = CA.CA_Porte_Config.Sans

    ''' <summary>
    ''' Counts the enabled inputs, so the result ranges from 0 to 3.
    ''' </summary>
    Public Function Nb_Entree() As Integer
        Dim count As Integer = 0
        If [do] = True Then
            count += 1
        End If
        If bp = True Then
            count += 1
        End If
        If bbg_info = True Then
            count += 1
        End If
        Return count
    End Function

    ''' <summary>
    ''' With an empty string, or Nothing (which VB's = treats as ""), this returns the plain enabled
    ''' count. Otherwise each "/"-separated token that names an enabled input counts once, and only
    ''' the listed case spellings match. Each enabled input left unnamed then adds 1 if any token is
    ''' empty. Example: with do and bp on, "do/" gives 1 for do plus 1 for bp because of the empty
    ''' token, so 2; "bp" alone gives 1.
    ''' </summary>
    Public Function Nb_Entree(utilisation_entree_pap As String) As Integer
        Dim sub_total As Integer = 0
        Dim count As Integer = 0
        If [do] = True Then
            count += 1
        End If
        If bp = True Then
            count += 1
        End If
        If bbg_info = True Then
            count += 1
        End If
        If utilisation_entree_pap = "" Then
            sub_total = count
        Else
            Dim array_utl_entree_pap As String() = utilisation_entree_pap.Split("/"c)
            ' These flags stop a repeated token such as "do/do" from counting the same input
            ' twice, and they mark which inputs the fallback below may still add.
            Dim already_do, already_bp, already_bbg_info As Boolean
            For i As Integer = 1 To array_utl_entree_pap.Count()
                Select Case array_utl_entree_pap(i - 1)
                    Case "do", "DO"
                        If [do] = True And Not already_do Then
                            sub_total += 1
                            already_do = True
                        End If
                    Case "bp", "BP"
                        If bp = True And Not already_bp Then
                            sub_total += 1
                            already_bp = True
                        End If
                    Case "bbg_info", "BBG_Info", "BBG_INFO"
                        If bbg_info = True And Not already_bbg_info Then
                            sub_total += 1
                            already_bbg_info = True
                        End If
                End Select
            Next
            If [do] = True And Not already_do Then
                ' An empty token, from a leading, trailing or doubled slash, lets each enabled but
                ' unnamed input count. The number of empty tokens does not change the result.
                If Array.IndexOf(utilisation_entree_pap.Split("/"c), "") <> -1 Then
                    sub_total += 1
                End If
            End If
            If bp = True And Not already_bp Then
                If Array.IndexOf(utilisation_entree_pap.Split("/"c), "") <> -1 Then
                    sub_total += 1
                End If
            End If
            If bbg_info = True And Not already_bbg_info Then
                If Array.IndexOf(utilisation_entree_pap.Split("/"c), "") <> -1 Then
                    sub_total += 1
                End If
            End If
        End If
        Return sub_total
    End Function

    ''' <summary>
    ''' Counts the enabled outputs, vr and avs, from 0 to 2.
    ''' </summary>
    Public Function Nb_Sortie() As Integer
        Dim count As Integer = 0

        If vr = True Then
            count += 1
        End If
        If avs = True Then
            count += 1
        End If
        Return count
    End Function

    ''' <summary>
    ''' Uses the same rules as the Nb_Entree overload, applied to vr and avs. Example: with both
    ''' enabled, "VR" gives 1 and "VR/" gives 2.
    ''' </summary>
    Public Function Nb_Sortie(utilisation_sortie_pap As String) As Integer
        Dim sub_total As Integer = 0
        Dim count As Integer = 0
        If vr = True Then
            count += 1
        End If
        If avs = True Then
            count += 1
        End If
        If utilisation_sortie_pap = "" Then
            sub_total = count
        Else
            Dim array_utl_sortie_pap As String() = utilisation_sortie_pap.Split("/"c)
            Dim already_vr, already_avs As Boolean
            For i As Integer = 1 To array_utl_sortie_pap.Count()
                Select Case array_utl_sortie_pap(i - 1)
                    Case "vr", "VR"
                        If vr = True And Not already_vr Then
                            sub_total += 1
                            already_vr = True
                        End If
                    Case "avs", "AVS"
                        If avs = True And Not already_avs Then
                            sub_total += 1
                            already_avs = True
                        End If
                End Select
            Next
            If vr = True And Not already_vr Then
                If Array.IndexOf(utilisation_sortie_pap.Split("/"c), "") <> -1 Then
                    sub_total += 1
                End If
            End If
            If avs = True And Not already_avs Then
                If Array.IndexOf(utilisation_sortie_pap.Split("/"c), "") <> -1 Then
                    sub_total += 1
                End If
            End If
        End If

        Return sub_total
    End Function

    ''' <summary>
    ''' Counts the enabled readers, lb_in and lb_out, from 0 to 2.
    ''' </summary>
    Public Function Nb_Lecteur() As Integer
        Dim count As Integer = 0

        If lb_in = True Then
            count += 1
        End If
        If lb_out = True Then
            count += 1
        End If

        Return count
    End Function

    Public Sub New()
        ' Every new instance gets a fresh id, so two doors built with New never share one.
        id = Guid.NewGuid()
    End Sub
End Class
''' <summary>
''' Holds the node's own fields plus its child list, so a whole tree can be stored and rebuilt
''' without live TreeNode objects.
''' </summary>
Public Class My_Node
    Public name As String
    Public text As String
    Public tag As String
    Public tooltiptext As String
    Public node_font As Font
    Public node_forecolor As Color
    Public nodes As List(Of My_Node) = New List(Of My_Node)
    ''' <summary>
    ''' Walks a TreeNodeCollection depth-first, copying each node's fields and recursing into its
    ''' children. Tag is passed through CStr, so it is kept as a string.
    ''' </summary>
    Private Function add_mynodes(ByVal nodes As TreeNodeCollection) As List(Of My_Node)
        Dim output As List(Of My_Node) = New List(Of My_Node)
        For Each n As TreeNode In nodes
            Dim t As My_Node = New My_Node()
            t.name = n.Name
            t.text = n.Text
            t.tag = CStr(n.Tag)
            t.tooltiptext = n.ToolTipText
            t.node_font = n.NodeFont
            t.node_forecolor = n.ForeColor
            t.nodes = add_mynodes(n.Nodes)
            output.Add(t)
        Next
        Return output
    End Function
    ''' <summary>
    ''' Builds fresh TreeNode objects from the stored children only. The My_Node on which this is
    ''' called, such as the "root" one, is not turned into a node.
    ''' </summary>
    Public Function to_treenodes() As TreeNode()
        Return add_nodes(Me.nodes).ToArray()
    End Function
    Private Function add_nodes(ByVal list_mynodes As List(Of My_Node)) As List(Of TreeNode)
        Dim list_nodes As List(Of TreeNode) = New List(Of TreeNode)
        For Each mnode As My_Node In list_mynodes
            Dim n As TreeNode = New TreeNode(mnode.text)
            n.Name = mnode.name
            n.Tag = mnode.tag
            n.ToolTipText = mnode.tooltiptext
            n.NodeFont = mnode.node_font
            n.ForeColor = mnode.node_forecolor
            ' Children are rebuilt before the parent is added, which keeps the original order and
            ' depth.
            n.Nodes.AddRange(add_nodes(mnode.nodes).ToArray)
            list_nodes.Add(n)
        Next
        Return list_nodes
    End Function
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Acts as a synthetic root named "root", and the TreeView's top-level nodes become its
    ''' children through the same field copy as add_mynodes.
    ''' </summary>
    Public Sub New(ByVal tv As TreeView)
        Me.name = "root"
        For Each n As TreeNode In tv.Nodes
            Dim t As My_Node = New My_Node()
            t.name = n.Name
            t.text = n.Text
            t.tag = CStr(n.Tag)
            t.tooltiptext = n.ToolTipText
            t.node_font = n.NodeFont
            t.node_forecolor = n.ForeColor
            t.nodes = add_mynodes(n.Nodes)
            Me.nodes.Add(t)
        Next
    End Sub
End Class
Public Class CA_Porte_Infos
    Property id_glpi_projet As Integer
    Property id_solution As Integer
    Property utl_pap_centralisees As Boolean
    Property convention_nommage As CA_convention_nommage
End Class
Public Class CA_convention_nommage
    Property porte As String
    Property global_prefixe As String
    Property [do] As String
    Property bp As String
    Property bbg As String
    Property vr As String
    Property avs As String
    Property lb_in As String
    Property lb_out As String
End Class

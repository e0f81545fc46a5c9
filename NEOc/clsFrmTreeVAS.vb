''' <summary>
''' Maintains the tree view of the VAS configuration: a fixed skeleton of category nodes built once
''' in the constructor, whose children are added, renamed, rekeyed and removed by key through the
''' public methods. Each node carries its key in Name, its type in Tag and its icon in ImageKey, and
''' most lookups go through TreeNodeCollection.Find on Name. Selections from clicks, from the
''' AfterSelect event or from the pSelect methods are forwarded to clsNEOcGUI.raiseTreeItemSelected
''' with the PAVA view. The key of the last clicked or programmatically selected node is remembered
''' so that a clear-and-rebuild through pAddNode can restore that selection.
''' </summary>
Public Class clsFrmTreeVAS
    ' Node types
    Public Const cVAS_SOURCE_EMIC = 1
    Public Const cVAS_SOURCE_MSG = 2
    Public Const cVAS_SOURCE_MIC = 3
    Public Const cVAS_MATRIX_ITEM = 4
    Public Const cVAS_ZONE = 5
    Public Const cVAS_EVENT = 6

    Private gVASimageList = New ImageList

    ''' <summary>
    ''' Handles to the skeleton nodes, kept so the add, clear and select methods reach each category
    ''' directly; the clear methods only empty their children, so these references stay valid for
    ''' the life of the form.
    ''' </summary>
    Private gVAS_Root As TreeNode
    Private gVAS_Sources As TreeNode
    Private gVAS_Sources_EMic As TreeNode
    Private gVAS_Sources_Msg As TreeNode
    Private gVAS_Sources_Mic As TreeNode
    Private gVAS_Matrix As TreeNode
    Private gVAS_Zones As TreeNode
    Private gVAS_Events As TreeNode

    ' Nodo seleccionado anteriormente.
    ' Se usa para preservar el estado de selección
    ' luego de un ReDraw
    Private _lastSelectedKey As String = String.Empty

    Public Sub New()

        InitializeComponent()
        AddHandler Me.tvVAS.DrawNode, AddressOf tvSystem_DrawNode
        tvVAS.Scrollable = True

        tvVAS.ImageList = gVASimageList
        tvVAS.ItemHeight = 25
        tvVAS.Font = New System.Drawing.Font(clsNEOcGUI.defaultFontFamily, 9)

        tvVAS.ImageList.ImageSize = New Size(New Point(22, 22))

        ' For every skeleton node the Text is localized while ImageKey, Tag and Name share one
        ' fixed string, which is what listeners receive as type and key when a category is
        ' selected.
        gVAS_Root = New TreeNode
        gVAS_Root.Text = My.Resources.StringResources.VAS
        gVAS_Root.ImageKey = "VASroot"
        gVAS_Root.Tag = "VASroot"
        gVAS_Root.Name = "VASroot"
        tvVAS.Nodes.Add(gVAS_Root)


        gVAS_Sources = New TreeNode
        gVAS_Sources.Text = My.Resources.StringResources.Fuentes
        gVAS_Sources.ImageKey = "VASsources"
        gVAS_Sources.Tag = "VASsources"
        gVAS_Sources.Name = "VASsources"
        gVAS_Root.Nodes.Add(gVAS_Sources)

        gVAS_Sources_EMic = New TreeNode
        gVAS_Sources_EMic.Text = My.Resources.StringResources.MicrofonosE
        gVAS_Sources_EMic.ImageKey = "VASemics"
        gVAS_Sources_EMic.Tag = "VASemics"
        gVAS_Sources_EMic.Name = "VASemics"
        gVAS_Sources.Nodes.Add(gVAS_Sources_EMic)

        gVAS_Sources_Msg = New TreeNode
        gVAS_Sources_Msg.Text = My.Resources.StringResources.Mensajes
        gVAS_Sources_Msg.ImageKey = "VASmessages"
        gVAS_Sources_Msg.Tag = "VASmessages"
        gVAS_Sources_Msg.Name = "VASmessages"
        gVAS_Sources.Nodes.Add(gVAS_Sources_Msg)

        gVAS_Sources_Mic = New TreeNode
        gVAS_Sources_Mic.Text = My.Resources.StringResources.MicrofonosPA
        gVAS_Sources_Mic.ImageKey = "VASmics"
        gVAS_Sources_Mic.Tag = "VASmics"
        gVAS_Sources_Mic.Name = "VASmics"
        gVAS_Sources.Nodes.Add(gVAS_Sources_Mic)

        gVAS_Matrix = New TreeNode
        gVAS_Matrix.Text = My.Resources.StringResources.Matriz
        gVAS_Matrix.ImageKey = "VASrouting"
        gVAS_Matrix.Tag = "VASrouting"
        gVAS_Matrix.Name = "VASrouting"
        gVAS_Root.Nodes.Add(gVAS_Matrix)

        gVAS_Zones = New TreeNode
        gVAS_Zones.Text = My.Resources.StringResources.Zonas
        gVAS_Zones.ImageKey = "VASzones"
        gVAS_Zones.Tag = "VASzones"
        gVAS_Zones.Name = "VASzones"
        gVAS_Root.Nodes.Add(gVAS_Zones)

        gVAS_Events = New TreeNode
        gVAS_Events.Text = My.Resources.StringResources.Eventos
        gVAS_Events.ImageKey = "VASevents"
        gVAS_Events.Tag = "VASevents"
        gVAS_Events.Name = "VASevents"
        gVAS_Root.Nodes.Add(gVAS_Events)

        tvVAS.ExpandAll()
    End Sub

    Private Sub tvVAS_AfterCollapse(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles tvVAS.AfterCollapse
        ' Only the root has no parent: collapsing it collapses every category too, then the root
        ' is reopened, so the root never stays closed.
        If e.Node.Parent Is Nothing Then
            tvVAS.CollapseAll()
            gVAS_Root.Expand()
        End If
    End Sub

    Private Sub tvVAS_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles tvVAS.AfterSelect
        ' Fires on any selection change, including keyboard moves and the SelectedNode assignments
        ' in pAddNode and pSelectNode; unlike the left-click path it does not update
        ' _lastSelectedKey.
        clsNEOcGUI.raiseTreeItemSelected(tvVAS.SelectedNode.Tag, tvVAS.SelectedNode.Name, clsFrmMain.MainFormView.PAVA)
    End Sub

    Private Sub tvVAS_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvVAS.NodeMouseClick
        Dim clickPoint As New Point(e.X, e.Y)
        Dim selectedNode As TreeNode = tvVAS.GetNodeAt(clickPoint)

        If selectedNode IsNot Nothing Then
            ' Right clicks are recognised, but the Select Case has no branches, so they change
            ' neither the selection nor _lastSelectedKey.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' Do nothing
                Select Case selectedNode.ImageKey
                Case Else
                End Select
            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                ' Activar
                tvVAS.SelectedNode = selectedNode
                _lastSelectedKey = selectedNode.Name
                ' Raising here as well as in AfterSelect means a click on a node that is already
                ' selected still notifies listeners, since AfterSelect only fires when the
                ' selection changes.
                clsNEOcGUI.raiseTreeItemSelected(selectedNode.Tag, selectedNode.Name, clsFrmMain.MainFormView.PAVA)
            End If
        End If
    End Sub

    ' Busca la existencia de un nodo por su key y, si
    ' no lo esta, lo crea; si ya existe, le cambia el nombre (si fuera necesario)
    Private Sub pAddNode(name As String, key As String, type As String, imageKey As String, parent As TreeNode)

        Dim searchTemp() As TreeNode

        ' The search covers the whole tree, not just parent, so a key must be unique across all
        ' branches: if any node anywhere already has it, nothing is added under parent.
        searchTemp = Me.tvVAS.Nodes.Find(key, True)

        ' Si el nodo es nuevo
        If searchTemp.Length = 0 Then
            Dim nodeTemp As TreeNode

            ' Add(key, text, imageKey) already sets Name to key; the explicit assignment below
            ' repeats it.
            nodeTemp = parent.Nodes.Add(key, name, imageKey)

            nodeTemp.Tag = type
            nodeTemp.Name = key

            ' Si coincide con el nodo seleccionado anteriormente
            If _lastSelectedKey = key Then
                ' forzar la seleccion
                Me.tvVAS.SelectedNode = nodeTemp
            End If
        Else
            ' Si ya existe revisar si hay que actualizar el nombre
            For Each n As TreeNode In searchTemp
                ' Only existing nodes of the same type are renamed; a node of another type with
                ' this key is left as it is, and it is never moved to the new parent.
                If n.Tag = type Then
                    If n.Text <> name Then
                        n.Text = name
                    End If
                End If
            Next
        End If
    End Sub

    ' Borrar la totalidad del arbol
    Public Sub pClearTreeVAS()
        ' The root and category nodes survive and _lastSelectedKey is kept, so re-adding the same
        ' keys restores the previous selection.
        gVAS_Sources_EMic.Nodes.Clear()
        gVAS_Sources_Msg.Nodes.Clear()
        gVAS_Sources_Mic.Nodes.Clear()
        gVAS_Matrix.Nodes.Clear()
        gVAS_Zones.Nodes.Clear()
        gVAS_Events.Nodes.Clear()
    End Sub

    ' Cambiar el nombre del nodo indicado por su key
    Public Sub pRenameItem(newName As String, key As String)
        Dim searchTemp() As TreeNode

        ' Renames every node with this key anywhere in the tree, whatever its Tag, unlike the type
        ' check in pAddNode.
        searchTemp = Me.tvVAS.Nodes.Find(key, True)

        For i As Integer = 0 To searchTemp.Length - 1
            searchTemp(i).Text = newName
        Next
    End Sub

    ' Borrar el nodo indicado por su key
    Public Sub pRemoveItem(ByVal key As String)
        Dim searchTemp() As TreeNode

        ' Every match is removed, at any depth and of any type.
        searchTemp = Me.tvVAS.Nodes.Find(key, True)

        For i As Integer = 0 To searchTemp.Length - 1
            searchTemp(i).Remove()
        Next

        ' Si el nodo borrado era el seleccionado anteriormente,
        ' consumirlo para que no pueda ser elegido nuevamente
        If _lastSelectedKey = key Then
            _lastSelectedKey = String.Empty
        End If
    End Sub

    ' Cambiar la key del nodo, debido a cambios en ID's de la DB
    Public Sub pChangeKey(key As String, newKey As String)
        Dim searchTemp() As TreeNode

        ' Only Name changes; Text, Tag and position stay as they were.
        searchTemp = Me.tvVAS.Nodes.Find(key, True)

        For i As Integer = 0 To searchTemp.Length - 1
            searchTemp(i).Name = newKey
        Next
    End Sub

    Public Sub pSelectZonesVA()
        ' Errors from pSelectNode, including any thrown by listeners of the raised selection, are
        ' swallowed so the caller continues.
        On Error Resume Next

        pSelectNode(gVAS_Zones)

    End Sub

    Public Sub pSelectEventsVA()
        On Error Resume Next
        pSelectNode(gVAS_Events)

    End Sub

    Public Sub pSelectMicsVA()
        On Error Resume Next

        ' Selects the EMic category node, not the gVAS_Sources_Mic node.
        pSelectNode(gVAS_Sources_EMic)

    End Sub

    Public Sub pSelectMsgVA()
        On Error Resume Next

        pSelectNode(gVAS_Sources_Msg)

    End Sub

    ' Seleccionar y hacer visible el nodo indicado
    Public Sub pSelectNode(ByVal n As TreeNode)
        On Error Resume Next

        tvVAS.SelectedNode = n
        ' Recording the key here lets a later pAddNode rebuild reselect this node.
        _lastSelectedKey = n.Name

        clsNEOcGUI.raiseTreeItemSelected(n.Tag, n.Name, clsFrmMain.MainFormView.PAVA)
    End Sub

#Region "Sources"
    ''' <summary>
    ''' Returns a Collection of the keys of the direct children of the EMic category, each stored
    ''' with itself as its Collection key; it is empty when that category has no children.
    ''' </summary>
    Function fcVaMicKeysInView() As Collection
        Dim mKeys As Collection

        mKeys = New Collection

        For Each n As TreeNode In gVAS_Sources_EMic.Nodes
            mKeys.Add(n.Name, n.Name)
        Next

        Return mKeys
    End Function

#Region "EMics"
    Public Sub pClearEMicSources()
        gVAS_Sources_EMic.Nodes.Clear()
    End Sub

    Public Sub pAddEMicSource(name As String, key As String, type As String)
        pAddNode(name, key, type, "VASemic", gVAS_Sources_EMic)
    End Sub

    ''' <summary>
    ''' FP and RCP sources go under the same EMic category as EMic sources and differ only in their
    ''' icon.
    ''' </summary>
    Public Sub pAddFPSource(name As String, key As String, type As String)
        pAddNode(name, key, type, "VASfp", gVAS_Sources_EMic)
    End Sub

    Public Sub pAddRCPSource(name As String, key As String, type As String)
        pAddNode(name, key, type, "VASrcp", gVAS_Sources_EMic)
    End Sub


    Public Sub pRemoveEMicSource(key As String)
        ' RemoveByKey looks only at direct children of the EMic category; unlike pRemoveItem it
        ' leaves _lastSelectedKey, so re-adding the key reselects the node.
        gVAS_Sources_EMic.Nodes.RemoveByKey(key)
    End Sub

    Public Sub pRemoveRCPSource(key As String)
        gVAS_Sources_EMic.Nodes.RemoveByKey(key)
    End Sub

    Public Sub pRemoveFPSource(key As String)
        gVAS_Sources_EMic.Nodes.RemoveByKey(key)
    End Sub
#End Region

#Region "Messages"
    Public Sub pClearMsgSources()
        gVAS_Sources_Msg.Nodes.Clear()
    End Sub

    Public Sub pAddMsgSource(name As String, key As String, type As String)
        pAddNode(name, key, type, "VASmessage", gVAS_Sources_Msg)
    End Sub

    Public Sub pRemoveMsgSource(key As String)
        gVAS_Sources_Msg.Nodes.RemoveByKey(key)
    End Sub
#End Region

#Region "Microphones"
    Public Sub pClearMicSources()
        gVAS_Sources_Mic.Nodes.Clear()
    End Sub

    Public Sub pAddMicSource(name As String, key As String, type As String)
        pAddNode(name, key, type, "VASmic", gVAS_Sources_Mic)
    End Sub


    Public Sub pRemoveMicSource(key As String)
        gVAS_Sources_Mic.Nodes.RemoveByKey(key)
    End Sub

#End Region 'Microphones
#End Region

#Region "Zones"

    Public Sub pClearZones()
        gVAS_Zones.Nodes.Clear()
    End Sub

    Public Sub pClearZoneChannels(zoneKey As String)
        Dim searchTemp() As TreeNode

        ' Zone nodes are stored with the "zn" prefix and channel nodes with "ch", so callers pass
        ' bare IDs and every zone method adds the prefix itself.
        zoneKey = "zn" & zoneKey

        ' Searches only the direct children of Zones, which is where zone nodes live.
        searchTemp = Me.gVAS_Zones.Nodes.Find(zoneKey, False)

        For i As Integer = 0 To searchTemp.Length - 1
            searchTemp(i).Nodes.Clear()
        Next

    End Sub

    Public Sub pAddZone(name As String, key As String)
        ' For example, pAddZone("Hall", "7") looks for "zn7" and, if no node in the tree has that
        ' key, adds it under Zones with Tag and icon "VASzone".
        key = "zn" & key

        pAddNode(name, key, "VASzone", "VASzone", gVAS_Zones)
    End Sub

    'devuelve la cantidad de zonas existentes en el arbol
    Public Function fiGetNumZones() As Integer

        ' Counts only the direct children of Zones.
        fiGetNumZones = gVAS_Zones.Nodes.Count

    End Function

    Public Sub pAddChannelToZone(name As String, key As String, type As String, zoneKey As String)
        Dim searchTemp() As TreeNode
        Dim zoneTemp() As TreeNode

        key = "ch" & key
        zoneKey = "zn" & zoneKey

        ' Borrar la key de todas las zonas..
        searchTemp = Me.gVAS_Zones.Nodes.Find(key, True)

        For i As Integer = 0 To searchTemp.Length - 1
            searchTemp(i).Remove()
        Next

        ' If no zone matches, the channel has already been removed and is not re-added anywhere.
        zoneTemp = Me.gVAS_Zones.Nodes.Find(zoneKey, False)

        For i As Integer = 0 To zoneTemp.Length - 1
            ' For example, name "Out 3", key "3", zoneKey "2" removes any "ch3" under any zone and
            ' then adds "ch3" under "zn2" with the "chOut" icon.
            pAddNode(name, key, type, "chOut", zoneTemp(i))
        Next

    End Sub

    Public Sub pRemoveChannelFromZone(key As String, zoneKey As String)
        Dim searchTemp() As TreeNode

        key = "ch" & key
        zoneKey = "zn" & zoneKey

        searchTemp = Me.gVAS_Zones.Nodes.Find(zoneKey, False)

        For i As Integer = 0 To searchTemp.Length - 1
            ' Removes the channel only from the named zone; pRemoveChannel below removes it from
            ' all zones.
            searchTemp(i).Nodes.RemoveByKey(key)
        Next
    End Sub

    Public Sub pRemoveZone(key As String)
        key = "zn" & key
        ' Removing a zone also removes the channel nodes under it.
        gVAS_Zones.Nodes.RemoveByKey(key)
    End Sub

    Public Sub pRemoveChannel(key As String)
        Dim searchTemp() As TreeNode

        key = "ch" & key
        searchTemp = Me.gVAS_Zones.Nodes.Find(key, True)

        For i As Integer = 0 To searchTemp.Length - 1
            searchTemp(i).Remove()
        Next
    End Sub
#End Region

#Region "Events"
    Public Sub pClearEvents()
        gVAS_Events.Nodes.Clear()
    End Sub

    Public Sub pAddEvent(name As String, key As String, type As String)
        ' Events use their key without a prefix, so it must not match any other key in the tree or
        ' pAddNode will not add it.
        pAddNode(name, key, type, "VASevent", gVAS_Events)
    End Sub

    Public Sub pRemoveEvent(key As String)
        gVAS_Events.Nodes.RemoveByKey(key)
    End Sub
#End Region

End Class

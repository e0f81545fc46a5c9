' Builds and maintains a fixed-shape tree of public address items. The constructor creates a root
' with sources (microphone, message, audio), matrix, zones and events branches, and keeps each
' branch in a field. Outside code then fills the branches through the add, remove and clear calls.
' Every add goes through pAddNode, which searches the whole tree by Name key: it either creates
' the node under the given parent or renames existing nodes that have the same Tag. Zone and
' channel keys get "zn" and "ch" prefixes here, so callers pass raw keys. Selection is reported
' through clsNEOcGUI.raiseTreeItemSelected with the node's Tag and Name.
Imports NEOc.My.Resources
Imports System.Windows.Forms
Public Class clsFrmTreePAS

    Public Const cPAS_SOURCE_MIC = 1
    Public Const cPAS_SOURCE_MSG = 2
    Public Const cPAS_SOURCE_AUDIO = 3

    Public Const cPAS_MATRIX_ITEM As Integer = 4
    Public Const cPAS_ZONE As Integer = 5
    Public Const cPAS_EVENT As Integer = 6
    ''' <summary>
    ''' The tree's image list, reached through tvPAS.ImageList; each node's ImageKey string, such as
    ''' "PASzones", is looked up in it.
    ''' </summary>
    Dim PASimageList As Object = New ImageList
    Dim gPAS_Root, gPAS_Sources, gPAS_Sources_Mic, gPAS_Sources_Msg As TreeNode, gPAS_Matrix, gPAS_Zones As TreeNode, gPAS_Events As TreeNode
    Dim gPAS_Sources_Audio As TreeNode
    ''' <summary>
    ''' Name of the node last chosen by a left click or pSelectNode. pAddNode reselects a node
    ''' created with this key, so the selection survives a clear and refill; pRemoveItem resets it.
    ''' </summary>
    Dim _lastSelectedKey As String = String.Empty

    Public Sub New()
        InitializeComponent()

        AddHandler tvPAS.DrawNode, AddressOf tvSystem_DrawNode
        tvPAS.Scrollable = True
        tvPAS.ImageList = PASimageList
        tvPAS.ItemHeight = 25
        tvPAS.Font = New Font(clsNEOcGUI.defaultFontFamily, 9)
        ' The size is set through tvPAS.ImageList, so the ImageList must be assigned first;
        ' 22-pixel icons fit inside the 25-pixel rows.
        tvPAS.ImageList.ImageSize = New Size(New Point(22, 22))
        ' Each fixed node uses one string for ImageKey, Tag and Name: Name lets Nodes.Find locate
        ' it, and Tag is the type reported on selection.
        gPAS_Root = New System.Windows.Forms.TreeNode()
        gPAS_Root.Text = StringResources.PAS
        gPAS_Root.ImageKey = "PASroot"
        gPAS_Root.Tag = "PASroot"
        gPAS_Root.Name = "PASroot"
        Me.tvPAS.Nodes.Add(gPAS_Root)

        gPAS_Sources = New System.Windows.Forms.TreeNode
        gPAS_Sources.Text = StringResources.Fuentes
        gPAS_Sources.ImageKey = "PASsources"
        gPAS_Sources.Tag = "PASsources"
        gPAS_Sources.Name = "PASsources"
        gPAS_Root.Nodes.Add(gPAS_Sources)

        gPAS_Sources_Mic = New System.Windows.Forms.TreeNode
        gPAS_Sources_Mic.Text = StringResources.MicrofonosPA
        gPAS_Sources_Mic.ImageKey = "PASsourcemic"
        gPAS_Sources_Mic.Tag = "PASsourcemic"
        gPAS_Sources_Mic.Name = "PASsourcemic"
        gPAS_Sources.Nodes.Add(gPAS_Sources_Mic)

        gPAS_Sources_Msg = New System.Windows.Forms.TreeNode
        gPAS_Sources_Msg.Text = StringResources.Mensajes
        gPAS_Sources_Msg.ImageKey = "PASsourcemsg"
        gPAS_Sources_Msg.Tag = "PASsourcemsg"
        gPAS_Sources_Msg.Name = "PASsourcemsg"
        gPAS_Sources.Nodes.Add(gPAS_Sources_Msg)

        gPAS_Sources_Audio = New System.Windows.Forms.TreeNode
        gPAS_Sources_Audio.Text = StringResources.FuentesAudio
        gPAS_Sources_Audio.ImageKey = "PASsourceaudio"
        gPAS_Sources_Audio.Tag = "PASsourceaudio"
        gPAS_Sources_Audio.Name = "PASsourceaudio"
        gPAS_Sources.Nodes.Add(gPAS_Sources_Audio)

        gPAS_Matrix = New System.Windows.Forms.TreeNode
        gPAS_Matrix.Text = StringResources.Matriz
        gPAS_Matrix.ImageKey = "PASrouting"
        gPAS_Matrix.Tag = "PASrouting"
        gPAS_Matrix.Name = "PASrouting"
        gPAS_Root.Nodes.Add(gPAS_Matrix)

        gPAS_Zones = New System.Windows.Forms.TreeNode
        gPAS_Zones.Text = StringResources.Zonas
        gPAS_Zones.ImageKey = "PASzones"
        gPAS_Zones.Tag = "PASzones"
        gPAS_Zones.Name = "PASzones"
        gPAS_Root.Nodes.Add(gPAS_Zones)

        gPAS_Events = New System.Windows.Forms.TreeNode
        gPAS_Events.Text = StringResources.Eventos
        gPAS_Events.ImageKey = "PASevents"
        gPAS_Events.Tag = "PASevents"
        gPAS_Events.Name = "PASevents"
        gPAS_Root.Nodes.Add(gPAS_Events)

        tvPAS.ExpandAll()

    End Sub

    ''' <summary>
    ''' Collapsing the root (the only node with no parent) collapses everything, then reopens just
    ''' the root, so its branches show again but folded.
    ''' </summary>
    Private Sub tvPAS_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvPAS.AfterCollapse
        If e.Node.Parent Is Nothing Then
            tvPAS.CollapseAll()
            gPAS_Root.Expand()
        End If
    End Sub

    ''' <summary>
    ''' This also fires when pAddNode or pSelectNode set SelectedNode to a different node, so one
    ''' item may be reported more than once.
    ''' </summary>
    Private Sub tvPAS_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvPAS.AfterSelect
        clsNEOcGUI.raiseTreeItemSelected(CStr(tvPAS.SelectedNode.Tag), tvPAS.SelectedNode.Name, clsFrmMain.MainFormView.PAVA)
    End Sub

    ''' <summary>
    ''' e.X and e.Y are client coordinates, which is what GetNodeAt expects.
    ''' </summary>
    Private Sub tvPAS_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvPAS.NodeMouseClick
        Dim scrPoint As New Point(e.X, e.Y)
        Dim treeNode As System.Windows.Forms.TreeNode
        treeNode = tvPAS.GetNodeAt(scrPoint)
        If Not treeNode Is Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim imgKey As String = treeNode.ImageKey
            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                ' The event is raised explicitly because AfterSelect does not fire when the
                ' clicked node is already selected.
                tvPAS.SelectedNode = treeNode
                _lastSelectedKey = treeNode.Name
                clsNEOcGUI.raiseTreeItemSelected(CStr(treeNode.Tag), treeNode.Name, clsFrmMain.MainFormView.PAVA)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a node or renames an existing one, keyed by Name, and reselects it if its key
    ''' matches the last selection.
    ''' </summary>
    Private Sub pAddNode(ByVal name As String, ByVal key As String, ByVal type As String, ByVal imageKey As String, ByVal parent As TreeNode)
        ' The search covers the whole tree, not just parent, so a key already present anywhere
        ' stops a new node from being added; the existing node is never moved.
        Dim nodes() As TreeNode = tvPAS.Nodes.Find(key, True)
        If nodes.Length = 0 Then
            Dim newNode As TreeNode = parent.Nodes.Add(key, name, imageKey)
            newNode.Tag = type
            newNode.Name = key
            If _lastSelectedKey = key Then
                tvPAS.SelectedNode = newNode
            End If
        Else
            For Each n As TreeNode In nodes
                ' Only nodes whose Tag equals type are renamed; if the key exists with another
                ' Tag, nothing is added or changed.
                If n.Tag = type Then
                    If n.Text <> name Then n.Text = name
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Empties the six branches but keeps the fixed nodes themselves, so the add methods can refill
    ''' them.
    ''' </summary>
    Sub pClearTreePAS()
        gPAS_Sources_Mic.Nodes.Clear()
        gPAS_Sources_Msg.Nodes.Clear()
        gPAS_Sources_Audio.Nodes.Clear()
        gPAS_Matrix.Nodes.Clear()
        gPAS_Zones.Nodes.Clear()
        gPAS_Events.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Returns the prefixed keys, e.g. a zone added with key "3" yields "zn3". Collection.Add
    ''' throws on a duplicate key, and pAddNode keeps keys unique across the tree.
    ''' </summary>
    Function fcPaZoneKeysInView() As Collection
        Dim coll As New Collection
        For Each tnd As TreeNode In gPAS_Zones.Nodes
            coll.Add(tnd.Name, tnd.Name)
        Next
        Return coll
    End Function

    ''' <summary>
    ''' Takes the full, already prefixed key and renames every match in the tree, whatever its Tag.
    ''' </summary>
    Sub pRenameItem(ByVal newName As String, ByVal key As String)
        Dim nodes() As TreeNode = tvPAS.Nodes.Find(key, True)
        Dim l As Integer = nodes.Length - 1
        For i As Integer = 0 To l
            nodes(i).Text = newName
        Next
    End Sub

    ''' <summary>
    ''' Removes every node with this key, at any depth, and drops the remembered selection if it
    ''' pointed here.
    ''' </summary>
    Sub pRemoveItem(ByVal key As String)
        Dim nodes() As TreeNode = tvPAS.Nodes.Find(key, True)
        Dim l As Integer = nodes.Length - 1
        For i As Integer = 0 To l
            nodes(i).Remove()
        Next
        If _lastSelectedKey = key Then _lastSelectedKey = String.Empty
    End Sub

    ''' <summary>
    ''' Only Name changes; Tag, Text and _lastSelectedKey keep their old values.
    ''' </summary>
    Sub pChangeKey(ByVal key As String, ByVal newKey As String)
        Dim nodes() As TreeNode = tvPAS.Nodes.Find(key, True)
        Dim l As Integer = nodes.Length - 1
        For i As Integer = 0 To l
            nodes(i).Name = newKey
        Next
    End Sub

    Sub pSelectMatrixPA()
        On Error Resume Next
        pSelectNode(gPAS_Matrix)
    End Sub

    Sub pSelectZonesPA()
        On Error Resume Next
        pSelectNode(gPAS_Zones)
    End Sub

    Sub pSelectEventsPA()
        On Error Resume Next
        pSelectNode(gPAS_Events)
    End Sub

    Sub pSelectMicsPA()
        On Error Resume Next
        pSelectNode(gPAS_Sources_Mic)
    End Sub

    Sub pSelectMsgPA()
        On Error Resume Next
        pSelectNode(gPAS_Sources_Msg)
    End Sub

    ''' <summary>
    ''' Sets the selection, records the key and raises the event itself, since AfterSelect stays
    ''' silent when n is already selected.
    ''' </summary>
    Sub pSelectNode(ByVal n As TreeNode)
        On Error Resume Next
        tvPAS.SelectedNode = n
        _lastSelectedKey = n.Name
        clsNEOcGUI.raiseTreeItemSelected(CStr(n.Tag), n.Name, clsFrmMain.MainFormView.PAVA)
    End Sub

    Function fcPaMicKeysInView() As Collection
        Dim coll As New Collection
        For Each tnd As TreeNode In gPAS_Sources_Mic.Nodes
            coll.Add(tnd.Name, tnd.Name)
        Next
        Return coll
    End Function

    Sub pClearMicSources()
        gPAS_Sources_Mic.Nodes.Clear()
    End Sub

    Sub pAddMicSource(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "PASsourcemic", gPAS_Sources_Mic)
    End Sub

    ''' <summary>
    ''' RemoveByKey looks only at direct children and removes just the first match.
    ''' </summary>
    Sub pRemoveMicSource(ByVal key As String)
        gPAS_Sources_Mic.Nodes.RemoveByKey(key)
    End Sub

    Sub pClearMsgSources()
        gPAS_Sources_Msg.Nodes.Clear()
    End Sub


    Sub pAddMsgSource(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "PASsourcemsg", gPAS_Sources_Msg)
    End Sub

    Sub pRemoveMsgSource(ByVal key As String)
        gPAS_Sources_Msg.Nodes.RemoveByKey(key)
    End Sub

    Sub pClearAudioSources()
        gPAS_Sources_Audio.Nodes.Clear()
    End Sub


    Sub pAddAudioSource(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "PASsourceaudio", gPAS_Sources_Audio)
    End Sub

    Sub pRemoveAudioSource(ByVal key As String)
        gPAS_Sources_Audio.Nodes.RemoveByKey(key)
    End Sub

    Sub pClearZones()
        gPAS_Zones.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' The search is not recursive (False), so only zone nodes directly under the zones branch have
    ''' their channels cleared.
    ''' </summary>
    Sub pClearZoneChannels(ByVal zoneKey As String)
        zoneKey = "zn" & zoneKey
        Dim nodes() As TreeNode = gPAS_Zones.Nodes.Find(zoneKey, False)
        Dim l As Integer = nodes.Length - 1
        For a As Integer = 0 To l
            nodes(a).Nodes.Clear()
        Next
    End Sub

    Sub pAddZone(ByVal name As String, ByVal key As String)
        key = "zn" & key
        pAddNode(name, key, "PASzone", "PASzone", gPAS_Zones)
    End Sub


    ''' <summary>
    ''' Counts only direct children of the zones branch, not the channels inside them.
    ''' </summary>
    Function fiGetNumZones() As Integer
        Return gPAS_Zones.Nodes.Count
    End Function

    ''' <summary>
    ''' The channel is first removed from every zone, so it ends up in at most one zone. E.g. ("Out
    ''' 1","5","t","2") deletes any "ch5" in any zone, then adds it under "zn2". If "zn2" is
    ''' missing, the channel is only removed.
    ''' </summary>
    Sub pAddChannelToZone(ByVal name As String, ByVal key As String, ByVal type As String, ByVal zoneKey As String)
        key = "ch" & key
        zoneKey = "zn" & zoneKey
        Dim nodes() As TreeNode = gPAS_Zones.Nodes.Find(key, True)
        Dim l As Integer = nodes.Length - 1
        For i As Integer = 0 To l
            nodes(i).Remove()
        Next

        Dim parents() As TreeNode = gPAS_Zones.Nodes.Find(zoneKey, False)
        l = parents.Length - 1
        For i As Integer = 0 To l
            ' Removal comes first because pAddNode would otherwise find the old "ch" node and
            ' rename it in place instead of moving it.
            pAddNode(name, key, type, "chOut", parents(i))
        Next


    End Sub

    ''' <summary>
    ''' Unlike pRemoveChannel, this removes the channel from the named zone only.
    ''' </summary>
    Sub pRemoveChannelFromZone(ByVal key As String, ByVal zoneKey As String)
        key = "ch" & key
        zoneKey = "zn" & zoneKey

        Dim nodes() As TreeNode = gPAS_Zones.Nodes.Find(zoneKey, False)
        Dim l As Integer = nodes.Length - 1
        For i As Integer = 0 To l
            nodes(i).Nodes.RemoveByKey(key)
        Next
    End Sub

    Sub pRemoveZone(ByVal key As String)
        key = "zn" & key
        gPAS_Zones.Nodes.RemoveByKey(key)
    End Sub

    ''' <summary>
    ''' Searches all zones deeply, so the channel disappears wherever it sits.
    ''' </summary>
    Sub pRemoveChannel(ByVal key As String)
        key = "ch" & key
        Dim nodes() As TreeNode = gPAS_Zones.Nodes.Find(key, True)
        Dim l As Integer = nodes.Length - 1
        For i As Integer = 0 To l
            nodes(i).Remove()
        Next
    End Sub

    Sub pClearEvents()
        gPAS_Events.Nodes.Clear()
    End Sub

    Sub pAddEvent(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "PASevent", gPAS_Events)
    End Sub

    ''' <summary>
    ''' Only a direct child of the events branch is removed, as with the source branches.
    ''' </summary>
    Sub pRemoveEvent(ByVal key As String)
        gPAS_Events.Nodes.RemoveByKey(key)
    End Sub


End Class

''' <summary>
''' Shows the system's equipment as a tree: a root with fixed group nodes for ZALROVIO devices,
''' controllers, extensions and accessories (the last holding a PA zone controller group), under
''' which callers add, rename, rekey and remove device nodes by key. A node's Name is its key, which
''' Nodes.Find looks up anywhere in the tree, and its Tag is the type passed on with selection
''' events. Its ImageKey is a base key plus an optional trailing status mark ("+", "-", ".", "_" or
''' "&lt;") that the link-status methods rewrite. pCheckDevGroupLinkStatus derives each group's mark
''' from its children, and pAddNode calls it after every insert. Selecting a node raises
''' clsNEOcGUI.raiseTreeItemSelected. A right click rebuilds one shared context menu from the node's
''' base key and the user's role or permissions, and its items raise the add, remove and reset
''' equipment events.
''' </summary>
Public Class clsFrmTreeEquipment

#Region "Properties and Propertis for Treenodes"


#Region "Declarations"

    ''' <summary>
    ''' Image list given to tvEquipment in the constructor; node ImageKey strings, status marks
    ''' included, are kept against this tree rather than resolved here.
    ''' </summary>
    Private EquipImageList = New ImageList

    ''' <summary>
    ''' Fixed group nodes, built once in the constructor and never removed by the clear methods,
    ''' which only empty their Nodes. Each one's Name, Tag and ImageKey start as the same "DEV..."
    ''' string.
    ''' </summary>
    Private gEquip_Root As TreeNode
    Private gEquip_ZALROVIO As TreeNode
    Private gEquip_Ctrl As TreeNode
    Private gEquip_Ext As TreeNode
    Private gEquip_Acc As TreeNode
    ''' <summary>
    ''' Child of gEquip_Acc, not of the root, so the accessory group's status depends only on this
    ''' subgroup.
    ''' </summary>
    Private gEquip_Acc_PAZC As TreeNode

    ''' <summary>
    ''' One context menu shared by every node; its Items are cleared and refilled on each right
    ''' click, so the same item objects are reused across shows.
    ''' </summary>
    Private cmsDevices As ContextMenuStrip

    ''' <summary>
    ''' Its Text is read by tsmiAddCtrl_Click and tsmiAddExt_Click as the address of the device to
    ''' add.
    ''' </summary>
    Private tsmiDeviceIP As ToolStripTextBox
    Private tsmiLabelIP As ToolStripLabel
    Private tsmiComboNeoMasterModels As ToolStripComboBox
    ''' <summary>
    ''' Its Text is read as the model when an extension is added from the menu.
    ''' </summary>
    Private tsmiComboNeoExtensionModels As ToolStripComboBox

    Private tsmiButtonAddNeoMaster As ToolStripButton
    Private tsmiButtonAddNeoExtension As ToolStripButton

    Private tsmiAddController As ToolStripMenuItem
    Private tsmiAddExtension As ToolStripMenuItem
    Private tsmiAddMicrophone As ToolStripMenuItem
    Private tsmiAddAccesory As ToolStripMenuItem
    Private tsmiAddMicrophone_E As ToolStripMenuItem
    Private tsmiAddMicrophone_PA As ToolStripMenuItem
    Private tsmiAddMicrophone_E_FP As ToolStripMenuItem
    Private tsmiAddMicrophone_E_RCP As ToolStripMenuItem
    Private tsmiAddMicrophone_PA_MPS As ToolStripMenuItem
    Private tsmiAddAccesory_PAZC As ToolStripMenuItem

    ''' <summary>
    ''' These three items get the clicked node's Name in Tag when the menu is built; their click
    ''' handlers read it back through sender.Tag.
    ''' </summary>
    Private tsmiRemoveDevice As ToolStripMenuItem
    Private tsmiResetNEOdevice As ToolStripMenuItem
    Private tsmiCopyECloudLink As ToolStripMenuItem

#End Region 'Declarations


#End Region 'Properties and Propertis for Treenodes


#Region "Methods"

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        'ContextMenuStrips
        cmsDevices = New ContextMenuStrip
        ' Professional mode is set before the custom renderer is assigned.
        cmsDevices.RenderMode = ToolStripRenderMode.Professional
        cmsDevices.Renderer = New CustomMenuStripRenderer(New clsDefaultColorScheme)
        cmsDevices.AutoSize = True

#Region " Context Menu Items Definitions"

        'Add Controller Item definition
        tsmiAddController = New ToolStripMenuItem
        tsmiAddController.Text = My.Resources.StringResources.AñadirControlador
        tsmiAddController.Image = My.Resources.systemControllerIcon
        tsmiAddController.Enabled = True
        AddHandler tsmiAddController.Click, AddressOf tsmiAddCtrl_Click

        'IP Address
        tsmiLabelIP = New ToolStripLabel
        tsmiLabelIP.Text = " " & My.Resources.StringResources.DireccionIP & ":"

        'Neo Master Model
        tsmiComboNeoMasterModels = New ToolStripComboBox
        With tsmiComboNeoMasterModels
            .Text = My.Resources.StringResources.ModeloDeEquipo
            .FlatStyle = FlatStyle.Flat
            .ComboBox.FlatStyle = FlatStyle.Flat
            .DropDownStyle = ComboBoxStyle.Simple
            ' SelectedIndex 0 below needs at least one model in this list; an empty list makes
            ' that assignment throw ArgumentOutOfRangeException.
            .Items.AddRange(mdlMain.COMBO_OPS_SYS_CTRL_MODELS)
            .ComboBox.DropDownHeight = .Items.Count
            .SelectedIndex = 0
        End With

        'Neo Extension Model
        tsmiComboNeoExtensionModels = New ToolStripComboBox
        With tsmiComboNeoExtensionModels
            .Text = My.Resources.StringResources.ModeloDeEquipo
            .FlatStyle = FlatStyle.Flat
            .ComboBox.FlatStyle = FlatStyle.Flat
            .DropDownStyle = ComboBoxStyle.Simple
            ' The same rule holds here: COMBO_OPS_SYS_EXT_MODELS must hold at least one entry for
            ' SelectedIndex 0.
            .Items.AddRange(mdlMain.COMBO_OPS_SYS_EXT_MODELS)
            .ComboBox.DropDownHeight = .Items.Count
            .SelectedIndex = 0
        End With

        'Neo Master Add Button
        tsmiButtonAddNeoMaster = New ToolStripButton
        With tsmiButtonAddNeoMaster
            .Text = My.Resources.StringResources.Añadir
            .Alignment = ToolStripItemAlignment.Right
            .TextAlign = ContentAlignment.MiddleRight
        End With

        'Neo Extension Add Button
        tsmiButtonAddNeoExtension = New ToolStripButton
        With tsmiButtonAddNeoExtension
            .Text = My.Resources.StringResources.Añadir
            .Alignment = ToolStripItemAlignment.Right
            .TextAlign = ContentAlignment.MiddleRight
        End With

        'IP Address Box definition
        tsmiDeviceIP = New ToolStripTextBox
        ' Default address text shown in the box until the user edits it; the add handlers read
        ' whatever Text holds at click time.
        With tsmiDeviceIP
            .Text = "192.168.0.3"
            .TextBoxTextAlign = HorizontalAlignment.Center
            .Enabled = True
            .BorderStyle = BorderStyle.FixedSingle
        End With

        'Add Extension Item definion (child menu)
        tsmiAddExtension = New ToolStripMenuItem
        With tsmiAddExtension
            .Text = My.Resources.StringResources.AñadirExtension
            .Image = My.Resources.systemSlaveIcon
            .Enabled = True
            AddHandler .Click, AddressOf tsmiAddExt_Click
        End With

        'Add Microphone (master) Item definition (Children Menu)
        tsmiAddMicrophone_E_FP = New ToolStripMenuItem
        ' The FP, RCP and PAZC leaf items are created disabled; only the leaf items have click
        ' handlers, and parent items just open their dropdowns.
        With tsmiAddMicrophone_E_FP
            .Text = My.Resources.StringResources.AñadirMicrofonoE
            .Image = My.Resources.sourcePttVASIcon
            .Enabled = False
            AddHandler .Click, AddressOf tsmiAddFP_Click
        End With
        tsmiAddMicrophone_E_RCP = New ToolStripMenuItem
        With tsmiAddMicrophone_E_RCP
            .Text = My.Resources.StringResources.AñadirRCP
            .Image = My.Resources.sourcePttVASIcon
            .Enabled = False
            AddHandler .Click, AddressOf tsmiAddRCP_Click
        End With
        tsmiAddMicrophone_E = New ToolStripMenuItem
        With tsmiAddMicrophone_E
            .Text = My.Resources.StringResources.AñadirMicrofonoE
            .Image = My.Resources.sourcePttVASIcon
            ' The leaves are placed in their parent dropdowns here, but a right click on some
            ' group nodes moves them to the top level, so the "DEVroot" menu inserts them back.
            .DropDownItems.Insert(0, tsmiAddMicrophone_E_FP)
            .DropDownItems.Insert(1, tsmiAddMicrophone_E_RCP)
        End With

        'Add Microphone (Master) Item definition (children menu)
        tsmiAddMicrophone_PA_MPS = New ToolStripMenuItem
        With tsmiAddMicrophone_PA_MPS
            .Text = My.Resources.StringResources.AñadirMicrofonoPA
            .Image = My.Resources.sourceMicPASIcon
            .Enabled = True
            AddHandler .Click, AddressOf tsmiAddMPS_Click
        End With
        tsmiAddMicrophone_PA = New ToolStripMenuItem
        With tsmiAddMicrophone_PA
            .Text = My.Resources.StringResources.AñadirMicrofonoPA
            .Image = My.Resources.sourceMicPASIcon
            ' tsmiAddMicrophone_PA holds only the MPS leaf.
            .DropDownItems.Insert(0, tsmiAddMicrophone_PA_MPS)
        End With

        'Add MicrophoneItem definition (parent menu)
        tsmiAddMicrophone = New ToolStripMenuItem
        With tsmiAddMicrophone
            .Text = My.Resources.StringResources.AñadirMicrofono
            .Image = My.Resources.devicesMicsIcon
            ' tsmiAddMicrophone nests the E and PA submenus, giving a three-level menu under the
            ' root node.
            .DropDownItems.Insert(0, tsmiAddMicrophone_E)
            .DropDownItems.Insert(1, tsmiAddMicrophone_PA)
        End With

        'Add Accessory Item definition (child menu)
        tsmiAddAccesory_PAZC = New ToolStripMenuItem
        With tsmiAddAccesory_PAZC
            .Text = My.Resources.StringResources.AñadirPAZC
            .Image = My.Resources.systemAccessoriesDevicesControllerIcon
            .Enabled = False
            AddHandler .Click, AddressOf tsmiAddPAZC_Click
        End With

        'Add Accessory Item definition
        tsmiAddAccesory = New ToolStripMenuItem
        With tsmiAddAccesory
            .Text = My.Resources.StringResources.AñadirAccesorio
            .Image = My.Resources.systemAccessoriesIcon
            ' The PAZC leaf starts under tsmiAddAccesory; the "DEVaccPAZC" menu shows it alone at
            ' the top level.
            .DropDownItems.Insert(0, tsmiAddAccesory_PAZC)
        End With

        'Remove Device context menu definition
        tsmiRemoveDevice = New ToolStripMenuItem
        With tsmiRemoveDevice
            .Text = My.Resources.StringResources.EliminarEquipo
            .Image = My.Resources.deleteIcon
            AddHandler .Click, AddressOf tsmiRemoveDevice_Click
        End With

        'Reset Device context menu definition
        tsmiResetNEOdevice = New ToolStripMenuItem
        With tsmiResetNEOdevice
            .Text = My.Resources.StringResources.ResetSoftware
            .Image = My.Resources.RefreshIcon
            AddHandler .Click, AddressOf tsmiResetNEOdevice_Click
        End With

        'Copy eCloud link context menu definition
        tsmiCopyECloudLink = New ToolStripMenuItem
        With tsmiCopyECloudLink
            .Text = My.Resources.StringResources.eCloudCopiarEnlace
            .Image = My.Resources.connectIcon
            AddHandler .Click, AddressOf tsmiCopyECloudLink_Click
        End With

#End Region 'Context Menu Items Definitions

        ' Nodes are painted by the shared DrawNode handler in mdlTreeViewSystemDrawNode.
        AddHandler tvEquipment.DrawNode, AddressOf mdlTreeViewSystemDrawNode.tvSystem_DrawNode
        tvEquipment.Scrollable = True
        ' The ImageList is assigned first, so the ImageSize change below goes through
        ' tvEquipment.ImageList to EquipImageList.
        tvEquipment.ImageList = EquipImageList
        tvEquipment.ItemHeight = 25
        tvEquipment.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        tvEquipment.ImageList.ImageSize = New Size(New Point(22, 22))

        gEquip_Root = New TreeNode
        With gEquip_Root
            .Text = My.Resources.StringResources.EquiposDelSistema
            .ImageKey = "DEVroot"
            ' Tag carries the type passed to raiseTreeItemSelected, and Name is the key used by
            ' Nodes.Find and by pCheckDevGroupLinkStatus.
            .Tag = "DEVroot"
            .Name = "DEVroot"
        End With
        ' Only the root sits in tvEquipment.Nodes; every other node is a descendant, which is why
        ' the AfterCollapse handler treats a parentless node as the root.
        tvEquipment.Nodes.Add(gEquip_Root)

        gEquip_ZALROVIO = New TreeNode
        With gEquip_ZALROVIO
            .Text = My.Resources.StringResources.ACSIdispositivos
            .ImageKey = "DEVacsi"
            .Tag = "DEVacsi"
            .Name = "DEVacsi"
        End With
        gEquip_Root.Nodes.Add(gEquip_ZALROVIO)

        gEquip_Ctrl = New TreeNode
        With gEquip_Ctrl
            .Text = My.Resources.StringResources.Controlador
            .ImageKey = "DEVctrl"
            .Tag = "DEVctrl"
            .Name = "DEVctrl"
        End With
        gEquip_Root.Nodes.Add(gEquip_Ctrl)

        gEquip_Ext = New TreeNode
        With gEquip_Ext
            .Text = My.Resources.StringResources.Extensiones
            .ImageKey = "DEVext"
            .Tag = "DEVext"
            .Name = "DEVext"
        End With
        gEquip_Root.Nodes.Add(gEquip_Ext)

        gEquip_Acc = New TreeNode
        With gEquip_Acc
            .Text = My.Resources.StringResources.Accesorios
            .ImageKey = "DEVacc"
            .Tag = "DEVacc"
            .Name = "DEVacc"
        End With
        gEquip_Root.Nodes.Add(gEquip_Acc)

        gEquip_Acc_PAZC = New TreeNode
        With gEquip_Acc_PAZC
            .Text = My.Resources.StringResources.ControladoresZonasPA
            .ImageKey = "DEVaccPAZC"
            .Tag = "DEVaccPAZC"
            .Name = "DEVaccPAZC"
        End With
        ' The PA zone controller group is nested under accessories, two levels below the root.
        gEquip_Acc.Nodes.Add(gEquip_Acc_PAZC)

        ' Expanding now opens every group, so devices added later under them are visible without a
        ' click.
        tvEquipment.ExpandAll()

        ' select root node
        pSelectNode(gEquip_Root)

    End Sub

    ''' <summary>
    ''' Selects the node and raises its selection even when it is already the selected one (then
    ''' BeforeSelect does not fire), so the view is shown again. A failing step, such as n being
    ''' Nothing, does not reach the caller.
    ''' </summary>
    Public Sub pSelectNode(ByVal n As TreeNode)
        On Error Resume Next
        tvEquipment.SelectedNode = n
        ' The key is recorded even though selection may not have changed, so pAddNode can restore
        ' this node if it is rebuilt.
        _lastSelectedKey = n.Name
        clsNEOcGUI.raiseTreeItemSelected(CStr(n.Tag), n.Name, clsFrmMain.MainFormView.Equipment)
    End Sub

    ''' <summary>
    ''' The four pSelect helpers select a fixed group node through pSelectNode, so the selection
    ''' event fires even when that group is already selected.
    ''' </summary>
    Public Sub pSelectController()
        pSelectNode(gEquip_Ctrl)
    End Sub

    Public Sub pSelectExtensions()
        pSelectNode(gEquip_Ext)
    End Sub

    Public Sub pSelectZALROVIODevices()
        pSelectNode(gEquip_ZALROVIO)
    End Sub

    Public Sub pSelectPAZC()
        pSelectNode(gEquip_Acc_PAZC)
    End Sub

    ''' <summary>
    ''' When the tree is shown again, the current or root selection is re-raised through
    ''' pSelectNode, so listeners refresh their view for it.
    ''' </summary>
    Private Sub tvEquipment_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvEquipment.VisibleChanged

        ' sender is typed Object, so Visible is resolved late-bound at run time.
        If sender.visible Then
            If tvEquipment.SelectedNode Is Nothing Then
                pSelectNode(gEquip_Root)
            Else
                pSelectNode(tvEquipment.SelectedNode)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Collapsing the root collapses the whole tree, then opens only the root again, so the root
    ''' never stays collapsed while its groups do.
    ''' </summary>
    Private Sub tvEquipment_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles tvEquipment.AfterCollapse

        If e.Node.Parent Is Nothing Then
            tvEquipment.CollapseAll()
            gEquip_Root.Expand()
            ' Setting SelectedNode fires BeforeSelect, which raises the selection event only when
            ' the root was not already selected.
            tvEquipment.SelectedNode = gEquip_Root
        End If

    End Sub

    ''' <summary>
    ''' Name of the node last selected. pAddNode reselects a node inserted with this key, and
    ''' pRemoveItem empties it when that key is removed; the RemoveByKey methods leave it set.
    ''' </summary>
    Private _lastSelectedKey As String = String.Empty

    ''' <summary>
    ''' Raises the selection event only when the selection moves to a different node; reselecting
    ''' the same node goes through pSelectNode instead.
    ''' </summary>
    Private Sub tvEquipment_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles tvEquipment.BeforeSelect

        ' sender is resolved late-bound; a Nothing SelectedNode counts as a change, so the first
        ' selection always raises.
        If sender.selectednode Is Nothing OrElse Not sender.selectednode.Equals(e.Node) Then
            clsNEOcGUI.raiseTreeItemSelected(e.Node.Tag, e.Node.Name, clsFrmMain.MainFormView.Equipment)
            _lastSelectedKey = e.Node.Name
        End If

    End Sub

    Private Sub tvEquipment_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvEquipment.AfterSelect

    End Sub

    ''' <summary>
    ''' Left clicks do nothing here; selection events come from BeforeSelect and pSelectNode.
    ''' </summary>
    Private Sub tvEquipment_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvEquipment.NodeMouseClick

        Dim mousePos As New Point(e.X, e.Y)
        ' The node is found again from the click point rather than taken from e.Node.
        Dim node As TreeNode = tvEquipment.GetNodeAt(mousePos)

        If Not node Is Nothing Then

            'Display customized context menu on Equipment treeview
            If e.Button = System.Windows.Forms.MouseButtons.Right Then

                'Hide and clear context menu
                cmsDevices.Hide()
                ' Under Mono, Clear leaves a hosted box out of the menu when it is inserted again, and a box left
                ' out and still shown fails to paint: the boxes leave the menu one by one, the IP box hidden.
                cmsDevices.Items.Remove(tsmiComboNeoExtensionModels)
                cmsDevices.Items.Remove(tsmiDeviceIP)
                tsmiDeviceIP.Control.Hide()
                ' After the two boxes have been taken out one by one, Clear empties the remaining
                ' items, so every case below starts from an empty menu.
                cmsDevices.Items.Clear()

                ' Strips all five status marks so the base key selects the menu, e.g.
                ' "DEVctrlItem+" or "DEVroot+" becomes "DEVctrlItem" or "DEVroot". A key with no
                ' matching case gets no menu at all.
                Select Case node.ImageKey.Replace("+", String.Empty).Replace("-", String.Empty).Replace(".", String.Empty).Replace("_", String.Empty).Replace("<", String.Empty)
                    ' Controllers, backup controllers and extensions share one menu: reset for
                    ' manufacturer, superadmin, administrator and installer roles, and remove with
                    ' the DEV_Conf permission.
                    Case "DEVctrlItem", "DEVctrlBackupItem", "DEVextItem"
                        'Permissions check
                        If CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole().Level = clsUserProfile.appUserProfiles.ManufacturerProfile Or
                           CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole().Level = clsUserProfile.appUserProfiles.SuperadminProfile Or
                           CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole().Level = clsUserProfile.appUserProfiles.AdministratorProfile Or
                           CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole().Level = clsUserProfile.appUserProfiles.InstallerProfile Then
                            tsmiResetNEOdevice.Tag = node.Name
                            ' Reset is listed for these roles in any work mode but can only be
                            ' clicked while the system is Online.
                            tsmiResetNEOdevice.Enabled = (General.Sistema.WorkMode = Sys.WorkingMode.Online)
                            cmsDevices.Items.Insert(0, tsmiResetNEOdevice)
                        End If
                        If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                            tsmiRemoveDevice.Tag = node.Name
                            ' Inserted at index 0 after reset, so when both appear, remove is
                            ' first and reset second.
                            cmsDevices.Items.Insert(0, tsmiRemoveDevice)
                        End If
                        ' With neither permission the menu is still shown, empty.
                        cmsDevices.Show(tvEquipment, mousePos)

                    ' These device nodes only offer removal, and only with the DEV_Conf
                    ' permission.
                    Case "DEVaccPAZCitem", "DEVRCPitem"
                        'Permissions check
                        If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                            tsmiRemoveDevice.Tag = node.Name
                            cmsDevices.Items.Insert(0, tsmiRemoveDevice)
                        End If
                        cmsDevices.Show(tvEquipment, mousePos)

                    ' A ToolStripItem has one owner, so inserting an item into another collection
                    ' takes it out of the previous one. The "DEVacsi" and "DEVaccPAZC" menus move
                    ' leaf items to the top level, and the inserts here put every submenu back in
                    ' place before showing.
                    Case "DEVroot"
                        cmsDevices.Items.Insert(0, tsmiAddController)
                        cmsDevices.Items.Insert(1, tsmiAddExtension)
                        cmsDevices.Items.Insert(2, tsmiAddMicrophone)
                        tsmiAddMicrophone.DropDownItems.Insert(0, tsmiAddMicrophone_E)
                        tsmiAddMicrophone_E.DropDownItems.Insert(0, tsmiAddMicrophone_E_FP)
                        tsmiAddMicrophone_E.DropDownItems.Insert(1, tsmiAddMicrophone_E_RCP)
                        tsmiAddMicrophone.DropDownItems.Insert(1, tsmiAddMicrophone_PA)
                        tsmiAddMicrophone_PA.DropDownItems.Insert(0, tsmiAddMicrophone_PA_MPS)
                        cmsDevices.Items.Insert(3, tsmiAddAccesory)
                        tsmiAddAccesory.DropDownItems.Insert(0, tsmiAddAccesory_PAZC)
                        cmsDevices.Show(tvEquipment, mousePos)

                    ' The controller group only offers reset, with the same role check as
                    ' controller nodes; its Tag is the group's Name.
                    Case "DEVctrl"
                        'Permissions check
                        If CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole().Level = clsUserProfile.appUserProfiles.ManufacturerProfile Or
                           CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole().Level = clsUserProfile.appUserProfiles.SuperadminProfile Or
                           CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole().Level = clsUserProfile.appUserProfiles.AdministratorProfile Or
                           CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole().Level = clsUserProfile.appUserProfiles.InstallerProfile Then
                            tsmiResetNEOdevice.Tag = node.Name
                            tsmiResetNEOdevice.Enabled = (General.Sistema.WorkMode = Sys.WorkingMode.Online)
                            cmsDevices.Items.Insert(0, tsmiResetNEOdevice)
                        End If
                        cmsDevices.Show(tvEquipment, mousePos)

                    ' Adding an extension shows the model combo, the address label and the address
                    ' box, all gated by DEV_Conf.
                    Case "DEVext"
                        'Permissions check
                        If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                            cmsDevices.Items.Insert(0, tsmiAddExtension)
                            cmsDevices.Items.Insert(1, tsmiComboNeoExtensionModels)
                            cmsDevices.Items.Insert(2, tsmiLabelIP)
                            cmsDevices.Items.Insert(3, tsmiDeviceIP)
                            ' The hosted box was hidden when the menu was cleared, so it is shown
                            ' again each time it is reinserted.
                            tsmiDeviceIP.Control.Show()
                        End If
                        cmsDevices.Show(tvEquipment, mousePos)

                    ' Only the E and PA submenus are offered here, each moved to the top level
                    ' with one leaf restored inside it.
                    Case "DEVacsi"
                        cmsDevices.Items.Insert(0, tsmiAddMicrophone_E)
                        tsmiAddMicrophone_E.DropDownItems.Insert(0, tsmiAddMicrophone_E_FP)
                        cmsDevices.Items.Insert(1, tsmiAddMicrophone_PA)
                        tsmiAddMicrophone_PA.DropDownItems.Insert(0, tsmiAddMicrophone_PA_MPS)
                        cmsDevices.Show(tvEquipment, mousePos)

                    ' The PAZC leaf is reinserted because the "DEVaccPAZC" menu may have moved it
                    ' to the top level.
                    Case "DEVacc"
                        cmsDevices.Items.Insert(0, tsmiAddAccesory)
                        tsmiAddAccesory.DropDownItems.Insert(0, tsmiAddAccesory_PAZC)
                        cmsDevices.Show(tvEquipment, mousePos)

                    ' The leaf item itself is placed at the top level, which takes it out of
                    ' tsmiAddAccesory until the next root or accessory menu.
                    Case "DEVaccPAZC"
                        cmsDevices.Items.Insert(0, tsmiAddAccesory_PAZC)
                        cmsDevices.Show(tvEquipment, mousePos)
                End Select

            ElseIf e.Button = System.Windows.Forms.MouseButtons.Left Then
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds or updates the device node whose Name is key under parent. name becomes the Text, type
    ''' the Tag and imageKey the base ImageKey. An empty key is ignored.
    ''' </summary>
    Private Sub pAddNode(name As String, key As String, type As String, imageKey As String, parent As TreeNode)

        If key <> String.Empty Then

            ' Searches the whole tree, so an existing key is updated in place even when it sits
            ' under another parent; the node is not moved.
            Dim nodeArray() As TreeNode = tvEquipment.Nodes.Find(key, True)

            If nodeArray.Length = 0 Then

                Dim lPosition As Integer = 0
                Dim lNode As TreeNode

                If parent.Nodes.Count > 0 Then
                    For i As Integer = 0 To parent.Nodes.Count - 1
                        ' Children stay sorted by Text with String.Compare, except under
                        ' gEquip_Ctrl, where every pass sets i + 1 and the node goes last. With
                        ' children "Alpha", "Delta" and name "Beta": i=0 gives 1, i=1 compares
                        ' "Beta" to "Delta" at or below 0, so it is inserted at 1.
                        If Not parent.Equals(gEquip_Ctrl) And String.Compare(name, parent.Nodes(i).Text) <= 0 Then
                            lPosition = i
                            Exit For
                        Else
                            lPosition = i + 1
                        End If
                    Next i
                End If

                ' Insert(index, key, text) sets Name to key and Text to name; the new node has no
                ' status mark yet.
                lNode = parent.Nodes.Insert(lPosition, key, name)
                lNode.Tag = type
                lNode.ImageKey = imageKey

                ' Group marks are recomputed because the new child has no "+" mark, so its group
                ' drops its own "+".
                pCheckDevGroupLinkStatus()

                ' Restores the selection when a node that was selected is added again under the
                ' same key.
                If _lastSelectedKey = key Then
                    tvEquipment.SelectedNode = lNode
                End If

            Else

                ' Only Text and ImageKey are refreshed on an existing node; its Tag keeps the old
                ' type.
                Dim lNode As TreeNode = nodeArray(0)

                If lNode.Text <> name Then
                    lNode.Text = name
                End If

                ' The status mark is kept across an image change, e.g. "DEVctrlItem+" updated to
                ' "DEVctrlBackupItem" becomes "DEVctrlBackupItem+". A key ends in one character,
                ' so at most one test matches.
                If lNode.ImageKey <> imageKey Then
                    Dim lStatusImage As String = String.Empty
                    If lNode.ImageKey.EndsWith("-") Then lStatusImage = "-"
                    If lNode.ImageKey.EndsWith("+") Then lStatusImage = "+"
                    If lNode.ImageKey.EndsWith(".") Then lStatusImage = "."
                    If lNode.ImageKey.EndsWith("_") Then lStatusImage = "_"
                    If lNode.ImageKey.EndsWith("<") Then lStatusImage = "<"
                    lNode.ImageKey = imageKey & lStatusImage
                End If

            End If

        End If

    End Sub


#Region "LinkStatus"

    ''' <summary>
    ''' True only when node has children and every child's ImageKey ends with "+" or "&lt;". One
    ''' other child, or no children, gives False.
    ''' </summary>
    Private Function fbAllChildrenOnline(node As TreeNode) As Boolean

        fbAllChildrenOnline = True

        If node.Nodes.Count > 0 Then
            For Each child As TreeNode In node.Nodes
                ' A child in the "<" state counts as online for its group, as "+" does.
                If Not child.ImageKey.EndsWith("+") And Not child.ImageKey.EndsWith("<") Then
                    fbAllChildrenOnline = False
                    Return fbAllChildrenOnline
                End If
            Next
        Else
            ' An empty group is never online, so a group with no devices, and through it the root,
            ' loses its "+".
            fbAllChildrenOnline = False
        End If

    End Function

#End Region

    ''' <summary>
    ''' Empties the device lists of the four groups but keeps the group nodes. The recompute then
    ''' strips "+" from every group, since empty groups are not online.
    ''' </summary>
    Public Sub pClearTreeEquipment()
        gEquip_ZALROVIO.Nodes.Clear()
        gEquip_Ctrl.Nodes.Clear()
        gEquip_Ext.Nodes.Clear()
        gEquip_Acc_PAZC.Nodes.Clear()

        pCheckDevGroupLinkStatus()
    End Sub

    ''' <summary>
    ''' Returns the Names of the device nodes in the four groups, group nodes excluded, each stored
    ''' under its own Name as the Collection key.
    ''' </summary>
    Public Function fcEquipmentKeysInView() As Collection

        Dim lCollection As New Collection

        For Each lNode As TreeNode In gEquip_Ctrl.Nodes
            ' Collection.Add throws on an existing key, so device names must be unique across all
            ' four groups.
            lCollection.Add(lNode.Name, lNode.Name)
        Next
        For Each lNode As TreeNode In gEquip_Ext.Nodes
            lCollection.Add(lNode.Name, lNode.Name)
        Next
        For Each lNode As TreeNode In gEquip_ZALROVIO.Nodes
            lCollection.Add(lNode.Name, lNode.Name)
        Next
        For Each lNode As TreeNode In gEquip_Acc_PAZC.Nodes
            lCollection.Add(lNode.Name, lNode.Name)
        Next

        Return lCollection

    End Function

    ''' <summary>
    ''' Renames every node whose Name equals key, at any depth; an unknown key changes nothing.
    ''' </summary>
    Public Sub pRenameItem(ByVal newName As String, ByVal key As String)
        Dim nodeArray() As TreeNode = tvEquipment.Nodes.Find(key, True)

        For i As Integer = 0 To nodeArray.Length - 1
            nodeArray(i).Text = newName
        Next
    End Sub

    ''' <summary>
    ''' Changes the Name of every node with that key, so later lookups and events must use newKey.
    ''' </summary>
    Public Sub pChangeKey(ByVal key As String, ByVal newKey As String)
        Dim nodeArray() As TreeNode = tvEquipment.Nodes.Find(key, True)

        For i As Integer = 0 To nodeArray.Length - 1
            nodeArray(i).Name = newKey
        Next
    End Sub

    ''' <summary>
    ''' Removes every node with that Name at any depth; group marks are not recomputed here.
    ''' </summary>
    Public Sub pRemoveItem(ByVal key As String)

        Dim nodeArray() As TreeNode = tvEquipment.Nodes.Find(key, True)

        For i As Integer = 0 To nodeArray.Length - 1
            ' The node itself leaves its parent (Mono's Nodes.Remove only takes root nodes).
            nodeArray(i).Remove()
        Next

        ' Forgets the remembered selection, so a later node with this key is not reselected
        ' automatically.
        If _lastSelectedKey = key Then _lastSelectedKey = String.Empty

    End Sub

    ''' <summary>
    ''' Sets one status mark on every node whose Name is key. The checks run in this order: l2o "_",
    ''' wrong ".", hybern "&lt;", online "+", linked "-". l2o, wrong and hybern only apply when
    ''' online is True. When neither online nor linked is set, only "+" or "-" is removed.
    ''' </summary>
    Public Sub pSetDeviceLinkStatus(ByVal key As String, ByVal linked As Boolean, ByVal online As Boolean, Optional ByVal wrong As Boolean = False, Optional ByVal l2o As Boolean = False, Optional ByVal hybern As Boolean = False)

        ' Group nodes are found by Name too, which is how pCheckDevGroupLinkStatus marks the
        ' groups.
        Dim nodeArray() As TreeNode = tvEquipment.Nodes.Find(key, True)

        'DEVICE CONNECT_STATUS DesignEnum
        'Linked (online-preop-op) = intStatus == 1
        '  imagekey ends with +
        '  already open: exec open 
        'Paired not Connected (idle) = intStatus == 0
        '  imagekey ends with -
        '  already close: exec close
        'Paired not Connected.linked but wrong order | not coherent (coherent=0,notcoherent=1, notyet=2)
        '  imageky ends with .
        'out of order
        '  imagekey ends with _

        For i As Integer = 0 To nodeArray.Length - 1

            ' Each branch first strips every mark and then appends its own, skipping the rewrite
            ' when the key already ends with it, e.g. "DEVextItem+" with wrong becomes
            ' "DEVextItem.".
            If online And l2o Then
                If Not nodeArray(i).ImageKey.EndsWith("_") Then
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("_", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace(".", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("+", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("-", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("<", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Insert(nodeArray(i).ImageKey.Length, "_")
                End If
            ElseIf online And wrong Then
                If Not nodeArray(i).ImageKey.EndsWith(".") Then
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("_", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace(".", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("+", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("-", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("<", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Insert(nodeArray(i).ImageKey.Length, ".")
                End If
            ElseIf online And hybern Then
                If Not nodeArray(i).ImageKey.EndsWith("<") Then
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("_", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace(".", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("+", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("-", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("<", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Insert(nodeArray(i).ImageKey.Length, "<")
                End If
            ElseIf online Then
                If Not nodeArray(i).ImageKey.EndsWith("+") Then
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("_", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace(".", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("+", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("-", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("<", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Insert(nodeArray(i).ImageKey.Length, "+")
                End If
            ElseIf linked Then
                If Not nodeArray(i).ImageKey.EndsWith("-") Then
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("_", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace(".", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("+", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("-", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("<", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Insert(nodeArray(i).ImageKey.Length, "-")
                End If
            Else
                ' "." "_" and "<" survive this branch, so a device marked that way keeps its mark
                ' until another state is set.
                If nodeArray(i).ImageKey.EndsWith("-") Or nodeArray(i).ImageKey.EndsWith("+") Then
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("_", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace(".", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("+", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("-", String.Empty)
                    nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("<", String.Empty)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Unlike the final branch of pSetDeviceLinkStatus, this strips all five marks whatever the key
    ''' ends with, leaving only the base ImageKey.
    ''' </summary>
    Public Sub pSetDeviceOfflineStatus(ByVal key As String)

        Dim nodeArray() As TreeNode = tvEquipment.Nodes.Find(key, True)

        For i As Integer = 0 To nodeArray.Length - 1
            nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("_", String.Empty)
            nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace(".", String.Empty)
            nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("+", String.Empty)
            nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("-", String.Empty)
            nodeArray(i).ImageKey = nodeArray(i).ImageKey.Replace("<", String.Empty)
        Next

    End Sub

    ''' <summary>
    ''' Only device children are touched, not the group nodes themselves. The marks stripped differ
    ''' per group: ZALROVIO and PA zone controllers lose only "+" and "-", and extensions keep "&lt;".
    ''' </summary>
    Public Sub pClearDeviceLinkStatus()

        ' Group marks are not recomputed here.
        For indx As Integer = 0 To gEquip_ZALROVIO.Nodes.Count - 1
            gEquip_ZALROVIO.Nodes.Item(indx).ImageKey = gEquip_ZALROVIO.Nodes.Item(indx).ImageKey.Replace("+", String.Empty)
            gEquip_ZALROVIO.Nodes.Item(indx).ImageKey = gEquip_ZALROVIO.Nodes.Item(indx).ImageKey.Replace("-", String.Empty)
        Next

        For indx As Integer = 0 To gEquip_Ctrl.Nodes.Count - 1
            gEquip_Ctrl.Nodes.Item(indx).ImageKey = gEquip_Ctrl.Nodes.Item(indx).ImageKey.Replace("+", String.Empty)
            gEquip_Ctrl.Nodes.Item(indx).ImageKey = gEquip_Ctrl.Nodes.Item(indx).ImageKey.Replace("-", String.Empty)
            gEquip_Ctrl.Nodes.Item(indx).ImageKey = gEquip_Ctrl.Nodes.Item(indx).ImageKey.Replace(".", String.Empty)
            gEquip_Ctrl.Nodes.Item(indx).ImageKey = gEquip_Ctrl.Nodes.Item(indx).ImageKey.Replace("_", String.Empty)
            gEquip_Ctrl.Nodes.Item(indx).ImageKey = gEquip_Ctrl.Nodes.Item(indx).ImageKey.Replace("<", String.Empty)
        Next

        For indx As Integer = 0 To gEquip_Ext.Nodes.Count - 1
            gEquip_Ext.Nodes.Item(indx).ImageKey = gEquip_Ext.Nodes.Item(indx).ImageKey.Replace("+", String.Empty)
            gEquip_Ext.Nodes.Item(indx).ImageKey = gEquip_Ext.Nodes.Item(indx).ImageKey.Replace("-", String.Empty)
            gEquip_Ext.Nodes.Item(indx).ImageKey = gEquip_Ext.Nodes.Item(indx).ImageKey.Replace(".", String.Empty)
            gEquip_Ext.Nodes.Item(indx).ImageKey = gEquip_Ext.Nodes.Item(indx).ImageKey.Replace("_", String.Empty)
        Next

        For indx As Integer = 0 To gEquip_Acc_PAZC.Nodes.Count - 1
            gEquip_Acc_PAZC.Nodes.Item(indx).ImageKey = gEquip_Acc_PAZC.Nodes.Item(indx).ImageKey.Replace("+", String.Empty)
            gEquip_Acc_PAZC.Nodes.Item(indx).ImageKey = gEquip_Acc_PAZC.Nodes.Item(indx).ImageKey.Replace("-", String.Empty)
        Next

    End Sub

    ''' <summary>
    ''' Sets each group's "+" mark from its children. PAZC is computed before the accessory group
    ''' and that one before the root, because each parent reads its children's marks. The root gets
    ''' "+" only when ZALROVIO, controllers, extensions and accessories are all "+".
    ''' </summary>
    Public Sub pCheckDevGroupLinkStatus()

        If fbAllChildrenOnline(gEquip_ZALROVIO) Then
            pSetDeviceLinkStatus(gEquip_ZALROVIO.Name, True, True)
        Else
            pSetDeviceLinkStatus(gEquip_ZALROVIO.Name, False, False)
        End If

        If fbAllChildrenOnline(gEquip_Ctrl) Then
            pSetDeviceLinkStatus(gEquip_Ctrl.Name, True, True)
        Else
            pSetDeviceLinkStatus(gEquip_Ctrl.Name, False, False)
        End If

        If fbAllChildrenOnline(gEquip_Ext) Then
            pSetDeviceLinkStatus(gEquip_Ext.Name, True, True)
        Else
            pSetDeviceLinkStatus(gEquip_Ext.Name, False, False)
        End If

        ' linked False with online True still takes the plain online branch, so the PAZC group
        ' ends in "+" just like the other groups.
        If fbAllChildrenOnline(gEquip_Acc_PAZC) Then
            pSetDeviceLinkStatus(gEquip_Acc_PAZC.Name, False, True)
        Else
            pSetDeviceLinkStatus(gEquip_Acc_PAZC.Name, False, False)
        End If

        ' The accessory group's only child is the PAZC group, so it follows that group's mark.
        If fbAllChildrenOnline(gEquip_Acc) Then
            pSetDeviceLinkStatus(gEquip_Acc.Name, True, True)
        Else
            pSetDeviceLinkStatus(gEquip_Acc.Name, False, False)
        End If

        If fbAllChildrenOnline(gEquip_Root) Then
            pSetDeviceLinkStatus(gEquip_Root.Name, True, True)
        Else
            pSetDeviceLinkStatus(gEquip_Root.Name, False, False)
        End If

    End Sub


#Region "ZALROVIO"

    ''' <summary>
    ''' Both microphone kinds go under the ZALROVIO group, told apart by their base image key.
    ''' </summary>
    Public Sub pAddVAMic(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "DEVmicEitem", gEquip_ZALROVIO)
    End Sub

    Public Sub pRemoveVAMic(ByVal key As String)
        ' RemoveByKey only looks at direct children of the ZALROVIO group. Group status is not
        ' recomputed here.
        gEquip_ZALROVIO.Nodes.RemoveByKey(key)
    End Sub

    ''' <summary>
    ''' Inserted in name order, sharing the ZALROVIO group with the VA microphones.
    ''' </summary>
    Public Sub pAddPAMic(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "DEVmicPAitem", gEquip_ZALROVIO)
    End Sub

    ''' <summary>
    ''' Same call as pRemoveVAMic, so either one removes any direct child of the ZALROVIO group with
    ''' that key.
    ''' </summary>
    Public Sub pRemovePAMic(ByVal key As String)
        gEquip_ZALROVIO.Nodes.RemoveByKey(key)
    End Sub

#End Region

#Region "Systems"

    ''' <summary>
    ''' Empties the controller group without recomputing group marks, unlike pClearTreeEquipment.
    ''' </summary>
    Public Sub pClearControllers()
        gEquip_Ctrl.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Controllers are appended in call order, since pAddNode does not sort children of the
    ''' controller group.
    ''' </summary>
    Public Sub pAddController(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "DEVctrlItem", gEquip_Ctrl)
    End Sub

    ''' <summary>
    ''' A backup controller shares the group and the context menu of a controller; only its base
    ''' image key differs.
    ''' </summary>
    Public Sub pAddControllerBackup(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "DEVctrlBackupItem", gEquip_Ctrl)
    End Sub

    Public Sub pRemoveController(ByVal key As String)
        gEquip_Ctrl.Nodes.RemoveByKey(key)
    End Sub

#End Region

#Region "Extensions"

    ''' <summary>
    ''' Empties the extensions group only; group marks are left as they were.
    ''' </summary>
    Public Sub pClearExtensions()
        gEquip_Ext.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Extensions are kept sorted by name under the extensions group.
    ''' </summary>
    Public Sub pAddExtension(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "DEVextItem", gEquip_Ext)
    End Sub

    Public Sub pRemoveExtension(ByVal key As String)
        gEquip_Ext.Nodes.RemoveByKey(key)
    End Sub

#End Region

#Region "Accessory PA Zone Controller"

    ''' <summary>
    ''' Empties the PA zone controller group only; group marks are left as they were.
    ''' </summary>
    Public Sub pClearPAZCtrl()
        gEquip_Acc_PAZC.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Sorted by name under the PA zone controller group, whose nodes get the remove-only context
    ''' menu.
    ''' </summary>
    Public Sub pAddPAZCtrl(ByVal name As String, ByVal key As String, ByVal type As String)
        pAddNode(name, key, type, "DEVaccPAZCitem", gEquip_Acc_PAZC)
    End Sub

    Public Sub pRemovePAZCtrl(ByVal key As String)
        gEquip_Acc_PAZC.Nodes.RemoveByKey(key)
    End Sub

#End Region

    ''' <summary>
    ''' The model passed is always the first entry of COMBO_OPS_SYS_CTRL_MODELS, not a selection;
    ''' the address comes from the shared address box.
    ''' </summary>
    Private Sub tsmiAddCtrl_Click(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseAddNewEquipment("neomaster", tsmiDeviceIP.Text, COMBO_OPS_SYS_CTRL_MODELS(0))
    End Sub

    ''' <summary>
    ''' Passes the address box text and the extension combo text as they stand when the item is
    ''' clicked.
    ''' </summary>
    Private Sub tsmiAddExt_Click(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseAddNewEquipment("neoextension", tsmiDeviceIP.Text, tsmiComboNeoExtensionModels.Text)
    End Sub

    ''' <summary>
    ''' Microphone, RCP and PAZC additions pass a device kind string with empty address and model.
    ''' </summary>
    Private Sub tsmiAddFP_Click(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseAddNewEquipment("vapmic", "", "")
    End Sub

    Private Sub tsmiAddRCP_Click(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseAddNewEquipment("rcp", "", "")
    End Sub

    Private Sub tsmiAddMPS_Click(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseAddNewEquipment("mpsmic", "", "")
    End Sub

    Private Sub tsmiAddPAZC_Click(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseAddNewEquipment("pazc", "", "")
    End Sub

    ''' <summary>
    ''' sender.Tag holds the Name of the node that was right-clicked, set when the menu was built;
    ''' it is read late-bound.
    ''' </summary>
    Private Sub tsmiRemoveDevice_Click(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseRemoveEquipment(sender.tag)
    End Sub

    ''' <summary>
    ''' Tag holds a device or the controller group Name, depending on which node opened the menu.
    ''' </summary>
    Private Sub tsmiResetNEOdevice_Click(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseResetNEOdevice(sender.tag)
    End Sub

    ''' <summary>
    ''' Passes the item's Tag, read late-bound, to the eCloud link event.
    ''' </summary>
    Private Sub tsmiCopyECloudLink_Click(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseECloudGetDeviceLink(sender.tag)
    End Sub

#End Region

End Class

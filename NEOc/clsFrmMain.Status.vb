' Keeps the main window in step with application state: a drag-resize grip, menu and toolbar
' enablement for an open or closed project filtered by the current profile's permissions, the
' active tree view and its property filters, status LED labels, localized texts and a bottom-bar
' info line. pSetMainFormStatus is the entry point for project state. It stores _mainFormStatus
' first, because pUpdateMainFormStatus and SetMainFormView both read that field. The three view
' panels are shared state: ProjectOpen hides them all, then SetMainFormView shows one tree and,
' through ShowItemFilters, the property panel. LED setters all go through pSetStatusLed, and the
' extra-info setters write into _extraInfoTexts before pUpdateExtraInfo rebuilds the label.
Imports NEOc.General
Imports NEOc.mdlMain
Imports NEOc.clsNEOcGUI

Partial Public Class clsFrmMain
    Inherits Form

    ''' <summary>
    ''' Starts a manual resize from the grip only when the window is in Normal state, so a maximized
    ''' or minimized window cannot be dragged by it. Cursor position is read in screen coordinates,
    ''' so the deltas in MouseMove do not depend on the grip moving with the form.
    ''' </summary>
    Private Sub pnlBottomBarResize_MouseDown(sender As Object, e As MouseEventArgs) Handles pbxWindowResize.MouseDown
        If Me.WindowState = FormWindowState.Normal Then
            ' _dragging is the flag that MouseMove and MouseUp check, and it pairs the composited
            ' style switched on here with the switch-off in MouseUp.
            _dragging = True
            _mousex = Cursor.Position.X
            _mousey = Cursor.Position.Y
            _initialWidth = Me.Width
            _initialHeight = Me.Height

            ' Composited painting is on only for the length of the drag.
            Call turnOn_WS_EX_COMPOSITED()
        End If
    End Sub

    Private Sub pnlBottomBarResize_MouseMove(sender As Object, e As MouseEventArgs) Handles pbxWindowResize.MouseMove
        If _dragging Then
            ' New size is the starting size plus how far the cursor has moved since MouseDown.
            ' Example: start at 800x600 with the cursor at (1000,700); with the cursor now at
            ' (1050,680) the size becomes 850x580.
            Dim width As Integer = _initialWidth + Cursor.Position.X - _mousex
            Dim height As Integer = _initialHeight + Cursor.Position.Y - _mousey
            Me.Size = New Size(width, height)
        End If
    End Sub

    Private Sub pnlBottomBarResize_MouseUp(sender As Object, e As MouseEventArgs) Handles pbxWindowResize.MouseUp
        If _dragging Then
            ' Clearing the flag first stops any later MouseMove from resizing. The style is turned
            ' off only if a drag was started, matching the single turn-on in MouseDown.
            _dragging = False

            Call turnOff_WS_EX_COMPOSITED()
        End If
    End Sub

    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    End Sub

    'Actualiza el estado del GUI en función del estado de la aplicacion
    Private Sub pUpdateMainFormStatus()
        ' The three preferences items depend only on the profile permission, not on project state,
        ' so they are set before the Select.
        mnuPrincipalToolsPreferences.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.Preferences)
        mnuPrincipalToolsImportPreferences.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.Preferences)
        mnuPrincipalToolsExportPreferences.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.Preferences)

        ' Only ProjectClosed and ProjectOpen are handled. Any other status leaves the controls as
        ' they were, apart from the preference items above.
        Select Case _mainFormStatus
            Case MainFormStatus.ProjectClosed
                ' Closed state hides the split container and disables every project-dependent
                ' item, while New, Open, Exit, About, Support and Update stay available. Device
                ' update is still gated only by DEV_Conf.
                scMain.Visible = False

                mnuPrincipalProjectNew.Enabled = True   'Siempre se puede cerrar una aplicacion abierta
                btnNewPrj.Enabled = True
                mnuPrincipalProjectOpen.Enabled = True  'Siempre se puede abrir una aplicacion cerrada
                btnOpenPrj.Enabled = True
                mnuPrincipalProjectClose.Enabled = False    'No se puede cerrar una aplicacion que esta cerrada 
                mnuPrincipalProjectSave.Enabled = False
                btnSavePrj.Enabled = False
                mnuPrincipalProjectSaveAs.Enabled = False
                mnuPrincipalProjectPrint.Enabled = False
                btnPrintPrj.Enabled = False
                mnuPrincipalProjectPrintToFile.Enabled = False
                mnuPrincipalProjectExit.Enabled = True  'Siempre se puede cerrar la applicacion
                mnuPrincipalView.Enabled = False
                btnHideSelectionFilters.Enabled = False
                btnHideSystemTree.Enabled = False
                btnPAVAview.Enabled = False
                btnSystemDevicesView.Enabled = False
                btnGoMicsPA.Enabled = False
                btnGoMicsVA.Enabled = False
                btnGoMsg.Enabled = False
                btnGoEvents.Enabled = False
                btnGoZones.Enabled = False
                btnGoController.Enabled = False
                btnGoExtensions.Enabled = False
                btnGoMics.Enabled = False
                btnGoPAZC.Enabled = False
                mnuPrincipalToolsImportSystem.Enabled = False
                mnuPrincipalToolsExportSystem.Enabled = False
                mnuPrincipalToolsUnlinkSystem.Enabled = False
                mnuPrincipalToolsSearchSystemDevices.Enabled = False
                btnDiscover.Enabled = False
                mnuPrincipalToolsUpdateDevices.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
                mnuPrincipalToolsExportEvents.Enabled = False
                mnuPrincipalToolsImportEvents.Enabled = False
                mnuPrincipalToolsResetEvents.Enabled = False
                mnuPrincipalToolsDownloadProjectBackup.Enabled = False
                mnuPrincipalToolsUploadProjectBackup.Enabled = False
                mnuPrincipalToolsRemoveProjectBackup.Enabled = False
                mnuPrincipalHelpAbout.Enabled = True
                mnuPrincipalHelpHelp.Enabled = False
                mnuPrincipalHelpSupport.Enabled = True
                mnuPrincipalHelpUpdate.Enabled = True
                btnUploadAudioFiles.Enabled = False

                ' All edit-mode buttons are disabled, which also turns the edit-mode LED off.
                ' pSetAllLeds then marks every LED as undefined.
                pSetEventsEditModeControlsState(False, False)

                pSetAllLeds(LedState.ledUndefined)
            Case MainFormStatus.ProjectOpen
                ' All three panels are hidden here. The caller pSetMainFormStatus then calls
                ' SetMainFormView, which shows one tree and the property panel.
                scMain.Visible = True
                viewEquipment.Hide()
                viewPAVA.Hide()
                viewProps.Hide()

                mnuPrincipalProjectNew.Enabled = True   'Siempre se puede cerrar una aplicacion abierta
                btnNewPrj.Enabled = True
                mnuPrincipalProjectOpen.Enabled = True  'Siempre se puede abrir una aplicacion cerrada
                btnOpenPrj.Enabled = True
                mnuPrincipalProjectClose.Enabled = True

                ' Save, Save As and the save button follow PRJ_Save. Audio upload follows
                ' PAS_Conf, system export follows PRJ_Upload, and event export, import and reset
                ' follow VAS_Conf.
                mnuPrincipalProjectSave.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.PRJ_Save)
                btnSavePrj.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.PRJ_Save)
                mnuPrincipalProjectSaveAs.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.PRJ_Save)
                mnuPrincipalProjectPrint.Enabled = True
                btnPrintPrj.Enabled = True
                mnuPrincipalProjectPrintToFile.Enabled = True
                mnuPrincipalProjectExit.Enabled = True  'Siempre se puede cerrar la applicacion
                mnuPrincipalView.Enabled = True
                btnHideSelectionFilters.Enabled = True
                btnHideSystemTree.Enabled = True
                btnGoEvents.Enabled = True
                btnGoZones.Enabled = True
                btnGoMicsPA.Enabled = True
                btnGoMicsVA.Enabled = True
                btnGoMsg.Enabled = True
                mnuPrincipalViewVAS.Enabled = True
                mnuPrincipalViewPAS.Enabled = True
                mnuPrincipalViewDevices.Enabled = True
                btnPAVAview.Enabled = True
                btnSystemDevicesView.Enabled = True
                btnGoExtensions.Enabled = True
                btnGoMics.Enabled = True
                btnGoPAZC.Enabled = True
                btnUploadAudioFiles.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf)

                mnuPrincipalToolsImportSystem.Enabled = True
                mnuPrincipalToolsExportSystem.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.PRJ_Upload)
                ' Unlink stays off until pSetSystemLinked(True) is called.
                mnuPrincipalToolsUnlinkSystem.Enabled = False
                mnuPrincipalToolsSearchSystemDevices.Enabled = True
                btnDiscover.Enabled = True
                mnuPrincipalToolsUpdateDevices.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
                mnuPrincipalToolsExportEvents.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
                mnuPrincipalToolsImportEvents.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
                mnuPrincipalToolsResetEvents.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)

                ' Backup items depend on whether a system controller is defined, so that choice is
                ' made in a separate method.
                pUpdateProjectBackupFileMenuOptions()

                mnuPrincipalHelpAbout.Enabled = True
                mnuPrincipalHelpSupport.Enabled = True
                mnuPrincipalHelpUpdate.Enabled = True

                ' An open project starts with its LEDs off rather than undefined. The edit-mode
                ' buttons are usable only with DEV_Conf, and edit mode starts inactive.
                pSetAllLeds(LedState.ledOff)
                pSetEventsEditModeControlsState(currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf), False)
        End Select
    End Sub

    Sub pUpdateProjectBackupFileMenuOptions()
        ' Download, upload and remove of backups need a defined system controller and PRJ_Upload.
        ' The backup-controller sub-items are shown only when one is defined. The Else branch
        ' changes only enablement, so their visibility keeps whatever the last defined-controller
        ' call set.
        If Sistema.SysStatus.SysCtrlDefined Then
            mnuPrincipalToolsDownloadProjectBackup.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.PRJ_Upload)
            mnuPrincipalToolsUploadProjectBackup.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.PRJ_Upload)
            mnuPrincipalToolsRemoveProjectBackup.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.PRJ_Upload)
            mnuPrincipalToolsDownloadProjectBackupBackup.Visible = Sistema.SysStatus.SysCtrlBackupDefined
            mnuPrincipalToolsUploadProjectBackupBackup.Visible = Sistema.SysStatus.SysCtrlBackupDefined
            mnuPrincipalToolsRemoveProjectBackupBackup.Visible = Sistema.SysStatus.SysCtrlBackupDefined
        Else
            mnuPrincipalToolsDownloadProjectBackup.Enabled = False
            mnuPrincipalToolsUploadProjectBackup.Enabled = False
            mnuPrincipalToolsRemoveProjectBackup.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' btnGoController is handled on its own because ProjectClosed disables it and ProjectOpen
    ''' leaves it untouched in pUpdateMainFormStatus.
    ''' </summary>
    Sub pEnableBtnGoController(enable As Boolean)
        btnGoController.Enabled = enable
    End Sub

    'Actualiza las vistas con el estado del GUI en función del estado de la aplicacion
    Public Sub pSetMainFormStatus(status As MainFormStatus)
        ' Work is done only on a real change, so repeated calls with the same status do not reset
        ' the view or the tree colours.
        Dim update As Boolean = False
        If _mainFormStatus <> status Then update = True

        ' Stored before pUpdateMainFormStatus and SetMainFormView run, since both read
        ' _mainFormStatus and SetMainFormView exits unless it is ProjectOpen.
        _mainFormStatus = status

        If update Then
            pUpdateMainFormStatus()

            If status = MainFormStatus.ProjectOpen Then
                ' Opening a project always lands on the Equipment view. With updt False, the
                ' filters still refresh if CurrentView was not already Equipment.
                SetMainFormView(MainFormView.Equipment, False)
            Else
                ' Any status other than ProjectOpen resets both tree backgrounds to the unlinked
                ' colour.
                pSetSystemLinkedAndConnected(MainFormLinkStatus.Unlinked)
            End If
        End If
    End Sub

    Public Sub pSetEnabled(st As Boolean)
        ' Static keeps the count between calls for this form, so disable requests nest. Each False
        ' adds one and each True removes one, never going below zero, and the form stays disabled
        ' while the count is above zero. Example: False, False, True leaves the count at 1 and the
        ' form disabled; a second True brings it to 0 and re-enables the form. A True with the
        ' count already at 0 is ignored.
        Static counter As Integer = 0

        Dim old_state As Integer = counter
        If st = False Then
            counter += 1    'Disable request
        Else
            If counter > 0 Then
                counter -= 1    'Enable request
            End If
        End If

        ' Enabled is changed only when the count actually changed and the form is not already in
        ' the target state.
        If old_state <> counter Then    'state change
            If counter = 0 Then
                If Me.Enabled = False Then
                    Me.Enabled = True

                    Exit Sub
                End If
            Else
                If Me.Enabled Then
                    Me.Enabled = False

                    Exit Sub
                End If
            End If
        End If
    End Sub

    Public Sub pSetSystemLinked(lnk As Boolean)
        ' Import is possible only while unlinked, export only while unlinked and with PRJ_Upload,
        ' and Unlink only while linked. The event items follow VAS_Conf whatever the link state.
        mnuPrincipalToolsImportSystem.Enabled = Not lnk
        mnuPrincipalToolsExportSystem.Enabled = (Not lnk) And currentProfile.fbGetPermission(clsUserProfile.appPermissions.PRJ_Upload)
        mnuPrincipalToolsUnlinkSystem.Enabled = lnk
        mnuPrincipalToolsExportEvents.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
        mnuPrincipalToolsImportEvents.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
        mnuPrincipalToolsResetEvents.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
    End Sub

    Public Sub pSetSystemLinkedAndConnected(st As MainFormLinkStatus)
        Select Case st
            Case MainFormLinkStatus.Unlinked
                ' Only the equipment tree's colour is compared. Both trees are always set together
                ' here, so that one colour stands for both, and the guard skips repainting when
                ' nothing changed.
                If viewEquipment.tvEquipment.BackColor <> VIEW_BACK_COLOR_UNLINKED Then
                    viewEquipment.tvEquipment.BackColor = VIEW_BACK_COLOR_UNLINKED
                    viewPAVA.tvPAVA.BackColor = VIEW_BACK_COLOR_UNLINKED
                End If
            Case MainFormLinkStatus.LinkedAndDisconnected
                If viewEquipment.tvEquipment.BackColor <> VIEW_BACK_COLOR_LINKED_AND_DISCONNECTED Then
                    viewEquipment.tvEquipment.BackColor = VIEW_BACK_COLOR_LINKED_AND_DISCONNECTED
                    viewPAVA.tvPAVA.BackColor = VIEW_BACK_COLOR_LINKED_AND_DISCONNECTED
                End If
            Case MainFormLinkStatus.LinkedAndConnected
                If viewEquipment.tvEquipment.BackColor <> VIEW_BACK_COLOR_LINKED_AND_CONNECTED Then
                    viewEquipment.tvEquipment.BackColor = VIEW_BACK_COLOR_LINKED_AND_CONNECTED
                    viewPAVA.tvPAVA.BackColor = VIEW_BACK_COLOR_LINKED_AND_CONNECTED
                End If
        End Select
    End Sub

    Public Sub pSetEventsEditModeControlsState(enabled As Boolean, editActive As Boolean)
        ' When disabled, all three buttons and the toolstrip edit mode are turned off whatever
        ' editActive says. When enabled, Enter is available only outside edit mode and the two
        ' Exit buttons only inside it.
        If enabled = False Then
            btnEnterEditMode.Enabled = enabled
            btnExitEditModeConfirm.Enabled = enabled
            btnExitEditModeDiscard.Enabled = enabled

            viewProps.tsEventEditMode.pEnableEditMode(enabled)
        Else
            btnEnterEditMode.Enabled = Not editActive
            btnExitEditModeConfirm.Enabled = editActive
            btnExitEditModeDiscard.Enabled = editActive

            viewProps.tsEventEditMode.pSetEditMode(editActive)
        End If

        ' The edit-mode LED is lit only when the controls are enabled and edit mode is active.
        If enabled And editActive Then
            pSetEventsEditModeState(LedState.ledOn)
        Else
            pSetEventsEditModeState(LedState.ledOff)
        End If
    End Sub

    Public Sub UpdateCurrentMainFormView()
        ' Forces a filter refresh for the view already shown.
        SetMainFormView(CurrentView, True)
    End Sub

    Public Sub SetMainFormView(vw As MainFormView, Optional updt As Boolean = False)
        ' Views exist only for an open project, so with any other status the call does nothing.
        If _mainFormStatus <> MainFormStatus.ProjectOpen Then Exit Sub

        Dim update As Boolean = False
        ' update tells the filter view to refresh. It is true when the caller forces it or when
        ' switching to a different view.
        If updt Or CurrentView <> vw Then update = True

        Select Case vw
            Case MainFormView.PAVA
                mnuPrincipalViewPAVA.Checked = True
                mnuPrincipalViewDevices.Checked = False

                btnPAVAview.Checked = True
                btnSystemDevicesView.Checked = False

                viewEquipment.Hide()

                viewPAVA.Show()

                CurrentView = vw

                ' With no selection, the first root node is selected, so the tree needs at least
                ' one root node here. Setting SelectedNode raises the tree's selection events
                ' before the filters are shown below.
                If viewPAVA.tvPAVA.SelectedNode Is Nothing Then     'Primer nodo seleccionado para mejorar la 1ª peticion de refresco
                    viewPAVA.tvPAVA.SelectedNode = viewPAVA.tvPAVA.Nodes(0)
                End If

                ' The node's Tag is passed as the item type and its Name as the key. A node with
                ' an empty Name hides the property panel.
                ShowItemFilters(viewPAVA.tvPAVA.SelectedNode.Tag, viewPAVA.tvPAVA.SelectedNode.Name, update)
            Case MainFormView.Equipment
                mnuPrincipalViewDevices.Checked = True
                mnuPrincipalViewPAVA.Checked = False

                btnSystemDevicesView.Checked = True
                btnPAVAview.Checked = False

                viewPAVA.Hide()

                viewEquipment.Show()

                CurrentView = vw

                If viewEquipment.tvEquipment.SelectedNode Is Nothing Then     'Primer nodo seleccionado para mejorar la 1ª peticion de refresco
                    viewEquipment.tvEquipment.SelectedNode = viewEquipment.tvEquipment.Nodes(0)
                End If

                ' Same steps as the PAVA case, mirrored for the equipment tree.
                ShowItemFilters(viewEquipment.tvEquipment.SelectedNode.Tag, viewEquipment.tvEquipment.SelectedNode.Name, update)
        End Select
    End Sub

    Public Sub ShowItemFilters(type As String, key As String, Optional update As Boolean = False)
        ' Ignored while no project is open. An empty key hides the whole property panel instead of
        ' showing empty filters.
        If _mainFormStatus = MainFormStatus.ProjectClosed Then Exit Sub

        If key = String.Empty Then
            viewProps.Hide()
            Exit Sub
        End If

        viewProps.Show()
        viewProps.viewFilters.Show()
        viewProps.viewFilters.setFilters(type, key, update)
    End Sub

    Public Sub ClearFilters()
        ' Skipped when the filter view has not been created.
        If viewProps.viewFilters IsNot Nothing Then
            viewProps.viewFilters.pClearFilterList()
        End If
    End Sub

    Public Sub pUpdateLanguage()
        ' Texts are re-read from the string resources, so calling this after a UI language change
        ' relabels the menus and tool tips. Items that open a dialog get the ellipsis resource
        ' appended.
        mnuPrincipalProject.Text = My.Resources.StringResources.Proyecto
        mnuPrincipalProjectNew.Text = My.Resources.StringResources.Nuevo
        mnuPrincipalProjectOpen.Text = My.Resources.StringResources.Abrir & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalProjectClose.Text = My.Resources.StringResources.Cerrar
        mnuPrincipalProjectPrint.Text = My.Resources.StringResources.Imprimir & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalProjectPrintToFile.Text = My.Resources.StringResources.ImprimirAFichero & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalRecentProjects.Text = My.Resources.StringResources.ProyectosRecientes & "..."
        mnuPrincipalProjectSave.Text = My.Resources.StringResources.Guardar
        mnuPrincipalProjectSaveAs.Text = My.Resources.StringResources.GuardarComo & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalProjectChangeConnectionModeTool.Text = My.Resources.StringResources.eCloudCambiarModoDeTrabajo
        mnuPrincipalProjectExit.Text = My.Resources.StringResources.Salir
        mnuPrincipalProjectRestart.Text = My.Resources.StringResources.CerrarSesion

        mnuPrincipalView.Text = My.Resources.StringResources.Vista
        mnuPrincipalViewVAS.Text = My.Resources.StringResources.VAS
        mnuPrincipalViewPAS.Text = My.Resources.StringResources.PAS
        mnuPrincipalViewPAVA.Text = My.Resources.StringResources.PAVAsystem
        mnuPrincipalViewDevices.Text = My.Resources.StringResources.EquiposDelSistema
        mnuPrincipalViewHideShowSystemTree.Text = My.Resources.StringResources.ArbolDelSistemaOcultar
        mnuPrincipalViewHideShowSelectionFilters.Text = My.Resources.StringResources.FiltrosDeSeleccionOcultar

        mnuPrincipalTools.Text = My.Resources.StringResources.Herramientas
        mnuPrincipalToolsImportSystem.Text = My.Resources.StringResources.ImportarSistema
        mnuPrincipalToolsExportSystem.Text = My.Resources.StringResources.ExportarSistema & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsUnlinkSystem.Text = My.Resources.StringResources.DesenlazarSistema
        mnuPrincipalToolsSearchSystemDevices.Text = My.Resources.StringResources.BuscarEquipos & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsUpdateDevices.Text = My.Resources.StringResources.ActualizarEquipos & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsExportEvents.Text = My.Resources.StringResources.EventosGuardarEnFichero & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsImportEvents.Text = My.Resources.StringResources.EventosCargarDesdeFichero & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsResetEvents.Text = My.Resources.StringResources.EventosBorrarTodo
        mnuPrincipalToolsPreferences.Text = My.Resources.StringResources.Preferencias & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsImportPreferences.Text = My.Resources.StringResources.ImportarPreferencias & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsExportPreferences.Text = My.Resources.StringResources.ExportarPreferencias & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsUploadProjectBackup.Text = My.Resources.StringResources.SubirBackupDeProyecto & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsDownloadProjectBackup.Text = My.Resources.StringResources.DescargarBackupDeProyecto & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalToolsRemoveProjectBackup.Text = My.Resources.StringResources.EliminarBackupDeProyecto & My.Resources.StringResources.PuntosSuspensivos

        ' The Main and Backup sub-items under each of the three backup menus share the same two
        ' labels.
        mnuPrincipalToolsUploadProjectBackupMain.Text = My.Resources.StringResources.ControladorPrincipal
        mnuPrincipalToolsDownloadProjectBackupMain.Text = My.Resources.StringResources.ControladorPrincipal
        mnuPrincipalToolsRemoveProjectBackupMain.Text = My.Resources.StringResources.ControladorPrincipal
        mnuPrincipalToolsDownloadProjectBackupBackup.Text = My.Resources.StringResources.ControladorBackup
        mnuPrincipalToolsUploadProjectBackupBackup.Text = My.Resources.StringResources.ControladorBackup
        mnuPrincipalToolsRemoveProjectBackupBackup.Text = My.Resources.StringResources.ControladorBackup

        mnuPrincipalHelp.Text = My.Resources.StringResources.Ayuda
        mnuPrincipalHelpHelp.Text = My.Resources.StringResources.Ayuda & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalHelpSupport.Text = My.Resources.StringResources.Soporte & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalHelpAbout.Text = My.Resources.StringResources.AcercaDe & My.Resources.StringResources.PuntosSuspensivos
        mnuPrincipalHelpUpdate.Text = My.Resources.StringResources.Actualizar

        ' Toolbar buttons get tool tips rather than visible text.
        btnNewPrj.ToolTipText = My.Resources.StringResources.NuevoProyecto
        btnOpenPrj.ToolTipText = My.Resources.StringResources.AbrirProyecto
        btnSavePrj.ToolTipText = My.Resources.StringResources.GuardarProyecto
        btnPrintPrj.ToolTipText = My.Resources.StringResources.ImprimirProyecto
        btnHideSystemTree.ToolTipText = My.Resources.StringResources.ArbolDelSistemaOcultar
        btnHideSelectionFilters.ToolTipText = My.Resources.StringResources.FiltrosDeSeleccionOcultar
        btnGoZones.ToolTipText = My.Resources.StringResources.Zonas
        btnGoEvents.ToolTipText = My.Resources.StringResources.Eventos
        btnGoMicsPA.ToolTipText = My.Resources.StringResources.MicrofonosPA
        btnGoMicsVA.ToolTipText = My.Resources.StringResources.MicrofonosVA
        btnGoMsg.ToolTipText = My.Resources.StringResources.Mensajes
        btnSystemDevicesView.ToolTipText = My.Resources.StringResources.EquiposDelSistema
        btnPAVAview.ToolTipText = My.Resources.StringResources.PAVAsystem
        btnDiscover.ToolTipText = My.Resources.StringResources.BuscarEquipos
        btnGoController.ToolTipText = My.Resources.StringResources.ControladorDelSistema
        btnGoExtensions.ToolTipText = My.Resources.StringResources.Extensiones
        btnGoMics.ToolTipText = My.Resources.StringResources.ACSIdispositivos
        btnGoPAZC.ToolTipText = My.Resources.StringResources.ControladoresZonasPA
        btnUploadAudioFiles.ToolTipText = My.Resources.StringResources.EnvioDeFicherosDeAudio
        btnEnterEditMode.ToolTipText = My.Resources.StringResources.EventosIniciarEdicion
        btnExitEditModeConfirm.ToolTipText = My.Resources.StringResources.EventosFinalizarEdicionConfirmar
        btnExitEditModeDiscard.ToolTipText = My.Resources.StringResources.EventosFinalizarEdicionDescartar
    End Sub

    Private Sub pSetStatusLed(led As Label, state As LedState, Optional on_color As System.Drawing.Color = Nothing)
        ' A missing label is ignored.
        If led Is Nothing Then Exit Sub

        ' An omitted on_color, or one passed as Nothing, equals Color.Empty and is replaced by
        ' COLOR_LED_ON. Callers such as the EMG and FLT setters pass their own colour instead.
        If on_color = Nothing Then on_color = COLOR_LED_ON

        ' The runtime type must be exactly Label, so a control derived from Label is left
        ' unchanged. Each state maps to one colour, and only ledOn uses on_color.
        If led.GetType Is GetType(Label) Then
            Select Case state
                Case LedState.ledOn
                    led.BackColor = on_color
                Case LedState.ledOff
                    led.BackColor = COLOR_LED_OFF
                Case LedState.ledUndefined
                    led.BackColor = COLOR_LED_UNDEFINED
            End Select
        End If
    End Sub

    Public Sub pSetSysCtrlDefined(state As LedState)
        ' Each setter below drives one LED label. Only EMG, FLT, DIS and UPDATING pass their own
        ' on colour.
        pSetStatusLed(_lblSysCtrl_Defined, state)
    End Sub

    Public Sub pSetSysCtrlAttached(state As LedState)
        pSetStatusLed(_lblSysCtrl_Attached, state)
    End Sub

    Public Sub pSetSysCtrlOnline(state As LedState)
        pSetStatusLed(_lblSysCtrl_Online, state)
    End Sub

    Public Sub pSetSysLinkState(state As LedState)
        pSetStatusLed(_lblSysLink_State, state)
    End Sub

    Public Sub pSetSysDataUpdated(state As LedState)
        pSetStatusLed(_lblSysData_Updated, state)
    End Sub

    Public Sub pSetEmgState(state As LedState)
        pSetStatusLed(_lblEMG_State, state, Color.OrangeRed)
    End Sub

    Public Sub pSetFltState(state As LedState)
        pSetStatusLed(_lblFLT_State, state, Color.Yellow)
    End Sub

    Public Sub pSetDisState(state As LedState)
        pSetStatusLed(_lblDIS_State, state, Color.Yellow)
    End Sub

    Public Sub pSetUpdatingState(state As LedState)
        pSetStatusLed(_lblUPDATING_State, state, Color.Yellow)
    End Sub

    Public Sub pSetMsgUploadState(state As LedState)
        pSetStatusLed(_lblMSGUPLOAD_State, state)
    End Sub

    Public Sub pSetEventsEditModeState(state As LedState)
        pSetStatusLed(_lblEventsEditMode_State, state)
    End Sub

    Private Sub pSetAllLeds(state As LedState)
        ' Sets every status LED to the same state, including the backup LED; the eCloud LED is
        ' left as it is.
        pSetStatusLed(_lblSysCtrl_Defined, state)
        pSetStatusLed(_lblSysCtrl_Attached, state)
        pSetStatusLed(_lblSysCtrl_Online, state)
        pSetStatusLed(_lblSysLink_State, state)
        pSetStatusLed(_lblSysData_Updated, state)
        pSetStatusLed(_lblEventsEditMode_State, state)
        ' The coloured LEDs go through their own setters so their specific on colours are kept.
        pSetEmgState(state)
        pSetFltState(state)
        pSetDisState(state)
        pSetUpdatingState(state)
        pSetMsgUploadState(state)
        pSetEventsEditModeState(state)
        pSetBackupState(state)
    End Sub

    Public Function pPrintProjectReport(doc As String) As Collection
        ' Returns a Collection keyed "state". It holds API_RESULT.OK when the report window was
        ' created and shown, or REPORT_VIEWER_ERROR when either step threw; the exception itself
        ' is not passed on.
        Dim ret As New Collection
        Dim cnfObject As New Process

        Try
            frmPrintProject = New clsFormReport

            ' frmPrintProject holds the report window after this call, and each print replaces it
            ' with a new instance.
            frmPrintProject.pShowWindow(doc)

            ret.Add(API_RESULT.OK, "state")
        Catch ex As Exception
            ret.Add(API_RESULT.REPORT_VIEWER_ERROR, "state")
        Finally
            ' The Process created at the start is disposed whatever the outcome.
            If cnfObject IsNot Nothing Then
                cnfObject.Dispose()
            End If
        End Try

        Return ret
    End Function

    Private Sub pUpdateExtraInfo()
        ' Slot 1 is the static base text and slot 0 the variable part, and only these two slots
        ' make up the label. Example: base "A" with variable "B" gives "A - B"; a blank base gives
        ' just "B"; a blank or Nothing variable gives just "A".
        _lblExtraInfo.Text = _extraInfoTexts(1) 'Texto base estático

        If _extraInfoTexts(0) Is Nothing OrElse _extraInfoTexts(0).Trim = String.Empty Then
            'No hay información para mostrar en la parte variable
        Else
            If _lblExtraInfo.Text.Trim <> String.Empty Then
                _lblExtraInfo.Text = _lblExtraInfo.Text & " - "
            End If
            _lblExtraInfo.Text = _lblExtraInfo.Text & _extraInfoTexts(0)
        End If

        ' The label is hidden whenever the combined text is blank.
        If _lblExtraInfo.Text.Trim = String.Empty Then
            _lblExtraInfo.Visible = False
        Else
            _lblExtraInfo.Visible = True
        End If
    End Sub

    Public Sub pHideMessageStorageValues()
        ' Empties the message-storage slot and rebuilds the label.
        _extraInfoTexts(extraInfoItems.msgStorage) = String.Empty
        pUpdateExtraInfo()
    End Sub

    ''' <summary>
    ''' prog is the bare percentage, so "40" is shown as "...: 40%". An empty string clears it.
    ''' </summary>
    Public Sub pSetUploadAudioFilesProgress(ByVal prog As String)
        ' An empty prog clears the slot, and the label is rebuilt either way.
        If prog <> String.Empty Then
            _extraInfoTexts(extraInfoItems.msgUploadProgress) = My.Resources.StringResources.ProgresoEnvioFicherosAudio & ": " & prog & "%"
        Else
            _extraInfoTexts(extraInfoItems.msgUploadProgress) = String.Empty
        End If
        pUpdateExtraInfo()
    End Sub

    ''' <summary>
    ''' Rebuilds Project > Recent Projects from the list, most recent first. Empty slots are left
    ''' out; each item's Tag holds the path that mnuPrincipalRecentProjectOpen_Click opens.
    ''' </summary>
    Public Sub pUpdateRecentProjects(ByVal prjs As String())
        ' Clearing first keeps repeated calls from piling up duplicate items.
        mnuPrincipalRecentProjects.DropDownItems.Clear()
        For Each prj As String In prjs
            ' Skips Nothing and empty entries.
            If String.IsNullOrEmpty(prj) Then Continue For
            Dim item As New ToolStripMenuItem(prj) With {.Tag = prj}
            AddHandler item.Click, AddressOf mnuPrincipalRecentProjectOpen_Click
            mnuPrincipalRecentProjects.DropDownItems.Add(item)
        Next
    End Sub

    Public Sub pShowBackupState(show As Boolean)
        ' Suspending layout lets both visibility changes settle in one layout pass.
        SuspendLayout()
        _lblBACKUP.Visible = show
        _lblBACKUP_State.Visible = show
        ResumeLayout()
    End Sub

    Public Sub pSetBackupState(state As LedState, Optional on_color As System.Drawing.Color = Nothing)
        ' on_color is passed straight through, so Nothing again falls back to the default on
        ' colour.
        pSetStatusLed(_lblBACKUP_State, state, on_color)
    End Sub

    Public Sub pShowECloudState(show As Boolean)
        ' Shows or hides the eCloud caption and its LED together, the same way as the backup
        ' indicator.
        SuspendLayout()
        _lblECloud.Visible = show
        _lblECloud_State.Visible = show
        ResumeLayout()
    End Sub

    Public Sub pSetECloudState(state As LedState)
        pSetStatusLed(_lblECloud_State, state)
    End Sub

End Class

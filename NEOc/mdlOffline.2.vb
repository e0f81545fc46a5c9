Imports System.Threading

Module mdlOffline

    ''' <summary>
    ''' An export to a device whose ETX firmware is above this value asks for confirmation first.
    ''' When showDialogs is False, the export goes on without asking.
    ''' </summary>
    Friend Const ETX_FW_EXPECTED As Integer = 304
    Friend Const ETX_FW_EXPECTED_STR As String = "v3.04.XX.XX"
    ''' <summary>
    ''' Lower bound. Versions below this value are rejected on export, and 0 turns the check off.
    ''' The _STR constant is only text shown to the user; the comparisons use the number.
    ''' </summary>
    Friend Const ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN As Integer = 140 'cada vez que se modifique algo en el programa que no sea compatible
    Friend Const ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN_STR As String = "v2.40.XX.XX"
    ''' <summary>
    ''' Upper bound. Versions equal to or above this value are rejected, and 0, the current value,
    ''' turns the check off.
    ''' </summary>
    Friend Const ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN As Integer = 0 'cuando ha sido modificado para realizar comprobaciones de compatibilitad
    Friend Const ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN_STR As String = ""

    Private currentEqKey As String = String.Empty

    ''' <summary>
    ''' Returns False only for a non-zero version outside the configured range. A version of 0
    ''' counts as compatible. Each bound is skipped when its constant is 0. With the current
    ''' constants, 139 gives False, and 140, 304 and 0 give True.
    ''' </summary>
    Friend Function fbCheckCompatibleEtxFirmware(ByVal etxFw As UInt16) As Boolean

        Dim compatible As Boolean = True

        If etxFw <> 0 Then
            If ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN > 0 And etxFw >= ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN Then compatible = False
            If ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN > 0 And etxFw < ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN Then compatible = False
        End If

        Return compatible

    End Function

    ''' <summary>
    ''' Import. When the master is a NeoPlus, it is brought online without update only to confirm
    ''' that it connects and gets on date. It is then taken back offline before
    ''' hGui_ChangeSystemLinkState links from Offline. Does nothing when the system is already
    ''' linked.
    ''' </summary>
    Friend Sub hGui_ImportSystemFromProject()

        ' Counts the one-second sleeps in the connection wait. It is compared with 5 before each
        ' increment and set back to 0 after a Yes, so the Byte never goes above 5.
        Dim connNeoMasterRetries As Byte = 0
        ' Uses the same counting scheme for the on-date wait. It is kept apart from the connection
        ' counter so that a slow connection does not shorten the on-date wait that follows it.
        Dim onDateMasterRetries As Byte = 0
        ' Each flag is set only when the user answers No to a retry prompt. Either one makes the
        ' sub take both controllers offline and return before hGui_ChangeSystemLinkState is
        ' called, so nothing gets linked.
        Dim connectionErrorMaster As Boolean = False
        Dim onDateErrorMaster As Boolean = False
        Dim neoMaster As NEO = Nothing
        Dim neoBackup As NEO = Nothing

        ' Already linked to the NeoPlus; there is nothing to import.
        If General.Sistema.WorkMode <> Sys.WorkingMode.NEOcLinkedToNeoPlus Then

            ' When the project has no master, nothing below runs and no message is shown.
            ' hGui_ChangeSystemLinkState, by contrast, shows the NoHayNeoMaster warning in that
            ' case.
            neoMaster = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL)

            If Not neoMaster Is Nothing Then

                ' May be Nothing. Every use below tests it first, and both waits accept the master
                ' alone when no backup exists.
                neoBackup = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP)

                If General.Sistema.EventEditActive Then
                    ' Yes and No both leave event edit mode, with a different flag; anything else
                    ' aborts before any device is touched.
                    Select Case clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "")
                        Case DialogResult.Yes
                            mdlEvents.hGui_ExitEventsEditMode(True)
                        Case DialogResult.No
                            mdlEvents.hGui_ExitEventsEditMode(False)
                        Case Else
                            Exit Sub
                    End Select
                    ' Reached only after Yes or No, because any other answer has already left the
                    ' sub. Events edit mode is therefore closed before any controller is brought
                    ' online.
                    clsNEOcGUI.pHideWaitDialog()
                End If

                'Change device working mode
                If neoMaster.IsNeoPlus Then

                    ' Brings the master online without update and passes the lower compatibility
                    ' bound as the last argument. Every call here that brings a device online
                    ' without exporting uses this same argument form. A master that is not NeoPlus
                    ' skips this whole block and goes straight to the link call.
                    neoMaster.DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)
                    ' The backup is brought online as well, because the wait below ends as soon as
                    ' either controller reports Connected.
                    If Not neoBackup Is Nothing Then neoBackup.DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)

                    ' The loop ends as soon as the master or the backup is connected. After 5
                    ' one-second sleeps it asks whether to retry, and Yes restarts the count.
                    While Not neoMaster.DLLReference.Connected AndAlso (neoBackup Is Nothing OrElse Not neoBackup.DLLReference.Connected)

                        ' Trace: the count starts at 0 and reaches 5 after five sleeps. On the
                        ' sixth pass the prompt appears. Yes sets the count to 0, and the
                        ' increment below makes it 1 in the same pass, so the next prompt also
                        ' comes after five sleeps, about every 5 s.
                        If connNeoMasterRetries = 5 Then
                            If clsNEOcGUI.frmDialog.ShowDialog(mdlOEM.STR_APP_NAME,
                                                               My.Resources.StringResources.ErrorControladorSistemaNoConexion & vbNewLine &
                                                               My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo,
                                                               clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question,
                                                               "", "", "", "", 1, False, False, "", False) = DialogResult.Yes Then
                                connNeoMasterRetries = 0
                            Else
                                ' Exit While leaves the loop before the increment and the sleep,
                                ' so a No takes effect at once and the offline step below runs
                                ' without another delay.
                                connectionErrorMaster = True
                                Exit While
                            End If
                        End If

                        connNeoMasterRetries += 1
                        ' The calling thread sleeps without pumping messages. The window therefore
                        ' does not repaint while this wait lasts, which can be up to five seconds
                        ' between prompts.
                        Thread.Sleep(1000)

                    End While

                    If connectionErrorMaster Then

                        ' The connection attempt failed, so both controllers are taken back
                        ' offline before leaving.
                        neoMaster.DLLReference.pSetOffline(False)
                        If Not neoBackup Is Nothing Then neoBackup.DLLReference.pSetOffline(False)

                        ' Returning here skips the link call. WorkMode and the link state of both
                        ' controllers stay exactly as they were before the import started.
                        Exit Sub

                    End If

                    ' Same retry scheme as the connection wait, for the on-date state.
                    While neoMaster.DLLReference.OnDate = False AndAlso (neoBackup Is Nothing OrElse neoBackup.DLLReference.OnDate = False)

                        ' Same trace as the connection wait: five one-second sleeps pass before
                        ' each prompt, and a Yes restarts the count at 0 before the increment.
                        If onDateMasterRetries = 5 Then
                            If clsNEOcGUI.frmDialog.ShowDialog(mdlOEM.STR_APP_NAME,
                                                               My.Resources.StringResources.ErrorNoOnDate & vbNewLine &
                                                               My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo,
                                                               clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question,
                                                               "", "", "", "", 1, False, False, "", False) = DialogResult.Yes Then
                                onDateMasterRetries = 0
                            Else
                                ' Handled like a failed connection. The flag is read right after
                                ' the loop, and both controllers are taken offline before the sub
                                ' returns.
                                onDateErrorMaster = True
                                Exit While
                            End If
                        End If

                        onDateMasterRetries += 1
                        Thread.Sleep(1000)

                    End While

                    If onDateErrorMaster Then

                        neoMaster.DLLReference.pSetOffline(False)
                        If Not neoBackup Is Nothing Then neoBackup.DLLReference.pSetOffline(False)

                        Exit Sub

                    End If

                    ' The check succeeded. Both controllers go back offline, and the link below
                    ' brings them online itself.
                    neoMaster.DLLReference.pSetOffline(False)
                    If Not neoBackup Is Nothing Then neoBackup.DLLReference.pSetOffline(False)

                End If

                ' Reached by a NeoPlus master that passed both waits, and by any other master with
                ' no check at all. The call decides the direction from WorkMode. So if the mode is
                ' neither Offline nor NEOcLinkedToNeoPlus, this call unlinks instead of linking.
                hGui_ChangeSystemLinkState(False)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Linking with update set to True is what exports the project to the devices.
    ''' </summary>
    Friend Sub hGui_ExportSystemFromProject()

        ' showDialogs keeps its default of True. An export started here therefore runs every
        ' confirmation, the audio transfer check and the master/backup checks.
        hGui_ChangeSystemLinkState(True)

    End Sub

    ''' <summary>
    ''' This is the same call as the last step of an import. From Offline it links without
    ''' exporting, and otherwise it unlinks. The direction comes from WorkMode, not from this sub.
    ''' </summary>
    Friend Sub hGui_UnlinkSystemFromProject()

        hGui_ChangeSystemLinkState(False)

    End Sub

    ''' <summary>
    ''' Links or unlinks depending on the current WorkMode. From Offline it links, and it exports
    ''' the project when update is True. From any other mode it unlinks. With showDialogs False, the
    ''' audio transfer check, the master/backup checks and every confirmation are skipped.
    ''' </summary>
    Friend Sub hGui_ChangeSystemLinkState(ByVal update As Boolean, Optional ByVal showDialogs As Boolean = True)

        ' Counts the 100 ms waits after linking. The While tests it with <= 50, so the values 0
        ' through 50 each allow one more sleep, giving the 51 sleeps in total.
        Dim onDateRetries As Integer = 0
        ' Starts True. Each master/backup check below can only clear it, and it is read once,
        ' after all of them have run.
        Dim backupConfigOk As Boolean = True

        ' OrElse skips fbCheckAudioFileTransfersAndCancelAction entirely when showDialogs is
        ' False. Otherwise a True result stops the whole operation.
        If Not showDialogs OrElse Not CBool(mdlMain.fbCheckAudioFileTransfersAndCancelAction()) Then

            ' When no system is loaded, the only effect is the NoHaySistema message shown in the
            ' Else at the end.
            If Not General.Sistema Is Nothing Then

                Dim neoMaster As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL)
                Dim neoBackup As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP)

                If Not neoMaster Is Nothing Then

                    ' The same events-edit prompt as on import. Cancel returns before WorkMode is
                    ' read, so nothing is linked or unlinked and no VLAN is sent.
                    If General.Sistema.EventEditActive Then
                        Select Case clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "")
                            Case DialogResult.Yes
                                mdlEvents.hGui_ExitEventsEditMode(True)
                            Case DialogResult.No
                                mdlEvents.hGui_ExitEventsEditMode(False)
                            Case Else
                                Exit Sub
                        End Select
                        clsNEOcGUI.pHideWaitDialog()
                    End If

                    ' The master, or an existing backup, must have Linked set in the project.
                    ' Otherwise neither link nor unlink happens, and only the
                    ' ControladorDelSistemaNoVinculado warning is shown.
                    If neoMaster.Linked OrElse (Not neoBackup Is Nothing AndAlso neoBackup.Linked) Then

                        ' Only the Offline mode leads to linking. Any other mode takes the unlink
                        ' branch below.
                        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then

                            ' Every NEO and extension gets the master's data and audio VLAN before
                            ' linking starts.
                            For Each dev As IEquipment In General.Sistema.Equipment
                                ' The GetType comparison matches the exact runtime type only. An
                                ' object whose type derives from NEO or NEOExtension would match
                                ' neither test and would get no VLAN values.
                                If dev.GetType = GetType(NEO) Then
                                    DirectCast(dev, NEO).DLLReference.foSetVLANOnDevice(neoMaster.DLLReference.NeoConfig.ethConfig.vlan_datos, neoMaster.DLLReference.NeoConfig.ethConfig.vlan_audio, False)
                                ElseIf dev.GetType = GetType(NEOExtension) Then
                                    DirectCast(dev, NEOExtension).DLLReference.foSetVLANOnDevice(neoMaster.DLLReference.NeoConfig.ethConfig.vlan_datos, neoMaster.DLLReference.NeoConfig.ethConfig.vlan_audio, False)
                                End If
                            Next

                            ' With showDialogs False, neither this branch nor the ElseIf can
                            ' refuse the export, because the ElseIf condition also requires
                            ' showDialogs. An import, with update False, skips both branches
                            ' entirely.
                            If update AndAlso showDialogs AndAlso General.Sistema.MasterBackupEnabled Then

                                ' An export with master/backup enabled needs an extension
                                ' registered with Flexnet id 2 in the project.
                                If General.Sistema.getEquipmentNEOextensionByFlexnetId(2) Is Nothing Then
                                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorMasterBackupSinExtensions, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    Exit Sub
                                End If

                                ' Every later check is guarded by AndAlso on backupConfigOk, so
                                ' once it is False nothing after it is evaluated. This is why the
                                ' backup IP comparison below never reads neoBackup.IP when
                                ' neoBackup is Nothing: this line has already cleared the flag.
                                If neoBackup Is Nothing Then backupConfigOk = False
                                ' The master's own device configuration must have master-backup
                                ' enabled, not only the project. A project with master-backup
                                ' enabled facing a device without it is refused here.
                                If Not neoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable Then backupConfigOk = False
                                ' The master's stored main and backup addresses are joined from
                                ' their parts with dots. They must equal the project's master IP
                                ' and backup IP exactly as strings.
                                If backupConfigOk AndAlso String.Join(".", neoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP) <> neoMaster.IP Then backupConfigOk = False
                                ' The joined string must match neoBackup.IP character for
                                ' character. The same address written differently in the project,
                                ' for example with leading zeros in a part, would not match and
                                ' would refuse the export.
                                If backupConfigOk AndAlso String.Join(".", neoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP) <> neoBackup.IP Then backupConfigOk = False

                                ' A missing backup, a disabled setting and a wrong stored address
                                ' all produce this same message. The export stops before
                                ' pSetSystemWorkingMode is called, but the VLAN values sent above
                                ' stay applied.
                                If Not backupConfigOk Then
                                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorMasterBackupConfiguracionIncorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    Exit Sub
                                End If

                            ElseIf update Then

                                ' The project has no backup, but the master device still has
                                ' master-backup enabled. The export is refused so the device
                                ' configuration does not contradict the project.
                                If showDialogs AndAlso Not General.Sistema.MasterBackupEnabled AndAlso neoBackup Is Nothing AndAlso neoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable Then
                                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorMasterBackupConfiguracionIncorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    Exit Sub
                                End If

                            End If

                            ' Performs the actual link, export or import. It can return early, for
                            ' example when the user declines a confirmation. The on-date wait and
                            ' the view refresh below run either way.
                            pSetSystemWorkingMode(True, update, showDialogs)

                            ' Waits at most 51 × 100 ms, about 5.1 s, for the master or the backup
                            ' to be on date. The views are refreshed after that whether or not
                            ' either one got there.
                            While Not neoMaster.DLLReference.OnDate AndAlso (neoBackup Is Nothing OrElse Not neoBackup.DLLReference.OnDate) AndAlso onDateRetries <= 50
                                onDateRetries += 1
                                Thread.Sleep(100)
                            End While

                            ' The three refresh calls are identical in both branches, and they run
                            ' only after pSetSystemWorkingMode has returned.
                            mdlMain.pSys2GUIviews()
                            clsNEOcGUI.frmMain.UpdateCurrentMainFormView()
                            clsNEOcGUI.frmMain.viewProps.pCurrentViewNeedDataRefresh()

                        Else

                            ' Defaults to unlinking. Only an explicit No to the question about
                            ' unsynchronised data keeps the link.
                            Dim unlink As Boolean = True

                            ' Unlinking while the controller is not on date asks first, and No
                            ' keeps the link. Without dialogs it unlinks straight away.
                            If showDialogs AndAlso Not General.Sistema.SysStatus.SysCtrlOnDate AndAlso clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoDesenlazarDatosNoSincronizado, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.No Then
                                unlink = False
                            End If

                            If unlink Then
                                ' With linked False, pSetSystemWorkingMode calls pSetOffline(True)
                                ' when the mode is not already Offline. The online values are
                                ' therefore passed on as the devices go offline, and the
                                ' main/backup config copy runs there.
                                pSetSystemWorkingMode(False, False, showDialogs)
                                mdlMain.pSys2GUIviews()
                                clsNEOcGUI.frmMain.UpdateCurrentMainFormView()
                                clsNEOcGUI.frmMain.viewProps.pCurrentViewNeedDataRefresh()
                            End If

                        End If

                        ' Reached after a link and after an unlink, and also when the user chose
                        ' to keep the link. The events edit mode state is refreshed one second
                        ' after each of these.
                        Thread.Sleep(1000)
                        mdlEvents.pUpdateSystemEventsEditMode()

                    Else

                        ' Reached when neither controller is marked Linked in the project.
                        ' WorkMode is left unchanged and no device is contacted.
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ControladorDelSistemaNoVinculado, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                    End If

                Else

                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.NoHayNeoMaster, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                End If

            Else

                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.NoHaySistema, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs on a worker thread. devCount arrives through Thread.Start, and extensions are reset
    ''' only when it is above 1. A NEO with an active EMG stops the loop. The 5 s settle wait in
    ''' Finally then runs only when no EMG was seen.
    ''' </summary>
    Private Sub pSetDevicesFactoryReset(ByVal devCount As Integer)

        ' Decides whether the 5 s settle wait in Finally runs. Only an active EMG on a NEO sets
        ' it.
        Dim emgOn As Boolean = False

        Try

            ' Runs on the worker thread started by pSetSystemWorkingMode while the UI thread loops
            ' on DoEvents. Both threads can therefore touch the same Equipment collection during
            ' the reset.
            For Each dev As IEquipment In General.Sistema.Equipment

                If dev.GetType Is GetType(NEO) Then

                    Dim neo As NEO = DirectCast(dev, NEO)
                    ' Each NEO is brought online without update so that its system status can be
                    ' read and the factory reset command can be sent.
                    neo.DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)

                    ' The EMG test comes before the reset. Exit For also skips the pSetOffline
                    ' below, so that NEO stays online, and any device later in Equipment is not
                    ' reset at all.
                    If neo.DLLReference.NeoConfig.systemStatus.EMG_Active Then
                        emgOn = True
                        Exit For
                    End If

                    ' The reset is sent first and the device is then taken offline at once.
                    ' Nothing in this branch waits for the device between the two calls.
                    neo.DLLReference.foSetFactoryReset(True)
                    neo.DLLReference.pSetOffline(False)

                ElseIf devCount > 1 AndAlso dev.GetType Is GetType(NEOExtension) Then

                    Dim ext As NEOExtension = DirectCast(dev, NEOExtension)
                    ' The extension is brought online so that Connected and its ETX firmware can
                    ' be read. This branch runs only when devCount is above 1. With a master
                    ' alone, devCount is 1 and every extension is skipped.
                    ext.DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)

                    ' Shared by both waits below. It is set back to 0 between them.
                    Dim retries As Byte = 0
                    Dim noResponse As Boolean = False
                    ' An extension that is not connected right after pSetOnline skips this wait.
                    ' The reset below is then skipped as well, because it also needs Connected.
                    If ext.DLLReference.Connected Then
                        ' The factory reset is sent only once the extension reports a non-zero ETX
                        ' firmware. After 3 one-second waits without one, the reset is skipped.
                        While ext.DLLReference.NeoConfig.deviceInfo.etxFwVer = 0 And Not noResponse
                            If retries < 3 Then
                                Thread.Sleep(1000)
                                retries += 1
                            Else
                                noResponse = True
                            End If
                        End While
                    End If

                    ' And evaluates both operands. The reset is sent only when the extension is
                    ' connected and reported a non-zero firmware within the first wait.
                    If ext.DLLReference.Connected And Not noResponse Then ext.DLLReference.foSetFactoryReset(True)

                    ' Cleared so that the second wait gets its own three seconds, whatever
                    ' happened in the first.
                    retries = 0
                    noResponse = False
                    ' Waits up to 3 s while the extension is both disconnected and reports
                    ' firmware 0, then takes it offline either way.
                    While Not ext.DLLReference.Connected And ext.DLLReference.NeoConfig.deviceInfo.etxFwVer = 0 And Not noResponse
                        If retries < 3 Then
                            Thread.Sleep(1000)
                            retries += 1
                        Else
                            noResponse = True
                        End If
                    End While

                    ' Taken offline whether or not the reset was sent and whether or not the
                    ' second wait ran out.
                    ext.DLLReference.pSetOffline(False)

                End If

            Next

        Catch ex As Exception

        Finally

            ' Exceptions are swallowed. The settle wait still runs unless an EMG was found.
            If Not emgOn Then Thread.Sleep(5000)

        End Try

    End Sub

    ''' <summary>
    ''' Sends a software reset to each connected NEO and extension, and skips the rest. It always
    ''' waits 5 s afterwards, even after an exception.
    ''' </summary>
    Private Sub pSetDevicesSoftwareReset()

        ' An exception ends the loop but not the sub. Finally still runs the five-second wait.
        Try

            ' Runs on a worker thread after the export, while the UI thread keeps the sync dialog
            ' painting through DoEvents.
            For Each dev As IEquipment In General.Sistema.Equipment

                If dev.GetType Is GetType(NEO) Then

                    Dim neo As NEO = DirectCast(dev, NEO)

                    ' Unlike the factory reset, this sub brings nothing online. Only devices still
                    ' connected after the export receive the software reset, and the others are
                    ' skipped without any wait.
                    If neo.DLLReference.Connected Then

                        neo.DLLReference.foSetSoftwareReset()

                    End If

                ElseIf dev.GetType Is GetType(NEOExtension) Then

                    Dim ext As NEOExtension = DirectCast(dev, NEOExtension)

                    If ext.DLLReference.Connected Then

                        ext.DLLReference.foSetSoftwareReset()

                    End If

                End If

            Next

        Catch ex As Exception

        Finally

            ' Runs after every pass, whether it succeeded or threw. The UI thread keeps the
            ' ReiniciarEquipos dialog open until this returns.
            Thread.Sleep(5000)

        End Try

    End Sub

    ''' <summary>
    ''' With linked True and the system not yet linked, this runs the firmware, time and
    ''' connectivity checks, the optional factory reset, the export (update) or import, and the VLAN
    ''' setup. It then leaves the system linked or offline. With linked False, it goes offline when
    ''' not already offline.
    ''' </summary>
    Friend Sub pSetSystemWorkingMode(ByVal linked As Boolean, Optional ByVal update As Boolean = False, Optional ByVal showDialogs As Boolean = True)

        ' Read only after foGetDeviceTime reports OK, so its value before that call is never used.
        Dim deviceTime As DateTime
        ' Shared by the firmware loop and both device loops below. Each loop reassigns it before
        ' reading it.
        Dim eq As IEquipment
        ' Starts True so that the export pass runs at least once. A failed check clears it, and an
        ' import clears it after its single pass.
        Dim retryUpdate As Boolean = True
        Dim workerThread As Thread = Nothing
        ' Only the checkbox in the export prompt changes this. It stays True when showDialogs is
        ' False, and it is never read on import. An export without dialogs therefore always
        ' factory-resets the devices before uploading.
        Dim factoryReset As Boolean = True

        If Not General.Sistema Is Nothing Then

            Dim neoMaster As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL)
            Dim neoBackup As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP)
            ' The reference ETX firmware, taken from the master or, failing that, from the backup.
            ' It stays 0 when neither controller is connected, which turns off the per-device
            ' comparison below.
            Dim etxFw As UInt16
            Dim apVer As String
            Dim updateOk As Boolean = True
            ' notConnected stores entries as "[ip]", while differentFw and incompatibleFw store
            ' bare IPs. Each list's Contains check builds the same format, so a device is never
            ' listed twice in one list.
            Dim notConnected As List(Of String)
            Dim differentFw As List(Of String)
            Dim incompatibleFw As List(Of String)
            ' Holds the distinct non-zero firmware versions seen on any device. Two entries are
            ' enough to block the export, even when etxFw stayed 0 and differentFw is empty.
            Dim fwVersions As List(Of UInt16)
            ' These are only defaults. The link path overwrites both from the master before any
            ' use.
            Dim vlanDatos As UInt16 = 1
            Dim vlanAudio As UInt16 = 1

            If Not neoMaster Is Nothing Then

                If neoMaster.Linked OrElse (Not neoBackup Is Nothing AndAlso neoBackup.Linked) Then

                    If linked Then

                        ' When the system is already linked, the whole link path is skipped. Only
                        ' the SysUpdating clear and the timer cleanup near the end run.
                        If General.Sistema.WorkMode <> Sys.WorkingMode.NEOcLinkedToNeoPlus Then

                            ' Captured here, before any reset or export. These values are what
                            ' foSetSystemVLAN applies at the end.
                            vlanAudio = neoMaster.DLLReference.NeoConfig.ethConfig.vlan_audio
                            vlanDatos = neoMaster.DLLReference.NeoConfig.ethConfig.vlan_datos

                            ' Data retrieval stays stopped for the rest of the operation. In this
                            ' method the timers are started again only when an export ends with
                            ' the system kept online.
                            mdlMain.pStopDataRetrievalTimers()

                            Dim answer As DialogResult

                            If showDialogs Then

                                ' The SIMEcontrol warning comes first, for both import and export.
                                ' Any answer other than Yes returns before the main prompt is
                                ' shown.
                                If General.Sistema.SysStatus.SIMEcontrol Then
                                    answer = clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.AvisoSIMEcontrol), mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False)
                                    If answer <> DialogResult.Yes Then Exit Sub
                                End If

                                If update Then
                                    ' Only the export prompt carries the factory-reset checkbox,
                                    ' shown with the AvisoExportarSistemaOpcionResetFabrica text.
                                    answer = clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ExportarSistema.ToUpper & " " & neoMaster.IP & vbNewLine & My.Resources.StringResources.AvisoExportarSistema, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", True, True, My.Resources.StringResources.AvisoExportarSistemaOpcionResetFabrica, False)
                                    ' Read right after the prompt closes, whatever the answer. If
                                    ' the answer is not Yes, the method returns below without
                                    ' using the value.
                                    factoryReset = clsNEOcGUI.frmDialog.OptionChecked
                                Else
                                    answer = clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ImportarSistema.ToUpper & " " & neoMaster.IP & vbNewLine & My.Resources.StringResources.AvisoImportarSistema, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False)
                                End If

                            Else

                                ' Without dialogs, the operation goes ahead as if confirmed.
                                answer = DialogResult.Yes

                            End If

                            ' A No to either prompt returns here. Apart from the VLAN values the
                            ' caller already sent, no device has been touched.
                            If answer <> DialogResult.Yes Then Exit Sub

                            ' All lists and the reference version start fresh on each call, so
                            ' nothing carries over from an earlier export or import.
                            etxFw = 0
                            apVer = String.Empty
                            notConnected = New List(Of String)
                            differentFw = New List(Of String)
                            incompatibleFw = New List(Of String)
                            fwVersions = New List(Of UInt16)

                            ' When neither controller is connected, the firmware and clock checks
                            ' are skipped and updateOk stays True. The controllers then land in
                            ' notConnected below, and the user is warned there.
                            If neoMaster.DLLReference.Connected OrElse (Not neoBackup Is Nothing AndAlso neoBackup.DLLReference.Connected) Then

                                Dim retries As Integer = 0
                                updateOk = True

                                ' Wait for the master or an existing backup to report a non-zero
                                ' ETX firmware. The counter allows 10 one-second sleeps, and the
                                ' 11th pass asks whether to keep trying, so the question comes
                                ' about every 10 s. This prompt is shown even when showDialogs is
                                ' False.
                                While neoMaster.DLLReference.EtxFwVer = 0 AndAlso (neoBackup Is Nothing OrElse neoBackup.DLLReference.EtxFwVer = 0)
                                    retries += 1
                                    If retries > 10 Then
                                        ' A No sets updateOk False. That later clears both update
                                        ' and retryUpdate, so neither an export nor an import
                                        ' takes place.
                                        If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ErrorEquipoNoResponde & " " & My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.No Then
                                            updateOk = False
                                            Exit While
                                        End If
                                        retries = 0
                                    Else
                                        Thread.Sleep(1000)
                                    End If
                                End While

                                If updateOk Then

                                    ' updateOk can only be True here if the loop above saw a
                                    ' non-zero version on the master or on an existing backup. So
                                    ' when the master's version is 0, neoBackup is set. The
                                    ' master's version and ApVer take precedence over the
                                    ' backup's.
                                    If neoMaster.DLLReference.EtxFwVer <> 0 Then
                                        etxFw = neoMaster.DLLReference.EtxFwVer
                                        apVer = neoMaster.DLLReference.ApVer
                                    ElseIf neoBackup.DLLReference.EtxFwVer <> 0 Then
                                        etxFw = neoBackup.DLLReference.EtxFwVer
                                        apVer = neoBackup.DLLReference.ApVer
                                    Else
                                        etxFw = neoMaster.DLLReference.EtxFwVer
                                        apVer = neoMaster.DLLReference.ApVer
                                    End If

                                    ' Only the lower bound is tested here; the upper bound is
                                    ' applied per device further down. Trace: 139 shows the
                                    ' message and stops the operation, while 140 moves on to the
                                    ' expected-version test.
                                    If etxFw < ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN Then
                                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorVersionDeFirmwareNoCompatible & ": " & apVer & vbNewLine & vbNewLine & String.Format(My.Resources.StringResources.ErrorVersionFirmwareNoCompatibleMenor, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN_STR), mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                        updateOk = False
                                    ElseIf etxFw > ETX_FW_EXPECTED Then
                                        If showDialogs AndAlso clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoVersionFirmwareMayorQueEsperada & vbNewLine & vbNewLine & My.Resources.StringResources.AvisoFirmwareEsperado & ": " & ETX_FW_EXPECTED_STR & vbNewLine & My.Resources.StringResources.AvisoFirmwareDelEquipo & ": " & apVer, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Information, "", False, False, "", True) <> DialogResult.Yes Then
                                            updateOk = False
                                        End If
                                    End If

                                End If

                                If updateOk Then

                                    ' Allows at most ten reads. A successful read sets this to 0
                                    ' and ends the loop, whatever the user answers to the time
                                    ' prompt.
                                    retries = 10
                                    ' Up to 10 one-second tries, each with a 1000 ms timeout, to
                                    ' read the master's clock. A difference of 60 s or more offers
                                    ' to set the PC time: 65 s prompts, 59 s does not. If every
                                    ' try fails, the export continues without a time check.
                                    While retries > 0
                                        ' Each read has a 1000 ms timeout. Success is judged only
                                        ' by the "state" entry of the returned result.
                                        If neoMaster.DLLReference.foGetDeviceTime(deviceTime, 1000)("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                                            ' DateDiff counts seconds from the device time to Now,
                                            ' and Math.Abs makes the sign irrelevant. A device a
                                            ' minute or more ahead or behind triggers the question
                                            ' alike.
                                            If Math.Abs(DateDiff(DateInterval.Second, deviceTime, Now)) >= 60 Then
                                                If clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.AvisoCambioFechaHoraNEO,
                                                                                              vbNewLine & deviceTime.ToShortDateString & " - " & deviceTime.ToString("HH:mm:ss") & vbNewLine,
                                                                                              vbNewLine & Now.ToShortDateString & " - " & Now.ToString("HH:mm:ss") & vbNewLine),
                                                                                mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Question, "", False, False, "", False) = DialogResult.Yes Then
                                                    ' Sends the PC's local time at the moment of this
                                                    ' call, which can differ slightly from the Now shown
                                                    ' in the prompt.
                                                    neoMaster.DLLReference.foSetTime(DateTime.Now)
                                                End If
                                            End If
                                            retries = 0
                                        Else
                                            ' A failed read waits one second before the next try,
                                            ' so ten failed reads add about ten seconds before the
                                            ' export goes on.
                                            retries -= 1
                                            Thread.Sleep(1000)
                                        End If
                                    End While

                                Else

                                    ' retryUpdate False means the export loop below never runs. A
                                    ' failed check therefore brings no device online.
                                    update = False
                                    retryUpdate = False

                                End If

                            End If

                            ' Rebuilds the device table before the lists below read it. Index 0 is
                            ' the master, then the Flexnet slaves follow, and the backup is last.
                            pSystemUpdatingStatusInit()

                            ' Every list check below runs only when the firmware and clock checks
                            ' passed.
                            If updateOk Then

                                ' The master's version is added first. Both operands of And are
                                ' evaluated.
                                If neoMaster.DLLReference.EtxFwVer <> 0 And Not fwVersions.Contains(neoMaster.DLLReference.EtxFwVer) Then
                                    fwVersions.Add(neoMaster.DLLReference.EtxFwVer)
                                End If
                                If Not neoBackup Is Nothing AndAlso neoBackup.DLLReference.EtxFwVer <> 0 AndAlso Not fwVersions.Contains(neoBackup.DLLReference.EtxFwVer) Then
                                    fwVersions.Add(neoBackup.DLLReference.EtxFwVer)
                                End If
                                ' The controllers are checked here because the device loop starts
                                ' at index 1. Of the two controllers, only the backup is visited
                                ' again there.
                                If Not neoMaster.DLLReference.Connected Then
                                    notConnected.Add("[" & neoMaster.IP & "]")
                                End If
                                If Not neoBackup Is Nothing AndAlso Not neoBackup.DLLReference.Connected Then
                                    notConnected.Add("[" & neoBackup.IP & "]")
                                End If

                                ' Starts at 1 because the master was handled above. The backup,
                                ' stored last, is included.
                                For idevice As Integer = 1 To systemUpdatingStatus.devCount - 1

                                    ' An entry whose lookup returns Nothing is skipped. It appears
                                    ' in none of the lists, so it cannot block the export at this
                                    ' stage.
                                    eq = General.Sistema.getEquipment(systemUpdatingStatus.aDevicesUpdatingStatus(idevice).key)

                                    If Not eq Is Nothing Then

                                        ' Late-bound so that one path handles both NEO and
                                        ' NEOExtension. DLLReference and IP are resolved at run
                                        ' time.
                                        Dim dev As Object = eq

                                        ' Devices that are disconnected or report firmware 0 are
                                        ' listed once each as "[ip]".
                                        If Not dev.DLLReference.Connected AndAlso Not notConnected.Contains("[" + dev.IP + "]") Then
                                            notConnected.Add("[" + dev.IP + "]")
                                        End If

                                        ' A device that is connected but still reports firmware 0
                                        ' is listed as not connected too. The Contains check keeps
                                        ' a device that fails both tests from appearing twice.
                                        If dev.DLLReference.EtxFwVer = 0 AndAlso Not notConnected.Contains("[" + dev.IP + "]") Then
                                            notConnected.Add("[" + dev.IP + "]")
                                        End If

                                        ' Compared only when both the reference version and the
                                        ' device's version are known. If neither controller was
                                        ' connected, etxFw stays 0 and this list stays empty.
                                        ' Mismatches are then caught only through fwVersions.
                                        If etxFw > 0 And dev.DLLReference.EtxFwVer > 0 And dev.DLLReference.EtxFwVer <> etxFw AndAlso Not differentFw.Contains(dev.IP) Then
                                            differentFw.Add(dev.IP)
                                        End If

                                        ' Same range rule as fbCheckCompatibleEtxFirmware:
                                        ' firmware 0 is not counted as incompatible, and a bound
                                        ' of 0 is ignored.
                                        If ((ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN > 0 And dev.DLLReference.EtxFwVer > 0 And dev.DLLReference.EtxFwVer < ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN) Or
                                            (ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN > 0 And dev.DLLReference.EtxFwVer >= ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN)) AndAlso Not incompatibleFw.Contains(dev.IP) Then
                                            incompatibleFw.Add(dev.IP)
                                        End If

                                        ' Example: a master on 304 and one slave on 303 give
                                        ' fwVersions {304, 303}. Its count of 2 blocks the export
                                        ' below even if differentFw stayed empty because etxFw was
                                        ' 0.
                                        If dev.DLLReference.EtxFwVer > 0 And Not fwVersions.Contains(dev.DLLReference.EtxFwVer) Then
                                            fwVersions.Add(dev.DLLReference.EtxFwVer)
                                        End If

                                    End If

                                Next

                                ' Once an incompatible version is found, updateOk is False. The
                                ' later tests require updateOk, so only this message is shown.
                                If updateOk And incompatibleFw.Count > 0 Then
                                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorVersionesDeFirmwareNoCompatibles, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    updateOk = False
                                End If

                                ' Different versions are checked after incompatible ones, so the
                                ' user sees at most one of the two firmware messages.
                                If updateOk And (differentFw.Count > 0 OrElse fwVersions.Count > 1) Then
                                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorVersionesDeFirmwareDiferentes, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    updateOk = False
                                End If

                                ' Without dialogs, unreachable devices do not stop the export.
                                If notConnected.Count > 0 Then
                                    If showDialogs AndAlso clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.WarningHayEquiposSinConexion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.No Then
                                        updateOk = False
                                    End If
                                End If

                            End If

                            ' On export and on import alike, a failed check clears retryUpdate.
                            ' The pass loop below then never runs, and an import does not link.
                            If Not updateOk Then
                                update = False
                                retryUpdate = False
                            End If

                            If update Then
                                ' Called once directly so that maintenance mode is sent before the
                                ' timer's first tick, four seconds later.
                                hTimerMaintenanceMode()
                                ' Cleared again either just before the project backup upload is
                                ' raised or after the link state is settled near the end.
                                General.Sistema.SysStatus.SysUpdating = True
                                ' A new timer is created for each export. It ticks during the
                                ' cancel dialogs and DoEvents loops of the export, and it is
                                ' disposed at the end of this method.
                                tmrKeepMaintenanceMode = New System.Windows.Forms.Timer
                                tmrKeepMaintenanceMode.Stop()
                                AddHandler tmrKeepMaintenanceMode.Tick, AddressOf hTimerMaintenanceMode
                                tmrKeepMaintenanceMode.Interval = TMR_MAINTENANCE_MODE_TICK
                                tmrKeepMaintenanceMode.Start()
                            End If

                            ' The factory reset runs on a worker thread while DoEvents keeps the
                            ' sync dialog painting. devCount counts the backup entry, so
                            ' extensions are reset whenever there is any slave or backup.
                            If update And factoryReset Then
                                ' The dialog names the active controller's IP, which can be the
                                ' backup rather than the NEO_CTRL master.
                                clsNEOcGUI.pShowSyncDialog(My.Resources.StringResources.ResetDeFrabrica, My.Resources.StringResources.ExportandoSistemaHacia & " " & General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_ACTIVE).IP)
                                workerThread = New Thread(AddressOf pSetDevicesFactoryReset)
                                ' devCount is boxed through Thread.Start and arrives as the
                                ' Integer argument of pSetDevicesFactoryReset.
                                workerThread.Start(systemUpdatingStatus.devCount)
                                ' The UI thread waits here, pumping messages, until the reset
                                ' thread ends. That includes its five-second settle wait when no
                                ' EMG was found.
                                While workerThread.IsAlive
                                    Application.DoEvents()
                                End While
                                workerThread = Nothing
                                clsNEOcGUI.pHideSyncDialog()
                            End If

                            ' Export pass, repeated while pProcessUpdateLog asks for a retry.
                            ' pSystemUpdatingStatusRetry resets only the devices whose updateOk is
                            ' False. Devices that already reached updatingOk keep that status, so
                            ' the master step and the extension loop skip them.
                            While retryUpdate

                                ' Remove the handlers before adding them again. A retry pass would
                                ' otherwise subscribe a second time, and every upload event would
                                ' then run its handler twice.
                                If update AndAlso systemUpdatingStatus.aDevicesUpdatingStatus(0).status <> eUpdatingStatus.updatingOk Then
                                    pRemoveUpdatingHandlers(neoMaster.Key)
                                    pAddUpdatingHandlers(neoMaster.Key)
                                End If

                                ' A master already at updatingOk from an earlier pass is not
                                ' brought online again. Its stored result is kept, and the test
                                ' below still lets it through.
                                If systemUpdatingStatus.aDevicesUpdatingStatus(0).status <> eUpdatingStatus.updatingOk Then
                                    ' The result is a Collection whose "state" entry is checked
                                    ' below.
                                    systemUpdatingStatus.aDevicesUpdatingStatus(0).result = neoMaster.DLLReference.pSetOnline(update, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN, 0, ETX_FW_EXPECTED)
                                End If

                                ' Or evaluates both sides. On a retry pass where the master
                                ' already succeeded, the status part alone is enough to continue
                                ' to the extensions.
                                If systemUpdatingStatus.aDevicesUpdatingStatus(0).result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingOk Then

                                    If update Then

                                        ' On a retry pass where the master already succeeded, its
                                        ' upload dialog is skipped. The extension loop further
                                        ' down still runs.
                                        If systemUpdatingStatus.aDevicesUpdatingStatus(0).status <> eUpdatingStatus.updatingOk Then

                                            ' Set the key and index before the timer starts and
                                            ' before the dialog opens. The event handlers write
                                            ' their status at currentUpdatingDeviceIndex, and
                                            ' hTimerUpdating looks the device up by
                                            ' currentUpdatingDeviceKey, so both must point at this
                                            ' device.
                                            systemUpdatingStatus.currentUpdatingDeviceKey = neoMaster.Key
                                            systemUpdatingStatus.currentUpdatingDeviceIndex = 0
                                            systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updating

                                            ' A new timer is created for each device and disposed
                                            ' after its dialog closes.
                                            tmrUpdating = New System.Windows.Forms.Timer
                                            tmrUpdating.Stop()
                                            AddHandler tmrUpdating.Tick, AddressOf hTimerUpdating
                                            tmrUpdating.Interval = TMR_UPDATING_TICK
                                            ' Reset for each device so that its dialog starts at
                                            ' 00:00:00.
                                            dtUpdatingTimeElapsed = New TimeSpan(0, 0, 0)
                                            tmrUpdating.Start()

                                            ' Completion and failure events also hide frmDialog,
                                            ' which ends this dialog. So the Cancel branch runs
                                            ' for every outcome, not only a user cancel. The
                                            ' status set by the event handlers tells them apart: a
                                            ' status still at updating means the user cancelled,
                                            ' and any other status is the device's own result.
                                            If clsNEOcGUI.foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido & ": ", My.Resources.StringResources.ExportandoSistemaHacia & " " & General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_ACTIVE).IP, clsFrmDialog.Image.Information, "") = DialogResult.Cancel Then

                                                ' Stopped here so that no tick updates the dialog
                                                ' while the outcome is examined. It is stopped again
                                                ' below on every path.
                                                tmrUpdating.Stop()

                                                If systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingOk Then
                                                    ' Success needs an empty update log. A non-empty log
                                                    ' marks errors and is kept in uLog.
                                                    If neoMaster.DLLReference.foGetUpdateLog().Count = 0 Then
                                                        systemUpdatingStatus.aDevicesUpdatingStatus(0).uLog = Nothing
                                                        systemUpdatingStatus.aDevicesUpdatingStatus(0).updateOk = True
                                                    Else
                                                        systemUpdatingStatus.errors = True
                                                        systemUpdatingStatus.aDevicesUpdatingStatus(0).uLog = neoMaster.DLLReference.foGetUpdateLog()
                                                    End If
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingEMG Then
                                                    ' An EMG on the master sets cancelled, which skips
                                                    ' the extension loop and the software reset. It also
                                                    ' sets errors, so the user is later asked whether to
                                                    ' stay online.
                                                    systemUpdatingStatus.errors = True
                                                    systemUpdatingStatus.emgOn = True
                                                    systemUpdatingStatus.cancelled = True
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingAborted Then
                                                    systemUpdatingStatus.errors = True
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updating Then
                                                    ' A status still at updating means no upload event
                                                    ' arrived, so the dialog was closed by the user's
                                                    ' Cancel.
                                                    systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.cancelled
                                                    systemUpdatingStatus.cancelled = True
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.connectionLost Then
                                                    systemUpdatingStatus.errors = True
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.noOnDate Then
                                                    systemUpdatingStatus.errors = True
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingError Then
                                                    systemUpdatingStatus.errors = True
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.modelMismatch Then
                                                    systemUpdatingStatus.errors = True
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.firmwareUnknown Then
                                                    ' On the master, unknown firmware, an incompatible
                                                    ' ETX firmware and a Flexnet firmware error each
                                                    ' cancel the run. They are not only errors.
                                                    systemUpdatingStatus.errors = True
                                                    systemUpdatingStatus.cancelled = True
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.etxFwNoCompatible Then
                                                    systemUpdatingStatus.errors = True
                                                    systemUpdatingStatus.cancelled = True
                                                ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.firmwareErrorFlexnet Then
                                                    systemUpdatingStatus.errors = True
                                                    systemUpdatingStatus.cancelled = True
                                                End If

                                            End If

                                            ' Stop and Dispose run after every outcome. The next
                                            ' device gets a freshly created timer.
                                            tmrUpdating.Stop()
                                            tmrUpdating.Dispose()

                                        End If

                                    Else

                                        ' Import path: link once the master or backup reports on
                                        ' date, with a retry question about every 10 s.
                                        Dim onDateRetries As Integer = 0
                                        ' The import waits with the same scheme as the firmware
                                        ' wait: ten one-second sleeps, then a question, with the
                                        ' count reset on Yes.
                                        Dim onDateOk As Boolean = True

                                        While Not neoMaster.DLLReference.OnDate AndAlso (neoBackup Is Nothing OrElse Not neoBackup.DLLReference.OnDate)
                                            onDateRetries += 1
                                            If onDateRetries > 10 Then
                                                If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ErrorEquipoNoResponde & " " & My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.No Then
                                                    onDateOk = False
                                                    Exit While
                                                End If
                                                onDateRetries = 0
                                            Else
                                                Thread.Sleep(1000)
                                            End If
                                        End While

                                        ' If the user gives up waiting, WorkMode is not changed
                                        ' here. The import branch below still brings the
                                        ' extensions and the backup online.
                                        If onDateOk Then
                                            General.Sistema.WorkMode = Sys.WorkingMode.NEOcLinkedToNeoPlus
                                            General.Sistema.SysStatus.SysCtrlLinked = True
                                            General.Sistema.SysStatus.SysCtrlBackupLinked = True
                                            clsNEOcGUI.frmMain.pSetSystemLinked(True)
                                        End If

                                    End If

                                    ' A cancel or EMG on the master skips every extension, and it
                                    ' skips the VLAN step inside this block.
                                    If update And Not systemUpdatingStatus.cancelled Then

                                        Dim dev As Object = Nothing

                                        ' Extensions and the backup that already reached
                                        ' updatingOk on an earlier pass are skipped.
                                        For idevice As Integer = 1 To systemUpdatingStatus.devCount - 1

                                            ' Entries left at updatingOk by an earlier pass are
                                            ' not touched. An entry that reached updatingOk with a
                                            ' non-empty log has updateOk False, so
                                            ' pSystemUpdatingStatusRetry resets it to idle and it
                                            ' passes this test.
                                            If systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status <> eUpdatingStatus.updatingOk Then

                                                eq = General.Sistema.getEquipment(systemUpdatingStatus.aDevicesUpdatingStatus(idevice).key)
                                                ' After a successful export, replaceEquipmentKey
                                                ' gives the project device the prefixed form of the
                                                ' entry's key, while the entry keeps the old one.
                                                ' This second lookup uses the prefixed form when the
                                                ' stored key no longer finds the device.
                                                If eq Is Nothing Then eq = General.Sistema.getEquipment("REPLACEME" & systemUpdatingStatus.aDevicesUpdatingStatus(idevice).key)

                                                ' Anything else, including a failed lookup, is
                                                ' marked updatingError in the Else at the end and
                                                ' counts as an error.
                                                If Not eq Is Nothing AndAlso (eq.GetType = GetType(NEOExtension) OrElse eq.GetType = GetType(NEO)) Then

                                                    dev = eq

                                                    If update Then

                                                        Dim syncRetries As Byte = 0
                                                        Dim noResponse As Boolean = False

                                                        ' A disconnected device skips the firmware wait.
                                                        ' noResponse stays False, and the device goes
                                                        ' straight on to the master link or the synthetic
                                                        ' backup result.
                                                        If dev.DLLReference.Connected Then

                                                            clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.SincronizandoDatos, My.Resources.StringResources.ExportandoSistemaHacia + " " + dev.IP)

                                                            ' Up to 3 waits on mdlMain.SleepOneSec in a worker
                                                            ' thread. DoEvents keeps the wait dialog painting
                                                            ' meanwhile.
                                                            While dev.DLLReference.EtxFwVer = 0 And Not noResponse
                                                                ' Allows three rounds. If the version is still 0
                                                                ' after the third, the fourth pass sets noResponse
                                                                ' and the loop ends.
                                                                If syncRetries < 3 Then
                                                                    Dim sleepThread As Thread = New Thread(AddressOf mdlMain.SleepOneSec)
                                                                    sleepThread.Start()
                                                                    While sleepThread.IsAlive
                                                                        Application.DoEvents()
                                                                    End While
                                                                    sleepThread = Nothing
                                                                    syncRetries += 1
                                                                Else
                                                                    noResponse = True
                                                                End If
                                                            End While

                                                            clsNEOcGUI.pHideWaitDialog()

                                                        End If

                                                        ' The ERROR_DEVICE_SYNC_DATA state fails the OK test
                                                        ' below, so the device is counted as an error and is
                                                        ' not brought online.
                                                        If noResponse Then
                                                            systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result = New Collection
                                                            systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result.Add(mdlMain.API_RESULT.ERROR_DEVICE_SYNC_DATA, "state")
                                                        Else
                                                            ' The backup is not an extension and gets no master
                                                            ' link; a synthetic OK result lets it continue.
                                                            If systemUpdatingStatus.aDevicesUpdatingStatus(idevice).isBackup Then
                                                                systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result = New Collection
                                                                systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.OK, "state")
                                                            Else
                                                                ' The extension is given the master's IP. The
                                                                ' returned Collection replaces the entry's result
                                                                ' and decides the test below.
                                                                systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result = dev.DLLReference.foSetExtensionMasterLink(neoMaster.IP)
                                                            End If
                                                            ' Handlers are removed and added again per device,
                                                            ' before its upload, so a retry pass does not
                                                            ' subscribe them twice.
                                                            pRemoveUpdatingHandlers(eq.Key)
                                                            pAddUpdatingHandlers(eq.Key)
                                                        End If

                                                    Else

                                                        systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result = New Collection
                                                        systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.OK, "state")

                                                    End If

                                                    ' Passing this test takes the device offline first,
                                                    ' and then starts its upload. A device that fails it
                                                    ' is only counted as an error.
                                                    If systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then

                                                        ' Before the backup is exported, it receives a copy
                                                        ' of the main's offline configuration while keeping
                                                        ' its own network identity.
                                                        dev.DLLReference.pSetOffline(False)

                                                        If systemUpdatingStatus.aDevicesUpdatingStatus(idevice).isBackup Then
                                                            ' pCopyOfflineConfigFromMainToBackup takes the
                                                            ' backup offline again itself and swallows any
                                                            ' failure. The backup's upload therefore goes ahead
                                                            ' whether or not the copy worked.
                                                            pCopyOfflineConfigFromMainToBackup()
                                                        End If

                                                        ' Starts the upload with the same arguments used for
                                                        ' the master. Only an OK state opens the progress
                                                        ' dialog for this device.
                                                        systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result = dev.DLLReference.pSetOnline(update, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN, 0, ETX_FW_EXPECTED)

                                                        If systemUpdatingStatus.aDevicesUpdatingStatus(idevice).result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then

                                                            If update Then

                                                                ' As for the master, the key and index are set
                                                                ' before the timer and dialog start, so ticks and
                                                                ' events apply to this entry.
                                                                systemUpdatingStatus.currentUpdatingDeviceKey = eq.Key
                                                                systemUpdatingStatus.currentUpdatingDeviceIndex = idevice
                                                                systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.updating

                                                                tmrUpdating = New System.Windows.Forms.Timer
                                                                tmrUpdating.Stop()
                                                                AddHandler tmrUpdating.Tick, AddressOf hTimerUpdating
                                                                tmrUpdating.Interval = TMR_UPDATING_TICK
                                                                dtUpdatingTimeElapsed = New TimeSpan(0, 0, 0)
                                                                tmrUpdating.Start()

                                                                If clsNEOcGUI.foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido & ": ", My.Resources.StringResources.ExportandoSistemaHacia + " " + dev.IP, clsFrmDialog.Image.Information, "") = DialogResult.Cancel Then

                                                                    tmrUpdating.Stop()

                                                                    ' The outcomes are read the same way as for the
                                                                    ' master, but several of them have milder
                                                                    ' consequences here.
                                                                    If systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.updatingOk Then
                                                                        Dim newKey As String = "REPLACEME" + systemUpdatingStatus.aDevicesUpdatingStatus(idevice).key
                                                                        ' Linked is set only on success. The key replacement
                                                                        ' that follows is what the prefixed lookup above
                                                                        ' depends on.
                                                                        dev.Linked = True
                                                                        ' The guard stops a key that already carries the
                                                                        ' prefix from an earlier pass from being replaced
                                                                        ' again.
                                                                        If dev.Key <> newKey Then General.Sistema.replaceEquipmentKey(dev.Key, newKey)
                                                                        If dev.DLLReference.foGetUpdateLog().Count = 0 Then
                                                                            systemUpdatingStatus.aDevicesUpdatingStatus(idevice).uLog = Nothing
                                                                            systemUpdatingStatus.aDevicesUpdatingStatus(idevice).updateOk = True
                                                                        Else
                                                                            systemUpdatingStatus.errors = True
                                                                            systemUpdatingStatus.aDevicesUpdatingStatus(idevice).uLog = dev.DLLReference.foGetUpdateLog()
                                                                        End If
                                                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.updatingEMG Then
                                                                        ' An EMG on an extension or the backup cancels the
                                                                        ' run. The remaining devices are left untouched, and
                                                                        ' no software reset follows.
                                                                        systemUpdatingStatus.errors = True
                                                                        systemUpdatingStatus.emgOn = True
                                                                        systemUpdatingStatus.cancelled = True
                                                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.updatingAborted Then
                                                                        systemUpdatingStatus.errors = True
                                                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.updatingError Then
                                                                        systemUpdatingStatus.errors = True
                                                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.updating Then
                                                                        systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.cancelled
                                                                        systemUpdatingStatus.cancelled = True
                                                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.connectionLost Then
                                                                        systemUpdatingStatus.errors = True
                                                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.noOnDate Then
                                                                        systemUpdatingStatus.errors = True
                                                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.modelMismatch Then
                                                                        systemUpdatingStatus.errors = True
                                                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.firmwareUnknown Then
                                                                        ' Unlike on the master, unknown or incompatible
                                                                        ' firmware on an extension counts as an error but
                                                                        ' does not cancel. The loop goes on to the next
                                                                        ' device.
                                                                        systemUpdatingStatus.errors = True
                                                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.etxFwNoCompatible Then
                                                                        systemUpdatingStatus.errors = True
                                                                    End If

                                                                End If

                                                                tmrUpdating.Stop()
                                                                tmrUpdating.Dispose()

                                                            Else

                                                                General.Sistema.WorkMode = Sys.WorkingMode.NEOcLinkedToNeoPlus
                                                                General.Sistema.SysStatus.SysCtrlLinked = True
                                                                General.Sistema.SysStatus.SysCtrlBackupLinked = True
                                                                clsNEOcGUI.frmMain.pSetSystemLinked(True)

                                                            End If

                                                        Else

                                                            ' The upload never started, and the status stays as
                                                            ' it was. pSystemUpdatingStatusRetry resets it, and
                                                            ' a retry pass tries the device again.
                                                            systemUpdatingStatus.errors = True

                                                        End If

                                                    Else

                                                        ' Either the sync wait or the master link failed. As
                                                        ' above, the device is tried again if another pass
                                                        ' follows.
                                                        systemUpdatingStatus.errors = True

                                                    End If

                                                Else

                                                    ' No matching NEO or NEOExtension was found. The
                                                    ' error flag makes the argument to pProcessUpdateLog
                                                    ' True.
                                                    systemUpdatingStatus.aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.updatingError
                                                    systemUpdatingStatus.errors = True

                                                End If

                                                ' A cancel or EMG on one device leaves the remaining
                                                ' devices untouched.
                                                If systemUpdatingStatus.cancelled Then Exit For

                                            End If

                                        Next

                                        ' The VLAN is set only after a pass with no error, cancel
                                        ' or abort. Otherwise cofigured keeps its previous value,
                                        ' which is False after init, and on its own that makes the
                                        ' argument to pProcessUpdateLog True.
                                        If Not systemUpdatingStatus.cancelled AndAlso Not systemUpdatingStatus.aborted AndAlso Not systemUpdatingStatus.errors Then
                                            clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.VlanConfigurando & vbNewLine &
                                                                       My.Resources.StringResources.VLANdatos & ": " & vlanDatos.ToString & vbNewLine &
                                                                       My.Resources.StringResources.VLANaudio & ": " & vlanAudio.ToString, My.Resources.StringResources.ExportarSistema)
                                            systemUpdatingStatus.vlanStatus.vlan_datos = vlanDatos
                                            systemUpdatingStatus.vlanStatus.vlan_audio = vlanAudio
                                            ' The master's confirmation is stored. A False result,
                                            ' reached after up to 30 s, marks the run as not fully
                                            ' configured.
                                            systemUpdatingStatus.vlanStatus.cofigured = foSetSystemVLAN(vlanDatos, vlanAudio)
                                            clsNEOcGUI.pHideWaitDialog()
                                        End If

                                    ElseIf Not update Then

                                        ' Import: each extension and the backup is brought online
                                        ' without update.
                                        For idevice As Integer = 1 To systemUpdatingStatus.devCount - 1
                                            eq = General.Sistema.getEquipment(systemUpdatingStatus.aDevicesUpdatingStatus(idevice).key)
                                            If Not eq Is Nothing Then
                                                If eq.GetType = GetType(NEOExtension) Then
                                                    ' Each extension and the backup goes online with the
                                                    ' same argument form used for the controllers when
                                                    ' an import starts.
                                                    DirectCast(eq, NEOExtension).DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)
                                                ElseIf eq.GetType = GetType(NEO) Then
                                                    DirectCast(eq, NEO).DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)
                                                End If
                                            End If
                                        Next

                                    End If

                                Else

                                    ' The master refused to go online, so no device was exported
                                    ' on this pass.
                                    systemUpdatingStatus.errors = True
                                    ' Master rejected because EMG is active: the run counts as
                                    ' cancelled and the software reset is skipped.
                                    If systemUpdatingStatus.aDevicesUpdatingStatus(0).result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.EMG_ACTIVE Then
                                        systemUpdatingStatus.cancelled = True
                                        systemUpdatingStatus.emgOn = True
                                    End If

                                End If

                                If update Then
                                    ' The argument is True when any device failed, the run was
                                    ' cancelled or aborted, or the VLAN was not confirmed. The
                                    ' return value decides whether the export loop runs again.
                                    retryUpdate = pProcessUpdateLog(systemUpdatingStatus.cancelled Or systemUpdatingStatus.aborted Or systemUpdatingStatus.errors Or Not systemUpdatingStatus.vlanStatus.cofigured)
                                    ' Only entries without updateOk are reset, and the run flags
                                    ' are cleared so that the next pass starts without them.
                                    If retryUpdate Then pSystemUpdatingStatusRetry()
                                Else
                                    ' An import always makes exactly one pass.
                                    retryUpdate = False
                                End If

                            End While

                            ' This part runs only on export. An import has already set its link
                            ' state inside the pass.
                            If update Then

                                ' A clean export keeps the link. A cancel without errors goes
                                ' offline. Errors ask the user, and any answer other than No keeps
                                ' the link.
                                Dim keepOnline As Boolean = True

                                ' Example: the user cancels the master's upload. Its status goes
                                ' from updating to cancelled, cancelled is True and errors is
                                ' False, so the system goes offline. An EMG also sets errors, so
                                ' it leads to the question instead.
                                If systemUpdatingStatus.cancelled And Not systemUpdatingStatus.errors Then
                                    keepOnline = False
                                ElseIf systemUpdatingStatus.errors Then
                                    Dim answerOnline As DialogResult = clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ErrorExportarProyectoSeguirOnline, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False)
                                    If answerOnline = DialogResult.Yes Then
                                        keepOnline = True
                                    ElseIf answerOnline = DialogResult.No Then
                                        keepOnline = False
                                    End If
                                End If

                                ' Offered only after a clean export. SysUpdating is cleared before
                                ' the upload is raised.
                                If Not systemUpdatingStatus.cancelled And Not systemUpdatingStatus.errors AndAlso clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoBackupExportacionCorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Question, "", False, False, "", False) = DialogResult.Yes Then
                                    General.Sistema.SysStatus.SysUpdating = False
                                    clsNEOcGUI.raiseUploadProjectBackup(Sys.SYSCTRL_SELECTION.NEO_CTRL)
                                    ' The backup controller's own project backup is raised only on
                                    ' NeoPlus projects with master-backup enabled.
                                    If General.Sistema.isNeoPlusProject AndAlso General.Sistema.MasterBackupEnabled Then
                                        clsNEOcGUI.raiseUploadProjectBackup(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP)
                                    End If
                                End If

                                ' The status check on the master also catches an EMG that did not
                                ' set emgOn.
                                If Not systemUpdatingStatus.cancelled And Not systemUpdatingStatus.emgOn And Not (systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingEMG) Then
                                    ' The software reset runs on a worker thread, with the same
                                    ' DoEvents wait as the factory reset.
                                    clsNEOcGUI.pShowSyncDialog(My.Resources.StringResources.ReiniciarEquipos, My.Resources.StringResources.ExportandoSistemaHacia & " " & General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_ACTIVE).IP)
                                    workerThread = New Thread(AddressOf pSetDevicesSoftwareReset)
                                    workerThread.Start()
                                    While workerThread.IsAlive
                                        Application.DoEvents()
                                    End While
                                    workerThread = Nothing
                                    clsNEOcGUI.pHideSyncDialog()
                                End If

                                ' Data retrieval is restarted only when the link is kept.
                                If keepOnline Then
                                    General.Sistema.WorkMode = Sys.WorkingMode.NEOcLinkedToNeoPlus
                                    General.Sistema.SysStatus.SysCtrlLinked = True
                                    General.Sistema.SysStatus.SysCtrlBackupLinked = True
                                    clsNEOcGUI.frmMain.pSetSystemLinked(True)
                                    mdlMain.pStartDataRetrievalTimers()
                                Else
                                    ' Each device is taken offline directly with
                                    ' pSetOffline(False), not through this module's pSetOffline.
                                    ' No online values are passed on, and no config copy between
                                    ' main and backup takes place.
                                    General.Sistema.WorkMode = Sys.WorkingMode.Offline
                                    General.Sistema.SysStatus.SysCtrlLinked = False
                                    General.Sistema.SysStatus.SysCtrlBackupLinked = False
                                    clsNEOcGUI.frmMain.pSetSystemLinked(False)
                                    For Each device As IEquipment In General.Sistema.Equipment
                                        If device.GetType = GetType(NEOExtension) Then
                                            DirectCast(device, NEOExtension).DLLReference.pSetOffline(False)
                                        ElseIf device.GetType = GetType(NEO) Then
                                            DirectCast(device, NEO).DLLReference.pSetOffline(False)
                                        End If
                                    Next
                                End If

                            End If

                        End If

                        ' Reached on both import and export. On import no maintenance timer
                        ' exists, hence the Nothing check.
                        General.Sistema.SysStatus.SysUpdating = False

                        ' The timer is set back to Nothing so that this test stays correct on the
                        ' next call, and a new export creates a fresh timer.
                        If Not tmrKeepMaintenanceMode Is Nothing Then
                            tmrKeepMaintenanceMode.Stop()
                            tmrKeepMaintenanceMode.Dispose()
                            tmrKeepMaintenanceMode = Nothing
                        End If

                    ElseIf General.Sistema.WorkMode <> Sys.WorkingMode.Offline Then

                        ' Goes offline with copyOn2Off True, so the online values are passed to
                        ' the device libraries.
                        pSetOffline(True)

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' idle is set by init and retry, and updating while a device's cancel dialog is open.
    ''' cancelled comes from a user cancel. updatingError is also set when a device cannot be found.
    ''' The other values come from the upload event handlers.
    ''' </summary>
    Friend Enum eUpdatingStatus As Integer

        idle = 0
        updating
        updatingOk
        updatingEMG
        updatingAborted
        updatingError
        connectionLost
        noOnDate
        modelMismatch
        cancelled
        firmwareUnknown
        firmwareErrorFlexnet
        etxFwNoCompatible
        unknownError

    End Enum

    ''' <summary>
    ''' One entry per device in an update run. result holds a "state" entry, and uLog holds the
    ''' device's update log when it was not empty.
    ''' </summary>
    Friend Structure sDEVICE_UPDATING_STATUS

        Dim status As eUpdatingStatus
        ''' <summary>
        ''' The project Id of the equipment.
        ''' </summary>
        Dim id As Integer
        ''' <summary>
        ''' index + 1 for the master and the slaves, and 1 for the backup.
        ''' </summary>
        Dim flexnetId As Byte
        ''' <summary>
        ''' The project key at init time. It is not updated when the project device gets the
        ''' prefixed key after a successful export.
        ''' </summary>
        Dim key As String
        ''' <summary>
        ''' For a slave, this is joined from the master's flexnetSlaves record, not taken from the
        ''' project device.
        ''' </summary>
        Dim ip As String
        Dim model As String
        Dim online As Boolean
        Dim correctModel As Boolean
        ''' <summary>
        ''' True only after an upload finished with an empty log. pSystemUpdatingStatusRetry resets
        ''' every entry where it is False.
        ''' </summary>
        Dim updateOk As Boolean
        Dim progress As Integer
        Dim finished As Boolean
        Dim uLog As Dictionary(Of String, MELDAREL.Device.NEO240EN.sUPDATING_ITEM_RESULT)
        Dim result As Collection
        ''' <summary>
        ''' Written only by hUpdatingEtxFirmwareNoCompatible, with the version the device reported.
        ''' </summary>
        Dim deviceEtxFw As UInt16
        ''' <summary>
        ''' Set only on the entry appended for the backup. The other entries keep the default False
        ''' from ReDim.
        ''' </summary>
        Dim isBackup As Boolean

    End Structure

    ''' <summary>
    ''' The order of aDevicesUpdatingStatus is fixed by pSystemUpdatingStatusInit: 0 is the master,
    ''' then the slaves, and the backup last with isBackup set. devCount is the array length.
    ''' </summary>
    Friend Structure sSYSTEM_UPDATING_STATUS

        ''' <summary>
        ''' errors, cancelled and emgOn feed the argument to pProcessUpdateLog and the end-of-export
        ''' choices. cancelled also skips the extension loop and the software reset.
        ''' </summary>
        Dim errors As Boolean
        Dim cancelled As Boolean
        Dim emgOn As Boolean
        Dim aborted As Boolean
        Dim aDevicesUpdatingStatus() As sDEVICE_UPDATING_STATUS
        ''' <summary>
        ''' Set before each upload dialog. hTimerUpdating looks the device up by this key, and the
        ''' event handlers write at the index.
        ''' </summary>
        Dim currentUpdatingDeviceKey As String
        Dim currentUpdatingDeviceIndex As Integer
        ''' <summary>
        ''' Equals the array length. The export loops run from 1 to devCount - 1, so a value of 0 or
        ''' 1 means there is no extension or backup pass.
        ''' </summary>
        Dim devCount As Integer
        ''' <summary>
        ''' Cleared by pSystemUpdatingStatusInit but not by pSystemUpdatingStatusRetry, so it
        ''' carries over between passes.
        ''' </summary>
        Dim vlanStatus As sSYSTEM_VLAN_STATUS

    End Structure

    ''' <summary>
    ''' cofigured is True only when foSetSystemVLAN saw both values confirmed on the master.
    ''' </summary>
    Friend Structure sSYSTEM_VLAN_STATUS

        Dim vlan_datos As UInt16
        Dim vlan_audio As UInt16
        Dim cofigured As Boolean

    End Structure

    ''' <summary>
    ''' Shared with the event handlers and hTimerUpdating, which reach the current entry through
    ''' currentUpdatingDeviceIndex.
    ''' </summary>
    Private systemUpdatingStatus As sSYSTEM_UPDATING_STATUS

    ''' <summary>
    ''' Returns True only once the master reports a non-zero firmware and both VLAN values as sent.
    ''' It gives up after 300 × 100 ms = 30 s. DoEvents keeps the wait dialog responsive.
    ''' </summary>
    Private Function foSetSystemVLAN(ByVal vlan_datos As UInt16, ByVal vlan_audio As UInt16) As Boolean

        Dim neoMaster As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL)
        Dim retries As Integer = 0
        Dim timeout As Boolean = False

        If IsNothing(neoMaster) Then Return False 'sistema sin neo master
        If Not neoMaster.DLLReference.Online Then Return False 'neo not online

        ' Any state other than 1 counts as a failed command.
        If neoMaster.DLLReference.foSetVLAN(vlan_datos, vlan_audio, True)("state") <> 1 Then Return False

        ' Waits until the master reports a known firmware and both VLAN values read back equal to
        ' the ones sent.
        While neoMaster.DLLReference.NeoConfig.deviceInfo.etxFwVer = 0 OrElse
              neoMaster.DLLReference.NeoConfig.ethConfig.vlan_audio <> vlan_audio OrElse
              neoMaster.DLLReference.NeoConfig.ethConfig.vlan_datos <> vlan_datos

            ' Trace: retries goes from 0 to 300 over 300 passes of 100 ms each. The 301st pass
            ' finds 300 and sets timeout.
            If retries = 300 Then
                timeout = True
                Exit While
            Else
                retries += 1
                ' DoEvents comes before each sleep, so the VLAN wait dialog keeps painting.
                Application.DoEvents()
                Thread.Sleep(100)
            End If

        End While

        ' Without a timeout, the loop only ends when both VLAN values match.
        If timeout Then

            Return False

        ElseIf neoMaster.DLLReference.NeoConfig.ethConfig.vlan_audio = vlan_audio AndAlso neoMaster.DLLReference.NeoConfig.ethConfig.vlan_datos = vlan_datos Then

            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Copies the main's offline configuration onto the backup and then restores the backup's own
    ''' Ethernet settings, MAC and serial. With reverse set, the roles swap. Any exception is
    ''' swallowed.
    ''' </summary>
    Private Sub pCopyOfflineConfigFromMainToBackup(Optional ByVal reverse As Boolean = False)

        Dim neoMain As NEO = Nothing
        Dim neoBackup As NEO = Nothing
        Dim stream As IO.MemoryStream = Nothing

        Try

            ' reverse swaps the roles. pSetOffline uses it when the backup was the active
            ' controller, so the backup's configuration goes onto the master.
            If reverse Then
                neoMain = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP)
                neoBackup = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL)
            Else
                neoMain = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL)
                neoBackup = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP)
            End If

            Dim ethConfig As MELDAREL.Device.NEO240EN.sNEO240EN_ETHERNET_CONFIG = Nothing
            Dim serial As String = String.Empty
            Dim mac As Byte() = {}

            ' If either controller is missing, the sub returns before anything is changed.
            If neoBackup Is Nothing Then Return
            If neoMain Is Nothing Then Return

            ' The backup goes offline before its identity values are read and its configuration is
            ' overwritten.
            neoBackup.DLLReference.pSetOffline(False)
            ' Saved before the copy and written back after it, so that the backup keeps its own
            ' network identity.
            ethConfig = neoBackup.DLLReference.NeoConfig.ethConfig
            serial = neoBackup.DLLReference.NeoConfig.deviceInfo.serial
            mac = neoBackup.DLLReference.NeoConfig.deviceInfo.mac

            ' The copy happens only when reading the main's offline config succeeds. Otherwise the
            ' backup has only been taken offline.
            If neoMain.DLLReference.fbGetOfflineConfig(stream) Then
                neoBackup.DLLReference.pCopyOnlineValuesToOfflineValues(stream)
                ' The saved Ethernet settings are written back first, then the MAC and the serial.
                ' These override whatever arrived with the main's stream.
                neoBackup.DLLReference.foSetEthernetConfig(ethConfig.ip, ethConfig.mask, ethConfig.gateway, ethConfig.dns, False)
                neoBackup.DLLReference.foSetMac(mac)
                neoBackup.DLLReference.foSetSerialNumber(serial, False)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Two slaves plus a backup give devCount 4: 0 is the master, 1–2 are the slaves and 3 is the
    ''' backup. flexnetId is index + 1, except for the backup, which gets 1. A slave not found in
    ''' the project keeps no key, IP or id.
    ''' </summary>
    Private Sub pSystemUpdatingStatusInit()

        Try

            Dim neoMaster As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL)
            Dim neoBackup As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP)
            Dim neoSlave As NEOExtension

            With systemUpdatingStatus

                ' The VLAN defaults of 1 and not-configured. pSystemUpdatingStatusRetry does not
                ' touch them.
                .vlanStatus.vlan_datos = 1
                .vlanStatus.vlan_audio = 1
                .vlanStatus.cofigured = False

                .devCount = 0
                .currentUpdatingDeviceKey = String.Empty
                .currentUpdatingDeviceIndex = 0
                ' An empty array, not Nothing, so a project without a master leaves devCount 0 and
                ' a zero-length array.
                .aDevicesUpdatingStatus = {}
                .errors = False
                .cancelled = False
                .emgOn = False

                If Not neoMaster Is Nothing Then

                    If Not neoMaster.DLLReference.NeoConfig.flexnetSlaves Is Nothing Then
                        ' One entry for each Flexnet slave the master lists, plus one for the
                        ' master. The project's own extension count plays no part.
                        .devCount = neoMaster.DLLReference.NeoConfig.flexnetSlaves.Length + 1
                    Else
                        .devCount = 1
                    End If

                    ' An upper bound of devCount - 1 gives exactly devCount entries.
                    ReDim .aDevicesUpdatingStatus(.devCount - 1)

                    For idevice As Integer = 0 To .devCount - 1

                        .aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.idle
                        .aDevicesUpdatingStatus(idevice).finished = False
                        .aDevicesUpdatingStatus(idevice).online = True
                        .aDevicesUpdatingStatus(idevice).progress = 0
                        .aDevicesUpdatingStatus(idevice).uLog = Nothing
                        .aDevicesUpdatingStatus(idevice).updateOk = False
                        ' The master gets 1, and slave entry i gets i + 1.
                        .aDevicesUpdatingStatus(idevice).flexnetId = idevice + 1
                        .aDevicesUpdatingStatus(idevice).correctModel = True

                        If idevice = 0 Then

                            .aDevicesUpdatingStatus(idevice).ip = neoMaster.IP
                            .aDevicesUpdatingStatus(idevice).id = neoMaster.Id
                            .aDevicesUpdatingStatus(idevice).model = mdlMain.fsGetInnerModelStringFromModelCode(neoMaster.ModelCode)
                            .aDevicesUpdatingStatus(idevice).key = neoMaster.Key

                        Else

                            ' The slave at position idevice - 1 in the master's list fills entry
                            ' idevice.
                            neoSlave = General.Sistema.getEquipmentNEOextensionByFlexnetId(neoMaster.DLLReference.NeoConfig.flexnetSlaves(idevice - 1).id)

                            ' When the slave is not found, key, IP and id stay Nothing or 0, while
                            ' the status and flags above are still set.
                            If Not neoSlave Is Nothing Then

                                ' The IP comes from the master's record of the slave, with its
                                ' parts joined by dots.
                                .aDevicesUpdatingStatus(idevice).ip = String.Join(".", neoMaster.DLLReference.NeoConfig.flexnetSlaves(idevice - 1).IP)
                                .aDevicesUpdatingStatus(idevice).id = neoSlave.id
                                .aDevicesUpdatingStatus(idevice).model = mdlMain.fsGetInnerModelStringFromModelCode(neoMaster.DLLReference.NeoConfig.flexnetSlaves(idevice - 1).modelCode)
                                .aDevicesUpdatingStatus(idevice).key = neoSlave.Key

                            End If

                        End If

                    Next

                    If Not neoBackup Is Nothing Then

                        ' k = devCount is the first unused index.
                        Dim k As Integer = .devCount
                        ' Adds one slot at index devCount; devCount is then raised to match.
                        ReDim Preserve .aDevicesUpdatingStatus(k)

                        .aDevicesUpdatingStatus(k).status = eUpdatingStatus.idle
                        .aDevicesUpdatingStatus(k).finished = False
                        .aDevicesUpdatingStatus(k).online = True
                        .aDevicesUpdatingStatus(k).progress = 0
                        .aDevicesUpdatingStatus(k).uLog = Nothing
                        .aDevicesUpdatingStatus(k).updateOk = False
                        .aDevicesUpdatingStatus(k).flexnetId = 1
                        .aDevicesUpdatingStatus(k).correctModel = True
                        .aDevicesUpdatingStatus(k).ip = neoBackup.IP
                        .aDevicesUpdatingStatus(k).id = neoBackup.Id
                        .aDevicesUpdatingStatus(k).model = mdlMain.fsGetInnerModelStringFromModelCode(neoBackup.ModelCode)
                        .aDevicesUpdatingStatus(k).key = neoBackup.Key
                        .aDevicesUpdatingStatus(k).isBackup = True

                        ' devCount now counts the backup as well.
                        .devCount += 1

                    End If

                End If

            End With

        Catch ex As Exception

            ' Resetting the structure leaves devCount 0 and no device array.
            systemUpdatingStatus = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Resets only the devices not yet updated. Successful entries keep updatingOk, so the next
    ''' pass skips them.
    ''' </summary>
    Private Sub pSystemUpdatingStatusRetry()

        Try

            With systemUpdatingStatus

                ' The run flags are cleared here, while vlanStatus keeps the values from the
                ' previous pass.
                .currentUpdatingDeviceKey = String.Empty
                .currentUpdatingDeviceIndex = 0
                .errors = False
                .cancelled = False
                .emgOn = False

                For idevice As Integer = 0 To .devCount - 1
                    ' Entries with updateOk True keep their updatingOk status. An entry whose
                    ' upload finished but left a non-empty log has updateOk False, so it is reset
                    ' to idle here and exported again.
                    If Not .aDevicesUpdatingStatus(idevice).updateOk Then
                        .aDevicesUpdatingStatus(idevice).status = eUpdatingStatus.idle
                        .aDevicesUpdatingStatus(idevice).finished = False
                        .aDevicesUpdatingStatus(idevice).online = True
                        .aDevicesUpdatingStatus(idevice).progress = 0
                        .aDevicesUpdatingStatus(idevice).uLog = Nothing
                        .aDevicesUpdatingStatus(idevice).updateOk = False
                        .aDevicesUpdatingStatus(idevice).correctModel = True
                    End If
                Next

            End With

        Catch ex As Exception

            ' On failure, the same recovery as in pSystemUpdatingStatusInit.
            systemUpdatingStatus = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Takes the master, the backup and the Flexnet slaves offline when the system is not already
    ''' offline. With copyOn2Off, their online values are passed to the device libraries. Always
    ''' marks the main form unlinked.
    ''' </summary>
    Private Sub pSetOffline(Optional ByVal copyOn2Off As Boolean = False, Optional copyBackupToMain As Boolean = False)

        Dim neoMaster As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL)
        Dim neoBackup As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP)
        Dim backupCountdown As Byte = 0
        Dim backupActive As Boolean = False

        If Not neoMaster Is Nothing Then

            ' When the system is already offline, only the form is marked unlinked and
            ' neoDataUpdated is cleared.
            If General.Sistema.WorkMode <> Sys.WorkingMode.Offline Then

                ' Read before WorkMode changes. It chooses the direction of the config copy
                ' further down.
                If General.Sistema.SysStatus.SysCtrlBackupActive Then backupActive = True
                General.Sistema.WorkMode = Sys.WorkingMode.Offline

                ' The online status and both link flags are cleared before any device is
                ' contacted.
                appGUI.pEquipment_ClearOnlineStatus()
                General.Sistema.SysStatus.SysCtrlLinked = False
                General.Sistema.SysStatus.SysCtrlBackupLinked = False

                ' Only a connected master gets the subscription call. A disconnected master also
                ' ends the on-date wait below on its first pass.
                If neoMaster.DLLReference.Connected Then neoMaster.DLLReference.EventManagerActivateSubscription(60)

                ' backupCountdown is shared with the backup wait below and never reset. Together
                ' the two waits last at most 100 × 10 ms, about 1 s.
                While Not neoMaster.DLLReference.OnDate
                    ' Trace: if the master reaches on date after 30 steps, the backup wait below
                    ' has at most 70 steps left.
                    If (Not neoMaster.DLLReference.Connected) Or (backupCountdown = 100) Then Exit While
                    backupCountdown += 1
                    Thread.Sleep(10)
                End While

                ' Pending audio file transfers are aborted before the controller goes offline.
                neoMaster.DLLReference.foAbortAllAudioFileTx()
                ' The master goes offline with the caller's copyOn2Off, after its audio transfers
                ' were aborted.
                neoMaster.DLLReference.pSetOffline(copyOn2Off)

                ' The zone list is refreshed only when it is visible.
                If clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsVisible Then
                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                End If

                If Not neoBackup Is Nothing Then

                    If neoBackup.DLLReference.Connected Then neoBackup.DLLReference.EventManagerActivateSubscription(60)

                    While Not neoBackup.DLLReference.OnDate
                        If Not neoBackup.DLLReference.Connected Or backupCountdown = 100 Then Exit While
                        backupCountdown += 1
                        Thread.Sleep(10)
                    End While

                    neoBackup.DLLReference.foAbortAllAudioFileTx()
                    ' The backup goes offline with the same copyOn2Off flag as the master.
                    neoBackup.DLLReference.pSetOffline(copyOn2Off)

                    ' When the backup was active, its configuration is copied onto the master.
                    ' Otherwise the master's configuration goes onto the backup. In both cases the
                    ' target keeps its own Ethernet settings, MAC and serial.
                    If backupActive Then
                        pCopyOfflineConfigFromMainToBackup(True)
                    Else
                        pCopyOfflineConfigFromMainToBackup()
                    End If

                    ' Both calls run only when a backup exists, after the config copy.
                    pCheckZALROVIO(True)
                    pCheckVCC(True)

                End If

                ' A master without a slave list skips this step. Slaves are found through the
                ' Flexnet id the master reports.
                If Not neoMaster.DLLReference.NeoConfig.flexnetSlaves Is Nothing Then

                    For i As Integer = 0 To neoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                        Dim neoSlave As NEOExtension = General.Sistema.getEquipmentNEOextensionByFlexnetId(neoMaster.DLLReference.NeoConfig.flexnetSlaves(i).id)

                        If Not neoSlave Is Nothing Then
                            ' A slave's online values are passed only when the master does not
                            ' list it as missing and it is connected.
                            neoSlave.DLLReference.pSetOffline(copyOn2Off And Not neoMaster.DLLReference.NeoConfig.flexnetSlaves(i).missing And neoSlave.DLLReference.Connected)
                        End If

                    Next

                End If

            End If

            ' Runs whenever a master exists, even when the system was already offline.
            clsNEOcGUI.frmMain.pSetSystemLinked(False)
            neoDataUpdated = False

        End If

    End Sub

    Private Sub pAddUpdatingHandlers(ByVal key As String)

        ' An unknown key adds no handlers.
        Dim eq As IEquipment = General.Sistema.getEquipment(key)

        If Not eq Is Nothing Then

            ' The case comparison matches the exact type. An object of any other type gets no
            ' handlers.
            Select Case eq.GetType

                Case GetType(NEO)

                    ' The NEO branch subscribes ten events. The extension branch subscribes the
                    ' same set except evUploadOfflineValuesFirmwareErrorFlexnet.
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesFinished, AddressOf hUpdatingFinished
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesAborted, AddressOf hUpdatingAborted
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesError, AddressOf hUpdatingError
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesEMG, AddressOf hUpdatingEMG
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesConnectionLost, AddressOf hUpdatingConnectionLost
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesOnDateTimeout, AddressOf hUpdatingOnDateTimeout
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesModelMismatch, AddressOf hUpdatingModelMismatch
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesFirmwareVersionUnknown, AddressOf hUpdatingFirmwareUnknown
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesEtxFirmwareVersionNoCompatible, AddressOf hUpdatingEtxFirmwareNoCompatible
                    AddHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesFirmwareErrorFlexnet, AddressOf hUpdatingFirmwareErrorFlexnet

                Case GetType(NEOExtension)

                    AddHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesFinished, AddressOf hUpdatingFinished
                    AddHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesAborted, AddressOf hUpdatingAborted
                    AddHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesError, AddressOf hUpdatingError
                    AddHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesEMG, AddressOf hUpdatingEMG
                    AddHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesConnectionLost, AddressOf hUpdatingConnectionLost
                    AddHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesOnDateTimeout, AddressOf hUpdatingOnDateTimeout
                    AddHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesModelMismatch, AddressOf hUpdatingModelMismatch
                    AddHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesFirmwareVersionUnknown, AddressOf hUpdatingFirmwareUnknown
                    AddHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesEtxFirmwareVersionNoCompatible, AddressOf hUpdatingEtxFirmwareNoCompatible

            End Select

        End If

    End Sub

    Private Sub pRemoveUpdatingHandlers(ByVal key As String)

        ' In .NET, removing a handler that is not attached does nothing. This sub can therefore
        ' run before the first add.
        Dim eq As IEquipment = General.Sistema.getEquipment(key)

        If Not eq Is Nothing Then

            Select Case eq.GetType

                Case GetType(NEO)

                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesFinished, AddressOf hUpdatingFinished
                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesAborted, AddressOf hUpdatingAborted
                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesError, AddressOf hUpdatingError
                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesEMG, AddressOf hUpdatingEMG
                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesConnectionLost, AddressOf hUpdatingConnectionLost
                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesOnDateTimeout, AddressOf hUpdatingOnDateTimeout
                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesModelMismatch, AddressOf hUpdatingModelMismatch
                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesFirmwareVersionUnknown, AddressOf hUpdatingFirmwareUnknown
                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesEtxFirmwareVersionNoCompatible, AddressOf hUpdatingEtxFirmwareNoCompatible
                    RemoveHandler DirectCast(eq, NEO).DLLReference.evUploadOfflineValuesFirmwareErrorFlexnet, AddressOf hUpdatingFirmwareErrorFlexnet

                Case GetType(NEOExtension)

                    RemoveHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesFinished, AddressOf hUpdatingFinished
                    RemoveHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesAborted, AddressOf hUpdatingAborted
                    RemoveHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesError, AddressOf hUpdatingError
                    RemoveHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesEMG, AddressOf hUpdatingEMG
                    RemoveHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesConnectionLost, AddressOf hUpdatingConnectionLost
                    RemoveHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesOnDateTimeout, AddressOf hUpdatingOnDateTimeout
                    RemoveHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesModelMismatch, AddressOf hUpdatingModelMismatch
                    RemoveHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesFirmwareVersionUnknown, AddressOf hUpdatingFirmwareUnknown
                    RemoveHandler DirectCast(eq, NEOExtension).DLLReference.evUploadOfflineValuesEtxFirmwareVersionNoCompatible, AddressOf hUpdatingEtxFirmwareNoCompatible

            End Select

        End If

    End Sub


    ''' <summary>
    ''' Windows Forms timers tick only while the UI thread pumps messages, that is, during modal
    ''' dialogs and DoEvents loops. They do not tick during Thread.Sleep on that thread.
    ''' </summary>
    Private tmrUpdating As System.Windows.Forms.Timer
    ''' <summary>
    ''' Set to zero before each device's dialog opens, and advanced by hTimerUpdating on each tick.
    ''' </summary>
    Private dtUpdatingTimeElapsed As TimeSpan
    ''' <summary>
    ''' Must match the step of 1,000,000 ticks in hTimerUpdating. Changing one without the other
    ''' makes the displayed elapsed time wrong.
    ''' </summary>
    Private Const TMR_UPDATING_TICK As Integer = 100

    ''' <summary>
    ''' One timer per export. It is disposed and set to Nothing at the end of pSetSystemWorkingMode.
    ''' </summary>
    Private tmrKeepMaintenanceMode As System.Windows.Forms.Timer
    ''' <summary>
    ''' Maintenance mode is re-sent every four seconds while messages are being pumped.
    ''' </summary>
    Private Const TMR_MAINTENANCE_MODE_TICK As Integer = 4000

    ''' <summary>
    ''' Every upload event handler records its outcome at currentUpdatingDeviceIndex and hides
    ''' frmDialog. Hiding the dialog is what ends the cancel dialog waiting in
    ''' pSetSystemWorkingMode.
    ''' </summary>
    Private Sub hUpdatingFinished()
        ' Progress goes to 100, with empty labels, before the dialog is hidden.
        clsNEOcGUI.frmDialog.pSetProgress(100, "", "")
        ' The status is written before Hide, so pSetSystemWorkingMode reads updatingOk once the
        ' dialog returns.
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.updatingOk
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    Private Sub hUpdatingEMG()
        ' On the master and on extensions alike, this status cancels the run and suppresses the
        ' software reset.
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.updatingEMG
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    Private Sub hUpdatingAborted()
        ' Counted as an error, not as a cancel, so the run goes on to the next device.
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.updatingAborted
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    Private Sub hUpdatingError()
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.updatingError
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    Private Sub hUpdatingConnectionLost()
        ' Counted as an error, with the same effect on the master and on extensions.
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.connectionLost
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    Private Sub hUpdatingOnDateTimeout()
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.noOnDate
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    Private Sub hUpdatingModelMismatch()
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.modelMismatch
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    Private Sub hUpdatingFirmwareUnknown()
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.firmwareUnknown
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    ''' <summary>
    ''' The firmware reported by the device is stored with the status.
    ''' </summary>
    Private Sub hUpdatingEtxFirmwareNoCompatible(deviceEtxFw As UInt16)
        ' The status is written first, and the device's firmware is stored alongside it before the
        ' dialog is hidden.
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.etxFwNoCompatible
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).deviceEtxFw = deviceEtxFw
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    Private Sub hUpdatingFirmwareErrorFlexnet()
        ' Only NEOs are subscribed to this event. On the master it cancels the whole run.
        systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.firmwareErrorFlexnet
        clsNEOcGUI.frmDialog.Hide()
    End Sub

    ''' <summary>
    ''' Each tick adds 1,000,000 ticks, which is 100 ms, to the elapsed time; this must match
    ''' TMR_UPDATING_TICK. 600 ticks show 00:01:00. Hours wraps after 23.
    ''' </summary>
    Private Sub hTimerUpdating()

        ' The key is set before the timer starts, so this lookup finds the device being exported.
        Dim eq As IEquipment = General.Sistema.getEquipment(systemUpdatingStatus.currentUpdatingDeviceKey)
        Dim progress As Integer = 0
        Dim labelText As String = String.Empty
        Dim labelSubtext As String = String.Empty

        ' 1,000,000 ticks of 100 ns each make 100 ms.
        dtUpdatingTimeElapsed = dtUpdatingTimeElapsed.Add(New TimeSpan(1000000))

        ' The return value of fiUpdatingProgress is the progress shown, and labelSubtext is shown
        ' beneath it.
        If eq.GetType = GetType(NEO) Then
            progress = DirectCast(eq, NEO).DLLReference.fiUpdatingProgress(labelSubtext)
        ElseIf eq.GetType = GetType(NEOExtension) Then
            progress = DirectCast(eq, NEOExtension).DLLReference.fiUpdatingProgress(labelSubtext)
        End If

        ' {0:00} pads each part to two digits. After 1,234 ticks the elapsed time is 123.4 s, and
        ' the label reads 00:02:03.
        labelText = My.Resources.StringResources.TiempoTranscurrido & ": " &
                             String.Format("{0:00}", dtUpdatingTimeElapsed.Hours) & ":" &
                             String.Format("{0:00}", dtUpdatingTimeElapsed.Minutes) & ":" &
                             String.Format("{0:00}", dtUpdatingTimeElapsed.Seconds)

        clsNEOcGUI.frmDialog.pSetProgress(progress, labelText, labelSubtext)

    End Sub

    ''' <summary>
    ''' Re-sends remote maintenance to the main and backup controllers on every tick. Exceptions are
    ''' ignored, so a failed tick does not interrupt the export.
    ''' </summary>
    Private Sub hTimerMaintenanceMode()

        Try

            ' Each controller that exists gets maintenance mode. The lookup is repeated for the
            ' call itself.
            If Not General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL) Is Nothing Then _
            General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL).DLLReference.foSetRemoteMaintenance(True)

            If Not General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP) Is Nothing Then _
            General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO_CTRL_BACKUP).DLLReference.foSetRemoteMaintenance(True)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The key is space-separated, and its first token names an eUPDATING_ITEMS value. A key that
    ''' does not parse, or an item missing the parts(1) or parts(2) it needs, returns an empty
    ''' string. A value without its own case returns the key unchanged.
    ''' </summary>
    Private Function fsGetUpdateItemKeyText(ByVal key As String) As String

        Dim parts() As String = {}
        Dim ret As String = String.Empty
        ' Split is outside the Try, so key must not be Nothing.
        parts = key.Split(" ")

        If parts.Length > 0 Then

            Try

                ' Enum.Parse is case-sensitive here, and it throws for an unknown name; the Catch
                ' turns that into an empty result. Example: "ZONE_MUTE 3" gives the Zona label,
                ' then 3, then the Mute label. "ZONE_MUTE" alone throws on parts(1) and returns an
                ' empty string.
                Select Case System.Enum.Parse(GetType(MELDAREL.Device.NEO240EN.eUPDATING_ITEMS), parts(0))
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.FLEXNET_DEVICE
                        ret = My.Resources.StringResources.EquiposFlexnet
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.EQ_SYS_CONFIG
                        ret = My.Resources.StringResources.Configuracion & " " & My.Resources.StringResources.ControladorDelSistema
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.EQ_SYS_DESC
                        ret = My.Resources.StringResources.Ubicación & " " & My.Resources.StringResources.ControladorDelSistema
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ACCESS_LVL_2_CONFIG
                        ret = My.Resources.StringResources.NivelDeAcceso & " 2 - " & My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ACCESS_LVL_2_PSW
                        ret = My.Resources.StringResources.NivelDeAcceso & " 2 - " & My.Resources.StringResources.Contraseña
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ACCESS_LVL_3_CONFIG
                        ret = My.Resources.StringResources.NivelDeAcceso & " 3 - " & My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ACCESS_LVL_3_PSW
                        ret = My.Resources.StringResources.NivelDeAcceso & " 3 - " & My.Resources.StringResources.Contraseña
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.GPIO_CONF
                        ' parts(1) is the number appended to the GPIO label. A key without it
                        ' throws and returns an empty string.
                        ret = My.Resources.StringResources.GPIO & " " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ECI_MASTER_CONFIG
                        ret = My.Resources.StringResources.EntradaECIgeneral
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZECI_CONFIG
                        ret = My.Resources.StringResources.EntradaECIzonal & " " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.STATE_INPUTS_CONFIG
                        ret = My.Resources.StringResources.EntradasDeEstado
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.EOL_CONF
                        ret = My.Resources.StringResources.EOL & " " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_SWITCH_ZONE_CONF
                        ret = My.Resources.StringResources.ImpTol
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_MON_CONF
                        ret = My.Resources.StringResources.ImpMed & " " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_IMP_NOM_CONF
                        ret = My.Resources.StringResources.ImpedanciaNominal & " " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_IMP_NOM_CONF_Z_A
                        ret = My.Resources.StringResources.ImpedanciaNominal & " A " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_IMP_NOM_CONF_Z_B
                        ret = My.Resources.StringResources.ImpedanciaNominal & " B " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_MON_PROTECT_CONF
                        ret = My.Resources.StringResources.ImpMed & " - " & My.Resources.StringResources.ImpMedProt & " " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_SUP_CH_ENABLE
                        ret = My.Resources.StringResources.SupervisionAmplificador & " - " & My.Resources.StringResources.Canal & " " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_MIC_GAIN
                        ret = My.Resources.StringResources.VAConfigGeneralMicrofonosPaDesc
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_SRC_GAIN
                        ret = My.Resources.StringResources.VAConfigGeneralFuentesPaDesc
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_SRC_BATT_GAIN
                        ret = My.Resources.StringResources.VAConfigGeneralFuentesPaBattDesc
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.UDP_ECHO_TRIGGER_ENABLE
                        ret = My.Resources.StringResources.HabilitarEcoTriggersUDP
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_MIC_OVERRIDE_PA
                        ret = My.Resources.StringResources.HabilitarOverridesConMicrofonosPA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_PA_DING_DONG
                        ret = My.Resources.StringResources.HabilitarDingDongPA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_VA_DING_DONG
                        ret = My.Resources.StringResources.HabilitarDingDongVA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_MIC_VOL
                        ret = My.Resources.StringResources.VolumenesVA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_PTT_SUP_DISABLE
                        ret = My.Resources.StringResources.DeshabilitarSupervisionPTT
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_PTT_ALL_CALL_PA
                        ret = My.Resources.StringResources.PTTEnableAllCallPA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_PTT_ALL_CALL_VA
                        ret = My.Resources.StringResources.PTTEnableAllCallVA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_LOOP_SUP_DISABLE
                        ret = My.Resources.StringResources.HabilitarSupervisionDeEnlaceBucle
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.VA_GRAL_CONFIG_OL
                        ret = My.Resources.StringResources.Salvapantallas
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.FLEXNET_CONFIG_VLAN
                        ret = My.Resources.StringResources.FlexNet & " - " & My.Resources.StringResources.VLAN
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.FLEXNET_CONFIG_AUDIO_PORT
                        ret = My.Resources.StringResources.FlexNet & " - " & My.Resources.StringResources.PermitirAudioPuertoXemg
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.FLEXNET_CONFIG_DATOS_PORT
                        ret = My.Resources.StringResources.FlexNet & " - " & My.Resources.StringResources.PermitirDatosPuertoXemg
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.FLEXNET_CONFIG_ECI_GRAL
                        ret = My.Resources.StringResources.FlexNet & " - " & My.Resources.StringResources.ECIgeneralPuntoEntrada
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_INPUT_CONF
                        ' The same item codes are labelled AES67 on NeoPlus projects and Cobranet
                        ' otherwise.
                        If General.Sistema.isNeoPlusProject Then
                            ret = My.Resources.StringResources.AES67Entradas
                        Else
                            ret = My.Resources.StringResources.CobranetEntradas
                        End If
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_INPUT_REMOVE
                        If General.Sistema.isNeoPlusProject Then
                            ret = My.Resources.StringResources.AES67Entradas & " - " & My.Resources.StringResources.Eliminar
                        Else
                            ret = My.Resources.StringResources.CobranetEntradas & " - " & My.Resources.StringResources.Eliminar
                        End If
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_INPUT_ADD
                        If General.Sistema.isNeoPlusProject Then
                            ret = My.Resources.StringResources.AES67Entradas & " - " & My.Resources.StringResources.Añadir
                        Else
                            ret = My.Resources.StringResources.CobranetEntradas & " - " & My.Resources.StringResources.Añadir
                        End If
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_INPUT_NAME_DESC
                        If General.Sistema.isNeoPlusProject Then
                            ret = My.Resources.StringResources.AES67Entradas & " - " & parts(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
                        Else
                            ret = My.Resources.StringResources.CobranetEntradas & " - " & parts(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
                        End If
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_INPUT_BUNDLE_CAN
                        If General.Sistema.isNeoPlusProject Then
                            ret = My.Resources.StringResources.AES67Entradas & " - " & parts(1) & " - " & My.Resources.StringResources.Bundle & "/" & My.Resources.StringResources.Canal
                        Else
                            ret = My.Resources.StringResources.CobranetEntradas & " - " & parts(1) & " - " & My.Resources.StringResources.Bundle & "/" & My.Resources.StringResources.Canal
                        End If
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_INPUT_MUTE
                        If General.Sistema.isNeoPlusProject Then
                            ret = My.Resources.StringResources.AES67Entradas & " - " & parts(1) & " - " & My.Resources.StringResources.Mute
                        Else
                            ret = My.Resources.StringResources.CobranetEntradas & " - " & parts(1) & " - " & My.Resources.StringResources.Mute
                        End If
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_INPUT_VOL
                        If General.Sistema.isNeoPlusProject Then
                            ret = My.Resources.StringResources.AES67Entradas & " - " & parts(1) & " - " & My.Resources.StringResources.Volumen
                        Else
                            ret = My.Resources.StringResources.CobranetEntradas & " - " & parts(1) & " - " & My.Resources.StringResources.Volumen
                        End If
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_INPUT_VOL_VA
                        If General.Sistema.isNeoPlusProject Then
                            ret = My.Resources.StringResources.AES67Entradas & " - " & parts(1) & " - " & My.Resources.StringResources.VolumenVA
                        Else
                            ret = My.Resources.StringResources.CobranetEntradas & " - " & parts(1) & " - " & My.Resources.StringResources.VolumenVA
                        End If
                    ' The two broadcast items share a single label.
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.COBRANET_BCAST_BUNDLE_ENABLE, MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.COBRANET_BCAST_ENABLE
                        ret = My.Resources.StringResources.CobranetDifusion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_OUTPUT_ENABLE, MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_OUTPUT_PARAM
                        ret = My.Resources.StringResources.AES67Transmision
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_GRL_CONFIG
                        ret = My.Resources.StringResources.AES67Modulo
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AES67_CUSTOM_STREAMS_CONFIG
                        ret = My.Resources.StringResources.AES67CustomStreams
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ALL_ZONES_CONFIG
                        ret = My.Resources.StringResources.Zonas & " - " & My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ALL_ZONES_REMOVE
                        ret = My.Resources.StringResources.Zonas & " - " & My.Resources.StringResources.Eliminar & " " & My.Resources.StringResources.TodasLasZonas
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_REMOVE
                        ret = My.Resources.StringResources.Zona & " " & parts(1) & " - " & My.Resources.StringResources.Eliminar
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_ADD
                        ret = My.Resources.StringResources.Zonas & " - " & My.Resources.StringResources.Añadir & " " & parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_DSARM
                        ret = My.Resources.StringResources.Zona & " " & parts(1) & " - " & My.Resources.StringResources.Desarmar
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_NAME_DESC
                        ret = My.Resources.StringResources.Zona & " " & parts(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_ROUTING
                        ret = My.Resources.StringResources.Zona & " " & parts(1) & " - " & My.Resources.StringResources.Rutado
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_MUTE
                        ret = My.Resources.StringResources.Zona & " " & parts(1) & " - " & My.Resources.StringResources.Mute
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_VOL
                        ret = My.Resources.StringResources.Zona & " " & parts(1) & " - " & My.Resources.StringResources.Volumen
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_VOL_VA
                        ret = My.Resources.StringResources.Zona & " " & parts(1) & " - " & My.Resources.StringResources.VolumenVA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ALL_ZONES_GROUP_CONFIG
                        ret = My.Resources.StringResources.GruposDeZonasCorto & " - " & My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AUDIO_INPUTS_CONFIG
                        ret = My.Resources.StringResources.EntradasDeAudio & " - " & My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AUDIO_INPUT_NAME_DESC
                        ret = My.Resources.StringResources.EntradaDeAudio & " " & parts(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AUDIO_INPUT_MUTE
                        ret = My.Resources.StringResources.EntradaDeAudio & " " & parts(1) & " - " & My.Resources.StringResources.Mute
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AUDIO_INPUT_VOL
                        ret = My.Resources.StringResources.EntradaDeAudio & " " & parts(1) & " - " & My.Resources.StringResources.Volumen
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AUDIO_INPUT_VOL_VA
                        ret = My.Resources.StringResources.EntradaDeAudio & " " & parts(1) & " - " & My.Resources.StringResources.VolumenVA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AUDIO_INPUT_LOUDNESS
                        ret = My.Resources.StringResources.EntradaDeAudio & " " & parts(1) & " - " & My.Resources.StringResources.LSE
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AUDIO_INPUT_EQ_NAME
                        ' Uses both parts(1) and parts(2). A key with only two tokens throws and
                        ' returns an empty string.
                        ret = My.Resources.StringResources.EntradaDeAudio & " " & parts(1) & " - " & My.Resources.StringResources.EditarEq & " " & parts(2)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AUDIO_INPUT_EQ
                        ret = My.Resources.StringResources.EntradaDeAudio & " " & parts(1) & " - " & My.Resources.StringResources.Eq
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.PRIORITIZE_LIVE_INPUTS_CONFIG
                        ret = My.Resources.StringResources.PrioVolEntrada & " - " & My.Resources.StringResources.PrioConfig
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUTS_CONFIG
                        ret = My.Resources.StringResources.SalidasDeAmplificacion & " - " & My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_ZONE
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.Zona
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_RESERVE_SET
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.CanalDeReservaSi
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_RESERVE_UNSET
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.CanalDeReservaNo
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_RESERVE_ASSIGNED
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.CanalReservaAsignado
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_NAME_DESC
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_MUTE
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.Mute
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_VOL
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.Volumen
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_LOUDNESS
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.Loudness
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_EQ
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.Eq
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_EQ_NAME
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.EditarEq & " " & parts(2)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.AMP_OUTPUT_PRIO_CONF
                        ret = My.Resources.StringResources.SalidaDeAmplificación & " " & parts(1) & " - " & My.Resources.StringResources.PrioConfig
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.PRIORITIZED_LIVE_INPUT_ASSIGNMENT
                        ret = My.Resources.StringResources.FuenteLive + " " + parts(1)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.OVERRIDE_CHANNEL_CONFIG_GRAL
                        ret = My.Resources.StringResources.Override + " - " + My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.OVERRIDE_CHANNEL_CONFIG
                        ' The override label takes parts(1) as its number and parts(2) as the
                        ' zone.
                        ret = My.Resources.StringResources.Override + " " + parts(1) + " - " + My.Resources.StringResources.Zona + " " + parts(2)
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_CONTROLLER_VCC64_CONFIG
                        ret = My.Resources.StringResources.ControladoresZonasPA + " VCC-64 - " + My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_CONTROLLER_VCC64_REMOVE
                        ret = My.Resources.StringResources.ControladoresZonasPA + " VCC-64 - " + My.Resources.StringResources.Eliminar
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_CONTROLLER_VCC64_ZONE_CONFIG
                        ret = My.Resources.StringResources.ControladorZonasPA + " VCC-64 " + parts(1) + " - " + My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_CONTROLLER_VCC64_ZONE_REMOVE
                        ret = My.Resources.StringResources.ControladorZonasPA + " VCC-64 " + parts(1) + " - " + My.Resources.StringResources.Eliminar
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ACSINET_DOMINIO
                        ret = My.Resources.StringResources.ZALROVIONetDominio
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZALROVIO_CONFIG
                        ' On NeoPlus projects this item gets a different label, while the two
                        ' volume items below always use the ZALROVIO label.
                        If General.Sistema.isNeoPlusProject Then
                            ret = My.Resources.StringResources.ACSIyACSINET & " - " & My.Resources.StringResources.Configuracion
                        Else
                            ret = My.Resources.StringResources.ZALROVIO & " - " & My.Resources.StringResources.Configuracion
                        End If
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZALROVIO_ZONES_VOL_PA
                        ret = My.Resources.StringResources.ZALROVIO & " - " & My.Resources.StringResources.VolumenPA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZALROVIO_ZONES_VOL_VA
                        ret = My.Resources.StringResources.ZALROVIO & " - " & My.Resources.StringResources.VolumenVA
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.SYS_EVENT_CONFIG
                        ret = My.Resources.StringResources.EventosDelSistema & " - " & My.Resources.StringResources.Configuracion
                    Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ZONE_INFO
                        ret = My.Resources.StringResources.Zonas & " - " & My.Resources.StringResources.Info
                    Case Else
                        ' A value that parses but has no case of its own returns the whole key,
                        ' including any numbers after the first token.
                        ret = key
                End Select

            Catch ex As Exception
            End Try

        End If

        ' Empty after a parse or index failure; otherwise the built label or the unchanged key.
        Return ret

    End Function

End Module

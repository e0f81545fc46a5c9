' Moves the controller system between offline project editing and online linking, including
' exporting the project to the main controller, its Flexnet extensions and an optional backup
' controller. hGui_ChangeSystemLinkState is the entry point: it validates the setup and calls
' pSetSystemWorkingMode. That method checks connectivity and firmware, can factory-reset devices
' on a worker thread, then pushes the configuration device by device while a cancel dialog and a
' 100 ms timer show progress. Upload events from each device reach small handlers that write a
' status into the module-wide systemUpdatingStatus at currentUpdatingDeviceIndex, so that index
' must be set before each device is put online. After each pass pProcessUpdateLog shows a per-item
' report and can restart the pass for the devices that did not finish cleanly, while pSetOffline
' handles the way back to offline.
Imports System.Threading

Module mdlOffline

  ''' <summary>
  ''' Recreated for each device being exported and drives hTimerUpdating every TMR_UPDATING_TICK
  ''' milliseconds; it is stopped and disposed as soon as that device's progress dialog returns.
  ''' </summary>
  Private tmrUpdating As Windows.Forms.Timer
  ''' <summary>
  ''' Keeps remote maintenance asserted on the controllers while an export runs; created only when
  ''' update is requested and stopped, disposed and cleared at the end of pSetSystemWorkingMode.
  ''' </summary>
  Private tmrKeepMaintenanceMode As Windows.Forms.Timer
  ''' <summary>
  ''' Elapsed export time for the current device, reset to zero before each device and advanced by
  ''' exactly one tick per hTimerUpdating call rather than read from a clock.
  ''' </summary>
  Private dtUpdatingTimeElapsed As TimeSpan
  ''' <summary>
  ''' Milliseconds per progress tick; also used as the sleep step while waiting for OnDate and for
  ''' VLAN confirmation, and as the iteration cap of the OnDate waits in pSetOffline.
  ''' </summary>
  Private Const TMR_UPDATING_TICK As Integer = 100
  ''' <summary>
  ''' Milliseconds between refreshes of remote maintenance mode during an export.
  ''' </summary>
  Private Const TMR_MAINTENANCE_MODE_TICK As Integer = 4000

  ''' <summary>
  ''' Per-device export outcome. idle is the start state and updating is set just before the
  ''' progress dialog opens. cancelled is set when that dialog is cancelled while the status is
  ''' still updating, and the remaining values are written by the upload event handlers.
  ''' </summary>
  Friend Enum eUpdatingStatus
    idle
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
  ''' VLAN pair captured from the main controller at the start of an export, plus whether
  ''' foSetSystemVLAN confirmed it; the export report and the retry decision read it.
  ''' </summary>
  Friend Structure sSYSTEM_VLAN_STATUS
    Dim vlan_datos As UShort
    Dim vlan_audio As UShort
    Dim cofigured As Boolean
  End Structure

  ''' <summary>
  ''' One slot per device in an export pass. result holds a Collection whose "state" entry is
  ''' compared with NEO_RESULT.ok. uLog keeps the device's update log only when it was not empty.
  ''' updateOk is set only for a finished upload with an empty log, and a retry pass leaves those
  ''' slots untouched.
  ''' </summary>
  Friend Structure sDEVICE_UPDATING_STATUS
    Dim status As eUpdatingStatus
    Dim id As Integer
    Dim flexnetId As Byte
    Dim key As String
    Dim ip As String
    Dim model As String
    Dim online As Boolean
    Dim correctModel As Boolean
    Dim updateOk As Boolean
    Dim progress As Integer
    Dim finished As Boolean
    Dim uLog As Dictionary(Of String, MELDAREL.Device.NEO240EN.sUPDATING_ITEM_RESULT)
    Dim result As Collection
    Dim deviceEtxFw As UShort
    Dim isBackup As Boolean
  End Structure

  ''' <summary>
  ''' Shared state of one export run. Index 0 of aDevicesUpdatingStatus is the main controller,
  ''' followed by the Flexnet slaves in configuration order and then the backup controller when one
  ''' exists; devCount counts all of them. errors, cancelled and emgOn summarise the pass and decide
  ''' retry, VLAN setup, the software reset and the final work mode.
  ''' </summary>
  Friend Structure sSYSTEM_UPDATING_STATUS
    Dim errors As Boolean
    Dim cancelled As Boolean
    Dim emgOn As Boolean
    Dim aborted As Boolean
    Dim aDevicesUpdatingStatus() As sDEVICE_UPDATING_STATUS
    Dim currentUpdatingDeviceKey As String
    Dim currentUpdatingDeviceIndex As Integer
    Dim devCount As Integer
    Dim vlanStatus As sSYSTEM_VLAN_STATUS
  End Structure
  ''' <summary>
  ''' Read and written by pSetSystemWorkingMode, the upload event handlers, the progress timer and
  ''' the report; pSystemUpdatingStatusInit must have filled the array before any handler fires,
  ''' since handlers index into it.
  ''' </summary>
  Private systemUpdatingStatus As sSYSTEM_UPDATING_STATUS

  ''' <summary>
  ''' Highest firmware number accepted without asking. Above it pSetSystemWorkingMode asks for
  ''' confirmation, and the value is also passed to each update-mode pSetOnline call.
  ''' </summary>
  Friend Const ETX_FW_EXPECTED As Integer = 304
  Friend Const ETX_FW_EXPECTED_STR As String = "v3.04.XX.XX"
  ''' <summary>
  ''' Firmware numbers below this are refused by pSetSystemWorkingMode and by
  ''' fbCheckCompatibleEtxFirmware, and the value is handed to the pSetOnline calls in this module.
  ''' </summary>
  Friend Const ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN As Integer = 140
  Friend Const ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN_STR As String = "v2.40.XX.XX"
  ''' <summary>
  ''' Zero disables the upper bound in fbCheckCompatibleEtxFirmware, because that test only applies
  ''' when the constant is positive.
  ''' </summary>
  Friend Const ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN As Integer = 0
  Friend Const ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN_STR As String = ""
  ''' <summary>
  ''' Returns False only for a nonzero firmware number outside the configured bounds; zero is
  ''' treated as unknown and passes. With the current constants, 0 gives True, 100 gives False
  ''' because it is below 140, and 304 gives True because the upper test is disabled.
  ''' </summary>
  Friend Function fbCheckCompatibleEtxFirmware(etxFw As UInt16) As Boolean
    Dim ret As Boolean = True
    If (0 < etxFw) Then
      If (ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN > 0) And (etxFw >= ETX_FW_NO_COMPATIBLE_IF_EQUAL_OR_HIGHER_THAN) Then ret = False
      If (ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN > 0) And (etxFw < ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN) Then ret = False
    End If
    Return ret
  End Function
  Private currentEqKey As String = String.Empty

  ''' <summary>
  ''' Import path: when not already online, NEO Plus controllers are briefly brought online without
  ''' updating to confirm that one of them connects and reaches OnDate. They are then taken offline
  ''' again, and hGui_ChangeSystemLinkState(False) links without exporting. Returns silently when
  ''' already online or when there is no main controller.
  ''' </summary>
  Friend Sub hGui_ImportSystemFromProject()
    Dim connAttemps As Byte = 0
    Dim abortImport As Boolean
    Dim abortMessage As Boolean
    Dim main As NEO = Nothing
    Dim backup As NEO = Nothing

    ' An online system is left untouched.
    If General.Sistema.WorkMode = Sys.WorkingMode.OnLine Then
      Exit Sub
    End If

    main = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
    If (main Is Nothing) Then
      Exit Sub
    End If
    ' The backup controller is optional; every later use checks it for Nothing.
    backup = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)

    ' Active event editing must be closed first: Yes keeps the edits, No discards them, and any
    ' other answer abandons the import.
    If General.Sistema.EventEditActive Then
      Select Case clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning)
        Case DialogResult.Yes
          Call mdlEvents.hGui_ExitEventsEditMode(True)
        Case DialogResult.No
          Call mdlEvents.hGui_ExitEventsEditMode(False)
        Case Else
          Exit Sub
      End Select
      clsNEOcGUI.pHideWaitDialog()
    End If

    ' Only NEO Plus controllers get this connectivity pre-check; other models go straight to the
    ' link step.
    If main.IsNeoPlus Then
      Call main.DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)
      If (Not backup Is Nothing) Then
        Call backup.DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)
      End If
      ' Loops until the main or the backup reports Connected, sleeping one second per attempt.
      ' When the counter reaches five it asks whether to keep trying; declining sets abortImport.
      ' Example: with nothing reachable, the first prompt appears after about five seconds.
      While (Not main.DLLReference.Connected) AndAlso (Not (Not backup Is Nothing AndAlso backup.DLLReference.Connected))
        If connAttemps = 5 Then
          If clsNEOcGUI.frmDialog.ShowDialog(STR_APP_NAME, My.Resources.StringResources.ErrorControladorSistemaNoConexion & vbNewLine & My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question) = Windows.Forms.DialogResult.Yes Then
            connAttemps = 0
          Else
            abortImport = True
            Exit While
          End If
        End If
        connAttemps += 1
        System.Threading.Thread.Sleep(1000)
      End While
      ' On abort both controllers are taken back offline before returning.
      If abortImport Then
        Call main.DLLReference.pSetOffline(False)
        If (Not backup Is Nothing) Then
          Call backup.DLLReference.pSetOffline(False)
        End If
        Exit Sub
      End If
      ' The same kind of wait, this time for OnDate on either controller; declining takes both
      ' offline and ends the import.
      While (Not main.DLLReference.OnDate) AndAlso (Not (Not backup Is Nothing AndAlso backup.DLLReference.OnDate))
        If connAttemps = 5 Then
          If clsNEOcGUI.frmDialog.ShowDialog(STR_APP_NAME, My.Resources.StringResources.ErrorNoOnDate & vbNewLine & My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question) = Windows.Forms.DialogResult.Yes Then
            connAttemps = 0
          Else
            abortMessage = True
            Exit While
          End If
        End If
        connAttemps += 1
        System.Threading.Thread.Sleep(1000)
      End While
      If abortMessage Then
        Call main.DLLReference.pSetOffline(False)
        If (Not backup Is Nothing) Then
          Call backup.DLLReference.pSetOffline(False)
        End If
        Exit Sub
      End If
      ' Controllers are returned offline before the link step, which runs its own online sequence.
      Call main.DLLReference.pSetOffline(False)
      If (Not backup Is Nothing) Then
        Call backup.DLLReference.pSetOffline(False)
      End If
    End If

    Call hGui_ChangeSystemLinkState(False)

  End Sub
  ''' <summary>
  ''' Export path: links the offline project and pushes it to the devices.
  ''' </summary>
  Friend Sub hGui_ExportSystemFromProject()

    hGui_ChangeSystemLinkState(True)

  End Sub
  ''' <summary>
  ''' Same call as the link step of an import: when the system is online it unlinks, and when
  ''' offline with a linked controller it links without exporting.
  ''' </summary>
  Friend Sub hGui_UnlinkSystemFromProject()

    Call hGui_ChangeSystemLinkState(False)

  End Sub
  ''' <summary>
  ''' Toggles the link. When a controller is marked linked and the system is offline, it checks the
  ''' master/backup settings and links, exporting when update is True; when the system is online, it
  ''' goes offline. showDialogs False skips the audio transfer check, the master/backup checks and
  ''' the confirmation prompts. It shows a warning and does nothing when there is no system, no main
  ''' controller or no linked controller.
  ''' </summary>
  Friend Sub hGui_ChangeSystemLinkState(update As Boolean, Optional showDialogs As Boolean = True)
    Dim maxWaitTime As Integer = 0
    Dim backupExists As Boolean = True

    ' A running audio file transfer can veto the change before anything else is done.
    If showDialogs AndAlso mdlMain.fbCheckAudioFileTransfersAndCancelAction Then Exit Sub

    If Not General.Sistema Is Nothing Then
      Dim main As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
      Dim backup As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
      If Not main Is Nothing Then

        If General.Sistema.EventEditActive Then
          Select Case clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Case DialogResult.Yes
              Call mdlEvents.hGui_ExitEventsEditMode(True)
            Case DialogResult.No
              Call mdlEvents.hGui_ExitEventsEditMode(False)
            Case Else
              Exit Sub
          End Select
          clsNEOcGUI.pHideWaitDialog()
        End If

        ' Either controller being marked linked is enough to proceed.
        If main.Linked OrElse (Not backup Is Nothing AndAlso backup.Linked) Then
          If General.Sistema.WorkMode = Sys.WorkingMode.OffLine Then
            ' Copies the main controller's data and audio VLAN ids into each NEO and NEOExtension,
            ' so all devices carry the same VLAN pair before linking; other equipment types are
            ' skipped.
            For Each eq As IEquipment In General.Sistema.Equipment
              If (Not eq.GetType() Is GetType(NEO)) AndAlso (Not eq.GetType() Is GetType(NEOExtension)) Then Continue For
              If eq.GetType() Is GetType(NEO) Then
                CType(eq, NEO).DLLReference.foSetVLANOnDevice(main.DLLReference.NeoConfig.ethConfig.vlan_datos, main.DLLReference.NeoConfig.ethConfig.vlan_audio, False)
              ElseIf eq.GetType() Is GetType(NEOExtension) Then
                CType(eq, NEOExtension).DLLReference.foSetVLANOnDevice(main.DLLReference.NeoConfig.ethConfig.vlan_datos, main.DLLReference.NeoConfig.ethConfig.vlan_audio, False)
              End If
            Next
            ' An interactive export with master/backup enabled needs an extension at Flexnet id 2,
            ' a backup controller, master/backup enabled in the main config, and main and backup
            ' IPs in that config matching the project's. Any mismatch shows an error and stops.
            ' The stored IPs are byte groups joined with dots before being compared as text.
            If update AndAlso showDialogs AndAlso General.Sistema.MasterBackupEnabled Then
              Dim extensions As NEOExtension = General.Sistema.getEquipmentNEOextensionByFlexnetId(2)
              If extensions Is Nothing Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorMasterBackupSinExtensions, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Exit Sub
              End If
              If backup Is Nothing Then
                backupExists = False
              End If
              If Not main.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable Then
                backupExists = False
              End If
              If backupExists AndAlso Not (String.Join(".", main.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP) = main.IP) Then
                backupExists = False
              End If
              If backupExists AndAlso Not (String.Join(".", main.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP) = backup.IP) Then
                backupExists = False
              End If
              If Not backupExists Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorMasterBackupConfiguracionIncorrecta, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Exit Sub
              End If
            ElseIf update Then
              ' Without master/backup in the project, a main config that still enables it with no
              ' backup present is also refused for an interactive export.
              If showDialogs AndAlso Not General.Sistema.MasterBackupEnabled AndAlso backup Is Nothing AndAlso main.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorMasterBackupConfiguracionIncorrecta, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Exit Sub
              End If
            End If
            Call pSetSystemWorkingMode(True, update, showDialogs)
            ' Waits at most 51 polls of 100 ms, about 5.1 s, for OnDate on either controller
            ' before refreshing the views; running out of time does not stop the refresh.
            While (Not main.DLLReference.OnDate) AndAlso (Not (Not backup Is Nothing AndAlso backup.DLLReference.OnDate)) AndAlso maxWaitTime <= 50
              maxWaitTime += 1
              System.Threading.Thread.Sleep(TMR_UPDATING_TICK)
            End While
            mdlMain.pSys2GUIviews()
            clsNEOcGUI.frmMain.UpdateCurrentMainFormView()
            clsNEOcGUI.frmMain.viewProps.pCurrentViewNeedDataRefresh()
          Else
            Dim setOffline As Boolean = True
            ' Going offline while controller data is not in sync asks first; answering No keeps
            ' the system online and skips the view refresh.
            If showDialogs AndAlso Not General.Sistema.SysStatus.SysCtrlOnDate AndAlso (clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoDesenlazarDatosNoSincronizado, STR_APP_NAME, clsFrmDialog.Image.Warning) = DialogResult.No) Then setOffline = False
            If setOffline Then
              Call pSetSystemWorkingMode(False)
              mdlMain.pSys2GUIviews()
              clsNEOcGUI.frmMain.UpdateCurrentMainFormView()
              clsNEOcGUI.frmMain.viewProps.pCurrentViewNeedDataRefresh()
            End If
          End If
          ' Pauses one second before re-evaluating the events edit mode for the new link state, on
          ' both the link and unlink paths.
          System.Threading.Thread.Sleep(1000)
          Call mdlEvents.pUpdateSystemEventsEditMode()
        Else
          clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ControladorDelSistemaNoVinculado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        End If
      Else
        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.NoHayNeoMaster, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
      End If

    Else
      clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.NoHaySistema, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
    End If

  End Sub

  ''' <summary>
  ''' Runs on a worker thread started by pSetSystemWorkingMode, which pumps UI messages until it
  ''' ends. Each NEO is brought online without update and factory-reset, unless EMG is active, which
  ''' stops the whole loop. Extensions are reset only when devCount is above 1. Exceptions end the
  ''' loop quietly, and a final five-second pause runs unless EMG stopped it.
  ''' </summary>
  Private Sub pSetDevicesFactoryReset(devCount As Integer)
    Dim emgFlag As Boolean = False

    Try
      For Each eq As IEquipment In General.Sistema.Equipment
        If eq.GetType Is GetType(NEO) Then
          Dim neoCtrl As NEO = CType(eq, NEO)
          ' The controller must be online to receive the reset; the EMG flag is read from its
          ' config right after.
          neoCtrl.DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)
          If neoCtrl.DLLReference.NeoConfig.systemStatus.EMG_Active Then
            emgFlag = True
            Exit For
          Else
            neoCtrl.DLLReference.foSetFactoryReset(True)
            neoCtrl.DLLReference.pSetOffline(False)
          End If
        ElseIf devCount > 1 AndAlso eq.GetType() Is GetType(NEOExtension) Then
          Dim neoExt As NEOExtension = CType(eq, NEOExtension)
          neoExt.DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)
          Dim waitCount As Byte = 0
          Dim timedOut As Boolean = False
          If neoExt.DLLReference.Connected Then
            ' Polls once a second for a nonzero ETX firmware number and gives up after three
            ' sleeps, about 3 s; a timeout or a disconnected extension skips the reset.
            While neoExt.DLLReference.NeoConfig.deviceInfo.etxFwVer = 0 And Not timedOut
              If waitCount < 3 Then
                System.Threading.Thread.Sleep(1000)
                waitCount += 1
              Else
                timedOut = True
              End If
            End While
          End If
          If neoExt.DLLReference.Connected And Not timedOut Then
            Call neoExt.DLLReference.foSetFactoryReset(True)
          End If
          waitCount = 0
          timedOut = False
          ' After the reset, waits up to three more seconds while the extension is disconnected
          ' and still reports firmware 0, then takes it offline either way.
          While Not neoExt.DLLReference.Connected And neoExt.DLLReference.NeoConfig.deviceInfo.etxFwVer = 0 And Not timedOut
            If waitCount < 3 Then
              System.Threading.Thread.Sleep(1000)
              waitCount += 1
            Else
              timedOut = True
            End If
          End While
          Call neoExt.DLLReference.pSetOffline(False)
        End If

      Next
    Catch ex As Exception

    Finally
      If Not emgFlag Then
        System.Threading.Thread.Sleep(5000)
      End If
    End Try

  End Sub
  ''' <summary>
  ''' Software-resets each connected NEO and NEOExtension from a worker thread, then sleeps five
  ''' seconds before returning, also after an exception.
  ''' </summary>
  Private Sub pSetDevicesSoftwareReset()
    Try
      For Each eq As IEquipment In General.Sistema.Equipment
        If eq.GetType Is GetType(NEO) Then
          Dim neoCtrl As NEO = CType(eq, NEO)
          If neoCtrl.DLLReference.Connected Then neoCtrl.DLLReference.foSetSoftwareReset()
        ElseIf eq.GetType() Is GetType(NEOExtension) Then
          Dim neoExt As NEOExtension = CType(eq, NEOExtension)
          If neoExt.DLLReference.Connected Then neoExt.DLLReference.foSetSoftwareReset()
        End If
      Next
    Catch ex As Exception

    Finally
      System.Threading.Thread.Sleep(5000)
    End Try

  End Sub
  ''' <summary>
  ''' linked True brings the system online, exporting the project when update is True; linked False
  ''' takes it offline through pSetOffline. To link, it stops data polling, confirms with the user,
  ''' checks that the controllers answer and that firmware is in range and uniform, can sync the
  ''' controller clock, then runs the export loop. A failed check clears update and doUpdate so
  ''' nothing is sent. It acts only when a main controller exists and it or the backup is marked
  ''' linked.
  ''' </summary>
  Friend Sub pSetSystemWorkingMode(linked As Boolean, Optional update As Boolean = False, Optional showDialogs As Boolean = True)
    Dim doUpdate As Boolean = True
    Dim device As IEquipment
    Dim resetThread As Thread = Nothing
    Dim exportSystemConfig As Boolean = True
    If Not General.Sistema Is Nothing Then
      Dim main As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
      Dim backup As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
      If Not main Is Nothing Then
        If (main.Linked OrElse (Not backup Is Nothing AndAlso backup.Linked)) Then
          If linked Then
            If General.Sistema.WorkMode <> Sys.WorkingMode.OnLine Then
              Dim etxFwVer As UInt16 = 0
              Dim ApVer As String = String.Empty
              Dim connectionOk As Boolean = True
              ' The defaults are replaced at once by the main controller's current VLAN pair,
              ' which is what a clean export applies at the end.
              Dim vlan_datos As UInt16 = 1
              Dim vlan_audio As UInt16 = 1
              Dim dtOfflineConfig As DateTime
              Dim devicesDisconnected As New List(Of String)
              Dim devicesWrongFirmwareVersion As New List(Of String)
              Dim devicesBadFirmwareVersion As New List(Of String)
              Dim belowMinEtxFwVersion As New List(Of String)
              Dim versionsEtxFw As New List(Of UInt16)

              vlan_audio = main.DLLReference.NeoConfig.ethConfig.vlan_audio
              vlan_datos = main.DLLReference.NeoConfig.ethConfig.vlan_datos

              ' Periodic data polling is stopped before the devices are switched; only the update
              ' path restarts it, and only when the export ends online.
              Call mdlMain.pStopDataRetrievalTimers()

              If showDialogs Then
                If General.Sistema.SysStatus.SIMEcontrol Then
                  Select Case clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.AvisoSIMEcontrol), STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Case Windows.Forms.DialogResult.Yes
                    Case Else
                      Exit Sub
                  End Select
                End If
                If update Then
                  ' The export confirmation carries an option checkbox; its state becomes
                  ' exportSystemConfig, which triggers the factory reset before the export.
                  Select Case clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ExportarSistema.ToUpper & " " & main.IP & vbNewLine & My.Resources.StringResources.AvisoExportarSistema, STR_APP_NAME, clsFrmDialog.Image.Warning, "", True, True, My.Resources.StringResources.AvisoExportarSistemaOpcionResetFabrica)
                    Case Windows.Forms.DialogResult.Yes
                      exportSystemConfig = clsNEOcGUI.frmDialog.OptionChecked

                    Case Else
                      Exit Sub
                  End Select
                Else
                  Select Case clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ImportarSistema.ToUpper & " " & main.IP & vbNewLine & My.Resources.StringResources.AvisoImportarSistema, STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Case Windows.Forms.DialogResult.Yes
                    Case Else
                      Exit Sub
                  End Select

                End If
              End If

              ' When neither controller is connected this check is skipped: connectionOk stays
              ' True and etxFwVer stays 0, and the disconnected list built below brings the
              ' problem to the user.
              If (main.DLLReference.Connected OrElse (Not backup Is Nothing AndAlso backup.DLLReference.Connected)) Then
                Dim connAttemps As Integer = 0
                connectionOk = True
                ' Waits for either controller to report a nonzero firmware number, sleeping one
                ' second per attempt. The eleventh attempt asks whether to retry, after about ten
                ' seconds; declining clears connectionOk.
                While (main.DLLReference.EtxFwVer = 0) AndAlso (Not (Not backup Is Nothing AndAlso backup.DLLReference.EtxFwVer <> 0))
                  connAttemps += 1
                  If connAttemps > 10 Then
                    If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ErrorEquipoNoResponde & " " & My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, STR_APP_NAME, clsFrmDialog.Image.Warning) = Windows.Forms.DialogResult.No Then
                      connectionOk = False
                      Exit While
                    Else
                      connAttemps = 0
                    End If
                  Else
                    System.Threading.Thread.Sleep(1000)
                  End If
                End While
                If connectionOk Then
                  ' The firmware number and version text come from the main controller when it has
                  ' one, otherwise from the backup; that number becomes the reference every other
                  ' device must match.
                  If main.DLLReference.EtxFwVer <> 0 Then
                    etxFwVer = main.DLLReference.EtxFwVer
                    ApVer = main.DLLReference.ApVer
                  ElseIf (Not backup Is Nothing AndAlso backup.DLLReference.EtxFwVer <> 0) Then
                    etxFwVer = backup.DLLReference.EtxFwVer
                    ApVer = backup.DLLReference.ApVer
                  Else
                    etxFwVer = main.DLLReference.EtxFwVer
                    ApVer = main.DLLReference.ApVer
                  End If
                  ' A firmware number below the lower limit is refused. One above ETX_FW_EXPECTED
                  ' continues only if the user confirms; without dialogs it continues without
                  ' asking.
                  If etxFwVer < ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN Then
                    Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorVersionDeFirmwareNoCompatible & ": " & ApVer & vbNewLine & vbNewLine & String.Format(My.Resources.StringResources.ErrorVersionFirmwareNoCompatibleMenor, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN_STR), STR_APP_NAME, clsFrmDialog.Image.Warning)
                    connectionOk = False
                  ElseIf etxFwVer > ETX_FW_EXPECTED Then
                    If showDialogs AndAlso (clsNEOcGUI.foShowYesNoDialog($"{My.Resources.StringResources.AvisoVersionFirmwareMayorQueEsperada}{vbNewLine}{vbNewLine}{My.Resources.StringResources.AvisoFirmwareEsperado}: {ETX_FW_EXPECTED_STR}{vbNewLine}{My.Resources.StringResources.AvisoFirmwareDelEquipo}: {ApVer}", STR_APP_NAME, clsFrmDialog.Image.Information, "", False, False, "", True) <> DialogResult.Yes) Then
                      connectionOk = False
                    End If
                  End If
                End If
                ' Reads the controller clock up to ten times, one second apart. A difference of 60
                ' s or more offers to set it to the PC time: device 10:00:00 against PC 10:00:45
                ' is 45 s and passes, while 10:02:00 against 10:00:00 is 120 s and prompts. If all
                ' ten reads fail, it continues without the check.
                If connectionOk Then
                  connAttemps = 10
                  While connAttemps > 0
                    If MELDAREL.Device.NEO240EN.NEO_RESULT.ok = main.DLLReference.foGetDeviceTime(dtOfflineConfig, 1000)("state") Then
                      If (Math.Abs(DateDiff(DateInterval.Second, dtOfflineConfig, Now()))) >= 60 Then
                        If clsNEOcGUI.foShowYesNoDialog($"{String.Format(My.Resources.StringResources.AvisoCambioFechaHoraNEO, vbNewLine & dtOfflineConfig.ToShortDateString & " - " & dtOfflineConfig.ToString("HH:mm:ss") & vbNewLine, vbNewLine & Now.ToShortDateString & " - " & Now.ToString("HH:mm:ss") & vbNewLine)}", STR_APP_NAME, clsFrmDialog.Image.Question) = DialogResult.Yes Then
                          Call main.DLLReference.foSetTime(Date.Now)
                        End If
                      End If
                      connAttemps = 0
                    Else
                      connAttemps -= 1
                      System.Threading.Thread.Sleep(1000)
                    End If
                  End While
                Else
                  update = False
                  doUpdate = False
                End If
              End If

              ' Rebuilds the device slots from the current configuration, so each later index,
              ' including the backup slot, follows pSystemUpdatingStatusInit's order.
              Call pSystemUpdatingStatusInit()

              If connectionOk Then

                ' Collects the distinct nonzero firmware numbers of the controllers and of every
                ' other slot; more than one distinct value blocks the operation below.
                If main.DLLReference.EtxFwVer <> 0 And (Not versionsEtxFw.Contains(main.DLLReference.EtxFwVer)) Then
                  versionsEtxFw.Add(main.DLLReference.EtxFwVer)
                End If
                If (Not backup Is Nothing) AndAlso backup.DLLReference.EtxFwVer <> 0 AndAlso (Not versionsEtxFw.Contains(backup.DLLReference.EtxFwVer)) Then
                  versionsEtxFw.Add(backup.DLLReference.EtxFwVer)
                End If

                If Not main.DLLReference.Connected Then
                  devicesDisconnected.Add("[" & main.IP & "]")
                End If
                If (Not backup Is Nothing) AndAlso (Not backup.DLLReference.Connected) Then
                  devicesDisconnected.Add("[" & backup.IP & "]")
                End If

                Dim deviceObj As Object
                ' Late binding through Object lets one code path read DLLReference and IP from
                ' either device class. A device that is not connected or reports firmware 0 goes
                ' to the disconnected list. One whose firmware differs from the reference goes to
                ' the wrong-version list, and one with nonzero firmware below the lower limit goes
                ' to the incompatible list.
                For i As Integer = 1 To systemUpdatingStatus.devCount - 1
                  device = General.Sistema.getEquipment(systemUpdatingStatus.aDevicesUpdatingStatus(i).key)
                  If Not device Is Nothing Then
                    deviceObj = device
                    If (Not deviceObj.DLLReference.Connected) AndAlso (Not devicesDisconnected.Contains("[" + deviceObj.IP + "]")) Then
                      devicesDisconnected.Add("[" + deviceObj.IP + "]")
                    End If
                    If deviceObj.DLLReference.EtxFwVer = 0 AndAlso (Not devicesDisconnected.Contains("[" + deviceObj.IP + "]")) Then
                      devicesDisconnected.Add("[" + deviceObj.IP + "]")
                    End If
                    If (etxFwVer > 0 And deviceObj.DLLReference.EtxFwVer > 0 And deviceObj.DLLReference.EtxFwVer <> etxFwVer) AndAlso (Not devicesWrongFirmwareVersion.Contains(deviceObj.IP)) Then
                      devicesWrongFirmwareVersion.Add(deviceObj.IP)
                    End If
                    If ((True And deviceObj.DLLReference.EtxFwVer > 0 And deviceObj.DLLReference.EtxFwVer < ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN) Or (False And deviceObj.DLLReference.EtxFwVer >= 0)) AndAlso (Not devicesBadFirmwareVersion.Contains(deviceObj.IP)) Then
                      devicesBadFirmwareVersion.Add(deviceObj.IP)
                    End If
                    If deviceObj.DLLReference.EtxFwVer > 0 And (Not versionsEtxFw.Contains(deviceObj.DLLReference.EtxFwVer)) Then
                      versionsEtxFw.Add(deviceObj.DLLReference.EtxFwVer)
                    End If
                  End If
                Next

              End If

              ' Incompatible firmware on any slot stops the operation, and differing firmware
              ' stops it next. Example: a controller at 304 and an extension at 300 put the
              ' extension in the wrong-version list and give two distinct versions, so the
              ' operation is refused.
              If connectionOk And devicesBadFirmwareVersion.Count > 0 Then
                Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorVersionesDeFirmwareNoCompatibles, STR_APP_NAME, clsFrmDialog.Image.Warning)
                connectionOk = False
              End If

              If connectionOk And (devicesWrongFirmwareVersion.Count > 0 Or versionsEtxFw.Count > 1) Then
                Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorVersionesDeFirmwareDiferentes, STR_APP_NAME, clsFrmDialog.Image.Warning)
                connectionOk = False
              End If

              If connectionOk Then
                ' Unreachable devices only stop the operation if the user declines to continue;
                ' without dialogs it proceeds despite them.
                If devicesDisconnected.Count > 0 Then
                  If showDialogs Then
                    If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.WarningHayEquiposSinConexion, STR_APP_NAME, clsFrmDialog.Image.Warning) = Windows.Forms.DialogResult.No Then
                      connectionOk = False
                    End If
                  End If
                End If
              End If

              If Not connectionOk Then
                update = False
                doUpdate = False
              End If

              ' Maintenance mode is asserted immediately and then refreshed every four seconds
              ' until the end of this method, while SysUpdating marks the export as running.
              If update Then
                Call hTimerMaintenanceMode()
                General.Sistema.SysStatus.SysUpdating = True
                tmrKeepMaintenanceMode = New Windows.Forms.Timer
                tmrKeepMaintenanceMode.Stop()
                AddHandler tmrKeepMaintenanceMode.Tick, AddressOf hTimerMaintenanceMode
                tmrKeepMaintenanceMode.Interval = TMR_MAINTENANCE_MODE_TICK
                tmrKeepMaintenanceMode.Start()
              End If

              ' The factory reset runs on a worker thread while DoEvents keeps the UI responsive;
              ' the method waits here until the thread ends. devCount is passed so that extensions
              ' are only reset when the system has more than the main controller.
              If update And exportSystemConfig Then
                Call clsNEOcGUI.pShowSyncDialog(My.Resources.StringResources.ResetDeFrabrica, My.Resources.StringResources.ExportandoSistemaHacia & " " & General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).IP)
                resetThread = New Thread(New ParameterizedThreadStart(AddressOf pSetDevicesFactoryReset))
                resetThread.Start(systemUpdatingStatus.devCount)
                While resetThread.IsAlive
                  Windows.Forms.Application.DoEvents()
                End While
                resetThread = Nothing
                clsNEOcGUI.pHideSyncDialog()
              End If

              ' Export loop. Each pass handles the main controller and then the other slots, and
              ' the loop repeats only if the report window returns Retry. On a retry, slots
              ' already updatingOk are skipped, which for the main controller happens through the
              ' status checks here.
              While doUpdate
                ' Handlers are removed before being added so that a retry does not subscribe the
                ' same handler twice.
                If update And (systemUpdatingStatus.aDevicesUpdatingStatus(0).status <> eUpdatingStatus.updatingOk) Then
                  Call pRemoveUpdatingHandlers(main.Key)
                  Call pAddUpdatingHandlers(main.Key)
                End If

                If systemUpdatingStatus.aDevicesUpdatingStatus(0).status <> eUpdatingStatus.updatingOk Then
                  ' pSetOnline returns a Collection whose "state" entry decides whether this
                  ' device proceeds. When the main controller finished on an earlier pass, its
                  ' stored result is reused instead.
                  systemUpdatingStatus.aDevicesUpdatingStatus(0).result = main.DLLReference.pSetOnline(update, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN, 0, ETX_FW_EXPECTED)
                End If

                ' The main controller's pass continues if pSetOnline succeeded now or if it had
                ' already finished on an earlier pass.
                If systemUpdatingStatus.aDevicesUpdatingStatus(0).result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.ok OrElse systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingOk Then

                  If update Then
                    ' currentUpdatingDeviceIndex must point at slot 0 before the dialog opens,
                    ' because the event handlers write the outcome there.
                    If systemUpdatingStatus.aDevicesUpdatingStatus(0).status <> eUpdatingStatus.updatingOk Then
                      systemUpdatingStatus.currentUpdatingDeviceKey = main.Key
                      systemUpdatingStatus.currentUpdatingDeviceIndex = 0
                      systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updating
                      tmrUpdating = New Windows.Forms.Timer
                      tmrUpdating.Stop()
                      AddHandler tmrUpdating.Tick, AddressOf hTimerUpdating
                      tmrUpdating.Interval = TMR_UPDATING_TICK
                      dtUpdatingTimeElapsed = New TimeSpan(0, 0, 0)
                      tmrUpdating.Start()
                      ' The cancel dialog blocks until it closes. When it returns Cancel, the
                      ' status left by the handlers is classified. A status still at updating
                      ' means the user cancelled. EMG and the three firmware outcomes also set
                      ' cancelled, which skips the extension loop, while the others only set
                      ' errors. A finished upload with an empty log marks updateOk; otherwise the
                      ' log is kept for the report.
                      If clsNEOcGUI.foShowCancelDialog($"{My.Resources.StringResources.TiempoTranscurrido}: ", My.Resources.StringResources.ExportandoSistemaHacia & " " & General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).IP, clsFrmDialog.Image.Information) = Windows.Forms.DialogResult.Cancel Then
                        tmrUpdating.Stop()
                        If systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingOk Then
                          If main.DLLReference.foGetUpdateLog().Count = 0 Then
                            systemUpdatingStatus.aDevicesUpdatingStatus(0).uLog = Nothing
                            systemUpdatingStatus.aDevicesUpdatingStatus(0).updateOk = True
                          Else
                            systemUpdatingStatus.errors = True
                            systemUpdatingStatus.aDevicesUpdatingStatus(0).uLog = main.DLLReference.foGetUpdateLog()
                          End If
                        ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingEMG Then
                          systemUpdatingStatus.errors = True
                          systemUpdatingStatus.emgOn = True
                          systemUpdatingStatus.cancelled = True
                        ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updatingAborted Then
                          systemUpdatingStatus.errors = True
                        ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(0).status = eUpdatingStatus.updating Then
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
                      ' Stopped and disposed whatever the dialog returned; the next device gets a
                      ' new timer.
                      tmrUpdating.Stop()
                      tmrUpdating.Dispose()
                    End If
                  Else
                    'Set syscontrol online
                    Dim maxWaitTime As Integer = 0
                    ' Linking without export: waits for OnDate on either controller with
                    ' one-second polls, asking whether to retry after ten. On success the system
                    ' is marked online and linked; declining leaves the work mode unchanged.
                    Dim onDateOk As Boolean = True
                    While (Not main.DLLReference.OnDate) AndAlso (Not (Not backup Is Nothing AndAlso backup.DLLReference.OnDate))
                      maxWaitTime += 1
                      If maxWaitTime > 10 Then
                        If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ErrorEquipoNoResponde & " " & My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, STR_APP_NAME, clsFrmDialog.Image.Warning) = Windows.Forms.DialogResult.No Then
                          onDateOk = False
                          Exit While
                        Else
                          maxWaitTime = 0
                        End If
                      Else
                        System.Threading.Thread.Sleep(1000)
                      End If
                    End While
                    If onDateOk Then
                      General.Sistema.WorkMode = Sys.WorkingMode.OnLine
                      General.Sistema.SysStatus.SysCtrlLinked = True
                      General.Sistema.SysStatus.SysCtrlBackupLinked = True
                      clsNEOcGUI.frmMain.pSetSystemLinked(True)
                    End If
                  End If

                  ' Extension and backup slots are processed only for an export that was not
                  ' cancelled while the main controller was being handled.
                  If update And (Not systemUpdatingStatus.cancelled) Then

                    Dim dev As Object = Nothing

                    'Set extensions online
                    For i As Integer = 1 To systemUpdatingStatus.devCount - 1
                      ' Slots finished on an earlier pass are skipped. A device is looked up by
                      ' its key, then by the key with "REPLACEME" prepended; a device found under
                      ' neither key marks its slot as updatingError.
                      If systemUpdatingStatus.aDevicesUpdatingStatus(i).status <> eUpdatingStatus.updatingOk Then
                        device = General.Sistema.getEquipment(systemUpdatingStatus.aDevicesUpdatingStatus(i).key)
                        If device Is Nothing Then
                          device = General.Sistema.getEquipment("REPLACEME" + systemUpdatingStatus.aDevicesUpdatingStatus(i).key)
                        End If
                        If Not device Is Nothing Then
                          If device.GetType Is GetType(NEOExtension) OrElse device.GetType Is GetType(NEO) Then
                            dev = device
                            If update Then
                              Dim trys As Byte = 0
                              Dim reconnectionFailed As Boolean = False
                              Dim waitingToConnnectedThread As Thread
                              ' For a connected device, waits for a nonzero firmware number for up
                              ' to three one-second pauses, each run on a SleepOneSec thread while
                              ' DoEvents keeps the wait dialog painting. Still zero after that
                              ' fails the slot with ERROR_DEVICE_SYNC_DATA.
                              If dev.DLLReference.Connected Then
                                Call clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.SincronizandoDatos, My.Resources.StringResources.ExportandoSistemaHacia & " " + dev.IP)
                                While (dev.DLLReference.EtxFwVer = 0) And (Not reconnectionFailed)
                                  If trys < 3 Then
                                    waitingToConnnectedThread = New Thread(AddressOf SleepOneSec)
                                    waitingToConnnectedThread.Start()
                                    While waitingToConnnectedThread.IsAlive
                                      Windows.Forms.Application.DoEvents()
                                    End While
                                    waitingToConnnectedThread = Nothing
                                    trys += 1
                                  Else
                                    reconnectionFailed = True
                                  End If
                                End While
                                clsNEOcGUI.pHideWaitDialog()
                              End If
                              If reconnectionFailed Then
                                systemUpdatingStatus.aDevicesUpdatingStatus(i).result = New Collection
                                systemUpdatingStatus.aDevicesUpdatingStatus(i).result.Add(API_RESULT.ERROR_DEVICE_SYNC_DATA, "state")
                              Else
                                ' The backup slot gets an ok result directly; extensions are first
                                ' given the main controller's IP through foSetExtensionMasterLink,
                                ' and that call's result decides whether they continue.
                                If systemUpdatingStatus.aDevicesUpdatingStatus(i).isBackup Then
                                  systemUpdatingStatus.aDevicesUpdatingStatus(i).result = New Collection
                                  systemUpdatingStatus.aDevicesUpdatingStatus(i).result.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.ok, "state")
                                Else
                                  systemUpdatingStatus.aDevicesUpdatingStatus(i).result = dev.DLLReference.foSetExtensionMasterLink(main.IP)
                                End If
                                Call pRemoveUpdatingHandlers(device.Key)
                                Call pAddUpdatingHandlers(device.Key)
                              End If
                            Else
                              systemUpdatingStatus.aDevicesUpdatingStatus(i).result = New Collection
                              systemUpdatingStatus.aDevicesUpdatingStatus(i).result.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.ok, "state")
                            End If

                            ' The device is taken offline before going online with update. For the
                            ' backup slot, the main controller's offline configuration is copied
                            ' into it in between, with the backup's own IP, MAC and serial kept.
                            If systemUpdatingStatus.aDevicesUpdatingStatus(i).result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.ok Then
                              dev.DLLReference.pSetOffline(False)
                              If systemUpdatingStatus.aDevicesUpdatingStatus(i).isBackup Then Call pCopyOfflineConfigFromMainToBackup()
                              systemUpdatingStatus.aDevicesUpdatingStatus(i).result = dev.DLLReference.pSetOnline(update, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN, 0, ETX_FW_EXPECTED)

                              If systemUpdatingStatus.aDevicesUpdatingStatus(i).result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.ok Then

                                If update Then
                                  systemUpdatingStatus.currentUpdatingDeviceKey = device.Key
                                  systemUpdatingStatus.currentUpdatingDeviceIndex = i
                                  systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.updating
                                  tmrUpdating = New Windows.Forms.Timer
                                  tmrUpdating.Stop()
                                  AddHandler tmrUpdating.Tick, AddressOf hTimerUpdating
                                  tmrUpdating.Interval = TMR_UPDATING_TICK
                                  dtUpdatingTimeElapsed = New TimeSpan(0, 0, 0)
                                  tmrUpdating.Start()
                                  If clsNEOcGUI.foShowCancelDialog($"{My.Resources.StringResources.TiempoTranscurrido}: ", My.Resources.StringResources.ExportandoSistemaHacia & " " & dev.IP, clsFrmDialog.Image.Information) = Windows.Forms.DialogResult.Cancel Then
                                    tmrUpdating.Stop()
                                    ' A successful extension is marked linked, and its key is
                                    ' switched to the "REPLACEME"-prefixed form when it does not
                                    ' already have it. Unlike the main controller, firmwareUnknown
                                    ' and etxFwNoCompatible here only set errors, so the loop goes
                                    ' on to the next slot; EMG and a user cancel stop it.
                                    If systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.updatingOk Then
                                      Dim UnlinkedSysKey As String = "REPLACEME" & systemUpdatingStatus.aDevicesUpdatingStatus(i).key
                                      dev.Linked = True
                                      If dev.Key <> UnlinkedSysKey Then Call General.Sistema.replaceEquipmentKey(dev.Key, UnlinkedSysKey)
                                      If dev.DLLReference.foGetUpdateLog().Count = 0 Then
                                        systemUpdatingStatus.aDevicesUpdatingStatus(i).uLog = Nothing
                                        systemUpdatingStatus.aDevicesUpdatingStatus(i).updateOk = True
                                      Else
                                        systemUpdatingStatus.errors = True
                                        systemUpdatingStatus.aDevicesUpdatingStatus(i).uLog = dev.DLLReference.foGetUpdateLog()
                                      End If
                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.updatingEMG Then
                                      systemUpdatingStatus.errors = True
                                      systemUpdatingStatus.emgOn = True
                                      systemUpdatingStatus.cancelled = True
                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.updatingAborted Then
                                      systemUpdatingStatus.errors = True
                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.updatingError Then
                                      systemUpdatingStatus.errors = True
                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.updating Then
                                      systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.cancelled
                                      systemUpdatingStatus.cancelled = True
                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.connectionLost Then
                                      systemUpdatingStatus.errors = True
                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.noOnDate Then
                                      systemUpdatingStatus.errors = True
                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.modelMismatch Then
                                      systemUpdatingStatus.errors = True
                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.firmwareUnknown Then
                                      systemUpdatingStatus.errors = True
                                    ElseIf systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.etxFwNoCompatible Then
                                      systemUpdatingStatus.errors = True
                                    End If
                                  End If
                                  tmrUpdating.Stop()
                                  tmrUpdating.Dispose()
                                Else
                                  General.Sistema.WorkMode = Sys.WorkingMode.OnLine
                                  General.Sistema.SysStatus.SysCtrlLinked = True
                                  General.Sistema.SysStatus.SysCtrlBackupLinked = True
                                  clsNEOcGUI.frmMain.pSetSystemLinked(True)
                                End If
                              Else
                                systemUpdatingStatus.errors = True
                              End If
                            Else
                              systemUpdatingStatus.errors = True
                            End If
                          End If
                        Else
                          systemUpdatingStatus.aDevicesUpdatingStatus(i).status = eUpdatingStatus.updatingError
                          systemUpdatingStatus.errors = True
                        End If
                      End If
                      ' A cancel ends the slot loop early, leaving later slots idle for the
                      ' report.
                      If systemUpdatingStatus.cancelled Then Exit For
                    Next

                    ' The VLAN settings are applied only after a pass with no error or cancel; the
                    ' outcome is stored for the report and for the retry decision.
                    If (Not systemUpdatingStatus.cancelled) AndAlso (Not systemUpdatingStatus.aborted) AndAlso (Not systemUpdatingStatus.errors) Then
                      Call clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.VlanConfigurando & vbNewLine & My.Resources.StringResources.VLANdatos & ": " & vlan_datos.ToString & vbNewLine & My.Resources.StringResources.VLANaudio & ": " & vlan_audio.ToString, My.Resources.StringResources.ExportarSistema)
                      systemUpdatingStatus.vlanStatus.vlan_datos = vlan_datos
                      systemUpdatingStatus.vlanStatus.vlan_audio = vlan_audio
                      systemUpdatingStatus.vlanStatus.cofigured = foSetSystemVLAN(vlan_datos, vlan_audio)
                      clsNEOcGUI.pHideWaitDialog()
                    End If

                  ElseIf Not update Then

                    'Online mode
                    For i As Integer = 1 To systemUpdatingStatus.devCount - 1
                      ' Linking without export: every other slot, backup included, is brought
                      ' online without update.
                      device = General.Sistema.getEquipment(systemUpdatingStatus.aDevicesUpdatingStatus(i).key)
                      If Not device Is Nothing Then
                        If device.GetType Is GetType(NEOExtension) Then
                          CType(device, NEOExtension).DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)
                        ElseIf device.GetType Is GetType(NEO) Then
                          CType(device, NEO).DLLReference.pSetOnline(False, 0, 0, ETX_FW_NO_COMPATIBLE_IF_LOWER_THAN)
                        End If
                      End If
                    Next

                  End If
                Else

                  ' The main controller did not go online, so the pass counts as failed; a
                  ' cancelled result from pSetOnline is treated as EMG and cancel.
                  systemUpdatingStatus.errors = True
                  If systemUpdatingStatus.aDevicesUpdatingStatus(0).result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.cancelled Then
                    systemUpdatingStatus.cancelled = True
                    systemUpdatingStatus.emgOn = True
                  End If

                End If

                If update Then
                  ' The report offers Retry whenever the pass had a cancel, abort, error or
                  ' unconfigured VLAN; choosing it resets the unfinished slots and loops again.
                  ' Without update the loop always ends after one pass.
                  doUpdate = pProcessUpdateLog(systemUpdatingStatus.cancelled Or systemUpdatingStatus.aborted Or systemUpdatingStatus.errors Or Not systemUpdatingStatus.vlanStatus.cofigured)
                  If doUpdate Then
                    Call pSystemUpdatingStatusRetry()
                  End If
                Else
                  doUpdate = False
                End If

              End While
              If update Then
                ' Decides the final work mode. A pure cancel stays offline, errors let the user
                ' choose online or offline, and a clean run stays online and offers to upload a
                ' project backup to the main controller, and also to the backup controller in NEO
                ' Plus master/backup projects.
                Dim updateFinished As Boolean = True
                If systemUpdatingStatus.cancelled And Not systemUpdatingStatus.errors Then
                  updateFinished = False
                ElseIf systemUpdatingStatus.errors Then
                  Select Case clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ErrorExportarProyectoSeguirOnline, STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Case DialogResult.Yes
                      updateFinished = True
                    Case DialogResult.No
                      updateFinished = False
                  End Select
                End If
                If (Not systemUpdatingStatus.cancelled) And (Not systemUpdatingStatus.errors) Then
                  If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoBackupExportacionCorrecta, STR_APP_NAME, clsFrmDialog.Image.Question) = Windows.Forms.DialogResult.Yes Then
                    General.Sistema.SysStatus.SysUpdating = False
                    Call clsNEOcGUI.raiseUploadProjectBackup(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                    If General.Sistema.isNeoPlusProject AndAlso General.Sistema.MasterBackupEnabled Then
                      Call clsNEOcGUI.raiseUploadProjectBackup(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
                    End If
                  End If
                End If
                ' Devices are software-reset after an export unless it was cancelled or hit EMG,
                ' again on a worker thread while DoEvents keeps the UI responsive.
                If (Not systemUpdatingStatus.cancelled) And (Not systemUpdatingStatus.emgOn) And systemUpdatingStatus.aDevicesUpdatingStatus(0).status <> eUpdatingStatus.updatingEMG Then
                  Call clsNEOcGUI.pShowSyncDialog(My.Resources.StringResources.ReiniciarEquipos, My.Resources.StringResources.ExportandoSistemaHacia & " " & General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).IP)
                  resetThread = New Thread(AddressOf pSetDevicesSoftwareReset)
                  resetThread.Start()
                  While resetThread.IsAlive
                    Windows.Forms.Application.DoEvents()
                  End While
                  resetThread = Nothing
                  clsNEOcGUI.pHideSyncDialog()
                End If
                If updateFinished Then
                  General.Sistema.WorkMode = Sys.WorkingMode.OnLine
                  General.Sistema.SysStatus.SysCtrlLinked = True
                  General.Sistema.SysStatus.SysCtrlBackupLinked = True
                  clsNEOcGUI.frmMain.pSetSystemLinked(True)
                  pStartDataRetrievalTimers()
                Else
                  ' Staying offline also takes each NEO and extension offline, so none is left
                  ' online after a refused or failed export.
                  General.Sistema.WorkMode = Sys.WorkingMode.OffLine
                  General.Sistema.SysStatus.SysCtrlLinked = False
                  General.Sistema.SysStatus.SysCtrlBackupLinked = False
                  clsNEOcGUI.frmMain.pSetSystemLinked(False)
                  For Each equipment As IEquipment In General.Sistema.Equipment
                    If equipment.GetType() Is GetType(NEOExtension) Then
                      CType(equipment, NEOExtension).DLLReference.pSetOffline()
                    ElseIf equipment.GetType() Is GetType(NEO) Then
                      CType(equipment, NEO).DLLReference.pSetOffline()
                    End If
                  Next
                End If
              End If

            End If
            ' Reached by every linking attempt that gets past the confirmation prompts; clears
            ' SysUpdating and disposes the maintenance timer if one was created.
            General.Sistema.SysStatus.SysUpdating = False
            If Not tmrKeepMaintenanceMode Is Nothing Then
              tmrKeepMaintenanceMode.Stop()
              tmrKeepMaintenanceMode.Dispose()
              tmrKeepMaintenanceMode = Nothing
            End If
          Else
            ' Unlinking goes through pSetOffline only when the system is not already offline.
            If General.Sistema.WorkMode <> Sys.WorkingMode.OffLine Then Call pSetOffline()
          End If

        End If
      End If
    End If

  End Sub
  ''' <summary>
  ''' Sends the VLAN pair to the online main controller, then polls every 100 ms, pumping UI
  ''' messages, until its config reports a nonzero firmware and both ids match, for at most 300
  ''' polls, about 30 s. Returns False when there is no main controller, it is offline, the request
  ''' is rejected or time runs out. Example: requesting 10 and 20 while the config still reads 1 and
  ''' 1 keeps polling until it reports 10 and 20.
  ''' </summary>
  Private Function foSetSystemVLAN(vlan_datos As UShort, vlan_audio As UShort) As Boolean
    Dim main As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
    Dim maxWaitTime As Integer = 0
    Dim TimeOut As Boolean = False

    If main Is Nothing Then Return False
    If Not main.DLLReference.Online Then Return False

    If MELDAREL.Device.NEO240EN.NEO_RESULT.ok <> main.DLLReference.foSetVLAN(vlan_datos, vlan_audio, True)("state") Then Return False

    While (main.DLLReference.NeoConfig.deviceInfo.etxFwVer = 0 OrElse (main.DLLReference.NeoConfig.ethConfig.vlan_audio <> vlan_audio OrElse main.DLLReference.NeoConfig.ethConfig.vlan_datos <> vlan_datos))
      If maxWaitTime = 300 Then
        TimeOut = True
        Exit While
      End If
      maxWaitTime += 1
      Windows.Forms.Application.DoEvents()
      System.Threading.Thread.Sleep(TMR_UPDATING_TICK)
    End While

    If TimeOut Then
      Return False
    ElseIf main.DLLReference.NeoConfig.ethConfig.vlan_audio = vlan_audio AndAlso main.DLLReference.NeoConfig.ethConfig.vlan_datos = vlan_datos Then
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Copies the source controller's offline configuration into the other controller while keeping
  ''' the destination's own ethernet settings, MAC and serial, which are read before the copy and
  ''' written back after it. reverse copies from backup to main instead. Does nothing when either
  ''' controller is missing, and exceptions end it quietly.
  ''' </summary>
  Private Sub pCopyOfflineConfigFromMainToBackup(Optional reverse As Boolean = False)
    Dim main As NEO = Nothing
    Dim backup As NEO = Nothing

    Try
      Dim zipData As IO.MemoryStream = Nothing
      If reverse Then
        main = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        backup = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
      Else
        main = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        backup = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
      End If
      Dim backupEthernetConfig As New MELDAREL.Device.NEO240EN.sNEO240EN_ETHERNET_CONFIG
      Dim backupSerial As String = String.Empty
      Dim backupMac As Byte() = {}
      If backup Is Nothing Then
        Exit Sub
      End If
      If main Is Nothing Then
        Exit Sub
      End If
      ' The destination is taken offline before its identity is captured and overwritten.
      Call backup.DLLReference.pSetOffline()
      backupEthernetConfig = backup.DLLReference.NeoConfig.ethConfig
      backupSerial = backup.DLLReference.NeoConfig.deviceInfo.serial
      backupMac = backup.DLLReference.NeoConfig.deviceInfo.mac
      ' The destination is left unchanged when the source's offline configuration cannot be read.
      If main.DLLReference.fbGetOfflineConfig(zipData) Then
        Call backup.DLLReference.pCopyOnlineValuesToOfflineValues(zipData)
        Call backup.DLLReference.foSetEthernetConfig(backupEthernetConfig.ip, backupEthernetConfig.mask, backupEthernetConfig.gateway, backupEthernetConfig.dns)
        Call backup.DLLReference.foSetMac(backupMac)
        Call backup.DLLReference.foSetSerialNumber(backupSerial)
      End If
    Catch ex As Exception

    End Try

  End Sub


  ''' <summary>
  ''' Builds the slot array: index 0 for the main controller, one slot per Flexnet slave taken from
  ''' the main config in order, and a final backup slot. Example: two slaves and a backup give
  ''' devCount 4, with the backup at index 3. Flexnet ids are the index plus one. A slave with no
  ''' matching extension keeps an empty ip and key.
  ''' </summary>
  Private Sub pSystemUpdatingStatusInit()

    Try
      Dim main As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
      Dim backup As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
      Dim extension As NEOExtension
      With systemUpdatingStatus
        .vlanStatus.vlan_datos = 1
        .vlanStatus.vlan_audio = 1
        .vlanStatus.cofigured = False
        .devCount = 0
        .currentUpdatingDeviceKey = String.Empty
        .currentUpdatingDeviceIndex = 0
        .aDevicesUpdatingStatus = {}
        .errors = False
        .cancelled = False
        .emgOn = False
        ' Without a main controller the array stays empty and devCount stays 0, so later slot
        ' loops do nothing.
        If main Is Nothing Then
        Else
          If Not main.DLLReference.NeoConfig.flexnetSlaves Is Nothing Then
            .devCount = main.DLLReference.NeoConfig.flexnetSlaves.Length + 1
          Else
            .devCount = 1
          End If
          ReDim .aDevicesUpdatingStatus(.devCount - 1)
          For i As Integer = 0 To .devCount - 1
            .aDevicesUpdatingStatus(i).status = eUpdatingStatus.idle
            .aDevicesUpdatingStatus(i).finished = False
            .aDevicesUpdatingStatus(i).online = True
            .aDevicesUpdatingStatus(i).progress = 0
            .aDevicesUpdatingStatus(i).uLog = Nothing
            .aDevicesUpdatingStatus(i).updateOk = False
            .aDevicesUpdatingStatus(i).flexnetId = CByte(i + 1)
            .aDevicesUpdatingStatus(i).correctModel = True

            If i = 0 Then
              .aDevicesUpdatingStatus(i).ip = main.IP
              .aDevicesUpdatingStatus(i).id = main.Id
              .aDevicesUpdatingStatus(i).model = mdlMain.fsGetInnerModelStringFromModelCode(main.ModelCode)
              .aDevicesUpdatingStatus(i).key = main.Key
            Else
              extension = General.Sistema.getEquipmentNEOextensionByFlexnetId(main.DLLReference.NeoConfig.flexnetSlaves(i - 1).id)
              If Not extension Is Nothing Then
                .aDevicesUpdatingStatus(i).ip = String.Join(".", main.DLLReference.NeoConfig.flexnetSlaves(i - 1).IP)
                .aDevicesUpdatingStatus(i).id = extension.id
                .aDevicesUpdatingStatus(i).model = mdlMain.fsGetInnerModelStringFromModelCode(main.DLLReference.NeoConfig.flexnetSlaves(i - 1).modelCode)
                .aDevicesUpdatingStatus(i).key = extension.Key
              End If
            End If
          Next
          If Not backup Is Nothing Then
            Dim index As Integer = .devCount
            ReDim Preserve .aDevicesUpdatingStatus(index)
            .aDevicesUpdatingStatus(index).status = eUpdatingStatus.idle
            .aDevicesUpdatingStatus(index).finished = False
            .aDevicesUpdatingStatus(index).online = True
            .aDevicesUpdatingStatus(index).progress = 0
            .aDevicesUpdatingStatus(index).uLog = Nothing
            .aDevicesUpdatingStatus(index).updateOk = False
            .aDevicesUpdatingStatus(index).flexnetId = 1 'El backup esta simpre en el puerto 1
            .aDevicesUpdatingStatus(index).correctModel = True
            .aDevicesUpdatingStatus(index).ip = backup.IP
            .aDevicesUpdatingStatus(index).id = backup.Id
            .aDevicesUpdatingStatus(index).model = mdlMain.fsGetInnerModelStringFromModelCode(backup.ModelCode)
            .aDevicesUpdatingStatus(index).key = backup.Key
            .aDevicesUpdatingStatus(index).isBackup = True
            .devCount += 1
          End If
        End If
      End With
    Catch ex As Exception
      ' On any failure the whole structure is reset to defaults, which leaves the array as Nothing
      ' and devCount at 0.
      systemUpdatingStatus = Nothing
    End Try

  End Sub
  ''' <summary>
  ''' Prepares a retry pass: clears the run flags and resets each slot not marked updateOk, so slots
  ''' that finished with an empty log keep updatingOk and are skipped. result and isBackup are kept
  ''' for every slot.
  ''' </summary>
  Private Sub pSystemUpdatingStatusRetry()

    Try
      With systemUpdatingStatus
        .currentUpdatingDeviceKey = String.Empty
        .currentUpdatingDeviceIndex = 0
        .errors = False
        .cancelled = False
        .emgOn = False
        For i As Integer = 0 To .devCount - 1
          If Not .aDevicesUpdatingStatus(i).updateOk Then
            .aDevicesUpdatingStatus(i).status = eUpdatingStatus.idle
            .aDevicesUpdatingStatus(i).finished = False
            .aDevicesUpdatingStatus(i).online = True
            .aDevicesUpdatingStatus(i).progress = 0
            .aDevicesUpdatingStatus(i).uLog = Nothing
            .aDevicesUpdatingStatus(i).updateOk = False
            .aDevicesUpdatingStatus(i).correctModel = True
          End If
        Next
      End With
    Catch ex As Exception
      systemUpdatingStatus = Nothing
    End Try

  End Sub
  ''' <summary>
  ''' Builds and shows the export report: a header, then for each slot a line naming its role and
  ''' model with the outcome from status, result and uLog, then the VLAN outcome. enableRetry
  ''' decides whether Retry is offered, and the return is True only when the window closes with
  ''' Retry. On Error Resume Next lets the report continue past a failing line.
  ''' </summary>
  Private Function pProcessUpdateLog(enableRetry As Boolean) As Boolean
    On Error Resume Next
    Dim updateLog As New clsFormUpdateLog
    Dim deviceKey As String = String.Empty
    updateLog.pAddTitle(My.Resources.StringResources.ExportarSistema & " " & systemUpdatingStatus.aDevicesUpdatingStatus(0).ip)
    updateLog.pAddTitle(Now().ToString(mdlMain.DateFormat & " HH:mm:ss", clsNEOcGUI.currentCulture))
    updateLog.pAddTitle("--------------------------------------------------")
    updateLog.pAddCrLf()
    For i As Integer = 0 To systemUpdatingStatus.devCount - 1
      With systemUpdatingStatus.aDevicesUpdatingStatus(i)
        ' Slot 0 is labelled as the system controller, the isBackup slot as the backup controller,
        ' and the rest as extensions.
        If i = 0 Then
          updateLog.pAddTitle("- " & .ip & " - " & My.Resources.StringResources.ControladorDelSistema & ": " & mdlOEM.fsGetScreenModelNamesFromInnerModelNames(.model))
        ElseIf .isBackup Then
          updateLog.pAddTitle("- " & .ip & " - " & My.Resources.StringResources.Controlador & " " & My.Resources.StringResources.EquipoControladorBackup & ": " & mdlOEM.fsGetScreenModelNamesFromInnerModelNames(.model))
        Else
          updateLog.pAddTitle("- " & .ip & " - " & My.Resources.StringResources.Extensión & ": " & mdlOEM.fsGetScreenModelNamesFromInnerModelNames(.model))
        End If
        Select Case .status
          Case eUpdatingStatus.cancelled
            updateLog.pAddText(My.Resources.StringResources.Cancelado, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          Case eUpdatingStatus.connectionLost
            updateLog.pAddText(My.Resources.StringResources.ErrorDispositivoNoConectado, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          Case eUpdatingStatus.modelMismatch
            updateLog.pAddText(My.Resources.StringResources.ErrorEquipoModeloNoEsperado, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          Case eUpdatingStatus.noOnDate
            updateLog.pAddText(My.Resources.StringResources.ErrorNoOnDate, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          Case eUpdatingStatus.updatingAborted
            updateLog.pAddText(My.Resources.StringResources.Abortado, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          Case eUpdatingStatus.etxFwNoCompatible
            updateLog.pAddText(My.Resources.StringResources.Abortado + " - " + My.Resources.StringResources.ErrorVersionDeFirmwareNoCompatible, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          Case eUpdatingStatus.firmwareUnknown
            updateLog.pAddText(My.Resources.StringResources.Abortado + " - FIRMWARE UNKNOWN", Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          Case eUpdatingStatus.firmwareErrorFlexnet
            updateLog.pAddText(My.Resources.StringResources.Abortado + " - FIRMWARE FLEXNET CONFLICT", Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          Case eUpdatingStatus.updatingError
            updateLog.pAddText(My.Resources.StringResources.Abortado + " - " + My.Resources.StringResources.ErrorDesconocido, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          Case eUpdatingStatus.updatingEMG
            updateLog.pAddText(My.Resources.StringResources.ErrorNoPermitidoEnEMG, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
          ' idle and updatingOk fall back to result: a non-ok state shows its error text, a stored
          ' log lists each item as Ok or its error, and neither case shows plain Ok. A slot with
          ' no result at all was never reached and is shown as cancelled.
          Case eUpdatingStatus.idle, eUpdatingStatus.updatingOk
            If Not .result Is Nothing Then
              If .result("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.ok Then
                updateLog.pAddText(mdlMain.fsGetErrorText(.result), Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
              ElseIf Not .uLog Is Nothing Then
                For Each item As KeyValuePair(Of String, MELDAREL.Device.NEO240EN.sUPDATING_ITEM_RESULT) In .uLog
                  ' Log keys are turned into readable labels by fsGetUpdateItemKeyText.
                  deviceKey = fsGetUpdateItemKeyText(item.Key)
                  If item.Value.result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.ok Then
                    updateLog.pAddUpdateLogEntry(deviceKey, My.Resources.StringResources.Ok)
                  Else
                    updateLog.pAddUpdateLogEntry(deviceKey, mdlMain.fsGetErrorText(item.Value.result))
                  End If
                Next
              Else
                updateLog.pAddText(My.Resources.StringResources.Ok, Color.DarkGreen, FontStyle.Bold, 20)
              End If
              If .status = eUpdatingStatus.cancelled Then updateLog.pAddText(My.Resources.StringResources.Cancelado, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
            Else
              updateLog.pAddText(My.Resources.StringResources.Cancelado, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
            End If
        End Select
        updateLog.pAddCrLf()
      End With
    Next
    updateLog.pAddTitle("- " & My.Resources.StringResources.VlanConfiguracion & ":")
    ' The VLAN line reflects the run flags first; only a run without cancel, abort or errors
    ' reports the VLAN result itself.
    If systemUpdatingStatus.cancelled Then
      updateLog.pAddText(My.Resources.StringResources.Cancelado, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
    ElseIf systemUpdatingStatus.aborted Then
      updateLog.pAddText(My.Resources.StringResources.Abortado, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
    ElseIf systemUpdatingStatus.errors Then
      updateLog.pAddText(My.Resources.StringResources.VlanErrorExportacionConfiguracionSistema, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
    ElseIf systemUpdatingStatus.vlanStatus.cofigured Then
      updateLog.pAddText(My.Resources.StringResources.VlanConfiguracionEstablecidaCorrectamente, Drawing.Color.DarkGreen, Drawing.FontStyle.Bold, 20)
      updateLog.pAddText(My.Resources.StringResources.VLANdatos + ": " + systemUpdatingStatus.vlanStatus.vlan_datos.ToString + " , " + My.Resources.StringResources.VLANaudio + ": " + systemUpdatingStatus.vlanStatus.vlan_audio.ToString, Drawing.Color.DarkGreen, Drawing.FontStyle.Bold, 20)
    Else
      updateLog.pAddText(My.Resources.StringResources.VlanErrorExportacionConfiguracionVlan, Drawing.Color.Red, Drawing.FontStyle.Bold, 20)
    End If

    pProcessUpdateLog = (updateLog.pShowWindow(enableRetry) = clsFormUpdateLog.eCloseAction.Retry)

  End Function

  ''' <summary>
  ''' Takes the system offline. It sets the work mode and link flags first, then for each controller
  ''' waits briefly for OnDate, aborts audio transfers and calls pSetOffline. It then reconciles the
  ''' two controllers' configurations and finally takes each configured Flexnet slave offline.
  ''' copyOn2Off is passed on to the devices. Does nothing without a main controller or when already
  ''' offline.
  ''' </summary>
  Private Sub pSetOffline(Optional copyOn2Off As Boolean = False, Optional copyBackupToMain As Boolean = False)
    Dim main As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
    Dim backup As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
    Dim count As Byte = 0
    Dim backup_enabled As Boolean = False
    If main Is Nothing Then Exit Sub

    If General.Sistema.WorkMode = Sys.WorkingMode.OffLine Then Exit Sub
    ' Whether the backup was the active controller is captured before the state changes; it
    ' decides the direction of the configuration copy below.
    If General.Sistema.SysStatus.SysCtrlBackupActive Then backup_enabled = True
    ' The work mode is switched before any device is touched, so a repeated call returns at the
    ' offline check above.
    General.Sistema.WorkMode = Sys.WorkingMode.OffLine
    'Set all to Offline
    appGUI.pEquipment_ClearOnlineStatus()
    General.Sistema.SysStatus.SysCtrlLinked = False
    General.Sistema.SysStatus.SysCtrlBackupLinked = False
    'Main ready, set main offline
    If main.DLLReference.Connected Then
      Call main.DLLReference.EventManagerActivateSubscription()
      ' Waits at most TMR_UPDATING_TICK polls of 10 ms, about one second, for OnDate, leaving
      ' early if the link drops.
      While Not main.DLLReference.OnDate
        If (Not main.DLLReference.Connected) Or (count = TMR_UPDATING_TICK) Then Exit While
        count += 1
        System.Threading.Thread.Sleep(10)
      End While
    End If
    Call main.DLLReference.foAbortAllAudioFileTx()
    Call main.DLLReference.pSetOffline(copyOn2Off)
    If clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsVisible Then
      clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
    End If
    'Backup ready, set backup offline
    If Not backup Is Nothing Then
      If backup.DLLReference.Connected Then
        Call backup.DLLReference.EventManagerActivateSubscription()
        While Not backup.DLLReference.OnDate
          If (Not backup.DLLReference.Connected) Or (count = TMR_UPDATING_TICK) Then Exit While
          count += 1
          System.Threading.Thread.Sleep(10)
        End While
      End If
      Call backup.DLLReference.foAbortAllAudioFileTx()
      Call backup.DLLReference.pSetOffline(copyOn2Off)
      ' When the backup was the active controller, its configuration is copied onto the main
      ' controller; otherwise the main controller's is copied onto the backup.
      If backup_enabled Then
        Call pCopyOfflineConfigFromMainToBackup(True)
      Else
        Call pCopyOfflineConfigFromMainToBackup()
      End If
      Call mdlMain.pCheckZALROVIO(True)
      Call mdlMain.pCheckVCC(True)
    End If

    'Extension ready, set extension offline
    Dim extension As NEOExtension = Nothing

    If main.DLLReference.NeoConfig.flexnetSlaves Is Nothing Then
    Else
      For i As Integer = 0 To main.DLLReference.NeoConfig.flexnetSlaves.Length - 1
        extension = General.Sistema.getEquipmentNEOextensionByFlexnetId(main.DLLReference.NeoConfig.flexnetSlaves(i).id)
        ' Slaves marked missing in the config, or not connected, are taken offline without copying
        ' values even when copyOn2Off is set.
        If Not extension Is Nothing Then Call extension.DLLReference.pSetOffline(copyOn2Off And (Not main.DLLReference.NeoConfig.flexnetSlaves(i).missing) And extension.DLLReference.Connected)
      Next
    End If

    clsNEOcGUI.frmMain.pSetSystemLinked(False)
    neoDataUpdated = False

  End Sub

  ''' <summary>
  ''' Subscribes the export outcome handlers to the device's upload events. NEOExtension devices get
  ''' every handler except the Flexnet firmware conflict one. Callers remove the handlers first to
  ''' avoid double subscription.
  ''' </summary>
  Private Sub pAddUpdatingHandlers(key As String)
    Dim dev As IEquipment = General.Sistema.getEquipment(key)
    If Not dev Is Nothing Then
      If dev.GetType() Is GetType(NEO) Then
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesFinished, AddressOf hUpdatingFinished
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesAborted, AddressOf hUpdatingAborted
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesError, AddressOf hUpdatingError
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesEMG, AddressOf hUpdatingEMG
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesConnectionLost, AddressOf hUpdatingConnectionLost
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesOnDateTimeout, AddressOf hUpdatingOnDateTimeout
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesModelMismatch, AddressOf hUpdatingModelMismatch
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesFirmwareVersionUnknown, AddressOf hUpdatingFirmwareUnknown
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesEtxFirmwareVersionNoCompatible, AddressOf hUpdatingEtxFirmwareNoCompatible
        AddHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesFirmwareErrorFlexnet, AddressOf hUpdatingFirmwareErrorFlexnet

      ElseIf dev.GetType() Is GetType(NEOExtension) Then
        AddHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesFinished, AddressOf hUpdatingFinished
        AddHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesAborted, AddressOf hUpdatingAborted
        AddHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesError, AddressOf hUpdatingError
        AddHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesEMG, AddressOf hUpdatingEMG
        AddHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesConnectionLost, AddressOf hUpdatingConnectionLost

        AddHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesOnDateTimeout, AddressOf hUpdatingOnDateTimeout
        AddHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesModelMismatch, AddressOf hUpdatingModelMismatch
        AddHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesFirmwareVersionUnknown, AddressOf hUpdatingFirmwareUnknown
        AddHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesEtxFirmwareVersionNoCompatible, AddressOf hUpdatingEtxFirmwareNoCompatible
      End If
    End If

  End Sub
  ''' <summary>
  ''' Mirror of pAddUpdatingHandlers. Removing a handler that was never added has no effect, which
  ''' lets callers run this before every add.
  ''' </summary>
  Private Sub pRemoveUpdatingHandlers(key As String)

    Dim dev As IEquipment = General.Sistema.getEquipment(key)
    If Not dev Is Nothing Then
      If dev.GetType() Is GetType(NEO) Then
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesFinished, AddressOf hUpdatingFinished
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesAborted, AddressOf hUpdatingAborted
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesError, AddressOf hUpdatingError
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesEMG, AddressOf hUpdatingEMG
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesConnectionLost, AddressOf hUpdatingConnectionLost
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesOnDateTimeout, AddressOf hUpdatingOnDateTimeout
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesModelMismatch, AddressOf hUpdatingModelMismatch
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesFirmwareVersionUnknown, AddressOf hUpdatingFirmwareUnknown
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesEtxFirmwareVersionNoCompatible, AddressOf hUpdatingEtxFirmwareNoCompatible
        RemoveHandler CType(dev, NEO).DLLReference.evUploadOfflineValuesFirmwareErrorFlexnet, AddressOf hUpdatingFirmwareErrorFlexnet

      ElseIf dev.GetType() Is GetType(NEOExtension) Then
        RemoveHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesFinished, AddressOf hUpdatingFinished
        RemoveHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesAborted, AddressOf hUpdatingAborted
        RemoveHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesError, AddressOf hUpdatingError
        RemoveHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesEMG, AddressOf hUpdatingEMG
        RemoveHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesConnectionLost, AddressOf hUpdatingConnectionLost
        RemoveHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesOnDateTimeout, AddressOf hUpdatingOnDateTimeout
        RemoveHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesModelMismatch, AddressOf hUpdatingModelMismatch
        RemoveHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesFirmwareVersionUnknown, AddressOf hUpdatingFirmwareUnknown
        RemoveHandler CType(dev, NEOExtension).DLLReference.evUploadOfflineValuesEtxFirmwareVersionNoCompatible, AddressOf hUpdatingEtxFirmwareNoCompatible
      End If
    End If

  End Sub

  ''' <summary>
  ''' Every outcome handler follows one pattern: it records the outcome in the slot at
  ''' currentUpdatingDeviceIndex and hides the shared dialog that pSetSystemWorkingMode is waiting
  ''' on. This finished handler also sets the progress bar to 100.
  ''' </summary>
  Private Sub hUpdatingFinished()
    clsNEOcGUI.frmDialog.pSetProgress(100)
    systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.updatingOk
    clsNEOcGUI.frmDialog.Hide()
  End Sub
  Private Sub hUpdatingEMG()
    systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.updatingEMG
    clsNEOcGUI.frmDialog.Hide()
  End Sub
  Private Sub hUpdatingAborted()
    systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.updatingAborted
    clsNEOcGUI.frmDialog.Hide()
  End Sub
  Private Sub hUpdatingError()
    systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.updatingError
    clsNEOcGUI.frmDialog.Hide()
  End Sub
  Private Sub hUpdatingConnectionLost()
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
  ''' Also stores the firmware number reported with the event in the slot.
  ''' </summary>
  Private Sub hUpdatingEtxFirmwareNoCompatible(deviceEtxFw As UInt16)
    systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.etxFwNoCompatible
    systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).deviceEtxFw = deviceEtxFw
    clsNEOcGUI.frmDialog.Hide()
  End Sub
  Private Sub hUpdatingFirmwareErrorFlexnet()
    systemUpdatingStatus.aDevicesUpdatingStatus(systemUpdatingStatus.currentUpdatingDeviceIndex).status = eUpdatingStatus.firmwareErrorFlexnet
    clsNEOcGUI.frmDialog.Hide()
  End Sub
  ''' <summary>
  ''' Timer tick for the current export device. It adds one tick to the elapsed time, 10000 TimeSpan
  ''' ticks per millisecond times 100 ms, and shows the device's progress and message. Example:
  ''' after 600 ticks the text reads 00:01:00. The progress value is narrowed to a byte for the
  ''' dialog.
  ''' </summary>
  Private Sub hTimerUpdating()
    Dim dev As IEquipment = General.Sistema.getEquipment(systemUpdatingStatus.currentUpdatingDeviceKey)
    Dim progress As Integer = 0
    Dim progressText As String = String.Empty
    Dim message As String = String.Empty
    dtUpdatingTimeElapsed = dtUpdatingTimeElapsed.Add(New TimeSpan(10000 * CLng(TMR_UPDATING_TICK)))
    If dev.GetType() Is GetType(NEO) Then
      progress = CType(dev, NEO).DLLReference.fiUpdatingProgress(message)
    ElseIf dev.GetType() Is GetType(NEOExtension) Then
      progress = CType(dev, NEOExtension).DLLReference.fiUpdatingProgress(message)
    End If

    progressText = My.Resources.StringResources.TiempoTranscurrido & ": " & String.Format("{0:00}", dtUpdatingTimeElapsed.Hours) & ":" & String.Format("{0:00}", dtUpdatingTimeElapsed.Minutes) & ":" & String.Format("{0:00}", dtUpdatingTimeElapsed.Seconds)

    clsNEOcGUI.frmDialog.pSetProgress(CByte(progress), progressText, message)

  End Sub
  ''' <summary>
  ''' Sets remote maintenance on the main and backup controllers. It is called once directly and
  ''' then by tmrKeepMaintenanceMode every four seconds, and any exception is swallowed so a tick
  ''' does not throw.
  ''' </summary>
  Private Sub hTimerMaintenanceMode()
    Try
      If Not General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER) Is Nothing Then
        Call General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.foSetRemoteMaintenance(True)
      End If
      If Not General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER) Is Nothing Then
        Call General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER).DLLReference.foSetRemoteMaintenance(True)
      End If
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Turns an update log key into a display label. The key is split on spaces: the first word must
  ''' be an eUPDATING_ITEMS name, and later words are indices pasted into the label. Example:
  ''' "zone_mute 3" gives the zone label, 3 and the mute label. A valid name without a listed label
  ''' returns the key, while an unknown name or a missing index word throws inside the Try and
  ''' returns an empty string.
  ''' </summary>
  Private Function fsGetUpdateItemKeyText(key As String) As String
    Dim splitted() As String = {}
    Dim ret As String = String.Empty
    splitted = key.Split(" ")
    If splitted.Length > 0 Then
      Try
        Select Case CInt([Enum].Parse(GetType(MELDAREL.Device.NEO240EN.eUPDATING_ITEMS), splitted(0)))
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.flexnet
            ret = My.Resources.StringResources.EquiposFlexnet
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.config
            ret = My.Resources.StringResources.Configuracion & " " & My.Resources.StringResources.ControladorDelSistema
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.location
            ret = My.Resources.StringResources.Ubicación & " " & My.Resources.StringResources.ControladorDelSistema
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.admin_ch2_conf
            ret = My.Resources.StringResources.NivelDeAcceso & " 2 - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.admin_ch2_pwd
            ret = My.Resources.StringResources.NivelDeAcceso & " 2 - " & My.Resources.StringResources.Contraseña
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.admin_ch3_conf
            ret = My.Resources.StringResources.NivelDeAcceso & " 3 - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.admin_ch3_pwd
            ret = My.Resources.StringResources.NivelDeAcceso & " 3 - " & My.Resources.StringResources.Contraseña
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.gpio
            ret = My.Resources.StringResources.GPIO & " " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_eci
            ret = My.Resources.StringResources.EntradaECIgeneral
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_eci_zonal
            ret = My.Resources.StringResources.EntradaECIzonal & " " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_status
            ret = My.Resources.StringResources.EntradasDeEstado
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_eol
            ret = My.Resources.StringResources.EOL & " " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.impedance_total
            ret = My.Resources.StringResources.ImpTol
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.impedance_main
            ret = My.Resources.StringResources.ImpMed & " " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.impedance_nominal
            ret = My.Resources.StringResources.ImpedanciaNominal & " " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.impedance_nominal_A
            ret = My.Resources.StringResources.ImpedanciaNominal & " A " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.impedance_nominal_B
            ret = My.Resources.StringResources.ImpedanciaNominal & " B " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.impedance_protection
            ret = My.Resources.StringResources.ImpMed & " - " & My.Resources.StringResources.ImpMedProt & " " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_supervision_en
            ret = My.Resources.StringResources.SupervisionAmplificador & " - " & My.Resources.StringResources.Canal & " " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.va_config_general_mics_va_expansion_card_secondary_pa
            ret = My.Resources.StringResources.VAConfigGeneralMicrofonosPaDesc
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.va_config_general_acs_pa_supply
            ret = My.Resources.StringResources.VAConfigGeneralFuentesPaDesc
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.va_config_general_acs_pa_batt_supply
            ret = My.Resources.StringResources.VAConfigGeneralFuentesPaBattDesc
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.va_config_general_enable_eco_triggers_with_udp
            ret = My.Resources.StringResources.HabilitarEcoTriggersUDP
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.va_config_general_enable_overrides_with_pa_mics
            ret = My.Resources.StringResources.HabilitarOverridesConMicrofonosPA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ptt_priorities_general_pa_dingdong
            ret = My.Resources.StringResources.HabilitarDingDongPA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ptt_priorities_general_va_dingdong
            ret = My.Resources.StringResources.HabilitarDingDongVA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ptt_priorities_general_volumes
            ret = My.Resources.StringResources.VolumenesVA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ptt_priorities_general_ptt_va_disable_supervision
            ret = My.Resources.StringResources.DeshabilitarSupervisionPTT
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ptt_priorities_general_all_call_pa_enable
            ret = My.Resources.StringResources.PTTEnableAllCallPA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ptt_priorities_general_all_call_va_enable
            ret = My.Resources.StringResources.PTTEnableAllCallVA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.ptt_priorities_general_loop_supervision_enable
            ret = My.Resources.StringResources.HabilitarSupervisionDeEnlaceBucle
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.screensavers
            ret = My.Resources.StringResources.Salvapantallas
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.flexnet_vlan
            ret = My.Resources.StringResources.FlexNet & " - " & My.Resources.StringResources.VLAN
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.flexnet_xemg_audio_port
            ret = My.Resources.StringResources.FlexNet & " - " & My.Resources.StringResources.PermitirAudioPuertoXemg
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.flexnet_xemg_data_port
            ret = My.Resources.StringResources.FlexNet & " - " & My.Resources.StringResources.PermitirDatosPuertoXemg
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.flexnet_xemg_in_eci
            ret = My.Resources.StringResources.FlexNet & " - " & My.Resources.StringResources.ECIgeneralPuntoEntrada
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet
            ' NEO Plus projects show these inputs under the AES67 label, other projects under the
            ' Cobranet label.
            If General.Sistema.isNeoPlusProject Then
              ret = My.Resources.StringResources.AES67Entradas
            Else
              ret = My.Resources.StringResources.CobranetEntradas
            End If

          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet_delete
            If General.Sistema.isNeoPlusProject Then
              ret = My.Resources.StringResources.AES67Entradas & " - " & My.Resources.StringResources.Eliminar
            Else
              ret = My.Resources.StringResources.CobranetEntradas & " - " & My.Resources.StringResources.Eliminar
            End If
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet_add
            If General.Sistema.isNeoPlusProject Then
              ret = My.Resources.StringResources.AES67Entradas & " - " & My.Resources.StringResources.Añadir
            Else
              ret = My.Resources.StringResources.CobranetEntradas & " - " & My.Resources.StringResources.Añadir
            End If
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet_tx_name_description
            If General.Sistema.isNeoPlusProject Then
              ret = My.Resources.StringResources.AES67Entradas & " - " & splitted(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
            Else
              ret = My.Resources.StringResources.CobranetEntradas & " - " & splitted(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
            End If
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet_bundle_number
            If General.Sistema.isNeoPlusProject Then
              ret = My.Resources.StringResources.AES67Entradas & " - " & splitted(1) & " - " & My.Resources.StringResources.Bundle & "/" & My.Resources.StringResources.Canal
            Else
              ret = My.Resources.StringResources.CobranetEntradas & " - " & splitted(1) & " - " & My.Resources.StringResources.Bundle & "/" & My.Resources.StringResources.Canal
            End If
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet_mute
            If General.Sistema.isNeoPlusProject Then
              ret = My.Resources.StringResources.AES67Entradas & " - " & splitted(1) & " - " & My.Resources.StringResources.Mute
            Else
              ret = My.Resources.StringResources.CobranetEntradas & " - " & splitted(1) & " - " & My.Resources.StringResources.Mute
            End If
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet_volume
            If General.Sistema.isNeoPlusProject Then
              ret = My.Resources.StringResources.AES67Entradas & " - " & splitted(1) & " - " & My.Resources.StringResources.Volumen
            Else
              ret = My.Resources.StringResources.CobranetEntradas & " - " & splitted(1) & " - " & My.Resources.StringResources.Volumen
            End If
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet_volume_va
            If General.Sistema.isNeoPlusProject Then
              ret = My.Resources.StringResources.AES67Entradas & " - " & splitted(1) & " - " & My.Resources.StringResources.VolumenVA
            Else
              ret = My.Resources.StringResources.CobranetEntradas & " - " & splitted(1) & " - " & My.Resources.StringResources.VolumenVA
            End If
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet_dif_expansion_card_cobranets, MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_cobranet_dif_expansion_card_cobranets_bundle_ch
            ret = My.Resources.StringResources.CobranetDifusion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_aes67_txstream, MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_aes67_txstream_membership
            ret = My.Resources.StringResources.AES67Transmision
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_aes67_mc_addr
            ret = My.Resources.StringResources.AES67Modulo
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.in_audio_aes67_custom_streams
            ret = My.Resources.StringResources.AES67CustomStreams
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zones_config
            ret = My.Resources.StringResources.Zonas & " - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zones_all_unlink
            ret = My.Resources.StringResources.Zonas & " - " & My.Resources.StringResources.Eliminar & " " & My.Resources.StringResources.TodasLasZonas
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zone_unlink
            ret = My.Resources.StringResources.Zona & " " & splitted(1) & " - " & My.Resources.StringResources.Eliminar
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zones_link
            ret = My.Resources.StringResources.Zonas & " - " & My.Resources.StringResources.Añadir & " " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zone_disarm
            ret = My.Resources.StringResources.Zona & " " & splitted(1) & " - " & My.Resources.StringResources.Desarmar
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zone_name_and_description
            ret = My.Resources.StringResources.Zona & " " & splitted(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zone_routing
            ret = My.Resources.StringResources.Zona & " " & splitted(1) & " - " & My.Resources.StringResources.Rutado
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zone_mute
            ret = My.Resources.StringResources.Zona & " " & splitted(1) & " - " & My.Resources.StringResources.Mute
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zone_volume
            ret = My.Resources.StringResources.Zona & " " & splitted(1) & " - " & My.Resources.StringResources.Volumen
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zone_volume_va
            ret = My.Resources.StringResources.Zona & " " & splitted(1) & " - " & My.Resources.StringResources.VolumenVA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zones_groups_config
            ret = My.Resources.StringResources.GruposDeZonasCorto & " - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.audio_input_config
            ret = My.Resources.StringResources.EntradasDeAudio & " - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.audio_input_name_and_description
            ret = My.Resources.StringResources.EntradaDeAudio & " " & splitted(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.audio_input_mute
            ret = My.Resources.StringResources.EntradaDeAudio & " " & splitted(1) & " - " & My.Resources.StringResources.Mute
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.audio_input_volume
            ret = My.Resources.StringResources.EntradaDeAudio & " " & splitted(1) & " - " & My.Resources.StringResources.Volumen
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.audio_input_volume_va
            ret = My.Resources.StringResources.EntradaDeAudio & " " & splitted(1) & " - " & My.Resources.StringResources.VolumenVA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.audio_input_lse
            ret = My.Resources.StringResources.EntradaDeAudio & " " & splitted(1) & " - " & My.Resources.StringResources.LSE
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.audio_input_xeq
            ret = My.Resources.StringResources.EntradaDeAudio & " " & splitted(1) & " - " & My.Resources.StringResources.EditarEq & " " & splitted(2)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.audio_input_xeq_enable
            ret = My.Resources.StringResources.EntradaDeAudio & " " & splitted(1) & " - " & My.Resources.StringResources.Eq
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.volume_priorities_general_inputs_priorities
            ret = My.Resources.StringResources.PrioVolEntrada & " - " & My.Resources.StringResources.PrioConfig
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_config
            ret = My.Resources.StringResources.SalidasDeAmplificacion & " - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_zone
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.Zona
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_reserve_yes
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.CanalDeReservaSi
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_reserve_no
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.CanalDeReservaNo
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_reserve_channel
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.CanalReservaAsignado
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_name_and_description
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.Nombre & "/" & My.Resources.StringResources.Descripcion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_mute
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.Mute
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_volume
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.Volumen
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_loudness
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.Loudness
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_xeq_enable
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.Eq
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.out_amp_xeq
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.EditarEq & " " & splitted(2)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.volume_priorities_amp_output_priorities
            ret = My.Resources.StringResources.SalidaDeAmplificación & " " & splitted(1) & " - " & My.Resources.StringResources.PrioConfig
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.live_source_name
            ret = My.Resources.StringResources.FuenteLive & " " & splitted(1)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.override_config
            ret = My.Resources.StringResources.Override & " - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.override_ptt
            ret = My.Resources.StringResources.Override & " " & splitted(1) & " - " & My.Resources.StringResources.Zona & " " & splitted(2)
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.vcc64_config
            ret = My.Resources.StringResources.ControladoresZonasPA & " VCC-64 - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.vcc64_unlink_all
            ret = My.Resources.StringResources.ControladoresZonasPA & " VCC-64 - " & My.Resources.StringResources.Eliminar
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.vcc64_config_group_id
            ret = My.Resources.StringResources.ControladorZonasPA & " VCC-64 " & splitted(1) & " - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.vcc64_unlink
            ret = My.Resources.StringResources.ControladorZonasPA & " VCC-64 " & splitted(1) & " - " & My.Resources.StringResources.Eliminar
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.acsinet
            ret = My.Resources.StringResources.ZALROVIONetDominio
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.acs_gentw_config
            ' NEO Plus projects label this item as ACSI and ACSINET, other projects as ZALROVIO.
            If General.Sistema.isNeoPlusProject Then
              ret = My.Resources.StringResources.ACSIyACSINET & " - " & My.Resources.StringResources.Configuracion
            Else
              ret = My.Resources.StringResources.ZALROVIO & " - " & My.Resources.StringResources.Configuracion
            End If
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.acs_gentw_vol_pa
            ret = My.Resources.StringResources.ZALROVIO & " - " & My.Resources.StringResources.VolumenPA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.acs_gentw_vol_va
            ret = My.Resources.StringResources.ZALROVIO & " - " & My.Resources.StringResources.VolumenVA
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.system_events_config
            ret = My.Resources.StringResources.EventosDelSistema & " - " & My.Resources.StringResources.Configuracion
          Case MELDAREL.Device.NEO240EN.eUPDATING_ITEMS.zone_info
            ret = My.Resources.StringResources.Zonas & " - " & My.Resources.StringResources.Info
          Case Else
            ret = key
        End Select
      Catch ex As Exception

      End Try
    End If
    Return ret
  End Function

End Module

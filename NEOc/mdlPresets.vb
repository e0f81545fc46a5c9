''' <summary>
''' Handles the operator's preset actions on the system controllers: load, delete, save, replace,
''' export to a file and import from a file. It also rebuilds the preset lists shown on the main
''' form. Load, delete, save and replace call fcCheckNeoMasterAvailable and check the work mode,
''' then send one request through the controller's DLLReference. On success they call
''' hGui_PresetsStartPresetListRefresh, which shows a wait dialog and starts
''' tmrNEOPresetsDataRetrieval. hAPI_NEOPresetsDataRetrieval rebuilds the main and backup list views
''' from each controller's NeoConfig once that data is up to date and the view has been flagged with
''' pNeedDataRefresh, and it then hides the wait dialog. Export and import set the shared transfer
''' fields in mdlFileTransfers and run tmrCheckFileTransfer only while the cancel dialog is open.
''' </summary>
Module mdlPresets

#Region "GUI Functions"

    ''' <summary>
    ''' Asks the target controller to load preset id, after the operator confirms. Unlike delete,
    ''' save and replace, it does not flag a list view directly; it relies on the refresh started on
    ''' success.
    ''' </summary>
    Friend Sub hGui_PresetsLoadPreset(ByVal id As SByte, Optional ByVal target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)

        Dim dicErr As Collection = fcCheckNeoMasterAvailable()
        ' fcCheckNeoMasterAvailable returns a Collection keyed by "state"; any state other than
        ' API_RESULT.OK ends the action here without a message from this method.
        If dicErr("state") <> API_RESULT.OK Then Exit Sub

        ' The master check runs before the work-mode check, so an unavailable controller exits
        ' silently before the offline message can be shown.
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        ' Only a Yes answer goes on; any other dialog result leaves the controller untouched.
        If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoCargaPreset, STR_APP_NAME, clsFrmDialog.Image.Warning, "ShowLoadPresetWarning") = DialogResult.Yes Then

            Dim neo As NEO = General.Sistema.getEquipmentNEO(target)
            If Not neo Is Nothing Then
                dicErr = neo.DLLReference.foSetLoadPreset(id)
                ' The DLL result is compared against NEO_RESULT.OK, not API_RESULT.OK as in the
                ' availability check above.
                If dicErr("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                    hGui_PresetsStartPresetListRefresh(My.Resources.StringResources.CargandoPreset)
                Else
                    ' A refused request skips the refresh, so no wait dialog is shown and the
                    ' timer is not started.
                    pShowErrorDialog(dicErr)
                End If
            Else
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado, STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Asks the target controller to remove preset id after confirmation, following the same gating
    ''' and result handling as the load.
    ''' </summary>
    Friend Sub hGui_PresetsDeletePreset(ByVal id As SByte, Optional ByVal target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)

        Dim dicErr As Collection = fcCheckNeoMasterAvailable()
        If dicErr("state") <> API_RESULT.OK Then Exit Sub

        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoBorraPreset, STR_APP_NAME, clsFrmDialog.Image.Warning, "ShowDeletePresetWarning") = DialogResult.Yes Then

            Dim neo As NEO = General.Sistema.getEquipmentNEO(target)
            If Not neo Is Nothing Then
                dicErr = neo.DLLReference.foSetPresetRemove(id)
                If dicErr("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                    hGui_PresetsStartPresetListRefresh(My.Resources.StringResources.BorrandoPreset)
                Else
                    pShowErrorDialog(dicErr)
                End If
                ' The list is flagged whether or not the request succeeded, so the view re-syncs
                ' with the unit even after an error. Any target other than MAIN_CONTROLLER refreshes the
                ' backup list.
                If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                    clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
                Else
                    clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
                End If
            Else
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado, STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Saves the controller's current state as a new preset with the given name and description,
    ''' without asking for confirmation.
    ''' </summary>
    Friend Sub hGui_PresetsSaveCurrentPreset(ByVal name As String, ByVal desc As String, Optional ByVal target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)

        Dim dicErr As Collection = fcCheckNeoMasterAvailable()
        If dicErr("state") <> API_RESULT.OK Then Exit Sub

        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        Dim neo As NEO = General.Sistema.getEquipmentNEO(target)
        If Not neo Is Nothing Then
            ' Both texts pass through fsValidateStringForNEO before they are sent, so the
            ' controller receives the adjusted strings rather than the raw input.
            Dim newName As String = fsValidateStringForNEO(name)
            Dim newDesc As String = fsValidateStringForNEO(desc)
            dicErr = neo.DLLReference.foSetSavePreset(newName, newDesc)
            If dicErr("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                hGui_PresetsStartPresetListRefresh(My.Resources.StringResources.GuardandoPreset)
            Else
                pShowErrorDialog(dicErr)
            End If
            ' As in the delete, the view is flagged even when the request fails.
            If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
            Else
                clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
            End If
        Else
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado, STR_APP_NAME, clsFrmDialog.Image.Warning)
        End If

    End Sub

    ''' <summary>
    ''' Same as the save, except the id is passed to foSetSavePreset so the request refers to that
    ''' existing slot.
    ''' </summary>
    Friend Sub hGui_PresetsReplacePreset(ByVal id As SByte, ByVal name As String, ByVal desc As String, Optional ByVal target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)

        Dim dicErr As Collection = fcCheckNeoMasterAvailable()
        If dicErr("state") <> API_RESULT.OK Then Exit Sub

        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        Dim neo As NEO = General.Sistema.getEquipmentNEO(target)
        If Not neo Is Nothing Then
            Dim newName As String = fsValidateStringForNEO(name)
            Dim newDesc As String = fsValidateStringForNEO(desc)
            dicErr = neo.DLLReference.foSetSavePreset(newName, newDesc, id)
            If dicErr("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                hGui_PresetsStartPresetListRefresh(My.Resources.StringResources.GuardandoPreset)
            Else
                pShowErrorDialog(dicErr)
            End If
            If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
            Else
                clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
            End If
        Else
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado, STR_APP_NAME, clsFrmDialog.Image.Warning)
        End If

    End Sub

    ''' <summary>
    ''' Copies one preset from the target controller's SD into a file chosen by the operator. It
    ''' checks system, controller, link and work mode in that order, and each failed check ends with
    ''' a warning dialog.
    ''' </summary>
    Friend Sub hGui_PresetsExportPresetToFile(ByVal id As SByte, Optional ByVal target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
        ' Get the system and equipment.
        If Not General.Sistema Is Nothing Then
            Dim neo As NEO = General.Sistema.getEquipmentNEO(target)
            If Not neo Is Nothing Then
                If neo.Linked Then
                    If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                        pShowErrorActionNotValidInOfflineMode()
                        Exit Sub
                    End If

                    ' Starts as an empty Collection; the cancelled-dialog branch fills in a
                    ' "state" key so the final pShowErrorDialog can read it.
                    Dim coll As New Collection

                    ' Check if preset exists:
                    Dim mP As New MELDAREL.Device.NEO240EN.sT_PRESET
                    ' A null or empty preset array means nothing to look up. The operator is told
                    ' the element does not exist, and the list is flagged so the next retrieval
                    ' reloads it.
                    If Not neo.DLLReference.NeoConfig.presets Is Nothing AndAlso neo.DLLReference.NeoConfig.presets.Length > 0 Then
                        ' FirstOrDefault on this structure returns a default value when no preset
                        ' matches. For a missing id that gives a name of Nothing and an id of 0,
                        ' which the check below catches.
                        mP = neo.DLLReference.NeoConfig.presets.FirstOrDefault(Function(p) p.id = id)
                    Else
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorElementoNoExiste, STR_APP_NAME, clsFrmDialog.Image.Warning)

                        ' Preset does not exists (bad order update).
                        ' Request new presets.
                        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                            clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
                        Else
                            clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
                        End If

                        Exit Sub
                    End If


                    ' Rejects both a lookup miss and id 0. Entry 0 in the list views is the
                    ' factory preset added locally, so it has no file to export.
                    If mP.name Is Nothing OrElse mP.id = 0 Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorElementoNoExiste, STR_APP_NAME, clsFrmDialog.Image.Warning)

                        ' Preset does not exists (bad order update).
                        ' Request new presets.
                        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                            clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
                        Else
                            clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
                        End If

                        Exit Sub
                    End If

                    ' File dialog
                    clsNEOcGUI.dlgSaveFile.Filter = My.Resources.StringResources.ArchivosDePreset + "|*." + EXTENSION_FILE_PRESET + "|" + My.Resources.StringResources.TodosLosArchivos + "|*.*"
                    clsNEOcGUI.dlgSaveFile.InitialDirectory = DEFAULT_APP_FILES_FULLPATH

                    ' Do we have a name?
                    If mP.name = "" Then
                        ' No!
                        clsNEOcGUI.dlgSaveFile.FileName = DEFAULT_PRESET_FILE_PREFIX & id.ToString("000")
                    Else
                        ' Yes!
                        clsNEOcGUI.dlgSaveFile.FileName = mP.name
                    End If

                    ' If the save dialog is not confirmed, no transfer is requested and the branch
                    ' below records an OK state.
                    If (clsNEOcGUI.dlgSaveFile.ShowDialog(clsNEOcGUI.frmMain) = DialogResult.OK) Then
                        ' Request File:
                        coll = neo.DLLReference.foUdpFileReadPresetFromETXSD(id, clsNEOcGUI.dlgSaveFile.FileName)

                        ' Transfer handlers and the check timer are set up only when the DLL has
                        ' accepted the read request.
                        If coll("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then

                            ' Adiciono el manejador del evento de progreso de transferencia de archivos.
                            mdlFileTransfers.pAddTransferHandlers(neo.DLLReference)

                            ' These shared fields are set before the timer starts, so the first
                            ' check sees a Running transfer with no result yet. Down marks a read
                            ' from the unit into a file, and the import uses Up.
                            mdlFileTransfers.transferStatus = mdlFileTransfers.TransferStatusType.Running
                            mdlFileTransfers.transferResult = mdlFileTransfers.TransferResultType.None
                            mdlFileTransfers.transferDirection = mdlFileTransfers.TransferDirectionType.Down
                            ' Timer que me verifica el estado de la transferencia del archivo.
                            tmrCheckFileTransfer.Start()

                            Dim msg As String = My.Resources.StringResources.TiempoTranscurrido & ":"

                            ' The cancel dialog stays open while the transfer runs. Only a Cancel
                            ' result is acted on here; any other result goes straight to cleanup.
                            If clsNEOcGUI.foShowCancelDialog(msg,
                                                         My.Resources.StringResources.DescargandoArchivo & " - " & My.Resources.StringResources.Backup & " " & "►" & " " & neo.IP,
                                                         clsFrmDialog.Image.Wait, "") = DialogResult.Cancel Then
                                ' Still Running means the operator stopped it midway, so the
                                ' transfer is aborted and the status is set to Idle without
                                ' reporting a result.
                                If mdlFileTransfers.transferStatus = mdlFileTransfers.TransferStatusType.Running Then
                                    neo.DLLReference.foAbortAllAudioFileTx()
                                    mdlFileTransfers.transferStatus = mdlFileTransfers.TransferStatusType.Idle
                                Else
                                    ' Otherwise the transfer has already finished, and its
                                    ' recorded result picks the message. A result of None shows
                                    ' nothing.
                                    Select Case transferResult
                                        Case mdlFileTransfers.TransferResultType.Ok
                                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information)
                                        Case mdlFileTransfers.TransferResultType.Err
                                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoFallida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                        Case mdlFileTransfers.TransferResultType.Deny
                                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoDenegada, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                        Case mdlFileTransfers.TransferResultType.Abort
                                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoAbortada, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    End Select
                                    ' Resetting to None keeps a stale result from being reported
                                    ' by the next transfer.
                                    mdlFileTransfers.transferResult = mdlFileTransfers.TransferResultType.None
                                End If
                            End If


                            ' The timer is stopped and the handlers are removed on every path out
                            ' of the dialog, pairing with the start and pAddTransferHandlers
                            ' above.
                            tmrCheckFileTransfer.Stop()


                            ' Remuevo el manejador del evento de progreso de transferencia de archivos.
                            mdlFileTransfers.pRemoveTransferHandlers(neo.DLLReference)
                        End If
                    Else
                        ' Clear is called before Add so the collection holds exactly one "state"
                        ' entry.
                        coll.Clear()
                        coll.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.OK, "state")
                    End If

                    ' The main preset list is flagged whatever the transfer outcome, so its next
                    ' rebuild reflects the unit's current presets.
                    clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()

                    ' Mensaje
                    pShowErrorDialog(coll)
                Else
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ControladorDelSistemaNoVinculado, STR_APP_NAME, clsFrmDialog.Image.Warning)
                End If
            Else
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado, STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If
        Else
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.NoHaySistema, STR_APP_NAME, clsFrmDialog.Image.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Sends a preset file chosen by the operator to the SD of the target unit, with the same
    ''' checks as the export, and then asks for the preset list again.
    ''' </summary>
    Friend Sub hGui_PresetsImportPresetFromFile(Optional ByVal target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
        ' The guards run in the same order as the export: system, controller, link, then work
        ' mode. Each one exits early rather than nesting.
        If General.Sistema Is Nothing Then
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.NoHaySistema, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If
        Dim neo As NEO = General.Sistema.getEquipmentNEO(target)
        If neo Is Nothing Then
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If
        If Not neo.Linked Then
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ControladorDelSistemaNoVinculado, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        clsNEOcGUI.dlgOpenFile.Filter = My.Resources.StringResources.ArchivosDePreset + "|*." + EXTENSION_FILE_PRESET + "|" + My.Resources.StringResources.TodosLosArchivos + "|*.*"
        clsNEOcGUI.dlgOpenFile.InitialDirectory = DEFAULT_APP_FILES_FULLPATH
        ' Clearing FileName stops a name left over from an earlier use of the shared dialog from
        ' being offered.
        clsNEOcGUI.dlgOpenFile.FileName = String.Empty
        ' Declining the file dialog exits before any request, so no list is flagged and no result
        ' dialog is shown.
        If clsNEOcGUI.dlgOpenFile.ShowDialog(clsNEOcGUI.frmMain) <> DialogResult.OK Then Exit Sub

        ' The chosen path is handed to the DLL, and its returned Collection drives both the
        ' transfer setup and the final message.
        Dim coll As Collection = neo.DLLReference.foUdpFileWriteToETXSD(clsNEOcGUI.dlgOpenFile.FileName)
        If coll("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
            mdlFileTransfers.pAddTransferHandlers(neo.DLLReference)
            mdlFileTransfers.transferStatus = mdlFileTransfers.TransferStatusType.Running
            mdlFileTransfers.transferResult = mdlFileTransfers.TransferResultType.None
            ' Up marks a write from the PC to the unit's SD; the rest of the setup matches the
            ' export.
            mdlFileTransfers.transferDirection = mdlFileTransfers.TransferDirectionType.Up
            tmrCheckFileTransfer.Start()
            If clsNEOcGUI.foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido & ":",
                                             My.Resources.StringResources.SubiendoArchivo & " - " & My.Resources.StringResources.PresetImportarDesdeFichero & " " & "►" & " " & neo.IP,
                                             clsFrmDialog.Image.Wait, "") = DialogResult.Cancel Then
                If mdlFileTransfers.transferStatus = mdlFileTransfers.TransferStatusType.Running Then
                    neo.DLLReference.foAbortAllAudioFileTx()
                    mdlFileTransfers.transferStatus = mdlFileTransfers.TransferStatusType.Idle
                ElseIf transferResult = mdlFileTransfers.TransferResultType.Ok Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information)
                ElseIf transferResult <> mdlFileTransfers.TransferResultType.None Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoFallida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                End If
                mdlFileTransfers.transferResult = mdlFileTransfers.TransferResultType.None
            End If
            tmrCheckFileTransfer.Stop()
            mdlFileTransfers.pRemoveTransferHandlers(neo.DLLReference)
            ' The refresh runs after the dialog closes, whether the transfer finished or was
            ' aborted.
            hGui_PresetsStartPresetListRefresh(My.Resources.StringResources.ActualizandoListaPresets)
        End If
        ' The view is flagged even if the DLL refused the write, so the list re-syncs either way.
        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
            clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
        Else
            clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
        End If
        ' Called on every path past the file dialog, including success, with the DLL's own result.
        pShowErrorDialog(coll)
    End Sub

    ''' <summary>
    ''' The wait dialog is shown only when the master controller is available, but the retrieval
    ''' timer starts in either case.
    ''' </summary>
    Friend Sub hGui_PresetsRequestPresetList()

        Dim dicErr As Collection = fcCheckNeoMasterAvailable()
        If dicErr("state") = API_RESULT.OK Then clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoListaPresets, STR_APP_NAME)
        tmrNEOPresetsDataRetrieval.Start()

    End Sub

    ''' <summary>
    ''' Stopping this timer is the only way shown here to end the periodic retrieval that the other
    ''' routines start.
    ''' </summary>
    Friend Sub hGui_PresetsStopPresetListRefresh()

        tmrNEOPresetsDataRetrieval.Stop()

    End Sub

#End Region

#Region "API Functions"

    ''' <summary>
    ''' Shared entry point for the actions above. hAPI_NEOPresetsDataRetrieval hides the wait dialog
    ''' at the end of each call.
    ''' </summary>
    Friend Sub hGui_PresetsStartPresetListRefresh(ByVal waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOPresetsDataRetrieval.Start()
    End Sub

    ''' <summary>
    ''' Rebuilds the main and backup preset list views from each controller's configuration when
    ''' that data is current and the view has asked for a refresh.
    ''' </summary>
    Friend Sub hAPI_NEOPresetsDataRetrieval()
        ' Any runtime error jumps to errorHandler, which still hides the wait dialog and clears
        ' the guard.
        On Error GoTo errorHandler

        ' A Static local keeps its value between calls. While one call is in progress, a later
        ' call returns at once instead of rebuilding the lists at the same time.
        Static on_processing_call As Boolean = False

        If on_processing_call Then
            Exit Sub
        End If

        on_processing_call = True

        Dim dicErr As Collection = fcCheckNeoMasterAvailable()
        If dicErr("state") <> API_RESULT.OK Then
            ' The guard is cleared before this early exit; otherwise every later call would stop
            ' at the check above.
            clsNEOcGUI.pHideWaitDialog()
            on_processing_call = False
            Exit Sub
        End If

        Dim neoMaster As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        If Not neoMaster Is Nothing Then
            With neoMaster
                ' Preset list:
                If .DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ALL) Then
                    ' fbNeedDataRefresh pairs with pDataRefreshed below, so the list is rebuilt
                    ' once per pNeedDataRefresh and not on every call.
                    If clsNEOcGUI.frmMain.viewProps.viewPresetList.fbNeedDataRefresh() Then

                        ' Pido preset list:
                        clsNEOcGUI.frmMain.viewProps.viewPresetList.pClearPresets()

                        ' Default
                        clsNEOcGUI.frmMain.viewProps.viewPresetList.pAddPresetListEntry(0, My.Resources.StringResources.PresetDeFabrica, String.Empty, String.Empty)
                        If Not .DLLReference.NeoConfig.presets Is Nothing Then
                            For Each p In .DLLReference.NeoConfig.presets
                                ' Entries with id 0 or below are skipped, so the controller's data
                                ' cannot add a second entry for the factory slot.
                                If p.id > 0 Then
                                    ' The date is formatted with the current culture as the app's
                                    ' DateFormat followed by a 24-hour "HH:mm" time.
                                    clsNEOcGUI.frmMain.viewProps.viewPresetList.pAddPresetListEntry(p.id, p.name, p.desc, p.dt.ToString(DateFormat & " HH:mm", clsNEOcGUI.currentCulture))
                                End If
                            Next
                        End If

                        clsNEOcGUI.frmMain.viewProps.viewPresetList.pDataRefreshed()

                    End If
                Else
                    clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
                End If

            End With
        End If

        ' The backup controller goes through the same steps into the backup view. If no backup
        ' controller is installed, this block is skipped.
        Dim neoSlave As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        If Not neoSlave Is Nothing Then
            With neoSlave
                ' Preset list:
                If .DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ALL) Then
                    If clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.fbNeedDataRefresh() Then

                        ' Pido preset list:
                        clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pClearPresets()

                        ' Default
                        clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pAddPresetListEntry(0, My.Resources.StringResources.PresetDeFabrica, String.Empty, String.Empty)
                        If Not .DLLReference.NeoConfig.presets Is Nothing Then
                            For Each p In .DLLReference.NeoConfig.presets
                                If p.id > 0 Then
                                    clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pAddPresetListEntry(p.id, p.name, p.desc, p.dt.ToString(DateFormat & " HH:mm", clsNEOcGUI.currentCulture))
                                End If
                            Next
                        End If

                        clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pDataRefreshed()

                    End If
                Else
                    clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
                End If

            End With
        End If

        ' The wait dialog is hidden on every completed call, even when neither list was rebuilt.
        clsNEOcGUI.pHideWaitDialog()

        on_processing_call = False
        Exit Sub

' Mirrors the normal exit so an error cannot leave the wait dialog open or the guard set.
errorHandler:

        clsNEOcGUI.pHideWaitDialog()

        on_processing_call = False

    End Sub

#End Region

End Module

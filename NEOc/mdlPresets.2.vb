''' <summary>
''' Handles the user-interface side of presets on a NEO system controller: loading, deleting,
''' saving, replacing and exporting presets, then rebuilding the preset lists shown for the main and
''' backup controllers. Each write action runs the same gate in order: fcCheckNeoMasterAvailable
''' must return an OK state, the system must not be in offline mode, and
''' General.Sistema.getEquipmentNEO must find a controller for the target. Only then is the device
''' call made through DLLReference. A successful write shows a wait dialog and starts
''' tmrNEOPresetsDataRetrieval, and hAPI_NEOPresetsDataRetrieval hides that wait dialog when it
''' finishes. The export path uses the transferStatus, transferResult and transferDirection
''' variables and tmrCheckFileTransfer together with the transfer handlers added through
''' mdlFileTransfers.
''' </summary>
Module mdlPresets

#Region "[INTERFAZ GRAFICA DE USUARIO]"

  ''' <summary>
  ''' Loads preset id on the controller chosen by target, which defaults to the linked one. The user
  ''' is asked to confirm only after the availability and offline checks pass, so no question
  ''' appears for an action that cannot run. Any answer other than Yes ends the sub with no device
  ''' call.
  ''' </summary>
  Friend Sub hGui_PresetsLoadPreset(ByVal id As SByte,
                                            Optional ByVal target As sys.SYSCTRL_TARGET = sys.SYSCTRL_TARGET.SYSCTRL_LINKED)

    'INTENTA UNA ESCRITURA SOBRE EL CONTROLADOR DEL SISTEMA
    '------------------------------------------------------
    Dim res As Collection = fcCheckNeoMasterAvailable()

    ' Any state other than OK ends the sub silently; this method shows no dialog of its own for
    ' that case.
    If res("state") <> mdlMain.API_RESULT.OK Then Exit Sub

    'COMPRUEBA SI EL SISTEMA NO ESTA EN MODO OFFLINE
    '-----------------------------------------------
    If General.Sistema.WorkMode = sys.WorkingMode.WRK_OFFLINE Then
      Call pShowErrorActionNotValidInOfflineMode()

      Exit Sub
    End If

    'ASKS FOR USER CONFIRMATION BEFORE LOADING PRESET
    '------------------------------------------------
    If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoCargaPreset,
                                     CStr(mdlOEM.STR_APP_NAME),
                                     clsFrmDialog.Image.Warning,
                                     "ShowLoadPresetWarning") <> DialogResult.Yes Then Exit Sub

    'OBTAIN CONNECTED NEO
    '--------------------
    Dim neoEquip As NEO = General.Sistema.getEquipmentNEO(target)

    ' A missing controller for the target is reported with a dialog, and the sub stops before any
    ' write.
    If neoEquip Is Nothing Then
      Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado,
                                      mdlOEM.STR_APP_NAME,
                                      clsFrmDialog.Image.Warning)

      Exit Sub
    End If

    'WRITE TO NEO
    '------------
    res = neoEquip.DLLReference.foSetLoadPreset(id)

    ' On OK the list refresh starts with the loading text. Unlike the delete, save and replace
    ' methods, this method marks no view for refresh.
    If res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
      Call mdlPresets.hGui_PresetsStartPresetListRefresh(My.Resources.StringResources.CargandoPreset)
    Else
      ' Any non-OK device result is handed whole to the shared error dialog, including one
      ' returned after the user confirmed.
      Call mdlMain.pShowErrorDialog(res)
    End If
  End Sub

  ''' <summary>
  ''' Deletes preset id through foSetPresetRemove. It keeps the same check order as
  ''' hGui_PresetsLoadPreset: availability, offline mode, user confirmation, then controller lookup.
  ''' </summary>
  Friend Sub hGui_PresetsDeletePreset(ByVal id As SByte,
                                              Optional ByVal target As sys.SYSCTRL_TARGET = sys.SYSCTRL_TARGET.SYSCTRL_LINKED)

    'INTENTA UNA ESCRITURA SOBRE EL CONTROLADOR DEL SISTEMA
    '------------------------------------------------------
    Dim res As Collection = fcCheckNeoMasterAvailable()

    If res("state") <> mdlMain.API_RESULT.OK Then Exit Sub

    'CHEQUEAMOS SI EL SISTEMA NO ESTA EN MODO OFFLINE
    '------------------------------------------------
    If General.Sistema.WorkMode = sys.WorkingMode.WRK_OFFLINE Then
      Call pShowErrorActionNotValidInOfflineMode()

      Exit Sub
    End If

    'ASKS FOR USER CONFIRMATION BEFORE DELETING PRESET
    '-------------------------------------------------
    If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoBorraPreset,
                                     CStr(mdlOEM.STR_APP_NAME),
                                     clsFrmDialog.Image.Warning,
                                     "ShowDeletePresetWarning") <> DialogResult.Yes Then Exit Sub

    'OBTAIN CONNECTED NEO
    '--------------------
    Dim neoEquip As NEO = General.Sistema.getEquipmentNEO(target)

    If neoEquip Is Nothing Then
      Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado,
                                      mdlOEM.STR_APP_NAME,
                                      clsFrmDialog.Image.Warning)

      Exit Sub
    End If

    'WRITE TO NEO
    '------------
    res = neoEquip.DLLReference.foSetPresetRemove(id)

    If res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
      Call mdlPresets.hGui_PresetsStartPresetListRefresh(My.Resources.StringResources.BorrandoPreset)
    Else
      Call mdlMain.pShowErrorDialog(res)
    End If

    ' The view is marked for refresh whether the removal succeeded or not. The linked target maps
    ' to the main preset list, and any other target maps to the backup list.
    If target = sys.SYSCTRL_TARGET.SYSCTRL_LINKED Then
      Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
    Else
      Call clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
    End If
  End Sub

  ''' <summary>
  ''' Saves the controller's current state as a new preset with the given name and description; this
  ''' path shows no confirmation dialog.
  ''' </summary>
  Friend Sub hGui_PresetsSaveCurrentPreset(ByVal name As String,
                                        ByVal desc As String,
                                        Optional ByVal target As sys.SYSCTRL_TARGET = sys.SYSCTRL_TARGET.SYSCTRL_LINKED)

    'INTENTA UNA ESCRITURA SOBRE EL CONTROLADOR DEL SISTEMA
    '------------------------------------------------------
    Dim res As Collection = fcCheckNeoMasterAvailable()

    If res("state") <> mdlMain.API_RESULT.OK Then Exit Sub

    'COMPRUEBA SI EL SISTEMA NO ESTA EN MODO OFFLINE
    '-----------------------------------------------
    If General.Sistema.WorkMode = sys.WorkingMode.WRK_OFFLINE Then
      Call pShowErrorActionNotValidInOfflineMode()

      Exit Sub
    End If

    'OBTAIN CONNECTED NEO
    '--------------------
    Dim neoEquip As NEO = General.Sistema.getEquipmentNEO(target)

    If neoEquip Is Nothing Then
      Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado,
                                      mdlOEM.STR_APP_NAME,
                                      clsFrmDialog.Image.Warning)

      Exit Sub
    End If

    'AJUSTA EL TEXTO PARA SU USO POR PARTE AL CONTROLADOR DEL SISTEMA
    '----------------------------------------------------------------
    name = mdlMain.fsValidateStringForNEO(name)
    ' Both strings pass through fsValidateStringForNEO only after the controller lookup, so the
    ' adjusted values are what reach the device.
    desc = mdlMain.fsValidateStringForNEO(desc)

    'WRITE TO NEO
    '------------
    res = neoEquip.DLLReference.foSetSavePreset(name,
                                                desc,
                                                -1)

    ' foSetSavePreset receives -1 in the id slot, where hGui_PresetsReplacePreset passes an
    ' existing preset id. That value is the only difference between the two save paths.
    If res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
      Call mdlPresets.hGui_PresetsStartPresetListRefresh(My.Resources.StringResources.GuardandoPreset)
    Else
      Call mdlMain.pShowErrorDialog(res)
    End If

    'DATA RE-LOAD
    '------------
    If target = sys.SYSCTRL_TARGET.SYSCTRL_LINKED Then
      ' The linked target refreshes the main list and other targets refresh the backup list, on
      ' both success and failure of the save.
      Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
    Else
      Call clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
    End If
  End Sub

  ''' <summary>
  ''' Overwrites preset id with the current state under a new name and description. It uses the same
  ''' gate and text adjustment as hGui_PresetsSaveCurrentPreset, but forwards id to foSetSavePreset
  ''' instead of -1.
  ''' </summary>
  Friend Sub hGui_PresetsReplacePreset(ByVal id As SByte,
                                        ByVal name As String,
                                        ByVal desc As String,
                                        Optional ByVal target As sys.SYSCTRL_TARGET = sys.SYSCTRL_TARGET.SYSCTRL_LINKED)

    'INTENTA UNA ESCRITURA SOBRE EL CONTROLADOR DEL SISTEMA
    '------------------------------------------------------
    Dim res As Collection = fcCheckNeoMasterAvailable()

    If res("state") <> mdlMain.API_RESULT.OK Then Exit Sub

    'COMPRUEBA SI EL SISTEMA NO ESTA EN MODO OFFLINE
    '-----------------------------------------------
    If General.Sistema.WorkMode = sys.WorkingMode.WRK_OFFLINE Then
      Call pShowErrorActionNotValidInOfflineMode()

      Exit Sub
    End If

    'OBTAIN CONNECTED NEO
    '--------------------
    Dim neoEquip As NEO = General.Sistema.getEquipmentNEO(target)

    If neoEquip Is Nothing Then
      Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado,
                                      mdlOEM.STR_APP_NAME,
                                      clsFrmDialog.Image.Warning)

      Exit Sub
    End If

    'AJUSTA EL TEXTO PARA SU USO POR PARTE AL CONTROLADOR DEL SISTEMA
    '----------------------------------------------------------------
    name = mdlMain.fsValidateStringForNEO(name)
    desc = mdlMain.fsValidateStringForNEO(desc)

    'WRITE TO NEO
    '------------
    res = neoEquip.DLLReference.foSetSavePreset(name,
                                                desc,
                                                id)

    If res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
      Call mdlPresets.hGui_PresetsStartPresetListRefresh(My.Resources.StringResources.GuardandoPreset)
    Else
      Call mdlMain.pShowErrorDialog(res)
    End If

    'DATA RE-LOAD
    '------------
    If target = sys.SYSCTRL_TARGET.SYSCTRL_LINKED Then
      Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
    Else
      Call clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
    End If
  End Sub

  ''' <summary>
  ''' Exports preset id to a file the user chooses. Unlike the write actions, it starts with a null
  ''' check on General.Sistema and a Linked check on the controller. It takes the preset data from
  ''' the cached NeoConfig.presets rather than asking the device, then runs a file transfer watched
  ''' through a cancel dialog.
  ''' </summary>
  Friend Sub hGui_PresetsExportPresetToFile(ByVal id As SByte,
                                                    Optional ByVal target As sys.SYSCTRL_TARGET = sys.SYSCTRL_TARGET.SYSCTRL_LINKED)

    'CHEQUEAMOS SI EL NEO CONECTADO EXISTE
    '-------------------------------------
    If General.Sistema Is Nothing Then
      Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.NoHaySistema,
                                      CStr(mdlOEM.STR_APP_NAME),
                                      clsFrmDialog.Image.Warning)

      Exit Sub
    End If

    'OBTAIN CONNECTED NEO
    '--------------------
    Dim neoEquip As NEO = General.Sistema.getEquipmentNEO(target)

    If neoEquip Is Nothing Then
      Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado,
                                      mdlOEM.STR_APP_NAME,
                                      clsFrmDialog.Image.Warning)

      Exit Sub
    Else
      ' A controller that exists but is not linked cannot be exported from; this is checked before
      ' the offline-mode test.
      If neoEquip.Linked = False Then
        Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ControladorDelSistemaNoVinculado,
                                        CStr(mdlOEM.STR_APP_NAME),
                                        clsFrmDialog.Image.Warning)

        Exit Sub
      End If
    End If

    If General.Sistema.WorkMode = sys.WorkingMode.WRK_OFFLINE Then
      Call pShowErrorActionNotValidInOfflineMode()

      Exit Sub
    End If

    'query NEO to obtain preset info
    '-------------------------------
    Dim res As New Collection
    ' presetInfo starts as a default structure and is replaced by the first cached preset whose id
    ' matches.
    Dim presetInfo As New MELDAREL.Device.NEO240EN.sT_PRESET
    ' An absent or empty preset array means the id cannot be found. The error is shown and the
    ' main list is marked for refresh so its data can be fetched again.
    If neoEquip.DLLReference.NeoConfig.presets IsNot Nothing AndAlso neoEquip.DLLReference.NeoConfig.presets.Length > 0 Then
      ' FirstOrDefault returns a default sT_PRESET when nothing matches, and the next check
      ' catches it. Example: with cached ids 1 and 2 and id = 5, the default structure comes back.
      presetInfo = neoEquip.DLLReference.NeoConfig.presets.FirstOrDefault(Function(p) p.id = id)
    Else
        Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorElementoNoExiste,
                                       mdlOEM.STR_APP_NAME,
                                       clsFrmDialog.Image.Warning)
      Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
      Exit Sub
    End If

    'If preset name is missing, then preset doesn't exists in NEO
    If presetInfo.name Is Nothing OrElse presetInfo.id = Nothing Then
      ' A default structure has a null name and an id of 0, so either test catches an unmatched
      ' id. Id 0, the value the preset lists use for the factory entry, is also rejected here.
      Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorElementoNoExiste,
                                     mdlOEM.STR_APP_NAME,
                                     clsFrmDialog.Image.Warning)
      Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
      Exit Sub
    End If

    'CONFIGURE FILE DIALOG
    '---------------------
    clsNEOcGUI.dlgSaveFile.Filter = My.Resources.StringResources.ArchivosDePreset + "|*." + mdlProjectManagement.EXTENSION_FILE_PRESET + "|" + My.Resources.StringResources.TodosLosArchivos + "|*.*"
    clsNEOcGUI.dlgSaveFile.InitialDirectory = mdlProjectManagement.DEFAULT_APP_FILES_FULLPATH

    ' A preset with an empty name gets a file name of DEFAULT_PRESET_FILE_PREFIX followed by the
    ' id padded to three digits, so id 7 gives the prefix plus 007. A named preset uses its own
    ' name.
    If presetInfo.name = "" Then
      clsNEOcGUI.dlgSaveFile.FileName = mdlProjectManagement.DEFAULT_PRESET_FILE_PREFIX & id.ToString("000")
    Else
      clsNEOcGUI.dlgSaveFile.FileName = presetInfo.name
    End If

    'SHOW FILE DIALOG
    '----------------
    If clsNEOcGUI.dlgSaveFile.ShowDialog(clsNEOcGUI.frmMain) = Windows.Forms.DialogResult.OK Then
      ' This device call begins the transfer into the chosen file. Its state decides whether the
      ' transfer monitoring below runs at all, and a failed state falls through to the final error
      ' dialog.
      res = neoEquip.DLLReference.foUdpFileReadPresetFromETXSD(id,
                                                               clsNEOcGUI.dlgSaveFile.FileName)

      ' On OK, handlers are attached to the controller's DLL reference and the transfer state is
      ' reset to Running, no result and the Down direction. tmrCheckFileTransfer is then started
      ' before the blocking cancel dialog. The timer and handlers are removed again after the
      ' dialog, whatever its outcome, so they do not pile up across exports.
      If res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then

        'ADD INTERNAL HANDLERS TO MANAGE SENDING OPERATION
        '-------------------------------------------------
        Call mdlFileTransfers.pAddTransferHandlers(neoEquip.DLLReference)

        'INITIALIZE TRANSFER VARIABLES
        '-----------------------------
        transferStatus = TransferStatusType.Running
        transferResult = TransferResultType.None
        transferDirection = TransferDirectionType.Down

        'START FILE TRASFER TIMER
        '------------------------
        tmrCheckFileTransfer.Start()

        'SHOW WAIT DIALOG
        '----------------------
        If clsNEOcGUI.foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido & ":",
                                         My.Resources.StringResources.DescargandoArchivo &
                                         " - " & My.Resources.StringResources.Backup &
                                         " ► " & neoEquip.IP, clsFrmDialog.Image.Wait) = DialogResult.Cancel Then
          'CHEQUEAMOS SI EL DIALOGO TERMINO PORQUE FUE CANCELADO POR EL USUARIO
          '--------------------------------------------------------------------
          If transferStatus = TransferStatusType.Running Then
            ' A Cancel result while transferStatus is still Running is taken as the user
            ' cancelling. Every audio file transfer on the controller is aborted and the status
            ' goes back to Idle, with no result dialog.
            Call neoEquip.DLLReference.foAbortAllAudioFileTx()
            transferStatus = TransferStatusType.Idle
          Else
            'COMPROBAMOS EL RESULTADO DE LA TRANSFERENCIA RECIBIDO DEL CONTROLADOR
            '--------------------------------------------------------------------
            Select Case transferResult
              ' Otherwise the transfer ended by itself and transferResult picks the message. None,
              ' or any value not listed, shows nothing.
              Case TransferResultType.Ok
                Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoCorrecta,
                                                mdlOEM.STR_APP_NAME,
                                                clsFrmDialog.Image.Information)

              Case TransferResultType.Err
                Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoFallida,
                                                mdlOEM.STR_APP_NAME,
                                                clsFrmDialog.Image.Warning)

              Case TransferResultType.Deny
                Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoDenegada,
                                                mdlOEM.STR_APP_NAME,
                                                clsFrmDialog.Image.Warning)

              Case TransferResultType.Abort
                Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoAbortada,
                                                mdlOEM.STR_APP_NAME,
                                                clsFrmDialog.Image.Warning)
            End Select

            ' Cleared once reported, leaving the result at None after the export.
            transferResult = TransferResultType.None
          End If
        End If

        'STOP FILE TRASFER TIMER
        '-----------------------
        tmrCheckFileTransfer.Stop()

        'REMOVE INTERNAL HANDLERS
        '------------------------
        Call mdlFileTransfers.pRemoveTransferHandlers(neoEquip.DLLReference)
      End If
    Else
      ' When the user cancels the save dialog, res is still the empty Collection created above. It
      ' is refilled with only an OK state so the final pShowErrorDialog call receives a state.
      res.Clear()
      res.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.OK, "state", , )
    End If

    ' Every path that reaches here marks the main list for refresh and hands res to
    ' pShowErrorDialog: success, device failure or a cancelled save dialog.
    clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
    pShowErrorDialog(res)
  End Sub

  ''' <summary>
  ''' Shows the updating wait dialog only when the master controller is available, but starts
  ''' tmrNEOPresetsDataRetrieval in either case.
  ''' </summary>
  Friend Sub hGui_PresetsRequestPresetList()

    If fcCheckNeoMasterAvailable()("state") = mdlMain.API_RESULT.OK Then
      Call clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoListaPresets,
                                       CStr(mdlOEM.STR_APP_NAME))
    End If

    tmrNEOPresetsDataRetrieval.Start()
  End Sub

  ''' <summary>
  ''' Stops the retrieval timer only; any wait dialog stays as it is.
  ''' </summary>
  Friend Sub hGui_PresetsStopPresetListRefresh()

    tmrNEOPresetsDataRetrieval.Stop()
  End Sub

  ''' <summary>
  ''' Shows waitTxt in a wait dialog and starts tmrNEOPresetsDataRetrieval. The write actions call
  ''' this after a successful device result, and hAPI_NEOPresetsDataRetrieval hides the dialog
  ''' again.
  ''' </summary>
  Friend Sub hGui_PresetsStartPresetListRefresh(ByVal waitTxt As String)

    Call clsNEOcGUI.pShowWaitDialog(waitTxt,
                                     CStr(mdlOEM.STR_APP_NAME))

    tmrNEOPresetsDataRetrieval.Start()
  End Sub

#End Region

  ''' <summary>
  ''' Rebuilds the main and backup preset lists from each controller's cached NeoConfig.presets when
  ''' the cached preset data is current; otherwise it marks the list for a later refresh. Every run
  ''' that passes the guard ends by hiding the wait dialog and clearing the guard, on the normal
  ''' path and in the error handler.
  ''' </summary>
  Friend Sub hAPI_NEOPresetsDataRetrieval()

    On Error GoTo errHandler

    ' A static flag kept across calls. A call arriving while another is still running returns at
    ' once, without hiding the wait dialog.
    Static inProgress As Boolean = False

    If inProgress = True Then Exit Sub

    inProgress = True

    ' When the master controller is not available, neither list is touched, but the wait dialog is
    ' still hidden below.
    If fcCheckNeoMasterAvailable()("state") = mdlMain.API_RESULT.OK Then

      'ACQUIRE SYSTEM CONTROLLER
      '-------------------------
      Dim neoEquip As NEO = General.Sistema.getEquipmentNEO(sys.SYSCTRL_SELECTION.SYSCTRL_MAIN)

      If Not neoEquip Is Nothing Then

        With neoEquip
          'READ NEO DATA
          '-------------

          'COMPROBAMOS SI TENEMOS LA ULTIMA ACTUALIZACION DE DATOS
          '-------------------------------------------------------
          Dim didRefresh As Boolean = .DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.NEODATAVER_PRESETS)

          ' OnDate for NEODATAVER_PRESETS decides whether the cached presets can be shown. When it
          ' is false the list is only marked as needing data, so a later run repeats the check.
          If didRefresh Then
            'ACTUALIZAMOS LA VENTANA SEGUN LOS DATOS MOSTRADOS
            '-------------------------------------------------
            If clsNEOcGUI.frmMain.viewProps.viewPresetList.fbNeedDataRefresh() Then

              ' The list is rebuilt only when its own fbNeedDataRefresh is true, so current data
              ' is not redrawn on every run.
              Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pClearPresets()

              ' Row 0 is always added first, with the factory preset label and an empty
              ' description and date, independent of the device data.
              Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pAddPresetListEntry(CInt(0),
                                                                                   My.Resources.StringResources.PresetDeFabrica,
                                                                                   String.Empty,
                                                                                   String.Empty)
              If .DLLReference.NeoConfig.presets IsNot Nothing Then
                For Each pr As MELDAREL.Device.NEO240EN.sT_PRESET In .DLLReference.NeoConfig.presets
                  ' Entries with id 0 or below are skipped, so no device entry duplicates the
                  ' factory row. Example: cached ids 0, 3 and 4 give rows 0 (factory label), 3 and
                  ' 4.
                  If pr.id > 0 Then
                    ' The date column uses DateFormat followed by hour and minute in 24-hour form,
                    ' formatted with the GUI's current culture.
                    Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pAddPresetListEntry(pr.id,
                                                                                           pr.name,
                                                                                           pr.desc,
                                                                                           pr.dt.ToString(DateFormat & " HH:mm", clsNEOcGUI.currentCulture))
                  End If
                Next
              End If
              ' Called only after a full rebuild, to tell the view its data now matches the cache.
              Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pDataRefreshed()
            End If
          Else
            'REQUEST NEO FOR DATA
            '--------------------
            Call clsNEOcGUI.frmMain.viewProps.viewPresetList.pNeedDataRefresh()
          End If
        End With
      End If

      'Backup Controller
      neoEquip = General.Sistema.getEquipmentNEO(sys.SYSCTRL_SELECTION.SYSCTRL_BACKUP)

      ' The backup controller goes through the same steps against viewPresetBackupList; a missing
      ' backup controller leaves that list untouched.
      If Not neoEquip Is Nothing Then

        With neoEquip
          'READ NEO DATA
          '-------------

          'COMPROBAMOS SI TENEMOS LA ULTIMA ACTUALIZACION DE DATOS
          '-------------------------------------------------------
          Dim didRefresh As Boolean = .DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.NEODATAVER_PRESETS)

          If didRefresh Then
            'ACTUALIZAMOS LA VENTANA SEGUN LOS DATOS MOSTRADOS
            '-------------------------------------------------
            If clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.fbNeedDataRefresh() Then

              Call clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pClearPresets()

              Call clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pAddPresetListEntry(CInt(0),
                                                                                   My.Resources.StringResources.PresetDeFabrica,
                                                                                   String.Empty,
                                                                                   String.Empty)
              If .DLLReference.NeoConfig.presets IsNot Nothing Then
                For Each pr As MELDAREL.Device.NEO240EN.sT_PRESET In .DLLReference.NeoConfig.presets
                  If pr.id > 0 Then
                    Call clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pAddPresetListEntry(pr.id,
                                                                                           pr.name,
                                                                                           pr.desc,
                                                                                           pr.dt.ToString(DateFormat & " HH:mm", clsNEOcGUI.currentCulture))
                  End If
                Next
              End If
              Call clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pDataRefreshed()
            End If
          Else
            'REQUEST NEO FOR DATA
            '--------------------
            Call clsNEOcGUI.frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
          End If
        End With
      End If
    End If

    ' Runs on every normal exit past the guard, closing the wait dialog that
    ' hGui_PresetsStartPresetListRefresh or hGui_PresetsRequestPresetList may have opened.
    Call clsNEOcGUI.pHideWaitDialog()

    inProgress = False


    Exit Sub
' Any runtime error in the body lands here. Without resetting inProgress, every later call would
' return at the guard and the lists would never refresh again.
errHandler:
    Call clsNEOcGUI.pHideWaitDialog()

    inProgress = False
  End Sub

End Module

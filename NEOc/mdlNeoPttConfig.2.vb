' Shows and edits five yes/no PTT settings of a NEO device. hAPI_NeoPttConfigDataRetrieval, run by
' tmrNEOPttConfigDataRetrieval, lists the settings as rows "0001" to "0005" from the device's
' cached configuration. hGui_NeoPttConfigEditValue takes a row id and a yes/no value back, writes
' the value to the active NEO and flags the view for reload. Retrieval shares mutProcessingOther
' and neoUpdateOther with the live-source and priority modules.
Imports MELDAREL.Device.NEO240EN
Imports LOG

Module mdlNeoPttConfig

#Region "GUI"
    ''' <summary>
    ''' Row ids parse by value, so "0003" selects 3, the PTT supervision setting. CType throws on
    ''' ids that are non-numeric or above 255. Any id outside 1 to 5 sends nothing, and the dialog
    ''' then gets the OK result of the availability check. The write targets the active NEO from
    ''' getEquipmentNEO, not the device selected in the view.
    ''' </summary>
    Friend Sub hGui_NeoPttConfigEditValue(id As String, value As String)

        Dim oRes As Collection = fcCheckNeoMasterAvailable()
        If oRes("state") <> API_RESULT.OK Then
            pShowErrorDialog(oRes)
            Exit Sub
        End If

        Dim neoDev As NEO
        Dim nVal As Boolean

        neoDev = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SELECTION_NEOACTIVE)
        nVal = fbYesNo2Bool(value)

        If CType(id, Byte) = 1 Then
            oRes = neoDev.DLLReference.foSetDingDongInPAEnable(nVal, True)
        ElseIf (CType(id, Byte) = 2) Then
            oRes = neoDev.DLLReference.foSetDingDongInVAEnable(nVal, True)
        ElseIf (CType(id, Byte) = 3) Then
            oRes = neoDev.DLLReference.foSetPttMicSupervisionDisable(nVal, True)
        ElseIf (CType(id, Byte) = 4) Then
            ' Ids 4 and 5 differ only in the second argument to foSetAllCallPtt, matching the PA
            ' and VA rows of the list.
            oRes = neoDev.DLLReference.foSetAllCallPtt(nVal, False, False)
        ElseIf (CType(id, Byte) = 5) Then
            oRes = neoDev.DLLReference.foSetAllCallPtt(nVal, True, False)
        End If
        pShowErrorDialog(oRes)

        REM UDPATE MMI
        If (clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.fbIsVisible) Then
            ' The wait dialog shown here is hidden by a later retrieval tick, either when it
            ' rebuilds the list or when it reaches an exit label.
            clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguracionPTT, STR_APP_NAME)
            clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.pNeedDataRefresh()
        End If

    End Sub

    Friend Sub hGui_NeoPttConfigStartRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOPttConfigDataRetrieval.Start()
    End Sub

    Friend Sub hGui_NeoPttConfigStopRefresh()
        tmrNEOPttConfigDataRetrieval.Stop()
    End Sub
#End Region

#Region "API"
    ''' <summary>
    ''' Uses the same lock and exit handling as the other retrieval routines: it waits at most 100
    ''' ms for mutProcessingOther, and every later exit hides the wait dialog and releases the
    ''' mutex. Unlike the live-source and priority versions, it makes no edit-mode check and does
    ''' not call foGetNeoData. The rows come from NeoConfig as the device reference currently holds
    ''' it.
    ''' </summary>
    Friend Sub hAPI_NeoPttConfigDataRetrieval()
        Dim oLock As Boolean

        On Error GoTo hAPI_NeoPttConfigDataRetrieval_Error

        'TRY TO GAIN LOCK
        '----------------------------------
        oLock = mutProcessingOther.WaitOne(100)
        If (oLock = False) Then
            Exit Sub
        End If
        '----------------------------------

        'CHECK FOR LAUNCHING APP
        '-------------------------------------------------
        If (fcCheckNeoMasterAvailable()("state") <> API_RESULT.OK) Then
            GoTo hAPI_NeoPttConfigDataRetrieval_Exit
        End If

        If (clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig Is Nothing OrElse
            Not clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.fbIsVisible) Then
            GoTo hAPI_NeoPttConfigDataRetrieval_Exit
        End If

        'CHECK IF IN NEED OF DATA REFRESH
        '-------------------------------------------------
        If (neoUpdateOther = True) Then
            ' A pending neoUpdateOther only flags the view and clears itself, and the rows are
            ' rebuilt on a later tick.
            clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.pNeedDataRefresh()
            neoUpdateOther = False
        ElseIf (clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.fbNeedDataRefresh) Then
            Dim dataList As New Collection
            Dim tempValue As String

            'NEO Dev Structure
            '------------------------------------
            'GET SELECTED DEVICE DLL REFERENCE
            '------------------------------------
            Dim iDevice As IEquipment = Nothing
            Dim dllReference As MELDAREL.Device.NEO240EN = Nothing

            Dim selectedDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.fsWhichDevice()

            If (selectedDevice IsNot Nothing AndAlso
                selectedDevice <> String.Empty) Then

                iDevice = General.Sistema.getEquipment(selectedDevice)
                ' Both NEO and NEOExtension are accepted here, while edits always go to the active
                ' NEO.
                If (iDevice.GetType() Is GetType(NEO)) Then
                    dllReference = CType(iDevice, NEO).DLLReference
                ElseIf (iDevice.GetType() Is GetType(NEOExtension)) Then
                    dllReference = CType(iDevice, NEOExtension).DLLReference
                End If
            End If
            Dim ZMexStruct As sNEO240EN_NEO_CONFIG = dllReference.NeoConfig

            ' Each setting becomes a Yes/No text through fsBool2YesNo. Its row id, "0001" to
            ' "0005", is the value hGui_NeoPttConfigEditValue parses back, and dataList gets the
            ' same number without padding.
            tempValue = fsBool2YesNo(ZMexStruct.deviceInfo.Ptt_ding_dong_in_PA)
            clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0001", My.Resources.StringResources.HabilitarDingDongPA, tempValue)
            dataList.Add("1", "1")

            tempValue = fsBool2YesNo(ZMexStruct.deviceInfo.Ptt_ding_dong_in_VA)
            clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0002", My.Resources.StringResources.HabilitarDingDongVA, tempValue)
            dataList.Add("2", "2")


            tempValue = fsBool2YesNo(ZMexStruct.deviceInfo.Ptt_supervision_disabled)
            clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0003", My.Resources.StringResources.DeshabilitarSupervisionPTT, tempValue)
            dataList.Add("3", "3")


            tempValue = fsBool2YesNo(ZMexStruct.deviceInfo.enableAllCallPttPa)
            clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0004", My.Resources.StringResources.PTTEnableAllCallPA, tempValue)
            dataList.Add("4", "4")


            tempValue = fsBool2YesNo(ZMexStruct.deviceInfo.enableAllCallPttVa)
            clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0005", My.Resources.StringResources.PTTEnableAllCallVA, tempValue)
            dataList.Add("5", "5")

            clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.pDataRefreshed(dataList)
            clsNEOcGUI.pHideWaitDialog()
            dataList.Clear()
        End If

hAPI_NeoPttConfigDataRetrieval_Exit:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

        Exit Sub

hAPI_NeoPttConfigDataRetrieval_Error:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub
#End Region

End Module

''' <summary>
''' Drives the PTT settings view, a fixed list of five yes/no options of a NEO controller. The edit
''' routine writes one option by its numeric id to the active controller and, when the view is
''' visible, shows the wait dialog and marks the view stale. Ticks of tmrNEOPttConfigDataRetrieval
''' then run the retrieval routine, which rebuilds the five rows from the device configuration and
''' hides the dialog. Both routines use ids 1 to 5, so a setter must match the row emitted under the
''' same id.
''' </summary>
Friend Module mdlNeoPttConfig
    ''' <summary>
    ''' id is converted with CByte, so "0004" and "4" both select option 4; an id outside 1..5 calls
    ''' nothing, and the availability result is shown.
    ''' </summary>
    Friend Sub hGui_NeoPttConfigEditValue(ByVal id As String, ByVal value As String)
        Dim rback As Collection = fcCheckNeoMasterAvailable()

        If rback("state") = API_RESULT.OK Then
            Dim selDevice As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            ' value uses the same yes/no text that fsBool2YesNo produces when the rows are built.
            Dim boolValue As Boolean = fbYesNo2Bool(value)


            If CByte(id) = 1 Then
                rback = selDevice.DLLReference.foSetDingDongInPAEnable(boolValue, True)
            ElseIf CByte(id) = 2 Then
                rback = selDevice.DLLReference.foSetDingDongInVAEnable(boolValue, True)
            ElseIf CByte(id) = 3 Then
                rback = selDevice.DLLReference.foSetPttMicSupervisionDisable(boolValue, True)
            ElseIf CByte(id) = 4 Then
                ' Ids 4 and 5 both call foSetAllCallPtt and differ only in the second argument:
                ' False for row 4, which shows enableAllCallPttPa, and True for row 5, which shows
                ' enableAllCallPttVa.
                rback = selDevice.DLLReference.foSetAllCallPtt(boolValue, False, False)
            ElseIf CByte(id) = 5 Then
                rback = selDevice.DLLReference.foSetAllCallPtt(boolValue, True, False)
            End If

            Call pShowErrorDialog(rback, "")
            ' The wait dialog shown here is hidden by the next retrieval tick, which also reloads
            ' the changed value.
            If frmMain.viewProps.viewNeoPttConfig.fbIsVisible Then
                Call pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguracionPTT, STR_APP_NAME)
                Call frmMain.viewProps.viewNeoPttConfig.pNeedDataRefresh()
            End If

        Else
            Call pShowErrorDialog(rback, "")
        End If
    End Sub

    Friend Sub hGui_NeoPttConfigStartRefresh(ByVal waitTxt As String)
        Call pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOPttConfigDataRetrieval.Start()
    End Sub
    Friend Sub hGui_NeoPttConfigStopRefresh()
        tmrNEOPttConfigDataRetrieval.Stop()
    End Sub

    Friend Sub hAPI_NeoPttConfigDataRetrieval()
        On Error GoTo ErrorHandler
        ' Skips the tick when mutProcessingOther stays held for 100 ms; every later path releases
        ' it, including ErrorHandler.
        If Not mutProcessingOther.WaitOne(100) Then Exit Sub
        If fcCheckNeoMasterAvailable("state") = API_RESULT.OK AndAlso Not frmMain.viewProps.viewNeoPttConfig Is Nothing _
            AndAlso frmMain.viewProps.viewNeoPttConfig.fbIsVisible Then

            If neoUpdateOther Then
                Call frmMain.viewProps.viewNeoPttConfig.pNeedDataRefresh()
                neoUpdateOther = False
            ElseIf frmMain.viewProps.viewNeoPttConfig.fbNeedDataRefresh() Then

                Dim RecList As New Collection
                Dim strNeoText As String
                ' The device is looked up only in the refresh branch, and this routine has no
                ' edit-mode check.
                Dim selEQkey = frmMain.viewProps.viewNeoPttConfig.fsWhichDevice
                Dim selEQ As IEquipment = Nothing
                Dim selNeoDeviceNeo As MELDAREL.Device.NEO240EN = Nothing

                If selEQkey IsNot Nothing AndAlso selEQkey <> String.Empty Then
                    selEQ = Sistema.getEquipment(selEQkey)
                    If selEQ.GetType = GetType(NEO) Then
                        selNeoDeviceNeo = DirectCast(selEQ, NEO).DLLReference
                    ElseIf selEQ.GetType = GetType(NEOExtension) Then
                        selNeoDeviceNeo = DirectCast(selEQ, NEOExtension).DLLReference
                    End If
                End If

                ' Rows are added in a fixed order with ids "0001".."0005" and keys "1".."5",
                ' matching the ids the edit routine switches on.
                With selNeoDeviceNeo.NeoConfig

                    strNeoText = fsBool2YesNo(.deviceInfo.Ptt_ding_dong_in_PA)
                    frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0001", My.Resources.StringResources.HabilitarDingDongPA, strNeoText)
                    RecList.Add("1", "1")

                    strNeoText = fsBool2YesNo(.deviceInfo.Ptt_ding_dong_in_VA)
                    frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0002", My.Resources.StringResources.HabilitarDingDongVA, strNeoText)
                    RecList.Add("2", "2")

                    strNeoText = fsBool2YesNo(.deviceInfo.Ptt_supervision_disabled)
                    frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0003", My.Resources.StringResources.DeshabilitarSupervisionPTT, strNeoText)
                    RecList.Add("3", "3")

                    strNeoText = fsBool2YesNo(.deviceInfo.enableAllCallPttPa)
                    frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0004", My.Resources.StringResources.PTTEnableAllCallPA, strNeoText)
                    RecList.Add("4", "4")

                    strNeoText = fsBool2YesNo(.deviceInfo.enableAllCallPttVa)
                    frmMain.viewProps.viewNeoPttConfig.pAddNeoPttConfigEntry("0005", My.Resources.StringResources.PTTEnableAllCallVA, strNeoText)
                    RecList.Add("5", "5")

                End With

                Call frmMain.viewProps.viewNeoPttConfig.pDataRefreshed(RecList)
                pHideWaitDialog()

                RecList.Clear()

            End If


        End If
        ' Hidden on every tick, whether or not a rebuild happened.
        Call pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
        Exit Sub

ErrorHandler:
        Call pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

    End Sub

End Module

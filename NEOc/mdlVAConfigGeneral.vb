' Connects the VA general configuration view to the active NEO controller. The change handler
' turns a row id and an on/off action into one of five setter calls on the controller, shows a
' wait dialog and flags the view for refresh. The start and stop routines drive the retrieval
' timer. The retrieval routine rebuilds the five rows from the controller's configuration once its
' data is on date, and then closes the wait dialog.
Imports MELDAREL.Device.NEO240EN
Module mdlVAConfigGeneral

    Friend Sub hGui_VAConfigGeneralChange(id As String, action As String)

        ' Without an available master, the change is dropped: the view is not flagged and no
        ' dialog is shown.
        If fcCheckNeoMasterAvailable("state") <> API_RESULT.OK Then
            Exit Sub
        End If

        Dim neoref As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

        ' Padded ids such as "0003" convert to 3. A non-numeric id throws here, since this routine
        ' has no error handler.
        Dim entryID As Integer = CType(id, Integer)
        Dim convertedAction As Boolean = False

        ' Accepts either the localized enable/disable text or "True"/"False". Any other text
        ' leaves the action False, so False is sent to the setter.
        Select Case action
            Case My.Resources.StringResources.Habilitar, True.ToString
                convertedAction = True
            Case My.Resources.StringResources.Deshabilitar, False.ToString
                convertedAction = False
        End Select

        ' Each id from 1 to 5 selects one setter, and other ids send nothing and show no dialog.
        ' The refresh flag makes the next retrieval pass rebuild the rows and close the dialog.
        Select Case entryID
            Case 1
                neoref.DLLReference.foSetPAMicInVAEnable(convertedAction, False)
                clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, STR_APP_NAME)
                clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
            Case 2
                neoref.DLLReference.foSetPASrcInVAEnable(convertedAction, False)
                clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, STR_APP_NAME)
                clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
            Case 3
                neoref.DLLReference.foSetPASrcInBattEnable(convertedAction, False)
                clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, STR_APP_NAME)
                clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
            Case 4
                neoref.DLLReference.foSetEnablePortXAudioOnEMG(convertedAction, False)
                clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, STR_APP_NAME)
                clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
            Case 5
                neoref.DLLReference.foSetEnablePortXDataOnEMG(convertedAction, False)
                clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, STR_APP_NAME)
                clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
        End Select

    End Sub

    Friend Sub hGui_VAConfigGeneralStartRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrVAConfigGeneralDataRetrieval.Start()
    End Sub

    Friend Sub hGui_VAConfigGeneralStopRefresh()
        tmrVAConfigGeneralDataRetrieval.Stop()
    End Sub

    Friend Sub hAPI_VAConfigGeneralDataRetrieval()

        ' The Static flag keeps its value between calls, so a pass that starts while another is
        ' still running returns at once.
        Static bIsProcessing As Boolean = False

        If bIsProcessing Then
            Exit Sub
        Else
            bIsProcessing = True
        End If

        ' The error handler only clears the busy flag. A failing pass can therefore leave the wait
        ' dialog open until a later pass reaches the normal exit.
        On Error GoTo Err_Handler
        If fcCheckNeoMasterAvailable("state") = API_RESULT.OK Then
            If Not clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral Is Nothing Then
                If clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.fbIsVisible Then
                    Dim neoref As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                    ' Or evaluates both sides. While the controller is linked and its data is not on
                    ' date, the pass only flags a refresh. Rows are rebuilt once the data is on date
                    ' or the controller is not linked.
                    If Not (neoref.DLLReference.OnDate(NEO_DATA_VERSIONS.NEOC) Or General.Sistema.SysStatus.SysCtrlLinked = 0) Then
                        clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
                    Else

                        If clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.fbNeedDataRefresh Then
                            Dim C As New Collection
                            Dim sName As String
                            Dim sValue As String

                            Dim id As Integer = 0

                            ' GetHashCode of an Integer-based enum is its numeric value. The row
                            ' id pads it to four digits, so 3 becomes "0003", while the collection
                            ' key stays "3".
                            id = VA_CONFIG_GENERAL_CMD.MIC_PA.GetHashCode
                            clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(id.ToString("0000"), My.Resources.StringResources.VAConfigGeneralMicrofonosPaDesc, neoref.DLLReference.NeoConfig.deviceInfo.PA_MIC_in_VA_Enable, Nothing)
                            C.Add(id.ToString, id.ToString)

                            id = VA_CONFIG_GENERAL_CMD.SRC_PA.GetHashCode
                            clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(id.ToString("0000"), My.Resources.StringResources.VAConfigGeneralFuentesPaDesc, neoref.DLLReference.NeoConfig.deviceInfo.PA_SRC_in_VA_Enable, Nothing)
                            C.Add(id.ToString, id.ToString)

                            id = VA_CONFIG_GENERAL_CMD.SRC_PA_BATT.GetHashCode
                            clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(id.ToString("0000"), My.Resources.StringResources.VAConfigGeneralFuentesPaBattDesc, neoref.DLLReference.NeoConfig.deviceInfo.PA_SRC_in_Batt_Enable, Nothing)
                            C.Add(id.ToString, id.ToString)

                            id = VA_CONFIG_GENERAL_CMD.PORT_X_AUDIO_EMG.GetHashCode
                            clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(id.ToString("0000"), My.Resources.StringResources.PermitirAudioPuertoXemg, neoref.DLLReference.NeoConfig.deviceInfo.enablePortXAudioOnEMG, Nothing)
                            C.Add(id.ToString, id.ToString)

                            id = VA_CONFIG_GENERAL_CMD.PORT_X_DATA_EMG.GetHashCode
                            clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(id.ToString("0000"), My.Resources.StringResources.PermitirDatosPuertoXemg, neoref.DLLReference.NeoConfig.deviceInfo.enablePortXDataOnEMG, Nothing)
                            C.Add(id.ToString, id.ToString)

                            ' Passes the ids of all five rows just written.
                            clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pDataRefreshed(C)

                            clsNEOcGUI.pHideWaitDialog()

                            C.Clear()


                        End If
                    End If
                End If
            End If
        End If

        ' Runs on every normal exit, including when nothing was rebuilt, so a dialog opened by the
        ' start or change routine closes here.
        clsNEOcGUI.pHideWaitDialog()

        bIsProcessing = False
        Exit Sub
Err_Handler:
        bIsProcessing = False
    End Sub

End Module

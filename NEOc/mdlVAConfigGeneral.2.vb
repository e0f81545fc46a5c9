''' <summary>
''' Lets the user switch five NEO master voice-alarm options and shows their current state. The
''' change routine turns a row id and an enable or disable action into one setter call on the
''' master, shows a wait dialog and marks the view stale. The start and stop routines show the
''' dialog and control the shared mdlMain timer. The retrieval routine rebuilds the five rows from
''' the master's device info and hides the dialog. Rows are sent out as "0001" to "0005" and come
''' back as id, which CInt reads as 1 to 5.
''' </summary>
Module mdlVAConfigGeneral



    Friend Sub hGui_VAConfigGeneralChange(id As String, action As String)

        'VERIFY CONNECTION WITH NEO MASTER
        If (mdlMain.fcCheckNeoMasterAvailable().Item("state") = mdlMain.API_RESULT.OK) Then
            Dim mNEOMsr As NEO = General.Sistema.getEquipmentNEO(CInt(Sys.SYSCTRL_SELECTION.NEOMASTER))
            ' A non-numeric id throws here, and this routine has no error handler.
            Dim eID As Integer = CInt(id)
            Dim eEnable As Boolean = False

            ' Accepts the localized enable or disable words, or the Boolean text "True" or
            ' "False". Any other action leaves eEnable False, so it disables.
            Select Case action
                Case My.Resources.StringResources.Habilitar, True.ToString
                    eEnable = True
                Case My.Resources.StringResources.Deshabilitar, False.ToString
                    eEnable = False
            End Select

            Select Case eID
                ' Id 0 and ids above 5 change nothing and show no dialog.
                Case 0
                    'DO NOTHING
                Case 1  'VACONFIG_PAMicrophonesInVAAudio
                    mNEOMsr.DLLReference.foSetPAMicInVAEnable(eEnable, False)
                    ' The dialog stays up until the retrieval routine reaches its normal exit.
                    clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, mdlOEM.STR_APP_NAME)
                    clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
                Case 2  'VACONFIG_PASourcesInVAAudio
                    mNEOMsr.DLLReference.foSetPASrcInVAEnable(eEnable, False)
                    clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, mdlOEM.STR_APP_NAME)
                    clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
                Case 3  'VACONFIG_PASourcesInVABattAudio
                    mNEOMsr.DLLReference.foSetPASrcInBattEnable(eEnable, False)
                    clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, mdlOEM.STR_APP_NAME)
                    clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
                Case 4  'VACONFIG_EnablePortXAudio
                    mNEOMsr.DLLReference.foSetEnablePortXAudioOnEMG(eEnable, False)
                    clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, mdlOEM.STR_APP_NAME)
                    clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
                Case 5  'VACONFIG_EnablePortXData
                    mNEOMsr.DLLReference.foSetEnablePortXDataOnEMG(eEnable, False)
                    clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA, mdlOEM.STR_APP_NAME)
                    clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
            End Select
        End If

    End Sub


    Friend Sub hGui_VAConfigGeneralStartRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, mdlOEM.STR_APP_NAME)
        mdlMain.tmrVAConfigGeneralDataRetrieval.Start()
    End Sub

    Friend Sub hGui_VAConfigGeneralStopRefresh()
        mdlMain.tmrVAConfigGeneralDataRetrieval.Stop()
    End Sub

    Friend Sub hAPI_VAConfigGeneralDataRetrieval()
        On Error GoTo ExitError
        ' Static, so the value survives between calls and blocks a call that starts while another
        ' is still running. It is separate from mdlMain.neoUpdateOther despite the shared name.
        Static neoUpdateOther As Boolean = False

        If (neoUpdateOther) Then Exit Sub
        neoUpdateOther = True

        'VERIFY CONNECTION WITH NEO MASTER
        If (mdlMain.fcCheckNeoMasterAvailable().Item("state") = mdlMain.API_RESULT.OK) Then
            If (clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.fbIsVisible) Then
                Dim mNEOMsr As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEOMASTER)

                ' Reads as (Not OnDate) And SysCtrlLinked. Stale data with the controller linked
                ' only re-marks the view stale. Current data, or an unlinked controller, builds
                ' the rows: OnDate False and linked False gives Not(False Or True) = False.
                If Not (mNEOMsr.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.VAConfigGeneral) _
                Or Not General.Sistema.SysStatus.SysCtrlLinked) Then
                    clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pNeedDataRefresh()
                Else
                    If clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.fbNeedDataRefresh Then

                        Dim tList As New Collection
                        Dim tStr As String = String.Empty
                        Dim tString As String = String.Empty
                        ' Nothing for a Byte is 0; each row below assigns its own number.
                        Dim tByte As Byte = Nothing

                        tByte = 1   'VACONFIG_PAMicrophonesInVAAudio
                        ' "{0:0000}" gives "0001" for row 1, which is the id the change routine
                        ' later parses back.
                        clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(String.Format("{0:0000}", tByte), My.Resources.StringResources.VAConfigGeneralMicrofonosPaDesc, CBool(mNEOMsr.DLLReference.NeoConfig.deviceInfo.PA_MIC_in_VA_Enable))
                        ' The unpadded "1" is the key. Collection.Add throws on a repeated key, so
                        ' each row number may appear only once.
                        tList.Add(tByte.ToString, tByte.ToString)

                        tByte = 2   'VACONFIG_PASourcesInVAAudio
                        clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(String.Format("{0:0000}", tByte), My.Resources.StringResources.VAConfigGeneralFuentesPaDesc, CBool(mNEOMsr.DLLReference.NeoConfig.deviceInfo.PA_SRC_in_VA_Enable))
                        tList.Add(tByte.ToString, tByte.ToString)

                        tByte = 3   'VACONFIG_PASourcesInVABattAudio
                        clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(String.Format("{0:0000}", tByte), My.Resources.StringResources.VAConfigGeneralFuentesPaBattDesc, CBool(mNEOMsr.DLLReference.NeoConfig.deviceInfo.PA_SRC_in_Batt_Enable))
                        tList.Add(tByte.ToString, tByte.ToString)

                        tByte = 4   'VACONFIG_EnablePortXAudio
                        clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(String.Format("{0:0000}", tByte), My.Resources.StringResources.PermitirAudioPuertoXemg, CBool(mNEOMsr.DLLReference.NeoConfig.deviceInfo.enablePortXAudioOnEMG))
                        tList.Add(tByte.ToString, tByte.ToString)

                        tByte = 5   'VACONFIG_EnablePortXData
                        clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pAddVAConfigGeneralEntry(String.Format("{0:0000}", tByte), My.Resources.StringResources.PermitirDatosPuertoXemg, CBool(mNEOMsr.DLLReference.NeoConfig.deviceInfo.enablePortXDataOnEMG))
                        tList.Add(tByte.ToString, tByte.ToString)

                        clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.pDataRefreshed(tList)
                        clsNEOcGUI.pHideWaitDialog()

                        tList.Clear()
                    End If
                End If
            End If
        End If

        ' Runs on every normal exit, so a dialog opened by the change or start routine closes even
        ' when the master is unavailable or the view is hidden.
        clsNEOcGUI.pHideWaitDialog()
        neoUpdateOther = False
        Exit Sub

' Clearing the guard here keeps one failure from making every later call return at the first
' check.
ExitError:
        neoUpdateOther = False
        Exit Sub
    End Sub

End Module

' Lets the GUI view and change the priority settings of a NEO extension device: the priority input
' gain and, for each output channel, the priority override modes and volume. It follows the same
' timer-driven cycle as the live-source module. hGui_NeoPrioConfigStartRefresh shows a wait dialog
' and starts tmrNEOPrioConfig, each tick runs hAPI_NeoPrioConfigDataRetrieval under
' mutProcessingOther, and the setters flag the view so a later tick reloads it. Output rows are
' keyed by the global channel id, which the setter converts back to an index within the device.
Imports MELDAREL.Device.NEO240EN
Imports LOG

Module mdlNeoPrioConfig

#Region "GUI"
    Friend Sub hGui_NeoPrioConfigStartRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOPrioConfig.Start()
    End Sub

    Friend Sub hGui_NeoPrioConfigStopRefresh()
        tmrNEOPrioConfig.Stop()
    End Sub

    ''' <summary>
    ''' Sends the priority input gain to the device and shows the result. CSByte rounds the decimal
    ''' to the nearest integer with halves going to even, so 2.5 becomes 2 and 3.5 becomes 4, and it
    ''' throws outside -128 to 127. Only equipment of exact type NEOExtension is configured, and the
    ''' view is flagged for reload only in NORMAL_MODE.
    ''' </summary>
    Friend Sub hGui_NeoSetInputPrioGain(devKey As String, prioVol As Decimal)
        'GET SELECTED DEVICE DLL REFERENCE
        '---------------------------------------
        Dim iDevice As IEquipment = Nothing
        Dim dllReference As MELDAREL.Device.NEO240EN = Nothing

        If (devKey IsNot Nothing AndAlso devKey <> String.Empty) Then
            iDevice = General.Sistema.getEquipment(devKey)
            If (iDevice.GetType() Is GetType(NEOExtension)) Then
                dllReference = CType(iDevice, NEOExtension).DLLReference
            End If
        End If
        '---------------------------------------

        ' IF DEVICE REFERENCED, EXECTUTE
        '---------------------------------------
        If (dllReference IsNot Nothing) Then

            pShowErrorDialog(dllReference.foSetPrioInVolume(CSByte(prioVol)))

            'ORDER AN UPDATE FOR NEO STRUCTURE AFTER CONFIGURING NEO DEVICE
            '--------------------------------------------------------------
            If (General.Sistema.WorkMode = Sys.WorkingMode.NORMAL_MODE) Then
                clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.pNeedDataRefresh()
            End If
            '--------------------------------------------------------------

        End If
        '---------------------------------------
    End Sub

    Friend Sub hGui_NeoSetOutChPrioConfig(devkey As String, chOut As String, vol As String, ovMute As Boolean, ovVol As Boolean, offVol As Boolean)
        'GET SELECTED DEVICE DLL REFERENCE
        '---------------------------------------
        Dim iDevice As IEquipment = Nothing
        Dim dllReference As MELDAREL.Device.NEO240EN = Nothing

        If (devkey IsNot Nothing AndAlso devkey <> String.Empty) Then
            iDevice = General.Sistema.getEquipment(devkey)
            If (iDevice.GetType() Is GetType(NEOExtension)) Then
                dllReference = CType(iDevice, NEOExtension).DLLReference
            End If
        End If
        '---------------------------------------

        'CONFIGURE PRIO OUTPUT
        '----------------------------------------
        Dim prioCh As Boolean = False
        Dim prioInd As Byte = 0
        If (dllReference IsNot Nothing) Then

            ' Any one override mode makes the channel a priority channel, so prioCh is False only
            ' when all three modes are cleared.
            prioCh = ovMute Or ovVol Or offVol
            ' Turns the global channel id shown in the list into a 1-based index within this
            ' device. With FirstOutputChannelId 17, channel "19" gives 19 - 17 + 1 = 3. CByte
            ' throws when chOut is not a number from 0 to 255.
            prioInd = CByte(chOut) - CType(iDevice, NEOExtension).FirstOutputChannelId + 1

            ' vol goes through CSByte, so it must round to a whole number from -128 to 127.
            pShowErrorDialog(dllReference.foSetOutputPrioConfig(prioInd, prioCh, ovMute, ovVol, offVol, CSByte(vol)))

            'ORDER AN UPDATE FOR NEO STRUCTURE AFTER CONFIGURING NEO DEVICE
            '--------------------------------------------------------------
            If (General.Sistema.WorkMode = Sys.WorkingMode.NORMAL_MODE) Then
                clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.pNeedDataRefresh()
            End If
            '--------------------------------------------------------------

        End If
        '----------------------------------------

    End Sub
#End Region

#Region "API"
    ''' <summary>
    ''' Timer tick handler for the priority view, with the same lock, guard and exit handling as the
    ''' live-source retrieval. It waits at most 100 ms for mutProcessingOther and returns early when
    ''' the mutex is not acquired. Every later exit hides the wait dialog and releases the mutex.
    ''' </summary>
    Friend Sub hAPI_NeoPrioConfigDataRetrieval()
        Dim oLock As Boolean

        On Error GoTo hAPI_NeoPrioConfigDataRetrieval_Error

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
            GoTo hAPI_NeoPrioConfigDataRetrieval_Exit
        End If

        If (clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig Is Nothing OrElse
            Not clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.fbIsVisible) Then
            GoTo hAPI_NeoPrioConfigDataRetrieval_Exit
        End If


        'GET SELECTED DEVICE DLL REFERENCE
        '---------------------------------------
        Dim iDevice As IEquipment = Nothing
        Dim dllReference As MELDAREL.Device.NEO240EN = Nothing

        Dim selectedDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.fsWhichDevice()
        Dim outputChId As UShort = 0

        If (selectedDevice IsNot Nothing AndAlso
            selectedDevice <> String.Empty) Then

            iDevice = General.Sistema.getEquipment(selectedDevice)
            If (iDevice.GetType() Is GetType(NEOExtension)) Then
                dllReference = CType(iDevice, NEOExtension).DLLReference
            End If
        End If
        '---------------------------------------

        'CHECK IE SOMETHING WAS RETRIEVED CORRECTLY
        '---------------------------------------
        If (dllReference Is Nothing) Then
            REM NEOc DONGLE DEAD
            GoTo hAPI_NeoPrioConfigDataRetrieval_Exit
        End If
        '---------------------------------------

        'CHECK IF CURRENTLY EDITING
        '-------------------------------------------------
        If (clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.fbIsInEditMode) Then
            dllReference.foGetNeoData(NEO_DATA_VERSIONS.NO_VERSION_CHECKOUT)
            GoTo hAPI_NeoPrioConfigDataRetrieval_Exit
        End If


        'CHECK IF IN NEED OF DATA REFRESH
        '-------------------------------------------------
        dllReference.foGetNeoData(NEO_DATA_VERSIONS.NO_VERSION_CHECKOUT)
        ' Data is read before the refresh check. A pending neoUpdateOther therefore only flags the
        ' view here, and the list is rebuilt from a later tick's read.
        If (neoUpdateOther = True) Then
            clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.pNeedDataRefresh()
            neoUpdateOther = False
        ElseIf (clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.fbNeedDataRefresh) Then

            REM GET ACUTAL DATA FROM NEO DEVICE
            Dim dataList As New Collection
            With dllReference.NeoConfig.zm_ex
                'Priority In
                clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.pSetPrioInputGain(.prioInVol)

                'Outputs
                If (.outputs IsNot Nothing) Then
                    ' Rows are counted by OutputCount rather than by the array length, and
                    ' outputs(i) pairs with channel FirstOutputChannelId + i. With a first channel
                    ' of 17, i = 0 gives row "0017" and key "17", which hGui_NeoSetOutChPrioConfig
                    ' maps back to index 1.
                    For i As Integer = 0 To CType(iDevice, NEOExtension).OutputCount - 1
                        outputChId = CType(iDevice, NEOExtension).FirstOutputChannelId + i
                        clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.pAddPrioConfigListEntry(String.Format("{0:0000}", (outputChId)),
                                                                                    .outputs(i).prio_gain.ToString(),
                                                                                    .outputs(i).prio_modeMuteOverride,
                                                                                    .outputs(i).prio_modeVolOverride,
                                                                                    .outputs(i).prio_modeVolOffset)
                        dataList.Add(outputChId.ToString(), outputChId.ToString)
                    Next
                End If
            End With
            clsNEOcGUI.frmMain.viewProps.viewNeoPrioConfig.pDataRefreshed(dataList)
            clsNEOcGUI.pHideWaitDialog()
            dataList.Clear()
        End If

hAPI_NeoPrioConfigDataRetrieval_Exit:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

        Exit Sub

hAPI_NeoPrioConfigDataRetrieval_Error:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub
#End Region


End Module

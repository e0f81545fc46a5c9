' Lets the GUI view and change the live-source settings of a NEO extension device. Refresh is
' timer driven: hGui_NeoLiveSourcesStartRefresh shows a wait dialog and starts tmrNEOLiveSources,
' whose ticks run hAPI_NeoLiveSourcesDataRetrieval, and the retrieval hides that dialog once it
' runs through. hGui_SetLiveSourceConfiguration writes one source to the device and then flags the
' view for reload, so a later tick repopulates the list. Retrieval shares the mutProcessingOther
' mutex and the neoUpdateOther flag with the priority and PTT retrieval routines, so only one of
' them processes at a time.
Imports MELDAREL.Device.NEO240EN
Imports LOG

Module mdlNEOLiveSOurces
#Region "GUI"

    Friend Sub hGui_NeoLiveSourcesStartRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOLiveSources.Start()
    End Sub

    Friend Sub hGui_NeoLiveSourcesStopRefresh()
        tmrNEOLiveSources.Stop()
    End Sub

    ''' <summary>
    ''' Parses the text fields from the view, sends one live-source setting to the device and shows
    ''' the result collection through pShowErrorDialog. Byte.Parse and SByte.Parse throw on
    ''' non-numeric or out-of-range text, so the source id and priority must be 0 to 255 and the
    ''' volume -128 to 127. Nothing is sent when the key is empty or when the equipment is not
    ''' exactly NEOExtension, because GetType Is does not match derived types.
    ''' </summary>
    Friend Sub hGui_SetLiveSourceConfiguration(devKey As String,
                                               idLiveSrc As String,
                                               srcPrio As String,
                                               ovSysVol As Boolean,
                                               vol As String)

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
            ' Nothing here is the enum's zero value, so when ovSysVol is False no mode flag is
            ' set.
            Dim liveSrcFlag As LIVE_SOURCES_MODE_FLAGS = Nothing

            'CHECK IF SYSTEM VOLUME OVERRIDE
            '----------------------------------------
            If ovSysVol Then
                liveSrcFlag = MELDAREL.Device.NEO240EN.LIVE_SOURCES_MODE_FLAGS.MODE_FLAGS_OVERRIDE_SYS_VOL
            End If
            '----------------------------------------

            pShowErrorDialog(dllReference.foSetLiveSourceConfiguration(Byte.Parse(idLiveSrc),
                                                               liveSrcFlag,
                                                               CType(Byte.Parse(srcPrio), LIVE_SOURCES_PRIO_LEVELS),
                                                               SByte.Parse(vol)))

            'ORDER AN UPDATE FOR NEO STRUCTURE AFTER CONFIGURING NEO DEVICE
            '--------------------------------------------------------------
            If (General.Sistema.WorkMode = Sys.WorkingMode.NORMAL_MODE) Then
                ' Outside NORMAL_MODE the view is not asked to reload after the write.
                clsNEOcGUI.frmMain.viewProps.viewNeoLiveSources.pNeedDataRefresh()
            End If
            '--------------------------------------------------------------
        End If
        '---------------------------------------

    End Sub

#End Region

#Region "API"
    ''' <summary>
    ''' Runs on each tick of tmrNEOLiveSources. It waits at most 100 ms for mutProcessingOther and
    ''' returns at once if another routine holds it, which leaves the wait dialog open for a later
    ''' tick. Every later exit goes through the Exit or Error label, and both labels hide the wait
    ''' dialog and release the mutex.
    ''' </summary>
    Friend Sub hAPI_NeoLiveSourcesDataRetrieval()
        Dim oLock As Boolean

        On Error GoTo hAPI_NeoLiveSourcesDataRetrieval_Error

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
            GoTo hAPI_NeoLiveSourcesDataRetrieval_Exit
        End If


        If (clsNEOcGUI.frmMain.viewProps.viewNeoLiveSources Is Nothing OrElse
            Not clsNEOcGUI.frmMain.viewProps.viewNeoLiveSources.fbIsVisible) Then
            GoTo hAPI_NeoLiveSourcesDataRetrieval_Exit
        End If

        'GET SELECTED DEVICE DLL REFERENCE
        '---------------------------------------
        Dim iDevice As IEquipment = Nothing
        Dim dllReference As MELDAREL.Device.NEO240EN = Nothing

        Dim selectedDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoLiveSources.fsWhichDevice()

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
            GoTo hAPI_NeoLiveSourcesDataRetrieval_Exit
        End If
        '---------------------------------------

        'CHECK IF CURRENTLY EDITING
        '-------------------------------------------------
        If (clsNEOcGUI.frmMain.viewProps.viewNeoLiveSources.fbIsInEditMode) Then
            ' While the user edits, device data is still read so NeoConfig stays current, but the
            ' list is left untouched so the edits in progress are not overwritten.
            dllReference.foGetNeoData(NEO_DATA_VERSIONS.NO_VERSION_CHECKOUT)
            GoTo hAPI_NeoLiveSourcesDataRetrieval_Exit
        End If


        'CHECK IF IN NEED OF DATA REFRESH
        '-------------------------------------------------
        dllReference.foGetNeoData(NEO_DATA_VERSIONS.NO_VERSION_CHECKOUT)
        ' A pending neoUpdateOther only flags the view and clears itself. The list is rebuilt on a
        ' later tick, when fbNeedDataRefresh is found set.
        If (neoUpdateOther = True) Then
            clsNEOcGUI.frmMain.viewProps.viewNeoLiveSources.pNeedDataRefresh()
            neoUpdateOther = False
        ElseIf (clsNEOcGUI.frmMain.viewProps.viewNeoLiveSources.fbNeedDataRefresh) Then

            REM GET ACUTAL DATA FROM NEO DEVICE
            Dim dataList As New Collection
            With dllReference.NeoConfig.zm_ex
                'Live Sources
                If (.liveSources IsNot Nothing) Then
                    ' Rows are numbered from 1. Index 0 becomes row id "0001" and key "1" in
                    ' dataList, which pDataRefreshed receives after the loop.
                    For i As Integer = 0 To .liveSources.Length - 1
                        clsNEOcGUI.frmMain.viewProps.viewNeoLiveSources.pAddLivesSourcesListEntry(String.Format("{0:0000}", (i + 1)),
                                                                                       .liveSources(i).prioLevel,
                                                                                       .liveSources(i).overridesSysVol,
                                                                                       .liveSources(i).volume.ToString)
                        dataList.Add((i + 1).ToString, (i + 1).ToString)
                    Next
                End If
            End With
            clsNEOcGUI.frmMain.viewProps.viewNeoLiveSources.pDataRefreshed(dataList)
            clsNEOcGUI.pHideWaitDialog()
            dataList.Clear()
        End If

hAPI_NeoLiveSourcesDataRetrieval_Exit:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

        Exit Sub

hAPI_NeoLiveSourcesDataRetrieval_Error:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub
#End Region

End Module

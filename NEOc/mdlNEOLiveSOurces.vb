' Drives the live-sources view for a NEO or NEOExtension device. The start call shows a wait
' dialog and starts tmrNEOLiveSources, whose ticks run the retrieval routine. That routine reads
' the device's zone-manager live sources into the view, while the set routine writes one source's
' priority, volume and override flag back. Retrieval shares mutProcessingOther and the
' neoUpdateOther flag with the other device views, so a tick either marks the view stale or, on a
' later tick, reloads it. The wait dialog stays up until a retrieval tick ends.
#Region "Live Sources Module"
Friend Module mdlNEOLiveSOurces
    ''' <summary>
    ''' Shows the wait dialog before the timer starts; it is hidden at the end of every retrieval
    ''' tick, so the first tick dismisses it.
    ''' </summary>
    Friend Sub hGui_NeoLiveSourcesStartRefresh(ByVal waitTxt As String)
        Call pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOLiveSources.Start()
    End Sub
    Friend Sub hGui_NeoLiveSourcesStopRefresh()
        tmrNEOLiveSources.Stop()
    End Sub
    ''' <summary>
    ''' Writes one live source's settings to the device found under devKey. An empty or Nothing key,
    ''' or a key of any type other than NEO or NEOExtension, leaves the device Nothing, and nothing
    ''' is sent.
    ''' </summary>
    Friend Sub hGui_SetLiveSourceConfiguration(ByVal devKey As String, ByVal idLiveSrc As String, ByVal srcPrio As String, ByVal ovSysVol As Boolean, ByVal vol As String)
        Dim selEQ As IEquipment = Nothing
        Dim selNeoDeviceNeo As MELDAREL.Device.NEO240EN = Nothing
        Dim src As MELDAREL.Device.NEO240EN.LIVE_SOURCES_MODE_FLAGS = Nothing

        If devKey IsNot Nothing AndAlso devKey <> String.Empty Then
            selEQ = Sistema.getEquipment(devKey)
            If selEQ.GetType = GetType(NEO) Then
                selNeoDeviceNeo = DirectCast(selEQ, NEO).DLLReference
            ElseIf selEQ.GetType = GetType(NEOExtension) Then
                selNeoDeviceNeo = DirectCast(selEQ, NEOExtension).DLLReference
            End If

        End If
        If Not selNeoDeviceNeo Is Nothing Then
            ' src keeps the enum's zero default unless ovSysVol is set, so a False ovSysVol sends
            ' no mode flags.
            If ovSysVol Then
                src = MELDAREL.Device.NEO240EN.LIVE_SOURCES_MODE_FLAGS.MODE_VOL_OVERRIDE

            End If
            ' srcPrio must convert to 0..255 for CByte, otherwise a conversion exception is raised
            ' before the write; the write's result goes straight to the error dialog.
            Call pShowErrorDialog(selNeoDeviceNeo.foSetLiveSourceConfiguration(idLiveSrc, src, CByte(srcPrio), vol), "")


            ' Only Offline work mode marks the view for a reload after the write.
            If Sistema.WorkMode = Sys.WorkingMode.Offline Then
                Call frmMain.viewProps.viewNeoLiveSources.pNeedDataRefresh()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Timer tick body. It returns at once when mutProcessingOther stays held for 100 ms; otherwise
    ''' it releases the lock on both the normal path and through ErrorHandler.
    ''' </summary>
    Friend Sub hAPI_NeoLiveSourcesDataRetrieval()
        Dim selEQkey As String
        Dim selEQ As IEquipment = Nothing
        Dim selNeoDeviceNeo As MELDAREL.Device.NEO240EN = Nothing

        Dim lstLiveSources As Collection = Nothing

        Dim i As Integer = Nothing

        On Error GoTo ErrorHandler
        If Not mutProcessingOther.WaitOne(100) Then Exit Sub
        If fcCheckNeoMasterAvailable("state") = API_RESULT.OK AndAlso Not frmMain.viewProps.viewNeoLiveSources Is Nothing _
        AndAlso frmMain.viewProps.viewNeoLiveSources.fbIsVisible Then
            selEQkey = frmMain.viewProps.viewNeoLiveSources.fsWhichDevice()

            If selEQkey IsNot Nothing AndAlso selEQkey <> String.Empty Then
                selEQ = Sistema.getEquipment(selEQkey)
                If selEQ.GetType = GetType(NEO) Then
                    selNeoDeviceNeo = DirectCast(selEQ, NEO).DLLReference
                ElseIf selEQ.GetType = GetType(NEOExtension) Then
                    selNeoDeviceNeo = DirectCast(selEQ, NEOExtension).DLLReference
                End If

            End If
            If Not selNeoDeviceNeo Is Nothing Then
                ' Nothing is read from the device while the view is in edit mode.
                If Not frmMain.viewProps.viewNeoLiveSources.fbIsInEditMode() Then
                    selNeoDeviceNeo.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ELCT_UV)
                    ' A pending neoUpdateOther only flags the view stale and clears the flag; the
                    ' list itself is rebuilt on a later tick, when fbNeedDataRefresh reports True.
                    If neoUpdateOther Then
                        Call frmMain.viewProps.viewNeoLiveSources.pNeedDataRefresh()
                        neoUpdateOther = False
                    ElseIf frmMain.viewProps.viewNeoLiveSources.fbNeedDataRefresh() Then
                        lstLiveSources = New Collection

                        Dim neoConfObj = selNeoDeviceNeo.NeoConfig
                        Dim errTxt As String = String.Empty

                        Dim ZoneManagerCfg As MELDAREL.Device.NEO240EN.sT_ZONE_MANAGER_EX = neoConfObj.zm_ex
                        If ZoneManagerCfg.liveSources IsNot Nothing Then
                            ' Rows are numbered from 1: the source at index 0 becomes row "0001"
                            ' with collection key "1", and Str gives its stored value a leading
                            ' space, " 1".
                            For i = 0 To ZoneManagerCfg.liveSources.Count - 1
                                Call frmMain.viewProps.viewNeoLiveSources.pAddLivesSourcesListEntry(String.Format("{0:0000}", i + 1), CByte(ZoneManagerCfg.liveSources(i).prioLevel), ZoneManagerCfg.liveSources(i).overridesSysVol, ZoneManagerCfg.liveSources(i).volume.ToString)
                                lstLiveSources.Add(Str(i + 1), CStr(i + 1))
                            Next i
                        End If

                        ' The collected keys are handed to the view only after all rows are added;
                        ' the local collection is then cleared.
                        Call frmMain.viewProps.viewNeoLiveSources.pDataRefreshed(lstLiveSources)
                        Call pHideWaitDialog()
                        lstLiveSources.Clear()
                        ZoneManagerCfg = Nothing

                    End If
                End If
            End If
        End If
        Call pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
        Exit Sub

ErrorHandler:
        Call pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

    End Sub
End Module
#End Region

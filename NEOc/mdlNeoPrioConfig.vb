' Drives the priority-configuration view, which applies only to NEOExtension devices: for a NEO
' key, as for an empty key, the set and retrieval routines find no device and do nothing. Start
' and stop calls switch tmrNEOPrioConfig, whose ticks run the retrieval routine. That routine
' loads the priority input gain and one row per output channel from the zone-manager
' configuration. The two set routines write the input gain or one output's priority modes and,
' Offline, mark the view stale so a later tick reloads it.
Imports MELDAREL.Device.NEO240EN
Imports MELDAREL.Utils

#Region "Neo Prio Configuration Module"
Friend Module mdlNeoPrioConfig
    Friend Sub hGui_NeoPrioConfigStartRefresh(ByVal waitTxt As String)
        Call pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOPrioConfig.Start()
    End Sub
    Friend Sub hGui_NeoPrioConfigStopRefresh()
        tmrNEOPrioConfig.Stop()
    End Sub

    ''' <summary>
    ''' prioVol goes through CSByte, which rounds half to even and must fit -128..127: -6.5 is sent
    ''' as -6, and 200 raises an overflow.
    ''' </summary>
    Friend Sub hGui_NeoSetInputPrioGain(ByVal devKey As String, ByVal prioVol As Decimal)
        Dim selEQ As IEquipment = Nothing
        Dim selNeoDeviceNeo As MELDAREL.Device.NEO240EN = Nothing


        If devKey IsNot Nothing AndAlso devKey <> String.Empty Then
            selEQ = Sistema.getEquipment(devKey)
            If selEQ.GetType = GetType(NEOExtension) Then
                selNeoDeviceNeo = DirectCast(selEQ, NEOExtension).DLLReference
            End If

        End If
        If Not selNeoDeviceNeo Is Nothing Then
            Call pShowErrorDialog(selNeoDeviceNeo.foSetPrioInVolume(CSByte(prioVol)), "")
            ' Offline, the view is only marked stale; the reload happens on a later retrieval
            ' tick.
            If Sistema.WorkMode = sys.WorkingMode.Offline Then
                Call frmMain.viewProps.viewNeoPrioConfig.pNeedDataRefresh()
            End If
        End If
    End Sub

    Friend Sub hGui_NeoSetOutChPrioConfig(ByVal devkey As String, ByVal chOut As String, ByVal vol As String, ByVal ovMute As Boolean, ByVal ovVol As Boolean, ByVal offVol As Boolean)
        Dim selEQ As IEquipment = Nothing
        Dim selNeoDeviceNeo As MELDAREL.Device.NEO240EN = Nothing
        Dim bAPP As Boolean = False
        Dim idCh As Byte = 0

        If devkey IsNot Nothing AndAlso devkey <> String.Empty Then
            selEQ = Sistema.getEquipment(devkey)
            If selEQ.GetType = GetType(NEOExtension) Then
                selNeoDeviceNeo = DirectCast(selEQ, NEOExtension).DLLReference
            End If

        End If
        If Not selNeoDeviceNeo Is Nothing Then
            ' The output is flagged as taking part in priority when any of the three mode flags is
            ' True.
            bAPP = ovMute Or ovVol Or offVol
            ' Converts the absolute channel number from the view into a 1-based index within this
            ' extension: with FirstOutputChannelId 17, chOut "20" gives 20 - 17 + 1 = 4.
            idCh = CByte(chOut) - DirectCast(selEQ, NEOExtension).FirstOutputChannelId + 1

            ' vol must also fit -128..127 for CSByte, or the conversion throws before the write.
            Call pShowErrorDialog(selNeoDeviceNeo.foSetOutputPrioConfig(idCh, bAPP, ovMute, ovVol, offVol, CSByte(vol)), "")


            If Sistema.WorkMode = Sys.WorkingMode.Offline Then
                Call frmMain.viewProps.viewNeoPrioConfig.pNeedDataRefresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Timer tick body with the same lock and refresh handshake as the live-sources retrieval. It
    ''' skips when the lock stays busy for 100 ms and skips in edit mode. A pending neoUpdateOther
    ''' becomes a stale mark, and the list is rebuilt only when the view asks for it.
    ''' </summary>
    Friend Sub hAPI_NeoPrioConfigDataRetrieval()
        Dim selEQkey As String
        Dim selEQ As IEquipment = Nothing
        Dim selNeoDeviceNeo As MELDAREL.Device.NEO240EN = Nothing

        Dim lstPrioConfig As Collection = Nothing

        Dim i As Integer = Nothing
        Dim chNr As UShort = Nothing

        On Error GoTo ErrorHandler
        If Not mutProcessingOther.WaitOne(100) Then Exit Sub
        If fcCheckNeoMasterAvailable("state") = API_RESULT.OK AndAlso Not frmMain.viewProps.viewNeoPrioConfig Is Nothing _
        AndAlso frmMain.viewProps.viewNeoPrioConfig.fbIsVisible Then
            selEQkey = frmMain.viewProps.viewNeoPrioConfig.fsWhichDevice()

            If selEQkey IsNot Nothing AndAlso selEQkey <> String.Empty Then
                selEQ = Sistema.getEquipment(selEQkey)
                If selEQ.GetType = GetType(NEOExtension) Then
                    selNeoDeviceNeo = DirectCast(selEQ, NEOExtension).DLLReference
                End If

            End If
            If Not selNeoDeviceNeo Is Nothing Then
                If Not frmMain.viewProps.viewNeoPrioConfig.fbIsInEditMode() Then
                    selNeoDeviceNeo.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ELCT_UV)
                    If neoUpdateOther Then
                        Call frmMain.viewProps.viewNeoPrioConfig.pNeedDataRefresh()
                        neoUpdateOther = False
                    ElseIf frmMain.viewProps.viewNeoPrioConfig.fbNeedDataRefresh() Then
                        lstPrioConfig = New Collection

                        Dim neoConfObj = selNeoDeviceNeo.NeoConfig
                        Dim errTxt As String = String.Empty


                        Dim ZoneManagerCfg As MELDAREL.Device.NEO240EN.sT_ZONE_MANAGER_EX = neoConfObj.zm_ex

                        ' The input gain is set before the rows on every rebuild.
                        frmMain.viewProps.viewNeoPrioConfig.pSetPrioInputGain(ZoneManagerCfg.prioInVol)

                        If ZoneManagerCfg.outputs IsNot Nothing Then
                            ' The loop count comes from the equipment's OutputCount, not from the
                            ' length of outputs. Index i of outputs pairs with channel
                            ' FirstOutputChannelId + i.
                            For i = 0 To DirectCast(selEQ, NEOExtension).OutputCount - 1
                                chNr = DirectCast(selEQ, NEOExtension).FirstOutputChannelId + i

                                ' With FirstOutputChannelId 17 and i = 2, chNr is 19: the row
                                ' shows "0019" and the collection key is the unpadded "19".
                                Call frmMain.viewProps.viewNeoPrioConfig.pAddPrioConfigListEntry(String.Format("{0:0000}", chNr), ZoneManagerCfg.outputs(i).prio_gain.ToString, ZoneManagerCfg.outputs(i).prio_modeMuteOverride, ZoneManagerCfg.outputs(i).prio_modeVolOverride, ZoneManagerCfg.outputs(i).prio_modeVolOffset)

                                lstPrioConfig.Add(chNr.ToString, chNr.ToString)
                            Next i
                        End If

                        Call frmMain.viewProps.viewNeoPrioConfig.pDataRefreshed(lstPrioConfig)
                        Call pHideWaitDialog()
                        lstPrioConfig.Clear()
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

''' <summary>
''' Turns edits made in the zone, source and channel list views into calls on the selected NEO's
''' DLLReference, and builds the row collections those views show. Apart from the
''' amplifier-supervision handler, each handler that writes to a device first calls
''' fcCheckNeoMasterAvailable and goes on only when its "state" is API_RESULT.OK. It then makes one
''' or more device calls and reads the returned Collection's "state". Depending on that state and
''' the work mode, it may ask viewZoneList to reload, and it passes the result to pShowErrorDialog.
''' Output channel numbers above the master's outputs belong to flexnet extensions: they are found
''' by firstOutputId and outputsCount and rebased to the extension's own 1-based numbering.
''' hGui_StartZoneRefresh and hGui_StopZoneRefresh run around the zone data timer and switch
''' device-side streaming on and off for the list type currently shown.
''' </summary>
Module mdlZonesAndIO
    '20151203
#Region "Funciones de gestión de zonas"
    Friend mutProcessingZones As Threading.Mutex '2017-01-12

    ''' <summary>
    ''' Shows the wait dialog first, then, if the master is reachable, starts the live data that the
    ''' visible list needs. Routing, audio source and channel lists need vumeter reads, and the
    ''' message list needs an audio-records subscription (the value 60 is passed as given). The same
    ''' work is done on the first and on the second NEO.
    ''' </summary>
    Friend Sub hGui_StartZoneRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim eq0 As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SystemFirstNeo)
            Dim eq1 As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SystemSecondNeo)

            ' Or evaluates all four view flags, and any one of them being true selects the vumeter
            ' branch, so the message-list branch is reached only when none of them is set.
            If frmMain.viewProps.viewZoneList.fbIsRouting Or frmMain.viewProps.viewZoneList.fbIsAudioSourceList _
                Or frmMain.viewProps.viewZoneList.fbIsInputChannelsList Or frmMain.viewProps.viewZoneList.fbIsOutputChannelsList Then
                ' Either NEO can be Nothing or offline. Each is tested on its own, so a missing
                ' second unit does not stop the first from streaming.
                If Not eq0 Is Nothing AndAlso eq0.DLLReference.Online Then eq0.DLLReference.startVumetersRead(False)
                If Not eq1 Is Nothing AndAlso eq1.DLLReference.Online Then eq1.DLLReference.startVumetersRead(False)
            ElseIf frmMain.viewProps.viewZoneList.fbIsMessageList Then
                If Not eq0 Is Nothing AndAlso eq0.DLLReference.Online Then eq0.DLLReference.AudioRecordsActivateSubscription(60)
                If Not eq1 Is Nothing AndAlso eq1.DLLReference.Online Then eq1.DLLReference.AudioRecordsActivateSubscription(60)
            End If
        End If

        ' The retrieval timer is started even when the master check failed, so periodic polling
        ' runs whether or not the streams above were opened.
        tmrNEOZonesDataRetrieval.Start()
    End Sub

    ''' <summary>
    ''' Mirrors hGui_StartZoneRefresh. The list-type flags are read again at stop time, not
    ''' remembered from the start call, so the view should not change list type between the two
    ''' calls or the other stream would be the one stopped.
    ''' </summary>
    Friend Sub hGui_StopZoneRefresh()
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim eq0 As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SystemFirstNeo)
            Dim eq1 As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SystemSecondNeo)

            If frmMain.viewProps.viewZoneList.fbIsRouting Or frmMain.viewProps.viewZoneList.fbIsAudioSourceList _
                Or frmMain.viewProps.viewZoneList.fbIsInputChannelsList Or frmMain.viewProps.viewZoneList.fbIsOutputChannelsList Then
                If Not eq0 Is Nothing AndAlso eq0.DLLReference.Online Then eq0.DLLReference.stopVumetersRead()
                If Not eq1 Is Nothing AndAlso eq1.DLLReference.Online Then eq1.DLLReference.stopVumetersRead()
            ElseIf frmMain.viewProps.viewZoneList.fbIsMessageList Then
                If Not eq0 Is Nothing AndAlso eq0.DLLReference.Online Then eq0.DLLReference.AudioRecordsCancelSubscription()
                If Not eq1 Is Nothing AndAlso eq1.DLLReference.Online Then eq1.DLLReference.AudioRecordsCancelSubscription()
            End If
        End If
        ' The timer is stopped unconditionally, including when the master is unavailable.
        tmrNEOZonesDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Asks the selected NEO to add one zone. A reload is requested when the result state is not 1,
    ''' and always in StandAlone mode, so a state-1 result in any other mode triggers no reload from
    ''' here.
    ''' </summary>
    Friend Sub hGui_AddZone()
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetAddZones(1)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            ' The result is handed to pShowErrorDialog on every path through this branch, success
            ' included; the same pattern follows each device call in this module.
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Same flow as hGui_AddZone, but the count comes from a numeric dialog bounded to 1..1024. If
    ''' the user enters 3, foSetAddZones(3) is sent. Cancelling the dialog sends nothing and shows
    ''' nothing.
    ''' </summary>
    Friend Sub hGui_AddNZones()
        Dim nZones As UInt16 = 1
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            If foShowNudValueDialog(My.Resources.NumeroDeZonas, STR_APP_NAME, clsFrmDialog.Image.Question, 1, 1024, "") = DialogResult.OK Then
                If IsNumeric(frmDialog.nudValue.Value) Then
                    ' The dialog's value is read back from the shared frmDialog instance after it
                    ' closes, so this must run before that dialog is reused.
                    nZones = CUShort(frmDialog.nudValue.Value)
                    Dim ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetAddZones(nZones)
                    If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                        frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                    End If
                    pShowErrorDialog(ret, "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes several zones in one device call. Only entries that pass IsNumeric are kept, so
    ''' {"3","x","12"} sends {3,12}. A Nothing or empty array, or one with no numeric entry, sends
    ''' nothing and shows no dialog. A numeric text above 65535 makes CUShort throw.
    ''' </summary>
    Friend Sub hGui_DeleteZones(ByVal id() As String)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            If Not id Is Nothing AndAlso id.Length > 0 Then
                Dim uids() As UInt16 = New UInt16() {}
                For i As Integer = 0 To id.Length - 1
                    If IsNumeric(id(i)) Then
                        ' Grows the array by one slot. uids.Length is still the old count, so the
                        ' new upper bound equals the old count, and the next line writes into that
                        ' new last slot.
                        ReDim Preserve uids(0 To uids.Length)
                        uids(uids.Length - 1) = CUShort(id(i)) '20170821
                    End If
                Next
                If uids.Length > 0 Then
                    Dim ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetDeleteZone(uids)
                    If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                        frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                    End If
                    pShowErrorDialog(ret, "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Single-zone delete. Unlike hGui_DeleteZones, the id is not checked with IsNumeric, so
    ''' non-numeric text makes CUShort throw before any device call.
    ''' </summary>
    Friend Sub hGui_DeleteZone(ByVal id As String)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetDeleteZone(CUShort(id))
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' The factory reset of the zone manager is sent only after the user answers Yes to the
    ''' warning; answering No sends nothing and shows no result dialog.
    ''' </summary>
    Friend Sub hGui_SetDefaultZoneConfig()
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            If foShowYesNoDialog(My.Resources.AvisoConfiguracionZonasPorDefecto, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                Dim ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetZoneManagerFactoryReset()
                If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                    frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                End If
                pShowErrorDialog(ret, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills chs with every non-backup output and chsZone with the outputs assigned to zone id.
    ''' Each row is {id as "0000", device label, output name, "A"+id, zone label}, keyed by the
    ''' output id. Both collections are created when Nothing and are always emptied, so the caller
    ''' gets empty collections when the master is unavailable. A non-numeric id leaves uid at 0, so
    ''' chsZone stays empty.
    ''' </summary>
    Friend Sub hGui_RequestZoneOutputChannels(ByVal id As String, ByRef chs As Collection, ByRef chsZone As Collection)
        '20170912
        Dim uid As UInt16 = 0
        If IsNumeric(id) Then uid = CUShort(id)
        If chs Is Nothing Then chs = New Collection
        If chsZone Is Nothing Then chsZone = New Collection
        chs.Clear()
        chsZone.Clear()

        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim eq As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo)
            Dim extension As NEOExtension = Nothing
            Dim srcData As String() = Nothing
            Dim zoneName As String = String.Empty
            Dim devName As String = String.Empty
            ' Walks the zone manager's whole output table, master outputs first, then extension
            ' outputs, in array order.
            For i As Integer = 0 To eq.DLLReference.NeoConfig.zm.outputs.Length - 1
                With eq.DLLReference.NeoConfig.zm.outputs(i)
                    zoneName = String.Empty
                    ' Zone 0 means unassigned and leaves the label empty. Otherwise the zone is
                    ' found by id, not by index: id 7 named "Hall" gives "0007 Hall".
                    If .zone <> 0 Then
                        For z As Integer = 0 To eq.DLLReference.NeoConfig.zm.zones.Length - 1
                            If eq.DLLReference.NeoConfig.zm.zones(z).id = .zone Then '20170821
                                zoneName = String.Format("{0:0000}", eq.DLLReference.NeoConfig.zm.zones(z).id) & " " & eq.DLLReference.NeoConfig.zm.zones(z).name
                                Exit For
                            End If
                        Next
                    End If
                    ' Rows whose index is below the master's outputsCount are labelled with the
                    ' master as "Id - Model _ IP". Higher rows take the label of the first flexnet
                    ' slave, in array order, whose firstOutputId + outputsCount - 1 is greater
                    ' than i. With firstOutputId 9 and outputsCount 8 that holds for every i below
                    ' 16.
                    If i < eq.DLLReference.NeoConfig.deviceInfo.outputsCount Then
                        devName = eq.Id.ToString("0000") & " - " & eq.Model & " _ " & eq.IP
                    Else
                        If Not (eq.DLLReference.NeoConfig.flexnetSlaves Is Nothing) Then
                            For slCnt As Integer = 0 To eq.DLLReference.NeoConfig.flexnetSlaves.Length - 1
                                If i < CUShort(eq.DLLReference.NeoConfig.flexnetSlaves(slCnt).firstOutputId + eq.DLLReference.NeoConfig.flexnetSlaves(slCnt).outputsCount) - 1 Then '20170921
                                    extension = Sistema.getEquipmentNEOextensionByFlexnetId(eq.DLLReference.NeoConfig.flexnetSlaves(slCnt).id)
                                    devName = extension.FlexnetId.ToString("0000") & " - " & extension.Model & " _ " & extension.IP
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    srcData = New String() {.id.ToString("0000"), devName, .name, "A" & String.Format("{0:0000}", .id), zoneName}
                    ' Backup channels are left out of the general list, but the zone list below
                    ' does not check isBackupCh, so a backup output assigned to the zone still
                    ' appears there.
                    If Not .isBackupCh Then
                        ' Collection keys must be unique, so two outputs with the same id would
                        ' make Add throw.
                        chs.Add(srcData, .id.ToString())
                    End If

                    ' uid 0, from an empty or non-numeric id, never matches, because zone 0 was
                    ' already treated as unassigned.
                    If uid > 0 And .zone = uid Then
                        chsZone.Add(srcData, .id.ToString())
                    End If

                End With
            Next
        End If

    End Sub


    ''' <summary>
    ''' Lists override pins with one running number, ovCnt, across devices: first the master's
    ''' outputsCount pins, then, for each flexnet slave in order, its outputsCount pins read from
    ''' the extension's own ioPins. With 8 master outputs and one 4-output slave, the rows are
    ''' OV0001..OV0012, and the slave's ov(0) is OV0009. Zone labels always come from the master's
    ''' zone table. Collections are prepared as in hGui_RequestZoneOutputChannels.
    ''' </summary>
    Friend Sub hGui_RequestZoneOutputOverrides(ByVal id As String, ByRef ovs As Collection, ByRef ovsZone As Collection)
        '20170912
        Dim uid As UInt16 = 0
        If IsNumeric(id) Then uid = CUShort(id)
        If ovs Is Nothing Then ovs = New Collection
        If ovsZone Is Nothing Then ovsZone = New Collection
        ovs.Clear()
        ovsZone.Clear()

        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim eq As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo)
            Dim extension As NEOExtension = Nothing
            Dim srcData As String() = Nothing
            Dim zoneName As String = String.Empty
            ' This numbering, formatted "0000", is the same one hGui_ZoneEditOverrides rebuilds to
            ' match the selected rows, so both loops must walk devices and pins in the same order.
            Dim ovCnt As Integer = 1
            With eq.DLLReference.NeoConfig

                For i As Integer = 0 To .deviceInfo.outputsCount - 1
                    zoneName = String.Empty
                    If .ioPins.ov(i).zoneId <> 0 Then
                        For z As Integer = 0 To .zm.zones.Length - 1
                            If .zm.zones(z).id = .ioPins.ov(i).zoneId Then '20170821
                                zoneName = String.Format("{0:0000}", .zm.zones(z).id) & " " & .zm.zones(z).name
                                Exit For
                            End If
                        Next
                    End If
                    ' The third column (name) is left empty for override rows; the first and
                    ' fourth columns both encode ovCnt.
                    srcData = New String() {ovCnt.ToString("0000"), String.Format("{0:0000}", eq.Id) & " - " & eq.Model & " _ " & eq.IP, "", "OV" & String.Format("{0:0000}", ovCnt), zoneName}
                    ovs.Add(srcData, ovCnt.ToString())
                    If uid > 0 And .ioPins.ov(i).zoneId = uid Then
                        ovsZone.Add(srcData, ovCnt.ToString())
                    End If

                    ovCnt += 1
                Next

                For slCnt As Integer = 0 To .flexnetSlaves.Length - 1
                    ' Slave pins are indexed from 0 within each extension's own config, while
                    ' ovCnt keeps counting across all devices.
                    extension = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(slCnt).id)

                    For i As Integer = 0 To .flexnetSlaves(slCnt).outputsCount - 1
                        zoneName = String.Empty
                        If extension.DLLReference.NeoConfig.ioPins.ov(i).zoneId <> 0 Then
                            For z As Integer = 0 To .zm.zones.Length - 1
                                If .zm.zones(z).id = extension.DLLReference.NeoConfig.ioPins.ov(i).zoneId Then '20170821
                                    zoneName = String.Format("{0:0000}", .zm.zones(z).id) & " " & .zm.zones(z).name
                                    Exit For
                                End If
                            Next
                        End If
                        srcData = New String() {ovCnt.ToString("0000"), String.Format("{0:0000}", extension.FlexnetId) & " - " & extension.Model & " _ " & extension.IP, "", "OV" & String.Format("{0:0000}", ovCnt), zoneName}
                        ovs.Add(srcData, ovCnt.ToString())
                        If uid > 0 And extension.DLLReference.NeoConfig.ioPins.ov(i).zoneId = uid Then
                            ovsZone.Add(srcData, ovCnt.ToString())
                        End If
                        ovCnt += 1
                    Next
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' source is an entry from hGui_RequestAvailableAudioInputs in the form "id:name". Only the
    ''' part before the first colon is used, so "3:Mic" routes source 3 and "0:" followed by the
    ''' none label routes source 0.
    ''' </summary>
    Friend Sub hGui_ZoneEditRouting(ByVal id As String, ByVal source As String)
        '20170615 Cambio de combos por views
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim src As Byte = CByte(source.Split(CChar(":"))(0))
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetZoneRoute(CUShort(id), src, False)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Routes several zones to the same source in one call by building two parallel arrays of equal
    ''' length. ids {"1","4"} with source "2:x" give uids {1,4} and nsrc {2,2}. Each id must convert
    ''' with CUShort.
    ''' </summary>
    Friend Sub hGui_MultiZoneEditRouting(ByVal ids() As String, ByVal source As String)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim src As Byte = CByte(source.Split(CChar(":"))(0))
            Dim uids() As UInt16 = New UInt16() {}
            Dim nsrc() As Byte = New Byte() {}
            ReDim uids(0 To ids.Length - 1)
            ReDim nsrc(0 To ids.Length - 1)
            For i As Integer = 0 To ids.Length - 1
                uids(i) = CUShort(ids(i))
                nsrc(i) = src
            Next
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetZoneMultiRoute(uids, nsrc, False)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' The result of the availability check is kept in ret and then replaced by the device result,
    ''' so the dialog always reports the most recent step.
    ''' </summary>
    Friend Sub hGui_ZoneEditNameDesc(ByVal id As String, ByVal name As String, ByVal desc As String)
        '20151216 - Validar cambio de nombre
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            ' Name and description go through fsValidateStringForNEO before being sent, so the
            ' device receives the validated text, not the raw input.
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)

            ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetZoneExtraInfo(CUShort(id), name, desc)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' ovs holds the selected override numbers as "0000" strings, using the numbering from
    ''' hGui_RequestZoneOutputOverrides. For each pin there are three cases. If the pin is selected,
    ''' it is assigned to this zone. If it is not selected but currently belongs to this zone, it is
    ''' cleared to 0. Any other pin gets no call. Master pins are handled first, then each flexnet
    ''' slave's pins, and processing stops at the first result that is not NEO_OK. The editor is
    ''' closed and the list reloaded whatever the outcome.
    ''' </summary>
    Friend Sub hGui_ZoneEditOverrides(ByVal id As String, ByVal ovs() As String)
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            Dim eq As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo)
            Dim extension As NEOExtension = Nothing
            Dim assign As Boolean = False
            Dim ovCnt As Integer = 1 '20171011

            ' ret is reset to NEO_OK so that, when no pin needs a call, the stop checks and the
            ' final dialog see success, not the old availability result.
            ret.Clear()
            ret.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_OK, "state")

            For i As Integer = 0 To eq.DLLReference.NeoConfig.deviceInfo.outputsCount - 1
                assign = False '20171012
                ' Pins are sent 1-based per device (i + 1), while matching uses the global ovCnt.
                ' With 8 master pins, a selected "0010" falls on the first slave's second pin,
                ' which is sent as pin 2.
                If Array.IndexOf(ovs, String.Format("{0:0000}", ovCnt)) >= 0 Then assign = True '20171011
                If assign Then
                    ret = eq.DLLReference.foSetOvZoneAssignation(CByte(i + 1), CUShort(id))
                ElseIf Not assign And eq.DLLReference.NeoConfig.ioPins.ov(i).zoneId = CUShort(id) Then
                    ret = eq.DLLReference.foSetOvZoneAssignation(CByte(i + 1), 0)
                End If
                If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_OK Then Exit For
                '20171011
                ovCnt += 1
            Next
            ' Slaves are handled only if the master pass ended with state 1 and the master has a
            ' flexnet slave table.
            If ret("state") = 1 _
                And Not (eq.DLLReference.NeoConfig.flexnetSlaves Is Nothing) Then
                For slCnt As Integer = 0 To eq.DLLReference.NeoConfig.flexnetSlaves.Length - 1
                    extension = Sistema.getEquipmentNEOextensionByFlexnetId(eq.DLLReference.NeoConfig.flexnetSlaves(slCnt).id)
                    ' When no extension object exists for a slave id, that slave's pins get no
                    ' calls.
                    If Not extension Is Nothing Then
                        For i As Integer = 0 To eq.DLLReference.NeoConfig.flexnetSlaves(slCnt).outputsCount - 1
                            assign = False '20171012
                            If Array.IndexOf(ovs, String.Format("{0:0000}", ovCnt)) >= 0 Then assign = True '20171011
                            If assign Then
                                ret = extension.DLLReference.foSetOvZoneAssignation(CByte(i + 1), CUShort(id))
                            ElseIf Not assign And extension.DLLReference.NeoConfig.ioPins.ov(i).zoneId = CUShort(id) Then
                                ret = extension.DLLReference.foSetOvZoneAssignation(CByte(i + 1), 0)
                            End If
                            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_OK Then Exit For
                            ovCnt += 1 '20171011
                        Next
                    End If
                    ' Carries a failure out of the inner pin loop, so no further slave is touched
                    ' once one call fails.
                    If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_OK Then Exit For
                Next
            End If
            '20170912
            frmMain.viewProps.viewZoneList.pCloseZoneEditor()
            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            pShowErrorDialog(ret, "")
        Else
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' vol is the displayed level with the resource's decibel abbreviation removed before
    ''' conversion, so "-12" followed by that suffix becomes -12. The value must fit an SByte
    ''' (-128..127), and non-numeric text throws.
    ''' </summary>
    Friend Sub hGui_ZoneEditVolume(ByVal id As String, ByVal vol As String)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            '20151021 - Decibelios parametrizables en resources
            Dim dB As SByte = CSByte(vol.Replace(My.Resources.DecibeliosAbr, ""))
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetZoneVolume(CUShort(id), dB, False)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' A Nothing id returns silently before any check or dialog. An empty vol counts as 0 dB, so
    ''' clearing the field sends 0, not an error.
    ''' </summary>
    Friend Sub hGui_ZoneEditVolumeVA(ByVal id As String, ByVal enable As Boolean, ByVal vol As String)
        If id Is Nothing Then Exit Sub '20171005
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            If vol = String.Empty Then vol = "0" '20170726
            Dim dB As SByte = CSByte(vol.Replace(My.Resources.DecibeliosAbr, ""))
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetZoneVolumeVA(CUShort(id), enable, dB, True)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Sends the disarm flag for one zone, with the usual reload-on-not-1 or StandAlone rule.
    ''' </summary>
    Friend Sub hGui_ZoneEditDisarm(ByVal id As String, ByVal dis As Boolean)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetZoneDisarm(CUShort(id), dis, False)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the disarm handler, but the last argument to the device call is True here.
    ''' </summary>
    Friend Sub hGui_ZoneEditMute(ByVal id As String, ByVal mute As Boolean)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetZoneMute(CUShort(id), mute, True)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' While Sistema.SysStatus.SysEmg is set, nothing is sent and NOT_EXECUTED is reported.
    ''' Otherwise each numeric id is muted or unmuted in turn, with the individual results
    ''' discarded, and NEO_OK is reported. Non-numeric ids are skipped. The list reloads in both
    ''' cases.
    ''' </summary>
    Friend Sub hGui_ZoneEditMultiMute(ByVal ids() As String, ByVal mute As Boolean)
        '20170419: Esta función se llama desde el manejador del evento MuteChanged del control multiedición de zonas
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            '20171212 Si están definidos los eventos de emergencia, no activar el mute
            If Sistema.SysStatus.SysEmg Then
                ret.Clear()
                ret.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_ERROR_NOT_EXECUTED, "state")
            Else
                If ids.Length > 0 Then
                    For i As Integer = 0 To ids.Length - 1
                        If IsNumeric(ids(i)) Then
                            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetZoneMute(CUShort(ids(i)), mute, False)
                        End If
                    Next
                End If
                ' The availability result is replaced by a fixed NEO_OK, so a failed call for one
                ' zone is not shown to the user.
                ret.Clear()
                ret.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_OK, "state")
            End If
            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' The id goes through CByte, so source ids above 255 throw. When a reload is due, both the
    ''' zone list and the CobraNet sources list are reloaded, because both show source names.
    ''' </summary>
    Friend Sub hGui_AudioSourceEditNameDesc(ByVal id As String, ByVal name As String, ByVal desc As String)
        '20151216 - Validar cambio de nombre
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)

            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceExtraInfo(CByte(id), name, desc)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_AudioSourceEditVolume(ByVal id As String, ByVal vol As String)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            '20150910 Decibelios según configuración 
            Dim dB As SByte = CSByte(vol.Replace(My.Resources.DecibeliosAbr, ""))
            ' The id is converted to UShort and then narrowed to Byte, so a value above 255 throws
            ' at the second step.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceVolume(CByte(CUShort(id)), dB, True)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Unlike the zone VA handler, an empty vol is not replaced by "0" here, so it reaches CSByte
    ''' as empty text.
    ''' </summary>
    Friend Sub hGui_AudioSourceEditVolumeVA(ByVal id As String, ByVal enable As Boolean, ByVal vol As String)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            '20151209
            Dim dB As SByte = CSByte(vol.Replace(My.Resources.DecibeliosAbr, ""))
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceVolumeVA(CByte(CUShort(id)), enable, dB, True)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_AudioSourceEditMute(ByVal id As String, ByVal mute As Boolean)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceMute(CByte(CUShort(id)), mute, True)
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Applies the equalizer bands in eqBands to one input or output channel. Each band is an
    ''' indexable item. Item 0 is the band number, and only bands 1..7 are sent. Item 4 is a filter
    ''' label looked up in the input or output filter list. Items 1, 3 and 2 are passed as CUInt,
    ''' CShort and CSng in that order. Items 5..9 are used only for output filter code 168. The EQ
    ''' editor closes only when the final state is NEO_OK.
    ''' </summary>
    Friend Sub hGui_SetChEqBands(ByVal id As String, chType As clsFormZoneList.ItemTypeToShow, ByVal eqBands As Collection)
        '21017-01-15
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            Dim chNature As Byte = Nothing '0-> Ninguno / 1-> In / 2 -> Out
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn : chNature = 1
                Case clsFormZoneList.ItemTypeToShow.ChOut : chNature = 2
            End Select


            ' Only the input branch uses chId. The output branch converts id itself, since output
            ' ids are plain global channel numbers.
            Dim chId As Byte = fsParseChInId(id)
            Dim bEnable As Boolean = True
            ' eqF is always overwritten before it is sent, and bwF stays 0 for every band.
            Dim eqF As Byte = 160
            Dim bwF As Short = 0
            Dim eqFIdx As Integer = Nothing
            Dim EqCurve As Single() = Nothing
            Dim doit As Boolean = True

            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim nd As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo)

                    ' In Expand mode on a connected device whose etxFwVer is below 140, every band
                    ' is checked before anything is sent. A filter code of 163, 164, 166, 167 or
                    ' 168 on any band cancels the whole set with
                    ' ERROR_PARAMETER_NOT_COMPATIBLE_WITH_FW_VER. This check covers all bands, not
                    ' just 1..7.
                    If Sistema.WorkMode = Sys.WorkingMode.Expand And nd.DLLReference.Connected Then
                        For Each eqV As Object In eqBands
                            If nd.DLLReference.NeoConfig.deviceInfo.etxFwVer < 140 Then
                                eqFIdx = Array.IndexOf(COMBO_CH_IN_EQ_FILTERS, eqV(4))
                                ' IndexOf gives -1 for a label not in the list and 0 for its first
                                ' entry. Both map to filter 0, and in the sending loop they also
                                ' disable the band.
                                If eqFIdx <= 0 Then
                                    eqF = 0
                                Else
                                    eqF = COMBO_EQ_FILTERS_VALUES(eqFIdx)
                                End If
                                If eqF = 167 OrElse eqF = 166 OrElse eqF = 164 OrElse eqF = 163 OrElse eqF = 168 Then
                                    doit = False
                                    ret.Clear()
                                    ret.Add(API_RESULT.ERROR_PARAMETER_NOT_COMPATIBLE_WITH_FW_VER, "state")
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    If doit Then
                        For Each eqV As Object In eqBands
                            If CByte(eqV(0)) >= 1 And CByte(eqV(0)) <= 7 Then
                                eqFIdx = Array.IndexOf(COMBO_CH_IN_EQ_FILTERS, eqV(4))
                                If eqFIdx <= 0 Then
                                    bEnable = False
                                    eqF = 0
                                Else
                                    bEnable = True
                                    eqF = COMBO_EQ_FILTERS_VALUES(eqFIdx)
                                End If
                                ret = nd.DLLReference.foSetEqBar(chNature,
                                                             chId,
                                                             CByte(eqV(0)),
                                                             bEnable,
                                                             eqF,
                                                             CUInt(eqV(1)),
                                                             bwF,
                                                             CShort(eqV(3)),
                                                             CSng(eqV(2)),
                                                             False,
                                                             Nothing)
                                ' Only PARTIAL_OK and NOT_EXECUTED stop the band loop. Other
                                ' states let later bands go on, and ret then holds the last band's
                                ' result.
                                If ret("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_PARTIAL_OK Or ret("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_ERROR_NOT_EXECUTED Then
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' Shown on both the rejected and the sent paths, so an incompatible filter is
                    ' reported through the same dialog.
                    pShowErrorDialog(ret, "")

                ' For outputs, id is a global channel number. Sistema.Equipment is searched for
                ' the NEO (channels 1..OutputCount) or NEOExtension (FirstOutputChannelId onward)
                ' that owns it. For an extension starting at 17 with 8 outputs, channel 20 becomes
                ' local channel 4. Only the first owner found is used.
                Case clsFormZoneList.ItemTypeToShow.ChOut

                    Dim channel As UShort = CUShort(id)

                    For Each eq As Object In Sistema.Equipment
                        Dim neo As MELDAREL.Device.NEO240EN = Nothing
                        Dim chFrom As UInt16
                        Dim chCount As UInt16
                        ' Exact type comparison is used, so only objects whose runtime type is NEO
                        ' or NEOExtension are considered, and the rest are skipped.
                        If eq.GetType() Is GetType(NEO) Then
                            neo = CType(eq, NEO).DLLReference
                            chFrom = 1
                            chCount = CUShort(CType(eq, NEO).OutputCount)
                        ElseIf eq.GetType() Is GetType(NEOExtension) Then
                            neo = CType(eq, NEOExtension).DLLReference
                            chFrom = CUShort(CType(eq, NEOExtension).FirstOutputChannelId)
                            chCount = CUShort(CType(eq, NEOExtension).OutputCount)
                        End If
                        ' When no device owns the channel, nothing is sent and no dialog appears,
                        ' and ret keeps the availability result.
                        If Not neo Is Nothing AndAlso (channel >= chFrom And channel <= chFrom + chCount - 1) Then
                            channel = CUShort(channel - chFrom + 1)
                            If (Sistema.WorkMode = Sys.WorkingMode.Expand And neo.Connected) Then
                                For Each eqV As Object In eqBands
                                    If neo.NeoConfig.deviceInfo.etxFwVer < 140 Then
                                        eqFIdx = Array.IndexOf(COMBO_CH_OUT_EQ_FILTERS, eqV(4))
                                        If eqFIdx <= 0 Then
                                            eqF = 0
                                        Else
                                            eqF = COMBO_EQ_FILTERS_VALUES(eqFIdx)
                                        End If
                                        If eqF = 167 OrElse eqF = 166 OrElse eqF = 164 OrElse eqF = 163 OrElse eqF = 168 Then
                                            doit = False
                                            ret.Clear()
                                            ret.Add(API_RESULT.ERROR_PARAMETER_NOT_COMPATIBLE_WITH_FW_VER, "state")
                                            Exit For
                                        End If
                                    End If
                                Next

                            End If

                            If doit Then

                                For Each eqV As Object In eqBands
                                    If CByte(eqV(0)) >= 1 And CByte(eqV(0)) <= 7 Then
                                        eqFIdx = Array.IndexOf(COMBO_CH_OUT_EQ_FILTERS, eqV(4))
                                        If eqFIdx <= 0 Then
                                            bEnable = False
                                            eqF = 0
                                        Else
                                            bEnable = True
                                            eqF = COMBO_EQ_FILTERS_VALUES(eqFIdx)
                                        End If
                                        ' Filter code 168 is the only one that sends a curve,
                                        ' built from band items 5..9; the input branch always
                                        ' passes Nothing for it.
                                        If eqF = 168 Then EqCurve = {eqV(5), eqV(6), eqV(7), eqV(8), eqV(9)}
                                        ret = neo.foSetEqBar(chNature,
                                                             CByte(channel),
                                                             CByte(eqV(0)),
                                                             bEnable,
                                                             eqF,
                                                             CUInt(eqV(1)),
                                                             bwF,
                                                             CShort(eqV(3)),
                                                             CSng(eqV(2)),
                                                             False,
                                                             EqCurve)
                                        If ret("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_PARTIAL_OK Or ret("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_ERROR_NOT_EXECUTED Then
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            pShowErrorDialog(ret, "")
                            Exit For
                        End If
                    Next
            End Select
            ' Only a final NEO_OK closes the EQ editor, so on any other state the user's settings
            ' stay open for correction.
            If ret("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_OK Then
                frmMain.viewProps.viewZoneList.pCloseEqEditor() '20151215
            End If
        End If
    End Sub

    Private Sub pShowWaitSetEq()
        clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ConfigurandoEcualización, STR_APP_NAME)
    End Sub

    ''' <summary>
    ''' Input ids that fsParseChInId maps to 0 get a warning, and ret stays Nothing, so neither a
    ''' reload nor a result dialog follows. Outputs use the global id directly. Unlike the zone
    ''' handlers, StandAlone mode does not force a reload here.
    ''' </summary>
    Friend Sub hGui_ChEditNameDesc(ByVal id As String, chType As clsFormZoneList.ItemTypeToShow, ByVal name As String, ByVal desc As String)
        '20151216 - Validar cambio de nombre
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim ret As Collection = Nothing
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim srcChId As Byte = fsParseChInId(id)
                    If srcChId > 0 Then
                        ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceExtraInfo(srcChId, name, desc)
                    Else
                        clsNEOcGUI.foShowOkDialog(My.Resources.ErrorCanalIncorrecto, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetOutputExtraInfo(CUShort(id), name, desc)
            End Select
            If Not ret Is Nothing Then
                If ret("state") <> 1 Then
                    frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                End If
                pShowErrorDialog(ret, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decibel text is converted as in hGui_ZoneEditVolume. When an input id parses to 0, no call
    ''' is made and ret still holds the availability result, which is what the dialog then shows.
    ''' The list reloads on every path past the check.
    ''' </summary>
    Friend Sub hGui_ChEditVolume(ByVal id As String, chType As clsFormZoneList.ItemTypeToShow, ByVal vol As String)
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            '20150910 Decibelios según configuración 
            Dim dB As SByte = CSByte(vol.Replace(My.Resources.DecibeliosAbr, ""))
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim srcChId As Byte = fsParseChInId(id)
                    If srcChId > 0 Then
                        ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceVolume(srcChId, dB, True)
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetOutputVolume(CUShort(id), dB, True)
            End Select
            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' The level sent to the output is the user's dB plus the gain of the zone the output belongs
    ''' to. For example, "-10" on an output in a zone with gain -3 sends -13. An output with no zone
    ''' adds 0.
    ''' </summary>
    Friend Sub hGui_ChOutEditOutputVolume(ByVal id As String, ByVal vol As String)
        ' Any error (bad text, index out of range, failing call) jumps to the end, which refreshes
        ' the list and reports NOT_EXECUTED.
        On Error GoTo exitFunctionOnError
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim neid As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo)
            '20150910 Decibelios según configuración 
            Dim dB As SByte = CSByte(vol.Replace(My.Resources.DecibeliosAbr, ""))
            Dim chId As UInt16 = 0
            Dim dBZona As SByte = 0
            Dim zoneId As UInt16 = 0
            chId = CUShort(id)
            ' Output ids are 1-based and zm.outputs is 0-based, so output 1 reads index 0.
            zoneId = neid.DLLReference.NeoConfig.zm.outputs(CUShort(chId) - 1).zone
            ' The zone is found by its id in zm.zones.
            If zoneId <> 0 Then
                For z As Integer = 0 To neid.DLLReference.NeoConfig.zm.zones.Length - 1
                    If neid.DLLReference.NeoConfig.zm.zones(z).id = zoneId Then
                        dBZona = neid.DLLReference.NeoConfig.zm.zones(z).gain
                        Exit For
                    End If
                Next
            End If
            ' The sum is formed in Integer, so it can fall outside SByte range before the device
            ' call.
            Dim ret As Collection = neid.DLLReference.foSetOutputVolume(chId, (CType(dB, Integer) + CType(dBZona, Integer)), True)
            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            pShowErrorDialog(ret, "")
        End If
        ' Leaves before the handler label, so the error path runs only after a jump from On Error.
        Exit Sub
exitFunctionOnError:
        Dim errRet As New Collection
        errRet.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_ERROR_NOT_EXECUTED, "state")
        frmMain.viewProps.viewZoneList.pNeedDataRefresh()
        pShowErrorDialog(errRet, "")
    End Sub

    'Actuacion VA NEOEN
    Friend Sub hGui_ChEditVolumeVA(ByVal id As String, chType As clsFormZoneList.ItemTypeToShow, ByVal enable As Boolean, ByVal vol As String)
        ' For inputs, the VA setting is sent after the same empty-means-0 rule as zones. For
        ' outputs nothing is sent, and PARTIAL_OK is reported so the user sees the change was not
        ' applied.
        If id Is Nothing Then Exit Sub '20171005
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            If vol = String.Empty Then vol = "0" '20170726
            Dim dB As SByte = CSByte(vol.Replace(My.Resources.DecibeliosAbr, ""))
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim srcChId As Byte = fsParseChInId(id)
                    If srcChId > 0 Then
                        ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceVolumeVA(srcChId, enable, dB, True)
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ret.Clear()
                    ret.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_PARTIAL_OK, "state")
            End Select
            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Mutes or unmutes one input (via fsParseChInId) or one output (global id). An input id that
    ''' parses to 0 sends nothing and shows the availability result.
    ''' </summary>
    Friend Sub hGui_ChEditMute(ByVal id As String, chType As clsFormZoneList.ItemTypeToShow, ByVal mute As Boolean)
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim srcChId As Byte = fsParseChInId(id)
                    If srcChId > 0 Then
                        ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceMute(srcChId, mute, True)
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetOutputMute(CUShort(id), mute, True)
            End Select
            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Same emergency rule as hGui_ZoneEditMultiMute. Unlike that handler, ret keeps the last
    ''' call's result, so the dialog reflects only the final id. If no call is made (all input ids
    ''' parse to 0), it shows the availability result.
    ''' </summary>
    Friend Sub hGui_ChEditMultiMute(ByVal ids() As String, chType As clsFormZoneList.ItemTypeToShow, ByVal mute As Boolean)
        '20170118
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            '20171212 Si están definidos los eventos de emergencia, el estado mute no se activa, sobre zona y canales
            If Sistema.SysStatus.SysEmg Then
                ret.Clear()
                ret.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_ERROR_NOT_EXECUTED, "state")
            Else
                If ids.Length > 0 Then
                    For i As Integer = 0 To ids.Length - 1
                        Select Case chType
                            Case clsFormZoneList.ItemTypeToShow.ChIn
                                Dim srcChId As Byte = fsParseChInId(ids(i))
                                If srcChId > 0 Then
                                    ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceMute(srcChId, mute, False)
                                End If
                            Case clsFormZoneList.ItemTypeToShow.ChOut
                                ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetOutputMute(CUShort(ids(i)), mute, False)
                        End Select
                    Next
                End If
            End If
            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Turns the equalizer on or off for one input or output. A reload is requested only when the
    ''' state is not 1.
    ''' </summary>
    Friend Sub hGui_ChEditEq(ByVal id As String, chType As clsFormZoneList.ItemTypeToShow, ByVal eq As Boolean)
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim srcChId As Byte = fsParseChInId(id)
                    If srcChId > 0 Then
                        ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceEqualizer(srcChId, eq, True)
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetOutputEqualizer(CUShort(id), eq, True)
            End Select
            If ret("state") <> 1 Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    '20150908
    Friend Sub hGui_ChInEditLSE(ByVal id As String, ByVal lse As Boolean)
        ' Input channels only. The id goes through fsParseChInId, and 0 skips the call, so the
        ' availability result is what gets shown.
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            Dim srcChId As Byte = fsParseChInId(id)
            If srcChId > 0 Then
                ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetSourceEnhancer(srcChId, lse, True)
            End If
            If ret("state") <> 1 Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' The loudness value is passed through as the given string, with no conversion here.
    ''' </summary>
    Friend Sub hGui_ChOutEditLoud(ByVal id As String, ByVal loud As String)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo).DLLReference.foSetOutputLoudness(CUShort(id), loud, True)
            If ret("state") <> 1 Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Marks or unmarks one output as a spare channel on the device that owns it. With an empty
    ''' devkey, ids above the master's OutputCount are searched in the flexnet slave ranges. A
    ''' devkey other than the master's key names the extension directly. Otherwise the master is
    ''' used. Extension channels are rebased: global 20 on an extension starting at 17 becomes 4.
    ''' </summary>
    Friend Sub hGui_ChOutEditSetAsSpareChannel(ByVal chId As String, ByVal enable As Boolean, ByVal devkey As String)
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            Dim discardChange As Boolean = False
            Dim extension As NEOExtension = Nothing
            Dim selectedNeo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo)
            Dim eqChId As UInt16 = 0
            eqChId = CUShort(chId)
            If devkey = String.Empty Then
                If eqChId > selectedNeo.OutputCount Then
                    With selectedNeo.DLLReference.NeoConfig
                        For i As Integer = 0 To .flexnetSlaves.Length - 1
                            If eqChId >= .flexnetSlaves(i).firstOutputId And eqChId <= .flexnetSlaves(i).firstOutputId + .flexnetSlaves(i).outputsCount - 1 Then
                                extension = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(i).id)
                                Exit For
                            End If
                        Next
                    End With
                End If
            ElseIf selectedNeo.Key <> devkey Then
                extension = DirectCast(Sistema.getEquipment(devkey), NEOExtension)
            End If

            If enable Then
                Dim zoneId As UInt16 = 0
                ' The zone check reads the master's output table with the global channel number,
                ' for extension channels as well.
                zoneId = selectedNeo.DLLReference.NeoConfig.zm.outputs(CInt(chId - 1)).zone
                If zoneId <> 0 Then
                    ' If the output belongs to a zone, the user must confirm. Yes clears zoneId so
                    ' the change goes ahead. No sets discardChange, so nothing is sent.
                    If foShowYesNoDialog(String.Format(My.Resources.AvisoCanalAsignadoZona, CUShort(chId), zoneId), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = Windows.Forms.DialogResult.Yes Then
                        zoneId = 0
                    Else
                        discardChange = True
                    End If
                End If
                If zoneId = 0 Then
                    If extension Is Nothing Then
                        ret = selectedNeo.DLLReference.foSetOutputAsBackup(eqChId)
                    Else

                        Dim idChSource As UInt16 = CUShort(eqChId - extension.FirstOutputChannelId + 1) '20170419
                        ret = extension.DLLReference.foSetOutputAsBackup(idChSource)
                        If Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                            ' In StandAlone mode the master's own copy is also marked with the
                            ' global number. That call's result is not checked or shown.
                            selectedNeo.DLLReference.foSetOutputAsBackup(eqChId)
                        End If
                    End If
                End If
            Else
                If extension Is Nothing Then
                    ret = selectedNeo.DLLReference.foSetClearBackupChannel(eqChId, False)
                Else
                    ret = extension.DLLReference.foSetClearBackupChannel(CUShort(eqChId - extension.FirstOutputChannelId + 1), False)
                    If Sistema.WorkMode = Sys.WorkingMode.StandAlone Then
                        selectedNeo.DLLReference.foSetClearBackupChannel(eqChId, False)
                    End If
                End If
            End If
            ' A discarded change also forces a reload, so the view goes back to the device state.
            If ret("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.StandAlone Or discardChange Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If

            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' spareChId is either the "none" resource text, which gives spare 0 and clears the link, or a
    ''' channel label whose channel resource word is removed to leave the number. The owning device
    ''' is found as in hGui_ChOutEditSetAsSpareChannel, and for an extension both canal and spare
    ''' are rebased to its numbering.
    ''' </summary>
    Friend Sub hGui_ChOutEditSpareChannel(ByVal chId As String, ByVal spareChId As String, ByVal devkey As String)
        Dim ret As Collection = fcCheckNeoMasterAvailable()
        If ret("state") = API_RESULT.OK Then
            Dim spare As UInt16 = 0
            Dim canal As UInt16 = 0
            canal = CUShort(chId)
            If spareChId <> My.Resources.Ninguno Then spare = CUShort(spareChId.Replace(My.Resources.Canal, ""))
            Dim selectedNeo = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo)
            Dim extension As NEOExtension = Nothing
            Dim extOutCountFirstId As UInt16 = 0

            If devkey = String.Empty Then
                If canal > selectedNeo.OutputCount Then
                    With selectedNeo.DLLReference.NeoConfig
                        For i As Integer = 0 To .flexnetSlaves.Length - 1
                            If canal >= .flexnetSlaves(i).firstOutputId And canal <= (.flexnetSlaves(i).firstOutputId + .flexnetSlaves(i).outputsCount) - 1 Then
                                extension = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(i).id)
                                Exit For
                            End If
                        Next
                    End With
                End If
            ElseIf selectedNeo.Key <> devkey Then
                extension = DirectCast(Sistema.getEquipment(devkey), NEOExtension)
            End If

            If extension Is Nothing Then
                ' The master keeps global numbering, so its base is 1 and no rebasing happens.
                extOutCountFirstId = 1
            Else
                extOutCountFirstId = CUShort(extension.FirstOutputChannelId)
                canal = CUShort(canal - extOutCountFirstId + 1)
                If spare > 0 Then
                    spare = CUShort(spare - extOutCountFirstId + 1)
                End If
            End If

            ' Spare 0 removes the backup link. The result of that call is not checked and no
            ' dialog is shown, but the list always reloads.
            If spare = 0 Then
                If extension Is Nothing Then
                    selectedNeo.DLLReference.foSetBackupChannel(canal, spare, True)
                    frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                Else
                    extension.DLLReference.foSetBackupChannel(canal, spare, True)
                    frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                End If
            Else
                If extension Is Nothing Then
                    ' A spare that already belongs to a zone is refused: the user sees its zone
                    ' number as "0000" and nothing is sent. Extensions are checked in their own
                    ' zm_ex table with the rebased spare index.
                    If selectedNeo.DLLReference.NeoConfig.zm.outputs(spare - 1).zone <> 0 Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.ErrorCanalReservaOcupado & " " & selectedNeo.DLLReference.NeoConfig.zm.outputs(spare - 1).zone.ToString("0000"), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                        Exit Sub
                    Else
                        ' The spare is marked as a backup output first, and the link to canal is
                        ' sent only when that step returns 1. If the marking fails, the link is
                        ' never attempted.
                        ret = selectedNeo.DLLReference.foSetOutputAsBackup(spare)
                        If ret("state") = 1 Then
                            ret = selectedNeo.DLLReference.foSetBackupChannel(canal, spare, True)
                            If ret("state") <> 1 Then
                                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                            End If
                            pShowErrorDialog(ret, "")
                        Else
                            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                            pShowErrorDialog(ret, "")
                        End If
                    End If
                Else
                    If extension.DLLReference.NeoConfig.zm_ex.outputs(spare - 1).zone_id <> 0 Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.ErrorCanalReservaOcupado & " " & extension.DLLReference.NeoConfig.zm_ex.outputs(spare - 1).zone_id.ToString("0000"), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                        Exit Sub
                    Else
                        ret = extension.DLLReference.foSetOutputAsBackup(spare)
                        If ret("state") = 1 Then
                            ret = extension.DLLReference.foSetBackupChannel(canal, spare, True)
                            If ret("state") <> 1 Then
                                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                            End If
                            pShowErrorDialog(ret, "")
                        Else
                            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                            pShowErrorDialog(ret, "")
                        End If
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "Funciones de gestión de fuentes"
#End Region

#Region "Funciones de auxiliares"
    ''' <summary>
    ''' Builds the "id:name" entries, keyed by id, that the routing handlers split on ':'. The
    ''' collection starts with "0:" and the none label, followed by zone manager sources 1..5 (the
    ''' fifth only under the rule noted below) and then the CobraNet sources with id below 101. It
    ''' is always created or emptied, so the caller gets a valid collection even when the master is
    ''' unavailable.
    ''' </summary>
    Friend Sub hGui_RequestAvailableAudioInputs(ByRef audioInputs As Collection)
        '20170322
        'Devuelve las fuentes disponibles para ser asignadas a una zona
        If audioInputs Is Nothing Then
            audioInputs = New Collection
        Else
            audioInputs.Clear()
        End If
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim eq As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo)
            Dim zalrovio As Boolean = False
            audioInputs.Add("0:" & My.Resources.Ninguna, "0")
            For i = 1 To 5
                ' Source 5 is listed only when ZALROVIO is not in use. ZALROVIO_Mode in Expand mode or any
                ' installed devicesV2 entry ends the loop before it is added.
                If i = 5 Then
                    If Sistema.WorkMode = Sys.WorkingMode.Expand And eq.DLLReference.NeoConfig.systemStatus.ZALROVIO_Mode Then
                        zalrovio = True
                    ElseIf Not eq.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing Then
                        For acs As Integer = 0 To eq.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                            If eq.DLLReference.NeoConfig.zalrovio.devicesV2(acs).installed Then
                                zalrovio = True
                                Exit For
                            End If
                        Next
                    End If
                    If zalrovio Then
                        Exit For
                    End If
                End If
                ' Sources are read by position: i = 1 reads zm.sources(0). The key is the source's
                ' own id, so a repeated id among these and the CobraNet sources would make Add
                ' throw.
                audioInputs.Add(eq.DLLReference.NeoConfig.zm.sources(i - 1).id.ToString + ":" + eq.DLLReference.NeoConfig.zm.sources(i - 1).name, CStr(eq.DLLReference.NeoConfig.zm.sources(i - 1).id))

            Next
            '20190513
            If Not eq.DLLReference.NeoConfig.zm.sources_cn Is Nothing Then
                For Each sUp As MELDAREL.Device.NEO240EN.sT_SOURCE_CN_STATUS In eq.DLLReference.NeoConfig.zm.sources_cn
                    ' Only CobraNet sources with ids 1..100 are offered; higher ids are left out
                    ' of the routing choices.
                    If sUp.id < 101 Then
                        audioInputs.Add(sUp.id.ToString + ":" + sUp.name, CStr(sUp.id))
                    End If
                Next
            End If
        End If
    End Sub

    '20150907
    Private Function fsParseChInId(ByVal id As String) As Byte
        ' Turns an input channel label into a device source number. The EMIC resource text gives
        ' 6, the MSG resource plus "1" or "2" gives 7 or 8, numeric text gives its value ("3"
        ' gives 3, and values above 255 throw), and anything else gives 0. Callers treat 0 as "no
        ' valid input channel".
        Dim chId As Byte = 0
        If id = My.Resources.EMIC Then
            chId = 6
        ElseIf id = My.Resources.MSG & "1" Then
            chId = 7
        ElseIf id = My.Resources.MSG & "2" Then
            chId = 8
        ElseIf IsNumeric(id) Then
            chId = CByte(id)
        Else
            chId = 0
        End If
        Return chId
    End Function
#End Region

#Region "Supervisión del amplificador de canal en cortocircuito"
    ''' <summary>
    ''' Turns amplifier-channel supervision on or off without first checking that the master is
    ''' available. With an empty devKey, the channel is mapped to the master or a flexnet slave by
    ''' range. A non-empty devKey names the equipment directly. A Nothing devKey leaves neDll unset,
    ''' so nothing happens.
    ''' </summary>
    Friend Sub hGui_ChOutEnableAmpChSup(ByVal devKey As String, ByVal id As String, ByVal val As Boolean)
        Dim ret As Collection = New Collection
        Dim selectedNeo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SelectedNeo)
        Dim neEquipment As IEquipment = Nothing
        Dim neDll As MELDAREL.Device.NEO240EN = Nothing
        Dim eqChId As Byte = 0
        Dim firstOutCh As Byte = 0
        If Not (devKey Is Nothing) Then
            If devKey = String.Empty Then ' se refiere a la zona
                eqChId = CByte(CUShort(id))
                If eqChId > selectedNeo.OutputCount Then

                    With selectedNeo.DLLReference.NeoConfig
                        For i As Integer = 0 To .flexnetSlaves.Length - 1
                            If eqChId >= .flexnetSlaves(i).firstOutputId And eqChId <= (.flexnetSlaves(i).firstOutputId + .flexnetSlaves(i).outputsCount) - 1 Then
                                neEquipment = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(i).id)
                                Exit For
                            End If
                        Next
                    End With
                Else
                    neEquipment = selectedNeo
                End If
            Else 'Viene informado el dispositivo, addemas pueden ser extensiones
                neEquipment = Sistema.getEquipment(devKey)
            End If
            If neEquipment.GetType = GetType(NEO) Then
                neDll = DirectCast(neEquipment, NEO).DLLReference
            ElseIf neEquipment.GetType = GetType(NEOExtension) Then
                neDll = DirectCast(neEquipment, NEOExtension).DLLReference
                firstOutCh = CByte(DirectCast(neEquipment, NEOExtension).FirstOutputChannelId)
            End If
        End If
        If Not (neDll Is Nothing) Then
            ' The channel is converted again from id, and rebased only for extensions. With
            ' FirstOutputChannelId 17 and id "20", channel 4 is sent. Ids above 255 throw in
            ' CByte.
            eqChId = CByte(id)
            If firstOutCh > 0 Then
                eqChId = CByte(eqChId - firstOutCh + 1)
            End If
            ret = neDll.foSetAmpChSupervisionEnable(val, eqChId, True)
            ' As with the other channel handlers, only a result other than 1 triggers a reload,
            ' whatever the work mode.
            If ret("state") <> 1 Then
                frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            pShowErrorDialog(ret, "")

        End If
    End Sub
#End Region

End Module

Imports System.Windows.Forms
Imports NEOc.My.Resources
Imports NEOc.clsNEOcGUI
Imports NEOc.clsFrmDialog
Imports NEOc.clsFormZoneList

''' <summary>
''' GUI handlers for zones, audio sources, input and output channels and messages. Each handler does
''' nothing unless fcCheckNeoMasterAvailable returns API_RESULT.OK. Commands go to the ACTIVE_CONTROLLER
''' equipment or to one of its extensions.
''' </summary>
Module mdlZonesAndIO

    ''' <summary>
    ''' Held for the whole of hAPI_NEOZonesDataRetrieval, so two retrieval ticks never rebuild or
    ''' update the zone list at the same time. Only the thread that acquired it can release it,
    ''' which is why acquire and release sit in the same method.
    ''' </summary>
    Friend mutProcessingZones As Threading.Mutex

    ''' <summary>
    ''' Vumeter reading is started for the routing, audio source and channel lists. A 60
    ''' subscription is started for the message list. The retrieval timer starts even when the
    ''' master is not available.
    ''' </summary>
    Friend Sub hGui_StartZoneRefresh(ByVal waitTxt As String)
        ' The wait dialog goes up before the master check, so it appears even when the check
        ' fails. Nothing in this method hides it. It stays up until a retrieval tick gets through,
        ' and the timer started at the end of this method starts in both cases.
        clsNEOcGUI.pShowWaitDialog(waitTxt, mdlOEM.STR_APP_NAME)
        ' Every handler in this module reads the master check the same way: the returned
        ' Collection holds a "state" item, which is compared with API_RESULT.OK.
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' The main and backup controllers are fetched here, not the active controller, so both
            ' start reading when both exist.
            Dim neoMain As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            ' The backup controller may be absent. The Is Nothing checks below let either
            ' controller be missing without stopping the other one.
            Dim neoEx As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
            ' Four list views share vumeter reading and the message list has its own branch. Or
            ' evaluates all four properties before testing. On a plain zone list view neither
            ' branch runs, and only the timer is started.
            If (clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsRouting Or _
                clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsAudioSourceList Or _
                clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsInputChannelsList Or _
                clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsOutputChannelsList) Then
                If Not (neoMain Is Nothing) Then
                    ' Only a controller that reports Online is asked to read vumeters. An offline
                    ' one is skipped without any message. Every startVumetersRead call in this
                    ' module passes False.
                    If neoMain.DLLReference.Online Then neoMain.DLLReference.startVumetersRead(False)
                End If
                If Not (neoEx Is Nothing) Then
                    If neoEx.DLLReference.Online Then neoEx.DLLReference.startVumetersRead(False)
                End If
            ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsMessageList Then
                If Not (neoMain Is Nothing) Then
                    ' Activating here covers the time before the first tick.
                    ' hAPI_NEOZonesDataRetrieval then renews the same 60 activation on every tick
                    ' while the message list is shown.
                    If neoMain.DLLReference.Online Then neoMain.DLLReference.AudioRecordsActivateSubscription(60)
                End If
                If Not (neoEx Is Nothing) Then
                    If neoEx.DLLReference.Online Then neoEx.DLLReference.AudioRecordsActivateSubscription(60)
                End If

            End If
        End If
        ' Each retrieval tick makes its own master check. Starting the timer even after a failed
        ' check here lets later ticks pick up a controller that becomes available.
        mdlMain.tmrNEOZonesDataRetrieval.Start()
    End Sub

    ''' <summary>
    ''' Reverses hGui_StartZoneRefresh for the current view. The timer is stopped even when the
    ''' master is not available.
    ''' </summary>
    Friend Sub hGui_StopZoneRefresh()
        ' The branch follows the view flags at the moment of the call. This should run while the
        ' view that was started is still the current one, or it cancels the wrong thing.
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Dim neoMain As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            Dim neoEx As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
            If (clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsRouting Or _
               clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsAudioSourceList Or _
                clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsInputChannelsList Or _
                clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsOutputChannelsList) Then
                If Not (neoMain Is Nothing) Then
                    ' As when starting, an offline controller is skipped, so reading started on it
                    ' while it was online is not stopped here.
                    If neoMain.DLLReference.Online Then neoMain.DLLReference.stopVumetersRead()
                End If
                If Not (neoEx Is Nothing) Then
                    If neoEx.DLLReference.Online Then neoEx.DLLReference.stopVumetersRead()
                End If
            ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsMessageList Then
                If Not (neoMain Is Nothing) Then
                    ' Cancelling here holds because the timer is stopped just below. Otherwise the
                    ' next tick would activate the subscription again while the message list is
                    ' still current.
                    If neoMain.DLLReference.Online Then neoMain.DLLReference.AudioRecordsCancelSubscription()
                End If
                If Not (neoEx Is Nothing) Then
                    If neoEx.DLLReference.Online Then neoEx.DLLReference.AudioRecordsCancelSubscription()
                End If
            End If
        End If
        ' The timer stops even when the master check fails, so no further tick runs after this
        ' call.
        mdlMain.tmrNEOZonesDataRetrieval.Stop()
    End Sub

#Region "Botones de la interfaz"

#Region "Creación/Modificación/Borrado de Zonas"

    ''' <summary>
    ''' Adds a single zone on the active controller. It follows the same pattern as the other
    ''' handlers in this region: master check, one command, a possible refresh request, then the
    ''' result dialog.
    ''' </summary>
    Friend Sub hGui_AddZone()
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Dim ret As Collection
            ' The result is another Collection whose "state" is compared with NEO_RESULT.OK. That
            ' is a different enumeration from the API_RESULT used for the master check.
            ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetAddZones(1)
            ' A failed command or PRG work mode marks the list for a full reload. In RUN a
            ' successful command does not mark it. The same rule is used by most handlers below.
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            ' The dialog call gets every result, success included, so whatever a user sees on OK
            ' is left to pShowErrorDialog.
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_AddNZones()
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' The dialog limits the count to 1 to 1024, which fits the UInt16 passed to
            ' foSetAddZones.
            If clsNEOcGUI.foShowNudValueDialog(StringResources.NumeroDeZonas, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Question, 1, 1024, "") = Windows.Forms.DialogResult.OK Then
                ' The default of 1 is never sent by itself. When the dialog value is not numeric
                ' the whole block is skipped, so no command and no dialog follow.
                Dim ZoneCount As UInt16 = 1
                If IsNumeric(clsNEOcGUI.frmDialog.nudValue.Value) Then
                    ZoneCount = Convert.ToUInt16(clsNEOcGUI.frmDialog.nudValue.Value)
                    Dim ret As Collection
                    ' The whole count goes in one foSetAddZones call. Entering 5 sends 5, not five
                    ' separate single-zone commands.
                    ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetAddZones(ZoneCount)
                    If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                        clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                    End If
                    ' As in hGui_AddZone, the result dialog follows the refresh decision and is
                    ' shown on success too.
                    mdlMain.pShowErrorDialog(ret, "")
                End If
            End If
        End If
    End Sub

    Friend Sub hGui_DeleteZones(ByVal id() As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' id.Length counts as True for any non-zero length, so an empty array sends nothing.
            If Not (id Is Nothing) AndAlso id.Length Then
                ' Numeric ids are copied in order into a growing array. The input {"3", "x", "7"}
                ' gives {3, 7}.
                Dim newId() As UInt16 = {}
                For i As Integer = 0 To id.Length - 1
                    If IsNumeric(id(i)) Then
                        ' ReDim Preserve with the current Length as the new upper bound adds
                        ' exactly one slot and keeps the existing values.
                        ReDim Preserve newId(newId.Length)
                        ' The String element is converted implicitly to UInt16. A numeric text
                        ' outside 0 to 65535, such as "-1", throws, and this handler has no error
                        ' trap.
                        newId(newId.Length - 1) = id(i)
                    End If
                Next
                ' When no entry was numeric, nothing is sent and no dialog appears.
                If newId.Length Then
                    ' All the selected zones go to the device in one foSetDeleteZone call, using
                    ' the array overload.
                    Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetDeleteZone(newId)
                    If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                        clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                    End If
                    mdlMain.pShowErrorDialog(ret, "")
                End If
            End If
        End If
    End Sub

    Friend Sub hGui_DeleteZone(ByVal id As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' CUShort throws on a non-numeric or out-of-range id, and this method has no error
            ' handler, so the exception reaches the caller. The single-value overload of
            ' foSetDeleteZone is used.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetDeleteZone(CUShort(id))
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_SetDefaultZoneConfig()
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' Nothing is sent unless the user answers Yes. A No leaves the list as it is and shows
            ' no result dialog.
            If clsNEOcGUI.foShowYesNoDialog(StringResources.AvisoConfiguracionZonasPorDefecto, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = Windows.Forms.DialogResult.Yes Then
                ' The reset is one foSetZoneManagerFactoryReset command, and its result goes
                ' through the same refresh rule as the other zone commands.
                Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetZoneManagerFactoryReset()
                If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                End If
                mdlMain.pShowErrorDialog(ret, "")
            End If
        End If
    End Sub

    Friend Sub hGui_CopyVolsPAtoVA()
        ' Errors are not raised to the caller. A failing statement is skipped and execution
        ' continues with the next one.
        On Error Resume Next

        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' Confirmation is required first, so a No returns without sending and without any
            ' dialog.
            If clsNEOcGUI.foShowYesNoDialog(StringResources.AvisoCopiarVolumenesPAaVA, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = Windows.Forms.DialogResult.Yes Then
                ' From here on res holds the command result, not the master check.
                res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetClonePAVolumesToVA()
                ' The comparison now reads the command result, because res was reassigned just
                ' above.
                If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                End If
                ' The dialog receives the reused res, which at this point holds the clone
                ' command's result.
                mdlMain.pShowErrorDialog(res, "")
            End If
        End If
    End Sub

    Friend Sub hGui_EnableAllVAvols()
        On Error Resume Next

        ' The master check result is kept in res and then overwritten by the command result. One
        ' variable serves both stages, as in hGui_CopyVolsPAtoVA.
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' Unlike copying PA volumes to VA, enabling and disabling all VA volumes asks for no
            ' confirmation.
            res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetAllVaVolumesEnable(True)
            ' The same refresh rule applies: a failure or PRG mode marks the list for reload.
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_DisableAllVAvols()
        On Error Resume Next

        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' This is the same call as in hGui_EnableAllVAvols but with False. Both handlers send
            ' one command for every VA volume at once rather than one command per zone.
            res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetAllVaVolumesEnable(False)
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            ' The dialog shows the result of foSetAllVaVolumesEnable, because res was reassigned.
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub


#End Region

#Region "Editor de Zonas"

    ''' <summary>
    ''' Builds the two lists for the zone channel editor. chs gets every non-spare output of the
    ''' active controller, and chsZone gets those assigned to the given zone. Each entry is a
    ''' five-string array keyed by the plain output id, and both collections come back through the
    ''' ByRef arguments.
    ''' </summary>
    Friend Sub hGui_RequestZoneOutputChannels(ByVal id As String, ByRef chs As Collection, ByRef chsZone As Collection)
        ' A non-numeric id leaves zoneId 0, and then chsZone stays empty.
        Dim zoneId As UInt16 = 0
        If IsNumeric(id) Then
            zoneId = CUShort(id)
        End If
        ' Existing collections are cleared rather than replaced, so references the caller already
        ' holds see the new content.
        If chs Is Nothing Then chs = New Collection
        If chsZone Is Nothing Then chsZone = New Collection
        chs.Clear()
        chsZone.Clear()

        ' When the master check fails, both collections come back empty but not Nothing, so the
        ' caller can enumerate them safely.
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Dim equip As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            Dim equipEx As NEOExtension = Nothing
            Dim item() As String = {}
            Dim chZone As String = String.Empty
            Dim tmp As String = String.Empty
            ' zm.outputs of the active controller holds the master's outputs and the extension
            ' outputs in one array. The device label for each index is chosen further down.
            For i As Integer = 0 To equip.DLLReference.NeoConfig.zm.outputs.Length - 1
                With equip.DLLReference.NeoConfig.zm.outputs(i)
                    chZone = String.Empty
                    ' A zone value of 0 leaves chZone empty. A non-zero value that matches no zone
                    ' in zm.zones also leaves it empty.
                    If .zone Then
                        ' The zone is found by a linear search of zm.zones for each output, so the
                        ' work grows with outputs times zones.
                        For j As Integer = 0 To equip.DLLReference.NeoConfig.zm.zones.Length - 1
                            If equip.DLLReference.NeoConfig.zm.zones(j).id = .zone Then
                                ' The zone label is the four-digit zone id, a space and the zone
                                ' name. Zone 7 "Hall" gives "0007 Hall".
                                chZone = String.Format("{0:0000}", equip.DLLReference.NeoConfig.zm.zones(j).id) & " " & equip.DLLReference.NeoConfig.zm.zones(j).name
                                Exit For
                            End If
                        Next
                    End If
                    ' Outputs below deviceInfo.outputsCount belong to the master. Higher indices
                    ' take their device label from the matching flexnet slave.
                    If i < equip.DLLReference.NeoConfig.deviceInfo.outputsCount Then
                        ' For a master with Id 1 the label starts "0001 - ", followed by the
                        ' Model, " _ " and the IP.
                        tmp = equip.Id.ToString("0000") & " - " & equip.Model & " _ " & equip.IP
                    ElseIf Not (equip.DLLReference.NeoConfig.flexnetSlaves Is Nothing) Then
                        For j As Integer = 0 To equip.DLLReference.NeoConfig.flexnetSlaves.Length - 1
                            ' The first slave whose bound exceeds i is taken. A slave with
                            ' firstOutputId 9 and 16 outputs has the bound 9 + 16 - 1 = 24, so
                            ' indices below 24 that reach this loop match it.
                            If i < (equip.DLLReference.NeoConfig.flexnetSlaves(j).firstOutputId + equip.DLLReference.NeoConfig.flexnetSlaves(j).outputsCount) - 1 Then
                                ' The extension is looked up by the slave's flexnet id, and its
                                ' FlexnetId, Model and IP form the label.
                                equipEx = Sistema.getEquipmentNEOextensionByFlexnetId(equip.DLLReference.NeoConfig.flexnetSlaves(j).id)
                                tmp = equipEx.FlexnetId.ToString("0000") & " - " & equipEx.Model & " _ " & equipEx.IP
                                Exit For
                            End If
                        Next
                    End If
                    ' Row layout: four-digit id, "Id - Model _ IP" device label, name, "A" plus
                    ' the four-digit id, zone label. Collection keys are the plain id, and a
                    ' repeated id makes Add throw ArgumentException.
                    item = {.id.ToString("0000"), tmp, .name, "A" & String.Format("{0:0000}", .id), chZone}
                    ' Spare (backup) channels are left out of the assignable list, but they still
                    ' appear in chsZone when they are assigned to the zone.
                    If Not .isBackupCh Then chs.Add(item, .id.ToString)
                    ' The same item array instance goes into both collections, so an output
                    ' assigned to the zone shares one array between chs and chsZone.
                    If zoneId > 0 And .zone = zoneId Then chsZone.Add(item, .id.ToString)
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the OV lists for the zone editor. ovs gets every OV of the master and its flexnet
    ''' slaves, and ovsZone gets those assigned to the given zone. The OV numbers are one running
    ''' sequence across the devices, and both collections come back through the ByRef arguments.
    ''' </summary>
    Friend Sub hGui_RequestZoneOutputOverrides(ByVal id As String, ByRef ovs As Collection, ByRef ovsZone As Collection)
        Dim zoneId As UInt16 = 0
        If IsNumeric(id) Then
            zoneId = CUShort(id)
        End If
        If ovs Is Nothing Then ovs = New Collection
        If ovsZone Is Nothing Then ovsZone = New Collection
        ovs.Clear()
        ovsZone.Clear()

        ' A failed master check returns both collections empty, as in
        ' hGui_RequestZoneOutputChannels.
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Dim equip As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            Dim equipEx As NEOExtension = Nothing
            Dim item() As String = {}
            Dim chZone As String = String.Empty
            ' OV numbers run on from the master's OVs into each flexnet slave's OVs, in
            ' flexnetSlaves order. With 8 master outputs and a 16-output slave, the master has
            ' OV0001 to OV0008 and the slave OV0009 to OV0024. hGui_ZoneEditOverrides counts the
            ' same way, so both orders must stay in step.
            Dim count As Integer = 1

            ' Inside this With, ioPins.ov and zm.zones refer to the active controller. The master
            ' pass reads the first deviceInfo.outputsCount entries of ioPins.ov.
            With equip.DLLReference.NeoConfig

                For i As Integer = 0 To .deviceInfo.outputsCount - 1
                    chZone = String.Empty
                    ' A zoneId of 0 means the OV belongs to no zone, and its zone label stays
                    ' empty.
                    If .ioPins.ov(i).zoneId Then
                        For j As Integer = 0 To .zm.zones.Length - 1
                            If .zm.zones(j).id = .ioPins.ov(i).zoneId Then
                                chZone = String.Format("{0:0000}", .zm.zones(j).id) & " " & .zm.zones(j).name
                                Exit For
                            End If
                        Next
                    End If
                    ' Row layout: four-digit OV number, device label, empty name, "OV" plus the
                    ' number, zone label.
                    item = {count.ToString("0000"), String.Format("{0:0000}", equip.Id) & " - " & equip.Model & " _ " & equip.IP, "", "OV" & String.Format("{0:0000}", count), chZone}
                    ' The key is the unpadded count ("1"), while the first field is padded
                    ' ("0001"). hGui_ZoneEditOverrides matches selections against the padded form.
                    ovs.Add(item, count.ToString)
                    ' This is the same test as for channels. With zoneId 0 nothing goes into
                    ' ovsZone.
                    If zoneId > 0 And .ioPins.ov(i).zoneId = zoneId Then ovsZone.Add(item, count.ToString)

                    count += 1
                Next

                ' Slave OVs are read from each extension's own ioPins.ov with the local index o.
                ' Their zone labels still come from the master's zm.zones.
                For i As Integer = 0 To .flexnetSlaves.Length - 1
                    ' The extension is found by flexnet id. Its FlexnetId, Model and IP make the
                    ' device label of every OV on that slave.
                    equipEx = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(i).id)
                    For o As Integer = 0 To .flexnetSlaves(i).outputsCount - 1
                        chZone = String.Empty
                        If equipEx.DLLReference.NeoConfig.ioPins.ov(o).zoneId Then
                            For j As Integer = 0 To .zm.zones.Length - 1
                                If .zm.zones(j).id = equipEx.DLLReference.NeoConfig.ioPins.ov(o).zoneId Then
                                    chZone = String.Format("{0:0000}", .zm.zones(j).id) & " " & .zm.zones(j).name
                                    Exit For
                                End If
                            Next
                        End If
                        ' Extension rows use FlexnetId in the label where master rows use the
                        ' equipment Id.
                        item = {count.ToString("0000"), String.Format("{0:0000}", equipEx.FlexnetId) & " - " & equipEx.Model & " _ " & equipEx.IP, "", "OV" & String.Format("{0:0000}", count), chZone}
                        ovs.Add(item, count.ToString)
                        ' Membership is tested against the extension's own OV zone assignment,
                        ' with the local index o.
                        If zoneId > 0 And equipEx.DLLReference.NeoConfig.ioPins.ov(o).zoneId = zoneId Then ovsZone.Add(item, count.ToString)

                        ' count keeps running across slaves. The first OV of the second slave
                        ' continues directly after the last OV of the first.
                        count += 1
                    Next
                Next

            End With
        End If
    End Sub

    Friend Sub hGui_ZoneEditRouting(ByVal id As String, ByVal source As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' source is an "id:name" entry as built by hGui_RequestAvailableAudioInputs, so
            ' "3:Name" routes source 3 and "0:..." routes none. Ids above 255 do not fit the Byte.
            Dim auSource As Byte = source.Split(CChar(":"))(0)
            ' The zone id is passed as the raw String, and the Byte source id comes from the
            ' "id:name" prefix.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetZoneRoute(id, auSource, False)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            ' The result dialog follows the usual refresh decision.
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_MultiZoneEditRouting(ByVal ids() As String, ByVal source As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' Every selected zone gets the same source. A source entry "4:Name" routes source 4 to
            ' all of them.
            Dim auSource As Byte = source.Split(CChar(":"))(0)
            ' These empty initial arrays are replaced by the ReDim statements below.
            Dim zns() As UInt16 = {}
            Dim sces() As Byte = {}
            ' Zone and source arrays are parallel and the same length, and every zone gets the
            ' same source. An empty ids array gives zero-length arrays.
            ReDim zns(ids.Length - 1)
            ' An empty ids array gives an upper bound of -1, which in VB creates a zero-length
            ' array, so an empty pair is sent.
            ReDim sces(ids.Length - 1)
            For i As Integer = 0 To ids.Length - 1
                ' A non-numeric zone id makes CUShort throw. This handler has no error trap, so
                ' the exception reaches the caller.
                zns(i) = CUShort(ids(i))
                sces(i) = auSource
            Next
            ' All zones are routed by one foSetZoneMultiRoute call with the two parallel arrays,
            ' not one command per zone.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetZoneMultiRoute(zns, sces, False)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_ZoneEditNameDesc(ByVal id As String, ByVal name As String, ByVal desc As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' The validated strings, not the raw input, are what foSetZoneExtraInfo receives.
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)
            ' The zone id goes as the raw String and is converted on the way in.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetZoneExtraInfo(id, name, desc)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_ZoneEditChannels(ByVal id As String, ByVal chs() As String)
        On Error Resume Next

        ' Under Resume Next, a non-numeric id makes this conversion fail and zoneId keeps its 0.
        ' The clear and add calls below then target zone 0.
        Dim zoneId As UInt16 = CUShort(id)

        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' The channel list is checked against the active controller's zm.outputs, the same
            ' array that hGui_RequestZoneOutputChannels lists from.
            Dim equip As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            ' The zone's channels are cleared first and then rebuilt from chs, so chs must hold
            ' the full wanted set, not only additions.
            equip.DLLReference.foSetClearZoneChannels(zoneId)
            ' The valid ids are gathered in a growing array, one ReDim Preserve per match, in the
            ' order they appear in chs.
            Dim values() As UInt16 = {}
            ' Each requested id is searched for in every output until a match is found, so the
            ' work grows with requested ids times outputs.
            For i As Integer = 0 To chs.Length - 1
                For j As Integer = 0 To equip.DLLReference.NeoConfig.zm.outputs.Length - 1
                    ' Ids that match no configured output are dropped before sending.
                    If equip.DLLReference.NeoConfig.zm.outputs(j).id = CByte(chs(i)) Then
                        ReDim Preserve values(values.Length)
                        ' The id is compared as a Byte but kept as a UInt16 for sending.
                        values(values.Length - 1) = CUShort(chs(i))
                        Exit For
                    End If
                Next
            Next
            ' The result of the clear step is not kept. Only this result decides the refresh and
            ' the dialog.
            res = equip.DLLReference.foSetAddChToZone(zoneId, values)
            ' The editor closes before the result is shown, whether the command succeeded or not.
            clsNEOcGUI.frmMain.viewProps.viewZoneList.pCloseZoneEditor()
            ' res now holds the foSetAddChToZone result, so this test does not see a failed clear.
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(res, "")
        Else
            ' Unlike most handlers, a failed master check here shows its result dialog instead of
            ' returning silently.
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_ZoneEditOverrides(ByVal id As String, ByVal ovs() As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then


            ' The zone id is converted only after the master check passes. A non-numeric id
            ' throws, because this handler has no error trap.
            Dim zoneId As UInt16 = CUShort(id)
            ' tmp records whether the OV at the current count is among the selected numbers.
            Dim tmp As Boolean = False
            Dim equip As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            Dim equipEx As NEOExtension = Nothing
            ' Numbering starts at 1 and advances per OV in the same order as
            ' hGui_RequestZoneOutputOverrides. That keeps the number a user picked pointed at the
            ' same OV.
            Dim count As Integer = 1

            With equip.DLLReference.NeoConfig
                ' res is reused as the result and seeded with OK, so a pass that changes nothing
                ' still reports OK.
                res.Clear()
                res.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.OK, "state")
                ' The master pass covers deviceInfo.outputsCount OVs. OV index i is sent as OV
                ' number i + 1.
                For i As Integer = 0 To .deviceInfo.outputsCount - 1
                    tmp = False
                    ' Selected OVs arrive as four-digit numbers, "0001" onward, counted as in
                    ' hGui_RequestZoneOutputOverrides.
                    If Array.IndexOf(ovs, String.Format("{0:0000}", count)) >= 0 Then tmp = True
                    ' A selected OV is assigned to the zone. An unselected OV is released (0) only
                    ' if it belonged to this zone, so OVs of other zones are left alone.
                    If tmp Then
                        ' CByte means an OV number above 255 throws. Each OV on a device takes its
                        ' own command.
                        res = equip.DLLReference.foSetOvZoneAssignation(CByte(i + 1), zoneId)
                    ElseIf Not tmp And .ioPins.ov(i).zoneId = CUShort(id) Then
                        ' Sending 0 as the zone releases the OV. The other branch assigns it to
                        ' zoneId.
                        res = equip.DLLReference.foSetOvZoneAssignation(CByte(i + 1), 0)
                    End If
                    ' The first failed assignment stops the pass. Later OVs keep their previous
                    ' assignment.
                    If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then Exit For
                    ' count advances only after a successful step. When neither branch sends
                    ' anything, res keeps the last OK and the loop goes on.
                    count += 1
                Next

                ' The slave pass runs only when the master pass ended OK and slaves exist.
                If res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK And Not (.flexnetSlaves Is Nothing) Then
                    For i As Integer = 0 To .flexnetSlaves.Length - 1
                        ' Each slave's extension is found by flexnet id. Its OVs are addressed
                        ' through its own DLLReference.
                        equipEx = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(i).id)
                        If Not (equipEx Is Nothing) Then
                            For o As Integer = 0 To .flexnetSlaves(i).outputsCount - 1
                                tmp = False
                                If Array.IndexOf(ovs, String.Format("{0:0000}", count)) >= 0 Then tmp = True
                                If tmp Then
                                    ' On an extension, foSetOvZoneAssignation takes the OV number
                                    ' local to that extension, starting at 1.
                                    res = equipEx.DLLReference.foSetOvZoneAssignation(CByte(o + 1), zoneId)
                                ElseIf Not tmp And equipEx.DLLReference.NeoConfig.ioPins.ov(o).zoneId = CUShort(id) Then
                                    ' The released OV is chosen by the extension's own record of
                                    ' which zone holds it.
                                    res = equipEx.DLLReference.foSetOvZoneAssignation(CByte(o + 1), 0)
                                End If
                                If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then Exit For
                                count += 1
                            Next
                        End If
                        ' This passes an inner failure out to the slave loop, so no later slave is
                        ' touched.
                        If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then Exit For
                    Next
                End If
            End With

            ' The editor closes whether or not every assignment succeeded.
            clsNEOcGUI.frmMain.viewProps.viewZoneList.pCloseZoneEditor()
            clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()                   ' Aunque se ha modificado la lista de ovs hay que refrescar todo
            mdlMain.pShowErrorDialog(res, "")
        Else
            ' A failed master check shows its result without closing the editor.
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_ZoneEditVolume(ByVal id As String, ByVal vol As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' The unit suffix StringResources.DecibeliosAbr is stripped before conversion. The
            ' number must fit a signed byte, -128 to 127, or CSByte throws.
            Dim volume As SByte = CSByte(vol.Replace(StringResources.DecibeliosAbr, ""))
            ' The zone id goes as a String with the SByte level.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetZoneVolume(id, volume, False)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>
    ''' Sends a zone's VA enable flag and VA level together in one foSetZoneVolumeVA call.
    ''' </summary>
    Friend Sub hGui_ZoneEditVolumeVA(ByVal id As String, ByVal enable As Boolean, ByVal vol As String)
        ' A missing id returns before the master check, so no dialog is shown.
        If id Is Nothing Then Exit Sub
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' An empty VA volume is sent as 0.
            If vol = String.Empty Then vol = "0"
            ' After the suffix is removed, the text must be a whole number in the SByte range, or
            ' CSByte throws.
            Dim volume As SByte = CSByte(vol.Replace(StringResources.DecibeliosAbr, ""))
            ' Unlike foSetZoneVolume above, this call passes True as its last argument.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetZoneVolumeVA(id, enable, volume, True)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_ZoneEditDisarm(ByVal id As String, ByVal dis As Boolean)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' Disarming is sent with the raw String id and the flag from the caller, and the usual
            ' refresh rule follows.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetZoneDisarm(id, dis, False)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_ZoneEditMute(ByVal id As String, ByVal mute As Boolean)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' The single-zone mute passes True as its last argument, while the multi-zone loop
            ' below passes False on every call.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetZoneMute(id, mute, True)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_ZoneEditMultiMute(ByVal ids() As String, ByVal mute As Boolean)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' During a system emergency nothing is sent and the result is
            ' ERROR_unavilable_in_sys_emg.
            If Sistema.SysStatus.SysEmg Then
                ' The master check result is cleared and reused to carry the emergency state into
                ' the dialog.
                res.Clear()
                res.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.ERROR_unavilable_in_sys_emg, "state")
            Else
                ' ids.Length is used as a Boolean, so an empty array sends nothing and still
                ' reports OK.
                If ids.Length Then
                    For i As Integer = 0 To ids.Length - 1
                        If IsNumeric(ids(i)) Then
                            ' Individual mute results are ignored, and the whole request reports
                            ' OK. Non-numeric ids are skipped.
                            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetZoneMute(CUShort(ids(i)), mute, False)
                        End If
                    Next
                End If
                ' The OK is written after the loop whatever the individual calls returned.
                res.Clear()
                res.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.OK, "state")
            End If

            ' The list is reloaded after every multi-mute, whatever the result and work mode.
            clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_AudioSourceEditNameDesc(ByVal id As String, ByVal name As String, ByVal desc As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)
            ' CByte limits source ids to 0 to 255. A non-numeric or larger id throws, because this
            ' handler has no error trap.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceExtraInfo(CByte(id), name, desc)
            ' A failure or PRG mode refreshes the zone list and also the separate sources list
            ' view.
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                ' Both the zone list and the CobraNet sources list are reloaded.
                clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_AudioSourceEditVolume(ByVal id As String, ByVal vol As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Dim volume As SByte = CSByte(vol.Replace(StringResources.DecibeliosAbr, ""))
            ' The source id is converted with CUShort here, while the name handler uses CByte.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceVolume(CUShort(id), volume, True)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_AudioSourceEditVolumeVA(ByVal id As String, ByVal enable As Boolean, ByVal vol As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' Unlike the zone VA handler, an empty vol is not replaced by "0" here, and CSByte
            ' throws on an empty string.
            Dim volume As SByte = CSByte(vol.Replace(StringResources.DecibeliosAbr, ""))
            ' The enable flag and level go together in one foSetSourceVolumeVA call.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceVolumeVA(CUShort(id), enable, volume, True)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_AudioSourceEditMute(ByVal id As String, ByVal mute As Boolean)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' The mute flag goes with the UInt16 source id, and True is passed as the last
            ' argument.
            Dim ret As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceMute(CUShort(id), mute, True)
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

#End Region

#Region "Editor de Canales"

    ''' <summary>
    ''' Fills eqBands with one row per band, bands 1 to 7, keyed "1" to "7", for the equalizer
    ''' editor. Input channels read adau.inProc of the active controller. Output channels read
    ''' adau.outProc of whichever equipment owns the global output id.
    ''' </summary>
    Friend Sub hGui_RequestChEqBands(ByVal id As String, ByVal type As clsFormZoneList.ItemTypeToShow, ByRef eqBands As Collection)
        ' Any failing statement below is skipped, so a failed row is left out instead of being
        ' reported.
        On Error Resume Next

        ' A new Collection always replaces the caller's reference. Other request methods clear the
        ' existing one instead, so any reference held elsewhere keeps its old rows.
        eqBands = New Collection
        Dim res As Collection = fcCheckNeoMasterAvailable()
        Dim eqBar As Integer = 0
        Dim coef() As Single = Nothing
        If res("state") = mdlMain.API_RESULT.OK Then
            Select Case type
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    With Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                        Dim index As UInt16 = 0
                        ' The inProc index is zero-based and lines up with fsParseChInId minus 1:
                        ' EMIC is 5, MSG1 is 6, MSG2 is 7, and channel n is n - 1.
                        If id = StringResources.EMIC Then
                            index = 5
                        ElseIf id = StringResources.MSG & "1" Then
                            index = 6
                        ElseIf id = StringResources.MSG & "2" Then
                            index = 7
                        Else
                            index = CUShort(id) - 1
                        End If
                        ' index is a UInt16, so the lower test always holds and only the upper
                        ' bound of 7 restricts it. An id of "9" gives 8 and returns with eqBands
                        ' empty.
                        If Not (index >= 0 And index <= 7) Then Exit Sub
#Disable Warning BC42016 ' Conversión implícita de 'UInt16' a 'Byte'.
                        ' inProc is read by the zero-based index worked out above. EMIC reads
                        ' inProc(5).
                        With .DLLReference.NeoConfig.adau.inProc(index)
#Enable Warning BC42016 ' Conversión implícita de 'UInt16' a 'Byte'.
                            ' Exactly seven bands are read, eq_bar(0) to eq_bar(6), and each row
                            ' is numbered one higher.
                            For i As Integer = 0 To 6
                                With .eq_bar(i)
                                    If .enable Then
                                        ' The band's type is turned into a position in
                                        ' COMBO_EQ_FILTERS_VALUES. That position then picks the
                                        ' filter name from COMBO_CH_IN_EQ_FILTERS.
                                        eqBar = Array.IndexOf(COMBO_EQ_FILTERS_VALUES, .type)
                                    Else
                                        ' A disabled band is shown with the filter name at
                                        ' position 0, and its enabled flag is False.
                                        eqBar = 0
                                    End If
                                    ' The enabled flag is true only for an enabled band whose type
                                    ' is found in COMBO_EQ_FILTERS_VALUES at an index above 0.
                                    eqBands.Add(New Object() {(i + 1).ToString, COMBO_CH_IN_EQ_FILTERS(eqBar), .freq.ToString, .Q_Slope.ToString, .boost.ToString, 0, 0, 0, 0, 0, eqBar <> 0, False}, (i + 1).ToString)
                                End With
                            Next
                        End With
                    End With
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ' chId starts as the global output id. It is changed to the local number only
                    ' when an owner matches, and Exit For follows, so no later equipment sees the
                    ' changed value.
                    Dim chId As UInt16 = CUShort(id)
                    For Each equip In Sistema.Equipment
                        Dim equipRef As MELDAREL.Device.NEO240EN = Nothing
                        Dim first As UInt16
                        Dim last As UInt16
                        ' Equality of GetType matches these exact types only. Any other equipment
                        ' leaves equipRef Nothing and is skipped.
                        If equip.GetType = GetType(NEO) Then
                            equipRef = CType(equip, NEO).DLLReference
                            first = 1
                            ' For the master the range begins at 1. last is a count, so a
                            ' 24-output master covers ids 1 to 24.
                            last = CUShort(CType(equip, NEO).OutputCount)
                        ElseIf equip.GetType = GetType(NEOExtension) Then
                            equipRef = CType(equip, NEOExtension).DLLReference
                            ' An extension's range begins at FirstOutputChannelId.
                            first = CUShort(CType(equip, NEOExtension).FirstOutputChannelId)
                            last = CUShort(CType(equip, NEOExtension).OutputCount)
                        End If
                        If Not (equipRef Is Nothing) Then
                            ' Output ids are global, and last holds a count, not an end id. For an
                            ' extension with FirstOutputChannelId 25 and OutputCount 24, ids 25 to
                            ' 48 match and id 30 becomes local channel 6.
                            If chId >= first And chId <= (first + last) - 1 Then
                                chId = chId - first + 1
                                ' outProc is indexed by the zero-based local channel, so local
                                ' channel 6 reads outProc(5).
                                With equipRef.NeoConfig.adau.outProc(chId - 1)
                                    For i As Integer = 0 To 6
                                        With .eq_bar(i)
                                            If .enable Then
                                                ' Output rows take the filter name from
                                                ' COMBO_CH_OUT_EQ_FILTERS. The position found in
                                                ' COMBO_EQ_FILTERS_VALUES is the same.
                                                eqBar = Array.IndexOf(COMBO_EQ_FILTERS_VALUES, .type)
                                            Else
                                                eqBar = 0
                                            End If
                                            If Not (.coef Is Nothing) Then
                                                ' The configured coefficients are cloned, so the
                                                ' editor rows are separate from the stored
                                                ' configuration.
                                                coef = CType(.coef.Clone, Single())
                                            Else
                                                ' ReDim coef(4) gives five slots, 0 to 4, one for
                                                ' each coefficient written into the row.
                                                ReDim coef(4)
                                                ' With no stored coefficients, all five are computed
                                                ' from type, frequency, gain, boost and Q/slope.
                                                MELDAREL.Device.NEO240EN.foSetCoefEq(.type, .freq, .gain, .boost, .Q_Slope, coef)
                                            End If
                                            ' Row layout: band number, filter name, frequency,
                                            ' Q/slope, boost, five coefficients, enabled flag,
                                            ' graphic-type flag. Input rows always carry zero
                                            ' coefficients.
                                            eqBands.Add(New Object() {(i + 1).ToString, COMBO_CH_OUT_EQ_FILTERS(eqBar), .freq.ToString, .Q_Slope.ToString, .boost.ToString, coef(0).ToString("0.00000000"), coef(1).ToString("0.00000000"), coef(2).ToString("0.00000000"), coef(3).ToString("0.00000000"), coef(4).ToString("0.00000000"), eqBar <> 0, .type = MELDAREL.Device.NEO240EN.NEO240EN_EQ_TYPE_GRAPHIC}, (i + 1).ToString)
                                        End With
                                    Next
                                End With
                                ' Only the first equipment that owns the id is read.
                                Exit For
                            End If
                        End If
                    Next
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Sends the edited bands back with one foSetEqBar call per band. The firmware check is made
    ''' first, then the result dialog is shown, and the editor closes only when the last result is
    ''' OK.
    ''' </summary>
    Friend Sub hGui_SetChEqBands(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal eqBands As Collection)
        ' r carries the master check result and is later replaced by the firmware check or by each
        ' band's send result.
        Dim r As Collection = fcCheckNeoMasterAvailable()
        If r("state") = mdlMain.API_RESULT.OK Then
            ' The first argument of foSetEqBar selects the channel kind: 1 for input, 2 for
            ' output.
            Dim intChId As Byte = 0
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    intChId = 1
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    intChId = 2
            End Select
            ' The parsed id is used only by the input branch. Outputs use chOutId below, but this
            ' line still runs for them.
            Dim chId As Byte = fsParseChInId(id)

            Dim coefHasValue As Boolean = True
            ' boostValue is never changed, so every foSetEqBar call sends 0 in that position.
            Dim boostValue As Short = 0
            ' The starting value is always overwritten before it is read, on both the check path
            ' and the send path.
            Dim eqBarValue As Byte = 160
            Dim auType As Integer = 0
            Dim coefValues() As Single = Nothing
            ' configFwIsOK is cleared once and not set again. One incompatible band blocks the
            ' whole send for the channel.
            Dim configFwIsOK As Boolean = True

            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    With Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                        ' The check is made only in RUN on a connected device. If any band uses
                        ' eqBarValue 163, 164, 166, 167 or 168 while etxFwVer is below 140,
                        ' nothing is sent and the result becomes
                        ' ERROR_PARAMETER_NOT_COMPATIBLE_WITH_FW_VER.
                        If Sistema.WorkMode = Sys.WorkingMode.Online And .DLLReference.Connected Then
                            ' Each item is indexed late-bound. The check runs per band, but only a
                            ' band whose filter maps to one of the listed values can clear
                            ' configFwIsOK.
                            For Each item In eqBands
                                ' The version test sits inside the loop, so a device at 140 or
                                ' above passes every band without any mapping.
                                If .DLLReference.NeoConfig.deviceInfo.etxFwVer < 140 Then
                                    ' The rows read here use a different column order from the
                                    ' rows built by hGui_RequestChEqBands, where the filter name
                                    ' sits at item(1).
                                    auType = Array.IndexOf(COMBO_CH_IN_EQ_FILTERS, item(4))
                                    If auType <= 0 Then
                                        eqBarValue = 0
                                    Else
                                        eqBarValue = COMBO_EQ_FILTERS_VALUES(auType)
                                    End If
                                    If eqBarValue = 167 Or _
                                       eqBarValue = 166 Or _
                                       eqBarValue = 164 Or _
                                       eqBarValue = 163 Or _
                                       eqBarValue = 168 Then
                                        ' Once this is cleared, the send loop below is skipped and
                                        ' r holds the compatibility error for the dialog.
                                        configFwIsOK = False
                                        r.Clear()
                                        r.Add(mdlMain.API_RESULT.ERROR_PARAMETER_NOT_COMPATIBLE_WITH_FW_VER, "state")
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        If configFwIsOK Then
                            For Each item In eqBands
                                ' Only bands 1 to 7 are sent. item(0) is the band number and
                                ' item(4) the filter name.
                                If item(0) >= 1 And item(0) <= 7 Then
                                    ' Input filter names are looked up in COMBO_CH_IN_EQ_FILTERS.
                                    ' The output branch uses COMBO_CH_OUT_EQ_FILTERS.
                                    auType = Array.IndexOf(COMBO_CH_IN_EQ_FILTERS, item(4))

                                    ' A filter name that is not found, or one at index 0, sends
                                    ' eqBarValue 0 with no coefficients.
                                    If auType <= 0 Then
                                        ' Without a mapped filter, coefHasValue is False and
                                        ' eqBarValue is 0.
                                        coefHasValue = False
                                        eqBarValue = 0
                                    Else
                                        coefHasValue = True
                                        eqBarValue = COMBO_EQ_FILTERS_VALUES(auType)
                                    End If
                                    ' The arguments in order are: channel kind, parsed input id,
                                    ' band number, coefficient flag, mapped value, item(1) as
                                    ' UInt32, the fixed 0, item(3) as Int16, item(2) as Single,
                                    ' False, and no explicit coefficients.
                                    r = .DLLReference.foSetEqBar(intChId, chId, CByte(item(0)), coefHasValue, eqBarValue, CUInt(item(1)), boostValue, CShort(item(3)), CSng(item(2)), False, Nothing)
                                    ' Sending stops on a fault or emergency denial. Other errors
                                    ' go on to the next band, and r keeps the last result.
                                    If r("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.ERROR_command_denied_in_sys_fault Or _
                                       r("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.ERROR_command_denied_in_sys_emg Then Exit For
                                End If
                            Next
                        End If
                        ' The input branch shows its own dialog here. The output branch shows one
                        ' only when it finds the owning equipment.
                        pShowErrorDialog(r, "")
                    End With
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ' The output id starts global and is turned into a local number once its owner
                    ' is found.
                    Dim chOutId As UInt16 = CUShort(id)
                    For Each equip In Sistema.Equipment
                        Dim equipRef As MELDAREL.Device.NEO240EN = Nothing
                        Dim first As UInt16
                        Dim last As UInt16
                        If equip.GetType = GetType(NEO) Then
                            equipRef = CType(equip, NEO).DLLReference
                            first = 1
                            last = CUShort(CType(equip, NEO).OutputCount)
                        ElseIf equip.GetType = GetType(NEOExtension) Then
                            equipRef = CType(equip, NEOExtension).DLLReference
                            first = CUShort(CType(equip, NEOExtension).FirstOutputChannelId)
                            last = CUShort(CType(equip, NEOExtension).OutputCount)
                        End If
                        If Not (equipRef Is Nothing) Then
                            ' The range is inclusive. An extension starting at 25 with 24 outputs
                            ' accepts 25 to 48.
                            If chOutId >= first And chOutId <= (first + last) - 1 Then
                                ' foSetEqBar on an extension takes the local channel number.
                                ' Global 30 on an extension starting at 25 is local 6.
                                chOutId = chOutId - first + 1

                                ' Each owner has its own check, using that owner's connection
                                ' state and firmware version.
                                If Sistema.WorkMode = Sys.WorkingMode.Online And equipRef.Connected Then
                                    For Each item In eqBands
                                        If equipRef.NeoConfig.deviceInfo.etxFwVer < 140 Then
                                            auType = Array.IndexOf(COMBO_CH_OUT_EQ_FILTERS, item(4))
                                            If auType <= 0 Then
                                                eqBarValue = 0
                                            Else
                                                eqBarValue = COMBO_EQ_FILTERS_VALUES(auType)
                                            End If
                                            If eqBarValue = 167 Or _
                                               eqBarValue = 166 Or _
                                               eqBarValue = 164 Or _
                                               eqBarValue = 163 Or _
                                               eqBarValue = 168 Then
                                                configFwIsOK = False
                                                r.Clear()
                                                r.Add(mdlMain.API_RESULT.ERROR_PARAMETER_NOT_COMPATIBLE_WITH_FW_VER, "state")
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If

                                If configFwIsOK Then
                                    For Each item In eqBands
                                        If item(0) >= 1 And item(0) <= 7 Then
                                            auType = Array.IndexOf(COMBO_CH_OUT_EQ_FILTERS, item(4))

                                            If auType <= 0 Then
                                                coefHasValue = False
                                                eqBarValue = 0
                                            Else
                                                coefHasValue = True
                                                ' The value comes from the same
                                                ' COMBO_EQ_FILTERS_VALUES table used for inputs,
                                                ' found at the position from the output names.
                                                eqBarValue = COMBO_EQ_FILTERS_VALUES(auType)
                                                ' Explicit coefficients from item(5) to item(9) are
                                                ' sent only with eqBarValue 168.
                                                If eqBarValue = 168 Then
                                                    ' The five coefficients from item(5) to item(9) are
                                                    ' converted with CSng in order.
                                                    coefValues = {CSng(item(5)), CSng(item(6)), CSng(item(7)), CSng(item(8)), CSng(item(9))}
                                                End If
                                            End If
                                            ' The call goes to the owning equipment's DLLReference
                                            ' with the local channel number.
                                            r = equipRef.foSetEqBar(intChId, chOutId, CByte(item(0)), coefHasValue, eqBarValue, CUInt(item(1)), boostValue, CShort(item(3)), CSng(item(2)), False, coefValues)
                                            If r("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.ERROR_command_denied_in_sys_fault Or _
                                               r("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.ERROR_command_denied_in_sys_emg Then Exit For
                                        End If
                                    Next
                                End If
                                ' When no equipment owns the id, nothing is sent and no dialog
                                ' appears, and r still holds the master check result.
                                pShowErrorDialog(r, "")
                                ' Only the first matching owner is used.
                                Exit For
                            End If
                        End If
                    Next
            End Select
            ' The editor closes only when the last result is OK. On any error it stays open with
            ' the user's values.
            If r("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then clsNEOcGUI.frmMain.viewProps.viewZoneList.pCloseEqEditor()
        End If
    End Sub

    Private Sub pShowWaitSetEq()
        ' Shows the shared wait dialog with the equalizer text and the application name.
        clsNEOcGUI.pShowWaitDialog(StringResources.ConfigurandoEcualización, mdlOEM.STR_APP_NAME)
    End Sub

    Friend Sub hGui_ChEditNameDesc(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal name As String, ByVal desc As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' ret is set by whichever chType branch matches. The unrecognised-input case returns
            ' before ret is read.
            Dim ret As Collection = Nothing
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    ' fsParseChInId maps EMIC, MSG1 and MSG2 to 6, 7 and 8, and any other number
                    ' is used as it is.
                    Dim chId As Byte = fsParseChInId(id)
                    ' For an unrecognised input key the warning dialog is shown and nothing is
                    ' sent.
                    If chId > 0 Then
                        ' Input channels are renamed with foSetSourceExtraInfo, the same call used
                        ' for audio sources, addressed by the parsed number.
                        ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceExtraInfo(chId, name, desc)
                    Else
                        clsNEOcGUI.foShowOkDialog(StringResources.ErrorCanalIncorrecto, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ' Output channels are renamed by their global id, converted with CUShort.
                    ret = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetOutputExtraInfo(CUShort(id), name, desc)
            End Select
            ' Unlike the zone handlers, the list is reloaded only on failure, whatever the work
            ' mode.
            If ret("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(ret, "")
        End If
    End Sub

    Friend Sub hGui_ChEditVolume(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal vol As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' The level is converted before the branch is chosen, so a bad value throws for inputs
            ' and outputs alike.
            Dim volume As SByte = CSByte(vol.Replace(StringResources.DecibeliosAbr, ""))
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim chId As Byte = fsParseChInId(id)
                    If chId > 0 Then
                        ' An unrecognised input key sends nothing, and res keeps the master check
                        ' result for the dialog.
                        res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceVolume(chId, volume, True)
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ' Output volume is sent here as entered. hGui_ChOutEditOutputVolume instead
                    ' adds the zone gain.
                    res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetOutputVolume(CUShort(id), volume, True)
            End Select
            ' The list reload is requested after every volume edit, whatever the result.
            clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_ChOutEditOutputVolume(ByVal id As String, ByVal vol As String)
        ' Any error from here on jumps to ErrExit instead of skipping statements.
        On Error GoTo ErrExit

        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' The active controller's zm.outputs is indexed with the global channel id, so
            ' extension channels are found in the master's map too.
            Dim neoMain As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            Dim volIO As SByte = CSByte(vol.Replace(StringResources.DecibeliosAbr, ""))
            Dim zoneGain As SByte = 0
            Dim chZone As UInt16 = 0
            Dim s_id As UInt16 = CUShort(id)
            ' An id of 0, or one past the end of zm.outputs, makes this index fail and jumps to
            ' ErrExit.
            chZone = neoMain.DLLReference.NeoConfig.zm.outputs(s_id - 1).zone
            ' The zone is found by its id, since deleted zones leave gaps in the ids.
            If chZone Then
                For z As Integer = 0 To neoMain.DLLReference.NeoConfig.zm.zones.Length - 1
                    If neoMain.DLLReference.NeoConfig.zm.zones(z).id = chZone Then
                        ' When the channel belongs to no zone, or to a zone id that is not found,
                        ' zoneGain stays 0 and the entered level is sent unchanged.
                        zoneGain = neoMain.DLLReference.NeoConfig.zm.zones(z).gain
                        Exit For
                    End If
                Next
            End If
            ' The value sent is the entered level plus the zone gain. Entering -10 on a channel in
            ' a zone with -3 dB sends -13.
            res = neoMain.DLLReference.foSetOutputVolume(s_id, CSByte(volIO + zoneGain), True)
            ' A reload is requested after a successful send as well as after a failed one.
            clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            mdlMain.pShowErrorDialog(res, "")
        End If
        ' Exit Sub stops the normal path from falling into the error block.
        Exit Sub

' Any error, including a sum outside -128 to 127, ends here. Nothing is sent; the list is
' refreshed and the error reported.
ErrExit:
        ' A new Collection is built so that the dialog shows the invalid-operands state rather
        ' than any earlier result.
        Dim errRes As New Collection
        errRes.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.ERR_NEO240EN_INVALID_OPERANDS, "state")
        clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
        mdlMain.pShowErrorDialog(errRes, "")
    End Sub

    Friend Sub hGui_ChEditVolumeVA(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal enable As Boolean, ByVal vol As String)
        ' A missing id returns before any check or dialog.
        If id Is Nothing Then Exit Sub
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' An empty level is sent as 0, as with zone VA volumes.
            If vol = String.Empty Then vol = "0"
            Dim volume As SByte = CSByte(vol.Replace(StringResources.DecibeliosAbr, ""))
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim chId As Byte = fsParseChInId(id)
                    If chId > 0 Then
                        ' Input VA levels go through foSetSourceVolumeVA, addressed by the parsed
                        ' channel number.
                        res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceVolumeVA(chId, enable, volume, True)
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ' VA volume is never sent for output channels. The result is set to
                    ' ERROR_command_denied_in_sys_fault and shown through the error dialog.
                    res.Clear()
                    res.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.ERROR_command_denied_in_sys_fault, "state")
            End Select
            ' The list is reloaded after every VA edit, including the output case that sends
            ' nothing.
            clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_ChEditMute(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal mute As Boolean)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim chId As Byte = fsParseChInId(id)
                    If chId > 0 Then
                        ' An unrecognised input key sends nothing, and res keeps the master check
                        ' result.
                        res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceMute(chId, mute, True)
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    ' Output mute is sent by global id with True as the last argument. The
                    ' multi-mute loop passes False.
                    res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetOutputMute(CUShort(id), mute, True)
            End Select
            ' A reload is requested after every single-channel mute, whatever the result.
            clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_ChEditMultiMute(ByVal ids() As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal mute As Boolean)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' During a system emergency no channel is muted, and the emergency result is shown.
            If Sistema.SysStatus.SysEmg Then
                res.Clear()
                res.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.ERROR_unavilable_in_sys_emg, "state")
            Else
                ' An empty ids array sends nothing, and the dialog then shows the master check
                ' result.
                If ids.Length Then
                    For i As Integer = 0 To ids.Length - 1
                        Select Case chType
                            Case clsFormZoneList.ItemTypeToShow.ChIn
                                ' Each id is parsed on its own, and unrecognised input keys are
                                ' skipped without changing res.
                                Dim chId As Byte = fsParseChInId(ids(i))
                                If chId > 0 Then
                                    ' Input results also overwrite res, so only the last command
                                    ' sent is reported.
                                    res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceMute(chId, mute, False)
                                End If
                            Case clsFormZoneList.ItemTypeToShow.ChOut
                                ' res keeps only the last channel's result, so earlier failures
                                ' are not reported.
                                res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetOutputMute(CUShort(ids(i)), mute, False)
                        End Select
                    Next
                End If
            End If
            ' The list is reloaded after any multi-mute, including the emergency refusal.
            clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_ChEditEq(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal eq As Boolean)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Select Case chType
                Case clsFormZoneList.ItemTypeToShow.ChIn
                    Dim chId As Byte = fsParseChInId(id)
                    If chId > 0 Then
                        ' Input equalizers are switched with foSetSourceEqualizer on the parsed
                        ' number, and outputs by global id below.
                        res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceEqualizer(chId, eq, True)
                    End If
                Case clsFormZoneList.ItemTypeToShow.ChOut
                    res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetOutputEqualizer(CUShort(id), eq, True)
            End Select
            ' The equalizer switch reloads the list only on failure, whatever the work mode.
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_ChInEditLSE(ByVal id As String, ByVal lse As Boolean)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Dim chId As Byte = fsParseChInId(id)
            ' With an unrecognised key nothing is sent, and res keeps the OK state from the master
            ' check.
            If chId > 0 Then
                ' The enhancer flag is sent with foSetSourceEnhancer, with True as the last
                ' argument.
                res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSourceEnhancer(chId, lse, True)
            End If
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_ChOutEditLoud(ByVal id As String, ByVal loud As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' CBool accepts "True", "False" or a number. Any other text throws
            ' InvalidCastException.
            res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetOutputLoudness(CUShort(id), CBool(loud), True)
            ' As with the equalizer switch, only a failed command reloads the list.
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_ChOutEditSetAsSpareChannel(ByVal chId As String, ByVal enable As Boolean, ByVal devkey As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            ' refreshAll forces a reload when the user declines the change, even on an OK result.
            Dim refreshAll As Boolean = False
            Dim equipEx As NEOExtension = Nothing
            Dim equip As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            Dim chNum As UInt16 = 0
            ' chNum is the global output number. It is only turned into a local one at the
            ' extension call sites below.
            chNum = CUShort(chId)
            If devkey = String.Empty Then
                ' Without a device key, a global channel above the master's OutputCount is
                ' searched in the flexnet slave ranges. firstOutputId 9 with 16 outputs covers
                ' channels 9 to 24.
                If chNum > equip.OutputCount Then
                    With equip.DLLReference.NeoConfig
                        For i As Integer = 0 To .flexnetSlaves.Length - 1
                            ' The range is inclusive, from firstOutputId to firstOutputId +
                            ' outputsCount - 1.
                            If chNum >= .flexnetSlaves(i).firstOutputId And chNum <= ((.flexnetSlaves(i).firstOutputId + .flexnetSlaves(i).outputsCount) - 1) Then
                                ' When no slave range matches, equipEx stays Nothing and the
                                ' master receives the global number.
                                equipEx = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(i).id)
                                Exit For
                            End If
                        Next
                    End With
                End If
            Else
                ' With a device key, the equipment with that key is used unless it is the master
                ' itself.
                If equip.Key <> devkey Then
                    ' devkey must name either the master or a NEOExtension. Other equipment makes
                    ' CType throw, because this handler has no error trap.
                    equipEx = CType(Sistema.getEquipment(devkey), NEOExtension)
                End If
            End If
            If enable Then
                ' The zone is read from the master's zone map with the global channel id,
                ' including channels of extensions.
                Dim zoneId As UInt16 = equip.DLLReference.NeoConfig.zm.outputs(CInt(chId - 1)).zone
                ' A zone id of 0 means the channel is free and goes straight to the send below.
                If zoneId Then
                    ' A channel that belongs to a zone becomes a spare only after the user
                    ' confirms. If the user declines, nothing is sent.
                    If foShowYesNoDialog(String.Format(StringResources.AvisoCanalAsignadoZona, CUShort(chId), zoneId), mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = Windows.Forms.DialogResult.Yes Then
                        ' Resetting zoneId after a Yes lets the send below run.
                        zoneId = 0
                    Else
                        ' A declined change still reloads the list, so the view goes back to the
                        ' device state.
                        refreshAll = True
                    End If
                End If
                ' After a No, zoneId is still non-zero, so nothing is sent and res keeps the
                ' master check result.
                If zoneId = 0 Then
                    If equipEx Is Nothing Then
                        ' On the master the global and local numbers are the same.
                        res = equip.DLLReference.foSetOutputAsBackup(chNum)
                    Else
                        ' Extensions take local channel numbers. Global 30 on an extension
                        ' starting at 25 is local 6.
                        Dim localChNum As UInt16 = CUShort(chNum - equipEx.FirstOutputChannelId + 1)
                        ' This result is what the refresh test and the dialog see. The master
                        ' update in PRG below is not checked.
                        res = equipEx.DLLReference.foSetOutputAsBackup(localChNum)
                        ' In PRG the master's configuration is updated with the global id too, so
                        ' both configurations agree.
                        If Sistema.WorkMode = Sys.WorkingMode.Offline Then equip.DLLReference.foSetOutputAsBackup(chNum)
                    End If
                End If
            Else
                If equipEx Is Nothing Then
                    ' Clearing passes False as its second argument, on the master and on
                    ' extensions alike.
                    res = equip.DLLReference.foSetClearBackupChannel(chNum, False)
                Else
                    ' The extension receives its local number. Global 30 on an extension starting
                    ' at 25 is sent as 6.
                    res = equipEx.DLLReference.foSetClearBackupChannel(CUShort(chNum - equipEx.FirstOutputChannelId + 1), False)
                    ' As when setting, PRG mode also clears the spare flag in the master's
                    ' configuration by global id.
                    If Sistema.WorkMode = Sys.WorkingMode.Offline Then equip.DLLReference.foSetClearBackupChannel(chNum, False)
                End If
            End If
            ' The usual refresh rule is extended with refreshAll, so a declined confirmation
            ' reloads the list as well.
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or Sistema.WorkMode = Sys.WorkingMode.Offline Or refreshAll Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(res, "")
        End If
    End Sub

    ''' <summary>
    ''' Links output chId to a spare channel picked from the entries built by
    ''' hGui_RequestAvailableSpareChannels, or removes the link when the pick is Ninguno. The owning
    ''' equipment is resolved as in hGui_ChOutEditSetAsSpareChannel.
    ''' </summary>
    Friend Sub hGui_ChOutEditSpareChannel(ByVal chId As String, ByVal spareChId As String, ByVal devkey As String)
        Dim res As Collection = fcCheckNeoMasterAvailable()

        If res("state") = mdlMain.API_RESULT.OK Then
            Dim spareChNum As UInt16 = 0
            Dim chNum As UInt16 = 0

            ' A non-numeric chId throws here, because this handler has no error trap.
            chNum = CUShort(chId)
            ' The spare entry is StringResources.Canal, a space and the number. After the prefix
            ' is removed, CUShort still accepts the leading space.
            If spareChId <> StringResources.Ninguno Then spareChNum = CUShort(spareChId.Replace(StringResources.Canal, ""))
            Dim equip As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            Dim equipEx As NEOExtension = Nothing
            Dim chOffset As UInt16 = 0
            Dim loopEnd As UInt16 = 0
            If devkey = String.Empty Then
                ' Global numbers above the master's OutputCount are searched in the slave ranges,
                ' as in the spare-flag handler.
                If chNum > equip.OutputCount Then
                    With equip.DLLReference.NeoConfig
                        For i As Integer = 0 To .flexnetSlaves.Length - 1
                            If chNum >= .flexnetSlaves(i).firstOutputId And chNum <= ((.flexnetSlaves(i).firstOutputId + .flexnetSlaves(i).outputsCount) - 1) Then
                                equipEx = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(i).id)
                                Exit For
                            End If
                        Next
                    End With
                End If
            Else
                If equip.Key <> devkey Then
                    ' As in the spare-flag handler, devkey must name the master or a NEOExtension.
                    equipEx = CType(Sistema.getEquipment(devkey), NEOExtension)
                End If
            End If
            If equipEx Is Nothing Then
                ' With an offset of 1, the master's numbers stay as they are in the arithmetic
                ' below.
                chOffset = 1
                loopEnd = equip.DLLReference.NeoConfig.deviceInfo.outputsCount
            Else
                chOffset = CUShort(equipEx.FirstOutputChannelId)
                loopEnd = CUShort(equipEx.OutputCount)
                ' On an extension, both the channel and its spare are turned into local numbers
                ' before sending.
                chNum = CUShort(chNum - chOffset + 1)
                ' The spare is converted only when it is non-zero, so 0 keeps meaning no spare.
                ' Global spare 27 on an extension starting at 25 becomes local 3.
                If spareChNum > 0 Then spareChNum = CUShort(spareChNum - chOffset + 1)
            End If
            ' A spare number of 0 clears the link. The result is not checked, and the list is
            ' always reloaded.
            If spareChNum = 0 Then
                If equipEx Is Nothing Then
                    ' The clear result is discarded, and no dialog is shown for it.
                    equip.DLLReference.foSetBackupChannel(chNum, spareChNum, True)
                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                Else
                    equipEx.DLLReference.foSetBackupChannel(chNum, spareChNum, True)
                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                End If
            Else
                If equipEx Is Nothing Then
                    ' A spare that still belongs to a zone is refused, with its four-digit zone id
                    ' in the message.
                    If equip.DLLReference.NeoConfig.zm.outputs(CInt(spareChNum) - 1).zone Then
                        ' The zone id is appended with a space and four digits, so zone 12 adds "
                        ' 0012" after the ErrorCanalReservaOcupado text.
                        foShowOkDialog(StringResources.ErrorCanalReservaOcupado & (" " & equip.DLLReference.NeoConfig.zm.outputs(CInt(spareChNum) - 1).zone.ToString("0000")), mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                        Exit Sub
                    Else
                        ' The candidate is first marked as a spare. The link is made only if that
                        ' step returns OK.
                        res = equip.DLLReference.foSetOutputAsBackup(spareChNum)
                        ' The link step runs only after the spare flag is set. Marking the
                        ' candidate again is part of every successful link.
                        If res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                            ' The link goes to the master with both numbers global, and True is
                            ' passed as the last argument.
                            res = equip.DLLReference.foSetBackupChannel(chNum, spareChNum, True)
                            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                            End If
                            mdlMain.pShowErrorDialog(res, "")
                        Else
                            ' When marking fails, no link is attempted, and the list is reloaded
                            ' to show the device state.
                            clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                            mdlMain.pShowErrorDialog(res, "")
                        End If
                    End If
                Else
                    ' Extensions keep their zone map in zm_ex, with zone_id instead of zone.
                    If equipEx.DLLReference.NeoConfig.zm_ex.outputs(CInt(spareChNum) - 1).zone_id Then
                        ' The occupied zone is read from zm_ex with the local spare index, so
                        ' local spare 3 reads outputs(2).
                        foShowOkDialog(StringResources.ErrorCanalReservaOcupado & (" " & equipEx.DLLReference.NeoConfig.zm_ex.outputs(CInt(spareChNum) - 1).zone_id.ToString("0000")), mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                        Exit Sub
                    Else
                        ' The extension receives the local spare number in both the mark and the
                        ' link steps.
                        res = equipEx.DLLReference.foSetOutputAsBackup(spareChNum)
                        If res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                            res = equipEx.DLLReference.foSetBackupChannel(chNum, spareChNum, True)
                            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                            End If
                            mdlMain.pShowErrorDialog(res, "")
                        Else
                            clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                            mdlMain.pShowErrorDialog(res, "")
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the source choices for zone routing. The list holds "none" first, then local sources
    ''' 1 to 5 (source 5 only without ZALROVIO), then sources_cn entries below 101. Each entry is
    ''' "id:name", keyed by the id.
    ''' </summary>
    Friend Sub hGui_RequestAvailableAudioInputs(ByRef audioInputs As Collection)
        If audioInputs Is Nothing Then
            audioInputs = New Collection
        Else
            ' An existing collection is cleared in place, so the caller's reference sees the new
            ' list.
            audioInputs.Clear()
        End If
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Dim equip As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            ' The flag is set only when i reaches 5, and it decides whether source 5 is offered.
            Dim zalrovioInstalled As Boolean = False

            ' The first entry, "0:" plus Ninguna with key "0", stands for no source. Entries are
            ' "id:name", the format hGui_ZoneEditRouting parses.
            audioInputs.Add("0:" & StringResources.Ninguna, "0")
            ' Local sources are read by position, zm.sources(0) to zm.sources(4), not by searching
            ' for their ids.
            For i As Integer = 1 To 5
                ' Local source 5 is offered only when no ZALROVIO is in use. That means ZALROVIO_Mode is
                ' off in RUN, or no devicesV2 entry is installed.
                If i = 5 Then
                    If Sistema.WorkMode = Sys.WorkingMode.Online And equip.DLLReference.NeoConfig.systemStatus.ZALROVIO_Mode Then
                        zalrovioInstalled = True
                    Else
                        ' The devicesV2 array is checked in PRG, and also in RUN when the
                        ' ZALROVIO_Mode flag is off.
                        If Not (equip.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing) Then
                            For ii As Integer = 0 To equip.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                If equip.DLLReference.NeoConfig.zalrovio.devicesV2(ii).installed Then
                                    zalrovioInstalled = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' Because 5 is the last index, Exit For here only drops source 5 and keeps
                    ' sources 1 to 4.
                    If zalrovioInstalled Then Exit For
                End If
                ' The key is the source id converted to text. Two sources with the same id would
                ' make Add throw, because this method has no error trap.
                audioInputs.Add(equip.DLLReference.NeoConfig.zm.sources(i - 1).id.ToString & ":" & equip.DLLReference.NeoConfig.zm.sources(i - 1).name, equip.DLLReference.NeoConfig.zm.sources(i - 1).id)
            Next
            If Not (equip.DLLReference.NeoConfig.zm.sources_cn Is Nothing) Then
                ' sources_cn entries are added in array order after the local ones, with the same
                ' "id:name" form.
                For Each intC In equip.DLLReference.NeoConfig.zm.sources_cn
                    ' CobraNet sources from 101 up are not offered. The zone list shows ids in
                    ' that range as remote.
                    If intC.id < 101 Then
                        audioInputs.Add(intC.id.ToString & ":" & intC.name, intC.id)
                    End If
                Next
            End If
        End If
    End Sub

    Friend Sub hGui_RequestAvailableSpareChannels(ByVal chId As String, ByVal devKey As String, ByRef spareChannels As Collection)
        ' Failures below are skipped, so a partly built list can still come back.
        On Error Resume Next

        Dim chNum As UInt16 = 0
        If spareChannels Is Nothing Then
            spareChannels = New Collection
        Else
            ' The list is cleared in place, as for the audio inputs.
            spareChannels.Clear()
        End If

        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = mdlMain.API_RESULT.OK Then
            Dim neoMain As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            Dim neoEx As NEOExtension = Nothing

            ' The "none" entry is always added first, even when chId is missing or not numeric.
            spareChannels.Add(StringResources.Ninguno, "0")
            ' When chId is missing, empty or not numeric, the list holds only "none".
            If chId Is Nothing Then Exit Sub
            If chId = String.Empty Then Exit Sub
            If Not IsNumeric(chId) Then Exit Sub

            chNum = CUShort(chId)
            If devKey = String.Empty Then
                ' An empty devKey takes the owner from the slave ranges when the number is above
                ' the master's OutputCount.
                If chNum > neoMain.OutputCount Then
                    With neoMain.DLLReference.NeoConfig
                        For i As Integer = 0 To .flexnetSlaves.Length - 1
                            If chNum >= .flexnetSlaves(i).firstOutputId And chNum <= ((.flexnetSlaves(i).firstOutputId + .flexnetSlaves(i).outputsCount) - 1) Then
                                neoEx = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(i).id)
                                Exit For
                            End If
                        Next
                    End With
                End If
            Else
                If neoMain.Key <> devKey Then
                    ' A devKey that names the master leaves neoEx Nothing, and the master's
                    ' channels are listed.
                    neoEx = CType(Sistema.getEquipment(devKey), NEOExtension)
                End If
            End If
            If Not (neoEx Is Nothing) Then
                ' devKey is either empty or the key neoEx was resolved from, so this test passes
                ' in both cases.
                If devKey = String.Empty Or devKey = neoEx.Key Then
                    ' The offset turns local positions into global numbers for display and keys.
                    Dim offset As Integer = neoEx.FirstOutputChannelId
                    Dim auGet As Integer = 0

                    ' Candidates on an extension are offered in global numbering. Local channel 1
                    ' with offset 25 is offered as channel 25.
                    For i As Integer = 1 To neoEx.OutputCount()
                        If Not (neoEx.DLLReference.NeoConfig.zm_ex.outputs Is Nothing) Then
                            ' Local channel i becomes global i + offset - 1, which is both the key
                            ' and the shown number.
                            auGet = i + offset - 1
                            ' Positions beyond zm_ex.outputs are skipped instead of read.
                            If i <= neoEx.DLLReference.NeoConfig.zm_ex.outputs.Length Then
                                If neoEx.DLLReference.NeoConfig.zm_ex.outputs(i - 1).isBackupCh Then spareChannels.Add(StringResources.Canal & " " & auGet.ToString, auGet.ToString)
                            End If
                        End If
                    Next
                End If
            Else
                If devKey = String.Empty Or devKey = neoMain.Key Then
                    ' Master channels are offered by their own number, from 1 to
                    ' deviceInfo.outputsCount.
                    For i As Integer = 1 To neoMain.DLLReference.NeoConfig.deviceInfo.outputsCount
                        If Not (neoMain.DLLReference.NeoConfig.zm.outputs Is Nothing) Then
                            ' Only channels already flagged as spare are offered as candidates.
                            If neoMain.DLLReference.NeoConfig.zm.outputs(i - 1).isBackupCh Then spareChannels.Add(StringResources.Canal & " " & i.ToString, i.ToString)
                        End If
                    Next
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Maps an input channel key to a 1-based channel number: EMIC to 6, MSG1 to 7, MSG2 to 8, and
    ''' other numbers as they are. 0 means the key was not recognised, and callers send nothing for
    ''' it.
    ''' </summary>
    Private Function fsParseChInId(ByVal id As String) As Byte
        If id = StringResources.EMIC Then           '---> Portavoz 
            Return 6
        ElseIf id = StringResources.MSG & "1" Then  '---> Msg 1 
            Return 7
        ElseIf id = StringResources.MSG & "2" Then  '---> Msg 2 
            Return 8
        ElseIf IsNumeric(id) Then
            ' A numeric id above 255 makes CByte throw OverflowException.
            Return CByte(id)
        End If
        ' An empty string is not numeric, so it also returns 0.
        Return 0
    End Function

    ''' <summary>
    ''' Turns amplifier channel supervision on or off for one output. This handler makes no master
    ''' check. The owner is resolved from devKey or from the slave ranges, and the channel is sent
    ''' as a local number.
    ''' </summary>
    Friend Sub hGui_ChOutEnableAmpChSup(ByVal devKey As String, ByVal id As String, ByVal val As Boolean)
        ' r starts empty and is replaced by the command result before it is read.
        Dim r As New Collection
        Dim neoMain As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        Dim equip As IEquipment = Nothing
        Dim equipRef As MELDAREL.Device.NEO240EN = Nothing
        ' chOutId is a Byte, so ids above 255 throw at the assignments below, because this handler
        ' has no error trap.
        Dim chOutId As Byte = 0
        Dim chOutOffset As Byte = 0

        ' With devKey Nothing no equipment is resolved, and nothing is sent or shown.
        If Not (devKey Is Nothing) Then
            If devKey = String.Empty Then
                ' With an empty devKey the global number picks the owner, in the same way as the
                ' spare-channel handlers.
                chOutId = CUShort(id)
                If chOutId > neoMain.OutputCount Then
                    With neoMain.DLLReference.NeoConfig
                        For i As Integer = 0 To .flexnetSlaves.Length - 1
                            If chOutId >= .flexnetSlaves(i).firstOutputId And chOutId <= ((.flexnetSlaves(i).firstOutputId + .flexnetSlaves(i).outputsCount) - 1) Then
                                equip = Sistema.getEquipmentNEOextensionByFlexnetId(.flexnetSlaves(i).id)
                                Exit For
                            End If
                        Next
                    End With
                Else
                    ' A number within the master's OutputCount is sent to the master unchanged.
                    equip = neoMain
                End If
            Else
                ' A given devKey picks the equipment directly.
                equip = Sistema.getEquipment(devKey)
            End If
            If equip.GetType = GetType(NEO) Then
                equipRef = CType(equip, NEO).DLLReference
            ElseIf equip.GetType = GetType(NEOExtension) Then
                equipRef = CType(equip, NEOExtension).DLLReference
                ' Only an extension gets an offset. For the master it stays 0, and no conversion
                ' happens.
                chOutOffset = CByte(CType(equip, NEOExtension).FirstOutputChannelId)
            End If
        End If

        If Not (equipRef Is Nothing) Then
            ' The id is parsed again here as a Byte, and that value is used for the offset
            ' arithmetic.
            chOutId = CByte(id)
            ' On an extension the channel is sent as a local number. Global 30 with offset 25 is
            ' local 6.
            If chOutOffset > 0 Then chOutId = CByte(chOutId - chOutOffset + 1)
            ' The flag and the local channel are sent with True as the last argument.
            r = equipRef.foSetAmpChSupervisionEnable(val, chOutId, True)
            ' Only a failure reloads the list, and the dialog follows in both cases.
            If (r("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK) Then
                clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
            End If
            mdlMain.pShowErrorDialog(r, "")
        End If
    End Sub

#End Region

#End Region


#Region "Interrogación de la API"

    ''' <summary>
    ''' Runs one retrieval tick under mutProcessingZones. After the master check, it keeps the
    ''' records subscription in line with the view. Then it takes one branch: it passes a pending
    ''' neoUpdateZones on as a reload request, rebuilds the current list when a reload is pending
    ''' and data is current, or updates zone states or vumeter levels. It ends by hiding the wait
    ''' dialog and releasing the mutex.
    ''' </summary>
    Friend Sub hAPI_NEOZonesDataRetrieval()
        ' Because of Resume Next, a failing statement anywhere below is skipped and execution
        ' carries on. This is what lets the tick still reach ReleaseMutex after an error in the
        ' middle of a rebuild.
        On Error Resume Next

        ' neoRef, the active controller, feeds every list. neoMain and neoEx, the main and backup
        ' controllers, feed the records subscription and the two message lists.
        Dim neoRef As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        Dim neoMain As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        Dim neoEx As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        ' sysReady stays True when the master check fails, but no branch runs in that case.
        Dim sysReady As Boolean = True
        ' A tick that cannot get the mutex within 1000 ms does nothing at all. It does not hide
        ' the wait dialog either, so the dialog stays up until a later tick gets through.
        If mutProcessingZones.WaitOne(1000) Then
            ' The master check is repeated on every tick, so a controller that drops out stops
            ' list updates without the timer stopping.
            Dim res As Collection = fcCheckNeoMasterAvailable()
            If res("state") = mdlMain.API_RESULT.OK Then
                ' A full rebuild is held back until OnDate reports the input/output data of the
                ' remote equipment as current. Until then the previous list stays on screen.
                sysReady = neoRef.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.DEVICE_INPUT_OUTPUT)
                ' Iniciar/Cancelar subscricción para la carga de grabaciones.
                If clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsMessageList Then
                    ' The records subscription follows the current view on every tick, so
                    ' switching views starts or cancels it without any other call.
                    neoMain.DLLReference.AudioRecordsActivateSubscription(60)
                    ' The backup controller is optional here, and a missing one is skipped.
                    If Not (neoEx Is Nothing) Then neoEx.DLLReference.AudioRecordsActivateSubscription(60)
                Else
                    ' Leaving the message list cancels on every later tick, not only once.
                    neoMain.DLLReference.AudioRecordsCancelSubscription()
                    If Not (neoEx Is Nothing) Then neoEx.DLLReference.AudioRecordsCancelSubscription()
                End If
                ' Preparar y solicitar la información en función del tipo de listado a mostrar.

                Dim recId As String = String.Empty
                ' These working values are shared by all branches and reassigned for each row, so
                ' stale values come only from fields a branch leaves unset.
                Dim devKeyNEOEx As String = String.Empty
                Dim zoneState As String = String.Empty
                ' The starting value is replaced for each zone, so it never reaches a row
                ' unchanged.
                Dim oVName As String = StringResources.NoAsignadoAbr
                Dim oVsAreDisabled As Boolean = True
                Dim oVAssigned As Byte = 0
                Dim auSourceLvl As String = String.Empty
                Dim chInForReport As Boolean = False
                Dim source As String = String.Empty
                Dim auSource As String = String.Empty
                Dim srcMute As Boolean = False
                Dim srcGain As String = String.Empty
                Dim srcGainVAenabled As Boolean = False
                Dim srcGainVA As String = String.Empty
                Dim lse As String = String.Empty
                Dim loudness As String = String.Empty
                Dim eq As String = String.Empty
                Dim description As String = String.Empty
                Dim srcMute2 As String = String.Empty
                Dim chCount As String = String.Empty
                Dim items As Collection = Nothing
                Dim itemsZone As Collection = Nothing
                Dim outsZones As Dictionary(Of String, String) = Nothing
                Dim outZone As Integer = 0
                Dim outZone_a As String = String.Empty
                Dim outZone_b As String = String.Empty

                ' Only one branch runs per tick. A pending neoUpdateZones flag is turned into a
                ' reload request, and the reload itself happens on the next tick. A full list
                ' rebuild needs fbNeedDataRefresh and sysReady together. Otherwise only states and
                ' levels are updated. In the state branch And binds tighter than Or, so it reads
                ' (zone list And VA) Or routing.
                If mdlMain.neoUpdateZones Then
                    ' A pending neoUpdateZones flag takes the whole tick, and no states or levels
                    ' are updated on it.
                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pNeedDataRefresh()
                    ' Clearing the flag here and only marking the view delays the rebuild by one
                    ' tick. The next tick sees fbNeedDataRefresh and rebuilds.
                    mdlMain.neoUpdateZones = False
                ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneList.fbNeedDataRefresh And sysReady Then
                    ' items collects the keys of the rows added in this pass. itemsZone collects
                    ' backup message keys, and both are reported at the end of the rebuild.
                    items = New Collection
                    itemsZone = New Collection
                    ' The zone list and the routing view share this rebuild. Both need zm.zones to
                    ' exist.
                    If (clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsZoneList Or clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsRouting) And Not (neoRef.DLLReference.NeoConfig.zm.zones Is Nothing) Then
                        ' Lista de zonas OK
                        Dim selected_tag As String = clsNEOcGUI.frmMain.viewProps.viewZoneList.fsGetShowItemKey
                        ' selected_id 0 means all zones. A zone number limits the rebuild to that
                        ' zone.
                        Dim selected_id As UInt16 = 0
                        ' A selected item key looks like "zn12", which gives zone 12. An empty key
                        ' leaves 0, and then every zone with id above 0 is listed.
                        If selected_tag <> String.Empty Then selected_id = CUShort(selected_tag.Replace("zn", String.Empty))
                        ' Maps a zone id to its output channel ids as four-digit numbers separated
                        ' by spaces. A zone 3 holding outputs 1 and 5 maps "3" to "0001 0005".
                        outsZones = New Dictionary(Of String, String)
                        ' Every output is visited once, and the outputs of a zone are joined in
                        ' array order.
                        For i As Integer = 0 To neoRef.DLLReference.NeoConfig.zm.outputs.Length - 1
                            outZone = neoRef.DLLReference.NeoConfig.zm.outputs(i).zone
                            If outZone <> 0 Then
                                outZone_a = outZone.ToString
                                outZone_b = neoRef.DLLReference.NeoConfig.zm.outputs(i).id.ToString("0000")
                                ' A zone seen earlier gets the new channel appended after a space.
                                ' Otherwise it gets its first entry.
                                If outsZones.ContainsKey(outZone_a) Then
                                    outZone_b = outsZones(outZone_a) & " " & outZone_b
                                    outsZones(outZone_a) = outZone_b
                                Else
                                    outsZones.Add(outZone_a, outZone_b)
                                End If

                            End If
                        Next
                        ' Zones are listed in the array order of zm.zones.
                        For Each intZ In neoRef.DLLReference.NeoConfig.zm.zones
                            ' Sleep(1) runs once for every zone in the array, shown or not, and
                            ' gives up the thread for at least 1 ms each time. With 1024 zones the
                            ' rebuild takes at least about a second.
                            Threading.Thread.Sleep(1)
                            ' Zone slots with id 0 are skipped. With a zone selected, only that
                            ' zone passes.
                            If intZ.id > 0 And (selected_id = 0 Or selected_id = intZ.id) Then
                                ' Debe mostrar esta zona.
                                If Not neoRef.DLLReference.Online Then
                                    ' An offline controller shows no state text, even for a
                                    ' disarmed zone.
                                    zoneState = String.Empty
                                ElseIf intZ.disarmed Then
                                    ' Disarmed is checked before emergency and fault, so a
                                    ' disarmed zone in emergency reads Desarmada.
                                    zoneState = StringResources.Desarmada
                                ElseIf intZ.emgActive Then
                                    zoneState = StringResources.Emergencia
                                ElseIf intZ.fltActive Then
                                    zoneState = StringResources.Fallo
                                Else
                                    zoneState = StringResources.Reposo
                                End If
                                ' The count is reset per zone so that only this zone's OVs are
                                ' counted.
                                oVAssigned = 0
                                ' The OV column reads NoAsignadoAbr when no OV of the master or
                                ' any extension belongs to the zone. It reads Si when any assigned
                                ' OV has its reles entry set, and No otherwise.
                                oVsAreDisabled = False
                                ' Each master OV is matched to the zone by its zoneId field.
                                For i As Integer = 0 To neoRef.DLLReference.NeoConfig.ioPins.ov.Length - 1
                                    If neoRef.DLLReference.NeoConfig.ioPins.ov(i).zoneId = intZ.id Then
                                        ' reles is read at the same index as ov, so the two arrays
                                        ' must line up one to one.
                                        oVsAreDisabled = oVsAreDisabled Or neoRef.DLLReference.NeoConfig.reles(i)
                                        oVAssigned += 1
                                    End If
                                Next

                                If Not (neoRef.DLLReference.NeoConfig.flexnetSlaves Is Nothing) Then
                                    Dim slave As NEOExtension = Nothing
                                    For i As Integer = 0 To neoRef.DLLReference.NeoConfig.flexnetSlaves.Length - 1
                                        ' Each slave's OVs are read from that extension's own
                                        ' configuration, by local index iii.
                                        slave = Sistema.getEquipmentNEOextensionByFlexnetId(neoRef.DLLReference.NeoConfig.flexnetSlaves(i).id)
                                        For iii As Integer = 0 To neoRef.DLLReference.NeoConfig.flexnetSlaves(i).outputsCount - 1
                                            If slave.DLLReference.NeoConfig.ioPins.ov(iii).zoneId = intZ.id Then
                                                ' Extension OVs are combined into the same flag and
                                                ' count as the master's.
                                                oVsAreDisabled = oVsAreDisabled Or slave.DLLReference.NeoConfig.reles(iii)
                                                oVAssigned += 1
                                            End If
                                        Next
                                    Next
                                End If
                                ' The count decides between the NoAsignadoAbr text and a Si or No
                                ' reading.
                                If oVAssigned > 0 Then
                                    If oVsAreDisabled Then
                                        oVName = StringResources.Si
                                    Else
                                        oVName = StringResources.No
                                    End If
                                Else
                                    oVName = StringResources.NoAsignadoAbr
                                End If
                                ' A zone of size 0 shows an empty channel column, even if
                                ' outsZones has an entry for it.
                                If intZ.size = 0 Then
                                    chCount = String.Empty
                                Else
                                    ' Zones with size 0 show no channels. Otherwise the string
                                    ' comes from outsZones, keyed by the zone id without padding.
                                    chCount = outsZones(intZ.id.ToString)
                                End If
                                ' Zone rows carry no level, so the level text is cleared for each
                                ' zone.
                                auSourceLvl = String.Empty
                                source = String.Empty
                                ' Source ids are split into ranges. 0 means none, 101 and above
                                ' are shown as remote, 9 to 100 are looked up in sources_cn, and
                                ' lower ids in the local sources.
                                If intZ.source = 0 Then
                                    ' "0:" plus Ninguna matches the first entry from
                                    ' hGui_RequestAvailableAudioInputs, so an editor can select it
                                    ' directly.
                                    source = "0:" & StringResources.Ninguna
                                ElseIf intZ.source >= 101 Then
                                    source = StringResources.Remota
                                ElseIf intZ.source >= 9 Then
                                    ' A source id from 9 to 100 that is not found in sources_cn
                                    ' leaves the source column empty.
                                    If Not neoRef.DLLReference.NeoConfig.zm.sources_cn Is Nothing Then
                                        For i As Integer = 0 To neoRef.DLLReference.NeoConfig.zm.sources_cn.Length - 1
                                            If neoRef.DLLReference.NeoConfig.zm.sources_cn(i).id = intZ.source Then
                                                source = intZ.source.ToString & ":" & neoRef.DLLReference.NeoConfig.zm.sources_cn(i).name
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    ' Local sources are found by id here, while
                                    ' hGui_RequestAvailableAudioInputs reads them by position.
                                    For i As Integer = 0 To neoRef.DLLReference.NeoConfig.zm.sources.Length - 1
                                        If neoRef.DLLReference.NeoConfig.zm.sources(i).id = intZ.source Then
                                            source = intZ.source.ToString & ":" & neoRef.DLLReference.NeoConfig.zm.sources(i).name
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' Zone rows fill the id, name, description, disarmed flag, state,
                                ' gain, VA enable, VA gain, mute, the OV column, source and
                                ' channel list. The other positional arguments stay empty or
                                ' False.
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(intZ.id, String.Empty, intZ.name, intZ.desc, String.Empty, intZ.disarmed,
                                                                                            zoneState, String.Empty, String.Empty, String.Empty, intZ.gain, intZ.gainVAenabled, intZ.gainVA, intZ.mute, False,
                                                                                            auSourceLvl, False, False, False, False, oVName, source, String.Empty, String.Empty, False, False, String.Empty, chCount,
                                                                                            String.Empty, String.Empty, False, False, False, False, False, False)
                                ' The key is the unpadded zone id, and it goes to pDataRefreshed
                                ' with the MAIN_CONTROLLER target.
                                items.Add(intZ.id.ToString, intZ.id.ToString)
                            End If
                        Next
                        ' This extra view update runs only after a zone or routing rebuild.
                        pSys2GUIviews()
                    ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsAudioSourceList And Not (neoRef.DLLReference.NeoConfig.zm.sources Is Nothing) Then
                        ' Lista de fuentes audio OK
                        For Each intC In neoRef.DLLReference.NeoConfig.zm.sources
                            ' Only sources with ids up to 5 are listed, so the EMIC and message
                            ' sources do not appear here.
                            If intC.id <= 5 Then
                                ' In RUN, with ZALROVIO discovered, source 5 is listed as ZALROVIO with
                                ' empty gains and flagged for the report. In PRG it is listed as
                                ' an ordinary local source.
                                If intC.id = 5 And Not (neoRef.DLLReference.NeoConfig.zalrovio.discovered Is Nothing) And Sistema.WorkMode = Sys.WorkingMode.Online Then
                                    ' A ZALROVIO source 5 row carries the report flag and the
                                    ' ZALROVIO text in both the type and description columns.
                                    chInForReport = True
                                    srcGain = String.Empty
                                    srcGainVAenabled = False
                                    srcGainVA = String.Empty
                                    srcMute = False
                                    description = StringResources.ZALROVIO
                                    srcMute2 = StringResources.ZALROVIO
                                Else
                                    chInForReport = False
                                    srcGain = intC.gain
                                    srcGainVAenabled = intC.gainVAenabled
                                    srcGainVA = intC.gainVA
                                    srcMute = intC.mute
                                    description = intC.desc
                                    srcMute2 = StringResources.Local
                                End If
                                auSourceLvl = String.Empty
                                ' The row type column holds Local or ZALROVIO. gainVAenabled is
                                ' passed as False here, even though it is worked out above.
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(intC.id, srcMute2, intC.name, description, String.Empty, False, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                                      srcGain, False, srcGainVA, srcMute, False, auSourceLvl,
                                                                                      False, False, False, False,
                                                                                      String.Empty, String.Empty, String.Empty, String.Empty, chInForReport, False, String.Empty,
                                                                                      String.Empty, String.Empty, String.Empty, False, False, False, False, False, False)
                                items.Add(intC.id.ToString, intC.id.ToString)
                            End If
                        Next
                        ' sources_cn entries below 101 are listed after the local sources and
                        ' marked Remota.
                        If Not (neoRef.DLLReference.NeoConfig.zm.sources_cn Is Nothing) Then
                            For Each intC In neoRef.DLLReference.NeoConfig.zm.sources_cn
                                ' The limit of 101 matches the one used by
                                ' hGui_RequestAvailableAudioInputs.
                                If intC.id < 101 Then
                                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(intC.id, StringResources.Remota, intC.name, intC.desc, String.Empty, False, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                              intC.gain.ToString, intC.gainVAenabled, intC.gainVA.ToString, intC.mute, False, String.Empty,
                                                                              False, False, False, False,
                                                                              String.Empty, String.Empty, String.Empty, String.Empty, False, False, String.Empty,
                                                                              String.Empty, String.Empty, String.Empty, False, False, False, False, False, False)
                                    items.Add(intC.id.ToString, intC.id.ToString)
                                End If
                            Next
                        End If

                    ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsMessageList AndAlso sysReady Then
                        ' The storage total is counted per controller. It is reset between the
                        ' main and backup passes.
                        Dim recSizeTotal As Integer = 0
                        Dim recSize As String = String.Empty
                        Dim recDuration As String = String.Empty
                        Dim recSampleRate As String = String.Empty
                        Dim recName As String = String.Empty
                        ' Main controller records are listed in the main message list.
                        If Not (neoMain Is Nothing) Then
                            If Not (neoMain.DLLReference.NeoConfig.audioRecords Is Nothing) Then
                                ' Records are listed in the order the audioRecords array holds
                                ' them.
                                For Each Rec In neoMain.DLLReference.NeoConfig.audioRecords
                                    ' Numeric record ids are padded to two digits, so "3" becomes
                                    ' "03". Other ids such as "AL" and "EM" are kept as they are.
                                    If IsNumeric(Rec.id) Then
                                        recId = String.Format("{0:00}", CInt(Rec.id))
                                    Else
                                        recId = Rec.id
                                    End If
                                    description = String.Empty
                                    ' In RUN the name, description, size, duration and rate are
                                    ' filled for each record.
                                    If Sistema.WorkMode = Sys.WorkingMode.Online Then
                                        ' In PRG, recName, recSize, recDuration and recSampleRate
                                        ' are never assigned, so the AL and EM rows carry them
                                        ' empty.
                                        recName = Rec.name
                                        description = Rec.desc
                                        ' Sizes are shown as size / 1024 rounded to a whole
                                        ' number. 2048000 gives 2000, and CUInt rounds halves to
                                        ' even.
                                        recSize = CUInt(Rec.size / 1024).ToString
                                        ' Minutes and seconds are padded to two digits each, so 2
                                        ' and 5 give "02:05".
                                        recDuration = String.Format("{0:00}:{1:00}", Rec.min, Rec.sec)
                                        ' Only a literal "000" is replaced. 48000 becomes "48", a
                                        ' space and KilohercioAbr, while 44100 stays "44100".
                                        recSampleRate = Rec.sampleRate.ToString.Replace("000", " " & StringResources.KilohercioAbr)
                                    Else
                                        ' Outside RUN only the "AL" and "EM" records are listed,
                                        ' and all other records are skipped before they count
                                        ' toward the storage total.
                                        If recId <> "AL" And recId <> "EM" Then Continue For
                                    End If
                                    ' The total adds each listed record's size divided by 1024 and
                                    ' rounded, and this happens in PRG too.
                                    recSizeTotal += CInt(Rec.size / 1024)
                                    ' Record rows fill the id, name, description, size, duration,
                                    ' rate and the evacuation and alert flags.
                                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(recId, String.Empty, recName, description, String.Empty, False, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                              String.Empty, False, String.Empty, False, False, String.Empty, False, False, False, False,
                                                                              String.Empty, String.Empty, recSize, recDuration, False, False, String.Empty, String.Empty, String.Empty,
                                                                              recSampleRate, Rec.isEvacFile, Rec.isAlertFile, False, False, False, False)
                                    ' pDataRefreshed looks numeric ids up unpadded ("1" for "01").
                                    items.Add(recId, If(IsNumeric(recId), CInt(recId).ToString, recId))
                                Next
                                ' The total covers only the records listed in this pass and is
                                ' reported under the MAIN_CONTROLLER target.
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pShowMessageStorageValues(1996800, recSizeTotal, Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
                            End If
                        End If
                        ' Reset so that the extension's storage is totalled on its own and not
                        ' added to the master's.
                        recSizeTotal = 0
                        ' The backup controller's records are read only when that controller
                        ' exists.
                        If Not (neoEx Is Nothing) Then
                            If Not (neoEx.DLLReference.NeoConfig.audioRecords Is Nothing) Then
                                For Each Rec In neoEx.DLLReference.NeoConfig.audioRecords
                                    If IsNumeric(Rec.id) Then
                                        recId = String.Format("{0:00}", CInt(Rec.id))
                                    Else
                                        recId = Rec.id
                                    End If
                                    description = String.Empty
                                    If Sistema.WorkMode = Sys.WorkingMode.Online Then
                                        recName = Rec.name
                                        description = Rec.desc
                                        recSize = CUInt(Rec.size / 1024).ToString
                                        recDuration = String.Format("{0:00}:{1:00}", Rec.min, Rec.sec)
                                        recSampleRate = Rec.sampleRate.ToString.Replace("000", " " & StringResources.KilohercioAbr)
                                    Else
                                        If recId <> "AL" And recId <> "EM" Then Continue For
                                    End If
                                    recSizeTotal += CInt(Rec.size / 1024)

                                    ' Extension records go to the backup message list and to
                                    ' itemsZone, which is reported under the BACKUP_CONTROLLER target.
                                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddMsgBackupListEntry(recId, recName, description, recSize, recDuration, recSampleRate, Rec.isEvacFile, Rec.isAlertFile)
                                    ' The key format matches the one used for main records:
                                    ' unpadded when numeric.
                                    itemsZone.Add(recId, If(IsNumeric(recId), CInt(recId).ToString, recId))
                                Next
                                ' The backup total is reported separately under the
                                ' BACKUP_CONTROLLER target.
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pShowMessageStorageValues(1996800, recSizeTotal, Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)
                            End If
                        End If
                    ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsInputChannelsList And Not (neoRef.DLLReference.NeoConfig.zm.sources Is Nothing) Then
                        ' Lista de canales de entrada OK
                        Dim currentEquipKey As String = clsNEOcGUI.frmMain.viewProps.viewZoneList.fsGetShowItemKey
                        ' A selected key that names anything other than a NEO leaves equipNEO
                        ' Nothing, and no input rows are listed.
                        Dim currentEquip As Object = Nothing
                        Dim equipNEO As NEO = Nothing
                        If currentEquipKey = String.Empty Then
                            equipNEO = neoRef
                        Else
                            currentEquip = Sistema.getEquipment(currentEquipKey)
                            If currentEquip.GetType = GetType(NEO) Then equipNEO = CType(currentEquip, NEO)
                        End If
                        If Not (equipNEO Is Nothing) Then
                            With equipNEO
                                ' Listing input channels also (re)starts vumeter reading on the
                                ' shown equipment.
                                .DLLReference.startVumetersRead(False)
                                ' The fixed EMIC, MSG1 and MSG2 rows come from sources(5), (6) and
                                ' (7). They are keyed by resource text, not by id, to match
                                ' fsParseChInId.
                                items.Add(StringResources.EMIC, StringResources.EMIC)
                                ' The EMIC row is marked Local and carries enhancer, equalizer and
                                ' the ChimeOn text, read from sources(5) by position.
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(StringResources.EMIC, StringResources.Local, .DLLReference.NeoConfig.zm.sources(5).name, .DLLReference.NeoConfig.zm.sources(5).desc, String.Empty, False, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                                      .DLLReference.NeoConfig.zm.sources(5).gain, .DLLReference.NeoConfig.zm.sources(5).gainVAenabled, .DLLReference.NeoConfig.zm.sources(5).gainVA, .DLLReference.NeoConfig.zm.sources(5).mute, False, String.Empty,
                                                                                      .DLLReference.NeoConfig.zm.sources(5).enhancer, False, .DLLReference.NeoConfig.zm.sources(5).equalizer, False,
                                                                                      String.Empty, String.Empty, String.Empty, String.Empty, False, False, StringResources.ChimeOn, String.Empty, String.Empty, String.Empty, False, False, False, False, False, False)
                                items.Add(StringResources.MSG & "1", StringResources.MSG & "1")
                                ' The MSG1 row reads sources(6) by position, with the same columns
                                ' as EMIC except the chime text.
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(StringResources.MSG & "1", StringResources.Local, .DLLReference.NeoConfig.zm.sources(6).name, .DLLReference.NeoConfig.zm.sources(6).desc, String.Empty, False, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                                      .DLLReference.NeoConfig.zm.sources(6).gain, .DLLReference.NeoConfig.zm.sources(6).gainVAenabled, .DLLReference.NeoConfig.zm.sources(6).gainVA, .DLLReference.NeoConfig.zm.sources(6).mute, False, String.Empty,
                                                                                      .DLLReference.NeoConfig.zm.sources(6).enhancer, False, .DLLReference.NeoConfig.zm.sources(6).equalizer, False,
                                                                                      String.Empty, String.Empty, String.Empty, String.Empty, False, False, String.Empty, String.Empty, String.Empty, String.Empty, False, False, False, False, False, False)
                                ' When sources does not hold exactly 8 entries, a blank MSG2 row
                                ' is still added so the fixed rows stay the same.
                                If .DLLReference.NeoConfig.zm.sources.Length = 8 Then
                                    ' With exactly eight sources, MSG2 reads sources(7).
                                    items.Add(StringResources.MSG & "2", StringResources.MSG & "2")
                                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(StringResources.MSG & "2", StringResources.Local, .DLLReference.NeoConfig.zm.sources(7).name, .DLLReference.NeoConfig.zm.sources(7).desc, String.Empty, False, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                                       .DLLReference.NeoConfig.zm.sources(7).gain, .DLLReference.NeoConfig.zm.sources(7).gainVAenabled, .DLLReference.NeoConfig.zm.sources(7).gainVA, .DLLReference.NeoConfig.zm.sources(7).mute, False, String.Empty,
                                                                                       .DLLReference.NeoConfig.zm.sources(7).enhancer, False, .DLLReference.NeoConfig.zm.sources(7).equalizer, False,
                                                                                       String.Empty, String.Empty, String.Empty, String.Empty, False, False, String.Empty, String.Empty, String.Empty, String.Empty, False, False, False, False, False, False)
                                Else
                                    ' The blank MSG2 row has empty text fields and False flags,
                                    ' except True in the fifth-from-last position.
                                    items.Add(StringResources.MSG & "2", StringResources.MSG & "2")
                                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(StringResources.MSG & "2", StringResources.Local, String.Empty, String.Empty, String.Empty, False, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                                       String.Empty, False, String.Empty, False, False, String.Empty, False, False, False, False,
                                                                                       String.Empty, String.Empty, String.Empty, String.Empty, False, False, String.Empty, String.Empty, String.Empty, String.Empty, False, False, False, False, True, False)
                                End If

                                ' Sources with ids up to 5 follow the fixed rows, in array order.
                                For Each intC In .DLLReference.NeoConfig.zm.sources
                                    If intC.id <= 5 Then
                                        ' This needs at least one discovered ZALROVIO device. The
                                        ' audio source list above only needs the array to exist.
                                        If intC.id = 5 AndAlso Sistema.WorkMode = Sys.WorkingMode.Online AndAlso
                                           Not .DLLReference.NeoConfig.zalrovio.discovered Is Nothing AndAlso .DLLReference.NeoConfig.zalrovio.discovered.Length > 0 Then
                                            ' A ZALROVIO source 5 row keeps its gain, enhancer and
                                            ' equalizer but clears VA and mute.
                                            chInForReport = True
                                            srcGainVAenabled = False
                                            srcGainVA = String.Empty
                                            srcMute = False
                                            srcMute2 = StringResources.ZALROVIO
                                        Else
                                            chInForReport = False
                                            srcGainVAenabled = intC.gainVAenabled
                                            srcGainVA = intC.gainVA
                                            srcMute = intC.mute
                                            srcMute2 = StringResources.Local
                                        End If
                                        ' Gain, enhancer and equalizer come from the source in
                                        ' both cases.
                                        srcGain = intC.gain
                                        lse = intC.enhancer
                                        eq = intC.equalizer
                                        description = intC.desc
                                        auSourceLvl = String.Empty
                                        clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(intC.id, srcMute2, intC.name, description, String.Empty, False, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                                       srcGain, srcGainVAenabled, srcGainVA, srcMute, False, auSourceLvl, lse, False, eq, False,
                                                                                       String.Empty, String.Empty, String.Empty, String.Empty, chInForReport, False, String.Empty,
                                                                                       String.Empty, String.Empty, String.Empty, False, False, False, False, False, False)
                                        ' Numbered inputs are keyed by their unpadded id.
                                        items.Add(intC.id.ToString, intC.id.ToString)
                                    End If
                                Next
                                If Not .DLLReference.NeoConfig.zm.sources_cn Is Nothing Then
                                    ' The CobraNet vumeters are fetched once here, before the
                                    ' per-source reads below.
                                    .DLLReference.foGetCobranetVumeters()
                                    ' As in the audio source list, only sources_cn ids below 101
                                    ' are listed.
                                    For Each intC In .DLLReference.NeoConfig.zm.sources_cn
                                        If intC.id < 101 Then
                                            Dim level As SByte = 0
                                            ' The call returns whether a level is available and
                                            ' gives the level through its ByRef argument. Without
                                            ' one, the level column stays empty.
                                            If .DLLReference.foGetCobranetSourceVumeter(intC.id, level) Then
                                                auSourceLvl = level.ToString
                                            Else
                                                auSourceLvl = String.Empty
                                            End If
                                            ' The VA flag goes through ToString and CBool, so a
                                            ' Boolean field comes back unchanged.
                                            clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(intC.id, StringResources.Remota, intC.name, intC.desc, String.Empty, False, String.Empty, String.Empty, String.Empty, String.Empty,
                                                     intC.gain.ToString, CBool(intC.gainVAenabled.ToString), intC.gainVA.ToString, intC.mute, False, auSourceLvl,
                                                     False, False, False, False,
                                                     String.Empty, String.Empty, String.Empty, String.Empty, False, False, String.Empty,
                                                     String.Empty, String.Empty, String.Empty, False, False, False, False, False, False)
                                            items.Add(intC.id.ToString, intC.id.ToString)
                                        End If
                                    Next
                                End If
                            End With
                        End If
                    ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsOutputChannelsList And Not (neoRef.DLLReference.NeoConfig.zm.outputs Is Nothing) Then
                        ' An empty key lists every output of the active controller. A master key
                        ' lists only that device's range. An extension key lists only that
                        ' extension's range of the master's output array.
                        Dim currentEquipKey As String = clsNEOcGUI.frmMain.viewProps.viewZoneList.fsGetShowItemKey
                        Dim currentEquipNEOEx As String = String.Empty
                        Dim currentEquipObj As Object = Nothing
                        Dim equipNEO As NEO = Nothing
                        Dim outChStart As Integer = 0
                        Dim outChEnd As Integer = -1
                        Dim tmpNeoList As New Dictionary(Of Byte, String)                                       ' Guardará las equivalencias flexnd id a EquipKey de las NEOEx.
                        Dim tmpOutCh As New Dictionary(Of UInt16, String)                                       ' Guardará las equivalencias OutputChCount a EquipKey.
                        Dim devEx As NEOExtension = Nothing
                        Dim devExrf As MELDAREL.Device.NEO240EN = Nothing
                        ' With no selection, the whole zm.outputs array is scanned, and every
                        ' slave's channel numbers are mapped to its key.
                        If currentEquipKey = String.Empty Then
                            outChStart = 0
                            equipNEO = neoRef
                            outChEnd = neoRef.DLLReference.NeoConfig.zm.outputs.Length - 1
                            For i As Integer = 0 To equipNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1
                                devEx = Sistema.getEquipmentNEOextensionByFlexnetId(equipNEO.DLLReference.NeoConfig.flexnetSlaves(i).id)
                                ' Each extension is recorded by FlexnetId, and a repeated
                                ' FlexnetId makes Add fail.
                                tmpNeoList.Add(devEx.FlexnetId, devEx.Key)
                                ' Maps every global channel id of each extension to its key. An
                                ' extension with FirstOutputChannelId 25 and OutputCount 24 adds
                                ' ids 25 to 48.
                                For ii As Integer = devEx.FirstOutputChannelId To devEx.FirstOutputChannelId + devEx.OutputCount - 1
                                    ' tmpOutCh lets the scan below find a channel's owner key by
                                    ' its global id.
                                    tmpOutCh.Add(ii, devEx.Key)
                                Next
                            Next
                        Else
                            currentEquipObj = Sistema.getEquipment(currentEquipKey)
                            If currentEquipObj.GetType = GetType(NEOExtension) Then
                                ' An extension's rows are still read from the active controller's
                                ' output array, limited to that extension's range.
                                equipNEO = neoRef
                                ' Indices are zero-based into the master's zm.outputs. An
                                ' extension starting at channel 25 with 24 outputs reads indices
                                ' 24 to 47.
                                outChStart = CType(currentEquipObj, NEOExtension).FirstOutputChannelId - 1
                                outChEnd = outChStart + CType(currentEquipObj, NEOExtension).OutputCount - 1
                                ' Only the selected extension is mapped, so channels outside it
                                ' find no owner in tmpOutCh.
                                tmpNeoList.Add(currentEquipObj.FlexnetId, currentEquipObj.Key)
                                For ii As Integer = currentEquipObj.FirstOutputChannelId To currentEquipObj.FirstOutputChannelId + currentEquipObj.OutputCount - 1
                                    tmpOutCh.Add(ii, currentEquipObj.Key)
                                Next
                            ElseIf currentEquipObj.GetType = GetType(NEO) Then
                                ' A selected NEO lists its own outputs from its own configuration.
                                equipNEO = CType(currentEquipObj, NEO)
                                outChStart = 0
                                outChEnd = equipNEO.DLLReference.NeoConfig.deviceInfo.outputsCount - 1
                            Else
                                outChStart = 0
                                outChEnd = 0
                            End If
                        End If

                        ' Rows are read from equipNEO, the active controller or the selected NEO.
                        With equipNEO
                            Dim outChConfig As MELDAREL.Device.NEO240EN.sT_OUTPUT_STATUS = Nothing
                            Dim outChBkpCH As UInt16 = 0
                            Dim outChIsBkpCH As Boolean = False
                            Dim outEnableAmpChSup As Boolean = False
                            Dim outChFlt As Boolean = False
                            Dim outChSwitched As Boolean = False
                            Dim outZoneStr As String = String.Empty
                            Dim outZoneGain As String = String.Empty
                            Dim outZoneMute As Boolean = False
                            Dim outChLocalLvlGain As String = String.Empty
                            Dim offlineAmpSup As Boolean = False
                            Dim auOut As UInt16 = 0

                            ' Listing output channels starts vumeter reading on the listed
                            ' equipment.
                            .DLLReference.startVumetersRead(False)
                            For i As Integer = outChStart To outChEnd
                                ' The range was worked out above, so i is a zero-based index into
                                ' zm.outputs.
                                outChConfig = .DLLReference.NeoConfig.zm.outputs(i)
                                outChBkpCH = 0
                                outChIsBkpCH = False
                                outEnableAmpChSup = False
                                outChFlt = False
                                outChSwitched = False
                                outZoneStr = String.Empty
                                outZoneGain = String.Empty
                                outZoneMute = False
                                outChLocalLvlGain = String.Empty
                                offlineAmpSup = False
                                ' Only channels in a zone get the zone number, the zone gain text
                                ' and the zone mute.
                                If Not (outChConfig.zone = 0) Then
                                    outZoneStr = outChConfig.zone.ToString
                                    ' A zone gain of -3 is shown as "-3 " followed by the
                                    ' DecibeliosAbr text.
                                    outZoneGain = outChConfig.zoneGain.ToString("0 " & StringResources.DecibeliosAbr)
                                    If Not (.DLLReference.NeoConfig.zm.zones Is Nothing) Then
                                        ' The zone mute is read by position zone - 1, guarded by
                                        ' the array length, rather than by searching the ids.
                                        If outChConfig.zone <= .DLLReference.NeoConfig.zm.zones.Length Then outZoneMute = .DLLReference.NeoConfig.zm.zones(outChConfig.zone - 1).mute
                                    End If
                                End If
                                ' Gain, local gain, mute, loudness and equalizer are copied from
                                ' the channel configuration for the row.
                                srcGain = outChConfig.gain
                                outChLocalLvlGain = outChConfig.localGain
                                srcMute = outChConfig.mute
                                loudness = outChConfig.loudness
                                eq = outChConfig.equalizer
                                description = outChConfig.desc
                                auSourceLvl = String.Empty
                                ' The fault flag is shown only in RUN. In PRG it stays False.
                                If Sistema.WorkMode = Sys.WorkingMode.Online Then outChFlt = outChConfig.fltActive
                                ' Buscar el canal en los equipos.
                                If outChConfig.id <= .DLLReference.NeoConfig.deviceInfo.outputsCount Then        ' Es un canal de la neo
                                    ' The master's label is its screen model string, with the
                                    ' backup-controller text when IsBackup is set, always followed
                                    ' by " (1)". Extensions use their FlexnetId in brackets
                                    ' instead.
                                    devKeyNEOEx = mdlMain.fsGetScreenModelStringFromModelCode(.ModelCode)
                                    ' A backup controller adds the EquipoControladorBackup text,
                                    ' with spaces around it, before the suffix.
                                    If .IsBackup Then
                                        devKeyNEOEx = devKeyNEOEx & " " & StringResources.EquipoControladorBackup & " "
                                    End If
                                    devKeyNEOEx += " (1)"
                                    ' Master channels take their spare number and spare flag
                                    ' straight from zm.outputs.
                                    outChBkpCH = outChConfig.bkpChannel
                                    outChIsBkpCH = outChConfig.isBackupCh
                                    ' Supervision state is indexed by the global id minus 1, which
                                    ' on the master is the local index.
                                    outEnableAmpChSup = .DLLReference.NeoConfig.ampSupervisionConfig.chEnable(outChConfig.id - 1)
                                    ' The switched-to-spare flag is shown only in RUN.
                                    If Sistema.WorkMode = Sys.WorkingMode.Online Then outChSwitched = outChConfig.swicthedToBkp
                                ElseIf Not .DLLReference.NeoConfig.flexnetSlaves Is Nothing Then
                                    ' A channel whose id is not in tmpOutCh is not drawn.
                                    If tmpOutCh.ContainsKey(outChConfig.id) Then
                                        devEx = CType(Sistema.getEquipment(tmpOutCh(outChConfig.id)), NEOExtension)
                                        ' The owner key kept here is compared with the selected
                                        ' key further down.
                                        currentEquipNEOEx = devEx.Key
                                        devExrf = devEx.DLLReference
                                        If Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            ' In RUN, outputs of an extension that is not
                                            ' connected are flagged with offlineAmpSup for the
                                            ' amplifier supervision column.
                                            If Not devEx.DLLReference.Connected Then offlineAmpSup = True
                                        End If
                                        ' The range is inclusive at the start and exclusive at the
                                        ' end, so channels 25 to 48 match an extension starting at
                                        ' 25 with 24 outputs.
                                        If outChConfig.id >= devEx.FirstOutputChannelId And outChConfig.id < (devEx.FirstOutputChannelId + devEx.OutputCount) Then
                                            ' auOut is the zero-based position inside the
                                            ' extension. With FirstOutputChannelId 25, global
                                            ' channel 30 gives auOut 5.
                                            auOut = CUShort(outChConfig.id - devEx.FirstOutputChannelId)
                                            ' The extension's zm_ex fields are read only when the
                                            ' local index is inside its outputs array.
                                            If Not devExrf.NeoConfig.zm_ex.outputs Is Nothing AndAlso auOut < devExrf.NeoConfig.zm_ex.outputs.Length Then
                                                outChBkpCH = devExrf.NeoConfig.zm_ex.outputs(auOut).bkpChannel
                                                outChIsBkpCH = devExrf.NeoConfig.zm_ex.outputs(auOut).isBackupCh
                                                ' Spare channel numbers on an extension are local
                                                ' and are shown in global numbering. With
                                                ' FirstOutputChannelId 25, local spare 3 is shown as
                                                ' channel 27. A channel that is itself a spare keeps
                                                ' its raw value.
                                                If Not outChIsBkpCH And outChBkpCH > 0 Then outChBkpCH = CUShort(outChBkpCH + devEx.FirstOutputChannelId - 1)
                                                ' Extension supervision is read by local index.
                                                outEnableAmpChSup = devExrf.NeoConfig.ampSupervisionConfig.chEnable(auOut)
                                                If Sistema.WorkMode = Sys.WorkingMode.Online Then outChSwitched = devExrf.NeoConfig.zm_ex.outputs(auOut).swicthedToBkp
                                            End If
                                            ' The label is the screen model string followed by the
                                            ' FlexnetId in brackets, so FlexnetId 3 adds " (3)".
                                            devKeyNEOEx = mdlMain.fsGetScreenModelStringFromModelCode(devEx.ModelCode) & " (" & devEx.FlexnetId.ToString & ")"
                                        End If
                                    Else
                                        Continue For                ' No se ha identificado el canal. No se representa.
                                    End If
                                End If
                                ' A spare number of 0 shows Ninguno. Otherwise the column reads
                                ' Canal, a space and the number, the same form
                                ' hGui_ChOutEditSpareChannel parses.
                                If outChBkpCH = 0 Then
                                    auSource = StringResources.Ninguno
                                Else
                                    auSource = StringResources.Canal & " " & outChBkpCH.ToString
                                End If
                                ' With no equipment selected, every identified channel is listed.
                                ' With the master selected, only its own channel ids are listed.
                                ' With an extension selected, only channels whose owner key
                                ' matches are listed, through the second condition.
                                If currentEquipKey = String.Empty Or (outChConfig.id <= .DLLReference.NeoConfig.deviceInfo.outputsCount And currentEquipKey = .Key) Then
                                    ' Master rows and extension rows pass the same argument list.
                                    ' Only the filter that admits them differs.
                                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(outChConfig.id, String.Empty, outChConfig.name, description, outZoneStr, False, String.Empty, auSource, outZoneGain, outChLocalLvlGain, srcGain, False, String.Empty, srcMute, outZoneMute, auSourceLvl,
                                                                                  False, loudness, eq, outEnableAmpChSup, String.Empty, String.Empty, String.Empty, String.Empty, False, outChIsBkpCH, String.Empty, String.Empty, devKeyNEOEx, String.Empty, False, False, outChFlt, outChSwitched, False, offlineAmpSup)
                                    ' The key is the unpadded global channel id.
                                    items.Add(outChConfig.id.ToString, outChConfig.id.ToString)
                                ElseIf currentEquipKey = String.Empty Or currentEquipKey = currentEquipNEOEx Then
                                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pAddZoneListEntry(outChConfig.id, String.Empty, outChConfig.name, description, outZoneStr, False, String.Empty, auSource, outZoneGain, outChLocalLvlGain, srcGain, False, String.Empty, srcMute, outZoneMute, auSourceLvl,
                                                                           False, loudness, eq, outEnableAmpChSup, String.Empty, String.Empty, String.Empty, String.Empty, False, outChIsBkpCH, String.Empty, String.Empty, devKeyNEOEx, String.Empty, False, False, outChFlt, outChSwitched, False, offlineAmpSup)
                                    items.Add(outChConfig.id.ToString, outChConfig.id.ToString)
                                End If
                            Next
                        End With
                    End If
                    ' Both targets are reported on every rebuild. itemsZone is filled only by the
                    ' message list, so every other list reports an empty BACKUP_CONTROLLER set.
                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pDataRefreshed(items, Sys.SYSCTRL_TARGET.MAIN_CONTROLLER, False)     '  Comunicar nuevos elementos.
                    ' The backup target is always reported after the main one, so an empty backup
                    ' set follows every list rebuild.
                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pDataRefreshed(itemsZone, Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER, True)     '  Comunicar nuevos elementos.
                    ' Both collections are cleared and dropped once reported, and the next rebuild
                    ' builds new ones.
                    items.Clear()
                    items = Nothing
                    itemsZone.Clear()
                    itemsZone = Nothing

                ElseIf (clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsZoneList And clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsVA Or clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsRouting) And Not (neoRef.DLLReference.NeoConfig.zm.zones Is Nothing) Then
                    ' Estado de las Zonas.
                    For Each intZ In neoRef.DLLReference.NeoConfig.zm.zones
                        ' The level and the state are cleared for each zone before it is
                        ' evaluated.
                        auSourceLvl = String.Empty
                        zoneState = String.Empty
                        If intZ.id > 0 Then
                            If clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsZoneList Then                 ' Indica que es la pantalla de gestion de zonas
                                ' Online zones show the full state order, disarmed, emergency,
                                ' fault and rest, as in the rebuild.
                                If neoRef.DLLReference.Online Then
                                    If intZ.disarmed Then
                                        zoneState = StringResources.Desarmada
                                    ElseIf intZ.emgActive Then
                                        zoneState = StringResources.Emergencia
                                    ElseIf intZ.fltActive Then
                                        zoneState = StringResources.Fallo
                                    Else
                                        zoneState = StringResources.Reposo
                                    End If
                                ElseIf intZ.disarmed Then
                                    ' Offline, only a disarmed zone shows a state, and every other
                                    ' zone shows empty.
                                    zoneState = StringResources.Desarmada
                                Else
                                    zoneState = String.Empty
                                End If
                                ' States are updated by the four-digit zone key, so zone 12 is
                                ' "0012".
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pUpdateZonesStatus(String.Format("{0:0000}", intZ.id), zoneState)
                            End If
                        End If
                    Next
                ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsInputChannelsList And Not (neoRef.DLLReference.NeoConfig.zm.sources Is Nothing) Then
                    ' The selected equipment is resolved as in the input rebuild, and an extension
                    ' key updates nothing.
                    Dim currentEquipKey As String = clsNEOcGUI.frmMain.viewProps.viewZoneList.fsGetShowItemKey
                    Dim currentEquip As IEquipment = Nothing
                    Dim equipNEO As NEO = Nothing
                    If currentEquipKey = String.Empty Then
                        equipNEO = neoRef
                    Else
                        currentEquip = Sistema.getEquipment(currentEquipKey)
                        If currentEquip.GetType = GetType(NEO) Then equipNEO = CType(currentEquip, NEO)
                    End If

                    If Not (equipNEO Is Nothing) Then
                        With equipNEO
                            For Each intC In .DLLReference.NeoConfig.zm.sources
                                ' Ids 6, 7 and 8 are updated under the EMIC, MSG1 and MSG2 keys.
                                ' Ids 1 to 5 use four-digit keys.
                                If intC.id <= 8 Then
                                    ' Levels are read only from an online device. Offline devices
                                    ' show an empty level.
                                    If .DLLReference.Online Then
                                        Dim auCollection As Collection = Nothing
                                        Dim level As SByte
                                        ' The call returns a result Collection and gives the level
                                        ' through its ByRef argument.
                                        auCollection = .DLLReference.foGetSourceVumeter(intC.id, level)
                                        If auCollection("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                                            ' Levels are shown with at least two digits, so -5
                                            ' becomes "-05".
                                            auSourceLvl = String.Format("{0:00}", level)
                                        Else
                                            auSourceLvl = String.Empty
                                        End If
                                    Else
                                        auSourceLvl = String.Empty
                                    End If

                                    ' Ids 6 to 8 go to the resource-text keys used for the fixed
                                    ' rows, so their levels reach the right rows.
                                    If intC.id = 7 Then
                                        clsNEOcGUI.frmMain.viewProps.viewZoneList.pUpdateItemLevel(StringResources.MSG & "1", auSourceLvl)
                                    ElseIf intC.id = 8 Then
                                        clsNEOcGUI.frmMain.viewProps.viewZoneList.pUpdateItemLevel(StringResources.MSG & "2", auSourceLvl)
                                    ElseIf intC.id = 6 Then
                                        clsNEOcGUI.frmMain.viewProps.viewZoneList.pUpdateItemLevel(StringResources.EMIC, auSourceLvl)
                                    Else
                                        ' Numbered sources are updated under four-digit keys, so
                                        ' source 3 is "0003".
                                        clsNEOcGUI.frmMain.viewProps.viewZoneList.pUpdateItemLevel(String.Format("{0:0000}", intC.id), auSourceLvl)
                                    End If
                                End If
                            Next
                            If Not .DLLReference.NeoConfig.zm.sources_cn Is Nothing Then
                                ' The sources_cn levels are fetched once, before the per-source
                                ' reads.
                                .DLLReference.foGetCobranetVumeters()
                                For Each intC In .DLLReference.NeoConfig.zm.sources_cn
                                    Dim level As SByte = 0
                                    If .DLLReference.foGetCobranetSourceVumeter(intC.id, level) Then
                                        auSourceLvl = level.ToString
                                    Else
                                        auSourceLvl = String.Empty
                                    End If
                                    ' Every sources_cn entry is updated here, including ids of 101
                                    ' and above that the rebuild does not list.
                                    clsNEOcGUI.frmMain.viewProps.viewZoneList.pUpdateItemLevel(String.Format("{0:0000}", intC.id), auSourceLvl)
                                Next
                            End If
                        End With
                    End If
                ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsOutputChannelsList And Not (neoRef.DLLReference.NeoConfig.zm.outputs Is Nothing) Then
                    ' The key is resolved into the same ranges as in the output rebuild, so levels
                    ' go to the rows that were listed.
                    Dim currentEquipKey As String = clsNEOcGUI.frmMain.viewProps.viewZoneList.fsGetShowItemKey
                    Dim currentEquipObj As Object = Nothing
                    Dim equipNEO As NEO = Nothing
                    Dim outChStart As Integer = 0
                    Dim outChEnd As Integer = -1
                    If currentEquipKey = String.Empty Then
                        equipNEO = neoRef
                        outChStart = 0
                        outChEnd = equipNEO.DLLReference.NeoConfig.zm.outputs.Length - 1
                    Else
                        currentEquipObj = Sistema.getEquipment(currentEquipKey)
                        If currentEquipObj.GetType = GetType(NEOExtension) Then
                            equipNEO = neoRef
                            ' Same zero-based range as in the rebuild, so levels are read for the
                            ' same rows that were listed.
                            outChStart = CType(currentEquipObj, NEOExtension).FirstOutputChannelId - 1
                            outChEnd = outChStart + CType(currentEquipObj, NEOExtension).OutputCount - 1
                        ElseIf currentEquipObj.GetType = GetType(NEO) Then
                            equipNEO = CType(currentEquipObj, NEO)
                            outChStart = 0
                            outChEnd = equipNEO.DLLReference.NeoConfig.deviceInfo.outputsCount - 1
                        End If
                    End If

                    If Not (equipNEO Is Nothing) Then
                        With equipNEO
                            ' Each output is read from the chosen equipment's zm.outputs by
                            ' zero-based index.
                            Dim out As MELDAREL.Device.NEO240EN.sT_OUTPUT_STATUS
                            For i As Integer = outChStart To outChEnd
                                out = .DLLReference.NeoConfig.zm.outputs(i)
                                If .DLLReference.Online Then
                                    Dim auCollection As Collection = Nothing
                                    Dim level As SByte
                                    ' The level is asked for by the output's id, not by its index.
                                    auCollection = .DLLReference.foGetOutputVumeter(out.id, level)
                                    If auCollection("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                                        auSourceLvl = String.Format("{0:00}", level)
                                    Else
                                        auSourceLvl = String.Empty
                                    End If
                                    ' The per-output result is cleared once its state has been
                                    ' read.
                                    auCollection.Clear()
                                    auCollection = Nothing
                                Else
                                    auSourceLvl = String.Empty
                                End If
                                ' Levels are updated under the four-digit output key, so output 30
                                ' is "0030".
                                clsNEOcGUI.frmMain.viewProps.viewZoneList.pUpdateItemLevel(String.Format("{0:0000}", out.id), auSourceLvl)
                            Next
                        End With
                    End If
                End If
            End If
            ' This hides the wait dialog shown by hGui_StartZoneRefresh. It runs only on ticks
            ' that got the mutex, so the dialog closes at the end of the first tick that gets
            ' through.
            clsNEOcGUI.pHideWaitDialog()
            ' Because of Resume Next, every tick that got the mutex reaches this line. An early
            ' Exit Sub added above would leave the mutex held, and later ticks would give up after
            ' their 1000 ms wait.
            mutProcessingZones.ReleaseMutex()
        End If
    End Sub


#End Region

End Module

' Handles user actions and a periodic refresh for the ZALROVIO microphone bus and the ZALROVIO-Net
' domain of the active NEO controller. Each action handler first checks fcCheckNeoMasterAvailable
' and takes the active controller from Sistema. It then builds a changed device table, domain
' config or single device and sends it through neo.DLLReference. On success it flags the affected
' view and calls pSys2GUIviews, and on failure it calls pShowErrorDialog. hGui_Zalrovio2DevDelete
' and the Offline path of hGui_Zalrovio2SetConfig pass their work on to other handlers here, and
' hGui_ZalrovioDevAdd records key and address pairs on the controller that the refresh later
' resolves. hAPI_NEOZalrovioDevsDataRetrieval runs on the timer that hGui_ZalrovioDevsStartRefresh
' and hGui_ZalrovioDevsStopRefresh control; it holds mutProcessingPaMics while it rebuilds rows
' from NeoConfig, and the shared neoUpdateZALROVIOMics flag and each view's refresh flag decide
' whether a pass builds rows or only marks the view.
Option Explicit On
Imports NEOc.clsNEOcGUI
Imports NEOc.Sys.mdlCommon

''' <summary>
''' As a Module, every member is shared and callable without qualification. The handlers share state
''' with the rest of the program through Sistema, frmMain.viewProps, mutProcessingPaMics,
''' tmrZalrovioDevsDataRetrieval and neoUpdateZALROVIOMics.
''' </summary>
Module mdlZalrovioDevices


#Region " Declarations "

    ''' <summary>
    ''' Module-level, so one value is shared by every caller for the life of the application; it
    ''' starts at DEFAULT_APP_FILES_FULLPATH.
    ''' </summary>
    Friend _zalrovioFilesDir As String = DEFAULT_APP_FILES_FULLPATH

#End Region 'Declarations

#Region " GUI                           --> Handlers "

    ''' <summary>
    ''' Has two uses. With zalrovioMics Nothing, only the ZALROVIONet domain config is written and the mics
    ''' table is left alone. With an array, the whole device table is rewritten and
    ''' ZALROVIONetDomainCong is ignored. An empty array still takes the table path.
    ''' </summary>
    Friend Sub hGui_Zalrovio2SetConfig(zalrovioMics() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO, zalrovioMode As MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES, zalrovioPnp As Boolean, ZALROVIONetDomainCong As MELDAREL.Device.NEO240EN.stACSINET_CONFIG)

        ' The handler starts with the master availability check. Its Collection carries a "state"
        ' entry, and a state other than API_RESULT.OK goes straight to the error dialog in the
        ' outer Else without touching the controller.
        Dim result As Collection = fcCheckNeoMasterAvailable()

        ' Cleared only when the user answers No to the address warning. It gates the write of the
        ' device table, so a cancelled write leaves both the controller and the local list
        ' unchanged.
        Dim proceed As Boolean = True

        If result.Item("state") = API_RESULT.OK Then

            ' The active controller is fetched once and is used for the mode check, the write and
            ' the Offline rebuild alike.
            Dim neo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

            If zalrovioMics Is Nothing Then

                ' Only NEO plus projects send the domain config to the controller. Other projects
                ' make no call and instead build a local result whose state entry is 1.
                If Sistema.isNeoPlusProject Then
                    result = neo.DLLReference.foSetZALROVIONetConfig(ZALROVIONetDomainCong)
                Else
                    If result Is Nothing Then
                        result = New Collection()
                    Else
                        result.Clear()
                    End If
                    result.Add(1, "state")
                End If

                ' Both branches are judged the same way. A state other than NEO_RESULT.OK shows
                ' the error and returns before any editor or view is touched.
                If result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then

                    pShowErrorDialog(result, "")

                    Return

                Else

                    ' The editor is closed only on success. On failure the method has already
                    ' returned, and the editor stays open with the user's values.
                    If frmMain.viewProps.viewZalrovioMicsList.fbEditorIsVisible Then

                        frmMain.viewProps.viewZalrovioMicsList.pCloseZalrovioMicsEditor()

                    End If

                    ' The domain view is flagged before pSys2GUIviews runs, so the next timer pass
                    ' rebuilds the domain rows when fbNeedDataRefresh reports that the view needs
                    ' it.
                    frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pNeedDataRefresh()

                    pSys2GUIviews()

                    Return

                End If

            Else

                ' In AMCP_1 mode (configured, or at runtime in Online), addresses above 8 need
                ' confirmation, and answering No cancels the whole write. In NEO plus projects
                ' only entries marked installed count, so an uninstalled entry at address 12
                ' raises no warning.
                If neo.DLLReference.NeoConfig.zalrovio.busConfiguredMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.AMCP_1 OrElse
                    (Sistema.WorkMode = Sys.WorkingMode.Online AndAlso
                    neo.DLLReference.NeoConfig.zalrovio.busRuntimeMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.AMCP_1) Then

                    ' Set by the first entry that needs the warning, and the scan stops there.
                    ' With addresses 3, 9 and 14 the loop ends at 9, so one dialog is shown
                    ' however many entries pass 8.
                    Dim overV1Limit As Boolean = False

                    For v1dev = 0 To zalrovioMics.Length - 1

                        ' The limit is strict: an entry at address 8 raises nothing, and 9 is the
                        ' first address that counts.
                        If (Sistema.isNeoPlusProject AndAlso zalrovioMics(v1dev).installed AndAlso zalrovioMics(v1dev).addr > 8) OrElse
                            (Not Sistema.isNeoPlusProject AndAlso zalrovioMics(v1dev).addr > 8) Then
                            overV1Limit = True
                            Exit For
                        End If

                    Next

                    ' AndAlso keeps the dialog from opening when no entry passes 8. Only an
                    ' explicit No cancels the write; any other DialogResult lets it go ahead.
                    If overV1Limit AndAlso clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoACSImodoV1maximoExcedido,
                                                                    STR_APP_NAME,
                                                                    clsFrmDialog.Image.Warning,
                                                                    "",
                                                                    False,
                                                                    False,
                                                                    "",
                                                                    False) = System.Windows.Forms.DialogResult.No Then
                        proceed = False
                    End If

                End If

                If proceed Then

                    ' The mode argument is the controller's current configured mode read from
                    ' NeoConfig. It is sent with zalrovioPnp and the full table in one write.
                    result = neo.DLLReference.foSetNewZalrovio2Config(neo.DLLReference.NeoConfig.zalrovio.busConfiguredMode, zalrovioPnp, zalrovioMics)

                    ' On failure the local equipment list and the views stay as they were, because
                    ' the return comes before the Offline rebuild.
                    If result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then

                        pShowErrorDialog(result, "")

                        Return

                    Else

                        If frmMain.viewProps.viewZalrovioMicsList.fbEditorIsVisible Then

                            frmMain.viewProps.viewZalrovioMicsList.pCloseZalrovioMicsEditor()

                        End If

                        ' In Offline mode the local equipment list is rebuilt to mirror the table
                        ' just written. Every ZALROVIO equipment is removed and one is re-added per
                        ' table entry.
                        If Sistema.WorkMode = Sys.WorkingMode.Offline Then

                            ' The keys are copied into a list first because hGui_RemoveEquipment
                            ' changes Sistema.Equipment. The standard .NET collections do not
                            ' allow a collection to change while a For Each is walking it.
                            Dim zalrovioMicsPrio As New List(Of String)()

                            For Each eq As IEquipment In Sistema.Equipment

                                If eq.IsZALROVIO Then
                                    zalrovioMicsPrio.Add(eq.Key)
                                End If

                            Next

                            For Each equipo In zalrovioMicsPrio

                                hGui_RemoveEquipment(equipo, True, True)

                            Next

                            ' Each entry's addr is passed as text and its type as the model, with
                            ' fromDevice True. hGui_ZalrovioDevAdd therefore adds only the local
                            ' equipment and sends nothing back to a controller that already holds
                            ' the table. An entry whose type is none of the four models that
                            ' method builds adds nothing.
                            For x As Integer = 0 To zalrovioMics.Length - 1

                                hGui_ZalrovioDevAdd(zalrovioMics(x).addr, zalrovioMics(x).type, True)

                            Next

                        End If

                        ' The list is flagged in both modes, so the mics rows are rebuilt from the
                        ' new table on a later timer pass.
                        frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()

                        'Actualizamos todas las vistas
                        pSys2GUIviews()

                        Return

                    End If

                End If

            End If

        Else

            ' Reached only when the master check failed, and the dialog shows that check's own
            ' result.
            pShowErrorDialog(result, "")

        End If

    End Sub

    ''' <summary>
    ''' Removes the first table entry with a matching addr and rewrites the table through
    ''' hGui_Zalrovio2SetConfig, keeping the current bus mode and discovery flag. An address not in the
    ''' table rewrites the table unchanged.
    ''' </summary>
    Friend Sub hGui_Zalrovio2DevDelete(addr As Byte)

        ' When the master check fails, nothing is deleted and no dialog is shown, because this
        ' method has no Else branch.
        Dim Result As Collection = fcCheckNeoMasterAvailable()
        If Result.Item("state") = API_RESULT.OK Then

            Dim neo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            Dim acsicfg As New List(Of MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO)()
            ' ToList makes a new List, so removing from it leaves NeoConfig.zalrovio.devicesV2
            ' untouched until hGui_Zalrovio2SetConfig writes the result.
            acsicfg = neo.DLLReference.NeoConfig.zalrovio.devicesV2.ToList()
            For Each acsimic In acsicfg
                ' Only the first entry with this address is removed. If the table held address 5
                ' twice, one entry at 5 would remain after the write.
                If addr = acsimic.addr Then
                    ' Exit For right after Remove matters, because continuing a For Each over a
                    ' List that has just changed throws InvalidOperationException.
                    acsicfg.Remove(acsimic)
                    Exit For
                End If
            Next

            ' The new stACSINET_CONFIG is never used, because a non-Nothing array sends
            ' hGui_Zalrovio2SetConfig down the table path. Removing the last device passes an empty
            ' array, not Nothing.
            hGui_Zalrovio2SetConfig(acsicfg.ToArray, neo.DLLReference.NeoConfig.zalrovio.busConfiguredMode, neo.DLLReference.NeoConfig.zalrovio.discoverEnabled, New MELDAREL.Device.NEO240EN.stACSINET_CONFIG())

        End If

    End Sub

    ''' <summary>
    ''' Locks or unlocks ZALROVIO-Net senders by writing their entries in senderUIDList. ids holds
    ''' 1-based sender numbers, and uids holds the matching hex UIDs at the same positions. Arrays
    ''' that are Nothing, of different lengths or empty end the method silently, and so does a
    ''' failed master check, with no dialog.
    ''' </summary>
    Friend Sub hGui_ZALROVIONetDeviceLocking(lock As Boolean, ids() As Integer, uids() As String)

        If ids IsNot Nothing Then
            If uids IsNot Nothing Then
                If ids.Length = uids.Length Then
                    If ids.Length <> 0 Then

                        Dim result As Collection = fcCheckNeoMasterAvailable()

                        ' Unlike the other handlers, a failed master check here shows nothing.
                        If result.Item("state") = API_RESULT.OK Then

                            Dim senderIdx As Integer
                            Dim neo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                            With neo.DLLReference.NeoConfig
                                ' Edits go to the value returned by Clone and reach the device
                                ' only through foSetZALROVIONetConfig below.
                                Dim netCfg As MELDAREL.Device.NEO240EN.stACSINET_CONFIG = .acsinetConfig.Clone()
                                For i As Integer = 0 To ids.Length - 1
                                    senderIdx = ids(i)
                                    ' Sender numbers outside 1 to senderUIDList.Length are skipped
                                    ' without notice; the rest map to index senderIdx - 1. For
                                    ' example, ids {2}, uids {"00A1B2C3"} and lock True set
                                    ' senderUIDList(1) to &HA1B2C3.
                                    If senderIdx > 0 AndAlso senderIdx <= netCfg.senderUIDList.Length Then
                                        If lock Then
                                            ' uids(i) is parsed as base 16, so "1A" and "0000001A"
                                            ' both give 26. Text that is not hex throws here,
                                            ' before anything is written to the controller.
                                            netCfg.senderUIDList(senderIdx - 1) = Convert.ToUInt32(uids(i), 16)
                                        Else
                                            ' Unlocking writes 0 and ignores the text in uids(i),
                                            ' though uids must still match ids in length to get
                                            ' this far.
                                            netCfg.senderUIDList(senderIdx - 1) = 0
                                        End If
                                    End If
                                Next
                                ' All edits go out in a single write after the loop. Even when
                                ' every id was skipped, the unchanged clone is still written.
                                result = neo.DLLReference.foSetZALROVIONetConfig(netCfg)
                            End With

                            If result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                                pShowErrorDialog(result, "")
                            Else
                                frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pNeedDataRefresh()
                                pSys2GUIviews()
                            End If

                        End If

                    End If
                End If
            End If

        End If

    End Sub

    Friend Sub hGui_ZalrovioDevsStartRefresh(waitTxt As String)
        ' Within this module, only hGui_ZalrovioDevsStopRefresh stops this timer, and it does so
        ' only when neither page is visible.
        tmrZalrovioDevsDataRetrieval.Start()
    End Sub

    Friend Sub hGui_ZalrovioDevsStopRefresh()
        ' The mics and ZALROVIO-Net domain pages share this timer; the page shown next is already visible.
        If frmMain.viewProps.viewZalrovioMicsList.fbIsVisible OrElse frmMain.viewProps.viewNeoPlusZALROVIONetDomain.fbIsVisible Then Return
        ' Once stopped, polling does not resume until hGui_ZalrovioDevsStartRefresh is called
        ' again.
        tmrZalrovioDevsDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Adds one mic at address zalrovioDir. fromDevice True means the device already holds the entry:
    ''' no write is sent, and an occupied address is skipped without a dialog.
    ''' </summary>
    Friend Sub hGui_ZalrovioDevAdd(zalrovioDir As String, zalrovioModel As clsFormZalrovioMicsList.ZalrovioModel, Optional fromDevice As Boolean = False)

        ' result is reused through the method, and whatever it holds last is passed to
        ' pShowErrorDialog at the end.
        Dim result As Collection = fcCheckNeoMasterAvailable()
        ' Set only when the model is none of the four built below, for example ZalrovioModel.All.
        ' In that case nothing is added and no write is sent.
        Dim error_prevent As Boolean = False

        If result.Item("state") = API_RESULT.OK Then

            ' The checks run in order. Nothing or empty text gets the not-specified message, and
            ' text that is not numeric or that rounds above 255 gets the incorrect message.
            ' IsNumeric accepts decimals, so "12.4" passes and CByte later makes it 12, while
            ' "255.6" rounds to 256 and is rejected.
            If zalrovioDir Is Nothing Then

                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionACSInoEspecificada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                Return

            ElseIf zalrovioDir = String.Empty Then

                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionACSInoEspecificada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                Return

            ElseIf Not IsNumeric(zalrovioDir) OrElse Math.Round(CDbl(zalrovioDir)) > Byte.MaxValue Then

                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionACSIincorrecta, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                Return

            Else

                ' fbACSIdirIsFree decides whether the address is taken. A taken address adds
                ' nothing and, unless fromDevice is set, shows the occupied message.
                Dim neo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                'Verificamos si la dirección referente se encuentra libre para su asignación
                If neo.fbACSIdirIsFree(CByte(zalrovioDir)) Then

                    Dim eq As IEquipment = Nothing
                    ' The composite key is the controller's key, a hyphen and the address text, so
                    ' address "5" gives a key ending in "-5". The same key is used for Sistema,
                    ' for the controller's map and for the rollback.
                    Dim zalrovioClave As String = String.Empty

                    ' Each branch builds a different equipment class but sets the same fields.
                    ' Address and Priority both take the address text, the name is the screen
                    ' ordinal for that address under the model's label, and IP and Linked are
                    ' copied from the controller.
                    If zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.VAP Then

                        eq = New FPMic()
                        zalrovioClave = neo.Key & "-" & zalrovioDir

                        DirectCast(eq, FPMic).Address = zalrovioDir
                        eq.Name = Sistema.getOrdinalNameEquipment(STR_SCREEN_SYS_MIC_E, CInt(zalrovioDir))
                        DirectCast(eq, FPMic).IP = neo.IP
                        DirectCast(eq, FPMic).Priority = zalrovioDir
                        eq.Description = My.Resources.StringResources.MicE
                        eq.Model = STR_SYS_MIC_E
                        eq.Linked = neo.Linked

                    ElseIf zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.MPS Then

                        eq = New MPS()
                        zalrovioClave = neo.Key & "-" & zalrovioDir

                        DirectCast(eq, MPS).Address = zalrovioDir
                        eq.Name = Sistema.getOrdinalNameEquipment(STR_SCREEN_SYS_MIC_PA, CInt(zalrovioDir))
                        DirectCast(eq, MPS).IP = neo.IP
                        DirectCast(eq, MPS).Priority = zalrovioDir
                        eq.Description = My.Resources.StringResources.MicPA
                        eq.Model = STR_SYS_MIC_PA
                        eq.Linked = neo.Linked

                    ElseIf zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.MPSplus Then

                        eq = New MPSplus()
                        zalrovioClave = neo.Key & "-" & zalrovioDir

                        DirectCast(eq, MPSplus).Address = zalrovioDir
                        eq.Name = Sistema.getOrdinalNameEquipment(STR_SCREEN_SYS_MIC_PA_PLUS, CInt(zalrovioDir))
                        DirectCast(eq, MPSplus).IP = neo.IP
                        DirectCast(eq, MPSplus).Priority = zalrovioDir
                        eq.Description = My.Resources.StringResources.MicPA
                        eq.Model = STR_SYS_MIC_PA_PLUS
                        eq.Linked = neo.Linked


                    ElseIf zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.v1fes Then

                        eq = New VAP1DE
                        zalrovioClave = neo.Key & "-" & zalrovioDir

                        DirectCast(eq, VAP1DE).Address = zalrovioDir
                        eq.Name = Sistema.getOrdinalNameEquipment(STR_SCREEN_SYS_VAP1FES, CInt(zalrovioDir))
                        DirectCast(eq, VAP1DE).IP = neo.IP
                        DirectCast(eq, VAP1DE).Priority = zalrovioDir
                        eq.Description = My.Resources.StringResources.MicE
                        eq.Model = STR_SYS_VAP1FES
                        eq.Linked = neo.Linked

                    Else

                        error_prevent = True

                    End If

                    If Not error_prevent Then

                        ' The equipment is added under its own key first and then rekeyed to
                        ' zalrovioClave. From then on, the rest of this method, the rollback below
                        ' and later lookups by address all find it under the composite key.
                        Sistema.addEquipment(eq)
                        Sistema.replaceEquipmentKey(eq.Key, zalrovioClave)

                        ' This records the key and address pair that GetZALROVIOKeyByAddress resolves
                        ' during the list refresh.
                        neo.AddACSIdevice(zalrovioClave, CByte(zalrovioDir))

                        eq = Nothing

                        ' The list is flagged before the write is sent. If the write then fails,
                        ' the rollback removes the entry and flags the list again.
                        frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()

                        If Not fromDevice Then

                            ' Only VAP is sent as MIC_E; MPS, MPSplus and v1fes all go out as
                            ' MIC_PA. The address is passed for both byte arguments.
                            If zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.VAP Then
                                result = neo.DLLReference.foSetAddZalrovioDevice(MELDAREL.Device.NEO240EN.MELDAREL_DEVICE_MODELS.MIC_E,
                                                                              CByte(zalrovioDir),
                                                                              CByte(zalrovioDir))
                            Else
                                result = neo.DLLReference.foSetAddZalrovioDevice(MELDAREL.Device.NEO240EN.MELDAREL_DEVICE_MODELS.MIC_PA,
                                                                              CByte(zalrovioDir),
                                                                              CByte(zalrovioDir))
                            End If

                            If result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then

                                ' The rollback undoes both local steps taken above, the equipment
                                ' entry and the key and address pair. A device the controller
                                ' refused is therefore left neither in Sistema nor in the
                                ' controller's map.
                                Sistema.removeEquipment(zalrovioClave)
                                neo.RemoveACSIdeviceByKey(zalrovioClave)
                                frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()

                            Else

                                If Sistema.WorkMode = Sys.WorkingMode.Offline Then
                                    frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()
                                End If

                            End If

                        End If

                    End If

                Else

                    ' Staying silent when fromDevice is set matters for the Offline rebuild in
                    ' hGui_Zalrovio2SetConfig, which re-adds every table entry with fromDevice
                    ' True.
                    If Not fromDevice Then

                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.DireccionACSIocupada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                    End If

                End If

            End If

        End If

        ' Reached by every path except the input-check Returns, including a successful add and the
        ' occupied-address case. It passes whatever result holds at that point: the master check's
        ' result, or the reply to foSetAddZalrovioDevice when a write was sent.
        pShowErrorDialog(result, "")

    End Sub
#End Region 'GUI --> Handlers

#Region " API Async event implemetation "

    ''' <summary>
    ''' Timer-driven refresh of the ZALROVIO mics list or, in NEO plus projects, the ZALROVIONet domain
    ''' view. Only one is refreshed per pass, and the mics list wins when it is visible.
    ''' </summary>
    Friend Sub hAPI_NEOZalrovioDevsDataRetrieval()

        ' Any runtime error from here on jumps to unlocking. The wait dialog is then hidden and
        ' the mutex released even when a call below fails.
        On Error GoTo unlocking

        ' The mutex is held for the whole pass, so other code waiting on mutProcessingPaMics
        ' cannot run while rows are rebuilt. A Mutex must be released by the thread that acquired
        ' it, and the single exit through unlocking keeps that true.
        mutProcessingPaMics.WaitOne()

        ' A failed master check, or a mics view that is Nothing, skips both pages but still passes
        ' through unlocking.
        If fcCheckNeoMasterAvailable().Item("state") = API_RESULT.OK AndAlso
           frmMain.viewProps.viewZalrovioMicsList IsNot Nothing Then

            If frmMain.viewProps.viewZalrovioMicsList.fbIsVisible Then

                Dim neo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                frmMain.viewProps.viewZalrovioMicsList.fbIsInEditMode()

                ' Called on every pass for this page before the update flag is read, whether or
                ' not rows are rebuilt.
                neo.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ACSIdevs)

                ' neoUpdateZALROVIOMics is shared with the domain branch below, and whichever page
                ' handles a pass clears it. A pass that finds the flag set only marks the view and
                ' builds no rows.
                If neoUpdateZALROVIOMics Then
                    frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()
                    neoUpdateZALROVIOMics = False
                Else
                    If frmMain.viewProps.viewZalrovioMicsList.fbNeedDataRefresh Then
                        Dim dataKeys As New Collection

                        ' The bus-mode status is cleared even when devicesV2 is Nothing. In that
                        ' case no rows are added, but pSys2GUIviews and pDataRefreshed still run
                        ' with an empty dataKeys.
                        frmMain.viewProps.viewZalrovioMicsList.pClearBusModeStatus()

                        If neo.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                            Dim busModeString As String = My.Resources.StringResources.ACSIbusMode & ": "
                            Dim discoverEnabled As Boolean = False

                            ' Discovery is enabled when AMCP_1 is configured, or in Online when
                            ' NO_DEFINED is configured and AMCP_1 is the runtime mode.
                            If neo.DLLReference.NeoConfig.zalrovio.busConfiguredMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.AMCP_1 OrElse
                                (neo.DLLReference.NeoConfig.zalrovio.busConfiguredMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.NO_DEFINED AndAlso
                                 Sistema.WorkMode = Sys.WorkingMode.Online AndAlso
                                 neo.DLLReference.NeoConfig.zalrovio.busRuntimeMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.AMCP_1 _
                                ) Then
                                discoverEnabled = True
                            End If

                            ' COMBO_OPS_ZALROVIO_BUS_MODE is indexed by the mode value to get its
                            ' display text, which is appended after the label and colon.
                            busModeString &= COMBO_OPS_ZALROVIO_BUS_MODE(neo.DLLReference.NeoConfig.zalrovio.busConfiguredMode)

                            ' In Online an undefined configured mode is followed by the runtime
                            ' mode in brackets: "label: configured [ runtime ]".
                            If neo.DLLReference.NeoConfig.zalrovio.busConfiguredMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.NO_DEFINED AndAlso
                                Sistema.WorkMode = Sys.WorkingMode.Online Then

                                busModeString &= " [ " & COMBO_OPS_ZALROVIO_BUS_MODE(neo.DLLReference.NeoConfig.zalrovio.busRuntimeMode) & " ]"

                            End If

                            ' The configured mode is passed to the view, not the runtime one, even
                            ' when the status text shows both.
                            frmMain.viewProps.viewZalrovioMicsList.pUpdateBusModeStatus(neo.DLLReference.NeoConfig.zalrovio.busConfiguredMode, discoverEnabled, busModeString)

                            If frmMain.viewProps.viewZalrovioMicsList.fbItemShowed = clsFormZalrovioMicsList.ItemTypeToShow.Mic Then

                                ' Copying the addresses into a Byte array lets Array.IndexOf map
                                ' an address to its table index. An empty table gives an empty
                                ' array, so no address matches and no rows are added.
                                Dim devices(neo.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1) As Byte
                                Dim deviceIndex As Integer = -1
                                Dim eq As IEquipment

                                'Primero guardamos las direcciones de todos los equipos en configuración en el equipo
                                For x As Integer = 0 To neo.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                    devices(x) = neo.DLLReference.NeoConfig.zalrovio.devicesV2(x).addr
                                Next

                                ' Only addresses 1 to 32 are listed, in address order rather than
                                ' table order. A table entry at address 40 never gets a row.
                                For y As Byte = 1 To 32

                                    ' A row needs both parts: a local equipment found through the
                                    ' key recorded by AddACSIdevice for this address, and a table
                                    ' entry at the same address.
                                    eq = Sistema.getEquipment(neo.GetZALROVIOKeyByAddress(y))
                                    ' If the table holds duplicate addresses, IndexOf returns the
                                    ' first one, so only that entry's data is shown.
                                    deviceIndex = Array.IndexOf(devices, y)

                                    'Existe el equipo y el ZALROVIO esta en configruación
                                    If eq IsNot Nothing And deviceIndex >= 0 Then

                                        ' All shows every model. The MPS filter also shows
                                        ' MPSplus and NEXO_ZALROVIO, and the VAP filter also shows
                                        ' VAP1DE.
                                        Dim zalrovioType As clsFormZalrovioMicsList.ZalrovioModel = frmMain.viewProps.viewZalrovioMicsList.fiModelShowed()

                                        'Si no hay previamente ningun tipo escogido o el tipo mostrado
                                        'coincide
                                        If zalrovioType = clsFormZalrovioMicsList.ZalrovioModel.All OrElse
                                            (((eq.GetType Is GetType(MPS)) OrElse
                                              (eq.GetType Is GetType(MPSplus)) OrElse
                                              (eq.GetType Is GetType(NEXO_ZALROVIO))) AndAlso
                                                    zalrovioType = clsFormZalrovioMicsList.ZalrovioModel.MPS) OrElse
                                            (((eq.GetType Is GetType(FPMic)) OrElse
                                              (eq.GetType Is GetType(VAP1DE))) AndAlso
                                                    zalrovioType = clsFormZalrovioMicsList.ZalrovioModel.VAP) Then

                                            ' With no mic selected, every mic that passes the
                                            ' filter gets a row. With one selected, only that
                                            ' mic's row is rebuilt.
                                            If frmMain.viewProps.viewZalrovioMicsList.fsWhichMic = eq.Key Or
                                               frmMain.viewProps.viewZalrovioMicsList.fsWhichMic = String.Empty Then

                                                Dim pttString As String = String.Empty
                                                Dim busyString As String = My.Resources.StringResources.Reposo
                                                Dim fwString As String = String.Empty
                                                Dim fwNextVersion As String = String.Empty
                                                ' Stays STR_SYS_UNKNOWN for an equipment class other
                                                ' than the five checked below, which only the All
                                                ' filter can let through.
                                                Dim eqModelZalrovio As String = STR_SYS_UNKNOWN
                                                Dim zalrovioPresent As Boolean = False
                                                Dim zalrovioTypeMismatched As Boolean = False

                                                If eq.GetType Is GetType(MPS) Then

                                                    eqModelZalrovio = STR_SCREEN_SYS_MIC_PA

                                                ElseIf eq.GetType Is GetType(MPSplus) Then

                                                    eqModelZalrovio = STR_SCREEN_SYS_MIC_PA_PLUS

                                                ElseIf eq.GetType Is GetType(FPMic) Then

                                                    eqModelZalrovio = STR_SCREEN_SYS_MIC_E

                                                ElseIf eq.GetType Is GetType(VAP1DE) Then

                                                    eqModelZalrovio = STR_SCREEN_SYS_VAP1FES

                                                ElseIf eq.GetType Is GetType(NEXO_ZALROVIO) Then

                                                    eqModelZalrovio = STR_SCREEN_SYS_NEXO

                                                End If

                                                ' The first discovered entry at the device's address
                                                ' decides presence, the Talk text and the type
                                                ' check; the word flag sets Talk.
                                                If neo.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                                                    For x As Integer = 0 To neo.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                                        If neo.DLLReference.NeoConfig.zalrovio.discovered(x).addr = devices(deviceIndex) Then
                                                            If neo.DLLReference.NeoConfig.zalrovio.discovered(x).word Then
                                                                pttString = My.Resources.StringResources.Talk
                                                            End If
                                                            If neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIndex).type <>
                                                                 neo.DLLReference.NeoConfig.zalrovio.discovered(x).type Then
                                                                zalrovioTypeMismatched = True
                                                            End If
                                                            zalrovioPresent = True
                                                            Exit For
                                                        End If
                                                    Next
                                                End If

                                                'El equipo no configuration, no hay vínculo
                                                If Sistema.WorkMode = Sys.WorkingMode.Offline Then

                                                    ' Offline leaves the status blank. Otherwise the
                                                    ' first failing check wins, in this order: not
                                                    ' linked, not found, wrong type.
                                                    busyString = String.Empty

                                                ElseIf Not eq.Linked Then

                                                    busyString = My.Resources.StringResources.NoVinculado

                                                ElseIf Not zalrovioPresent Then

                                                    busyString = My.Resources.StringResources.NoEncontrado

                                                ElseIf zalrovioTypeMismatched Then

                                                    busyString = My.Resources.StringResources.TipoIncorrecto

                                                End If

                                                'Si el status contiene el dispositivo deseado, se recaban versiones de firmware
                                                If neo.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                                                    ' Unlike the loop above, this one has no Exit For,
                                                    ' so when two discovered entries share an address
                                                    ' the firmware text comes from the last one. A
                                                    ' progress of 45 turns the next-version text into
                                                    ' that text followed by " [45%]", and 0 adds
                                                    ' nothing.
                                                    For x As Integer = 0 To neo.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                                        If neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIndex).addr = neo.DLLReference.NeoConfig.zalrovio.discovered(x).addr Then
                                                            fwString = neo.DLLReference.NeoConfig.zalrovio.discovered(x).fwVer
                                                            fwNextVersion = neo.DLLReference.NeoConfig.zalrovio.discovered(x).fwNextVer
                                                            If neo.DLLReference.NeoConfig.zalrovio.discovered(x).fwProgress > 0 Then

                                                                fwNextVersion &= " [" & neo.DLLReference.NeoConfig.zalrovio.discovered(x).fwProgress.ToString() & "%]"

                                                            End If

                                                        End If

                                                    Next

                                                End If

                                                ' In VB, a String compared with Nothing is also
                                                ' equal when it is empty, so this turns a Nothing
                                                ' fwVer into String.Empty; an empty one stays empty.
                                                If fwString = Nothing Then
                                                    fwString = String.Empty
                                                End If

                                                ' The address fills two columns. Description, custom
                                                ' priority, PA and VA volumes and supervision come
                                                ' from the table entry, not from the equipment.
                                                frmMain.viewProps.viewZalrovioMicsList.pAddZalrovioMicListEntry(eq.Key,
                                                                                                       eq.Id.ToString(),
                                                                                                       String.Empty,
                                                                                                       String.Empty,
                                                                                                       eq.Name,
                                                                                                       neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIndex).description,
                                                                                                       neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIndex).addr.ToString(),
                                                                                                       neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIndex).addr.ToString(),
                                                                                                       neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIndex).customPrio.ToString(),
                                                                                                      busyString,
                                                                                                      pttString,
                                                                                                      fwString,
                                                                                                      fwNextVersion,
                                                                                                      eqModelZalrovio,
                                                                                                      neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIndex).volPA.ToString(),
                                                                                                      neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIndex).volVA.ToString(),
                                                                                                      False,
                                                                                                      neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIndex).supervision,
                                                                                                      False,
                                                                                                      False,
                                                                                                      False,
                                                                                                      "")

                                                ' Keyed by the equipment Id as text, the same value
                                                ' passed as this row's second argument.
                                                dataKeys.Add(eq.Id.ToString(), eq.Id.ToString())

                                            End If

                                        End If

                                    End If

                                Next

                            ElseIf frmMain.viewProps.viewZalrovioMicsList.fbItemShowed = clsFormZalrovioMicsList.ItemTypeToShow.Profile Then

                                ' The profile view always builds 32 rows, filled by table position
                                ' rather than address, so row 1 shows devicesV2(0) whatever its
                                ' address. With 3 entries, rows 1 to 3 show their priority and
                                ' volumes, and rows 4 to 32 show zeros; entries past the 32nd
                                ' never appear.
                                Dim arrDeviceIndex As Integer = 0
                                Dim zalrovioPrio As Byte = 0
                                Dim zalrovioPaVolume As SByte = 0
                                Dim zalrovioVaVolume As SByte = 0
                                Dim deviceCount As Integer = 0

                                If neo.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                                    deviceCount = neo.DLLReference.NeoConfig.zalrovio.devicesV2.Length
                                End If
                                For x As Byte = 1 To 32
                                    arrDeviceIndex = x - 1

                                    If x <= deviceCount Then
                                        zalrovioPrio = neo.DLLReference.NeoConfig.zalrovio.devicesV2(arrDeviceIndex).customPrio
                                        zalrovioPaVolume = neo.DLLReference.NeoConfig.zalrovio.devicesV2(arrDeviceIndex).volPA
                                        zalrovioVaVolume = neo.DLLReference.NeoConfig.zalrovio.devicesV2(arrDeviceIndex).volVA
                                    Else
                                        zalrovioPrio = 0
                                        zalrovioPaVolume = 0
                                        zalrovioVaVolume = 0
                                    End If
                                    frmMain.viewProps.viewZalrovioMicsList.pAddZalrovioMicListEntry(String.Empty,
                                                                             x.ToString(),
                                                                             String.Empty,
                                                                             String.Empty,
                                                                             String.Empty,
                                                                             String.Empty,
                                                                             x.ToString(),
                                                                             x.ToString(),
                                                                             zalrovioPrio.ToString(),
                                                                             String.Empty, 'busyString,
                                                                             String.Empty, 'ptt
                                                                             String.Empty,
                                                                              String.Empty,
                                                                              String.Empty,
                                                                              zalrovioPaVolume.ToString(),
                                                                             zalrovioVaVolume.ToString(),
                                                                             False,
                                                                             False,
                                                                             False,
                                                                             False,
                                                                             False,
                                                                             x.ToString())

                                    ' Row keys are the text "1" to "32", the same value used as
                                    ' the row's id.
                                    dataKeys.Add(x.ToString(), x.ToString())

                                Next
                            ElseIf frmMain.viewProps.viewZalrovioMicsList.fbItemShowed = clsFormZalrovioMicsList.ItemTypeToShow.Button Then

                                ' The selected mic's key. A key that is not one of the ZALROVIO models
                                ' gives no button rows.
                                Dim selectedMicKey As String = frmMain.viewProps.viewZalrovioMicsList.fsWhichMic
                                Dim eq As IEquipment = Sistema.getEquipment(selectedMicKey)

                                If eq IsNot Nothing Then

                                    If (eq.GetType Is GetType(MPS) OrElse
                                            eq.GetType Is GetType(MPSplus) OrElse
                                            eq.GetType Is GetType(FPMic) OrElse
                                            eq.GetType Is GetType(VAP1DE) OrElse
                                            eq.GetType Is GetType(NEXO_ZALROVIO)) Then

                                        ' Address is stored as text, so it is converted back to a
                                        ' Byte before it is compared with the table.
                                        Dim ACSIdir As Byte
                                        If eq.GetType Is GetType(MPS) Then
                                            ACSIdir = CByte(DirectCast(eq, MPS).Address)
                                        ElseIf eq.GetType Is GetType(MPSplus) Then
                                            ACSIdir = CByte(DirectCast(eq, MPSplus).Address)
                                        ElseIf eq.GetType Is GetType(FPMic) Then
                                            ACSIdir = CByte(DirectCast(eq, FPMic).Address)
                                        ElseIf eq.GetType Is GetType(VAP1DE) Then
                                            ACSIdir = CByte(DirectCast(eq, VAP1DE).Address)
                                        ElseIf eq.GetType Is GetType(NEXO_ZALROVIO) Then
                                            ACSIdir = CByte(DirectCast(eq, NEXO_ZALROVIO).Address)
                                        End If

                                        Dim deviceIdx As Integer = -1
                                        ' The first table entry at the mic's address is used. A
                                        ' mic that is missing from the table gives no button rows
                                        ' at all.
                                        For x As Integer = 0 To neo.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                            If neo.DLLReference.NeoConfig.zalrovio.devicesV2(x).addr = ACSIdir Then
                                                deviceIdx = x
                                                Exit For
                                            End If
                                        Next

                                        If deviceIdx >= 0 Then
                                            Dim zalrovioItem As String = String.Empty
                                            Dim zalrovioNextItem As String = String.Empty

                                            ' Once the entry exists, all 64 rows are built. Rows
                                            ' beyond btnAssignation's length show their own
                                            ' number, so with 10 assignments row 11 shows 11 and
                                            ' row 64 shows 64.
                                            Dim num As Integer = neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIdx).btnAssignation.Length
                                            For i = 0 To 63

                                                If i < num Then

                                                    zalrovioNextItem = neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIdx).btnAssignation(i).ToString()

                                                Else
                                                    zalrovioNextItem = (i + 1).ToString()
                                                End If
                                                zalrovioItem = (i + 1).ToString()

                                                ' standAloneMode and the priority flag are the two
                                                ' sides of btnInGroupMode(i), so exactly one of them
                                                ' is True for each button row.
                                                frmMain.viewProps.viewZalrovioMicsList.pAddZalrovioMicListEntry(String.Empty,
                                                                                                        zalrovioItem,
                                                                                                        String.Empty,
                                                                                                        zalrovioNextItem,
                                                                                                        String.Empty,
                                                                                                        String.Empty,
                                                                                                        String.Empty,
                                                                                                        String.Empty,
                                                                                                        String.Empty,
                                                                                                        String.Empty,
                                                                                                        String.Empty,
                                                                                                        String.Empty,
                                                                                                        String.Empty,
                                                                                                        String.Empty,
                                                                                                        0,
                                                                                                        0,
                                                                                                        False, 'busy (parpadea en rojo),
                                                                                                        False, 'ptt (parpadea en rojo),
                                                                                                        Not neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIdx).btnInGroupMode(i), 'standAloneMode
                                                                                                        neo.DLLReference.NeoConfig.zalrovio.devicesV2(deviceIdx).btnInGroupMode(i), 'prioriy
                                                                                                        False,
                                                                                                        ""
                                                                            )

                                                dataKeys.Add(zalrovioItem, zalrovioItem)

                                            Next i

                                        End If

                                    End If

                                End If
                            End If

                        End If

                        ' pSys2GUIviews runs before pDataRefreshed, and dataKeys is emptied only
                        ' after pDataRefreshed has received it.
                        pSys2GUIviews()

                        frmMain.viewProps.viewZalrovioMicsList.pDataRefreshed(dataKeys)

                        'Eliminamos secciones creadas en la funcion
                        dataKeys.Clear()

                    End If

                End If

            ElseIf Sistema.isNeoPlusProject AndAlso frmMain.viewProps.viewNeoPlusZALROVIONetDomain.fbIsVisible Then
                ' This page is served only when the mics list is hidden. It reads the same
                ' ACSIdevs data version and uses the same shared update flag.
                Dim neo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                neo.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ACSIdevs)

                ' A set flag means this pass only marks the domain view and clears the flag. The
                ' rows are built on a pass where fbNeedDataRefresh is true.
                If neoUpdateZALROVIOMics Then
                    frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pNeedDataRefresh()
                    neoUpdateZALROVIOMics = False

                ElseIf frmMain.viewProps.viewNeoPlusZALROVIONetDomain.fbNeedDataRefresh Then

                    Dim dataKeys As New Collection
                    Dim devicesKeys As New Collection
                    Dim lock_act As Boolean
                    Dim strDispName As String
                    Dim strDispUID As String
                    Dim strMicCount As String
                    Dim strTalking As String
                    Dim strSourceId As String
                    Dim strTalkingMicModel As String
                    Dim strStatus As String
                    Dim dataOnline As Boolean

                    Dim error_des As String = String.Empty

                    Dim id As Integer = 1

                    ' A domain UID of 0 or a sender count of 0 puts the disabled message on the
                    ' UID row. The name and concurrency rows are still added.
                    If (neo.DLLReference.NeoConfig.acsinetConfig.domainUID = 0) OrElse
                        (neo.DLLReference.NeoConfig.acsinetConfig.senderCount = 0) Then
                        error_des = My.Resources.StringResources.ZALROVIONetDominioDeshabilitado
                    End If

                    ' The three config rows get ids 1, 2 and 3, and those ids as text are their
                    ' keys in dataKeys.
                    frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainConfigEntry(id,
                                                                                        My.Resources.StringResources.ZALROVIONetDominioUID,
                                                                                        neo.DLLReference.NeoConfig.acsinetConfig.domainUID,
                                                                                        error_des)
                    dataKeys.Add(id.ToString, id.ToString)
                    id += 1

                    frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainConfigEntry(id,
                                                                                      My.Resources.StringResources.ZALROVIONetDominioNombre,
                                                                                      neo.DLLReference.NeoConfig.acsinetConfig.domainName,
                                                                                      String.Empty)
                    dataKeys.Add(id.ToString, id.ToString)
                    id += 1


                    frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainConfigEntry(id,
                                                                                      My.Resources.StringResources.ZALROVIONetDominioConcurrencia,
                                                                                      neo.DLLReference.NeoConfig.acsinetConfig.concurrency,
                                                                                      String.Empty)
                    dataKeys.Add(id.ToString, id.ToString)

                    ' Receiver rows come only from runtime data, so they appear only in Online.
                    ' Receiver 2 appears only when a backup configuration exists.
                    If Sistema.WorkMode = Sys.WorkingMode.Online Then
                        Dim receptorModel As String
                        Dim receptorUIDStr As String
                        Dim dispName As String = My.Resources.StringResources.ZALROVIONetReceptor & " 1"
                        ' The model code goes through two lookups, first code to inner name and
                        ' then inner name to screen name. A model that resolves to STR_SYS_UNKNOWN
                        ' is shown blank.
                        receptorModel = foGetInnerModelNamedFromMeldarelDeviceModelCode(neo.DLLReference.NeoConfig.acsinetRuntime.receiverModelCode)
                        receptorModel = fsGetScreenModelNamesFromInnerModelNames(receptorModel)
                        If receptorModel = STR_SYS_UNKNOWN Then
                            receptorModel = String.Empty
                        End If
                        If neo.DLLReference.NeoConfig.acsinetRuntime.receiverUID <> 0 Then
                            ' X8 gives eight upper-case hex digits with leading zeros, so a UID of
                            ' 26 shows as 0000001A. A UID of 0 is shown blank.
                            receptorUIDStr = neo.DLLReference.NeoConfig.acsinetRuntime.receiverUID.ToString("X8")
                        Else
                            receptorUIDStr = String.Empty
                        End If
                        frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainDevicesEntry(dispName,
                                                                                   False,
                                                                                   False,
                                                                                   receptorModel,
                                                                                   receptorUIDStr,
                                                                                   String.Empty,
                                                                                   String.Empty,
                                                                                   String.Empty,
                                                                                   String.Empty,
                                                                                   String.Empty,
                                                                                   False)
                        ' Receiver rows are keyed by display name in devicesKeys, which is kept
                        ' apart from the config keys in dataKeys.
                        devicesKeys.Add(dispName, dispName)

                        If neo.DLLReference.NeoConfig.acsinetRuntime.receiverHasBackupConfiguration Then
                            dispName = My.Resources.StringResources.ZALROVIONetReceptor & " 2"
                            receptorModel = foGetInnerModelNamedFromMeldarelDeviceModelCode(neo.DLLReference.NeoConfig.acsinetRuntime.receiverBackupModelCode)
                            receptorModel = fsGetScreenModelNamesFromInnerModelNames(receptorModel)
                            If receptorModel = STR_SYS_UNKNOWN Then
                                receptorModel = String.Empty
                            End If
                            If neo.DLLReference.NeoConfig.acsinetRuntime.receiverBackupUID <> 0 Then
                                receptorUIDStr = neo.DLLReference.NeoConfig.acsinetRuntime.receiverBackupUID.ToString("X8")
                            Else
                                receptorUIDStr = String.Empty
                            End If
                            frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainDevicesEntry(dispName,
                                                                       False,
                                                                       False,
                                                                       receptorModel,
                                                                       receptorUIDStr,
                                                                       String.Empty,
                                                                       String.Empty,
                                                                       String.Empty,
                                                                       String.Empty,
                                                                       String.Empty,
                                                                       False)
                            devicesKeys.Add(dispName, dispName)
                        End If
                    End If


                    ' senderCount sets how many sender rows are tried, and 0 gives none. A sender
                    ' gets a row only when dataOnline becomes True below.
                    For CntSender As Integer = 0 To neo.DLLReference.NeoConfig.acsinetConfig.senderCount - 1
                        Dim dispName As String = My.Resources.StringResources.ZALROVIONetEmisor & " " & (CntSender + 1).ToString
                        Dim ptt_enable As Boolean = False
                        ' Every display value is reset for each sender, so nothing carries over
                        ' from the previous row.
                        lock_act = False
                        strDispName = String.Empty
                        strDispUID = String.Empty
                        strMicCount = String.Empty
                        strTalking = String.Empty
                        strSourceId = String.Empty
                        strTalkingMicModel = String.Empty
                        strStatus = My.Resources.StringResources.ZALROVIONetDispositivoEstadoNoEnlace
                        ' dataOnline records that an entry for this sender exists in the arrays
                        ' being read, not that the sender is reachable. A sender with no entry is
                        ' left out of the view.
                        dataOnline = False

                        ' Online reads live status from acsinetRuntime; other modes show the
                        ' stored config.
                        If Sistema.WorkMode = Sys.WorkingMode.Online Then
                            With neo.DLLReference.NeoConfig.acsinetRuntime
                                If .acsinetSenderStatusList IsNot Nothing AndAlso
                                    (CntSender + 1) >= 1 AndAlso (CntSender + 1) <= .acsinetSenderStatusList.Length Then
                                    ' Both fields are numeric, and any nonzero value counts as
                                    ' enabled or locked.
                                    ptt_enable = (.acsinetSenderStatusList(CntSender).supervisionEnabled <> 0)
                                    lock_act = (.acsinetSenderStatusList(CntSender).lock <> 0)

                                    ' Details are filled in only for a sender with no link error
                                    ' and a model code above 0.
                                    If .acsinetSenderStatusList(CntSender).linkError = False AndAlso
                                        .acsinetSenderStatusList(CntSender).deviceModel > 0 Then
                                        strDispName = foGetInnerModelNamedFromMeldarelDeviceModelCode(CByte(.acsinetSenderStatusList(CntSender).deviceModel))
                                        strDispName = fsGetScreenModelNamesFromInnerModelNames(strDispName)
                                        If strDispName = STR_SYS_UNKNOWN Then
                                            strDispName = String.Empty
                                        End If
                                        If .acsinetSenderStatusList(CntSender).deviceUID <> 0 Then
                                            strDispUID = .acsinetSenderStatusList(CntSender).deviceUID.ToString("X8")
                                        End If
                                        strMicCount = .acsinetSenderStatusList(CntSender).micsCount.ToString
                                        If .acsinetSenderStatusList(CntSender).talking Then
                                            strTalking = My.Resources.StringResources.Si
                                        Else
                                            strTalking = My.Resources.StringResources.No
                                        End If
                                        If .acsinetSenderStatusList(CntSender).sourceId <> 0 Then
                                            strSourceId = .acsinetSenderStatusList(CntSender).sourceId.ToString
                                        End If
                                        ' talkingMicModel is tested as a Boolean, so any nonzero
                                        ' model code adds the talking-mic text. The format
                                        ' receives the model name plus a space, or nothing when
                                        ' the name is unknown, and then the mic address.
                                        If .acsinetSenderStatusList(CntSender).talkingMicModel Then
                                            strTalkingMicModel = foGetInnerModelNamedFromMeldarelDeviceModelCode(CByte(.acsinetSenderStatusList(CntSender).talkingMicModel))
                                            strTalkingMicModel = fsGetScreenModelNamesFromInnerModelNames(strTalkingMicModel)
                                            If strTalkingMicModel = STR_SYS_UNKNOWN Then
                                                strTalkingMicModel = String.Empty
                                            End If
                                            If strTalkingMicModel <> String.Empty Then
                                                strTalkingMicModel += " "
                                            End If
                                            strTalkingMicModel = String.Format(My.Resources.StringResources.ZALROVIONetMicPalabraDetalle,
                                                                               strTalkingMicModel,
                                                                               .acsinetSenderStatusList(CntSender).talkingMicAddr.ToString)
                                        End If
                                        ' Bits 0, 1 and 3 (values 1, 2 and 8) mark an error, while
                                        ' bit 2 and higher bits do not. Flags 04 give the OK text
                                        ' with "04", and flags 0A give the error text with "0A".
                                        If ((.acsinetSenderStatusList(CntSender).statusFlags And 1) Or
                                            (.acsinetSenderStatusList(CntSender).statusFlags And 2) Or
                                            (.acsinetSenderStatusList(CntSender).statusFlags And 8)) <> 0 Then
                                            strStatus = String.Format(My.Resources.StringResources.ZALROVIONetDispositivoEstadoErrorFlags,
                                                                      .acsinetSenderStatusList(CntSender).statusFlags.ToString("X2"))
                                        Else
                                            strStatus = String.Format(My.Resources.StringResources.ZALROVIONetDispositivoEstadoOkFlags,
                                                                      .acsinetSenderStatusList(CntSender).statusFlags.ToString("X2"))
                                        End If
                                    Else
                                        strDispName = String.Empty
                                        strDispUID = String.Empty
                                        strTalkingMicModel = String.Empty
                                        strTalking = String.Empty
                                        strSourceId = String.Empty
                                        strMicCount = String.Empty
                                        ' Without a usable link, a sender with supervision enabled
                                        ' reports a link error, and otherwise it shows no link.
                                        If ptt_enable Then
                                            strStatus = My.Resources.StringResources.ZALROVIONetDispositivoEstadoErrorEnlace
                                        Else
                                            strStatus = My.Resources.StringResources.ZALROVIONetDispositivoEstadoNoEnlace
                                        End If
                                    End If

                                    dataOnline = True
                                End If
                            End With
                        Else
                            With neo.DLLReference.NeoConfig.acsinetConfig
                                If .senderCfgFlagsList IsNot Nothing AndAlso
                                    .senderUIDList IsNot Nothing AndAlso
                                    (CntSender + 1) >= 1 AndAlso (CntSender + 1) <= .senderCfgFlagsList.Length AndAlso
                                    (CntSender + 1) <= .senderUIDList.Length Then
                                    ' Bit 0 of the config flags feeds the ptt column. A UID other
                                    ' than 0 means locked, which matches the 0 that
                                    ' hGui_ZALROVIONetDeviceLocking writes on unlock.
                                    ptt_enable = (.senderCfgFlagsList(CntSender) And 1) <> 0
                                    lock_act = .senderUIDList(CntSender) <> 0
                                    If lock_act Then
                                        strDispUID = .senderUIDList(CntSender).ToString("X8")
                                    End If
                                    ' Rows built from the stored config have a blank status and no
                                    ' model, count or talking details.
                                    strStatus = String.Empty
                                    dataOnline = True
                                End If
                            End With
                        End If
                        If dataOnline Then
                            frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainDevicesEntry(dispName,
                                                                                                     ptt_enable,
                                                                                                     lock_act,
                                                                                                     strDispName,
                                                                                                     strDispUID,
                                                                                                     strMicCount,
                                                                                                     strTalking,
                                                                                                     strSourceId,
                                                                                                     strTalkingMicModel,
                                                                                                     strStatus,
                                                                                                     True)
                            devicesKeys.Add(dispName, dispName)
                        End If
                    Next
                    ' The configured sender count goes to the view even when some senders were
                    ' left out for lack of an entry.
                    frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pSetNumberOfSenders(neo.DLLReference.NeoConfig.acsinetConfig.senderCount)
                    frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pDataRefreshed(dataKeys, devicesKeys)
                    ' Eliminamos secciones creadas en la funcion
                    dataKeys.Clear()
                    devicesKeys.Clear()
                End If
            End If

        End If

' The normal path and the error jump both end here.
unlocking:

        ' The wait dialog is hidden on every pass, whichever page was handled.
        pHideWaitDialog()

        mutProcessingPaMics.ReleaseMutex()

    End Sub

#End Region 'API Async event implemetation

End Module

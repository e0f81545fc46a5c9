''' <summary>
''' Sends ZALROVIO bus and ZALROVIONet domain changes to the master controller, keeps the local equipment
''' list in step with them, and fills the ZALROVIO status views on each refresh tick.
''' </summary>
Module mdlZalrovioDevices

    Friend _zalrovioFilesDir As String = DEFAULT_APP_FILES_FULLPATH


    ''' <summary>
    ''' Establece los parámetros de configuración del bus ZALROVIO para el equipo NEO asociado al sistema, así como la tabla de equipos ZALROVIO del bus usados para el modo 1.
    ''' </summary>
    Friend Sub hGui_Zalrovio2SetConfig(zalrovioMics As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO(), zalrovioMode As MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES, zalrovioPnp As Boolean, ZALROVIONetDomainCong As MELDAREL.Device.NEO240EN.stACSINET_CONFIG)

        ' fcCheckNeoMasterAvailable returns a Collection keyed by "state", and _rslt is reused for
        ' each later controller call. Whichever step ran last is the one the single
        ' pShowErrorDialog call in each branch reports.
        Dim _rslt As Collection = fcCheckNeoMasterAvailable()
        Dim neoObj As NEO
        ' needConfirm only turns False when the user answers No to the mode 1 address warning. The
        ' table is then not written and no error dialog is shown, so the call ends silently.
        Dim needConfirm As Boolean = True

        If _rslt.Item("state") = API_RESULT.OK Then

            ' Master controller object. Its DLLReference.NeoConfig holds the controller's current
            ' ZALROVIO config, which is read below to pick the bus mode, and DLLReference also
            ' carries the write calls.
            neoObj = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.Master)

            ' A Nothing table means only the ZALROVIONet domain config is written, and only in NEO
            ' Plus projects. Otherwise a state of 1 is made up so the views below still close the
            ' editor and refresh.
            If zalrovioMics Is Nothing Then
                ' In a NEO Plus project, the ZALROVIONet domain config is sent as given and its
                ' result replaces the availability result in _rslt.
                If Sistema.isNeoPlusProject Then
                    _rslt = neoObj.DLLReference.foSetZALROVIONetConfig(ZALROVIONetDomainCong)
                Else
                    If _rslt Is Nothing Then
                        _rslt = New Collection
                    Else
                        ' The collection still holds the "state" key from the availability check.
                        ' Collection.Add throws on a duplicate key, so it is emptied before the
                        ' made-up state is added.
                        _rslt.Clear()
                    End If
                    _rslt.Add(1, "state")
                End If

                ' Both the real write result and the made-up state of 1 are tested here, so a
                ' non-Plus project always takes the refresh path.
                If _rslt.Item("state") = 1 Then
                    ' The editor is closed before the views are refreshed, so it does not keep
                    ' showing the mics table from before the write.
                    If frmMain.viewProps.viewZalrovioMicsList.fbEditorIsVisible Then
                        frmMain.viewProps.viewZalrovioMicsList.pCloseZalrovioMicsEditor()
                    End If

                    'Forzar carga de la vista de config de pnp
                    frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pNeedDataRefresh()

                    ' This refresh follows every successful write in this module, after the view
                    ' tied to that write has been flagged for reloading.
                    pSys2GUIviews()

                Else
                    pShowErrorDialog(_rslt, "")
                End If
            Else

                ' The address limit check runs when the configured mode is mode 1, or in Normal
                ' work mode when the runtime mode is mode 1. For example, a bus configured for
                ' another mode but reported running in mode 1 is still checked in Normal mode, but
                ' not in SetupUp mode.
                If neoObj.DLLReference.NeoConfig.zalrovio.busConfiguredMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_1 OrElse (Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso neoObj.DLLReference.NeoConfig.zalrovio.busRuntimeMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_1) Then
                    Dim _tooMuchZalrovioMics As Boolean = False
                    ' Any entry with an address above 8 raises the warning, and the loop stops at
                    ' the first one. In a NEO Plus project only installed entries count: an
                    ' uninstalled entry at address 12 is ignored, an installed one warns. In other
                    ' projects, address 9 warns whatever its installed flag.
                    For _i = 0 To zalrovioMics.Length - 1
                        If (Sistema.isNeoPlusProject AndAlso zalrovioMics(_i).installed AndAlso zalrovioMics(_i).addr > 8) OrElse (Not Sistema.isNeoPlusProject AndAlso zalrovioMics(_i).addr > 8) Then
                            _tooMuchZalrovioMics = True
                            Exit For
                        End If
                    Next

                    If _tooMuchZalrovioMics Then
                        ' Only a No answer cancels. Any other answer goes on and writes the table
                        ' even with addresses above 8.
                        If foShowYesNoDialog(My.Resources.StringResources.AvisoACSImodoV1maximoExcedido, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = Windows.Forms.DialogResult.No Then
                            needConfirm = False
                        End If
                    End If
                End If

                If needConfirm Then

                    ' The bus mode written is the configured mode already held in the controller
                    ' config. The zalrovioMode argument does not change it.
                    _rslt = neoObj.DLLReference.foSetNewZalrovio2Config(neoObj.DLLReference.NeoConfig.zalrovio.busConfiguredMode, zalrovioPnp, zalrovioMics)

                    ' Success is state 1. On failure the local equipment list is left as it was
                    ' and only the error dialog is shown.
                    If _rslt.Item("state") = 1 Then
                        If frmMain.viewProps.viewZalrovioMicsList.fbEditorIsVisible Then
                            frmMain.viewProps.viewZalrovioMicsList.pCloseZalrovioMicsEditor()
                        End If

                        ' In SetupUp mode the local ZALROVIO equipment is rebuilt from the new
                        ' table: every ZALROVIO equipment is removed, then one is added per table
                        ' entry. Keys are gathered first because removing inside the For Each over
                        ' Sistema.Equipment would change the collection being enumerated.
                        If Sistema.WorkMode = Sys.WorkingMode.SetupUp Then
                            Dim _keyList As New List(Of String)
                            For Each equipObj As IEquipment In Sistema.Equipment
                                If equipObj.IsZALROVIO Then
                                    _keyList.Add(equipObj.Key)
                                End If
                            Next
                            For Each _equipToRemove As String In _keyList
                                hGui_RemoveEquipment(_equipToRemove, True, True)
                            Next
                            For _i As Integer = 0 To zalrovioMics.Length - 1
                                ' fromDevice True makes hGui_ZalrovioDevAdd skip sending an add to
                                ' the controller, which already has the table, and skip the
                                ' "address taken" dialog. The table's type byte is cast to
                                ' ZalrovioModel, so a code matching none of the four handled
                                ' models adds nothing. The Byte address is converted to String for
                                ' the parameter.
                                hGui_ZalrovioDevAdd(zalrovioMics(_i).addr, CType(zalrovioMics(_i).type, clsFormZalrovioMicsList.ZalrovioModel), True)
                            Next
                        End If

                        ' The list view is flagged for reload in both work modes. In Normal mode
                        ' only the view changes, while the local equipment list is left untouched.
                        frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()
                        pSys2GUIviews()
                    Else
                        pShowErrorDialog(_rslt, "")
                    End If
                End If

            End If

        Else
            ' The master controller is not available, so the availability result itself is
            ' reported.
            pShowErrorDialog(_rslt, "")
        End If

    End Sub

    ''' <summary>
    ''' Removes one address from the controller's current device table and writes the rest through
    ''' hGui_Zalrovio2SetConfig, keeping its bus mode and discovery flag. That call also rebuilds
    ''' local equipment in SetupUp mode and may raise the mode 1 warning. When the master is
    ''' unavailable nothing is done and no dialog is shown.
    ''' </summary>
    Friend Sub hGui_Zalrovio2DevDelete(addr As Byte)

        Dim _rslt As Collection = fcCheckNeoMasterAvailable()
        Dim neoObj As NEO

        If _rslt.Item("state") = API_RESULT.OK Then
            neoObj = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.Master)

            Dim _newZalrovioMicsTable As New List(Of MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO)
            ' ToList builds a new list, so removing from it does not touch NeoConfig's array. The
            ' table on the controller only changes through the write below.
            _newZalrovioMicsTable = neoObj.DLLReference.NeoConfig.zalrovio.devicesV2.ToList

            ' Removing inside a For Each is only workable because Exit For follows at once; going
            ' on with the enumeration after Remove would throw InvalidOperationException. Only the
            ' first entry with the address is removed, and any later entry with the same address
            ' stays in the table.
            For Each _devInfo As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO In _newZalrovioMicsTable
                If addr = _devInfo.addr Then
                    _newZalrovioMicsTable.Remove(_devInfo)
                    Exit For
                End If
            Next

            ' If no entry has this address, the unchanged table is written back. The ZALROVIONet
            ' config passed is Nothing, which hGui_Zalrovio2SetConfig ignores when a table is given.
            hGui_Zalrovio2SetConfig(_newZalrovioMicsTable.ToArray(), neoObj.DLLReference.NeoConfig.zalrovio.busConfiguredMode, neoObj.DLLReference.NeoConfig.zalrovio.discoverEnabled, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Locks or unlocks ZALROVIONet senders by editing their UID slots in a copy of the domain
    ''' config, then sends that copy in one write. ids and uids are parallel arrays: ids(i) is a
    ''' sender number counted from 1, and uids(i) is that sender's UID in hexadecimal text.
    ''' </summary>
    Friend Sub hGui_ZALROVIONetDeviceLocking(lock As Boolean, ids As Integer(), uids As String())

        ' Nothing arrays, empty arrays or arrays of different lengths do nothing and show no
        ' dialog. The master check is also skipped in that case.
        If ids IsNot Nothing AndAlso uids IsNot Nothing AndAlso ids.Length = uids.Length AndAlso ids.Length <> 0 Then

            Dim _rslt As Collection = fcCheckNeoMasterAvailable()
            Dim _senderId As Integer

            If _rslt.Item("state") = API_RESULT.OK Then
                Dim neoObj As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.Master)
                ' All edits go to the value returned by Clone. The controller only sees them
                ' through the single foSetZALROVIONetConfig call after the loop.
                Dim _newZALROVIONetConfig As MELDAREL.Device.NEO240EN.stACSINET_CONFIG = neoObj.DLLReference.NeoConfig.acsinetConfig.Clone
                For _i = 0 To ids.Length - 1
                    _senderId = ids(_i)

                    ' Sender numbers outside 1 to the UID list length are skipped without notice.
                    ' With a 16-slot list, id 0 and id 17 are ignored, and id 16 writes slot index
                    ' 15.
                    If _senderId > 0 AndAlso _senderId <= _newZALROVIONetConfig.senderUIDList.Length Then
                        If lock Then
                            ' Convert.ToUInt32 with base 16 parses the text as hexadecimal, for
                            ' example "00A1B2C3" gives 10597059. Text that is not hexadecimal
                            ' throws, and nothing here catches it, so the exception reaches the
                            ' caller before anything is written.
                            _newZALROVIONetConfig.senderUIDList(_senderId - 1) = Convert.ToUInt32(uids(_i), 16)
                        Else
                            ' A UID of 0 marks the slot as unlocked. The SetupUp display in
                            ' hAPI_NEOZalrovioDevsDataRetrieval treats any nonzero UID as locked.
                            _newZALROVIONetConfig.senderUIDList(_senderId - 1) = 0
                        End If
                    End If

                Next

                ' The config is written even when every id was skipped, in which case the copy
                ' equals the current config.
                _rslt = neoObj.DLLReference.foSetZALROVIONetConfig(_newZALROVIONetConfig)

                ' Only the ZALROVIONet domain view is flagged for reload; the ZALROVIO mics list
                ' is left as it is.
                If _rslt.Item("state") = 1 Then

                    'Forzar carga de la vista de config de pnp
                    frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pNeedDataRefresh()

                    pSys2GUIviews()
                Else
                    pShowErrorDialog(_rslt, "")
                End If

            End If

        End If

    End Sub

    Friend Sub hGui_ZalrovioDevsStartRefresh(waitTxt As String)

        ' Starts the timer that drives periodic data retrieval for the ZALROVIO views.
        ' hGui_ZalrovioDevsStopRefresh stops it.
        tmrZalrovioDevsDataRetrieval.Start()

    End Sub


    Friend Sub hGui_ZalrovioDevsStopRefresh()

        tmrZalrovioDevsDataRetrieval.Stop()

    End Sub

    ''' <summary>
    ''' Adds one ZALROVIO device of the given model to the local equipment list under the master
    ''' controller. Unless fromDevice is True, it also asks the controller to add the device and
    ''' undoes the local add if the controller refuses. zalrovioDir is the bus address as text.
    ''' </summary>
    Friend Sub hGui_ZalrovioDevAdd(zalrovioDir As String, zalrovioModel As clsFormZalrovioMicsList.ZalrovioModel, Optional fromDevice As Boolean = False)

        Dim _rslt As Collection = fcCheckNeoMasterAvailable()
        Dim unmanagedType As Boolean = False
        Dim neoObj As NEO
        Dim newMic As IEquipment
        Dim newMicKey As String
        Dim _strTitle As String

        ' Address checks only run when the master is available. Otherwise the method falls through
        ' to the final error dialog with the availability result.
        If _rslt.Item("state") = API_RESULT.OK Then

            If zalrovioDir Is Nothing Then
                _strTitle = My.Resources.StringResources.ErrorDireccionACSInoEspecificada
                foShowOkDialog(_strTitle, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Exit Sub
            ElseIf zalrovioDir = String.Empty Then
                _strTitle = My.Resources.StringResources.ErrorDireccionACSInoEspecificada
                foShowOkDialog(_strTitle, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Exit Sub

            ElseIf Not IsNumeric(zalrovioDir) OrElse Math.Round(CDbl(zalrovioDir)) > Byte.MaxValue Then
                _strTitle = My.Resources.StringResources.ErrorDireccionACSIincorrecta
                foShowOkDialog(_strTitle, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Exit Sub
            End If

            neoObj = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.Master)
            ' A taken address adds nothing. It shows the "address in use" warning only when the
            ' call does not come from a device table, so a rebuild from the controller's table
            ' skips taken addresses silently.
            If neoObj.fbACSIdirIsFree(CByte(zalrovioDir)) Then

                newMic = Nothing
                newMicKey = String.Empty

                ' Each branch builds one equipment type in the same way. The key is the master
                ' key, a hyphen and the address, so master key "N1" with address "5" gives "N1-5".
                ' Priority equals the address, and IP and Linked are copied from the master so the
                ' device follows the master's link state.
                If zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.VAP Then
                    newMic = New FPMic
                    newMicKey = neoObj.Key & "-" & zalrovioDir
                    CType(newMic, FPMic).Address = zalrovioDir
                    newMic.Name = Sistema.getOrdinalNameEquipment(STR_SCREEN_SYS_MIC_E, zalrovioDir)
                    CType(newMic, FPMic).IP = neoObj.IP
                    CType(newMic, FPMic).Priority = zalrovioDir
                    newMic.Description = My.Resources.StringResources.MicE
                    newMic.Model = STR_SYS_MIC_E
                    newMic.Linked = neoObj.Linked

                ElseIf zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.MPS Then
                    newMic = New MPS
                    newMicKey = neoObj.Key & "-" & zalrovioDir
                    CType(newMic, MPS).Address = zalrovioDir
                    newMic.Name = Sistema.getOrdinalNameEquipment(STR_SCREEN_SYS_MIC_PA, zalrovioDir)
                    CType(newMic, MPS).IP = neoObj.IP
                    CType(newMic, MPS).Priority = zalrovioDir
                    newMic.Description = My.Resources.StringResources.MicPA
                    newMic.Model = STR_SYS_MIC_PA
                    newMic.Linked = neoObj.Linked

                ElseIf zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.MPSplus Then
                    newMic = New MPSplus
                    newMicKey = neoObj.Key & "-" & zalrovioDir
                    CType(newMic, MPSplus).Address = zalrovioDir
                    newMic.Name = Sistema.getOrdinalNameEquipment(STR_SCREEN_SYS_MIC_PA_PLUS, zalrovioDir)
                    CType(newMic, MPSplus).IP = neoObj.IP
                    CType(newMic, MPSplus).Priority = zalrovioDir
                    newMic.Description = My.Resources.StringResources.MicPA
                    newMic.Model = STR_SYS_MIC_PA_PLUS
                    newMic.Linked = neoObj.Linked

                ElseIf zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.VAP1DE Then
                    newMic = New VAP1DE
                    newMicKey = neoObj.Key & "-" & zalrovioDir
                    CType(newMic, VAP1DE).Address = zalrovioDir
                    newMic.Name = Sistema.getOrdinalNameEquipment(STR_SCREEN_SYS_VAP1FES, zalrovioDir)
                    CType(newMic, VAP1DE).IP = neoObj.IP
                    CType(newMic, VAP1DE).Priority = zalrovioDir
                    newMic.Description = My.Resources.StringResources.MicE
                    newMic.Model = STR_SYS_VAP1FES
                    newMic.Linked = neoObj.Linked
                Else
                    ' Any other model, such as the NULL filter value, adds nothing and sends
                    ' nothing to the controller.
                    unmanagedType = True
                End If

                If Not unmanagedType Then

                    ' The equipment is added under the key it was created with, then renamed to
                    ' the master-address key. That key is registered with the master, and the same
                    ' key is used to remove both entries if the controller rejects the device.
                    Sistema.addEquipment(newMic)
                    Sistema.replaceEquipmentKey(newMic.Key, newMicKey)
                    neoObj.AddACSIdevice(newMicKey, zalrovioDir)
                    ' Only the local reference is dropped; the equipment stays in Sistema under
                    ' newMicKey.
                    newMic = Nothing

                    ' The list is flagged before the controller is asked, so the new row can show
                    ' even while the add is pending. On failure the list is flagged again after
                    ' the removal.
                    frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()

                    If Not fromDevice Then

                        ' Only the VAP model is sent as the microphone device type; MPS, MPSplus
                        ' and VAP1DE are all sent as the other type. The address is passed for
                        ' both address arguments.
                        If zalrovioModel = clsFormZalrovioMicsList.ZalrovioModel.VAP Then
                            _rslt = neoObj.DLLReference.foSetAddZalrovioDevice(MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.ZALROVIO_DEVICE_TYPE__MICROPHONE, zalrovioDir, zalrovioDir)
                        Else
                            _rslt = neoObj.DLLReference.foSetAddZalrovioDevice(MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.ZALROVIO_DEVICE_TYPE__DIME, zalrovioDir, zalrovioDir)
                        End If
                        ' If the controller rejects the add, the equipment and its ZALROVIO
                        ' registration are removed again, so the local model does not keep a
                        ' device the controller lacks.
                        If _rslt.Item("state") <> 1 Then
                            Sistema.removeEquipment(newMicKey)
                            neoObj.RemoveACSIdeviceByKey(newMicKey)
                            frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()
                        ElseIf Sistema.WorkMode = Sys.WorkingMode.SetupUp Then
                            ' On success the list is flagged again only in SetupUp mode. In Normal
                            ' mode the earlier flag stands.
                            frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()
                        End If
                    End If
                End If
            ElseIf Not fromDevice Then
                ' Reached only for a manual add to a taken address.
                _strTitle = My.Resources.StringResources.DireccionACSIocupada
                foShowOkDialog(_strTitle, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            End If
        End If

        ' Every path that does not exit early passes its last result here: either the availability
        ' check or the controller's answer to the add.
        pShowErrorDialog(_rslt, "")

    End Sub

    ''' <summary>
    ''' Runs on each refresh tick and refills whichever ZALROVIO view is visible with table, discovery
    ''' and runtime data.
    ''' </summary>
    Friend Sub hAPI_NEOZalrovioDevsDataRetrieval()

        Dim neoObj As NEO
        Dim zalrovioDataVersion As Object
        Dim str_devName As String
        Dim byteList As Byte()
        Dim i As Integer
        Dim devIdx As Integer
        Dim addr As Byte
        Dim daughters As IEquipment
        Dim zalrovioItemModelToShow As clsFormZalrovioMicsList.ZalrovioModel
        Dim discoveredBusDev_WordSupervision As String
        Dim discoveredBusDev_HwVersion As String
        Dim discoveredBusDev_FwAvailable As String
        Dim discoveredBusDev_ModelInNeo As String
        Dim discoveredBusDev_Status As String
        Dim discoveredBusDev_Found As Boolean
        Dim discoveredBusDev_InvalidType As Boolean
        Dim discoveredBusDev_Count As Integer
        Dim discoveredBusDev_Idx As Integer
        Dim deviceProfPrio As Byte
        Dim deviceProfVolPa As SByte
        Dim deviceProfVolVa As SByte
        Dim profilesCount As Integer
        Dim profileIdx As Integer
        Dim sProfile As String
        Dim deviceGpoCount As Integer
        Dim deviceGpoIdx As Integer
        Dim deviceBtnIdx As Integer
        Dim deviceBtnCount As Integer
        Dim deviceBtnIdxStr As String
        Dim deviceBtnAssign As String
        Dim loopIdx As Byte
        Dim microphoneDir As String
        Dim microphoneObject As IEquipment
        Dim zalrovioNetReceiverIdStr As String
        Dim zalrovioNetReceiverInnerModelCode As String
        Dim zalrovioNetReceiverModel As String
        Dim zalrovioNetReceiverUID As String
        Dim zalrovioNetIdStr As String
        Dim zalrovioNetSupervisionEnabled As Boolean
        Dim zalrovioNetUidLocked As Boolean
        Dim zalrovioNetDevModelStr As String
        Dim zalrovioNetDevUIDStr As String
        Dim zalrovioNetConfiguredUIDStr As String
        Dim zalrovioNetMicsCount As String
        Dim zalrovioNetMicsInSetupMode As String
        Dim zalrovioNetMicsInTalkCode As String
        Dim zalrovioNetMicsInTalkModelStr As String
        Dim zalrovioNetMicsInTalkNeoIdStr As String
        Dim zalrovioNetStatusStr As String
        Dim zalrovioNetConfigured As Boolean

        Try
            ' The mutex is held for the whole refill and released on both the normal path and the
            ' Catch path. A Mutex belongs to the thread that called WaitOne, so ReleaseMutex has
            ' to run on that same thread. Any exception inside only hides the wait dialog and is
            ' dropped.
            mutProcessingPaMics.WaitOne()

            ' At most one view is filled per call. The mics list comes first, and the ZALROVIONet
            ' domain view is only served when the mics list is not visible.
            If fcCheckNeoMasterAvailable.Item("state") = API_RESULT.OK AndAlso frmMain.viewProps.viewZalrovioMicsList IsNot Nothing Then

                If frmMain.viewProps.viewZalrovioMicsList.fbIsVisible Then

                    neoObj = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.Master)

                    frmMain.viewProps.viewZalrovioMicsList.fbIsInEditMode()
                    zalrovioDataVersion = neoObj.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ZALROVIO_MICS_LIST) 'Solicitar datos ZALROVIO

                    ' neoUpdateZALROVIOMics is a module-level flag that other code can set. When
                    ' it is set, this call only flags the view and clears the flag, and the rows
                    ' are rebuilt on a later call once fbNeedDataRefresh reports True.
                    If neoUpdateZALROVIOMics Then
                        frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()
                        neoUpdateZALROVIOMics = False

                    ElseIf frmMain.viewProps.viewZalrovioMicsList.fbNeedDataRefresh() Then

                        ' Collects the key of every row added in this pass. pDataRefreshed
                        ' receives it so the view knows which rows exist now.
                        Dim devKeyListToRetrieve As New Collection

                        ' The bus mode status is cleared first, so it stays empty when the device
                        ' table is Nothing.
                        frmMain.viewProps.viewZalrovioMicsList.pClearBusModeStatus()

                        If neoObj.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then

                            str_devName = My.Resources.StringResources.ACSIbusMode & ": "

                            'Modo de acceso a equipos
                            Dim busInV1Mode As Boolean = False
                            ' busInV1Mode is True when the configured mode is mode 1, or when it
                            ' is auto and the runtime mode in Normal work mode is mode 1. In
                            ' SetupUp an auto bus never counts as mode 1, since runtime data is
                            ' not used there.
                            If neoObj.DLLReference.NeoConfig.zalrovio.busConfiguredMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_1 OrElse (neoObj.DLLReference.NeoConfig.zalrovio.busConfiguredMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_AUTO AndAlso Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso neoObj.DLLReference.NeoConfig.zalrovio.busRuntimeMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_1) Then
                                busInV1Mode = True
                            End If

                            ' The label gives the configured mode's name. In Normal mode with auto
                            ' configured, the runtime mode's name is appended in square brackets.
                            str_devName = str_devName & COMBO_OPS_ZALROVIO_BUS_MODE(neoObj.DLLReference.NeoConfig.zalrovio.busConfiguredMode)
                            If neoObj.DLLReference.NeoConfig.zalrovio.busConfiguredMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_AUTO AndAlso Sistema.WorkMode = Sys.WorkingMode.Normal Then
                                str_devName = str_devName & " [ " & COMBO_OPS_ZALROVIO_BUS_MODE(neoObj.DLLReference.NeoConfig.zalrovio.busRuntimeMode) & " ]"
                            End If
                            frmMain.viewProps.viewZalrovioMicsList.pUpdateBusModeStatus(neoObj.DLLReference.NeoConfig.zalrovio.busConfiguredMode, busInV1Mode, str_devName)


                            ' The table is laid out in one of three ways, chosen by the view: one
                            ' row per device (Dev), 32 fixed profile rows (Profile), or 64 button
                            ' rows for a single device (Button).
                            If frmMain.viewProps.viewZalrovioMicsList.fbItemShowed = clsFormZalrovioMicsList.ItemTypeToShow.Dev Then
                                'Lista de equipos ZALROVIO físicamente encontrados
                                ReDim byteList(neoObj.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1)
                                For i = 0 To neoObj.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                    byteList(i) = neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr
                                Next
                                devIdx = -1

                                ' Addresses 1 to 32 are scanned. A row is only added when the
                                ' address has both local equipment and an entry in the
                                ' controller's table. An address present in just one of them shows
                                ' nothing.
                                For addr = 1 To 32 'De cada "addr"
                                    daughters = Sistema.getEquipment(neoObj.GetZALROVIOKeyByAddress(addr))
                                    devIdx = Array.IndexOf(byteList, addr)

                                    If daughters IsNot Nothing And devIdx >= 0 Then

                                        zalrovioItemModelToShow = frmMain.viewProps.viewZalrovioMicsList.fiModelShowed

                                        ' The NULL filter shows every model. The MPS filter also
                                        ' covers MPSplus and NEXO_ZALROVIO, and the VAP filter also
                                        ' covers VAP1DE.
                                        If zalrovioItemModelToShow = clsFormZalrovioMicsList.ZalrovioModel.NULL OrElse
                                            ((daughters.GetType Is GetType(MPS) OrElse daughters.GetType Is GetType(MPSplus) OrElse daughters.GetType Is GetType(NEXO_ZALROVIO)) AndAlso zalrovioItemModelToShow = clsFormZalrovioMicsList.ZalrovioModel.MPS) OrElse
                                            ((daughters.GetType Is GetType(FPMic) OrElse daughters.GetType Is GetType(VAP1DE)) AndAlso zalrovioItemModelToShow = clsFormZalrovioMicsList.ZalrovioModel.VAP) Then

                                            ' An empty selection shows every device that passes
                                            ' the filter; otherwise only the selected equipment's
                                            ' row is built.
                                            If frmMain.viewProps.viewZalrovioMicsList.fsWhichMic = daughters.Key Or frmMain.viewProps.viewZalrovioMicsList.fsWhichMic = String.Empty Then

                                                ' Per-row defaults: idle status, no word
                                                ' supervision, blank versions and an unknown model,
                                                ' each overwritten below where data exists.
                                                discoveredBusDev_WordSupervision = String.Empty
                                                discoveredBusDev_Status = My.Resources.StringResources.Reposo
                                                discoveredBusDev_HwVersion = String.Empty
                                                discoveredBusDev_FwAvailable = String.Empty
                                                discoveredBusDev_ModelInNeo = STR_SYS_UNKNOWN
                                                discoveredBusDev_Found = False
                                                discoveredBusDev_InvalidType = False

                                                If daughters.GetType Is GetType(MPS) Then
                                                    discoveredBusDev_ModelInNeo = STR_SCREEN_SYS_MIC_PA
                                                ElseIf daughters.GetType Is GetType(MPSplus) Then
                                                    discoveredBusDev_ModelInNeo = STR_SCREEN_SYS_MIC_PA_PLUS
                                                ElseIf daughters.GetType Is GetType(FPMic) Then
                                                    discoveredBusDev_ModelInNeo = STR_SCREEN_SYS_MIC_E
                                                ElseIf daughters.GetType Is GetType(VAP1DE) Then
                                                    discoveredBusDev_ModelInNeo = STR_SCREEN_SYS_VAP1FES
                                                ElseIf daughters.GetType Is GetType(NEXO_ZALROVIO) Then
                                                    discoveredBusDev_ModelInNeo = STR_SCREEN_SYS_NEXO
                                                End If

                                                ' The first pass over the discovered list finds the
                                                ' first entry with this address. It marks word
                                                ' supervision as Talk, flags a type different from
                                                ' the table's, and records that the device was
                                                ' found.
                                                If neoObj.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                                                    discoveredBusDev_Count = neoObj.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                                    For discoveredBusDev_Idx = 0 To discoveredBusDev_Count
                                                        If neoObj.DLLReference.NeoConfig.zalrovio.discovered(discoveredBusDev_Idx).addr = byteList(devIdx) Then
                                                            If neoObj.DLLReference.NeoConfig.zalrovio.discovered(discoveredBusDev_Idx).word Then
                                                                discoveredBusDev_WordSupervision = My.Resources.StringResources.Talk
                                                            End If
                                                            If neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).type <> neoObj.DLLReference.NeoConfig.zalrovio.discovered(discoveredBusDev_Idx).type Then
                                                                discoveredBusDev_InvalidType = True
                                                            End If
                                                            discoveredBusDev_Found = True
                                                            Exit For
                                                        End If
                                                    Next
                                                End If


                                                ' In SetupUp the status column is blank. In Normal
                                                ' mode the first matching case wins: not linked,
                                                ' then not found on the bus, then wrong type,
                                                ' otherwise the idle default stays.
                                                If Sistema.WorkMode = Sys.WorkingMode.SetupUp Then
                                                    discoveredBusDev_Status = String.Empty
                                                Else
                                                    If Not daughters.Linked Then
                                                        discoveredBusDev_Status = My.Resources.StringResources.NoVinculado
                                                    ElseIf Not discoveredBusDev_Found Then
                                                        discoveredBusDev_Status = My.Resources.StringResources.NoEncontrado
                                                    ElseIf discoveredBusDev_InvalidType Then
                                                        discoveredBusDev_Status = My.Resources.StringResources.TipoIncorrecto
                                                    End If
                                                End If


                                                ' The second pass has no Exit For, so when the
                                                ' discovered list holds the address more than once,
                                                ' the last entry's versions are shown. An update
                                                ' progress of 40 gives the next version followed by
                                                ' " [40%]"; a progress of 0 adds nothing.
                                                If neoObj.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                                                    discoveredBusDev_Count = neoObj.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                                    For discoveredBusDev_Idx = 0 To discoveredBusDev_Count
                                                        If neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).addr = neoObj.DLLReference.NeoConfig.zalrovio.discovered(discoveredBusDev_Idx).addr Then
                                                            discoveredBusDev_HwVersion = neoObj.DLLReference.NeoConfig.zalrovio.discovered(discoveredBusDev_Idx).fwVer
                                                            discoveredBusDev_FwAvailable = neoObj.DLLReference.NeoConfig.zalrovio.discovered(discoveredBusDev_Idx).fwNextVer

                                                            If neoObj.DLLReference.NeoConfig.zalrovio.discovered(discoveredBusDev_Idx).fwProgress > 0 Then
                                                                discoveredBusDev_FwAvailable = discoveredBusDev_FwAvailable & " [" & neoObj.DLLReference.NeoConfig.zalrovio.discovered(discoveredBusDev_Idx).fwProgress.ToString & "%]"
                                                            End If

                                                        End If
                                                    Next
                                                End If
                                                ' In VB a string compared with = Nothing also
                                                ' matches an empty string. This step only turns a
                                                ' Nothing firmware version into an empty string.
                                                If discoveredBusDev_HwVersion = Nothing Then
                                                    discoveredBusDev_HwVersion = String.Empty
                                                End If


                                                ' The table address fills two columns, and the ID
                                                ' column uses the equipment's Id, which is also the
                                                ' row key added below.
                                                frmMain.viewProps.viewZalrovioMicsList.pAddZalrovioMicListEntry(daughters.Key, daughters.Id.ToString, String.Empty, String.Empty, daughters.Name,
                                                                                    neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).description, neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).addr.ToString,
                                                                                    neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).addr.ToString, neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).customPrio.ToString,
                                                                                    discoveredBusDev_Status, discoveredBusDev_WordSupervision, discoveredBusDev_HwVersion, discoveredBusDev_FwAvailable, discoveredBusDev_ModelInNeo,
                                                                                    neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).volPA.ToString, neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).volVA.ToString, False, neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).supervision,
                                                                                    False, False, False, "")
                                                devKeyListToRetrieve.Add(daughters.Id.ToString, daughters.Id.ToString)
                                            End If
                                        End If
                                    End If
                                Next

                            ElseIf frmMain.viewProps.viewZalrovioMicsList.fbItemShowed = clsFormZalrovioMicsList.ItemTypeToShow.Profile Then 'Y Si se selecciona modo edición elegir perfiles...

                                ' The Profile layout always lists 32 rows. Row n shows the table
                                ' entry at position n-1, not the entry whose address is n. A
                                ' 3-entry table with addresses 5, 7 and 9 fills rows 1 to 3 with
                                ' those entries' values, and rows 4 to 32 show zeros.
                                deviceProfPrio = 0
                                profilesCount = 0
                                profileIdx = 0
                                deviceProfVolPa = 0
                                deviceProfVolVa = 0
                                If neoObj.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                                    profilesCount = neoObj.DLLReference.NeoConfig.zalrovio.devicesV2.Length
                                End If
                                For loopIdx = 1 To 32 'Se listan ahora los ZALROVIO del PERFIL

                                    profileIdx = loopIdx - 1

                                    sProfile = String.Format("{0}#{1:00}", My.Resources.StringResources.DirecciónAbreviatura, loopIdx)
                                    If loopIdx <= profilesCount Then
                                        deviceProfPrio = neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(profileIdx).customPrio
                                        deviceProfVolPa = neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(profileIdx).volPA
                                        deviceProfVolVa = neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(profileIdx).volVA
                                    Else
                                        deviceProfPrio = 0
                                        deviceProfVolPa = 0
                                        deviceProfVolVa = 0
                                    End If
                                    frmMain.viewProps.viewZalrovioMicsList.pAddZalrovioMicListEntry(String.Empty, loopIdx.ToString, String.Empty, String.Empty, String.Empty,
                                                                        String.Empty, loopIdx.ToString, loopIdx.ToString, deviceProfPrio.ToString,
                                                                        String.Empty, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                        deviceProfVolPa.ToString, deviceProfVolVa.ToString, False, False, False, False, False, loopIdx.ToString)
                                    devKeyListToRetrieve.Add(loopIdx.ToString, loopIdx.ToString)
                                Next

                            ElseIf frmMain.viewProps.viewZalrovioMicsList.fbItemShowed = clsFormZalrovioMicsList.ItemTypeToShow.Button Then 'Y Si se selecciona modo edición elegir botones

                                ' Here fsWhichMic gives an equipment key, and the device's bus
                                ' address is then read from that equipment.
                                microphoneDir = frmMain.viewProps.viewZalrovioMicsList.fsWhichMic()
                                microphoneObject = Sistema.getEquipment(microphoneDir)
                                If microphoneObject IsNot Nothing Then

                                    ' Only the five ZALROVIO equipment types are handled. Any
                                    ' other selection, or no equipment found, gives an empty
                                    ' button list.
                                    If microphoneObject.GetType Is GetType(MPS) OrElse microphoneObject.GetType Is GetType(MPSplus) OrElse microphoneObject.GetType Is GetType(FPMic) OrElse microphoneObject.GetType Is GetType(VAP1DE) OrElse microphoneObject.GetType Is GetType(NEXO_ZALROVIO) Then

                                        If microphoneObject.GetType Is GetType(MPS) Then
                                            addr = CType(microphoneObject, MPS).Address
                                        ElseIf microphoneObject.GetType Is GetType(MPSplus) Then
                                            addr = CType(microphoneObject, MPSplus).Address
                                        ElseIf microphoneObject.GetType Is GetType(FPMic) Then
                                            addr = CType(microphoneObject, FPMic).Address
                                        ElseIf microphoneObject.GetType Is GetType(VAP1DE) Then
                                            addr = CType(microphoneObject, VAP1DE).Address
                                        ElseIf microphoneObject.GetType Is GetType(NEXO_ZALROVIO) Then
                                            addr = CType(microphoneObject, NEXO_ZALROVIO).Address
                                        End If

                                        devIdx = -1

                                        ' Linear search for the table entry whose address matches.
                                        ' If none matches, devIdx stays -1 and no button rows are
                                        ' added.
                                        deviceBtnCount = neoObj.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                        For deviceGpoIdx = 0 To deviceBtnCount
                                            If neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(deviceGpoIdx).addr = addr Then
                                                devIdx = deviceGpoIdx
                                                Exit For
                                            End If
                                        Next

                                        If devIdx >= 0 Then
                                            deviceBtnIdxStr = String.Empty
                                            deviceBtnAssign = String.Empty
                                            deviceGpoCount = neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).btnAssignation.Length
                                            ' Always 64 button rows. Past the end of
                                            ' btnAssignation, a button's assignment defaults to
                                            ' its own number, so with 8 assignments, row 9 shows
                                            ' "9". The two flags passed from btnInGroupMode are
                                            ' always opposites of each other.
                                            For deviceBtnIdx = 0 To 63
                                                If deviceBtnIdx < deviceGpoCount Then
                                                    deviceBtnAssign = neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).btnAssignation(deviceBtnIdx).ToString()
                                                Else
                                                    deviceBtnAssign = (deviceBtnIdx + 1).ToString
                                                End If

                                                deviceBtnIdxStr = (deviceBtnIdx + 1).ToString

                                                frmMain.viewProps.viewZalrovioMicsList.pAddZalrovioMicListEntry(String.Empty, deviceBtnIdxStr, String.Empty, deviceBtnAssign, String.Empty,
                                                                        String.Empty, String.Empty, String.Empty, String.Empty,
                                                                        String.Empty, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                        0, 0, False, False, (Not neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).btnInGroupMode(deviceBtnIdx)), neoObj.DLLReference.NeoConfig.zalrovio.devicesV2(devIdx).btnInGroupMode(deviceBtnIdx),
                                                                        False, "")
                                                devKeyListToRetrieve.Add(deviceBtnIdxStr, deviceBtnIdxStr)
                                            Next
                                        End If
                                    End If
                                End If
                            End If

                        End If

                        ' The view's row set is only handed over when a refill ran this call, and
                        ' the key list is cleared afterwards.
                        pSys2GUIviews()
                        frmMain.viewProps.viewZalrovioMicsList.pDataRefreshed(devKeyListToRetrieve)

                        devKeyListToRetrieve.Clear()
                    End If


                ElseIf Sistema.isNeoPlusProject AndAlso frmMain.viewProps.viewNeoPlusZALROVIONetDomain.fbIsVisible Then
                    neoObj = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.Master)

                    zalrovioDataVersion = neoObj.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ZALROVIO_MICS_LIST) 'Solicitar datos ZALROVIO

                    If neoUpdateZALROVIOMics Then
                        frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pNeedDataRefresh()
                        neoUpdateZALROVIOMics = False

                    ElseIf frmMain.viewProps.viewNeoPlusZALROVIONetDomain.fbNeedDataRefresh() Then

                        Dim devKeyListToRetrieve As New Collection
                        Dim idCollection As New Collection

                        Dim info As String = String.Empty
                        Dim infoIndex As Integer = 1

                        ' A domain UID of 0 or a sender count of 0 puts the "domain disabled" note
                        ' on the UID row only.
                        If neoObj.DLLReference.NeoConfig.acsinetConfig.domainUID = 0 OrElse neoObj.DLLReference.NeoConfig.acsinetConfig.senderCount = 0 Then
                            info = My.Resources.StringResources.ZALROVIONetDominioDeshabilitado
                        End If

                        ' Three fixed config rows numbered 1 to 3 by infoIndex, with keys "1", "2"
                        ' and "3", go into devKeyListToRetrieve, while device rows go into
                        ' idCollection.
                        frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainConfigEntry(infoIndex, My.Resources.StringResources.ZALROVIONetDominioUID, neoObj.DLLReference.NeoConfig.acsinetConfig.domainUID, info)
                        devKeyListToRetrieve.Add(infoIndex.ToString, infoIndex.ToString)
                        infoIndex += 1
                        frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainConfigEntry(infoIndex, My.Resources.StringResources.ZALROVIONetDominioNombre, neoObj.DLLReference.NeoConfig.acsinetConfig.domainName, String.Empty)
                        devKeyListToRetrieve.Add(infoIndex.ToString, infoIndex.ToString)
                        infoIndex += 1
                        frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainConfigEntry(infoIndex, My.Resources.StringResources.ZALROVIONetDominioConcurrencia, neoObj.DLLReference.NeoConfig.acsinetConfig.concurrency, String.Empty)
                        devKeyListToRetrieve.Add(infoIndex.ToString, infoIndex.ToString)

                        ' Receiver rows need runtime data, so they are only added in Normal mode.
                        If Sistema.WorkMode = Sys.WorkingMode.Normal Then

                            zalrovioNetReceiverIdStr = My.Resources.StringResources.ZALROVIONetReceptor & " 1"
                            ' The model code is mapped to an inner name, then to a screen name,
                            ' and an unknown model shows blank. A nonzero UID is shown as eight
                            ' hex digits, so 0xA1B2C3 becomes "00A1B2C3", and 0 shows blank.
                            zalrovioNetReceiverInnerModelCode = foGetInnerModelNamedFromMeldarelDeviceModelCode(neoObj.DLLReference.NeoConfig.acsinetRuntime.receiverModelCode)
                            zalrovioNetReceiverModel = fsGetScreenModelNamesFromInnerModelNames(zalrovioNetReceiverInnerModelCode)
                            If zalrovioNetReceiverModel = STR_SYS_UNKNOWN Then
                                zalrovioNetReceiverModel = String.Empty
                            End If
                            If neoObj.DLLReference.NeoConfig.acsinetRuntime.receiverUID <> 0 Then
                                zalrovioNetReceiverUID = neoObj.DLLReference.NeoConfig.acsinetRuntime.receiverUID.ToString("X8")
                            Else
                                zalrovioNetReceiverUID = String.Empty
                            End If
                            frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainDevicesEntry(zalrovioNetReceiverIdStr, False, False, zalrovioNetReceiverModel, zalrovioNetReceiverUID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, False)
                            idCollection.Add(zalrovioNetReceiverIdStr, zalrovioNetReceiverIdStr)

                            ' The second receiver row only appears when the runtime reports a
                            ' backup receiver configuration.
                            If neoObj.DLLReference.NeoConfig.acsinetRuntime.receiverHasBackupConfiguration Then
                                zalrovioNetReceiverIdStr = My.Resources.StringResources.ZALROVIONetReceptor & " 2"
                                zalrovioNetReceiverInnerModelCode = foGetInnerModelNamedFromMeldarelDeviceModelCode(neoObj.DLLReference.NeoConfig.acsinetRuntime.receiverBackupModelCode)
                                zalrovioNetReceiverModel = fsGetScreenModelNamesFromInnerModelNames(zalrovioNetReceiverInnerModelCode)
                                If zalrovioNetReceiverModel = STR_SYS_UNKNOWN Then
                                    zalrovioNetReceiverModel = String.Empty
                                End If
                                If neoObj.DLLReference.NeoConfig.acsinetRuntime.receiverBackupUID <> 0 Then
                                    zalrovioNetReceiverUID = neoObj.DLLReference.NeoConfig.acsinetRuntime.receiverBackupUID.ToString("X8")
                                Else
                                    zalrovioNetReceiverUID = String.Empty
                                End If
                                frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainDevicesEntry(zalrovioNetReceiverIdStr, False, False, zalrovioNetReceiverModel, zalrovioNetReceiverUID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, False)
                                idCollection.Add(zalrovioNetReceiverIdStr, zalrovioNetReceiverIdStr)
                            End If
                        End If

                        ' One pass per configured sender. A sender count of 0 gives no sender
                        ' rows, and a sender only gets a row once zalrovioNetConfigured is set for
                        ' it.
                        For zalrovioNetSenderIndex = 0 To neoObj.DLLReference.NeoConfig.acsinetConfig.senderCount - 1

                            zalrovioNetIdStr = My.Resources.StringResources.ZALROVIONetEmisor & " " & (zalrovioNetSenderIndex + 1).ToString
                            zalrovioNetSupervisionEnabled = False
                            zalrovioNetUidLocked = False
                            zalrovioNetDevModelStr = String.Empty
                            zalrovioNetDevUIDStr = String.Empty
                            zalrovioNetMicsCount = String.Empty
                            zalrovioNetMicsInSetupMode = String.Empty
                            zalrovioNetMicsInTalkCode = String.Empty
                            zalrovioNetMicsInTalkModelStr = String.Empty
                            zalrovioNetMicsInTalkNeoIdStr = String.Empty
                            ' Per-sender defaults. The "no link" status stays when nothing below
                            ' replaces it.
                            zalrovioNetStatusStr = My.Resources.StringResources.ZALROVIONetDispositivoEstadoNoEnlace
                            zalrovioNetConfigured = False

                            ' Normal mode reads the runtime status list; SetupUp reads only the
                            ' stored config lists.
                            If Sistema.WorkMode = Sys.WorkingMode.Normal Then

                                With neoObj.DLLReference.NeoConfig.acsinetRuntime
                                    ' In Normal mode a sender past the end of the status list gets
                                    ' no row at all.
                                    If .acsinetSenderStatusList IsNot Nothing AndAlso (zalrovioNetSenderIndex + 1) >= 1 AndAlso (zalrovioNetSenderIndex + 1) <= .acsinetSenderStatusList.Length Then

                                        zalrovioNetSupervisionEnabled = .acsinetSenderStatusList(zalrovioNetSenderIndex).supervisionEnabled <> 0
                                        zalrovioNetUidLocked = .acsinetSenderStatusList(zalrovioNetSenderIndex).lock <> 0

                                        ' Details are only filled when the sender reports no link
                                        ' error and a model code above 0. Otherwise all detail
                                        ' columns are blank, and the status shows a link error
                                        ' when supervision is on, or no link when it is off.
                                        If Not .acsinetSenderStatusList(zalrovioNetSenderIndex).linkError AndAlso .acsinetSenderStatusList(zalrovioNetSenderIndex).deviceModel > 0 Then
                                            zalrovioNetDevModelStr = foGetInnerModelNamedFromMeldarelDeviceModelCode(.acsinetSenderStatusList(zalrovioNetSenderIndex).deviceModel)
                                            zalrovioNetDevModelStr = fsGetScreenModelNamesFromInnerModelNames(zalrovioNetDevModelStr)
                                            If zalrovioNetDevModelStr = STR_SYS_UNKNOWN Then
                                                zalrovioNetDevModelStr = String.Empty
                                            End If

                                            If .acsinetSenderStatusList(zalrovioNetSenderIndex).deviceUID <> 0 Then
                                                zalrovioNetDevUIDStr = .acsinetSenderStatusList(zalrovioNetSenderIndex).deviceUID.ToString("X8")
                                            End If

                                            zalrovioNetMicsCount = .acsinetSenderStatusList(zalrovioNetSenderIndex).micsCount.ToString
                                            ' The talking field alone decides the Yes/No text of
                                            ' the setup-mode column.
                                            If .acsinetSenderStatusList(zalrovioNetSenderIndex).talking Then
                                                zalrovioNetMicsInSetupMode = My.Resources.StringResources.Si
                                            Else
                                                zalrovioNetMicsInSetupMode = My.Resources.StringResources.No
                                            End If

                                            If .acsinetSenderStatusList(zalrovioNetSenderIndex).sourceId <> 0 Then
                                                zalrovioNetMicsInTalkNeoIdStr = .acsinetSenderStatusList(zalrovioNetSenderIndex).sourceId.ToString
                                            End If

                                            ' A space is appended only to a non-empty model name,
                                            ' so an unknown model leaves just the address in the
                                            ' formatted text.
                                            If .acsinetSenderStatusList(zalrovioNetSenderIndex).talkingMicModel <> 0 Then
                                                zalrovioNetMicsInTalkModelStr = foGetInnerModelNamedFromMeldarelDeviceModelCode(.acsinetSenderStatusList(zalrovioNetSenderIndex).talkingMicModel)
                                                zalrovioNetMicsInTalkModelStr = fsGetScreenModelNamesFromInnerModelNames(zalrovioNetMicsInTalkModelStr)
                                                If zalrovioNetMicsInTalkModelStr = STR_SYS_UNKNOWN Then
                                                    zalrovioNetMicsInTalkModelStr = String.Empty
                                                End If
                                                If zalrovioNetMicsInTalkModelStr <> String.Empty Then
                                                    zalrovioNetMicsInTalkModelStr = zalrovioNetMicsInTalkModelStr & " "
                                                End If
                                                zalrovioNetMicsInTalkModelStr = String.Format(My.Resources.StringResources.ZALROVIONetMicPalabraDetalle, zalrovioNetMicsInTalkModelStr, .acsinetSenderStatusList(zalrovioNetSenderIndex).talkingMicAddr.ToString)
                                            End If

                                            ' The error format is used when any of the flag bits
                                            ' with values 1, 2 or 8 is set. Flags 0x04 give the OK
                                            ' format with "04", and 0x0A give the error format
                                            ' with "0A". X2 pads to two hex digits.
                                            If ((.acsinetSenderStatusList(zalrovioNetSenderIndex).statusFlags And 1) Or
                                                (.acsinetSenderStatusList(zalrovioNetSenderIndex).statusFlags And 2) Or
                                                (.acsinetSenderStatusList(zalrovioNetSenderIndex).statusFlags And 8)) <> 0 Then
                                                zalrovioNetStatusStr = String.Format(My.Resources.StringResources.ZALROVIONetDispositivoEstadoErrorFlags, .acsinetSenderStatusList(zalrovioNetSenderIndex).statusFlags.ToString("X2"))
                                            Else
                                                zalrovioNetStatusStr = String.Format(My.Resources.StringResources.ZALROVIONetDispositivoEstadoOkFlags, .acsinetSenderStatusList(zalrovioNetSenderIndex).statusFlags.ToString("X2"))
                                            End If

                                        Else
                                            zalrovioNetDevModelStr = String.Empty
                                            zalrovioNetDevUIDStr = String.Empty
                                            zalrovioNetMicsInTalkModelStr = String.Empty
                                            zalrovioNetMicsInSetupMode = String.Empty
                                            zalrovioNetMicsInTalkNeoIdStr = String.Empty
                                            zalrovioNetMicsCount = String.Empty
                                            If zalrovioNetSupervisionEnabled Then
                                                zalrovioNetStatusStr = My.Resources.StringResources.ZALROVIONetDispositivoEstadoErrorEnlace
                                            Else
                                                zalrovioNetStatusStr = My.Resources.StringResources.ZALROVIONetDispositivoEstadoNoEnlace
                                            End If
                                        End If

                                        With neoObj.DLLReference.NeoConfig.acsinetConfig
                                            If .senderCfgFlagsList IsNot Nothing AndAlso .senderUIDList IsNot Nothing AndAlso
                                               (zalrovioNetSenderIndex + 1) >= 1 AndAlso (zalrovioNetSenderIndex + 1) <= .senderCfgFlagsList.Length AndAlso
                                               (zalrovioNetSenderIndex + 1) <= .senderUIDList.Length Then

                                                If .senderUIDList(zalrovioNetSenderIndex) <> 0 Then
                                                    zalrovioNetConfiguredUIDStr = .senderUIDList(zalrovioNetSenderIndex).ToString("X8")
                                                End If

                                            End If
                                        End With

                                        ' In Normal mode a row is added whenever the status list
                                        ' has this sender, whatever the config lists hold.
                                        zalrovioNetConfigured = True
                                    End If
                                End With

                            Else

                                With neoObj.DLLReference.NeoConfig.acsinetConfig
                                    If .senderCfgFlagsList IsNot Nothing AndAlso .senderUIDList IsNot Nothing AndAlso (zalrovioNetSenderIndex + 1) >= 1 AndAlso (zalrovioNetSenderIndex + 1) <= .senderCfgFlagsList.Length AndAlso (zalrovioNetSenderIndex + 1) <= .senderUIDList.Length Then
                                        ' In SetupUp, supervision comes from the flag bit with
                                        ' value 1, and a nonzero stored UID counts as locked and
                                        ' is shown in hex. This matches the 0 that
                                        ' hGui_ZALROVIONetDeviceLocking writes to unlock. The
                                        ' status column is blank.
                                        zalrovioNetSupervisionEnabled = (.senderCfgFlagsList(zalrovioNetSenderIndex) And 1) <> 0
                                        zalrovioNetUidLocked = .senderUIDList(zalrovioNetSenderIndex) <> 0

                                        If zalrovioNetUidLocked Then
                                            zalrovioNetDevUIDStr = .senderUIDList(zalrovioNetSenderIndex).ToString("X8")
                                        End If

                                        zalrovioNetStatusStr = String.Empty
                                        zalrovioNetConfigured = True
                                    End If
                                End With

                            End If

                            If zalrovioNetConfigured Then
                                ' The last argument is True for sender rows and False for the
                                ' receiver rows added above.
                                frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pAddZALROVIONetDomainDevicesEntry(zalrovioNetIdStr, zalrovioNetSupervisionEnabled, zalrovioNetUidLocked, zalrovioNetDevModelStr, zalrovioNetDevUIDStr,
                                                                                                     zalrovioNetMicsCount, zalrovioNetMicsInSetupMode, zalrovioNetMicsInTalkNeoIdStr, zalrovioNetMicsInTalkModelStr, zalrovioNetStatusStr,
                                                                                                     True)
                                idCollection.Add(zalrovioNetIdStr, zalrovioNetIdStr)
                            End If

                        Next

                        ' The full configured sender count is passed even when some senders got no
                        ' row.
                        frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pSetNumberOfSenders(neoObj.DLLReference.NeoConfig.acsinetConfig.senderCount)

                        frmMain.viewProps.viewNeoPlusZALROVIONetDomain.pDataRefreshed(devKeyListToRetrieve, idCollection)
                        devKeyListToRetrieve.Clear()
                        idCollection.Clear()

                    End If

                End If

            End If

            pHideWaitDialog()
            mutProcessingPaMics.ReleaseMutex()

        Catch ex As Exception
            ' Same cleanup as the normal path, so the wait dialog closes and the mutex is freed
            ' even when the refill throws.
            pHideWaitDialog()
            mutProcessingPaMics.ReleaseMutex()
        End Try

    End Sub

End Module

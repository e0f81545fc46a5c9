' Runs firmware uploads, and cancellation of a pending ZALROVIO update, on remote NEO masters, NEO
' extensions and ZALROVIO devices, and starts or stops device discovery.
' hGui_FirmwareDeviceUpdateRequest validates the file and groups the requested entries by IP. It
' then connects to each group in turn, waits until the device is connected and ready, starts the
' upload and waits in a cancel dialog. Each call to hNEO_CheckFirmwareUpload, made under
' mutFileTransfer, updates the progress display. Once the shared transferStatus reaches a finish
' value, it stores a transferResult, returns the status to Idle and hides the dialog.
' hResetOccurred, subscribed to the device's reset event, turns a running transfer into an aborted
' one, and sysUpdating, processing and the shared transfer variables carry state between these
' routines.
Imports LOG


Module mdlFirmwareUpdates
    ''' <summary>
    ''' Groups every ZALROVIO address found behind one device IP, so each IP is connected once.
    ''' </summary>
    Private Structure stZalrovioAddresses
        ''' <summary>
        ''' Also the key of the grouping collection, and the value looked up in colOnlineNeoMasters
        ''' when this group is processed.
        ''' </summary>
        Dim ipAddress As String
        ''' <summary>
        ''' Every ZALROVIO address listed for this IP, in input order; the List is a reference type,
        ''' so adding through a copy of the structure also updates the stored entry.
        ''' </summary>
        Dim zalrovioAddresses As List(Of Byte)
    End Structure


    ''' <summary>
    ''' Counted in one-second sleeps, so each wait loop below asks the user whether to retry after
    ''' about ten seconds without progress.
    ''' </summary>
    Const WAIT_TIMEOUT = 10


    ''' <summary>
    ''' Device object being updated, shared with hNEO_CheckFirmwareUpload; for NEO extensions it is
    ''' created and disposed per device, for the other types it refers to an entry of
    ''' colOnlineNeoMasters and is not closed here.
    ''' </summary>
    Private sysUpdating As MELDAREL.Device.NEO240EN = Nothing
    Private prevDiscoverStarted As Boolean = False
    ''' <summary>
    ''' Set once sending has ended but the transfer is not yet finished, switching the progress
    ''' display to a fixed 100 percent; cleared by most finish statuses, by Idle and at the end of
    ''' each upload.
    ''' </summary>
    Private processing As Boolean = False

    '=========================================================================================================================
    ' DESCR: Arranca el discover para descubrir equipos remotos.
    '=========================================================================================================================
    Friend Sub hGui_FirmwareDeviceDiscoverStart()
        ' Calls run in a fixed order: the running discovery is stopped before
        ' pCleanOnlineNeoMasters and started again only after it.
        mainStopDiscover()
        pCleanOnlineNeoMasters()
        mainStartDiscover()
    End Sub

    '=========================================================================================================================
    ' DESCR: Detiene el discover de equipos remotos.
    '=========================================================================================================================
    Friend Sub hGui_FirmwareDeviceDiscoverStop()
        ' Same stop and clean pair as the start routine, without the restart.
        mainStopDiscover()
        pCleanOnlineNeoMasters()
    End Sub

    ''' <summary>
    ''' Checks the file against the model, asks for confirmation on Update, then connects to each
    ''' grouped device in turn and uploads the firmware or cancels a pending ZALROVIO update.
    ''' </summary>
    Friend Sub hGui_FirmwareDeviceUpdateRequest(ByVal devFwType As clsFormFirmware.FirmwareDevices, ByVal action As clsFormFirmware.FirmwareAction, ByVal dirs() As String, ByVal path As String)
        Dim ldRes As DialogResult
        Dim lbStop As Boolean = False
        ' Counts one-second waits; Byte is enough because the count is reset or the loop left when
        ' it reaches WAIT_TIMEOUT.
        Dim ldWait As Byte = 0
        Dim lbError As Boolean = False
        Dim lsTitle As String = String.Empty
        Dim lsDirMessage As String = String.Empty
        ' 1-based position of the current grouped entry, used for the progress text and to tell
        ' whether entries remain after a cancel.
        Dim lnFileCount As Integer = 0
        Dim lbIsValidFrontal As Boolean = False

        ' Unknown models are rejected before the file is examined.
        If devFwType = clsFormFirmware.FirmwareDevices.Unknowm Then
            Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorModeloDeEquipoDesconocido, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If

        Dim argFwUpdateCollection As Collection = Nothing

        ' Comprobamos que el fichero de firmware corresponde con el modelo a actualizar
        lbIsValidFrontal = MELDAREL.Device.NEO240EN.fCheckValidFrontalFW(path)
        ' ZALROVIO files skip both checks. Any other type needs a valid firmware file, and a frontal
        ' firmware file is accepted only for NEO masters.
        If devFwType <> clsFormFirmware.FirmwareDevices.ZalrovioDevice Then
            If Not (MELDAREL.Device.NEO240EN.fCheckValidFirmwareFile(path)) Then
                Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFicheroFirmwareNoValido, My.Resources.StringResources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning)
                Exit Sub
            ElseIf (lbIsValidFrontal And devFwType <> clsFormFirmware.FirmwareDevices.NeoMasterDevice) Then
                Call clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFicheroFirmwareModeloIncorrecto, My.Resources.StringResources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning)
                Exit Sub
            End If
        End If


        ' Advertencia al usuario
        If action = clsFormFirmware.FirmwareAction.Update Then
            ldRes = clsNEOcGUI.frmDialog.ShowDialog(mdlOEM.STR_APP_NAME, My.Resources.StringResources.updateFirmwareQuestion, clsFrmDialog.Type.YesNo)
        End If

        ' ldRes is set only for Update, so Cancel proceeds without confirmation and an Update
        ' answered No does nothing.
        If ldRes = DialogResult.Yes Or action = clsFormFirmware.FirmwareAction.Cancel Then

            ' ----------------------------------------------------------------------------------------------------------------------------------------------
            ' Primer paso: agrupamos todos los dispositivos por sus direcciones IP, demodo que vamos a procesar todas las direcciones Zalrovio asociadas a cada IP
            Dim hColFirmwareDevices As New Collection

            ' Builds a collection keyed by IP: for NEO types each item is the IP string itself,
            ' for ZALROVIO it is a stZalrovioAddresses record.
            For Each devDir In dirs
                Dim indx As Integer = devDir.IndexOf("@")
                Select Case devFwType
                    Case clsFormFirmware.FirmwareDevices.NeoExtensionDevice, clsFormFirmware.FirmwareDevices.NeoMasterDevice ' NEO ExtensionDevice o NEO2Extension
                        ' For NEO types everything from the first "@" on is dropped, e.g. an entry
                        ' "A@5" becomes "A", which is then both item and key.
                        If indx >= 0 Then devDir = devDir.Remove(indx)
                        hColFirmwareDevices.Add(devDir, devDir)
                    Case clsFormFirmware.FirmwareDevices.ZalrovioDevice ' ZALROVIO
                        ' ZALROVIO entries without "@" are skipped. CByte throws on a part that is not
                        ' numeric or lies outside 0–255, and any text after a second "@" is
                        ' ignored.
                        If indx >= 0 Then
                            Dim zalrovio As String() = devDir.Split("@"c)
                            Dim zalrovioDevice As stZalrovioAddresses
                            ' Worked case: entries "A@3" then "A@7" give one record for A holding
                            ' addresses 3 and 7.
                            If hColFirmwareDevices.Contains(zalrovio(0)) Then
                                zalrovioDevice = hColFirmwareDevices(zalrovio(0))
                                zalrovioDevice.zalrovioAddresses.Add(CByte(zalrovio(1)))
                                ' The stored record is removed and re-added below because a
                                ' Collection item cannot be replaced under its key; this moves IP
                                ' A to the end of the iteration order.
                                hColFirmwareDevices.Remove(zalrovio(0))
                            Else
                                zalrovioDevice.ipAddress = zalrovio(0)
                                zalrovioDevice.zalrovioAddresses = New List(Of Byte)
                                zalrovioDevice.zalrovioAddresses.Add(CByte(zalrovio(1)))
                            End If
                            hColFirmwareDevices.Add(zalrovioDevice, zalrovio(0))
                        End If
                End Select
            Next
            ' ----------------------------------------------------------------------------------------------------------------------------------------------

            For Each devFWdir In hColFirmwareDevices

                Dim devDir As String = String.Empty

                Select Case devFwType
                    Case clsFormFirmware.FirmwareDevices.NeoExtensionDevice, clsFormFirmware.FirmwareDevices.NeoMasterDevice ' NEO ExtensionDevice o NEO2Extension
                        devDir = CStr(devFWdir)
                    Case clsFormFirmware.FirmwareDevices.ZalrovioDevice ' ZALROVIO
                        devDir = CType(devFWdir, stZalrovioAddresses).ipAddress
                End Select

                ' Shared transfer state is reset per device so a result left by the previous
                ' device is not read as this one's.
                transferResult = TransferResultType.None
                transferStatus = TransferStatusType.Idle

                lnFileCount += 1

                If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                    ' A fresh connection per NEO extension, with automatic time update turned off
                    ' before connecting.
                    sysUpdating = New MELDAREL.Device.NEO240EN()
                    sysUpdating.foSetTimeAutoUpdateEnable(False)

                    ' With a cloud connection the device is reached through a local UDP port
                    ' bridged to devDir port 60000; a stream is added only when no port is
                    ' registered yet, then the connection goes to the loopback address on that
                    ' port.
                    If cloudConnActive Then
                        Dim udpLocalPort As Integer = -1
                        If L4ToGrpcBridge.GetUdpDataStreamLocalPort(devDir, 60000, udpLocalPort) = False Then
                            L4ToGrpcBridge.AddUdpDataStream(devDir, 60000, udpLocalPort)
                        End If
                        sysUpdating.foConnect("127.0.0.1", udpLocalPort, False, fsGetAppNameAndVersion(False))
                    Else
                        sysUpdating.foConnect(devDir, 60000, False, fsGetAppNameAndVersion(False))
                    End If
                    sysUpdating.pSetOnline(False, , , 140)
                Else
                    ' NEO master and ZALROVIO entries are looked up by IP in colOnlineNeoMasters.
                    sysUpdating = colOnlineNeoMasters(devDir)
                End If

                ' lbStop set later skips the rest of this device's work but not the following
                ' devices.
                lbStop = False
                ldWait = 0

                ' Esperamos indefinidamente a la conexión del dispositivo remoto
                While sysUpdating.Connected = False Or sysUpdating.FileTransferStatus.recieving Or sysUpdating.FileTransferStatus.sending
                    If ldWait = WAIT_TIMEOUT Then
                        If clsNEOcGUI.frmDialog.ShowDialog(mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.Actualizando + " " + devDir, My.Resources.StringResources.ErrorFirmwareNoConexionEquipoRemoto & vbCrLf & _
                                                                                                My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, clsFrmDialog.Type.YesNo) = DialogResult.Yes Then
                            ldWait = 0
                        Else
                            ' Only NEO extension objects are created here, so only they are closed
                            ' and disposed; a master taken from colOnlineNeoMasters is left as it
                            ' is.
                            If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                sysUpdating.pClose()
                                sysUpdating.Dispose()
                                sysUpdating = Nothing
                            End If
                            lbStop = True
                            Exit While
                        End If
                    End If
                    ldWait += 1
                    Threading.Thread.Sleep(1000)

                End While

                ' Comprobamos si está activado el control remoto del equipo y esperamos a que se active
                If Not lbStop Then
                    lbStop = False
                    ldWait = 0
                    ' Second wait, with the same ten-second retry rule, until OnDate reports the
                    ' translate data version for the device.
                    While Not sysUpdating.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.translate)
                        If ldWait = WAIT_TIMEOUT Then
                            If clsNEOcGUI.frmDialog.ShowDialog(mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.Actualizando + " " + devDir, My.Resources.StringResources.ErrorFirmwareNoRespuestaEquipoRemoto & vbCrLf & _
                                                                                                    My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, clsFrmDialog.Type.YesNo) = DialogResult.Yes Then
                                ldWait = 0
                            Else
                                If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                    sysUpdating.pClose()
                                    sysUpdating.Dispose()
                                    sysUpdating = Nothing
                                End If
                                lbStop = True
                                Exit While
                            End If
                        End If
                        ldWait += 1
                        Threading.Thread.Sleep(1000)

                    End While


                    If Not lbStop Then
                        If action = clsFormFirmware.FirmwareAction.Update Then
                            ' Gives the position among grouped entries, e.g. " (2/3)". Several
                            ' ZALROVIO addresses on one IP count as a single entry.
                            lsDirMessage = " (" + lnFileCount.ToString + "/" + hColFirmwareDevices.Count.ToString + ")"

                            ' Transfer handlers are added before the upload starts and removed on
                            ' the error path, on cancel and in each finish case of
                            ' hNEO_CheckFirmwareUpload.
                            mdlFileTransfers.pAddTransferHandlers(sysUpdating)
                            ' Removing before adding keeps a single subscription when the same
                            ' master object is reused across calls.
                            RemoveHandler sysUpdating.device_reset_occurred, AddressOf hResetOccurred
                            AddHandler sysUpdating.device_reset_occurred, AddressOf hResetOccurred

                            ' Inicio la transferencia/actualización
                            Select Case devFwType
                                Case clsFormFirmware.FirmwareDevices.NeoMasterDevice
                                    ' Check is update launcher from serial lines
                                    Dim isUpdateLauncher As Boolean = True
                                    ' On a master-mode system the upload is refused as busy when
                                    ' the target has the same serial and dotted IP as selection A
                                    ' and that equipment still has queued audio records; no file
                                    ' is sent in that case.
                                    If (Not General.Sistema Is Nothing AndAlso General.Sistema.WorkMode = Sys.WorkingMode.master) Then
                                        Dim neoEquip As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.A)
                                        If (Not neoEquip Is Nothing) Then
                                            If (neoEquip.DLLReference.NeoConfig.deviceInfo.serial = sysUpdating.NeoConfig.deviceInfo.serial And String.Join(".", neoEquip.DLLReference.NeoConfig.ethConfig.ip) = String.Join(".", sysUpdating.NeoConfig.ethConfig.ip)) Then
                                                If (neoEquip.DLLReference.AudioRecordsTxQueue.Length > 0) Then
                                                    ' Check audio queue.
                                                    argFwUpdateCollection = New Collection
                                                    argFwUpdateCollection.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.busy, "state")
                                                    isUpdateLauncher = False
                                                End If
                                            End If
                                            neoEquip = Nothing
                                        End If
                                    End If
                                    If (isUpdateLauncher) Then
                                        ' A frontal file skips the per-device model check;
                                        ' otherwise a failed check yields invalidModel without
                                        ' sending.
                                        If (lbIsValidFrontal Or sysUpdating.fCheckFirmwareModelIsValid(path)) Then
                                            argFwUpdateCollection = sysUpdating.foSetNEOFirmwareUpdate(path, True, False)
                                        Else
                                            argFwUpdateCollection = New Collection
                                            argFwUpdateCollection.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.invalidModel, "state")
                                        End If
                                    End If
                                Case clsFormFirmware.FirmwareDevices.NeoExtensionDevice
                                    If (sysUpdating.fCheckFirmwareModelIsValid(path)) Then
                                        argFwUpdateCollection = sysUpdating.foSetNEOFirmwareUpdate(path, True, False)
                                    Else
                                        argFwUpdateCollection = New Collection
                                        argFwUpdateCollection.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.invalidModel, "state")
                                    End If
                                Case clsFormFirmware.FirmwareDevices.ZalrovioDevice 'ZALROVIO
                                    ' All ZALROVIO addresses grouped under this IP go in one send
                                    ' call.
                                    argFwUpdateCollection = sysUpdating.foSendZalrovioFirmware(path, CType(devFWdir, stZalrovioAddresses).zalrovioAddresses.ToArray(), True)
                                    ' model_name_error from an ZALROVIO send is reported as
                                    ' ZALROVIO_DEVICE_NOT_FOUND in the error dialog.
                                    If argFwUpdateCollection("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.model_name_error Then
                                        argFwUpdateCollection.Clear()
                                        argFwUpdateCollection.Add(API_RESULT.ZALROVIO_DEVICE_NOT_FOUND, "state")
                                    End If
                            End Select

                            ' Any state other than OK ends this device here: handlers are removed,
                            ' the error dialog is shown and the loop moves on.
                            If argFwUpdateCollection("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                                mdlFileTransfers.pRemoveTransferHandlers(sysUpdating)
                                pShowErrorDialog(argFwUpdateCollection, devDir)
                            Else
                                ' Setting Running before starting the timer and the cancel dialog
                                ' lets hNEO_CheckFirmwareUpload report progress and later store
                                ' the outcome.
                                transferStatus = TransferStatusType.Running
                                transferResult = TransferResultType.None
                                transferDirection = TransferDirectionType.Up

                                tmrCheckFirmwareUpdate.Start()

                                ' The code below runs only when the dialog returns Cancel; if
                                ' transferStatus is still Running the user stopped the upload,
                                ' otherwise hNEO_CheckFirmwareUpload has already stored a
                                ' transferResult and set Idle.
                                If clsNEOcGUI.foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido & ":", My.Resources.StringResources.SubiendoActualizacionFirmwareA & " " & devDir & lsDirMessage, clsFrmDialog.Image.Wait) = DialogResult.Cancel Then

                                    mdlFileTransfers.pRemoveTransferHandlers(sysUpdating)

                                    If transferStatus = TransferStatusType.Running Then
                                        tmrCheckFirmwareUpdate.Stop()
                                        ' The upload is aborted on the device side after the timer
                                        ' is stopped, and the status is returned to Idle.
                                        sysUpdating.foUdpFileAbortTransfers()
                                        transferStatus = TransferStatusType.Idle

                                        ' Dropping the remaining updates is offered only when
                                        ' entries remain, e.g. after cancelling entry 2 of 3 but
                                        ' not entry 3 of 3.
                                        If lnFileCount < hColFirmwareDevices.Count Then
                                            If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.CancelarFirmwareUpdatesPendientes, mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.ActualizacionDeFirmware) = DialogResult.Yes Then
                                                transferResult = TransferResultType.None
                                                transferStatus = TransferStatusType.Idle
                                                ' For NEO extensions the device is released and the
                                                ' routine left; for the other types Exit For leaves
                                                ' the loop, which is the routine's last step, so
                                                ' later entries are skipped either way.
                                                If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                                    sysUpdating.pClose()
                                                    sysUpdating.Dispose()
                                                    sysUpdating = Nothing
                                                Else
                                                    Exit For
                                                End If
                                                Exit Sub
                                            End If
                                        End If
                                    Else
                                        ' Reached when the status is no longer Running; a result
                                        ' of None shows no dialog.
                                        Select Case transferResult
                                            Case TransferResultType.Ok, TransferResultType.FWok
                                                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.Dispositivo & ": " & devDir & vbCrLf & My.Resources.StringResources.TransferenciaArchivoCorrecta, mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.ActualizacionDeFirmware, clsFrmDialog.Image.Information)

                                            Case TransferResultType.OkRestart
                                                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.Dispositivo & ": " & devDir & vbCrLf & My.Resources.StringResources.TransferenciaArchivoCorrectaReinicie30sg, mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.ActualizacionDeFirmware, clsFrmDialog.Image.Information)

                                            Case TransferResultType.Err, TransferResultType.FWerror
                                                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.Dispositivo & ": " & devDir & vbCrLf & My.Resources.StringResources.TransferenciaArchivoFallida, mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning)

                                            Case TransferResultType.Deny
                                                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.Dispositivo & ": " & devDir & vbCrLf & My.Resources.StringResources.TransferenciaArchivoDenegada, mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning)

                                            Case TransferResultType.Abort
                                                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.Dispositivo & ": " & devDir & vbCrLf & My.Resources.StringResources.TransferenciaArchivoAbortada, mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning)

                                        End Select
                                    End If

                                    ' Shared state is cleared so the next device starts from Idle
                                    ' with the progress display in sending mode.
                                    tmrCheckFirmwareUpdate.Stop()
                                    transferResult = TransferResultType.None
                                    transferStatus = TransferStatusType.Idle
                                    processing = False

                                    If Not sysUpdating Is Nothing AndAlso devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                        sysUpdating.pClose()
                                        sysUpdating.Dispose()
                                        sysUpdating = Nothing
                                    End If

                                End If
                            End If
                        ElseIf action = clsFormFirmware.FirmwareAction.Cancel Then

                            ' Cancelamos el posible firmwareUpdate del equipo remoto por ZALROVIO
                            argFwUpdateCollection = sysUpdating.foSetZalrovioCancelFwUpdate(CType(devFWdir, stZalrovioAddresses).zalrovioAddresses.ToArray())

                            If argFwUpdateCollection("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                                pShowErrorDialog(argFwUpdateCollection, "")
                            End If

                            If Not sysUpdating Is Nothing Then
                                ' A short pause follows the cancel request before a NEO extension
                                ' connection is closed.
                                Threading.Thread.Sleep(100)
                                If Not lbError AndAlso devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                    sysUpdating.pClose()
                                    sysUpdating.Dispose()
                                    sysUpdating = Nothing
                                End If
                            End If


                        End If


                        ' Final release of a NEO extension object still held after either action,
                        ' so no extension connection outlives its loop pass.
                        If Not sysUpdating Is Nothing AndAlso devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                            sysUpdating.pClose()
                            sysUpdating.Dispose()
                            sysUpdating = Nothing
                        End If

                        ' The result collection is emptied before the next device.
                        argFwUpdateCollection.Clear()

                    End If

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Reports progress and outcome of the running upload from the shared transferStatus. Each
    ''' finish status removes the transfer handlers, stores the matching transferResult, returns the
    ''' status to Idle and hides the dialog shown by hGui_FirmwareDeviceUpdateRequest.
    ''' </summary>
    Friend Sub hNEO_CheckFirmwareUpload()

        On Error GoTo err

        ' Static locals keep their values between calls: checkingFW blocks re-entry while a call
        ' is running, and percentage holds the progress seen on the previous call.
        Static checkingFW As Boolean = False
        Static percentage As Byte = 0

        ' Returns at once when the mutex is not obtained within 100 ms; a later call tries again.
        If (mutFileTransfer.WaitOne(100) = False) Then Return

        If checkingFW = False Then

            checkingFW = True

            Select Case transferStatus
                Case TransferStatusType.FinishError
                    pRemoveTransferHandlers(sysUpdating)
                    transferResult = TransferResultType.Err
                    transferStatus = TransferStatusType.Idle
                    processing = False
                    percentage = 0
                    clsNEOcGUI.frmDialog.Hide()

                Case TransferStatusType.finishDenied
                    pRemoveTransferHandlers(sysUpdating)
                    transferResult = TransferResultType.Deny
                    transferStatus = TransferStatusType.Idle
                    processing = False
                    percentage = 0
                    clsNEOcGUI.frmDialog.Hide()

                Case TransferStatusType.finishAborted
                    pRemoveTransferHandlers(sysUpdating)
                    transferResult = TransferResultType.Abort
                    transferStatus = TransferStatusType.Idle
                    processing = False
                    percentage = 0
                    clsNEOcGUI.frmDialog.Hide()

                Case TransferStatusType.FinishOk
                    pRemoveTransferHandlers(sysUpdating)
                    transferResult = TransferResultType.Ok
                    transferStatus = TransferStatusType.Idle
                    percentage = 0
                    clsNEOcGUI.frmDialog.Hide()

                Case TransferStatusType.FinishOkRestart
                    pRemoveTransferHandlers(sysUpdating)
                    transferResult = TransferResultType.OkRestart
                    transferStatus = TransferStatusType.Idle
                    processing = False
                    percentage = 0
                    clsNEOcGUI.frmDialog.Hide()

                Case TransferStatusType.finishFWupdateOK
                    pRemoveTransferHandlers(sysUpdating)
                    transferResult = TransferResultType.FWok
                    transferStatus = TransferStatusType.Idle
                    processing = False
                    percentage = 0
                    clsNEOcGUI.frmDialog.Hide()

                Case TransferStatusType.finishFWupdateError
                    pRemoveTransferHandlers(sysUpdating)
                    transferResult = TransferResultType.FWerror
                    transferStatus = TransferStatusType.Idle
                    processing = False
                    percentage = 0
                    clsNEOcGUI.frmDialog.Hide()

                ' After a finish case has set Idle, the next call reaching this case stops
                ' tmrCheckFirmwareUpdate.
                Case TransferStatusType.Idle
                    tmrCheckFirmwareUpdate.Stop()
                    transferDirection = TransferDirectionType.None
                    processing = False
                    percentage = 0

                Case TransferStatusType.Running
                    ' While the device still reports sending or receiving, the display shows
                    ' either live progress or, once processing is set, a fixed 100 percent.
                    If (sysUpdating.FileTransferStatus().recieving Or sysUpdating.FileTransferStatus().sending) Then

                        ' GESTIÓN PARA PROCESADO DE FICHEROS EN DESTINO
                        If (processing = True) Then

                            ' Elapsed time is shown as two-digit hours, minutes and seconds, e.g.
                            ' 65 seconds gives 00:01:05.
                            clsNEOcGUI.frmDialog.pSetProgress(100, My.Resources.StringResources.ProcesandoFichero,
                                                               My.Resources.StringResources.TiempoTranscurrido & ": " & String.Format("{0:00}", sysUpdating.FileTransferStatus().elapsedTime.Hours) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus().elapsedTime.Minutes) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus().elapsedTime.Seconds))

                            ' GESTIÓN DE ENVÍO
                        Else
                            clsNEOcGUI.frmDialog.pSetProgress(sysUpdating.FileTransferStatus().progress, My.Resources.StringResources.EnviandoFichero,
                                                               My.Resources.StringResources.TiempoTranscurrido & ": " & String.Format("{0:00}", sysUpdating.FileTransferStatus().elapsedTime.Hours) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus().elapsedTime.Minutes) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus().elapsedTime.Seconds))

                        End If


                        ' Remembered so the next call can see the drop to zero that marks the end
                        ' of sending.
                        percentage = sysUpdating.FileTransferStatus().progress

                    Else

                        ' Se detecta que se ha acabado de enviar el fichero actualizado y se procede a mostrar el proceso de tratado del mismo en el remoto
                        If (percentage > 0 And sysUpdating.FileTransferStatus().progress = 0) Then
                            processing = True
                        End If

                        If (processing = True) Then

                            clsNEOcGUI.frmDialog.pSetProgress(100, My.Resources.StringResources.ProcesandoFichero,
                                                               My.Resources.StringResources.TiempoTranscurrido & ": " & String.Format("{0:00}", sysUpdating.FileTransferStatus().elapsedTime.Hours) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus().elapsedTime.Minutes) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus().elapsedTime.Seconds))

                        End If
                        ' Resetting percentage makes that detection fire only on the first call
                        ' after sending stops.
                        percentage = 0
                    End If
            End Select

            checkingFW = False

        End If

        ' Released only when the handle is still present, on both the normal and the error path.
        If (mutFileTransfer IsNot Nothing) AndAlso (mutFileTransfer.SafeWaitHandle IsNot Nothing) Then
            mutFileTransfer.ReleaseMutex()
        End If

        Return

' Any runtime error jumps here; checkingFW is cleared so later calls are not locked out.
err:
        checkingFW = False
        If (mutFileTransfer IsNot Nothing) AndAlso (mutFileTransfer.SafeWaitHandle IsNot Nothing) Then
            mutFileTransfer.ReleaseMutex()
        End If


    End Sub

    ''' <summary>
    ''' Subscribed to device_reset_occurred during an upload: waits for mutFileTransfer without a
    ''' time limit, then marks a Running transfer as finishAborted so the next check reports Abort;
    ''' any other status is left unchanged.
    ''' </summary>
    Private Sub hResetOccurred()
        mutFileTransfer.WaitOne()
        If transferStatus = TransferStatusType.Running Then
            transferStatus = TransferStatusType.finishAborted
        End If
        mutFileTransfer.ReleaseMutex()
    End Sub

End Module

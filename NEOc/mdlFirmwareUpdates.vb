' Runs firmware uploads and Zalrovio firmware-update cancellations from the firmware form against
' one or more remote devices, handling one device at a time. hGui_FirmwareDeviceUpdateRequest
' validates the file and groups the selected entries by IP address. For each device it gets a
' device object, waits for the device to connect and report its firmware version, starts the
' transfer, then blocks on a modal cancel dialog. While that dialog is open,
' tmrCheckFirmwareUpdate calls hNEO_CheckFirmwareUpload, which reads the shared transferStatus,
' updates the dialog's progress and, on a finish state, records transferResult, returns to Idle
' and hides the dialog. hResetOccurred runs on device threads and marks a running transfer as
' aborted; it and the timer handler hold mutFileTransfer while they touch the shared state.
Imports MELDAREL.Device

Module mdlFirmwareUpdates
    ''' <summary>
    ''' Number of one-second polls each wait loop makes before asking the user whether to retry, so
    ''' each attempt lasts about ten seconds.
    ''' </summary>
    Private Const WAIT_TIMEOUT As Integer = 10
    ''' <summary>
    ''' Collects every Zalrovio bus address chosen behind one IP address, so that a single transfer
    ''' or cancel call per IP carries all of them.
    ''' </summary>
    Private Structure stZalrovioAddresses
        Dim ipAddress As String
        Dim zalrovioAddresses As List(Of Byte)
    End Structure
    ''' <summary>
    ''' Device object for the device now being handled, also read by the timer handler for progress.
    ''' Extension devices get their own connection, which this module closes and disposes. For the
    ''' other models the object comes from colOnlineNeoMasters and is left open.
    ''' </summary>
    Private sysUpdating As NEO240EN = Nothing

    Private prevDiscoverStarted As Boolean = False
    ''' <summary>
    ''' Set once the remote side has the whole file and is processing it, so the dialog shows 100%
    ''' with the processing text. Cleared on finish states and after the dialog returns.
    ''' </summary>
    Private processing As Boolean = False

    ''' <summary>
    ''' Stops any running discovery and calls pCleanOnlineNeoMasters before starting again, so the
    ''' new discovery starts from the cleaned master collection.
    ''' </summary>
    Friend Sub hGui_FirmwareDeviceDiscoverStart()
        mainStopDiscover()
        pCleanOnlineNeoMasters()
        mainStartDiscover()
    End Sub

    ''' <summary>
    ''' Performs the same first two steps as the start handler but does not restart discovery.
    ''' </summary>
    Friend Sub hGui_FirmwareDeviceDiscoverStop()
        mainStopDiscover()
        pCleanOnlineNeoMasters()
    End Sub

    ''' <summary>
    ''' Each entry in dirs is an IP address string, optionally followed by '@' and a Zalrovio bus
    ''' address. Each distinct IP is handled in turn on the calling thread, and Thread.Sleep polling
    ''' blocks that thread while it waits. A failure at one device shows a dialog and moves on to
    ''' the next. The loop ends early only when the user cancels a transfer and then chooses to drop
    ''' the pending updates.
    ''' </summary>
    Friend Sub hGui_FirmwareDeviceUpdateRequest(devFwType As clsFormFirmware.FirmwareDevices, action As clsFormFirmware.FirmwareAction, dirs() As String, path As String)
        Dim result As DialogResult
        Dim wait As Boolean = False
        Dim waitCnt As Byte = 0
        Dim timeOutFlag As Boolean = False
        Dim IPaddress As String = String.Empty
        Dim deviceCount As Integer = 0
        Dim transferDescription As String
        Dim reason As Collection
        Dim bIsFrontalApp As Boolean = False


        ' An unknown model matches no transfer routine, so the request stops before any file
        ' check.
        If devFwType = clsFormFirmware.FirmwareDevices.Unknowm Then
            clsNEOcGUI.foShowOkDialog(My.Resources.ErrorModeloDeEquipoDesconocido, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If

        ' Check valid FW file
        bIsFrontalApp = NEO240EN.fCheckValidFrontalFW(path)

        ' Zalrovio files skip the generic validity check. For the other models the file must pass
        ' fCheckValidFirmwareFile, and a file recognised as frontal firmware is accepted only for
        ' a master.
        If devFwType <> clsFormFirmware.FirmwareDevices.ZalrovioDevice Then
            If (Not NEO240EN.fCheckValidFirmwareFile(path)) Then
                clsNEOcGUI.foShowOkDialog(My.Resources.ErrorFicheroFirmwareNoValido, My.Resources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning)
                Exit Sub
            Else
                If bIsFrontalApp And devFwType <> clsFormFirmware.FirmwareDevices.NeoMasterDevice Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.ErrorFicheroFirmwareModeloIncorrecto, My.Resources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning)
                    Exit Sub
                End If
            End If
        End If

        ' Only updates ask for confirmation. For a cancel, result keeps DialogResult.None, and the
        ' action test on the next condition lets the request go ahead.
        If action = clsFormFirmware.FirmwareAction.Update Then
            result = clsNEOcGUI.frmDialog.ShowDialog(STR_APP_NAME, My.Resources.updateFirmwareQuestion, clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question)
        End If

        If result = DialogResult.Yes Or action = clsFormFirmware.FirmwareAction.Cancel Then

            ' Keyed by IP address. For masters and extensions each item is the IP string itself;
            ' for Zalrovio each item is one stZalrovioAddresses per IP.
            Dim devicesToUpdate As New Collection

            For Each fwDir In dirs

                Select Case devFwType
                    Case clsFormFirmware.FirmwareDevices.NeoMasterDevice, clsFormFirmware.FirmwareDevices.NeoExtensionDevice
                        Dim i As Integer = fwDir.IndexOf("@")
                        If i >= 0 Then
                            fwDir = fwDir.Remove(i)
                        End If
                        devicesToUpdate.Add(fwDir, fwDir)

                    Case clsFormFirmware.FirmwareDevices.ZalrovioDevice
                        ' For Zalrovio, entries without '@' are ignored because they name no bus
                        ' address to send to.
                        Dim i As Integer = fwDir.IndexOf("@")
                        If i >= 0 Then
                            Dim res() As String = fwDir.Split("@"c)
                            Dim zalrovioAddresses As stZalrovioAddresses

                            If devicesToUpdate.Contains(res(0)) Then
                                zalrovioAddresses = devicesToUpdate(res(0))
                                zalrovioAddresses.zalrovioAddresses.Add(CByte(res(1)))
                                devicesToUpdate.Remove(res(0))
                            Else
                                zalrovioAddresses.ipAddress = res(0)
                                zalrovioAddresses.zalrovioAddresses = New List(Of Byte)
                                zalrovioAddresses.zalrovioAddresses.Add(CByte(res(1)))
                            End If

                            devicesToUpdate.Add(zalrovioAddresses, res(0))
                        End If

                End Select

            Next

            For Each item In devicesToUpdate

                ' Resolves this entry's IP: the string itself for masters and extensions, and the
                ' structure's ipAddress for Zalrovio.
                ipAddress = String.Empty
                Select Case devFwType
                    Case clsFormFirmware.FirmwareDevices.NeoMasterDevice, clsFormFirmware.FirmwareDevices.NeoExtensionDevice
                        ipAddress = CStr(item)

                    Case clsFormFirmware.FirmwareDevices.ZalrovioDevice
                        ipAddress = CType(item, stZalrovioAddresses).ipAddress

                End Select

                ' Resets the shared transfer state before touching the device, so the timer
                ' handler never acts on the previous device's outcome.
                transferResult = TransferResultType.None
                transferStatus = TransferStatusType.Idle


                ' If there is no connection inmediatly it means that there is no remote equpment.
                deviceCount += 1
                ' Extension devices get a new connection here with automatic time updates turned
                ' off. For masters and Zalrovio the object is looked up in colOnlineNeoMasters by
                ' IP, and indexing a Collection with a missing key throws, so the IP must already
                ' be online there.
                If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                    sysUpdating = New NEO240EN()
                    sysUpdating.foSetTimeAutoUpdateEnable(False)

                    If cloudConnActive Then
                        Dim localPort As Integer = -1
                        If L4ToGrpcBridge.GetUdpDataStreamLocalPort(ipAddress, NEO_DLL_PORT_UDP, localPort) = False Then
                            L4ToGrpcBridge.AddUdpDataStream(ipAddress, NEO_DLL_PORT_UDP, localPort)
                        End If
                        sysUpdating.foConnect("127.0.0.1", localPort, False, fsGetAppNameAndVersion(False))
                    Else
                        sysUpdating.foConnect(ipAddress, NEO_DLL_PORT_UDP, False, fsGetAppNameAndVersion(False))
                    End If

                    sysUpdating.pSetOnline(False)
                Else
                    sysUpdating = colOnlineNeoMasters(ipAddress)
                End If
                wait = False

                ' Waits until the device is connected and no file transfer is running, polling
                ' once a second. The count is tested before it is incremented, so the retry dialog
                ' first appears after ten sleeps. Retry resets the count; declining releases a
                ' fresh extension connection and sets wait so this device is skipped.
                waitCnt = 0
                While (Not sysUpdating.Connected = True) Or (sysUpdating.FileTransferStatus.recieving) Or (sysUpdating.FileTransferStatus.sending)
                    If waitCnt = WAIT_TIMEOUT Then
                        result = clsNEOcGUI.frmDialog.ShowDialog(STR_APP_NAME + " - " + My.Resources.Actualizando + " " + ipAddress, My.Resources.ErrorFirmwareNoConexionEquipoRemoto & vbNewLine & My.Resources.PreguntaDeseaIntentarloDeNuevo, clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question)
                        If result = DialogResult.Yes Then
                            waitCnt = 0
                        Else
                            If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                sysUpdating.pClose()
                                sysUpdating.Dispose()
                                sysUpdating = Nothing
                            End If
                            wait = True
                            Exit While
                        End If
                    End If
                    waitCnt += 1
                    Threading.Thread.Sleep(1000)
                End While


                ' Here wait = True means the user gave up on this device; everything below is
                ' skipped and the loop goes on with the next entry.
                If Not wait Then
                    wait = False
                    waitCnt = 0
                    ' A second wait of the same shape: the device must report its firmware version
                    ' data through OnDate before any transfer starts.
                    While (Not sysUpdating.OnDate(NEO240EN.NEO_DATA_VERSIONS.FW_VERSION))
                        If waitCnt = WAIT_TIMEOUT Then
                            result = clsNEOcGUI.frmDialog.ShowDialog(STR_APP_NAME + " - " + My.Resources.Actualizando + " " + ipAddress, My.Resources.ErrorFirmwareNoRespuestaEquipoRemoto & vbNewLine & My.Resources.PreguntaDeseaIntentarloDeNuevo, clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question)
                            If result = DialogResult.Yes Then
                                waitCnt = 0
                            Else
                                If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                    sysUpdating.pClose()
                                    sysUpdating.Dispose()
                                    sysUpdating = Nothing
                                End If
                                wait = True
                                Exit While
                            End If
                        End If
                        waitCnt += 1
                        Threading.Thread.Sleep(1000)
                    End While

                    If Not wait Then
                        Select Case action
                            Case clsFormFirmware.FirmwareAction.Update

                                ' Position text for the dialog, e.g. ' (2/3)' while handling the
                                ' second of three devices.
                                transferDescription = " (" & deviceCount.ToString & "/" & devicesToUpdate.Count.ToString & ")"

                                ' Transfer handlers are attached here and removed again on every
                                ' exit path. Removing hResetOccurred before adding it stops a
                                ' device object that is reused across requests from holding the
                                ' handler twice, which would make it run twice per reset.
                                pAddTransferHandlers(sysUpdating)
                                RemoveHandler sysUpdating.device_reset_occurred, AddressOf hResetOccurred
                                AddHandler sysUpdating.device_reset_occurred, AddressOf hResetOccurred
                                Select Case devFwType
                                    Case clsFormFirmware.FirmwareDevices.NeoMasterDevice
                                        Dim bProgramaEquipo As Boolean = True

                                        ' The same-device test is done only in online mode with an
                                        ' active controller. It needs both an equal serial and an
                                        ' equal IP, each IP joined with dots from its config. When
                                        ' reason carries FAILED, bProgramaEquipo stays False and
                                        ' no firmware is sent.
                                        If General.Sistema IsNot Nothing Then
                                            If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                                Dim NeoMaster As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                                                If NeoMaster IsNot Nothing Then
                                                    If NeoMaster.DLLReference.NeoConfig.deviceInfo.serial = sysUpdating.NeoConfig.deviceInfo.serial And String.Join(".", NeoMaster.DLLReference.NeoConfig.ethConfig.ip) = String.Join(".", sysUpdating.NeoConfig.ethConfig.ip) Then
                                                        ' Si es el mismo equipo, no se podra programar con firmware hasta que finalice
                                                        ' el envio de los ficheros de grabacion y la cola AudioRecordsTxQueue este vacia
                                                        If NeoMaster.DLLReference.AudioRecordsTxQueue.Length > 0 Then
                                                            reason = New Collection
                                                            reason.Add(NEO240EN.NEO_RESULT.FAILED, "state")
                                                            bProgramaEquipo = False
                                                        End If


                                                    End If

                                                    NeoMaster = Nothing

                                                End If

                                            End If
                                        End If
                                        If bProgramaEquipo Then
                                            ' Frontal firmware bypasses the model check. Otherwise
                                            ' a model mismatch is reported as FILE_MODEL_MISMATCH
                                            ' without sending anything.
                                            If bIsFrontalApp Or sysUpdating.fCheckFirmwareModelIsValid(path) Then
                                                reason = sysUpdating.foSetNEOFirmwareUpdate(path)
                                            Else
                                                reason = New Collection
                                                reason.Add(NEO240EN.NEO_RESULT.FILE_MODEL_MISMATCH, "state")
                                            End If
                                        End If
                                    Case clsFormFirmware.FirmwareDevices.NeoExtensionDevice
                                        ' Extensions always need the model check; frontal firmware
                                        ' was already rejected for them during file validation.
                                        If sysUpdating.fCheckFirmwareModelIsValid(path) Then
                                            reason = sysUpdating.foSetNEOFirmwareUpdate(path)
                                        Else
                                            reason = New Collection
                                            reason.Add(NEO240EN.NEO_RESULT.FILE_MODEL_MISMATCH, "state")
                                        End If

                                    Case clsFormFirmware.FirmwareDevices.ZalrovioDevice
                                        ' All Zalrovio addresses for this IP go in one call.
                                        ' INVALID_DEV_ADDR is replaced by
                                        ' ZALROVIO_DEVICE_NOT_FOUND, so the error dialog reports a
                                        ' missing device instead of a generic code.
                                        reason = sysUpdating.foSendZalrovioFirmware(path, CType(item, stZalrovioAddresses).zalrovioAddresses.ToArray)

                                        If reason("state") = NEO240EN.NEO_RESULT.INVALID_DEV_ADDR Then
                                            reason.Clear()
                                            reason.Add(API_RESULT.ZALROVIO_DEVICE_NOT_FOUND, "state")
                                        End If

                                End Select

                                ' A non-OK state means no transfer started, so the handlers are
                                ' removed and the error is shown for this IP before moving on to
                                ' the next device.
                                If reason("state") <> NEO240EN.NEO_RESULT.OK Then

                                    pRemoveTransferHandlers(sysUpdating)

                                    pShowErrorDialog(reason, ipAddress)

                                Else

                                    ' The status is set to Running before the timer starts,
                                    ' because a tick that finds Idle stops the timer at once. The
                                    ' cancel dialog below blocks until the user cancels or the
                                    ' timer handler hides it.
                                    transferStatus = TransferStatusType.Running
                                    transferResult = TransferResultType.None
                                    transferDirection = TransferDirectionType.Up
                                    tmrCheckFirmwareUpdate.Start()

                                    result = clsNEOcGUI.foShowCancelDialog(My.Resources.TiempoTranscurrido & ":", My.Resources.SubiendoActualizacionFirmwareA & " " & ipAddress & transferDescription, clsFrmDialog.Image.Wait)

                                    ' Both ways out of the dialog are handled here, and
                                    ' transferStatus tells them apart. Still Running means the
                                    ' user pressed cancel; any other status means
                                    ' hNEO_CheckFirmwareUpload has already set Idle and a
                                    ' transferResult.
                                    If result = DialogResult.Cancel Then

                                        pRemoveTransferHandlers(sysUpdating)

                                        If transferStatus = TransferStatusType.Running Then
                                            ' If the reason is a CANCEL code, we got here from a click on CANCEL button, so
                                            ' we stop the waiting timer, send an abort and return to IDLE mainStatus.
                                            tmrCheckFirmwareUpdate.Stop()
                                            ' The device is told to abort, and the status is
                                            ' forced to Idle so that a late tick only stops the
                                            ' timer.
                                            sysUpdating.foUdpFileAbortTransfers()
                                            transferStatus = TransferStatusType.Idle

                                            ' Asked only when devices remain, e.g. cancelling at
                                            ' device 1 of 3. Yes releases an extension connection
                                            ' and leaves the sub; No continues with the next
                                            ' device.
                                            If deviceCount < devicesToUpdate.Count Then
                                                If clsNEOcGUI.foShowYesNoDialog(My.Resources.CancelarFirmwareUpdatesPendientes, STR_APP_NAME + " - " + My.Resources.ActualizacionDeFirmware, clsFrmDialog.Image.Question, , False) = DialogResult.Yes Then
                                                    transferResult = TransferResultType.None
                                                    transferStatus = TransferStatusType.Idle
                                                    If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                                        sysUpdating.pClose()
                                                        sysUpdating.Dispose()
                                                        sysUpdating = Nothing
                                                    End If
                                                    Exit Sub
                                                End If
                                            End If
                                        Else
                                            ' If the reason is not CANCEL, we got here in consequence of a timeout watchdog, nothing
                                            ' to do regarding communoication control, just to set the corresponding mainStatus.
                                            Select Case transferResult
                                                ' FinishOk and finishFWupdateOK map to the same
                                                ' success text; OkRestart adds the notice that the
                                                ' device is restarting, and each failure kind has
                                                ' its own warning.
                                                Case TransferResultType.Ok, TransferResultType.FWok
                                                    clsNEOcGUI.foShowOkDialog(My.Resources.Dispositivo & ": " & ipAddress & vbNewLine & My.Resources.TransferenciaArchivoCorrecta, STR_APP_NAME + " - " + My.Resources.ActualizacionDeFirmware, clsFrmDialog.Image.Information, , False)
                                                Case TransferResultType.OkRestart
                                                    clsNEOcGUI.foShowOkDialog(My.Resources.Dispositivo & ": " & ipAddress & vbNewLine & My.Resources.TransferenciaArchivoCorrectaReinicie30sg, STR_APP_NAME + " - " + My.Resources.ActualizacionDeFirmware, clsFrmDialog.Image.Information, , False)
                                                Case TransferResultType.Err, TransferResultType.FWerror
                                                    clsNEOcGUI.foShowOkDialog(My.Resources.Dispositivo & ": " & ipAddress & vbNewLine & My.Resources.TransferenciaArchivoFallida, STR_APP_NAME + " - " + My.Resources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning, , False)
                                                Case TransferResultType.Deny
                                                    clsNEOcGUI.foShowOkDialog(My.Resources.Dispositivo & ": " & ipAddress & vbNewLine & My.Resources.TransferenciaArchivoDenegada, STR_APP_NAME + " - " + My.Resources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning, , False)
                                                Case TransferResultType.Abort
                                                    clsNEOcGUI.foShowOkDialog(My.Resources.Dispositivo & ": " & ipAddress & vbNewLine & My.Resources.TransferenciaArchivoAbortada, STR_APP_NAME + " - " + My.Resources.ActualizacionDeFirmware, clsFrmDialog.Image.Warning, , False)
                                            End Select
                                        End If

                                        ' One way or another we stop the waiting timer
                                        tmrCheckFirmwareUpdate.Stop()
                                        ' The shared state is fully reset after each device, so
                                        ' the next iteration, or a later request, starts from Idle
                                        ' with no pending processing flag.
                                        transferResult = TransferResultType.None
                                        transferStatus = TransferStatusType.Idle
                                        processing = False

                                        ' The connection is released only for extensions; the
                                        ' other models keep the shared connection from
                                        ' colOnlineNeoMasters.
                                        If sysUpdating IsNot Nothing Then
                                            If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                                sysUpdating.pClose()
                                                sysUpdating.Dispose()
                                                sysUpdating = Nothing
                                            End If
                                        End If

                                    End If

                                End If

                            Case clsFormFirmware.FirmwareAction.Cancel

                                ' Cancel casts item to stZalrovioAddresses, so it expects devFwType
                                ' ZalrovioDevice.
                                reason = sysUpdating.foSetZalrovioCancelFwUpdate(CType(item, stZalrovioAddresses).zalrovioAddresses.ToArray)
                                ' The error is shown with an empty device text, because one cancel
                                ' call covers every address of the IP.
                                If reason("state") <> NEO240EN.NEO_RESULT.OK Then
                                    pShowErrorDialog(reason, "")
                                End If

                                If sysUpdating IsNot Nothing Then
                                    Threading.Thread.Sleep(100)
                                    If Not timeOutFlag Then
                                        If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                            sysUpdating.pClose()
                                            sysUpdating.Dispose()
                                            sysUpdating = Nothing
                                        End If
                                    End If
                                End If

                        End Select

                        ' A final release point for any path above that left an extension
                        ' connection open; the other models stay connected.
                        If sysUpdating IsNot Nothing Then
                            If devFwType = clsFormFirmware.FirmwareDevices.NeoExtensionDevice Then
                                sysUpdating.pClose()
                                sysUpdating.Dispose()
                                sysUpdating = Nothing
                            End If
                        End If

                        ' reason is emptied before the next device, so a state from this device
                        ' cannot leak into the next check.
                        reason.Clear()
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Tick handler for tmrCheckFirmwareUpdate that turns transferStatus into dialog updates and a
    ''' final transferResult. The mutex is tried for 100 ms and the tick is skipped if it is busy. A
    ''' Mutex can be re-entered by its owning thread, so the static checking flag is what stops a
    ''' nested call on the same thread from running the body twice.
    ''' </summary>
    Friend Sub hNEO_CheckFirmwareUpload()

        ' NOTE: This Sub can cause error when shutting down, because periodically checks the general transferStatus.
        '       Therefore, we use mutFileTransfer to check if we are in the middle of shutting down the application.
        '       If we are, we skip this Sub. Any object invocation inside this avoids the use of WaitHandler class,
        '       or those methods that call.

        On Error GoTo errLabel

        Static checking As Boolean = False
        ' Last progress seen while bytes were moving. A drop from a positive value to 0 after
        ' sending stops is taken as the device having started to process the file.
        Static mainProgress As Byte = 0

        If mutFileTransfer.WaitOne(100) Then

            If checking = False Then
                checking = True

                Select Case transferStatus

                    ' Idle means nothing is in progress or the requester has already finished, so
                    ' the timer stops and the local markers reset.
                    Case TransferStatusType.Idle
                        'A nothing ha hecho, salimos

                        tmrCheckFirmwareUpdate.Stop()
                        transferDirection = TransferDirectionType.None
                        processing = False
                        mainProgress = 0

                    Case TransferStatusType.Running
                        'Transmitiendo o recibiendo fichero, informamos del progreso

                        If sysUpdating.FileTransferStatus.recieving Or sysUpdating.FileTransferStatus.sending Then

                            ' Still sending, show progress
                            If processing Then
                                ' Elapsed time is shown as hh:mm:ss from the TimeSpan fields, e.g.
                                ' 1 minute 5 seconds appears as 00:01:05.
                                clsNEOcGUI.frmDialog.pSetProgress(100, My.Resources.ProcesandoFichero, My.Resources.TiempoTranscurrido & ": " & String.Format("{0:00}", sysUpdating.FileTransferStatus.elapsedTime.Hours) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus.elapsedTime.Minutes) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus.elapsedTime.Seconds))
                            Else
                                clsNEOcGUI.frmDialog.pSetProgress(sysUpdating.FileTransferStatus.progress, My.Resources.EnviandoFichero, My.Resources.TiempoTranscurrido & ": " & String.Format("{0:00}", sysUpdating.FileTransferStatus.elapsedTime.Hours) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus.elapsedTime.Minutes) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus.elapsedTime.Seconds))
                            End If
                            ' Records this tick's progress so the next tick can detect the drop to
                            ' 0 that marks the start of processing.
                            mainProgress = sysUpdating.FileTransferStatus.progress

                        Else
                            ' Finished mainProgress, maybe there is still processing going on remotely
                            If ((mainProgress > 0) And (sysUpdating.FileTransferStatus.progress = 0)) Then
                                processing = True
                            End If
                            If processing Then
                                ' Wait until the field devices finishes processing the file
                                clsNEOcGUI.frmDialog.pSetProgress(100, My.Resources.ProcesandoFichero, My.Resources.TiempoTranscurrido & ": " & String.Format("{0:00}", sysUpdating.FileTransferStatus.elapsedTime.Hours) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus.elapsedTime.Minutes) & ":" & String.Format("{0:00}", sysUpdating.FileTransferStatus.elapsedTime.Seconds))
                            End If
                            ' Reset local mainProgress variable
                            mainProgress = 0

                        End If

                    ' Each finish state removes the transfer handlers, records its matching
                    ' transferResult, returns to Idle and hides the dialog, so the requester's
                    ' cancel-dialog call returns and it reads the result.
                    Case TransferStatusType.finishError
                        ' Acaba de producrise un error de tranferencia a/desde fichero
                        pRemoveTransferHandlers(sysUpdating)

                        transferResult = TransferResultType.Err
                        transferStatus = TransferStatusType.Idle
                        processing = False
                        mainProgress = 0
                        clsNEOcGUI.frmDialog.Hide()

                    Case TransferStatusType.finishDenied
                        ' Acaba de producrise un error de tranferencia a/desde fichero
                        pRemoveTransferHandlers(sysUpdating)

                        transferResult = TransferResultType.Deny
                        transferStatus = TransferStatusType.Idle
                        processing = False
                        mainProgress = 0
                        clsNEOcGUI.frmDialog.Hide()

                    Case TransferStatusType.finishAborted
                        ' Acaba de producrise un error de tranferencia a/desde fichero
                        pRemoveTransferHandlers(sysUpdating)

                        transferResult = TransferResultType.Abort
                        transferStatus = TransferStatusType.Idle
                        processing = False
                        mainProgress = 0
                        clsNEOcGUI.frmDialog.Hide()


                    Case TransferStatusType.FinishOk
                        ' Archivo transferido descomprimido. (Puede solicitar Reinicio)

                        pRemoveTransferHandlers(sysUpdating)
                        transferResult = TransferResultType.Ok
                        transferStatus = TransferStatusType.Idle
                        ' processing=false: No se usa, ya que sólo se usa para transferencias
                        mainProgress = 0
                        ' Hiding the dialog is the last step, after transferResult and
                        ' transferStatus are set, so the requester sees the final values when its
                        ' dialog call returns.
                        clsNEOcGUI.frmDialog.Hide()

                    Case TransferStatusType.FinishOkRestart
                        ' Archivo transferido descomprimido. RE-Inicio

                        pRemoveTransferHandlers(sysUpdating)
                        transferResult = TransferResultType.OkRestart
                        transferStatus = TransferStatusType.Idle
                        processing = False
                        mainProgress = 0
                        clsNEOcGUI.frmDialog.Hide()

                    Case TransferStatusType.finishFWupdateOK
                        ' Archivo transferido descomprimido. RE-Inicio

                        pRemoveTransferHandlers(sysUpdating)
                        transferResult = TransferResultType.FWok
                        transferStatus = TransferStatusType.Idle
                        processing = False
                        mainProgress = 0
                        clsNEOcGUI.frmDialog.Hide()

                    Case TransferStatusType.finishFWupdateError
                        ' Archivo transferido descomprimido. RE-Inicio

                        pRemoveTransferHandlers(sysUpdating)
                        transferResult = TransferResultType.FWerror
                        transferStatus = TransferStatusType.Idle
                        processing = False
                        mainProgress = 0
                        clsNEOcGUI.frmDialog.Hide()

                    ' Any status not listed is treated as a transfer error, so the requester still
                    ' gets a result and the dialog still closes.
                    Case Else
                        ' Error not expected situation
                        pRemoveTransferHandlers(sysUpdating)

                        transferResult = TransferResultType.Err
                        transferStatus = TransferStatusType.Idle
                        processing = False
                        mainProgress = 0
                        clsNEOcGUI.frmDialog.Hide()

                End Select

                ' Cleared only after the whole switch, so a nested tick during a dialog call
                ' inside the body is skipped.
                checking = False

            End If

            ' Released on every normal path that took the mutex; without it, hResetOccurred would
            ' block forever in its untimed WaitOne.
            mutFileTransfer.ReleaseMutex()

        End If

        Exit Sub

' On any error the re-entry flag is cleared and the mutex released, so later ticks are not stuck
' with checking set to True.
errLabel:

        checking = False
        mutFileTransfer.ReleaseMutex()

    End Sub

    ''' <summary>
    ''' A device reset during a running transfer is recorded as finishAborted; the next timer tick
    ''' turns that into the Abort result and closes the dialog. Any other status is left alone, so a
    ''' reset after a finish state does not overwrite it.
    ''' </summary>
    Private Sub hResetOccurred()

        'NOTE: This event handler is invoked from INNER THREADS. Do not interact
        '      with GUI by no means. It can only modify globals
        mutFileTransfer.WaitOne()
        If transferStatus = TransferStatusType.Running Then
            transferStatus = TransferStatusType.finishAborted
        End If

        mutFileTransfer.ReleaseMutex()
    End Sub


End Module

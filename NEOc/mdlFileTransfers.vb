' Tracks one file transfer or firmware update with a NEO240EN device through a small state machine
' shared by device event handlers and a polling routine. pAddTransferHandlers stores the device
' and subscribes the hNEO_ handlers, which only write a finished state into transferStatus while
' holding mutFileTransfer. hNEO_CheckFileTransfer shows progress while the status is Running. On a
' finished status it unsubscribes, records transferResult, returns to Idle and hides the progress
' dialog. On the following call the Idle status stops tmrCheckFileTransfer, so transferResult
' holds the outcome once polling has ended.
Imports NEOc.MELDAREL.Device
Imports NEOc.MELDAREL.Device.NEO240EN
Imports NEOc.mdlMain
Module mdlFileTransfers

    ''' <summary>
    ''' Shared state read and written under mutFileTransfer; Idle means no transfer is being
    ''' tracked.
    ''' </summary>
    Friend transferStatus As TransferStatusType = TransferStatusType.Idle
    ''' <summary>
    ''' Nothing on an enum is its zero value, so this starts as None and keeps the last outcome
    ''' until a later finished status overwrites it.
    ''' </summary>
    Friend transferResult As TransferResultType = Nothing
    ''' <summary>
    ''' Starts as None (zero) and is reset to None whenever the polling routine finds the status
    ''' Idle.
    ''' </summary>
    Friend transferDirection As TransferDirectionType = Nothing
    ''' <summary>
    ''' Device whose progress the polling routine reads; set by pAddTransferHandlers and cleared by
    ''' pRemoveTransferHandlers.
    ''' </summary>
    Private devDllRef As MELDAREL.Device.NEO240EN = Nothing

    ''' <summary>
    ''' Statuses after Running are finished states posted by device handlers; hNEO_CheckFileTransfer
    ''' converts each into a TransferResultType and goes back to Idle.
    ''' </summary>
    Friend Enum TransferStatusType
        Idle
        Running
        FinishOk
        FinishOkRestart
        finishError
        finishDenied
        finishAborted
        finishFWupdateOK
        finishFWupdateError
    End Enum

    ''' <summary>
    ''' One result per finished status, e.g. finishDenied becomes Deny and finishFWupdateOK becomes
    ''' FWok.
    ''' </summary>
    Friend Enum TransferResultType
        None
        Ok
        Err
        Deny
        Abort
        OkRestart
        FWok
        FWerror
    End Enum

    Friend Enum TransferDirectionType
        None
        Up
        Down
    End Enum

    '--------------------------------------------------------------------
    '--------------------------------------------------------------------
    '---------------------- FILE TRANSFER MANAGEMENT --------------------
    '--------------------------------------------------------------------
    '--------------------------------------------------------------------

    Friend Sub hNEO_AllAudioFileTxDone()
        ' Completion of all audio files is reported as the same FinishOk as a single successful
        ' transfer.
        mutFileTransfer.WaitOne()
        transferStatus = TransferStatusType.FinishOk
        mutFileTransfer.ReleaseMutex()
    End Sub

    Friend Sub hNEO_FileTransferOk()
        mutFileTransfer.WaitOne()
        transferStatus = TransferStatusType.FinishOk
        mutFileTransfer.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' The device asking to be unplugged to finish a firmware update is recorded as a success that
    ''' needs a restart, not as a firmware status.
    ''' </summary>
    Friend Sub hNEO_FileTransferOkRestart()
        mutFileTransfer.WaitOne()
        transferStatus = TransferStatusType.FinishOkRestart
        mutFileTransfer.ReleaseMutex()
    End Sub

    Friend Sub hNEO_FileTransferError()
        mutFileTransfer.WaitOne()
        transferStatus = TransferStatusType.finishError
        mutFileTransfer.ReleaseMutex()
    End Sub
    Friend Sub hNEO_FileTransferAborted()
        mutFileTransfer.WaitOne()
        transferStatus = TransferStatusType.finishAborted
        mutFileTransfer.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' reason is not stored; every denial ends in the same finishDenied status.
    ''' </summary>
    Friend Sub hNEO_FileTransferDenied(ByVal reason As MELDAREL.Device.NEO240EN.UDP_TRANSFER_DENIED_REASONS)
        mutFileTransfer.WaitOne()
        transferStatus = TransferStatusType.finishDenied
        mutFileTransfer.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' One event carries both firmware outcomes, and ok picks which finished status is posted.
    ''' </summary>
    Friend Sub hNEO_FirmwareUpdateResult(ByVal ok As Boolean)
        mutFileTransfer.WaitOne()
        If ok Then
            transferStatus = TransferStatusType.finishFWupdateOK
        Else
            transferStatus = TransferStatusType.finishFWupdateError
        End If
        mutFileTransfer.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' Takes the mutex with a 100 ms timeout, so while a handler holds it this call returns without
    ''' doing anything instead of blocking, and the next call retries.
    ''' </summary>
    Friend Sub hNEO_CheckFileTransfer()
        ' Copied at entry because pRemoveTransferHandlers clears devDllRef partway through this
        ' call.
        Dim dev As MELDAREL.Device.NEO240EN = devDllRef
        ' Static flag blocks a nested call on the same thread, which the Mutex alone would let
        ' through because a .NET Mutex can be re-acquired by the thread that owns it.
        Static fileTransfercheck As Boolean = False
        If mutFileTransfer.WaitOne(100) Then
            If Not fileTransfercheck Then
                fileTransfercheck = True
                ' If the master controller is not available, the status is left untouched and
                ' checked again on a later call.
                If fcCheckNeoMasterAvailable().item("state") = API_RESULT.OK Then

                    Select Case transferStatus
                        ' Stopping the timer here means polling ends one call after a finished
                        ' status was converted to a result.
                        Case TransferStatusType.Idle
                            tmrCheckFileTransfer.Stop()
                            transferDirection = Nothing
                        Case TransferStatusType.Running
                            ' Progress is shown only while the device reports a direction; sending
                            ' wins the message when both flags are set.
                            If dev.FileTransferStatus.recieving Or dev.FileTransferStatus.sending Then
                                Dim msg As String = String.Empty
                                If dev.FileTransferStatus.sending Then
                                    msg = My.Resources.StringResources.EnviandoFichero
                                Else
                                    msg = My.Resources.StringResources.DescargandoArchivo
                                End If
                                ' Elapsed time is shown as two-digit hours, minutes and seconds,
                                ' e.g. 0:03:09 becomes 00:03:09.
                                clsNEOcGUI.frmDialog.pSetProgress(dev.FileTransferStatus.progress, msg, My.Resources.StringResources.TiempoTranscurrido & ": " & String.Format("{0:00}", dev.FileTransferStatus.elapsedTime.Hours) & _
                                                                                                                      ":" & String.Format("{0:00}", dev.FileTransferStatus.elapsedTime.Minutes) & _
                                                                                                                      ":" & String.Format("{0:00}", dev.FileTransferStatus.elapsedTime.Seconds))
                            End If
                        ' Each finished branch unsubscribes before returning to Idle, so late
                        ' events from this device no longer reach the handlers.
                        ' pRemoveTransferHandlers takes the mutex again, which the owning thread
                        ' can do without deadlocking.
                        Case TransferStatusType.finishError
                            pRemoveTransferHandlers(dev)
                            transferResult = TransferResultType.Err
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.finishDenied
                            pRemoveTransferHandlers(dev)
                            transferResult = TransferResultType.Deny
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.finishAborted
                            pRemoveTransferHandlers(dev)
                            transferResult = TransferResultType.Abort
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.FinishOk
                            ' The bar is set to 100% with a brief pause before the dialog is
                            ' hidden, unlike the other finished branches.
                            clsNEOcGUI.frmDialog.pSetProgress(100, "", "")
                            System.Threading.Thread.Sleep(10)
                            pRemoveTransferHandlers(dev)
                            transferResult = TransferResultType.Ok
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.FinishOkRestart
                            pRemoveTransferHandlers(dev)
                            transferResult = TransferResultType.OkRestart
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.finishFWupdateOK
                            pRemoveTransferHandlers(dev)
                            transferResult = TransferResultType.FWok
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.finishFWupdateError
                            pRemoveTransferHandlers(dev)
                            transferResult = TransferResultType.FWerror
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                    End Select

                End If
                fileTransfercheck = False
            End If
            mutFileTransfer.ReleaseMutex()
        End If
    End Sub
    ''' <summary>
    ''' Must run before a transfer is polled, because the Running branch reads progress from the
    ''' device stored here. Calling it twice without a removal in between subscribes each handler
    ''' twice.
    ''' </summary>
    Friend Sub pAddTransferHandlers(ByVal SysNeoDev As MELDAREL.Device.NEO240EN)

        mutFileTransfer.WaitOne()
        devDllRef = SysNeoDev
        AddHandler SysNeoDev.udp_file_transfer_denied, AddressOf hNEO_FileTransferDenied
        AddHandler SysNeoDev.udp_file_transfer_aborted, AddressOf hNEO_FileTransferAborted
        AddHandler SysNeoDev.udp_file_transfer_error, AddressOf hNEO_FileTransferError
        AddHandler SysNeoDev.udp_file_transfer_ok, AddressOf hNEO_FileTransferOk
        AddHandler SysNeoDev.evAllAudioFileTxDone, AddressOf hNEO_AllAudioFileTxDone
        AddHandler SysNeoDev.unplug_to_finish_fw_update, AddressOf hNEO_FileTransferOkRestart
        AddHandler SysNeoDev.firmware_update_result, AddressOf hNEO_FirmwareUpdateResult
        mutFileTransfer.ReleaseMutex()

    End Sub

    ''' <summary>
    ''' Pass the same device given to pAddTransferHandlers, since RemoveHandler detaches only
    ''' delegates subscribed on that instance; devDllRef is cleared whichever device is passed.
    ''' </summary>
    Friend Sub pRemoveTransferHandlers(ByVal sysCtrl As MELDAREL.Device.NEO240EN)

        mutFileTransfer.WaitOne()
        RemoveHandler sysCtrl.udp_file_transfer_denied, AddressOf hNEO_FileTransferDenied
        RemoveHandler sysCtrl.udp_file_transfer_aborted, AddressOf hNEO_FileTransferAborted
        RemoveHandler sysCtrl.udp_file_transfer_error, AddressOf hNEO_FileTransferError
        RemoveHandler sysCtrl.udp_file_transfer_ok, AddressOf hNEO_FileTransferOk
        RemoveHandler sysCtrl.evAllAudioFileTxDone, AddressOf hNEO_AllAudioFileTxDone
        RemoveHandler sysCtrl.unplug_to_finish_fw_update, AddressOf hNEO_FileTransferOkRestart
        RemoveHandler sysCtrl.firmware_update_result, AddressOf hNEO_FirmwareUpdateResult
        devDllRef = Nothing
        mutFileTransfer.ReleaseMutex()

    End Sub

End Module

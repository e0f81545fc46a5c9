' Tracks a device file transfer through a shared status that device events write and a polling
' routine reads. pAddTransferHandlers stores the device and subscribes the handlers; each handler
' records only a finish state. hNEO_CheckFileTransfer, run by tmrCheckFileTransfer, shows progress
' while the status is Running. On a finish state it unsubscribes, turns the status into a
' TransferResultType, resets the status to Idle and hides the dialog. The next poll then finds
' Idle and stops the timer. Every read and write of the shared state in this module happens while
' holding the mutex mutFileTransfer.
Imports System.Threading
Imports MELDAREL.Device

Module mdlFileTransfers
    ''' <summary>
    ''' Last transfer status
    ''' </summary>
    Friend transferStatus As TransferStatusType = TransferStatusType.Idle
    ''' <summary>
    ''' Last transfer Result 
    ''' </summary>
    Friend transferResult As TransferResultType = TransferResultType.None
    ''' <summary>
    ''' Last Transfer direction
    ''' </summary>
    Friend transferDirection As TransferDirectionType = TransferDirectionType.None
    ''' <summary>
    ''' Current Ref to dll device
    ''' </summary>
    Private devDllRef As NEO240EN = Nothing

#Region "Device generator -> dll events"
    ''' <summary>
    ''' This reports the same FinishOk as a single-file success, so the poll cannot tell the two
    ''' apart.
    ''' </summary>
    Friend Sub hNEO_AllAudioFileTxDone()
        mutFileTransfer.WaitOne()
        transferStatus = TransferStatusType.FinishOk
        mutFileTransfer.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' Like the other handlers, this only records state under the mutex and leaves all dialog work
    ''' to the timer poll.
    ''' </summary>
    Friend Sub hNEO_FileTransferOk()
        mutFileTransfer.WaitOne()

        transferStatus = TransferStatusType.FinishOk

        mutFileTransfer.ReleaseMutex()
    End Sub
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
    ''' The reason is not examined, so every denial leads to the same finishDenied state.
    ''' </summary>
    Friend Sub hNEO_FileTransferDenied(ByVal reason As NEO240EN.UDP_TRANSFER_DENIED_REASONS)
        mutFileTransfer.WaitOne()
        transferStatus = TransferStatusType.finishDenied
        mutFileTransfer.ReleaseMutex()
    End Sub
    ''' <summary>
    ''' A single firmware event is split into two states by its flag, so the poll can report FWok or
    ''' FWerror.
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

#End Region
    ''' <summary>
    ''' Each finish state maps one-to-one to a TransferResultType in hNEO_CheckFileTransfer, while
    ''' Running has no result counterpart.
    ''' </summary>
    Friend Enum TransferStatusType
        Idle = 0
        Running
        FinishOk
        FinishOkRestart
        finishError
        finishDenied
        finishAborted
        finishFWupdateOK
        finishFWupdateError
    End Enum
    Friend Enum TransferResultType
        None = 0
        Ok
        Err
        Deny
        Abort
        OkRestart
        FWok
        FWerror
    End Enum
    Friend Enum TransferDirectionType
        None = 0
        Up
        Down
    End Enum
    Friend Sub hNEO_CheckFileTransfer()
        Dim tmpdev As NEO240EN = devDllRef
        ' Mutex is re-entrant for the thread that owns it, so only that same thread can pass
        ' WaitOne while a poll is in progress; this flag stops such a nested poll.
        Static Busy As Boolean = False
        Dim msg As String

        ' If the mutex is not free within 100 ms, this tick does nothing and the next timer tick
        ' tries again.
        If mutFileTransfer.WaitOne(100) Then

            If (Not Busy) Then
                Busy = True
                ' When the availability check does not return OK, the status is left as it is and
                ' is examined again on a later tick.
                If (fcCheckNeoMasterAvailable()("state") = API_RESULT.OK) Then
                    Select Case transferStatus
                        ' The timer is stopped only here, so one more tick always passes after a
                        ' finish before polling ends.
                        Case TransferStatusType.Idle
                            tmrCheckFileTransfer.Stop()
                            transferDirection = TransferDirectionType.None
                        Case TransferStatusType.Running
                            ' Progress is updated only while the device reports it is sending or
                            ' receiving, and the text depends on which one.
                            If (tmpdev.FileTransferStatus.recieving Or tmpdev.FileTransferStatus.sending) Then
                                msg = String.Empty
                                If tmpdev.FileTransferStatus.sending Then
                                    msg = My.Resources.StringResources.EnviandoFichero
                                Else
                                    msg = My.Resources.StringResources.DescargandoArchivo
                                End If
                                ' Each time part is padded to two digits, so 1 h 5 min 9 s shows
                                ' as 01:05:09.
                                clsNEOcGUI.frmDialog.pSetProgress(
                                    tmpdev.FileTransferStatus.progress, msg, My.Resources.StringResources.TiempoTranscurrido & ": " & String.Format("{0:00}", tmpdev.FileTransferStatus.elapsedTime.Hours) &
                                    ":" & String.Format("{0:00}", tmpdev.FileTransferStatus.elapsedTime.Minutes) & ":" & String.Format("{0:00}", tmpdev.FileTransferStatus.elapsedTime.Seconds))
                            End If
                        ' The thread already owns the mutex, and pRemoveTransferHandlers takes it
                        ' again; each ReleaseMutex there balances its own WaitOne.
                        Case TransferStatusType.finishError
                            'La grabacion ha finalizado con error
                            'No hay que volver a repetirla
                            pRemoveTransferHandlers(tmpdev)
                            transferResult = TransferResultType.Err
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.finishDenied
                            'Finalizada con denegacion de envio
                            'No volver a repetir
                            pRemoveTransferHandlers(tmpdev)
                            transferResult = TransferResultType.Deny
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.finishAborted
                            'Finalizada con aborcion de envio
                            'No volver a repetir
                            pRemoveTransferHandlers(tmpdev)
                            transferResult = TransferResultType.Abort
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.FinishOk
                            clsNEOcGUI.frmDialog.pSetProgress(100, "", "")
                            ' The dialog briefly shows 100 before it is hidden.
                            Thread.Sleep(10)
                            pRemoveTransferHandlers(tmpdev)
                            transferResult = TransferResultType.Ok
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.FinishOkRestart
                            pRemoveTransferHandlers(tmpdev)
                            transferResult = TransferResultType.OkRestart
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.finishFWupdateOK
                            pRemoveTransferHandlers(tmpdev)
                            transferResult = TransferResultType.FWok
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                        Case TransferStatusType.finishFWupdateError
                            pRemoveTransferHandlers(tmpdev)
                            transferResult = TransferResultType.FWerror
                            transferStatus = TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                    End Select
                End If
                Busy = False
            End If
            mutFileTransfer.ReleaseMutex()
        End If
    End Sub

    Friend Sub pAddTransferHandlers(ByVal SysNeoDev As NEO240EN)

        ' Holding the mutex keeps devDllRef and the subscriptions from changing while a poll or
        ' handler is running.
        mutFileTransfer.WaitOne()

        devDllRef = SysNeoDev
        AddHandler SysNeoDev.udp_file_transfer_denied, AddressOf hNEO_FileTransferDenied
        AddHandler SysNeoDev.udp_file_transfer_aborted, AddressOf hNEO_FileTransferAborted
        AddHandler SysNeoDev.udp_file_transfer_error, AddressOf hNEO_FileTransferError
        AddHandler SysNeoDev.udp_file_transfer_ok, AddressOf hNEO_FileTransferOk
        AddHandler SysNeoDev.evAllAudioFileTxDone, AddressOf hNEO_AllAudioFileTxDone
        ' A request to unplug the device to finish a firmware update counts as success needing a
        ' restart.
        AddHandler SysNeoDev.unplug_to_finish_fw_update, AddressOf hNEO_FileTransferOkRestart
        AddHandler SysNeoDev.firmware_update_result, AddressOf hNEO_FirmwareUpdateResult

        mutFileTransfer.ReleaseMutex()
    End Sub


    ''' <summary>
    ''' This must receive the same device that was registered. If pAddTransferHandlers ran twice,
    ''' each RemoveHandler removes only one of the two subscriptions.
    ''' </summary>
    Friend Sub pRemoveTransferHandlers(ByVal sysCtrl As NEO240EN)

        mutFileTransfer.WaitOne()
        RemoveHandler sysCtrl.udp_file_transfer_denied, AddressOf hNEO_FileTransferDenied
        RemoveHandler sysCtrl.udp_file_transfer_aborted, AddressOf hNEO_FileTransferAborted
        RemoveHandler sysCtrl.udp_file_transfer_error, AddressOf hNEO_FileTransferError
        RemoveHandler sysCtrl.udp_file_transfer_ok, AddressOf hNEO_FileTransferOk
        RemoveHandler sysCtrl.evAllAudioFileTxDone, AddressOf hNEO_AllAudioFileTxDone
        RemoveHandler sysCtrl.unplug_to_finish_fw_update, AddressOf hNEO_FileTransferOkRestart
        RemoveHandler sysCtrl.firmware_update_result, AddressOf hNEO_FirmwareUpdateResult

        ' Clearing the reference means later polls no longer read the device once the transfer has
        ' finished.
        devDllRef = Nothing
        mutFileTransfer.ReleaseMutex()
    End Sub

End Module

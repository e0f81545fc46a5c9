' Downloads a log from a NEO master or extension device and reports the outcome.
' hGui_LogRequestLogNumDays checks the device and system state, starts neoLog.DownloadFile, starts
' a one-second status timer, and then blocks on a modal cancel dialog. While the transfer runs,
' the hLog_* handlers record a finish state in logTransferStatus. On each tick,
' hNEO_LogDownloadStatusCheck updates progress, turns any finish state into a logTransferResult,
' sets the status back to Idle and hides the dialog. When the dialog returns, the request method
' reads that result to show a message or to fill the log viewer. Every write of the status outside
' the request's reporting branch happens under mutFileTransfer.
Option Explicit On

Imports MELDAREL.Device
Imports LOG

Module mdlLogs

    ''' <summary>
    ''' Set by each request and read by the timer tick through Sistema.getEquipment, so the tick
    ''' finds the same equipment without parameters; empty until the first request.
    ''' </summary>
    Private deviceKey As String = String.Empty 'Save devide for LOG_DOWNLOAD_NUM_DAYS
    '.............................................................................
    Private numberOfDays As Integer = 0
    ''' <summary>
    ''' Set True when a request starts the transfer and cleared when an Ok result is handled.
    ''' </summary>
    Private numberOfDaysSelected As Boolean = False
    ' Timer LogRequestLogNumDays 
    Private tmrLogDownloadStatusCheck As Windows.Forms.Timer

    ''' <summary>
    ''' Outcome of the transfer, filled only by the timer tick from a finish status. None means no
    ''' outcome yet, and it is reset to None after the request reports it.
    ''' </summary>
    Friend logTransferResult As mdlFileTransfers.TransferResultType = mdlFileTransfers.TransferResultType.None
    ''' <summary>
    ''' Moves Idle -&gt; Running (request) -&gt; finishOk/finishError/finishAborted/finishDenied
    ''' (hLog_* handlers) -&gt; Idle (timer tick, which also sets logTransferResult).
    ''' </summary>
    Friend logTransferStatus As mdlFileTransfers.TransferStatusType = mdlFileTransfers.TransferStatusType.Idle

    ' 230988 EnLog Class
    Public WithEvents neoLog As LOG.LOG


    '----------------------------------------------------------------------------------------------------
    ' fsv - All Logs
    '----------------------------------------------------------------------------------------------------
    '3531 MODIFICACION.01 (Cambios para poder actualizar display con ficheros log recibidos
    ' en tiempo real y no solo con ultimo dia)
    '----------------------------------------------------------------------------------------------------
    Friend Sub hLog_LogDownloaded()

        'Allow other call to this function. TmrCheckFileSend code is executed always with a timer
        'and waiting mutFileTransfer, so some old calls can arrive later at the begining of next file transfer
        mutFileTransfer.WaitOne()
        ' Written under mutFileTransfer so this finish state cannot be overwritten by the
        ' request's reset to Idle and later set to Running, which happen inside the same mutex.
        logTransferStatus = mdlFileTransfers.TransferStatusType.FinishOk
        mutFileTransfer.ReleaseMutex()

    End Sub
    '----------------------------------------------------------------------------------------------------
    ' fsv - LogDownloadError
    '----------------------------------------------------------------------------------------------------
    Friend Sub hLog_LogDownloadError()

        'Allow other call to this function. TmrCheckFileSend code is executed always with a timer
        'and waiting mutFileTransfer, so some old calls can arrive later at the begining of next file transfer

        mutFileTransfer.WaitOne()
        ' The next timer tick maps finishError to TransferResultType.Err and hides the progress
        ' dialog.
        logTransferStatus = mdlFileTransfers.TransferStatusType.finishError
        mutFileTransfer.ReleaseMutex()

    End Sub

    ''' <summary>
    ''' Marks the transfer as aborted; the timer tick turns this into TransferResultType.Abort.
    ''' </summary>
    Friend Sub hLog_LogDownloadAborted()

        mutFileTransfer.WaitOne()
        logTransferStatus = mdlFileTransfers.TransferStatusType.finishAborted
        mutFileTransfer.ReleaseMutex()

    End Sub

    ''' <summary>
    ''' Marks the transfer as denied; the timer tick turns this into TransferResultType.Deny.
    ''' </summary>
    Friend Sub hLog_LogDownloadDenied()

        mutFileTransfer.WaitOne()
        logTransferStatus = mdlFileTransfers.TransferStatusType.finishDenied
        mutFileTransfer.ReleaseMutex()

    End Sub

    ''' <summary>
    ''' n is the number of days to show, t the log type, and devKey the equipment key. When saveFile
    ''' is True, the user picks a destination file; otherwise transferPath and transferFile stay
    ''' empty and an Ok download is loaded into the open log viewer.
    ''' </summary>
    Friend Sub hGui_LogRequestLogNumDays(ByVal n As Integer, ByVal t As LOG.LogType, ByVal saveFile As Boolean, ByVal devKey As String)

        ' Holds the "state" entry that is checked below; it is replaced by a MISSING_PARAMETERS
        ' collection when the key finds no equipment.
        Dim vDevErr As Collection = fcCheckNeoMasterAvailable()
        Dim transferPath As String = String.Empty
        Dim transferFile As String = String.Empty
        Dim devPtr As IEquipment
        Dim ip As String = String.Empty
        Dim isNeo As Boolean = False
        Dim isNeoAvailable As Boolean = False
        Dim isBackupNeo As Boolean = False
        Dim dll As NEO240EN = Nothing

        devPtr = Sistema.getEquipment(devKey)

        If devPtr Is Nothing Then
            vDevErr = New Collection
            vDevErr.Add(API_RESULT.MISSING_PARAMETERS, "state")
            pShowErrorDialog(vDevErr)
            Exit Sub
        End If

        ' Compares the exact runtime type, so a type derived from NEO or NEOExtension matches
        ' neither branch; dll then stays Nothing and isNeoAvailable stays False.
        If devPtr.GetType Is GetType(NEO) Then
            isNeo = True
            isNeoAvailable = CType(devPtr, NEO).DLLReference.Connected
            isBackupNeo = CType(devPtr, NEO).IsBackup
            dll = CType(devPtr, NEO).DLLReference
        ElseIf devPtr.GetType Is GetType(NEOExtension) Then
            isNeoAvailable = CType(devPtr, NEOExtension).DLLReference.Connected
            dll = CType(devPtr, NEOExtension).DLLReference
        End If


        ' The checks run in this order: remote work mode, device connection, emergency state, then
        ' pending audio transfers. The first one that fails shows its warning and returns before
        ' the mutex is taken.
        If vDevErr.Item("state") = API_RESULT.OK Then

            If Sistema.WorkMode <> Sys.WorkingMode.REMOTO Then
                foShowOkDialog(My.Resources.StringResources.SistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            End If
            If Not isNeoAvailable Then
                foShowOkDialog(My.Resources.StringResources.ErrorEquipoNoConexion, STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            End If

            If Sistema.SysStatus.SysEmg Then
                foShowOkDialog(My.Resources.StringResources.ErrorNoPermitidoEnEMG, STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            End If

            ' Miramos si es una NEO y tiene archivos en TxQueue
            ' Evitaremos que pueda hacerse una LOG_DOWNLOAD_NUM_DAYS con ficheros pendientes de envio.
            ' 161222
            If isNeo AndAlso dll.AudioRecordsTxQueue.Length > 0 Then
                ' Only a master (isNeo) is checked. Per the comment below, status 0 or 1 means a
                ' file is pending or sending.
                Dim elem As Integer
                Dim AnyFileOpPending As Boolean = False
                ' Stops at the first busy entry, so statuses 2,1,0 stop at index 1 and block the
                ' download.
                For elem = 0 To dll.AudioRecordsTxQueue.Length - 1
                    ' If File Pending To Send or Sending
                    If CInt(dll.AudioRecordsTxQueue(elem).status) = 1 Or CInt(dll.AudioRecordsTxQueue(elem).status) = 0 Then
                        AnyFileOpPending = True
                        Exit For
                    End If
                Next
                If AnyFileOpPending Then
                    ' ********************
                    ' Hay ficheros en envío en la cola TxQueue
                    foShowOkDialog(My.Resources.StringResources.ErrorFicherosEnvioEnCursoOpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Exit Sub
                End If
            End If
            '------------------------------------------
            ' Siempre para poder mirar si hay desarmes de configuracion.
            mutFileTransfer.WaitOne()

            ''LOG
            If frmMain.viewProps.viewLogList.fbLogViewerVisible Then  'pantalla de log abierta?
                ' Disables the viewer for the whole transfer; it is enabled again if the save
                ' dialog is cancelled or after the progress dialog returns.
                frmMain.viewProps.viewLogList.frmLogViewer.pSetEnable(False)
            End If

            ' Clears any outcome left by an earlier download, so the tick and the result handling
            ' below do not read a stale value.
            logTransferResult = mdlFileTransfers.TransferResultType.None
            logTransferStatus = mdlFileTransfers.TransferStatusType.Idle

            If devPtr.Type = "neoextension" OrElse devPtr.Type = "neoextensionplus" Then
                ip = CType(devPtr, NEOExtension).IP
            ElseIf devPtr.Type = "neomaster" OrElse devPtr.Type = "neomasterplus" Then
                ip = CType(devPtr, NEO).IP
            Else
                Exit Sub
            End If

            ' Kept in module fields because the timer tick and the result handling read them after
            ' this setup block.
            numberOfDaysSelected = True
            numberOfDays = n
            deviceKey = devKey

            If saveFile = True Then
                ' 20181115
                Dim dlg As New System.Windows.Forms.SaveFileDialog()
                dlg.AddExtension = True 'añadir extension automaticamente
                dlg.FilterIndex = 1
                dlg.RestoreDirectory = True

                ' Sets the default folder and a file name per log type. FLT and FAULT_V2 both
                ' default to logFLT.bkp, and any other type leaves the name empty.
                dlg.InitialDirectory = DEFAULT_LOG_FILES_FULLPATH

                Select Case t
                    Case LogType.DISP
                        dlg.FileName = "logDIS.bkp"
                    Case LogType.EMG
                        dlg.FileName = "logEMG.bkp"
                    Case LogType.ERROR_V2
                        dlg.FileName = "logERR.bin"
                    Case LogType.FLT
                        dlg.FileName = "logFLT.bkp"
                    Case LogType.FAULT_V2
                        dlg.FileName = "logFLT.bkp"
                    Case LogType.USER_V2
                        dlg.FileName = "user.log"

                End Select

                dlg.OverwritePrompt = True

                ' If the user cancels the file choice, nothing has started yet, so the viewer is
                ' enabled again and the mutex is released before returning.
                If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    'Cancelada la selección del destino del fichero
                    If frmMain.viewProps.viewLogList.fbLogViewerVisible Then
                        frmMain.viewProps.viewLogList.frmLogViewer.pSetEnable(True)
                    End If
                    mutFileTransfer.ReleaseMutex()
                    Exit Sub
                End If

                ' Splits the chosen path into folder and name, for example D:\x\logEMG.bkp gives
                ' D:\x and logEMG.bkp.
                transferPath = IO.Path.GetDirectoryName(dlg.FileName)
                transferFile = IO.Path.GetFileName(dlg.FileName)

            End If

            ' Both device kinds call the same DownloadFile with their own DLL reference. When
            ' saveFile is False, the path and file arguments are empty strings.
            If devPtr.Type = "neoextension" OrElse devPtr.Type = "neoextensionplus" Then
                ' ALL MEM LOGS IN AN EXTENSION ARE BUFFERED IN NEO240 Class
                neoLog.DownloadFile(CType(devPtr, NEOExtension).DLLReference, t, devPtr.Model, ip, transferPath, transferFile)
            ElseIf devPtr.Type = "neomaster" OrElse devPtr.Type = "neomasterplus" Then
                neoLog.DownloadFile(CType(devPtr, NEO).DLLReference, t, devPtr.Model, ip, transferPath, transferFile)
            End If

            ' Set while the mutex is still held, so an hLog_* handler that fires early blocks
            ' until release and its finish state lands after Running rather than being overwritten
            ' by it.
            logTransferStatus = mdlFileTransfers.TransferStatusType.Running

            ' A Windows Forms timer ticks on the UI thread, so its ticks run while the modal
            ' dialog below pumps messages.
            tmrLogDownloadStatusCheck = New Windows.Forms.Timer
            tmrLogDownloadStatusCheck.Stop()
            tmrLogDownloadStatusCheck.Interval = 1000
            AddHandler tmrLogDownloadStatusCheck.Tick, AddressOf hNEO_LogDownloadStatusCheck
            tmrLogDownloadStatusCheck.Start()

            ' Released before the blocking dialog, because both the tick (WaitOne(100)) and the
            ' hLog_* handlers need this mutex while the dialog is open.
            mutFileTransfer.ReleaseMutex()

            ' 30/06/2017
            If foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido + ":", My.Resources.StringResources.DescargandoLog, clsFrmDialog.Image.Wait) = DialogResult.Cancel Then

                ' Everything below runs only when foShowCancelDialog returns Cancel.
                If frmMain.viewProps.viewLogList.fbLogViewerVisible Then  'pantalla de log abierta?
                    frmMain.viewProps.viewLogList.frmLogViewer.pSetEnable(True)
                End If

                ' Still Running with no result means the user cancelled mid-transfer. Any other
                ' state means the tick has already stored an outcome to report.
                If logTransferStatus = mdlFileTransfers.TransferStatusType.Running _
                And logTransferResult = mdlFileTransfers.TransferResultType.None Then

                    ' On a user cancel, the timer is stopped, the DLL is told to abort its UDP
                    ' transfers and the status goes to Idle; logTransferResult stays None.
                    tmrLogDownloadStatusCheck.Stop()
                    If devPtr.Type = "neoextension" OrElse devPtr.Type = "neoextensionplus" Then
                        CType(devPtr, NEOExtension).DLLReference.foUdpFileAbortTransfers()
                    ElseIf devPtr.Type = "neomaster" OrElse devPtr.Type = "neomasterplus" Then
                        CType(devPtr, NEO).DLLReference.foUdpFileAbortTransfers()
                    End If
                    logTransferStatus = mdlFileTransfers.TransferStatusType.Idle

                Else

                    Select Case logTransferResult
                        Case mdlFileTransfers.TransferResultType.Ok ' OK

                            If numberOfDaysSelected Then
                                ' Sent FileTransfer Command With Selected Days Number. 
                                ' No need to redraw user screeen when it finisihes
                                numberOfDaysSelected = False
                            End If

                            If saveFile = True Then
                                foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information)
                            Else
                                If frmMain.viewProps.viewLogList.fbLogViewerVisible Then
                                    ' Reloads the viewer with the last numberOfDays days, passing
                                    ' the log's PA flag and network address along with the
                                    ' entries.
                                    Dim logToBeShown = neoLog.LogOfLastNDays(numberOfDays)
                                    frmMain.viewProps.viewLogList.frmLogViewer.pClearLog()
                                    frmMain.viewProps.viewLogList.frmLogViewer.pAddLogEntriesCollection(logToBeShown, numberOfDays,
                                                                                                neoLog.logIsPA,
                                                                                                neoLog.neoNetAddress)

                                End If

                            End If

                        Case mdlFileTransfers.TransferResultType.Err ' Error
                            foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoFallida, STR_APP_NAME, clsFrmDialog.Image.Warning)

                        Case mdlFileTransfers.TransferResultType.Deny ' Denied
                            foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoDenegada, STR_APP_NAME, clsFrmDialog.Image.Warning)

                        Case mdlFileTransfers.TransferResultType.Abort 'Aborted
                            foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoAbortada, STR_APP_NAME, clsFrmDialog.Image.Warning)

                    End Select
                    ' Resets the result so the next request starts from None.
                    logTransferResult = mdlFileTransfers.TransferResultType.None

                End If

            End If

        Else
            ' The availability check itself failed, so its collection is shown and no transfer
            ' starts.
            pShowErrorDialog(vDevErr)

        End If

    End Sub

    ''' <summary>
    ''' Runs every second while a download is in progress. It updates the progress dialog and turns
    ''' finish states into results.
    ''' </summary>
    Private Sub hNEO_LogDownloadStatusCheck()
        ' A Static flag that keeps its value across ticks; while it is True, a tick skips the
        ' body. It is cleared at the end of every tick that got the mutex.
        Static isCheckinNeoStatus As Boolean = False
        'get NEO device and DLL object
        Dim neoDevPtr As IEquipment = Sistema.getEquipment(deviceKey)
        Dim neoDLL As NEO240EN = Nothing
        Dim n As Integer = 0
        Dim progress As Integer = 0
        Dim progressText As Integer = 0
        Dim neoStatusResponseLastCmdSeq As Byte = 0

        'All this business with the mutex is becuase it's not tolerable to lose the current 
        'event (i.e., be using the network and receive a limit of time event to abort the transfer)
        If mutFileTransfer.WaitOne(100) Then

            'Skip if a check is already in progress
            If Not isCheckinNeoStatus Then
                ' Reached only when the mutex was acquired within 100 ms. Otherwise this tick does
                ' nothing and the next one, a second later, tries again.
                isCheckinNeoStatus = True

                'Only if network is available and the NEO device exists
                If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK AndAlso neoDevPtr IsNot Nothing Then

                    Select Case logTransferStatus

                        ' After a finish state has been mapped to Idle, the next tick lands here
                        ' and stops the timer.
                        Case mdlFileTransfers.TransferStatusType.Idle
                            tmrLogDownloadStatusCheck.Stop()

                        Case mdlFileTransfers.TransferStatusType.Running

                            If neoDevPtr Is Nothing Then Exit Select

                            If neoDevPtr.Type = "neoextension" OrElse neoDevPtr.Type = "neoextensionplus" Then
                                neoDLL = CType(neoDevPtr, NEOExtension).DLLReference
                            ElseIf neoDevPtr.Type = "neomaster" OrElse neoDevPtr.Type = "neomasterplus" Then
                                neoDLL = CType(neoDevPtr, NEO).DLLReference
                            End If


                            ' An equipment type other than the four listed leaves neoDLL as
                            ' Nothing, so progress is not updated.
                            If neoDLL Is Nothing Then Exit Select


                            ' Progress is pushed to the dialog only when fbLogTransferStatus
                            ' returns True. Elapsed time is shown as zero-padded h:m:s, so 1 h 2
                            ' min 5 s reads 01:02:05.
                            If neoLog.fbLogTransferStatus(neoDLL,
                                                neoStatusResponseLastCmdSeq,
                                                n, progress, progressText) Then

                                Call clsNEOcGUI.frmDialog.pSetProgress(
                                                neoDLL.FileTransferStatus.progress,
                                                "",
                                                My.Resources.StringResources.TiempoTranscurrido + ": " +
                                                String.Format("{0:00}", neoDLL.FileTransferStatus.elapsedTime.Hours) +
                                                ":" + String.Format("{0:00}", neoDLL.FileTransferStatus.elapsedTime.Minutes) +
                                                ":" + String.Format("{0:00}", neoDLL.FileTransferStatus.elapsedTime.Seconds))
                            End If


                        ' Each error-type finish maps to its own result, returns the status to
                        ' Idle so the next tick stops the timer, and hides the dialog so the
                        ' request method can continue.
                        Case mdlFileTransfers.TransferStatusType.finishError
                            logTransferResult = mdlFileTransfers.TransferResultType.Err
                            logTransferStatus = mdlFileTransfers.TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()

                        Case mdlFileTransfers.TransferStatusType.finishAborted
                            logTransferResult = mdlFileTransfers.TransferResultType.Abort
                            logTransferStatus = mdlFileTransfers.TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()

                        Case mdlFileTransfers.TransferStatusType.finishDenied
                            logTransferResult = mdlFileTransfers.TransferResultType.Deny
                            logTransferStatus = mdlFileTransfers.TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()

                        ' Shows 100 % and pauses 10 ms before recording Ok and hiding the dialog.
                        Case mdlFileTransfers.TransferStatusType.FinishOk
                            ' 3515 - Moved here corrcted move loses first kb.
                            clsNEOcGUI.frmDialog.pSetProgress(100, "", "")
                            System.Threading.Thread.Sleep(10)

                            logTransferResult = mdlFileTransfers.TransferResultType.Ok
                            logTransferStatus = mdlFileTransfers.TransferStatusType.Idle
                            clsNEOcGUI.frmDialog.Hide()
                    End Select

                End If
            End If

            ' Reset and release happen only on the path where WaitOne succeeded, so the mutex is
            ' released only by a tick that owns it.
            isCheckinNeoStatus = False
            mutFileTransfer.ReleaseMutex()
        End If

    End Sub

End Module

' Downloads a device's event log and either saves it to a file the user picks or shows the last N
' days in the log viewer; it also fills the log list for the selected tree node. A request checks
' the equipment and the system state, starts the download through neoLog, sets the shared status
' to Running and starts a one-second timer. The neoLog finish events only record a finish status.
' The timer tick turns that status into a result and hides the wait dialog. When the wait dialog
' returns, the request reads the result, reports it and resets it to None. The events, the request
' setup and the tick all take mutFileTransfer before writing the status.
Imports MELDAREL.Device.NEO240EN

Imports LOG.LOG
Imports Sys

''' <summary>
''' The module fields are shared across calls. logTransferStatus is written by the neoLog events
''' (finish states), by the request (Idle, Running) and by the tick (back to Idle).
''' logTransferResult is set only by the tick and cleared by the request. deviceKey and numberOfDays
''' are kept from the last request, so the tick and the display step can still use them while the
''' request waits in its dialog.
''' </summary>
Module mdlLogs
    ''' <summary>Objeto LOG para la gestión de eventos del equipo</summary>
    Public WithEvents neoLog As LOG.LOG
    ''' <summary>Estado de la transferencia de log del equipo asíncrona</summary>
    Friend logTransferStatus As mdlFileTransfers.TransferStatusType = mdlFileTransfers.TransferStatusType.Idle
    ''' <summary>Resultado de la transferencia de log del equipo asíncrono</summary>
    Friend logTransferResult As mdlFileTransfers.TransferResultType = mdlFileTransfers.TransferResultType.None
    ''' <summary>Timer para la comprobación de estado de transferencia del log del equipo</summary>
    Private tmrLogDownloadStatusCheck As Timer
    ''' <summary>Clave del equipo emisor del log</summary>
    Private deviceKey As String = String.Empty
    ''' <summary>Días para los que es válido el log solicitado</summary>
    Private numberOfDays As Integer = 0
    ''' <summary>Se ha seleccionado el log por días</summary>
    Private numberOfDaysSelected As Boolean = False

    ''' <summary>Notifica que finaliza con éxito la descarga del log</summary>
    Friend Sub hLog_LogDownloaded() Handles neoLog.FileDownloadFinished
        ' Only the finish status is recorded here; the timer tick maps FinishOk to result Ok and
        ' hides the wait dialog. Taking the mutex keeps this write from interleaving with the
        ' request setup or a tick.
        mutFileTransfer.WaitOne()
        logTransferStatus = mdlFileTransfers.TransferStatusType.FinishOk
        mutFileTransfer.ReleaseMutex()

    End Sub

    ''' <summary>Notifica que la descarga finaliza por error</summary>
    Friend Sub hLog_LogDownloadError() Handles neoLog.FileDownloadError
        ' Recorded as finishError; the next tick turns it into result Err, which the request
        ' reports as a failed transfer.
        mutFileTransfer.WaitOne()
        logTransferStatus = mdlFileTransfers.TransferStatusType.finishError
        mutFileTransfer.ReleaseMutex()

    End Sub

    ''' <summary>Notifica que la descarga finaliza por abortar el envío</summary>
    ''' <remarks>La descarga debe haberse iniciado previamente por el equipo.
    ''' Para iniciar la descarga de un log, es necesario que éste lo nofifique. MELDAREL no regula el inicio
    ''' de la descarga, por tanto NO existe fbLogRespondDownload.</remarks>
    Friend Sub hLog_LogDownloadAborted() Handles neoLog.FileDownloadAborted
        ' Recorded as finishAborted; the next tick maps it to result Abort, shown as an aborted
        ' transfer.
        mutFileTransfer.WaitOne()
        logTransferStatus = mdlFileTransfers.TransferStatusType.finishAborted
        mutFileTransfer.ReleaseMutex()

    End Sub

    ''' <summary>Notifica que la descarga finaliza por denegación del servidor (1)</summary>
    ''' <remarks>La descarga debe haberse iniciado previamente por el equipo.
    ''' Para iniciar la descarga de un log, es necesario que éste lo notifique. MELDAREL no regula el inicio
    ''' de la descarga, por tanto NO existe fbLogRespondDownload.</remarks>
    Friend Sub hLog_LogDownloadDenied() Handles neoLog.FileDownloadDenied
        ' Recorded as finishDenied; the next tick maps it to result Deny, shown as a denied
        ' transfer.
        mutFileTransfer.WaitOne()
        logTransferStatus = mdlFileTransfers.TransferStatusType.finishDenied
        mutFileTransfer.ReleaseMutex()

    End Sub

    ''' <param name="n">Número de días del informe solicitado</param>
    ''' <param name="t">Tipo de log</param>
    ''' <param name="saveFile">Indica si el informe debe salvarse en un archivo o presentarlo en el GUI</param>
    ''' <param name="devKey">Clave del equipo que emite el log</param>
    Friend Sub hGui_LogRequestLogNumDays(ByVal n As Integer, ByVal t As LOG.LogType, ByVal saveFile As Boolean, ByVal devKey As String)
        Dim ret As Collection
        Dim fileName As String = String.Empty
        Dim pathName As String = String.Empty
        Dim saveFileDlg As SaveFileDialog
        Dim equipment As IEquipment
        Dim remoteAddress As String = String.Empty
        Dim isNeo As Boolean = False
        Dim isConnected As Boolean = False
        Dim isBKPequipment As Boolean = False
        Dim dllReference As MELDAREL.Device.NEO240EN = Nothing

        ' ret holds the controller availability check, keyed by "state". It is acted on only after
        ' the equipment lookup, and it is replaced by MISSING_PARAMETERS when devKey matches no
        ' equipment.
        ret = fcCheckNeoMasterAvailable()
        equipment = General.Sistema.getEquipment(devKey)
        If equipment Is Nothing Then
            ret = New Collection
            ret.Add(API_RESULT.MISSING_PARAMETERS, "state")
            pShowErrorDialog(ret, "")
            Exit Sub
        End If

        ' The exact runtime type is compared, so a subclass of NEO or NEOExtension matches neither
        ' branch. For any other type isConnected stays False and the request stops at the
        ' not-connected warning. Only a NEO sets isNeo, and with it the transmit queue check
        ' below.
        If equipment.GetType Is GetType(NEO) Then
            isNeo = True
            isConnected = CType(equipment, NEO).DLLReference.Connected
            isBKPequipment = CType(equipment, NEO).IsBackup
            dllReference = CType(equipment, NEO).DLLReference
        ElseIf equipment.GetType Is GetType(NEOExtension) Then
            isConnected = CType(equipment, NEOExtension).DLLReference.Connected
            dllReference = CType(equipment, NEOExtension).DLLReference
        End If

        If ret.Item("state") = API_RESULT.OK Then
            ' The checks run in order and only the first failing one shows its warning: system not
            ' online, then equipment not connected, then system in emergency.
            If General.Sistema.WorkMode <> Sys.WorkingMode.Online Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.SistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            ElseIf Not isConnected Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorEquipoNoConexion, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            ElseIf General.Sistema.SysStatus.SysEmg Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermitidoEnEMG, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            Else
                'check NEO Tx queue
                If isNeo Then
                    ' One entry that is TRANSMITTING or PENDING is enough to refuse the log
                    ' download and show the "send in progress" warning. An empty queue skips the
                    ' loop.
                    If dllReference.AudioRecordsTxQueue.Length > 0 Then
                        Dim TxQueueFull As Boolean = False
                        For j = 0 To dllReference.AudioRecordsTxQueue.Length - 1
                            If dllReference.AudioRecordsTxQueue(j).status = AUDIO_RECORD_TX_STATUS.TRANSMITTING Or dllReference.AudioRecordsTxQueue(j).status = AUDIO_RECORD_TX_STATUS.PENDING Then
                                TxQueueFull = True
                                Exit For
                            End If
                        Next
                        If TxQueueFull Then
                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFicherosEnvioEnCursoOpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                            Exit Sub
                        End If
                    End If
                End If

                ' The mutex is held from here until the timer starts. An event handler on another
                ' thread can therefore record a finish only after Running is set, so Running
                ' cannot overwrite it. The log viewer is disabled meanwhile and re-enabled when
                ' the save dialog is cancelled or the wait dialog returns.
                Call mutFileTransfer.WaitOne()
                If clsNEOcGUI.frmMain.viewProps.viewLogList.fbLogViewerVisible Then
                    clsNEOcGUI.frmMain.viewProps.viewLogList.frmLogViewer.pSetEnable(False)
                End If
                ' Both fields are reset before the download starts, so values left by an earlier
                ' request cannot be read as this request's outcome.
                logTransferResult = mdlFileTransfers.TransferResultType.None
                logTransferStatus = mdlFileTransfers.TransferStatusType.Idle

                ' The Type string picks the class used in the cast, so it must agree with the
                ' runtime class. An unknown type ends the request here, before any download.
                If equipment.Type = "neoextension" OrElse equipment.Type = "neoextensionplus" Then
                    remoteAddress = CType(equipment, NEOExtension).IP
                ElseIf equipment.Type = "neomaster" OrElse equipment.Type = "neomasterplus" Then
                    remoteAddress = CType(equipment, NEO).IP
                Else
                    Exit Sub
                End If

                ' These values are kept in module fields. The tick uses deviceKey to find the
                ' equipment every second, and numberOfDays fills the viewer once the download
                ' succeeds.
                numberOfDaysSelected = True
                numberOfDays = n
                deviceKey = devKey

                ' When saving, the chosen path is split into a directory and a file name for
                ' DownloadFile. For display, both stay empty.
                If saveFile Then
                    saveFileDlg = New SaveFileDialog
                    With saveFileDlg
                        .AddExtension = True
                        .FilterIndex = 1
                        .RestoreDirectory = True
                        .InitialDirectory = mdlProjectManagement.DEFAULT_LOG_FILES_FULLPATH
                        ' The default file name follows the log type. LOG_TYPE_FLT and
                        ' LOG_TYPE_FLT_BCK share logFLT.bkp, and a type with no case leaves the
                        ' name empty.
                        Select Case t
                            Case LOG.LogType.LOG_TYPE_DIS
                                .FileName = "logDIS.bkp"
                            Case LOG.LogType.LOG_TYPE_EMG
                                .FileName = "logEMG.bkp"
                            Case LOG.LogType.LOG_TYPE_ERR
                                .FileName = "logERR.bin"
                            Case LOG.LogType.LOG_TYPE_FLT
                                .FileName = "logFLT.bkp"
                            Case LOG.LogType.LOG_TYPE_FLT_BCK
                                .FileName = "logFLT.bkp"
                            Case LOG.LogType.LOG_TYPE_PA
                                .FileName = "user.log"
                        End Select
                        .OverwritePrompt = True
                        ' Cancelling the save dialog ends the request before any download starts,
                        ' so the viewer is re-enabled and the mutex released here.
                        If .ShowDialog <> Windows.Forms.DialogResult.OK Then
                            If clsNEOcGUI.frmMain.viewProps.viewLogList.fbLogViewerVisible Then
                                clsNEOcGUI.frmMain.viewProps.viewLogList.frmLogViewer.pSetEnable(True)
                            End If
                            Call mutFileTransfer.ReleaseMutex()
                            Exit Sub
                        End If
                    End With
                    pathName = System.IO.Path.GetDirectoryName(saveFileDlg.FileName)
                    fileName = System.IO.Path.GetFileName(saveFileDlg.FileName)
                End If

                If equipment.Type = "neoextension" OrElse equipment.Type = "neoextensionplus" Then
                    neoLog.DownloadFile(CType(equipment, NEOExtension).DLLReference, t, equipment.Model, remoteAddress, pathName, fileName)
                ElseIf equipment.Type = "neomaster" OrElse equipment.Type = "neomasterplus" Then
                    neoLog.DownloadFile(CType(equipment, NEO).DLLReference, t, equipment.Model, remoteAddress, pathName, fileName)
                End If

                logTransferStatus = mdlFileTransfers.TransferStatusType.Running

                'Inicialización el chequeo del estado de la transferencia
                ' The timer of an earlier download is only ever stopped through this field: it goes first.
                If tmrLogDownloadStatusCheck IsNot Nothing Then tmrLogDownloadStatusCheck.Dispose()
                tmrLogDownloadStatusCheck = New Timer
                tmrLogDownloadStatusCheck.Stop()
                tmrLogDownloadStatusCheck.Interval = 1000
                ' The handler takes no arguments; VB's relaxed delegate conversion lets it be
                ' attached to Tick.
                AddHandler tmrLogDownloadStatusCheck.Tick, AddressOf hNEO_LogDownloadStatusCheck
                tmrLogDownloadStatusCheck.Start()
                Call mutFileTransfer.ReleaseMutex()

                ' The wait dialog blocks here while the timer ticks every 1000 ms. When it returns
                ' Cancel, the shared fields tell the outcome. Running with result None means the
                ' download has not finished, so it is aborted on the equipment and the status goes
                ' back to Idle. Otherwise the result stored by the tick picks the message. For
                ' example, a denial gives finishDenied, the tick sets Deny and hides the dialog,
                ' and the Deny branch shows the denied message.
                If (clsNEOcGUI.foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido + ":", My.Resources.StringResources.DescargandoLog, clsFrmDialog.Image.Wait, "") = Windows.Forms.DialogResult.Cancel) Then
                    If clsNEOcGUI.frmMain.viewProps.viewLogList.fbLogViewerVisible Then
                        clsNEOcGUI.frmMain.viewProps.viewLogList.frmLogViewer.pSetEnable(True)
                    End If
                    If logTransferStatus = mdlFileTransfers.TransferStatusType.Running And logTransferResult = mdlFileTransfers.TransferResultType.None Then
                        tmrLogDownloadStatusCheck.Stop()
                        If equipment.Type = "neoextension" OrElse equipment.Type = "neoextensionplus" Then
                            CType(equipment, NEOExtension).DLLReference.foUdpFileAbortTransfers()
                        ElseIf equipment.Type = "neomaster" OrElse equipment.Type = "neomasterplus" Then
                            CType(equipment, NEO).DLLReference.foUdpFileAbortTransfers()
                        End If
                        logTransferStatus = mdlFileTransfers.TransferStatusType.Idle
                    ElseIf logTransferResult = mdlFileTransfers.TransferResultType.Ok Then
                        ' numberOfDaysSelected is cleared only after a successful download.
                        If numberOfDaysSelected Then numberOfDaysSelected = False

                        If saveFile Then
                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
                        Else
                            ' The viewer is refilled only if it is open. For n = 7,
                            ' LogOfLastNDays(7, "") returns the entries, and they replace the
                            ' viewer's previous content.
                            If clsNEOcGUI.frmMain.viewProps.viewLogList.fbLogViewerVisible Then
                                Dim lcol As Collection = neoLog.LogOfLastNDays(numberOfDays, "")
                                clsNEOcGUI.frmMain.viewProps.viewLogList.frmLogViewer.pClearLog()
                                clsNEOcGUI.frmMain.viewProps.viewLogList.frmLogViewer.pAddLogEntriesCollection(lcol, numberOfDays, neoLog.logIsPA, neoLog.neoNetAddress)
                            End If
                        End If
                        ' Each handled result is reset to None so the next request starts with no
                        ' result.
                        logTransferResult = mdlFileTransfers.TransferResultType.None
                    ElseIf logTransferResult = mdlFileTransfers.TransferResultType.Err Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoFallida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        logTransferResult = mdlFileTransfers.TransferResultType.None
                    ElseIf logTransferResult = mdlFileTransfers.TransferResultType.Deny Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoDenegada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        logTransferResult = mdlFileTransfers.TransferResultType.None
                    ElseIf logTransferResult = mdlFileTransfers.TransferResultType.Abort Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoAbortada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        logTransferResult = mdlFileTransfers.TransferResultType.None
                    Else
                        logTransferResult = mdlFileTransfers.TransferResultType.None
                    End If
                End If
            End If
        Else
            pShowErrorDialog(ret, "")
        End If
    End Sub

    ''' <summary>Genera el listado de los logs del equipo seleccionado en el arbol de equipos y lo muestra en el componente correspondiente</summary>
    ''' <param name="device">Equipo solicitante {DEVroot, PAVTroot, PAVArootDirs}</param>
    ''' <param name="key">Clave solicitud cuando device no es raiz de proyecto PAVA</param>
    Friend Sub hGui_LogRequestLogList(device As String, Optional ByVal key As String = "")
        ' Any runtime error here is passed over and execution goes on with the next statement. If
        ' a lookup returns Nothing, the next member access fails silently and the model text keeps
        ' its empty default.
        On Error Resume Next

        Dim neoChassisModel As String = ""
        Dim neoChassisFlexnetID As Byte = 0
        Dim neoChassisIsBackup As String = ""
        Dim extNEO As NEOExtension
        Dim equipment As NEO

        Dim tmpArray(2) As String

        ' Only the part before the first underscore selects the case. A string with no underscore,
        ' such as "DEVrootLogs", is used whole.
        tmpArray = device.Split("_".ToCharArray)

        Select Case tmpArray(0)
            Case "NEOExtLog"
                'Los logs de la extesión sólo los puede generar el principal
                If Not General.Sistema.getEquipment(key) Is Nothing Then
                    ' If key names equipment that is not a NEOExtension, the conversion fails and
                    ' is skipped, extNEO stays Nothing, and the entry is listed with an empty
                    ' model and id 0.
                    extNEO = General.Sistema.getEquipment(key)
                    neoChassisModel = extNEO.Model
                    neoChassisFlexnetID = extNEO.FlexnetId
                    extNEO = Nothing
                End If
                clsNEOcGUI.frmMain.viewProps.viewLogList.pSetLogsList(device, neoChassisModel, neoChassisFlexnetID, key, False, "")

            Case "NEOMasterLog"
                'Ambos controladores pueden tener los local logs, el resto, sólo el principal
                equipment = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                ' The main controller is used when its key equals key, and otherwise the backup is
                ' used. In both cases the model comes from the active controller. The label is the
                ' backup text for a backup, "Principal" when a backup is defined, and empty
                ' otherwise.
                If Not equipment Is Nothing Then
                    If equipment.Key <> key Then
                        equipment = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
                    End If
                End If
                If Not equipment Is Nothing Then
                    neoChassisModel = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).Model
                    If equipment.IsBackup Then
                        neoChassisIsBackup = My.Resources.StringResources.EquipoControladorBackup
                    ElseIf General.Sistema.SysStatus.SysCtrlBackupDefined Then
                        neoChassisIsBackup = My.Resources.StringResources.Principal
                    End If
                End If
                ' A controller entry is always listed with flexnet id 1.
                clsNEOcGUI.frmMain.viewProps.viewLogList.pSetLogsList(device, neoChassisModel, 1, key, False, neoChassisIsBackup)

            Case "DEVrootLogs", "PAVArootLogs"
                'Sólo los locales logs
                'neo principal
                equipment = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                ' The main controller is listed first and is labelled Principal only when a backup
                ' controller is defined. The backup, if present, follows with the backup label.
                If Not equipment Is Nothing Then
                    neoChassisModel = equipment.Model
                    neoChassisFlexnetID = 1
                    If General.Sistema.SysStatus.SysCtrlBackupDefined Then
                        clsNEOcGUI.frmMain.viewProps.viewLogList.pSetLogsList(device, neoChassisModel, 1, equipment.Key, False, My.Resources.StringResources.Principal)
                    Else
                        clsNEOcGUI.frmMain.viewProps.viewLogList.pSetLogsList(device, neoChassisModel, 1, equipment.Key, False, "")
                    End If
                End If
                'neo backup (si lo hubiera)
                equipment = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
                If Not equipment Is Nothing Then
                    neoChassisModel = equipment.Model
                    neoChassisFlexnetID = 1
                    clsNEOcGUI.frmMain.viewProps.viewLogList.pSetLogsList(device, neoChassisModel, 1, equipment.Key, True, My.Resources.StringResources.EquipoControladorBackup)
                End If
                'otras NEO (si las hubiera)
                device = "NEOExtLog"
                ' device was switched to "NEOExtLog" just above, so each NEOExtension in the
                ' system is listed as an extension entry with its own model, flexnet id and key.
                ' Other equipment types are skipped.
                Dim devenum = General.Sistema.Equipment.GetEnumerator
                Do While devenum.MoveNext
                    If TypeOf (devenum.Current) Is NEOExtension Then
                        clsNEOcGUI.frmMain.viewProps.viewLogList.pSetLogsList(device, CType(devenum.Current, IEquipment).Model, CType(devenum.Current, NEOExtension).FlexnetId, CType(devenum.Current, IEquipment).Key, True, "")
                    End If
                Loop
                ' The enumerator is disposed after the loop when it implements IDisposable.
                If TypeOf devenum Is IDisposable Then
                    CType(devenum, IDisposable).Dispose()
                End If
        End Select

        ' Every device string reaches this line, including one that matches no case, so the wait
        ' dialog is hidden at the end.
        Call clsNEOcGUI.pHideWaitDialog()
    End Sub


    '''<summary>Comprueba el estado de la descarga del log y notifica el final del proceso</summary>
    Private Sub hNEO_LogDownloadStatusCheck()
        ' A Static keeps its value between ticks. The mutex is owned per thread and its owner can
        ' enter it again, so it cannot block a nested tick on the UI thread. This flag makes a
        ' tick that starts while another is still running skip the body.
        Static TimerIsOn As Boolean = False
        ' The equipment is looked up again on each tick from deviceKey. If the key is no longer in
        ' the system, the tick changes nothing.
        Dim equip As IEquipment = General.Sistema.getEquipment(deviceKey)
        Dim neoRef As MELDAREL.Device.NEO240EN = Nothing
        Dim loadedBytes As Integer = 0
        Dim loadedPackets As Integer = 0
        Dim dropedPackets As Integer = 0
        Dim progress As Byte = 0

        'Solo ejecutamos la comprobación si se ha realizado su inicialización
        If mutFileTransfer.WaitOne(100) Then
            If Not TimerIsOn Then
                TimerIsOn = True
                ' If the controller check fails or the equipment is gone, no state changes and the
                ' timer keeps ticking.
                If fcCheckNeoMasterAvailable.Item("state") = API_RESULT.OK Then
                    If Not (equip Is Nothing) Then
                        Select Case logTransferStatus
                            Case mdlFileTransfers.TransferStatusType.Idle
                                ' Idle means no download is being followed, for example after the
                                ' request aborted on Cancel or after a finish state was consumed,
                                ' so the timer is stopped.
                                tmrLogDownloadStatusCheck.Stop()

                            Case mdlFileTransfers.TransferStatusType.Running
                                If equip Is Nothing Then GoTo quit
                                If equip.Type = "neoextension" OrElse equip.Type = "neoextensionplus" Then
                                    neoRef = CType(equip, NEOExtension).DLLReference
                                ElseIf equip.Type = "neomaster" OrElse equip.Type = "neomasterplus" Then
                                    neoRef = CType(equip, NEO).DLLReference
                                End If
                                ' Progress is updated only when fbLogTransferStatus returns True.
                                ' The text shows elapsed time as hh:mm:ss, so 1 min 5 s gives
                                ' 00:01:05. Hours is the TimeSpan hours component, so it runs only
                                ' from 0 to 23.
                                If Not neoRef Is Nothing AndAlso neoLog.fbLogTransferStatus(neoRef, progress, loadedBytes, loadedPackets, dropedPackets) Then
                                    clsNEOcGUI.frmDialog.pSetProgress(neoRef.FileTransferStatus.progress, "", My.Resources.StringResources.TiempoTranscurrido + ": " + String.Format("{0:00}", neoRef.FileTransferStatus.elapsedTime.Hours) + ":" + String.Format("{0:00}", neoRef.FileTransferStatus.elapsedTime.Minutes) + ":" + String.Format("{0:00}", neoRef.FileTransferStatus.elapsedTime.Seconds))
                                End If

                            ' Each finish state becomes its matching result, and the status
                            ' returns to Idle so the next tick stops the timer. Hiding the dialog
                            ' lets the waiting request go on and read the result.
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

                            Case mdlFileTransfers.TransferStatusType.FinishOk
                                'No se sabe cuándo va a terminar la descarga, ya que no se conoce el tamaño del log
                                'sólo se sabe cuándo se ha enviado la trama de cierre, el usuario podría ser más rápido
                                ' que la petición de UDP. En ese caso sale la pantalla de error o tranf. denegada.
                                ' si lo publicamos (ocultamos dialog) => envio trama y fichero con extensión corrupta
                                ' pero, sino avisamos de que el fichero se ha descargado.
                                clsNEOcGUI.frmDialog.pSetProgress(100, "", "")
                                Call Threading.Thread.Sleep(10)
                                ' FinishOk becomes result Ok. The request then either shows the
                                ' saved-file message or fills the viewer, depending on saveFile.
                                logTransferResult = mdlFileTransfers.TransferResultType.Ok
                                logTransferStatus = mdlFileTransfers.TransferStatusType.Idle
                                clsNEOcGUI.frmDialog.Hide()

                            Case Else

                        End Select
                    End If
                End If
            End If
' Every path that took the mutex ends here, including the GoTo, so the flag is cleared and the
' mutex released once for each successful wait.
quit:
            TimerIsOn = False
            Call mutFileTransfer.ReleaseMutex()
        End If
    End Sub


End Module

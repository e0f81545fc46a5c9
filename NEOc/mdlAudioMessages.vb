' Drives the GUI's audio-message features against a main and a backup controller, each fetched
' through General.Sistema.getEquipmentNEO and used through its DLLReference. Uploads and retries
' run on a worker thread that reports progress through frmDialog while the UI thread waits in a
' cancel dialog. The worker hides that dialog when it finishes, and a Cancel result aborts the
' thread instead. pUpdateUploadingFilesStatus reads each controller's transmit queue into
' frmUploadAudioFiles and a combined summary into frmMain, and keeps SysStatus.SysAudioUpload in
' step. The download, info, delete and tagging handlers refuse to act offline and pass library
' results to pShowErrorDialog.
Imports MELDAREL.Device
Imports NEOc.clsNEOcGUI
Imports OEM.Messaging
Imports System.IO.Path
Imports System.Threading

Module mdlAudioMessages

#Region " Friend Procedures "


    ''' <summary>
    ''' Updates GUI to display audio files uploading information.
    ''' </summary>
    Public Sub pUpdateUploadingFilesStatus()

        'manage GUI exceptions
        On Error Resume Next

        ' The per-target file lists are refreshed before the summary. Under On Error Resume Next,
        ' an error raised inside the main controller's refresh resumes at the next statement here,
        ' so the backup list and the summary still update.
        Call pUpdateUploadingFilesTransferStatus(Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
        Call pUpdateUploadingFilesTransferStatus(Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)

        ' Either controller may be Nothing. A missing controller leaves its counters at zero and
        ' its times at TimeSpan zero, and the selection below treats that as a controller with no
        ' transfers.
        Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        Dim neoMirror As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)

        'tiempo transcurrido
        Dim ElapsedTimeNEO As TimeSpan
        Dim ElapsedTimeNEOMirror As TimeSpan

        'numero de transferencias
        Dim iTransfersNeo As Integer
        Dim iTransfersNeoMirror As Integer

        'velocidad media
        Dim uiMeanSpeed As UInt32
        Dim uiMeanSpeedNeoMirror As UInt32

        'porcentaje de transferencia
        Dim progressINT As Integer = 0
        Dim RemainingTimeNEO As New TimeSpan(0)
        Dim progressINTNeoMirror As Integer
        Dim RemainingTimeNEOMirror As New TimeSpan(0)

        'numero de transferencias
        If neo IsNot Nothing Then
            iTransfersNeo = neo.DLLReference.AudioRecordsTxActiveCount
            ElapsedTimeNEO = neo.DLLReference.AudioRecordsTxElapsedTime
            RemainingTimeNEO = neo.DLLReference.AudioRecordsTxRemainingTime
            ' The average is divided by 1024 to match the KBps label. Convert.ToUInt32 rounds the
            ' Double to the nearest whole number, with halves going to even: 1536 / 1024 = 1.5
            ' becomes 2, and 2560 / 1024 = 2.5 becomes 2.
            uiMeanSpeed = Convert.ToUInt32(neo.DLLReference.AudioRecordsTxSpeedAverage / 1024)
            progressINT = neo.DLLReference.AudioRecordsTxGlobalProgress
        End If

        If neoMirror IsNot Nothing Then
            iTransfersNeoMirror = neoMirror.DLLReference.AudioRecordsTxActiveCount
            ElapsedTimeNEOMirror = neoMirror.DLLReference.AudioRecordsTxElapsedTime
            RemainingTimeNEOMirror = neoMirror.DLLReference.AudioRecordsTxRemainingTime
            uiMeanSpeedNeoMirror = Convert.ToUInt32(neoMirror.DLLReference.AudioRecordsTxSpeedAverage / 1024)
            progressINTNeoMirror = neoMirror.DLLReference.AudioRecordsTxGlobalProgress
        End If

        ' The summary is built only when the main controller is present. If it is Nothing, the
        ' final Else clears every indicator, even while the backup has transfers running.
        If neo IsNot Nothing Then

            ' The summary shows only when the system is online and at least one controller has an
            ' active transfer. In any other case the Else branch blanks all indicators and resets
            ' SysAudioUpload.
            If General.Sistema.WorkMode = Sys.WorkingMode.Online And (iTransfersNeo > 0 Or iTransfersNeoMirror > 0) Then

                Dim strStatus As String = String.Empty
                Dim elapsedTime As TimeSpan
                Dim remainingTime As New TimeSpan(0)
                Dim uiSpeed As UInt32
                Dim iProgress As Integer
                ' There are four cases: a single controller, backup idle, main idle, and both
                ' busy. Only the last one mixes figures from the two controllers; each of the
                ' others copies one controller's values unchanged.
                If neoMirror Is Nothing Then
                    'EQUIPO UNICO (nada que comprobar, ya estan hechas antes)
                    elapsedTime = ElapsedTimeNEO
                    remainingTime = RemainingTimeNEO
                    uiSpeed = uiMeanSpeed
                    iProgress = progressINT
                Else
                    ' If the backup is idle, the outer test guarantees that the main controller is
                    ' the busy one, so its own figures are shown.
                    If (iTransfersNeoMirror = 0) Then
                        uiSpeed = uiMeanSpeed
                        iProgress = progressINT
                        elapsedTime = ElapsedTimeNEO
                        remainingTime = RemainingTimeNEO
                    ElseIf (iTransfersNeo = 0) Then
                        uiSpeed = uiMeanSpeedNeoMirror
                        iProgress = progressINTNeoMirror
                        elapsedTime = ElapsedTimeNEOMirror
                        remainingTime = RemainingTimeNEOMirror
                    Else
                        'EQUIPOS GEMELOS. Valores medios
                        uiSpeed = (uiMeanSpeed + uiMeanSpeedNeoMirror) / 2
                        iProgress = (progressINT + progressINTNeoMirror) / 2

                        'la que sea mas grande
                        If TimeSpan.Compare(ElapsedTimeNEO, ElapsedTimeNEOMirror) >= 0 Then
                            elapsedTime = ElapsedTimeNEO
                        Else
                            elapsedTime = ElapsedTimeNEOMirror
                        End If
                        If TimeSpan.Compare(RemainingTimeNEO, RemainingTimeNEOMirror) >= 0 Then
                            remainingTime = RemainingTimeNEO
                        Else
                            remainingTime = RemainingTimeNEOMirror
                        End If
                    End If
                End If

                'LA SALIDA EN GRAFICO


                strStatus = My.Resources.StringResources.TiempoTranscurrido & ": "
                ' Hours appear only when non-zero, and TimeSpan.Hours drops whole days. So 1 h 2
                ' min 5 s prints "01:02:05" and 45 s prints "00:45".
                If elapsedTime.Hours > 0 Then
                    strStatus = strStatus & elapsedTime.Hours.ToString("D2")
                    strStatus = strStatus & ":"
                End If
                strStatus = strStatus & elapsedTime.Minutes.ToString("D2")
                strStatus = strStatus & ":"
                strStatus = strStatus & elapsedTime.Seconds.ToString("D2")

                ' Eight spaces separate the elapsed, remaining and speed fields within the single
                ' status line.
                strStatus = strStatus & "        " & My.Resources.StringResources.TiempoRestante & ": "
                If remainingTime.Hours > 0 Then
                    strStatus = strStatus & remainingTime.Hours.ToString("D2")
                    strStatus = strStatus & ":"
                End If
                strStatus = strStatus & remainingTime.Minutes.ToString("D2")
                strStatus = strStatus & ":"
                strStatus = strStatus & remainingTime.Seconds.ToString("D2")

                strStatus = strStatus & "        " & My.Resources.StringResources.VelocidadMediaDeSubida & ": "
                strStatus = strStatus & uiSpeed.ToString & " " & My.Resources.StringResources.KBps
                ' The combined text and progress go to the upload window and to frmMain. True
                ' passed to the progress bar pairs with the False used whenever the summary is
                ' cleared below.
                frmUploadAudioFiles.pWriteProcessingFilesInfo(strStatus)
                frmUploadAudioFiles.pSetProgressBarValue(iProgress, True)
                frmMain.pSetUploadAudioFilesProgress(iProgress.ToString)
                'pintar el estado en las zonas, solo a los targets que tienen transferencias
                If (iTransfersNeo > 0) Then
                    frmMain.viewProps.viewZoneList.pSetUploadAudioFilesProgress(progressINT.ToString, Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
                Else
                    frmMain.viewProps.viewZoneList.pSetUploadAudioFilesProgress(String.Empty, Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
                End If
                If (iTransfersNeoMirror > 0) Then
                    frmMain.viewProps.viewZoneList.pSetUploadAudioFilesProgress(progressINTNeoMirror.ToString, Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)
                Else
                    frmMain.viewProps.viewZoneList.pSetUploadAudioFilesProgress(String.Empty, Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)
                End If
                ' This flag is set here only while transfers are shown, and it is cleared in both
                ' clearing branches, so it tracks what the summary currently displays.
                General.Sistema.SysStatus.SysAudioUpload = True

            Else

                ' Clears the status text, progress bar and both zone indicators once nothing is
                ' transferring or the system is offline.
                frmUploadAudioFiles.pWriteProcessingFilesInfo(String.Empty)
                frmUploadAudioFiles.pSetProgressBarValue(0, False)
                frmMain.pSetUploadAudioFilesProgress(String.Empty)
                frmMain.viewProps.viewZoneList.pSetUploadAudioFilesProgress(String.Empty, Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
                frmMain.viewProps.viewZoneList.pSetUploadAudioFilesProgress(String.Empty, Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)
                General.Sistema.SysStatus.SysAudioUpload = False

            End If

        Else

            frmUploadAudioFiles.pWriteProcessingFilesInfo(String.Empty)
            frmUploadAudioFiles.pSetProgressBarValue(0, False)
            frmMain.pSetUploadAudioFilesProgress(String.Empty)
            frmMain.viewProps.viewZoneList.pSetUploadAudioFilesProgress(String.Empty, Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
            frmMain.viewProps.viewZoneList.pSetUploadAudioFilesProgress(String.Empty, Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)
            General.Sistema.SysStatus.SysAudioUpload = False

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds one target's rows in frmUploadAudioFiles from its controller's AudioRecordsTxQueue.
    ''' Each item is added or updated, and the set of uids seen is then handed to pDataRefreshed.
    ''' </summary>
    Public Sub pUpdateUploadingFilesTransferStatus(ByVal target As Sys.SYSCTRL_TARGET)

        Dim neo As NEO = Nothing

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        End If

        'comprobaciones
        If neo Is Nothing Then
            ' With no controller for this target, an empty uid collection is passed and the method
            ' returns without reading any queue.
            Call frmUploadAudioFiles.pDataRefreshed(target, New Collection())
            Exit Sub
        End If


        Dim strStatus As String = String.Empty
        Dim foreColor As Color = Color.Black
        ' The row counter starts at 1 on every call, so each target numbers its own rows
        ' independently.
        Dim index As UInt32 = 1
        Dim strIndex As String = String.Empty

        Dim uidColection As New Collection

        'procesar el estado
        For Each audioMsgItem As NEO240EN.sAUDIO_RECORD_TX_INFO In neo.DLLReference.AudioRecordsTxQueue

            ' Only PENDING, ABORTED and COMPLETED_ERR_FORMAT items take a number and advance the
            ' counter. For a queue of OK, PENDING, TRANSMITTING, PENDING, the index column reads
            ' "", "01", "", "02".
            Select Case audioMsgItem.status

                Case NEO240EN.AUDIO_RECORD_TX_STATUS.PENDING
                    'formatear el string de estado y el color
                    strStatus = My.Resources.StringResources.EnEspera
                    foreColor = Color.Black
                    strIndex = index.ToString("00")
                    index = index + 1

                Case NEO240EN.AUDIO_RECORD_TX_STATUS.TRANSMITTING
                    ' The status text carries the item's own progress, e.g. "[45%]", and the row
                    ' is drawn in blue.
                    strStatus = My.Resources.StringResources.Enviando & " [" & audioMsgItem.txProgress.ToString & "%]"
                    foreColor = Color.Blue
                    strIndex = String.Empty

                Case NEO240EN.AUDIO_RECORD_TX_STATUS.COMPLETED_OK
                    strStatus = My.Resources.StringResources.Completado
                    foreColor = Color.Green
                    strIndex = String.Empty

                Case NEO240EN.AUDIO_RECORD_TX_STATUS.COMPLETED_ERR_UNKNOWN
                    strStatus = My.Resources.StringResources.ErrorDesconocido
                    foreColor = Color.Red
                    strIndex = String.Empty

                Case NEO240EN.AUDIO_RECORD_TX_STATUS.ABORTED
                    strStatus = My.Resources.StringResources.Abortado
                    foreColor = Color.OrangeRed
                    strIndex = index.ToString("00")
                    index = index + 1

                Case NEO240EN.AUDIO_RECORD_TX_STATUS.COMPLETED_ERR_FORMAT
                    strStatus = My.Resources.StringResources.ErrorDesconocido
                    foreColor = Color.Red
                    strIndex = index.ToString("00")
                    index = index + 1

            End Select

            'add or update entry
            Call frmUploadAudioFiles.pAddFileEntry(target, audioMsgItem.uid, strIndex,
                                                      GetFileName(audioMsgItem.oriFilePath),
                                                      GetFullPath(GetDirectoryName(audioMsgItem.oriFilePath)),
                                                      Math.Round(audioMsgItem.auxFileSize / 1024, 2).ToString & " " & My.Resources.StringResources.KB,
                                                      audioMsgItem.name,
                                                      strStatus, foreColor)

            ' The uid string is both the value and the key of the Collection entry, so each uid is
            ' recorded once in the set passed to pDataRefreshed.
            uidColection.Add(audioMsgItem.uid.ToString, audioMsgItem.uid.ToString)

        Next

        ' The collection is cleared and released after the form has received it.
        Call frmUploadAudioFiles.pDataRefreshed(target, uidColection)
        uidColection.Clear()
        uidColection = Nothing

    End Sub

    ''' <summary>
    ''' Opens the upload window; its contents are filled by the status methods above.
    ''' </summary>
    Friend Sub hGui_AudioMsgOpenUploader()

        'mostrar
        Call frmUploadAudioFiles.pShowWindow()

    End Sub

    ''' <summary>
    ''' Nothing happens for a Nothing or empty list. BOTH uploads to the main controller first and
    ''' then to the backup; each Aux call waits in its own dialog, so the backup upload starts only
    ''' after the main's dialog has closed.
    ''' </summary>
    Friend Sub hGui_AudioMsgUploadList(ByVal files As String(), ByVal target As Sys.SYSCTRL_TARGET)

        'no se tiene que hacer nada
        If files Is Nothing Then Exit Sub
        If files.Length = 0 Then Exit Sub

        'procesar update para targets NEOs
        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER OrElse target = Sys.SYSCTRL_TARGET.BOTH Then hGui_AudioMsgUploadListAux(files, Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
        If target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER OrElse target = Sys.SYSCTRL_TARGET.BOTH Then hGui_AudioMsgUploadListAux(files, Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)

    End Sub

    ''' <summary>
    ''' Returns False only when the operation is refused, either in emergency or offline, after
    ''' telling the user. A missing controller returns True without any message, and the callers
    ''' here ignore the result.
    ''' </summary>
    Private Function hGui_AudioMsgUploadListAux(ByVal files As String(), ByVal target As Sys.SYSCTRL_TARGET) As Boolean

        Dim neo As NEO = Nothing

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        End If

        If neo Is Nothing Then
            Return True
        End If

        'modo de trabajo (0ff/on line)
        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then

            'estado emg
            If Not General.Sistema.SysStatus.SysEmg Then

                'usar dialogo de proceso no bloqueante
                Dim sendThread As System.Threading.Thread = New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf thrSendFiles))
                ' The files and target go into one structure because ParameterizedThreadStart
                ' passes a single Object to thrSendFiles.
                Dim sendParams As AudioMsgListAndTarget

                ' The worker gets the application's culture so that the My.Resources strings it
                ' writes to the dialog and rows use the UI's language.
                sendThread.CurrentCulture = currentCulture
                sendThread.CurrentUICulture = currentCulture

                sendParams = Nothing
                ' The worker receives its own copy of the array, so later changes to the caller's
                ' array do not reach the upload loop.
                sendParams.files = files.Clone
                sendParams.target = target

                sendThread.Start(sendParams)
                ' The thread is started before the dialog is shown, which is why
                ' pHideProgressDialog waits for the dialog to appear. Any result other than Cancel
                ' means the worker closed the dialog itself; Cancel aborts the worker.
                If foShowCancelDialog(My.Resources.StringResources.Procesando, STR_APP_NAME, clsFrmDialog.Image.Wait, "") <> DialogResult.Cancel Then
                Else
                    sendThread.Abort()
                End If

            Else

                foShowOkDialog(My.Resources.StringResources.ErrorOperaciónNoPermitidaEnEMG, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Return False
            End If

        Else

            foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Worker for an upload. It sends each file in turn through foSendAudioFile and adds a red row
    ''' for each file refused or failed, while frmDialog shows progress. The Finally block always
    ''' ends by hiding the dialog.
    ''' </summary>
    Private Sub thrSendFiles(ByVal files As Object)
        Dim index As Integer
        Dim total As Integer
        Try
            Dim parameters As AudioMsgListAndTarget
            ' The argument arrives boxed as Object. Anything other than AudioMsgListAndTarget ends
            ' the worker early, and the Finally still hides the dialog.
            If files.GetType IsNot GetType(AudioMsgListAndTarget) Then
                Exit Sub
            Else
                parameters = files
            End If

            If parameters.files Is Nothing Then Exit Sub
            If parameters.files.Length = 0 Then Exit Sub

            Dim strPregrabado As String = String.Empty
            Dim strKb As String = String.Empty
            Dim strDescription As String = String.Empty
            Dim resultCollection As Collection
            Dim strStatus As String

            Dim neo As NEO = Nothing

            If parameters.target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            ElseIf parameters.target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
                neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
            End If

            If neo Is Nothing Then Exit Sub

            Dim percent As Byte = 0

            index = 1

            total = parameters.files.Length

            If neo IsNot Nothing Then
                For Each filePath As String In parameters.files
                    strPregrabado = GetFileNameWithoutExtension(filePath)
                    ' The file name without its extension becomes the message name, cut to at most
                    ' 31 characters.
                    If strPregrabado.Length > 31 Then
                        strPregrabado = strPregrabado.Substring(0, 31)
                    End If
                    strDescription = String.Empty
                    strKb = String.Empty
                    Try
                    ' strKb is reset just before this line, so a file whose length cannot be read
                    ' ends up in the error row with an empty size. CInt rounds halves to even:
                    ' 1536 bytes gives "2 KB" and 2560 gives "2 KB".
                    strKb = CInt(FileLen(filePath) / 1024).ToString & " " & My.Resources.StringResources.KB
                    ' The percent counts the files already done: for 3 files, indexes 1, 2, 3 show
                    ' 0, 33 and 67 (66.67 rounded). The Finally block sets 100.
                    percent = 100 * (index - 1) / total
                    frmDialog.pSetProgress(percent, My.Resources.StringResources.Procesando & " " & index.ToString & " " & My.Resources.StringResources.deX & " " & total.ToString & " " & My.Resources.StringResources.Archivos.ToLower, GetFileName(filePath))

                    resultCollection = neo.DLLReference.foSendAudioFile(filePath, strPregrabado, strDescription, audioFilesSampleRate)
                    ' Only failures add a row here. Each known NEO_RESULT maps to a reason text,
                    ' and any other value falls back to the unknown-error text.
                    If resultCollection.Item("state") <> NEO240EN.NEO_RESULT.OK Then
                        Select Case resultCollection.Item("state")
                            Case NEO240EN.NEO_RESULT.ERR_NEO240EN_COMM_NO_COMMUNICATION
                                strStatus = My.Resources.StringResources.NoEnviado & ": " & My.Resources.StringResources.SinConexion
                            Case NEO240EN.NEO_RESULT.WARNING_ERR_INVALID_NAME_TOO_LONG
                                strStatus = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorNombreMuyLargo
                            Case NEO240EN.NEO_RESULT.WARNING_ERR_INVALID_DESCRIPTION_TOO_LONG
                                strStatus = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorDescripcionMuyLarga
                            Case NEO240EN.NEO_RESULT.ERR_NEO240EN_FW_EMG
                                strStatus = My.Resources.StringResources.NoEnviado & ": " & My.Resources.StringResources.EmergenciaActiva
                            Case NEO240EN.NEO_RESULT.ERR_NEO240EN_INVALID_OPERANDS
                                strStatus = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorOperandosInvalidos
                            Case NEO240EN.NEO_RESULT.WARNING_ERR_INVALID_FILE_PATH
                                strStatus = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorFicheroNoExiste
                            Case NEO240EN.NEO_RESULT.ERR_NEO240EN_UNKNOWN
                                strStatus = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorDesconocido
                            Case NEO240EN.NEO_RESULT.ERR_NEO240EN_COMM_NOT_ALLOWED_FORMAT
                                strStatus = My.Resources.StringResources.NoValidoFormatoIncorrecto
                            Case NEO240EN.NEO_RESULT.WARNING_ERR_INVALID_AUDIO_INCOMPATIBLE_CODEC
                                strStatus = My.Resources.StringResources.NoValidoFormatoIncorrectoCodec
                            Case NEO240EN.NEO_RESULT.WARNING_ERR_INVALID_TOO_LARGE
                                strStatus = My.Resources.StringResources.NoValidoMuyGrande
                            Case NEO240EN.NEO_RESULT.ERR_NEO240EN_MAX_NUMBER_AUDIO_FILES_REACHED
                                strStatus = My.Resources.StringResources.NoEnviado & ": " & My.Resources.StringResources.ErrorLimiteNumeroFicherosAudioCorto
                            Case NEO240EN.NEO_RESULT.WARNING_ERR_AUDIO_NOT_ENOUGH_SPACE
                                strStatus = My.Resources.StringResources.NoEnviado & ": " & My.Resources.StringResources.ErrorLimiteEspacioFicherosAudioCorto
                            Case Else
                                strStatus = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorDesconocido
                        End Select
                        frmUploadAudioFiles.pAddFileEntry(parameters.target,
                                                  String.Empty, String.Empty,
                                                  GetFileName(filePath), GetDirectoryName(filePath),
                                                  strKb, strPregrabado, strStatus, Color.Red)
                    End If
                    Catch ta As ThreadAbortException
                        ' Rethrowing keeps an abort from being recorded as a failure of the
                        ' current file; the outer handler then ends the whole loop.
                        Throw
                    Catch ex As Exception
                        ' Any other error on one file records a red row for it, and the loop goes
                        ' on with the next file.
                        frmUploadAudioFiles.pAddFileEntry(parameters.target,
                                                  String.Empty, String.Empty,
                                                  GetFileName(filePath), GetDirectoryName(filePath),
                                                  strKb, strPregrabado,
                                                  My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorDesconocido,
                                                  Color.Red)
                    End Try

                    ' The counter advances after every file, whether it succeeded or failed.
                    index = index + 1

                Next
            End If
        Catch ta As ThreadAbortException
        Catch ex As Exception
        Finally
            ' The Finally block runs after completion, abort or error. The dialog is set to 100
            ' and then hidden, which releases the UI thread waiting in foShowCancelDialog.
            frmDialog.pSetProgress(100, My.Resources.StringResources.Procesando & " " & index.ToString & " " & My.Resources.StringResources.deX & " " & total.ToString & " " & My.Resources.StringResources.Archivos.ToLower, String.Empty)
            pHideProgressDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Hides the progress dialog from a worker once it is on screen (a quick job may end before), on the
    ''' dialog's own thread: Mono ends a modal dialog only there.
    ''' </summary>
    Private Sub pHideProgressDialog()
        ' The wait polls every 50 ms for at most 5 seconds, or about 100 checks, for the dialog to
        ' exist and be visible.
        Dim until As Date = Now.AddSeconds(5)
        Do Until (frmDialog.IsHandleCreated AndAlso frmDialog.Visible) OrElse Now > until
            Thread.Sleep(50)
        Loop
        ' Invoke runs Hide on the thread that owns the dialog. If the handle was never created
        ' within the wait, nothing is hidden.
        If frmDialog.IsHandleCreated Then frmDialog.Invoke(New MethodInvoker(AddressOf frmDialog.Hide))
    End Sub

    ''' <summary>
    ''' Aborts queued transfers. uids and target are parallel arrays, and each uid is sent to the
    ''' controller named at the same position.
    ''' </summary>
    Friend Sub hGui_AudioMsgAbortList(ByVal uids As UInt32(), ByVal target As Sys.SYSCTRL_TARGET())

        'manage GUI exceptions
        On Error Resume Next

        'definiciones
        Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        Dim neoMirror As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        Dim result As Collection
        Dim neoUids() As UInt32 = New UInt32() {}
        Dim neoMirrorUids() As UInt32 = New UInt32() {}

        If uids Is Nothing Then Exit Sub
        If target Is Nothing Then Exit Sub
        ' The arrays are paired by index, so a length mismatch cancels the whole request.
        If uids.Length <> target.Length Then Exit Sub

        If neo IsNot Nothing Then
            'modo de trabajo (off/on line)
            If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                'recolectar los uids de por separado
                For index As Integer = 0 To uids.Length - 1
                    ' Only MAIN_CONTROLLER and BACKUP_CONTROLLER entries are collected; a BOTH
                    ' entry is skipped. Each match grows its array by one with ReDim Preserve.
                    If target(index) = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                        ReDim Preserve neoUids(neoUids.Length)
                        neoUids(neoUids.Length - 1) = uids(index)
                    ElseIf target(index) = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
                        ReDim Preserve neoMirrorUids(neoMirrorUids.Length)
                        neoMirrorUids(neoMirrorUids.Length - 1) = uids(index)
                    End If
                Next

                'ejecutar la solicitud
                If neoUids.Length > 0 Then
                    result = neo.DLLReference.foAbortAudioFileTx(neoUids)
                Else
                    ' When there is nothing to abort on the main controller, an OK result is built
                    ' by hand. This lets the backup step below still run and gives
                    ' pShowErrorDialog a "state" entry to read.
                    result = New Collection
                    result.Add(NEO240EN.NEO_RESULT.OK, "state")
                End If
                Call pShowErrorDialog(result, "")

                ' The backup abort runs only if the main step reported OK, so a main failure
                ' leaves the backup's transfers untouched.
                If neoMirror IsNot Nothing AndAlso result("state") = NEO240EN.NEO_RESULT.OK Then
                    If neoMirrorUids.Length > 0 Then
                        result = neoMirror.DLLReference.foAbortAudioFileTx(neoMirrorUids)
                    Else
                        result = New Collection
                        result.Add(NEO240EN.NEO_RESULT.OK, "state")
                    End If
                    Call pShowErrorDialog(result, "")


                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts a worker that retries the given transfers, refusing while offline or in emergency.
    ''' The blocking cancel dialog follows the same pattern as the upload.
    ''' </summary>
    Friend Sub hGui_AudioMsgRetryList(ByVal uids As UInt32(), ByVal target As Sys.SYSCTRL_TARGET())

        'manage GUI exceptions
        On Error Resume Next

        'definiciones
        Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        Dim neoMirror As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)

        If neo IsNot Nothing Then

            'modo de trabajo (0ff/on line)
            If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                'estado emg
                If Not General.Sistema.SysStatus.SysEmg Then

                    'usar dialogo de proceso no bloqueante
                    Dim retryThread As System.Threading.Thread = New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf thrRetryFiles))
                    Dim retryParams As AudioMsgUidListAndMultiTarget

                    retryThread.CurrentCulture = currentCulture
                    retryThread.CurrentUICulture = currentCulture

                    retryParams = Nothing
                    retryParams.uids = uids.Clone
                    retryParams.target = target.Clone

                    retryThread.Start(retryParams)
                    ' Cancel aborts the worker; the Finally block in thrRetryFiles still hides the
                    ' dialog.
                    If foShowCancelDialog(My.Resources.StringResources.Reintentando, STR_APP_NAME, clsFrmDialog.Image.Wait, "") = DialogResult.Cancel Then
                        retryThread.Abort()
                    End If

                Else

                    foShowOkDialog(My.Resources.StringResources.ErrorOperaciónNoPermitidaEnEMG, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                End If

            Else

                foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Worker for retries. It splits the uids by controller, sorts each list, and retries the main
    ''' controller's list and then the backup's, with one running count for progress.
    ''' </summary>
    Private Sub thrRetryFiles(ByVal uids As Object)

        Try
            'definiciones
            Dim parameters As AudioMsgUidListAndMultiTarget

            If uids.GetType IsNot GetType(AudioMsgUidListAndMultiTarget) Then
                Exit Sub
            Else
                parameters = uids
            End If

            If parameters.uids Is Nothing Then Exit Sub
            If parameters.target Is Nothing Then Exit Sub
            ' The same parallel-array rule as the abort: a length mismatch ends the worker, and
            ' the Finally block still hides the dialog.
            If parameters.uids.Length <> parameters.target.Length Then Exit Sub

            Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            Dim neoMirror As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)

            If neo IsNot Nothing AndAlso General.Sistema.WorkMode = Sys.WorkingMode.Online Then

                Dim listNEO() As UInt32 = New UInt32() {}
                Dim listNEOMirror() As UInt32 = New UInt32() {}

                'recolectar los uids de por separado
                For itemIndex As Integer = 0 To parameters.uids.Length - 1
                    If parameters.target(itemIndex) = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                        ReDim Preserve listNEO(listNEO.Length)
                        listNEO(listNEO.Length - 1) = parameters.uids(itemIndex)
                    ElseIf parameters.target(itemIndex) = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
                        ReDim Preserve listNEOMirror(listNEOMirror.Length)
                        listNEOMirror(listNEOMirror.Length - 1) = parameters.uids(itemIndex)
                    End If
                Next

                'ordenar, para que salgan por orden de envio
                Array.Sort(listNEO)
                Array.Sort(listNEOMirror)

                Dim percent As Byte = 0
                ' A Byte holds up to 255. A larger count raises OverflowException, which the outer
                ' Catch takes, so no retry is sent.
                Dim totalElems As Byte = 0
                Dim index As Integer = 1

                'calcular el numero total de elementos
                totalElems = listNEO.Length
                ' Backup uids are counted only when a backup controller exists, and only then are
                ' they retried.
                If neoMirror IsNot Nothing Then totalElems = totalElems + listNEOMirror.Length

                For uidIndex As Integer = 0 To listNEO.Length - 1
                    ' With 2 main uids and 1 backup uid, the total is 3, and the steps show 0, 33
                    ' and 67 percent. The loop body never runs when the total is zero, so there is
                    ' no division by zero.
                    percent = 100 * (index - 1) / totalElems
                    'update info UI
                    frmDialog.pSetProgress(percent, My.Resources.StringResources.Reintentando & " " & index.ToString & " " & My.Resources.StringResources.deX & " " & totalElems.ToString & " " & My.Resources.StringResources.Archivos.ToLower, "")
                    'Retry!!
                    neo.DLLReference.foRetryAudioFileTx(listNEO(uidIndex))
                    index = index + 1
                Next

                ' The index is not reset between the two loops, so the backup's items continue the
                ' count, e.g. "3 of 3".
                If neoMirror IsNot Nothing Then
                    For uidIndex As Integer = 0 To listNEOMirror.Length - 1
                        percent = 100 * (index - 1) / totalElems
                        'update info UI
                        frmDialog.pSetProgress(percent, My.Resources.StringResources.Reintentando & " " & index.ToString & " " & My.Resources.StringResources.deX & " " & totalElems.ToString & " " & My.Resources.StringResources.Archivos.ToLower, "")
                        'Retry!!
                        neoMirror.DLLReference.foRetryAudioFileTx(listNEOMirror(uidIndex))
                        index = index + 1
                    Next

                End If

            End If

        Catch ta As System.Threading.ThreadAbortException

            'no aplicable

        Catch ex As Exception

            'no aplicable

        Finally

            ' The dialog is hidden after success, abort, error or an early exit.
            pHideProgressDialog()

        End Try

    End Sub

    ''' <summary>
    ''' Clears one controller, or BOTH in turn, from main to backup, with the same filters and uid
    ''' lists.
    ''' </summary>
    Friend Sub hGui_AudioMsgClearFromQueue(ByVal target As Sys.SYSCTRL_TARGET, ByVal cleanFailed As Boolean, ByVal cleanAborted As Boolean, ByVal cleanSucceded As Boolean, ByVal clrAll As Boolean, ByVal uids As UInt32(), ByVal targets As Sys.SYSCTRL_TARGET())

        'procesar clear para targets NEOs
        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER OrElse target = Sys.SYSCTRL_TARGET.BOTH Then hGui_AudioMsgClearFromQueueAux(Sys.SYSCTRL_TARGET.MAIN_CONTROLLER, cleanFailed, cleanAborted, cleanSucceded, clrAll, uids, targets)
        If target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER OrElse target = Sys.SYSCTRL_TARGET.BOTH Then hGui_AudioMsgClearFromQueueAux(Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER, cleanFailed, cleanAborted, cleanSucceded, clrAll, uids, targets)

    End Sub

    ''' <summary>
    ''' With clrAll, the filters and the uid list are ignored. Otherwise, only the uids whose paired
    ''' target equals this controller are cleaned, sorted ascending.
    ''' </summary>
    Friend Sub hGui_AudioMsgClearFromQueueAux(ByVal target As Sys.SYSCTRL_TARGET, ByVal cleanFailed As Boolean, ByVal cleanAborted As Boolean, ByVal cleanSucceded As Boolean, ByVal clrAll As Boolean, ByVal uids As UInt32(), ByVal targets As Sys.SYSCTRL_TARGET())

        'manage GUI exceptions
        On Error Resume Next

        Dim neo As NEO = Nothing

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        End If
        If neo Is Nothing Then Exit Sub

        If neo IsNot Nothing Then
            Dim mCol As Collection
            If clrAll Then
                ' The full clean runs only if the abort-all reports OK, and it waits one second
                ' after the abort. It then passes Nothing instead of a uid list, with all three
                ' categories set.
                mCol = neo.DLLReference.foAbortAllAudioFileTx()
                If mCol.Item("state") = NEO240EN.NEO_RESULT.OK Then
                    Threading.Thread.Sleep(1000)
                    mCol = neo.DLLReference.foCleanAudioTxQueue(True, True, True, Nothing)
                End If
            Else

                Dim neoUids As UInt32() = New UInt32() {}
                ' uids and targets are read by the same index, so targets must be at least as long
                ' as uids.
                For index As Integer = 0 To uids.Length - 1
                    If targets(index) = target Then
                        ReDim Preserve neoUids(neoUids.Length)
                        neoUids(neoUids.Length - 1) = uids(index)
                    End If
                Next

                'ordenar, para que salgan por orden de envio
                Array.Sort(neoUids)

                mCol = neo.DLLReference.foCleanAudioTxQueue(cleanFailed, cleanAborted, cleanSucceded, neoUids)

            End If
            Call pShowErrorDialog(mCol, "")

        End If

    End Sub

    ''' <summary>
    ''' Downloads one recorded message to a file the user picks. A successful request leaves the
    ''' transfer running, watched through module transfer state and tmrCheckFileTransfer while a
    ''' cancel dialog is shown.
    ''' </summary>
    Friend Sub hGui_AudioMsgDownload(ByVal target As Sys.SYSCTRL_TARGET, ByVal path As String, ByVal id As String, ByVal localfilename As String)

        Dim strDefaultFilename As String = String.Empty
        Dim sfdDownload As New SaveFileDialog
        Dim mCol As Collection

        sfdDownload.DefaultExt = EXTENSION_FILE_WAV
        ' With AddExtension off, the name chosen in the dialog is used exactly as typed.
        sfdDownload.AddExtension = False
        sfdDownload.Filter = My.Resources.StringResources.Archivos + " " + EXTENSION_FILE_WAV.ToUpper + " | *." + EXTENSION_FILE_WAV
        sfdDownload.FilterIndex = 1
        sfdDownload.RestoreDirectory = True
        sfdDownload.InitialDirectory = DEFAULT_AUDIO_MSG_FULLPATH
        sfdDownload.OverwritePrompt = True


        'modo de trabajo (off/on line)
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then

            Call pShowErrorActionNotValidInOfflineMode()
            Exit Sub

        End If

        Dim neo As NEO = Nothing

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        End If
        If neo Is Nothing Then Exit Sub

        If neo IsNot Nothing Then
            'validar id
            If id = "EVAC" Then
                id = "EM"
            ElseIf id = "ALERT" Then
                id = "AL"
            ElseIf IsNumeric(id) Then
                id = String.Format("{0:00}", CInt(id))
            End If

            strDefaultFilename = NEO240EN.fsGetInternalAudioFileName(id)

            ' A Nothing or empty local name falls back to the name fsGetInternalAudioFileName
            ' gives for the id.
            If localfilename Is Nothing Then
                localfilename = strDefaultFilename
            ElseIf localfilename = String.Empty Then
                localfilename = strDefaultFilename
            End If
            sfdDownload.FileName = localfilename

            ' Declining the save dialog ends the method without contacting the controller.
            If sfdDownload.ShowDialog = DialogResult.OK Then
                mCol = neo.DLLReference.foGetAudioFile(id, path, sfdDownload.FileName)
                If mCol.Item("state") <> NEO240EN.NEO_RESULT.OK Then
                    Call pShowErrorDialog(mCol, "")
                Else
                    ' Handlers are attached and the state is reset before the timer starts, so the
                    ' timer and handlers begin from Running with no result.
                    Call pAddTransferHandlers(neo.DLLReference)
                    transferStatus = TransferStatusType.Running
                    transferResult = TransferResultType.None
                    transferDirection = TransferDirectionType.Down
                    tmrCheckFileTransfer.Start()
                    Dim result As DialogResult = foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido & ":", My.Resources.StringResources.DescargandoArchivo, clsFrmDialog.Image.Wait, "")
                    ' The outcome is handled only when the dialog returns Cancel. A Running status
                    ' at that point stops the timer and aborts the UDP transfers; any other status
                    ' shows the message that matches transferResult.
                    If result = DialogResult.Cancel Then
                        If transferStatus = TransferStatusType.Running Then
                            tmrCheckFileTransfer.Stop()
                            neo.DLLReference.foUdpFileAbortTransfers()
                            transferStatus = TransferStatusType.Idle
                        Else
                            Select Case transferResult
                                Case TransferResultType.Ok
                                    foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
                                Case TransferResultType.Err
                                    foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoFallida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                Case TransferResultType.Deny
                                    foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoDenegada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                Case TransferResultType.Abort
                                    foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoAbortada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                            End Select
                            ' The result is reset after it has been shown, so the next download
                            ' does not report an old outcome.
                            transferResult = TransferResultType.None
                        End If
                    End If

                End If
                mCol.Clear()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Renames and re-describes a stored message. The id is normalised the same way as in the
    ''' download, and the zone refresh afterwards reloads the message list.
    ''' </summary>
    Friend Sub hGui_AudioMsgSetInfo(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String, ByVal name As String, ByVal desc As String)

        'modo de trabajo (0ff/on line)
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            Call pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        Dim neo As NEO = Nothing

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        End If
        If neo Is Nothing Then Exit Sub

        If neo IsNot Nothing Then
            'validar id
            If id = "EVAC" Then
                id = "EM"
            ElseIf id = "ALERT" Then
                id = "AL"
            ElseIf IsNumeric(id) Then
                id = String.Format("{0:00}", CInt(id))
            End If

            'validar cadenas de texto, 
            'las hay que codificar en ANSI (Windows1252) como las preguardadas o el UTF8 (TTS)
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)

            'ejecutar
            Call pShowErrorDialog(neo.DLLReference.foSetAudioRecordInfo(id, name, desc), "")

            'refrescar listado de pregrabados
            hGui_StartZoneRefresh(My.Resources.StringResources.ActualizandoListaPregrabados)
        End If

    End Sub

    ''' <summary>
    ''' Deletes stored messages by id. Ids containing "AL", "EM", "EVAC" or "ALERT" anywhere are
    ''' held back, and the user is asked whether to delete the rest.
    ''' </summary>
    Friend Sub hGui_AudioMsgDelete(ByVal target As Sys.SYSCTRL_TARGET, ByVal ids As String())

        'NO USA UIDs!!
        'definiciones
        Dim vPreGrabados As String() = New String() {}
        Dim vNoPBorrables As String() = New String() {}
        Dim idsOk As Boolean = True
        Dim strError As String = String.Empty

        'modo de trabajo (0ff/on line)
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            Call pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        Dim neo As NEO = Nothing

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
            neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
        End If
        If neo Is Nothing Then Exit Sub

        If neo IsNot Nothing Then
            'validar ids
            For index As Integer = 0 To ids.Length - 1
                ' Each check is a substring search, so any id that contains one of these strings
                ' is held back, not only an exact match.
                If ids(index).IndexOf("AL") >= 0 Or ids(index).IndexOf("EM") >= 0 Or ids(index).IndexOf("EVAC") >= 0 Or ids(index).IndexOf("ALERT") >= 0 Then
                    'add to not deleted list
                    ReDim Preserve vNoPBorrables(vNoPBorrables.Length)
                    vNoPBorrables(vNoPBorrables.Length - 1) = ids(index)
                Else
                    ReDim Preserve vPreGrabados(vPreGrabados.Length)
                    ' Every other id must be numeric: CInt turns "3" into "03", and a non-numeric
                    ' id raises an error here.
                    vPreGrabados(vPreGrabados.Length - 1) = CInt(ids(index)).ToString("00")
                End If
            Next

            'mostrar mensaje de aviso
            If vNoPBorrables.Length > 0 Then
                ' The warning lists the held-back ids with commas: for ids "3", "EM" and "AL", it
                ' names "EM, AL" and still offers to delete "03".
                strError = My.Resources.StringResources.ErrorBorrarMensajesVA & vbCrLf
                If vNoPBorrables.Length = 1 Then
                    strError = strError & vNoPBorrables(0)
                Else
                    For index As Integer = 0 To vNoPBorrables.Length - 1
                        strError = strError & vNoPBorrables(index)
                        If index < vNoPBorrables.Length - 1 Then strError = strError & ", "
                    Next
                End If

                ' When every id was held back, only the warning is shown and nothing is deleted.
                ' Otherwise, Yes deletes the numbered ids.
                If vPreGrabados.Length <= 0 Then
                    Call foShowOkDialog(strError, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    idsOk = False
                Else
                    strError = strError & vbCrLf & My.Resources.StringResources.ErrorBorrarMensajesVA2
                    If foShowYesNoDialog(strError, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                        idsOk = True
                    Else
                        idsOk = False
                    End If
                End If
            End If

            'ejecutar la accion
            If idsOk Then
                Call pShowErrorDialog(neo.DLLReference.foClearAudioRecordFile(vPreGrabados, True), "")

                'refrescar listado de pregrabados
                hGui_StartZoneRefresh(My.Resources.StringResources.ActualizandoListaPregrabados)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Marks one stored message through foSetAudioRecordFileAsEMG. An empty id brings a selection
    ''' warning instead.
    ''' </summary>
    Friend Sub hGui_AudioMsgSetAsEVAC(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String)

        'modo de trabajo (0ff/on line)
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            Call pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        If id <> String.Empty Then

            Dim neo As NEO = Nothing

            If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
                neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
            End If
            If neo Is Nothing Then Exit Sub

            If neo IsNot Nothing Then

                ' Only the two names are mapped. A numeric id is passed without the two-digit
                ' padding that the info and download handlers apply.
                If id = "ALERT" Then id = "AL"
                If id = "EVAC" Then id = "EM"
                Call pShowErrorDialog(neo.DLLReference.foSetAudioRecordFileAsEMG(id), "")

                'refrescar listado de pregrabados
                hGui_StartZoneRefresh(My.Resources.StringResources.ActualizandoListaPregrabados)

            End If
        Else
            Call foShowOkDialog(My.Resources.StringResources.ErrorMensajeVaNoSelec, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        End If

    End Sub

    ''' <summary>
    ''' The same flow as the EVAC handler, but it calls foSetAudioRecordFileAsALM.
    ''' </summary>
    Friend Sub hGui_AudioMsgSetAsALERT(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String)

        'modo de trabajo (0ff/on line)
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            Call pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        If id <> String.Empty Then

            Dim neo As NEO = Nothing

            If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
                neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
            End If
            If neo Is Nothing Then Exit Sub

            If neo IsNot Nothing Then

                If id = "ALERT" Then id = "AL"
                If id = "EVAC" Then id = "EM"
                Call pShowErrorDialog(neo.DLLReference.foSetAudioRecordFileAsALM(id), "")

                'refrescar listado de pregrabados
                hGui_StartZoneRefresh(My.Resources.StringResources.ActualizandoListaPregrabados)

            End If
        Else
            Call foShowOkDialog(My.Resources.StringResources.ErrorMensajeVaNoSelec, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        End If

    End Sub

#End Region

#Region "Classes"


    ''' <summary>
    ''' The payload boxed for thrSendFiles: the cloned file paths and the single controller they go
    ''' to.
    ''' </summary>
    Friend Structure AudioMsgListAndTarget
        Dim files As String()
        Dim target As Sys.SYSCTRL_TARGET
    End Structure

    ''' <summary>
    ''' The payload for thrRetryFiles: parallel arrays of uids and the controller of each, which
    ''' must have equal lengths.
    ''' </summary>
    Friend Structure AudioMsgUidListAndMultiTarget
        Dim uids As UInt32()
        Dim target As Sys.SYSCTRL_TARGET()
    End Structure


#End Region

End Module

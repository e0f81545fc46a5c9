' Manages audio message files on the main (NEO) and auxiliary (AUX) equipment from the GUI:
' uploading, retrying, clearing the transfer queue, downloading, renaming, deleting and marking
' files as EVAC or ALERT. Each handler first resolves a target to an equipment object through
' General.Sistema.getEquipmentNEO and stops when none is returned. Uploads and retries run on
' worker threads that take a boxed parameter structure, report through frmDialog.pSetProgress and
' hide frmDialog in their Finally blocks. The upload window is filled two ways: thrSendFiles adds
' red entries only for files that fail, and pUpdateUploadingFilesTransferStatus rebuilds entries
' from the equipment's transmit queue.
Imports System.IO
Imports NEOc.clsNEOcGUI
Imports MELDAREL.Utils
Imports NEOcDataModel.clsCfgProject.clsAnuncio
Imports NEOcDataModel.clsCfgProject.clsAlerta
Imports MELDAREL.Device.NEO240EN

Partial Module mdlAudioMessages

    ' MODULE STRUCTURE SECTION'
    ' ****************************************************************************************************************'
    Friend Structure AudioMsgListAndTarget
        ''' <summary>
        ''' Full paths of the files to send. hGui_AudioMsgUploadListAux fills this with a clone of
        ''' the caller's array.
        ''' </summary>
        Dim files() As String
        ''' <summary>
        ''' Single equipment for the batch; thrSendFiles resolves only NEO or AUX, and any other
        ''' value makes it exit without sending.
        ''' </summary>
        Dim target As Sys.SYSCTRL_TARGET
    End Structure
    ''' <summary>
    ''' Retry request where uids(i) belongs to target(i); thrRetryFiles rejects it unless both
    ''' arrays exist and have equal length.
    ''' </summary>
    Friend Structure AudioMsgUidListAndMultiTarget
        Dim uids() As UInt32
        Dim target() As Sys.SYSCTRL_TARGET
    End Structure

    ' EXPORTED SUBROUTINES AND FUNCTIONS'
    ' ****************************************************************************************************************'
    Public Sub pUpdateUploadingFilesTransferStatus(ByVal target As Sys.SYSCTRL_TARGET)
        ' Stays Nothing for any target other than AUX or NEO (for example Both), which sends the
        ' method down the empty-refresh path below.
        Dim neoEqpt As NEO = Nothing
        Dim statusText As String = String.Empty
        Dim statusColor As System.Drawing.Color = Drawing.Color.Black
        ' Numbering counter for entries that can be retried; it starts at 1 and advances only for
        ' waiting, aborted and unknown entries.
        Dim numItemRetry As UInt32 = 1
        Dim uidsFound As Collection
        Dim retryText As String = String.Empty

        Select Case target
            Case Sys.SYSCTRL_TARGET.AUX
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.AUX)
            Case Sys.SYSCTRL_TARGET.NEO
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
        End Select

        ' With no equipment, an empty collection is still passed so the form can drop every entry
        ' it holds for this target.
        If neoEqpt Is Nothing Then
            uidsFound = New Collection
            frmUploadAudioFiles.pDataRefreshed(target, uidsFound)
            Exit Sub
        End If

        With neoEqpt

            uidsFound = New Collection

            ' Each queue entry produces exactly one form entry. Example: a queue of [waiting,
            ' running 40%, aborted] gives retry labels "01", "" and "02", and the running one
            ' shows the sending text followed by " [40%]".
            For Each audioTxInfo In .DLLReference.AudioRecordsTxQueue
                Select Case audioTxInfo.status
                    Case AUDIO_RECORD_TX_STATUS.RECORD_TX_WAITING_FOR_TRANSFER
                        statusText = My.Resources.StringResources.EnEspera
                        statusColor = Drawing.Color.Black
                        ' Two-digit label, so the first retryable entry shows "01" and the tenth
                        ' shows "10".
                        retryText = numItemRetry.ToString("00")
                        numItemRetry += 1
                    Case AUDIO_RECORD_TX_STATUS.RECORD_TX_RUNNING
                        statusText = My.Resources.StringResources.Enviando & " [" & audioTxInfo.txProgress.ToString & "%]"
                        statusColor = Drawing.Color.Blue
                        retryText = String.Empty
                    Case AUDIO_RECORD_TX_STATUS.RECORD_TX_SUCCEDED
                        statusText = My.Resources.StringResources.Completado
                        statusColor = Drawing.Color.Green
                        retryText = String.Empty
                    Case AUDIO_RECORD_TX_STATUS.RECORD_TX_FAILED
                        statusText = My.Resources.StringResources.ErrorDesconocido
                        statusColor = Drawing.Color.Red
                        retryText = String.Empty
                    Case AUDIO_RECORD_TX_STATUS.RECORD_TX_ABORTED
                        statusText = My.Resources.StringResources.Abortado
                        statusColor = Drawing.Color.OrangeRed
                        retryText = numItemRetry.ToString("00")
                        numItemRetry += 1
                    Case AUDIO_RECORD_TX_STATUS.RECORD_UNKNOWN_STATUS
                        statusText = My.Resources.StringResources.ErrorDesconocido
                        statusColor = Drawing.Color.Red
                        retryText = numItemRetry.ToString("00")
                        numItemRetry += 1
                End Select
                ' Size is shown in KB rounded to two decimals, for example auxFileSize 1536 gives
                ' "1.5" and 2000 gives "1.95". The folder comes from GetFullPath of the original
                ' path's directory.
                frmUploadAudioFiles.pAddFileEntry(target, audioTxInfo.uid, retryText, IO.Path.GetFileName(audioTxInfo.oriFilePath), _
                                       Path.GetFullPath(Path.GetDirectoryName(audioTxInfo.oriFilePath)), (Math.Round(audioTxInfo.auxFileSize / 1024, 2).ToString & " " & My.Resources.StringResources.KB), audioTxInfo.name, statusText, statusColor)
                ' The uid string is both item and key, so a repeated uid in the queue would make
                ' Collection.Add throw for a duplicate key.
                uidsFound.Add(audioTxInfo.uid.ToString, audioTxInfo.uid.ToString) 'Mark found uids to later remove those not found
            Next

        End With

        'Remove from panel components that no longer exist
        frmUploadAudioFiles.pDataRefreshed(target, uidsFound)

        ' The collection is emptied only after pDataRefreshed has returned.
        uidsFound.Clear()
        uidsFound = Nothing

    End Sub
    Friend Sub hGui_AudioMsgOpenUploader()
        frmUploadAudioFiles.pShowWindow()
    End Sub
    ''' <summary>
    ''' A Nothing or empty list does nothing. With Both, NEO is handled completely (worker plus
    ''' blocking dialog) before AUX starts, and the results of the helper are ignored.
    ''' </summary>
    Friend Sub hGui_AudioMsgUploadList(ByVal files() As String, ByVal target As Sys.SYSCTRL_TARGET)
        If files Is Nothing Then Exit Sub
        If files.Length = 0 Then Exit Sub

        If target = Sys.SYSCTRL_TARGET.NEO Or target = Sys.SYSCTRL_TARGET.Both Then
            hGui_AudioMsgUploadListAux(files, Sys.SYSCTRL_TARGET.NEO)
        End If

        If target = Sys.SYSCTRL_TARGET.AUX Or target = Sys.SYSCTRL_TARGET.Both Then
            hGui_AudioMsgUploadListAux(files, Sys.SYSCTRL_TARGET.AUX)
        End If
    End Sub
    ''' <summary>
    ''' Returns False only when the system is offline or in emergency; a missing equipment sends
    ''' nothing and still returns True.
    ''' </summary>
    Private Function hGui_AudioMsgUploadListAux(ByVal files() As String, ByVal target As Sys.SYSCTRL_TARGET) As Boolean
        Dim neoEqpt As NEO = Nothing

        Select Case target
            Case Sys.SYSCTRL_TARGET.AUX
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.AUX)
            Case Sys.SYSCTRL_TARGET.NEO
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
        End Select

        If neoEqpt Is Nothing = False Then

            ' Uploads require online mode and no active emergency; each refusal shows its own
            ' warning.
            If (General.Sistema.WorkMode = Sys.WorkingMode.Online) Then
                If General.Sistema.SysStatus.SysEmg = False Then
                    Dim infoSendFiles As New Threading.Thread(AddressOf thrSendFiles)
                    Dim sendFilesParams As AudioMsgListAndTarget
                    ' The worker is given the GUI culture so the resource strings it writes to the
                    ' dialog and the upload window use the same language.
                    infoSendFiles.CurrentCulture = currentCulture
                    infoSendFiles.CurrentUICulture = currentCulture

                    ' Resetting the structure before filling it leaves no field undefined.
                    sendFilesParams = Nothing
                    ' The worker gets its own copy of the array, so the caller can change or reuse
                    ' its array while the upload runs.
                    sendFilesParams.files = files.Clone
                    sendFilesParams.target = target

                    ' The worker is started before the modal dialog opens, so the dialog is
                    ' already showing when the worker's progress and Hide calls come in.
                    infoSendFiles.Start(sendFilesParams)
                    If foShowCancelDialog(My.Resources.StringResources.Procesando, STR_APP_NAME, clsFrmDialog.Image.Wait) <> Windows.Forms.DialogResult.Cancel Then
                        Return True
                    End If
                    ' On Cancel the worker is aborted; thrSendFiles lets the ThreadAbortException
                    ' through its per-file catch, returns from its outer catch, and its Finally
                    ' still hides frmDialog.
                    infoSendFiles.Abort()
                Else
                    foShowOkDialog(My.Resources.StringResources.ErrorOperaciónNoPermitidaEnEMG, STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Return False
                End If
            Else
                foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning)
                Return False
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' Sends the files one at a time on a worker thread. Files that cannot be read or that the
    ''' equipment rejects are added to the upload window in red with an empty uid. Files that are
    ''' accepted add nothing here.
    ''' </summary>
    Private Sub thrSendFiles(ByVal files As Object)
        Dim uidx As Integer, filesLen As Integer
        Try
            ' Any boxed value other than AudioMsgListAndTarget ends the thread quietly, though the
            ' Finally still runs.
            If files.GetType = GetType(AudioMsgListAndTarget) = False Then Exit Sub

            Dim sendFilesParams As AudioMsgListAndTarget = CType(files, AudioMsgListAndTarget)
            If sendFilesParams.files Is Nothing Then Exit Sub
            If sendFilesParams.files.Length = 0 Then Exit Sub

            Dim msgName As String = String.Empty
            Dim msgSize As String = String.Empty
            Dim msgPath As String = String.Empty
            Dim msgDesc As String = String.Empty
            Dim foFunctionRet As Collection
            Dim strResultDesc As String
            Dim neoEqpt As NEO = Nothing

            Select Case sendFilesParams.target
                Case Sys.SYSCTRL_TARGET.AUX
                    neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.AUX)
                Case Sys.SYSCTRL_TARGET.NEO
                    neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
            End Select

            ' Any exit from here on still passes through the Finally, which sets progress to 100
            ' and hides frmDialog.
            If neoEqpt Is Nothing Then Exit Sub

            Dim proggressValue As Byte = 0
            uidx = 1
            filesLen = sendFilesParams.files.Length

            If neoEqpt Is Nothing = False Then
                For Each msgPath In sendFilesParams.files
                    msgName = Path.GetFileNameWithoutExtension(msgPath)
                    ' Names longer than 31 characters are cut to their first 31, for example a
                    ' 40-character file name keeps its first 31 characters.
                    If msgName.Length > 31 Then msgName = msgName.Substring(0, 31)
                    ' Descriptions are always sent empty, and the size text is cleared so the
                    ' catch can tell that FileLen failed for this file.
                    msgDesc = String.Empty
                    msgSize = String.Empty
                    Try
                    ' FileLen throws for a missing file; that file gets an error entry and the
                    ' batch goes on. CInt rounds half to even, so 2560 bytes (2.5) shows
                    ' as 2 KB.
                    msgSize = CInt(FileLen(msgPath) / 1024) & " " & My.Resources.StringResources.KB
                    ' Progress shows the share of files finished before this one. With 3 files it
                    ' gives 0, 33 and 67, and the Finally raises it to 100.
                    proggressValue = Math.Round(((100 * (uidx - 1)) / filesLen))
                    frmDialog.pSetProgress(proggressValue, My.Resources.StringResources.Procesando & " " & uidx.ToString & " " & My.Resources.StringResources.deX & " " & filesLen.ToString & " " & My.Resources.StringResources.Archivos.ToLower, Path.GetFileName(msgPath))
                    foFunctionRet = neoEqpt.DLLReference.foSendAudioFile(msgPath, msgName, msgDesc, audioFilesSampleRate)
                    Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException
                        ' An empty msgSize means FileLen threw, which is reported as a missing
                        ' file. Any later failure is reported as an unknown error. The counter
                        ' still advances so the progress numbering stays aligned with the list.
                        frmUploadAudioFiles.pAddFileEntry(sendFilesParams.target, String.Empty, String.Empty, Path.GetFileName(msgPath), Path.GetDirectoryName(msgPath), msgSize, msgName, My.Resources.StringResources.NoValido & ": " & If(msgSize = String.Empty, My.Resources.StringResources.ErrorFicheroNoExiste, My.Resources.StringResources.ErrorDesconocido), Drawing.Color.Red)
                        uidx += 1
                        Continue For
                    End Try
                    ' Evaluate return
                    If foFunctionRet("state") <> NEO_RESULT.OK Then
                        ' Each equipment result code maps to a localized reason. "Not sent" is
                        ' used for connection, emergency and capacity limits, and "not valid" for
                        ' problems with the file itself. Unlisted codes fall back to an unknown
                        ' error.
                        Select Case foFunctionRet("state")
                            Case NEO_RESULT.ERR_CONNECTION
                                strResultDesc = My.Resources.StringResources.NoEnviado & ": " & My.Resources.StringResources.SinConexion
                            Case NEO_RESULT.ERR_VOICE_REC_NAME_TOO_LONG
                                strResultDesc = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorNombreMuyLargo
                            Case NEO_RESULT.ERR_VOICE_REC_DESC_TOO_LONG
                                strResultDesc = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorDescripcionMuyLarga
                            Case NEO_RESULT.ERR_EMG_ACTIVE
                                strResultDesc = My.Resources.StringResources.NoEnviado & ": " & My.Resources.StringResources.EmergenciaActiva
                            Case NEO_RESULT.ERR_FUXS
                                strResultDesc = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorOperandosInvalidos
                            Case NEO_RESULT.ERR_OPEN
                                strResultDesc = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorFicheroNoExiste
                            Case NEO_RESULT.ERR_UNKNOWN
                                strResultDesc = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorDesconocido
                            Case NEO_RESULT.ERR_RIFF_FORMAT
                                strResultDesc = My.Resources.StringResources.NoValidoFormatoIncorrecto
                            Case NEO_RESULT.ERR_UNSUPPORTED_CODEC
                                strResultDesc = My.Resources.StringResources.NoValidoFormatoIncorrectoCodec
                            Case NEO_RESULT.ERR_INSUFFICIENT_RESOURCES
                                strResultDesc = My.Resources.StringResources.NoValidoMuyGrande
                            Case NEO_RESULT.ERR_VOICE_REC_MAX_TOTAL_FILES_SIZE
                                strResultDesc = My.Resources.StringResources.NoEnviado & ": " & My.Resources.StringResources.ErrorLimiteEspacioFicherosAudioCorto
                            Case NEO_RESULT.ERR_VOICE_REC_MAX_FILES
                                strResultDesc = My.Resources.StringResources.NoEnviado & ": " & My.Resources.StringResources.ErrorLimiteNumeroFicherosAudioCorto
                            Case Else
                                strResultDesc = My.Resources.StringResources.NoValido & ": " & My.Resources.StringResources.ErrorDesconocido
                        End Select
                        frmUploadAudioFiles.pAddFileEntry(sendFilesParams.target, String.Empty, String.Empty, Path.GetFileName(msgPath), Path.GetDirectoryName(msgPath), msgSize, msgName, strResultDesc, Drawing.Color.Red)
                    End If
                    ' Reached for both accepted and rejected files, so uidx is always one past the
                    ' number of files handled.
                    uidx += 1
                Next
            End If

        Catch ex As System.Threading.ThreadAbortException
            ' Both catches end the thread silently. The Finally below still closes the progress
            ' dialog, so the GUI is not left blocked.
            Return
        Catch ex As Exception
            Return
        Finally
            frmDialog.pSetProgress(100, My.Resources.StringResources.Procesando & " " & uidx.ToString & " " & My.Resources.StringResources.deX & " " & filesLen.ToString & " " & My.Resources.StringResources.Archivos.ToLower, String.Empty)
            frmDialog.Hide()
        End Try
    End Sub
    ''' <summary>
    ''' Asks each equipment to retransmit queued files by uid on a worker thread. Nothing is retried
    ''' unless the main equipment exists and the system is online. The return values of
    ''' foRetryAudioFileTx are not examined.
    ''' </summary>
    Private Sub thrRetryFiles(ByVal uids As Object)
        Try

            ' Cast arguments to desired structure
            If uids.GetType = GetType(AudioMsgUidListAndMultiTarget) = False Then Exit Sub
            Dim uidList As AudioMsgUidListAndMultiTarget = CType(uids, AudioMsgUidListAndMultiTarget)

            ' Assert parameters
            If uidList.uids Is Nothing Then Exit Sub
            If uidList.target Is Nothing Then Exit Sub
            If uidList.uids.Length <> uidList.target.Length Then Exit Sub

            ' Get main and auxiliary equipment
            Dim neoEqpt As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
            Dim auxEqpt As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.AUX)

            ' Check if main equipment is detected and system is online
            If (neoEqpt Is Nothing = False AndAlso General.Sistema.WorkMode = Sys.WorkingMode.Online) Then

                ' Prepare different lists for main and auxiliary equipment
                Dim neoUids As UInt32() = {}
                Dim auxUids As UInt32() = {}
                ' Entries are split by target; any target other than NEO or AUX (for example Both)
                ' is dropped. Each append grows the array by one element.
                For index = 0 To uidList.uids.Length - 1
                    Select Case uidList.target(index)
                        Case Sys.SYSCTRL_TARGET.NEO
                            Array.Resize(neoUids, neoUids.Length + 1)
                            neoUids(neoUids.Length - 1) = uidList.uids(index)

                        Case Sys.SYSCTRL_TARGET.AUX
                            Array.Resize(auxUids, auxUids.Length + 1)
                            auxUids(auxUids.Length - 1) = uidList.uids(index)

                    End Select
                Next

                ' Sort the new lists of UIDs so that the tasks are executed in ascending UID order
                Array.Sort(neoUids)
                Array.Sort(auxUids)

                ' Variables needed to make the retries
                Dim logBuffer As String = ""
                Dim fvTxPercent As Byte = 0
                Dim uidIdx As Integer

                ' Calculate total number files to retry in progress bar
                Dim uidsLen As Byte = 0
                uidIdx = 1
                uidsLen = neoUids.Length
                ' AUX uids count toward the total only when the auxiliary equipment exists;
                ' otherwise they are skipped entirely.
                If auxEqpt Is Nothing = False Then uidsLen += auxUids.Length

                ' Perform retry in NEO
                For index = 0 To neoUids.Length - 1
                    ' The NEO and AUX loops share uidIdx, so progress runs across both lists.
                    ' Example: NEO {7,3} and AUX {5} retry 3, 7, then 5 at 0, 33 and 67 percent.
                    fvTxPercent = Math.Round(((100 * (uidIdx - 1)) / uidsLen))
                    frmDialog.pSetProgress(fvTxPercent, My.Resources.StringResources.Reintentando & " " & uidIdx.ToString & " " & My.Resources.StringResources.deX & " " & uidsLen.ToString & " " & My.Resources.StringResources.Archivos.ToLower, "")
                    neoEqpt.DLLReference.foRetryAudioFileTx(neoUids(index))
                    uidIdx += 1
                Next

                ' Perform retry in AUX
                If auxEqpt Is Nothing = False Then
                    For index = 0 To auxUids.Length - 1
                        fvTxPercent = Math.Round(((100 * (uidIdx - 1)) / uidsLen))
                        frmDialog.pSetProgress(fvTxPercent, My.Resources.StringResources.Reintentando & " " & uidIdx.ToString & " " & My.Resources.StringResources.deX & " " & uidsLen.ToString & " " & My.Resources.StringResources.Archivos.ToLower, "")
                        auxEqpt.DLLReference.foRetryAudioFileTx(auxUids(index))
                        uidIdx += 1
                    Next
                End If

            End If
            Exit Sub

        Catch ex As Threading.ThreadAbortException
            Return
        Catch ex As Exception
            Return
        Finally
            ' Runs on every exit, including the early Exit Sub checks, so frmDialog is always
            ' hidden when the thread ends.
            frmDialog.Hide()
        End Try
    End Sub
    ''' <summary>
    ''' Forwards the same flags and uid/target lists unchanged once per selected equipment, NEO
    ''' first and then AUX when target is Both.
    ''' </summary>
    Friend Sub hGui_AudioMsgClearFromQueue(ByVal target As Sys.SYSCTRL_TARGET, ByVal cleanFailed As Boolean, ByVal cleanAborted As Boolean, ByVal cleanSucceded As Boolean, ByVal clrAll As Boolean, ByVal uids() As UInt32, ByVal targets() As Sys.SYSCTRL_TARGET)

        If target = Sys.SYSCTRL_TARGET.NEO Or target = Sys.SYSCTRL_TARGET.Both Then
            hGui_AudioMsgClearFromQueueAux(Sys.SYSCTRL_TARGET.NEO, cleanFailed, cleanAborted, cleanSucceded, clrAll, uids, targets)
        End If

        If target = Sys.SYSCTRL_TARGET.AUX Or target = Sys.SYSCTRL_TARGET.Both Then
            hGui_AudioMsgClearFromQueueAux(Sys.SYSCTRL_TARGET.AUX, cleanFailed, cleanAborted, cleanSucceded, clrAll, uids, targets)
        End If

    End Sub
    ''' <summary>
    ''' Downloads one stored audio file from the equipment to a local WAV file that the user
    ''' chooses. The transfer then runs in the background and is watched by tmrCheckFileTransfer and
    ''' the transfer handlers, while a cancel dialog blocks this method.
    ''' </summary>
    Friend Sub hGui_AudioMsgDownload(ByVal target As Sys.SYSCTRL_TARGET, ByVal path As String, ByVal id As String, ByVal localfilename As String)
        Dim dataString As String = String.Empty

        ' The dialog is configured before the offline check, but it is shown only after that check
        ' passes and the equipment is found.
        Dim saveFileDialog As New Windows.Forms.SaveFileDialog

        saveFileDialog.DefaultExt = EXTENSION_FILE_WAV
        saveFileDialog.AddExtension = False
        saveFileDialog.Filter = My.Resources.StringResources.Archivos & " " & EXTENSION_FILE_WAV.ToUpper & " | *." & EXTENSION_FILE_WAV
        saveFileDialog.FilterIndex = 1
        saveFileDialog.RestoreDirectory = True
        saveFileDialog.InitialDirectory = DEFAULT_AUDIO_MSG_FULLPATH
        saveFileDialog.OverwritePrompt = True

        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        Dim neoEqpt As NEO = Nothing

        Select Case target
            Case Sys.SYSCTRL_TARGET.AUX
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.AUX)
            Case Sys.SYSCTRL_TARGET.NEO
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
        End Select

        If neoEqpt Is Nothing Then Exit Sub

        ' The GUI names "EVAC" and "ALERT" become the equipment ids "EM" and "AL". Numeric ids are
        ' padded to two digits, so "7" becomes "07" and "12" stays "12". Any other text is passed
        ' through unchanged.
        If id = "EVAC" Then
            id = "EM"
        ElseIf id = "ALERT" Then
            id = "AL"
        ElseIf IsNumeric(id) Then
            id = String.Format("{0:00}", CInt(id))
        End If

        dataString = fsGetInternalAudioFileName(id)
        ' A Nothing or empty local name falls back to the internal file name derived from the
        ' normalized id.
        If localfilename Is Nothing Then localfilename = dataString
        If localfilename = String.Empty Then localfilename = dataString
        saveFileDialog.FileName = localfilename

        If (saveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            Dim foFunctionRet As Collection
            ' A non-OK result is shown as an error and no transfer state is touched. Only an OK
            ' result starts the monitored transfer below.
            foFunctionRet = neoEqpt.DLLReference.foGetAudioFile(id, path, saveFileDialog.FileName)
            If foFunctionRet("state") <> NEO_RESULT.OK Then
                pShowErrorDialog(foFunctionRet)
            Else
                ' Handlers, the module-wide transfer state and the timer are set up only after the
                ' request is accepted. Direction Down marks it as a download for the code that
                ' watches the transfer.
                pAddTransferHandlers(neoEqpt.DLLReference)
                transferStatus = TransferStatusType.Running
                transferResult = TransferResultType.None
                transferDirection = TransferDirectionType.Down

                tmrCheckFileTransfer.Start()

                ' When the dialog returns Cancel, transferStatus decides the branch. If it is
                ' still Running, the user stopped the transfer: the timer stops, the equipment's
                ' UDP transfers are aborted and the status goes back to Idle. Otherwise the
                ' recorded transferResult picks the message.
                If foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido & ":", My.Resources.StringResources.DescargandoArchivo, clsFrmDialog.Image.Wait) = Windows.Forms.DialogResult.Cancel Then
                    If transferStatus = TransferStatusType.Running Then
                        tmrCheckFileTransfer.Stop()
                        neoEqpt.DLLReference.foUdpFileAbortTransfers()
                        transferStatus = TransferStatusType.Idle
                    Else
                        Select Case transferResult
                            Case TransferResultType.Ok
                                foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information)
                            Case TransferResultType.Err
                                foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoFallida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                            Case TransferResultType.Deny
                                foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoDenegada, STR_APP_NAME, clsFrmDialog.Image.Warning)
                            Case TransferResultType.Abort
                                foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoAbortada, STR_APP_NAME, clsFrmDialog.Image.Warning)
                        End Select
                        ' The result is reset so the next transfer does not show a stale outcome.
                        transferResult = TransferResultType.None
                    End If
                End If
            End If
            ' The result collection is cleared on both the error and the success path, but only
            ' when the user confirmed a save location.
            foFunctionRet.Clear()
            foFunctionRet = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Renames or re-describes one stored message. The id is normalized like the download id. Name
    ''' and description pass through fsValidateStringForNEO before being sent.
    ''' </summary>
    Friend Sub hGui_AudioMsgSetInfo(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String, ByVal name As String, ByVal desc As String)
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        Dim neoEqpt As NEO = Nothing

        Select Case target
            Case Sys.SYSCTRL_TARGET.AUX
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.AUX)
            Case Sys.SYSCTRL_TARGET.NEO
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
        End Select

        If neoEqpt Is Nothing Then Exit Sub

        If id = "EVAC" Then
            id = "EM"
        ElseIf id = "ALERT" Then
            id = "AL"
        ElseIf IsNumeric(id) Then
            id = String.Format("{0:00}", CInt(id))
        End If

        name = fsValidateStringForNEO(name)
        desc = fsValidateStringForNEO(desc)

        ' The equipment result always goes to pShowErrorDialog, and the zone list refresh starts
        ' whatever that result was.
        pShowErrorDialog(neoEqpt.DLLReference.foSetAudioRecordInfo(id, name, desc))
        hGui_StartZoneRefresh(My.Resources.StringResources.ActualizandoListaPregrabados)

    End Sub
    ''' <summary>
    ''' Deletes stored messages by id; ids naming the EVAC or ALERT messages are refused and
    ''' reported instead of being deleted.
    ''' </summary>
    Friend Sub hGui_AudioMsgDelete(ByVal target As Sys.SYSCTRL_TARGET, ByVal ids() As String)
        Dim msgRecIds() As String = {}
        Dim msgRecIdsInvalid() As String = {}
        Dim deleteFilesOk As Boolean = True
        Dim auxStr As String = String.Empty

        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        Dim neoEqpt As NEO = Nothing

        Select Case target
            Case Sys.SYSCTRL_TARGET.AUX
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.AUX)
            Case Sys.SYSCTRL_TARGET.NEO
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
        End Select

        If neoEqpt Is Nothing Then Exit Sub

        ' Matching is by substring, so any id containing "AL", "EM", "EVAC" or "ALERT" anywhere is
        ' refused. Every other id must be numeric text and is padded, so "3" becomes "03".
        For h = 0 To ids.Length - 1
            If ids(h).IndexOf("AL") >= 0 Or ids(h).IndexOf("EM") >= 0 Or ids(h).IndexOf("EVAC") >= 0 Or ids(h).IndexOf("ALERT") >= 0 Then
                ' ReDim Preserve to the old length adds exactly one slot, because VB arrays are
                ' declared by upper bound.
                ReDim Preserve msgRecIdsInvalid(msgRecIdsInvalid.Length)
                msgRecIdsInvalid(msgRecIdsInvalid.Length - 1) = CStr(ids(h))
            Else
                ReDim Preserve msgRecIds(msgRecIds.Length)
                msgRecIds(msgRecIds.Length - 1) = CInt(ids(h)).ToString("00")
            End If
        Next

        ' Refused ids are listed comma-separated. If nothing deletable is left, only a warning is
        ' shown. Otherwise the user may delete the numeric ids alone, and answering No cancels the
        ' whole request.
        If msgRecIdsInvalid.Length > 0 Then
            auxStr = My.Resources.StringResources.ErrorBorrarMensajesVA & vbNewLine
            If msgRecIdsInvalid.Length = 1 Then
                auxStr += msgRecIdsInvalid(0)
            Else
                For h = 0 To msgRecIdsInvalid.Length - 1
                    auxStr += msgRecIdsInvalid(h)
                    If h < msgRecIdsInvalid.Length - 1 Then auxStr += ", "
                Next
            End If

            If msgRecIds.Length <= 0 Then
                foShowOkDialog(auxStr, STR_APP_NAME, clsFrmDialog.Image.Warning)
                deleteFilesOk = False
            Else
                auxStr += vbNewLine & My.Resources.StringResources.ErrorBorrarMensajesVA2
                If foShowYesNoDialog(auxStr, STR_APP_NAME, clsFrmDialog.Image.Warning) = Windows.Forms.DialogResult.Yes Then
                    deleteFilesOk = True
                Else
                    deleteFilesOk = False
                End If
            End If
        End If

        ' deleteFilesOk starts True, so a list with no refused ids deletes without asking. An
        ' empty ids array still calls foClearAudioRecordFile with an empty list.
        If deleteFilesOk = True Then
            pShowErrorDialog(neoEqpt.DLLReference.foClearAudioRecordFile(msgRecIds, True))
            hGui_StartZoneRefresh(My.Resources.StringResources.ActualizandoListaPregrabados)
        End If

    End Sub
    ''' <summary>
    ''' Marks one stored message as EVAC on the chosen equipment. An empty id shows a "no message
    ''' selected" warning.
    ''' </summary>
    Friend Sub hGui_AudioMsgSetAsEVAC(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String)
        Dim neoEqpt As NEO = Nothing
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        If id = String.Empty Then
            foShowOkDialog(My.Resources.StringResources.ErrorMensajeVaNoSelec, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If

        Select Case target
            Case Sys.SYSCTRL_TARGET.AUX
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.AUX)
            Case Sys.SYSCTRL_TARGET.NEO
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
        End Select

        If neoEqpt Is Nothing Then Exit Sub

        ' Only the names "ALERT" and "EVAC" are mapped here. Numeric ids are sent as given,
        ' without the two-digit padding that the download and rename paths apply.
        If id = "ALERT" Then id = "AL"
        If id = "EVAC" Then id = "EM"
        pShowErrorDialog(neoEqpt.DLLReference.foSetAudioRecordFileAsEMG(id))
        hGui_StartZoneRefresh(My.Resources.StringResources.ActualizandoListaPregrabados)

    End Sub
    ''' <summary>
    ''' Same flow as hGui_AudioMsgSetAsEVAC, but the selected message is marked as ALERT through
    ''' foSetAudioRecordFileAsALM.
    ''' </summary>
    Friend Sub hGui_AudioMsgSetAsALERT(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String)
        Dim neoEqpt As NEO = Nothing

        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            pShowErrorActionNotValidInOfflineMode()
            Exit Sub
        End If

        If id = String.Empty Then
            foShowOkDialog(My.Resources.StringResources.ErrorMensajeVaNoSelec, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If


        Select Case target
            Case Sys.SYSCTRL_TARGET.AUX
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.AUX)
            Case Sys.SYSCTRL_TARGET.NEO
                neoEqpt = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
        End Select

        If neoEqpt Is Nothing Then Exit Sub

        If id = "ALERT" Then id = "AL"
        If id = "EVAC" Then id = "EM"
        ' The result is shown through pShowErrorDialog, and the zone list refresh starts afterward
        ' whatever the outcome.
        pShowErrorDialog(neoEqpt.DLLReference.foSetAudioRecordFileAsALM(id))
        hGui_StartZoneRefresh(My.Resources.StringResources.ActualizandoListaPregrabados)

    End Sub

End Module

' Stand-in for the device library (see NEO240EN.vb): files on the unit's SD card (the unit stand-in's
' folder) — transfers with progress and events, audio messages, presets, logs and firmware.
' Log files (logDIS.bkp, logFLT.bkp, logEMG.bkp, logERR.bin): records of date (Int64, Date.ToBinary),
' active (Boolean), code (UInt16), index (UInt16), text (BinaryWriter string). user.log is text.
' Firmware file: a first text line "NEOFW <model> <version>" (model as in the firmware version text,
' e.g. 8060, 4500L) or "NEOFRONT <version>" for the front panel, then the image bytes.
Imports System.IO
Imports System.Threading

Namespace MELDAREL.Device
    Partial Public Class NEO240EN

        ''' <summary>
        ''' Imitates the unit's file functions over a folder that stands for its SD card. Uploads,
        ''' downloads and firmware sends go through fcStartTransfer, which refuses a new transfer
        ''' while one is marked running. It then runs the work on a background thread that updates
        ''' FileTransferStatus and raises a transfer event when the work ends. Audio messages use a
        ''' separate queue served by pAudioLoop on its own thread, which turns pending WAV files
        ''' into new audio records of NeoConfig. Preset and audio-record changes go through fcSet,
        ''' and the shared _abort flag stops any transfer whose work checks it.
        ''' </summary>
        Public Event udp_file_transfer_ok()
        Public Event udp_file_transfer_error()
        Public Event udp_file_transfer_aborted()
        Public Event udp_file_transfer_denied(reason As UDP_TRANSFER_DENIED_REASONS)
        Public Event evAllAudioFileTxDone()
        Public Event firmware_update_result(ok As Boolean)
        Public Event unplug_to_finish_fw_update()

        Private _abort As Boolean
        Private ReadOnly _txLock As New Object

#Region "File transfers"
        ''' <summary>Runs one transfer in the background, keeping FileTransferStatus; work returns its status.</summary>
        Private Function fcStartTransfer(sending As Boolean, work As Func(Of Action(Of Integer), Byte), Optional onOk As Action = Nothing) As Collection
            If Not Connected Then Return Result(NEO_RESULT.CONN_ERR)
            SyncLock _txLock
                If FileTransferStatus.sending OrElse FileTransferStatus.recieving Then
                    Raise(Sub() RaiseEvent udp_file_transfer_denied(UDP_TRANSFER_DENIED_REASONS.BUSY))
                    Return Result(NEO_RESULT.FAILED)
                End If
                FileTransferStatus.sending = sending
                FileTransferStatus.recieving = Not sending
                FileTransferStatus.progress = 0
                FileTransferStatus.elapsedTime = TimeSpan.Zero
            End SyncLock
            _abort = False
            Dim t As New Thread(Sub()
                                    Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
                                    Dim st As Byte = ST_ERROR
                                    Try
                                        st = work(Sub(p)
                                                      FileTransferStatus.progress = p
                                                      FileTransferStatus.elapsedTime = sw.Elapsed
                                                  End Sub)
                                        If st = ST_OK AndAlso onOk IsNot Nothing Then onOk()
                                    Catch ex As Exception
                                        st = ST_ERROR
                                    End Try
                                    FileTransferStatus.elapsedTime = sw.Elapsed
                                    FileTransferStatus.sending = False
                                    FileTransferStatus.recieving = False
                                    If _abort Then
                                        Raise(Sub() RaiseEvent udp_file_transfer_aborted())
                                    ElseIf st = ST_OK Then
                                        Raise(Sub() RaiseEvent udp_file_transfer_ok())
                                    ElseIf st = ST_INVALID OrElse st = ST_MISMATCH Then
                                        Raise(Sub() RaiseEvent udp_file_transfer_denied(UDP_TRANSFER_DENIED_REASONS.NOT_ALLOWED))
                                    Else
                                        Raise(Sub() RaiseEvent udp_file_transfer_error())
                                    End If
                                End Sub) With {.IsBackground = True}
            t.Start()
            Return Result(NEO_RESULT.OK)
        End Function

        Private Function fcDownload(remote As String, localFile As String) As Collection
            Dim st As Byte = fbFileOp(OP_EXISTS, remote)
            If st = ST_NOFILE Then
                Raise(Sub() RaiseEvent udp_file_transfer_error())
                Return Result(NEO_RESULT.API_RESULT_NO_FILE)
            End If
            If st <> ST_OK Then Return Result(NEO_RESULT.CONN_ERR)
            Return fcStartTransfer(False, Function(progress)
                                              Dim s As Byte
                                              Dim data As Byte() = pReadRemote(remote, progress, s, Function() _abort)
                                              If data IsNot Nothing Then File.WriteAllBytes(localFile, data)
                                              Return s
                                          End Function)
        End Function

        ''' <summary>Sends a PC file to the unit's SD card (same name); a preset file (*.pre, as exported) becomes a new preset.</summary>
        Public Function foUdpFileWriteToETXSD(localFile As String) As Collection
            If Not File.Exists(localFile) Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_FILE_PATH)
            Dim data As Byte() = File.ReadAllBytes(localFile)
            Dim name As String = Path.GetFileName(localFile), onOk As Action = Nothing
            If Path.GetExtension(name).ToLowerInvariant() = ".pre" Then
                If Not fbIsConfig(data) Then Return Result(NEO_RESULT.ERR_NEO240EN_COMM_NOT_ALLOWED_FORMAT)
                Dim pid As SByte = 1
                Do While NeoConfig.presets.Any(Function(p) p.id = pid) : pid = CSByte(pid + 1) : Loop
                Dim pname As String = Path.GetFileNameWithoutExtension(name)
                If pname.Length > 31 Then pname = pname.Substring(0, 31)
                name = fsPresetFile(pid)
                onOk = Sub() fcSet(Sub() NeoConfig.presets = NeoConfig.presets.Concat({New sT_PRESET With {.id = pid, .name = pname, .desc = String.Empty, .dt = Now}}).ToArray(), "preset import " & pid)
            End If
            Return fcStartTransfer(True, Function(progress) pWriteRemote(name, data, progress, Function() _abort), onOk)
        End Function

        Private Shared Function fbIsConfig(data As Byte()) As Boolean
            Try
                fDeserialize(data)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Copies a file of the unit's SD card to localPath\localFile.</summary>
        Public Function foUdpFileReadFromETXSD(remoteFile As String, localPath As String, localFile As String) As Collection
            Return fcDownload(remoteFile, Path.Combine(If(localPath, ""), localFile))
        End Function

        Public Function foUdpFileDeleteFromETXSD(remoteFile As String) As Collection
            Return Result(fiFileState(fbFileOp(OP_DELETE, remoteFile)))
        End Function

        Public Function foCheckFileExistsOnEtx(remoteFile As String) As Collection
            Return Result(fiFileState(fbFileOp(OP_EXISTS, remoteFile)))
        End Function

        Private Shared Function fiFileState(st As Byte) As NEO_RESULT
            Select Case st
                Case ST_OK : Return NEO_RESULT.OK
                Case ST_NOFILE : Return NEO_RESULT.API_RESULT_NO_FILE
                Case ST_NOREPLY : Return NEO_RESULT.CONN_ERR
                Case Else : Return NEO_RESULT.FAILED
            End Select
        End Function

        Public Function foUdpFileAbortTransfers() As Collection
            _abort = True
            Return Result(NEO_RESULT.OK)
        End Function
#End Region

#Region "Logs"
        ''' <summary>Records of a log file downloaded from the unit, in file order.</summary>
        Public Function foLogDecode(file As String) As Collection
            Dim c As New Collection
            Using r As New BinaryReader(New FileStream(file, FileMode.Open, FileAccess.Read))
                Do While r.BaseStream.Position < r.BaseStream.Length
                    Dim e As New stNEO_LOG_ENTRY With {.fecha = Date.FromBinary(r.ReadInt64()), .active = r.ReadBoolean(), .code = r.ReadUInt16(), .index = r.ReadUInt16(), .text = r.ReadString()}
                    c.Add(e)
                Loop
            End Using
            Return c
        End Function
#End Region

#Region "Presets"
        Private Shared Function fsPresetFile(id As Integer) As String
            Return "preset" & id.ToString("00") & ".cfg"
        End Function

        ''' <summary>Saves the unit's current configuration as a preset (new when id is 0).</summary>
        Public Function foSetSavePreset(name As String, desc As String, Optional id As SByte = 0) As Collection
            If name Is Nothing OrElse name.Length > 31 Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_NAME_TOO_LONG)
            If id < 0 OrElse (id > 0 AndAlso Not NeoConfig.presets.Any(Function(p) p.id = id)) Then Return fcBad()
            If Not _online OrElse Not Connected Then Return Result(NEO_RESULT.CONN_ERR)
            If id = 0 Then
                id = 1
                Do While NeoConfig.presets.Any(Function(p) p.id = id) : id = CSByte(id + 1) : Loop
            End If
            Dim pid As SByte = id
            If pWriteRemote(fsPresetFile(pid), fbSerialize(NeoConfig), Nothing) <> ST_OK Then Return Result(NEO_RESULT.CONN_ERR)
            Return fcSet(Sub() NeoConfig.presets = NeoConfig.presets.Where(Function(p) p.id <> pid).Concat({New sT_PRESET With {.id = pid, .name = name, .desc = desc, .dt = Now}}).OrderBy(Function(p) p.id).ToArray(), "preset save " & pid)
        End Function

        ''' <summary>Loads a preset (0: factory values) as the unit's configuration.</summary>
        Public Function foSetLoadPreset(id As SByte) As Collection
            If Not _online OrElse Not Connected Then Return Result(NEO_RESULT.CONN_ERR)
            Dim cfg As sNEO240EN_NEO_CONFIG
            If id = 0 Then
                cfg = fDefaultConfig(NeoConfig.deviceInfo.modelCode)
            Else
                If Not NeoConfig.presets.Any(Function(p) p.id = id) Then Return fcBad()
                Dim data As Byte() = pReadRemote(fsPresetFile(id), Nothing)
                If data Is Nothing Then Return Result(NEO_RESULT.API_RESULT_NO_FILE)
                cfg = fDeserialize(data)
            End If
            Return fcSet(Sub()
                             cfg.deviceInfo = NeoConfig.deviceInfo
                             cfg.ethConfig = NeoConfig.ethConfig
                             cfg.presets = NeoConfig.presets
                             cfg.audioRecords = NeoConfig.audioRecords
                             NeoConfig = cfg
                         End Sub, "preset load " & id)
        End Function

        Public Function foSetPresetRemove(id As SByte) As Collection
            If Not NeoConfig.presets.Any(Function(p) p.id = id) Then Return fcBad()
            If Not _online OrElse Not Connected Then Return Result(NEO_RESULT.CONN_ERR)
            fbFileOp(OP_DELETE, fsPresetFile(id))
            Return fcSet(Sub() NeoConfig.presets = NeoConfig.presets.Where(Function(p) p.id <> id).ToArray(), "preset remove " & id)
        End Function

        Public Function foUdpFileReadPresetFromETXSD(id As SByte, localFile As String) As Collection
            Return fcDownload(fsPresetFile(id), localFile)
        End Function
#End Region

#Region "Audio messages"
        Private ReadOnly _audioQueue As New List(Of sAUDIO_RECORD_TX_INFO)
        Private _audioThread As Thread
        Private _audioUid As UInteger
        Private _audioWatch As New Diagnostics.Stopwatch
        Private _audioBytesSent As Long

        Public Const MAX_AUDIO_RECORDS As Integer = 99
        Public Const MAX_AUDIO_FILE_SIZE As Long = 16 * 1024 * 1024

        Public Shared Function fsGetInternalAudioFileName(id As String) As String
            Return "MSG" & id & ".wav"
        End Function

        Public Sub AudioRecordsActivateSubscription(period As Integer)
        End Sub
        Public Sub AudioRecordsCancelSubscription()
        End Sub

        Public ReadOnly Property AudioRecordsTxQueue As sAUDIO_RECORD_TX_INFO()
            Get
                SyncLock _audioQueue
                    Return _audioQueue.ToArray()
                End SyncLock
            End Get
        End Property

        Private Function fbActive(s As AUDIO_RECORD_TX_STATUS) As Boolean
            Return s = AUDIO_RECORD_TX_STATUS.PENDING OrElse s = AUDIO_RECORD_TX_STATUS.TRANSMITTING
        End Function

        Public ReadOnly Property AudioRecordsTxActiveCount As Integer
            Get
                Return AudioRecordsTxQueue.Count(Function(q) fbActive(q.status))
            End Get
        End Property
        Public ReadOnly Property AudioRecordsTxElapsedTime As TimeSpan
            Get
                Return _audioWatch.Elapsed
            End Get
        End Property
        ''' <summary>Bytes per second sent since the queue started.</summary>
        Public ReadOnly Property AudioRecordsTxSpeedAverage As Double
            Get
                Return If(_audioWatch.Elapsed.TotalSeconds > 0, _audioBytesSent / _audioWatch.Elapsed.TotalSeconds, 0)
            End Get
        End Property
        Public ReadOnly Property AudioRecordsTxGlobalProgress As Integer
            Get
                Dim q As sAUDIO_RECORD_TX_INFO() = AudioRecordsTxQueue
                Dim total As Long = q.Sum(Function(x) x.auxFileSize)
                Return If(total = 0, 0, CInt(q.Sum(Function(x) x.auxFileSize * x.txProgress) \ total))
            End Get
        End Property
        Public ReadOnly Property AudioRecordsTxRemainingTime As TimeSpan
            Get
                Dim left As Long = AudioRecordsTxQueue.Where(Function(q) fbActive(q.status)).Sum(Function(q) q.auxFileSize * (100 - q.txProgress) \ 100)
                Dim v As Double = AudioRecordsTxSpeedAverage
                Return If(v > 0, TimeSpan.FromSeconds(left / v), TimeSpan.Zero)
            End Get
        End Property

        Private Sub pSetTx(uid As UInteger, change As Func(Of sAUDIO_RECORD_TX_INFO, sAUDIO_RECORD_TX_INFO))
            SyncLock _audioQueue
                Dim i As Integer = _audioQueue.FindIndex(Function(q) q.uid = uid)
                If i >= 0 Then _audioQueue(i) = change(_audioQueue(i))
            End SyncLock
        End Sub

        ''' <summary>RIFF/WAVE file: sample rate and seconds of audio; False when it is not one.</summary>
        Private Shared Function fbWaveInfo(data As Byte(), ByRef rate As UInteger, ByRef seconds As Integer) As Boolean
            If data.Length < 44 OrElse Text.Encoding.ASCII.GetString(data, 0, 4) <> "RIFF" OrElse Text.Encoding.ASCII.GetString(data, 8, 4) <> "WAVE" Then Return False
            rate = BitConverter.ToUInt32(data, 24)
            Dim byteRate As UInteger = BitConverter.ToUInt32(data, 28)
            seconds = If(byteRate = 0, 0, CInt((data.Length - 44) \ byteRate))
            Return True
        End Function

        ''' <summary>Queues a WAV file to be sent as a new audio message of the unit.</summary>
        Public Function foSendAudioFile(file As String, name As String, desc As String, sampleRate As AUDIO_SAMPLE_RATES) As Collection
            If Not IO.File.Exists(file) Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_FILE_PATH)
            If name Is Nothing OrElse name.Length > 31 Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_NAME_TOO_LONG)
            If desc IsNot Nothing AndAlso desc.Length > 63 Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_DESCRIPTION_TOO_LONG)
            Dim data As Byte() = IO.File.ReadAllBytes(file)
            Dim rate As UInteger, secs As Integer
            If Not fbWaveInfo(data, rate, secs) Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_AUDIO_INCOMPATIBLE_CODEC)
            If rate <> sampleRate Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_AUDIO_INCOMPATIBLE_CODEC)
            If data.Length > MAX_AUDIO_FILE_SIZE Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_TOO_LARGE)
            If NeoConfig.audioRecords.Length + AudioRecordsTxActiveCount >= MAX_AUDIO_RECORDS Then Return Result(NEO_RESULT.ERR_NEO240EN_MAX_NUMBER_AUDIO_FILES_REACHED)
            If Not Connected Then Return Result(NEO_RESULT.ERR_NEO240EN_COMM_NO_COMMUNICATION)
            SyncLock _audioQueue
                _audioUid += 1UI
                _audioQueue.Add(New sAUDIO_RECORD_TX_INFO With {.uid = _audioUid, .name = name, .oriFilePath = file, .status = AUDIO_RECORD_TX_STATUS.PENDING, .auxFileSize = data.Length})
                If _audioThread Is Nothing OrElse Not _audioThread.IsAlive Then
                    _audioWatch.Restart()
                    _audioBytesSent = 0
                    _audioThread = New Thread(AddressOf pAudioLoop) With {.IsBackground = True}
                    _audioThread.Start(desc)
                End If
            End SyncLock
            Return Result(NEO_RESULT.OK)
        End Function

        ''' <summary>Sends the queued messages one by one; each becomes an audio record of the unit.</summary>
        Private Sub pAudioLoop(desc As Object)
            Do
                Dim q As sAUDIO_RECORD_TX_INFO
                SyncLock _audioQueue
                    Dim i As Integer = _audioQueue.FindIndex(Function(x) x.status = AUDIO_RECORD_TX_STATUS.PENDING)
                    If i < 0 Then _audioWatch.Stop() : Exit Do
                    q = _audioQueue(i)
                End SyncLock
                Dim uid As UInteger = q.uid
                pSetTx(uid, Function(x) New sAUDIO_RECORD_TX_INFO With {.uid = x.uid, .name = x.name, .oriFilePath = x.oriFilePath, .auxFileSize = x.auxFileSize, .status = AUDIO_RECORD_TX_STATUS.TRANSMITTING})
                Dim st As AUDIO_RECORD_TX_STATUS = AUDIO_RECORD_TX_STATUS.COMPLETED_ERR_UNKNOWN
                Try
                    Dim data As Byte() = File.ReadAllBytes(q.oriFilePath)
                    Dim rate As UInteger, secs As Integer
                    If Not fbWaveInfo(data, rate, secs) Then
                        st = AUDIO_RECORD_TX_STATUS.COMPLETED_ERR_FORMAT
                    Else
                        Dim n As Integer = 1
                        Do While NeoConfig.audioRecords.Any(Function(r) r.id = n.ToString("00")) : n += 1 : Loop
                        Dim id As String = n.ToString("00")
                        Dim w As Byte = pWriteRemote(fsGetInternalAudioFileName(id), data, Sub(p)
                                                                                              pSetTx(uid, Function(x)
                                                                                                              x.txProgress = p
                                                                                                              Return x
                                                                                                          End Function)
                                                                                          End Sub,
                                                     Function() AudioRecordsTxQueue.First(Function(x) x.uid = uid).status = AUDIO_RECORD_TX_STATUS.ABORTED)
                        If w = ST_OK Then
                            _audioBytesSent += data.Length
                            Dim rec As New sT_AUDIO_RECORD With {.id = id, .name = q.name, .desc = CStr(desc), .size = CUInt(data.Length), .min = CByte(Math.Min(secs \ 60, 255)), .sec = CByte(secs Mod 60), .sampleRate = rate}
                            fcSet(Sub() NeoConfig.audioRecords = NeoConfig.audioRecords.Concat({rec}).ToArray(), "audio message " & id & " " & q.name)
                            st = AUDIO_RECORD_TX_STATUS.COMPLETED_OK
                        End If
                    End If
                Catch ex As Exception
                    st = AUDIO_RECORD_TX_STATUS.COMPLETED_ERR_UNKNOWN
                End Try
                pSetTx(uid, Function(x)
                                If x.status <> AUDIO_RECORD_TX_STATUS.ABORTED Then x.status = st
                                Return x
                            End Function)
            Loop
            Raise(Sub() RaiseEvent evAllAudioFileTxDone())
        End Sub

        Public Function foAbortAudioFileTx(uids As UInt32()) As Collection
            _abort = True
            For Each u As UInteger In If(uids, New UInteger() {})
                pSetTx(u, Function(x)
                              If fbActive(x.status) Then x.status = AUDIO_RECORD_TX_STATUS.ABORTED
                              Return x
                          End Function)
            Next
            Return Result(NEO_RESULT.OK)
        End Function

        ''' <summary>Aborts every queued message and any file transfer running.</summary>
        Public Function foAbortAllAudioFileTx() As Collection
            Return foAbortAudioFileTx(AudioRecordsTxQueue.Select(Function(q) q.uid).ToArray())
        End Function

        Public Function foRetryAudioFileTx(uid As UInteger) As Collection
            pSetTx(uid, Function(x)
                            If Not fbActive(x.status) Then x.status = AUDIO_RECORD_TX_STATUS.PENDING : x.txProgress = 0
                            Return x
                        End Function)
            SyncLock _audioQueue
                If _audioThread Is Nothing OrElse Not _audioThread.IsAlive Then
                    _audioWatch.Restart()
                    _audioThread = New Thread(AddressOf pAudioLoop) With {.IsBackground = True}
                    _audioThread.Start(String.Empty)
                End If
            End SyncLock
            Return Result(NEO_RESULT.OK)
        End Function

        ''' <summary>Removes finished entries from the queue: those in the flagged statuses, or with no flag any finished
        ''' one, of the given uids (no uid, Nothing or empty, is all uids; with no flag it is none).</summary>
        Public Function foCleanAudioTxQueue(failed As Boolean, aborted As Boolean, succeeded As Boolean, uids As UInt32()) As Collection
            Dim allUids As Boolean = uids Is Nothing OrElse uids.Length = 0, noFlag As Boolean = Not (failed OrElse aborted OrElse succeeded)
            SyncLock _audioQueue
                _audioQueue.RemoveAll(Function(q) (allUids OrElse uids.Contains(q.uid)) AndAlso
                    ((failed AndAlso (q.status = AUDIO_RECORD_TX_STATUS.COMPLETED_ERR_FORMAT OrElse q.status = AUDIO_RECORD_TX_STATUS.COMPLETED_ERR_UNKNOWN)) OrElse
                     (aborted AndAlso q.status = AUDIO_RECORD_TX_STATUS.ABORTED) OrElse (succeeded AndAlso q.status = AUDIO_RECORD_TX_STATUS.COMPLETED_OK) OrElse
                     (noFlag AndAlso Not allUids AndAlso Not fbActive(q.status))))
            End SyncLock
            Return Result(NEO_RESULT.OK)
        End Function

        ''' <summary>A record by id; numeric ids match in any padding ("1", "01", "0001").</summary>
        Private Function fiRecord(id As String) As Integer
            Return fiFind(NeoConfig.audioRecords, Function(r) r.id = id OrElse (IsNumeric(r.id) AndAlso IsNumeric(id) AndAlso CInt(r.id) = CInt(id)))
        End Function

        Public Function foClearAudioRecordFile(ids As String(), save As Boolean) As Collection
            If ids Is Nothing OrElse ids.Any(Function(i) fiRecord(i) < 0) Then Return fcBad()
            If Not Connected Then Return Result(NEO_RESULT.ERR_NEO240EN_COMM_NO_COMMUNICATION)
            For Each i As String In ids
                fbFileOp(OP_DELETE, fsGetInternalAudioFileName(i))
            Next
            Return fcSet(Sub() NeoConfig.audioRecords = NeoConfig.audioRecords.Where(Function(r) Not ids.Contains(r.id)).ToArray(), "audio message clear " & String.Join(",", ids))
        End Function

        Public Function foGetAudioFile(id As String, path As String, localFile As String) As Collection
            If fiRecord(id) < 0 Then Return fcBad()
            Return fcDownload(fsGetInternalAudioFileName(id), localFile)
        End Function

        Public Function foSetAudioRecordInfo(id As String, name As String, desc As String) As Collection
            Dim i As Integer = fiRecord(id)
            If i < 0 Then Return fcBad()
            If name Is Nothing OrElse name.Length > 31 Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_NAME_TOO_LONG)
            If desc IsNot Nothing AndAlso desc.Length > 63 Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_DESCRIPTION_TOO_LONG)
            Return fcSet(Sub()
                             NeoConfig.audioRecords(i).name = name
                             NeoConfig.audioRecords(i).desc = desc
                         End Sub, "audio message info " & id)
        End Function

        ''' <summary>The record becomes the message played on alert (ALM) or evacuation (EMG).</summary>
        Private Function fcMarkRecord(id As String, evac As Boolean) As Collection
            Dim i As Integer = fiRecord(id)
            If i < 0 Then Return fcBad()
            Return fcSet(Sub()
                             For k As Integer = 0 To NeoConfig.audioRecords.Length - 1
                                 If evac Then NeoConfig.audioRecords(k).isEvacFile = (k = i) Else NeoConfig.audioRecords(k).isAlertFile = (k = i)
                             Next
                         End Sub, If(evac, "audio message EMG ", "audio message ALM ") & id)
        End Function
        Public Function foSetAudioRecordFileAsEMG(id As String) As Collection
            Return fcMarkRecord(id, True)
        End Function
        Public Function foSetAudioRecordFileAsALM(id As String) As Collection
            Return fcMarkRecord(id, False)
        End Function
#End Region

#Region "Firmware"
        Private Const FW_FILE As String = "firmware.bin"

        ''' <summary>The header words of a firmware file ("NEOFW" model version / "NEOFRONT" version); Nothing if none.</summary>
        Private Shared Function fsFirmwareHeader(file As String) As String()
            Try
                Using r As New StreamReader(file, Text.Encoding.ASCII)
                    Dim h As String() = If(r.ReadLine(), "").Split(" "c)
                    If h.Length = 3 AndAlso h(0) = "NEOFW" AndAlso Array.IndexOf(MODEL_TAGS, h(1)) > 0 AndAlso fiVersionNumber(h(2)) > 0 Then Return h
                    If h.Length = 2 AndAlso h(0) = "NEOFRONT" AndAlso fiVersionNumber(h(1)) > 0 Then Return h
                End Using
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        Public Shared Function fCheckValidFirmwareFile(file As String) As Boolean
            Return fsFirmwareHeader(file) IsNot Nothing
        End Function

        Public Shared Function fCheckValidFrontalFW(file As String) As Boolean
            Dim h As String() = fsFirmwareHeader(file)
            Return h IsNot Nothing AndAlso h(0) = "NEOFRONT"
        End Function

        ''' <summary>True when the firmware is for the model of the connected unit.</summary>
        Public Function fCheckFirmwareModelIsValid(file As String) As Boolean
            Dim h As String() = fsFirmwareHeader(file)
            Return h IsNot Nothing AndAlso h(0) = "NEOFW" AndAlso Connected AndAlso h(1) = MODEL_TAGS(_unitModel)
        End Function

        ''' <summary>Sends a firmware file to the unit, which then installs it and restarts with the new version.</summary>
        Public Function foSetNEOFirmwareUpdate(file As String, Optional a As Boolean = False, Optional b As Boolean = False) As Collection
            If Not fCheckValidFirmwareFile(file) Then Return Result(NEO_RESULT.FILE_MODEL_MISMATCH)
            Dim data As Byte() = IO.File.ReadAllBytes(file)
            Return fcStartTransfer(True, Function(progress)
                                             Dim st As Byte = pWriteRemote(FW_FILE, data, progress, Function() _abort)
                                             If st <> ST_OK Then Return st
                                             FileTransferStatus.progress = 0         ' the unit is processing the file
                                             st = fbFileOp(OP_FIRMWARE, FW_FILE)
                                             Dim ok As Boolean = st = ST_OK
                                             Raise(Sub() RaiseEvent firmware_update_result(ok))
                                             If ok Then
                                                 Connected = False                  ' the unit restarts
                                                 _onDate = False
                                                 Raise(Sub() RaiseEvent device_reset_occurred())
                                             End If
                                             Return st
                                         End Function)
        End Function

        ''' <summary>Firmware for ZALROVIO microphones: only to microphones the unit has discovered.</summary>
        Public Function foSendZalrovioFirmware(file As String, addresses As Byte(), Optional all As Boolean = False) As Collection
            If Not IO.File.Exists(file) Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_FILE_PATH)
            If addresses Is Nothing OrElse addresses.Length = 0 OrElse addresses.Any(Function(x) Not NeoConfig.zalrovio.discovered.Any(Function(d) d.addr = x)) Then Return Result(NEO_RESULT.INVALID_DEV_ADDR)
            Dim data As Byte() = IO.File.ReadAllBytes(file)
            Return fcStartTransfer(True, Function(progress) pWriteRemote("zalrovio_" & Path.GetFileName(file), data, progress, Function() _abort))
        End Function

        Public Function foSetZalrovioCancelFwUpdate(addresses As Byte()) As Collection
            _abort = True
            Return Result(NEO_RESULT.OK)
        End Function
#End Region

    End Class
End Namespace

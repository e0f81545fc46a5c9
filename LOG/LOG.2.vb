' Downloads a log file from a NEO240EN device through its UDP file transfer, decodes it into an
' in-memory list of LogEntry objects, and renders or filters that list. DownloadFile stores the
' device name, address and log type. StartLogDownload then picks a local file name, subscribes the
' transfer handlers and starts the read; the returned path goes into logFile, which Logfile2list
' decodes when FileTransferOk runs, before FileDownloadFinished is raised. The list _log is the
' shared state: both Logfile2list overloads replace it, Log2Txt and LogBetweenDates read it, and
' the log property converts it to and from a Collection of LogRecord values. PA logs are plain
' text parsed here, and other types go through the device library's decoder.
Imports System.IO
Imports MELDAREL
Imports System.Globalization

Partial Public Class LOG
    Implements IDisposable


    ''' <summary>
    ''' Local file name that StartLogDownload uses for LOG_TYPE_PA when the caller gives no file
    ''' name.
    ''' </summary>
    Public Const DEFAULT_PA_LOG_FILENAME As String = "user.log"

#Region "Interface Methods"

    ''' <summary>
    ''' Each get builds a fresh Collection of LogRecord copies from _log, empty when _log is
    ''' Nothing, so editing the result does not change _log. Each set replaces _log with new
    ''' LogEntry objects built from the records, and every item must be a LogRecord.
    ''' </summary>
    Public Property log As Collection
        Get
            Return ListLogEntry2CollectionLogRecord(_log)
        End Get
        Set
            _log = CollectionLogRecord2ListLogEntry(VALUE)
        End Set
    End Property

    ''' <summary>
    ''' Local path of the last download. Logfile2list decodes whatever path is held here, and each
    ''' download started by DownloadFile overwrites it.
    ''' </summary>
    Public Property logFile As string
        Set(value As string)
            _logBinFile = value
        End Set
        Get
            Return _logBinFile
        End Get
    End Property

    Public Property neoDeviceName As string
        Set(value As string)
            _neoDeviceName = value
        End Set
        Get
            Return _neoDeviceName
        End Get
    End Property

    Public Property neoNetAddress As string
        Set(value As string)
            _neoNetAddress = value
        End Set
        Get
            Return _neoNetAddress
        End Get
    End Property

    ''' <summary>
    ''' read only property
    ''' </summary>
    Public ReadOnly Property logType
        Get
            Return _logType
        End Get
    End Property

    ''' <summary>
    ''' read only property
    ''' </summary>
    Public ReadOnly Property logIsPA() As Boolean
        Get
            If (_logType = Global.LOG.LogType.LOG_TYPE_PA) Then
                Return true
            Else
                Return false
            End If
        End Get
    End Property

    ''' <summary>
    ''' Header strings that Log2Txt writes verbatim ahead of the dump, with no separator added.
    ''' Nothing is allowed and is skipped.
    ''' </summary>
    Public Property logHeaders As String()
        Get
            Return _logHeaders
        End Get
        Set(value As String())
            _logHeaders = value
        End Set
    End Property

#End Region

#Region "constructor and dispose methods"

    Public Sub New
        _log = Nothing
        _logBinFile = Nothing
        ' ReDim to -1 gives a zero-length array, so the header loop in Log2Txt runs zero times on
        ' a fresh instance.
        ReDim _logHeaders(-1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me) 
    End Sub

    ''' <summary>
    ''' Only the disposing=True path marks the instance disposed and drops its state, so a second
    ''' call returns at once. With False nothing is released and _disposed stays False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Me._disposed = True Then
            Return
        End If
        If disposing Then
            Me._disposed = True
            Me._id = 0
            If _log IsNot Nothing Then
                _log.Clear
            End If
            _log = Nothing
            _logBinFile = Nothing
            _neoDeviceName = Nothing
            _neoNetAddress = Nothing
        End If
    End Sub

#End Region

#Region "log interface methods"

    ''' <summary>
    ''' download latest version of _logType into _logBinFile 
    ''' </summary>
    Public Sub DownloadFile(ByRef neo As MELDAREL.Device.NEO240EN, type As LogType, deviceName As String, deviceAddress As String,  filepath As String, localfilename As String)

        'throw an error if the NEO device is not connected
        if (neo.Connected = false) Then
            ' Only the event is raised here, so name, address, type and logFile keep their
            ' previous values.
            RaiseEvent FileDownloadError()
            Return
        end if

        'static variable used to control when the neoDeviceName must be set
        Static lastName As String = ""

        'set neoDeviceName
        _neoDeviceName = deviceName

        'set _logType
        _logType = type

        'set _neoNetAddress
        _neoNetAddress = deviceAddress

        ' Every branch below ends the same way: lastName takes the type name, and logFile is
        ' replaced by StartLogDownload's return value, which is either a full local path or
        ' Nothing.
        If (String.IsNullOrEmpty (logFile)) Then
            'log file not yet set so just download it
            'keep last type as {disc,emg,flt,dbg,flt_bck,patko,paoff,pamoff}
            'so every time uses the same file for logging purposes
            lastName = type.ToString
            ' StartLogDownload returns Nothing while another download is running or when the type has
            ' no default file name. That Nothing overwrites logFile, and decoding later yields an
            ' empty log.
            logFile = StartLogDownload(neo, type, filepath, localfilename)
       Else
            'check if the log file is set by antoher nameas the log type
            If (String.IsNullOrEmpty (lastName) Or String.Equals (lastName, type.ToString)) Then
                'download the file again to the same log file
                'download the file
                lastName = type.ToString
                logFile = StartLogDownload (neo, type, filepath, localfilename)
            Else
                'so the lastname is different to the actual file type, so use another filename
                'lastName  = {disc,emg,flt,dbg,flt_bck,patko,paoff,pamoff}
                lastName = type.ToString
                logFile = StartLogDownload (neo, type, filepath, localfilename)
            End If
        End If

    End Sub

    ''' <summary>
    ''' writes all the decoded LOG in a string and saves in the file
    ''' </summary>
    Public Function Log2Txt( Optional file As String = "") As String

        Dim log2string As String
        Dim logRecords As Collection
        log2string = ""

        Dim logDays As String
        Dim j As Integer

        'dump headers first
        If (_log Is Nothing) Then
            log2string = ""
        Else
            If _logHeaders IsNot Nothing Then
                ' Headers are joined exactly as stored, so any line breaks must already be part of
                ' each header string.
                For j = 0 To (_logHeaders.Length - 1)
                    log2string = log2string + _logHeaders(j)
                Next
            End If

            ' The records come from LogOfLastNDays; _log only decides whether any text beyond the
            ' empty string is built at all.
            logRecords = LogOfLastNDays (_numberOfDays, "")

            logDays = ""
            ' Zero or a negative count gives no label, 1 gives " [last day]" and 7 gives " [last 7
            ' days]".
            If ( _numberOfDays > 0) Then
                If ( _numberOfDays = 1) Then
                    logDays = " [last day]"
                Else
                    logDays = " [last " + _numberOfDays.ToString + " days]"
                End If
            End If

            ' Title line: device name, address in brackets, type name and day label, followed by a
            ' blank line.
            log2string = log2string + _neoDeviceName + " [" + _neoNetAddress + "] - " + _logType.ToString + logDays + vbCrLf + vbCrLf

            'dump log records
            Dim lt2 As List(Of LogEntry)
            lt2 = CollectionLogRecord2ListLogEntry (logRecords)
            ' Sorted by index, highest first, whatever the timestamps are. Indexes 1 to 12 come
            ' out as 12, 11, …, 1.
            lt2.Sort(Function(a As LogEntry, b As LogEntry) b.index.CompareTo(a.index))
            If (lt2.Count=0) Then
                log2string = log2string + "<log is empty>"
            Else
                For Each item In lt2
                    ' Index 7 prints as "0007", and indexes above 9999 print with all their
                    ' digits. The "/" in the date pattern is the current culture's date separator,
                    ' so another character may appear.
                    log2string = log2string + item.index.ToString ("0000") + " , " + item.fecha.ToString ("dd/MM/yyyy HH:mm:ss") + " , " + item.text + vbCrLf
                Next
            End If
        End If

        ' file must not be Nothing because Equals is called on it. A non-empty path is created or
        ' overwritten with the whole text, even when _log is Nothing and the text is empty.
        If Not ( file.Equals (String.Empty)) Then
            Using sw As StreamWriter = New StreamWriter(file)
                sw.Write(log2string)
                sw.Flush
                sw.Close
            End Using
        End If

        Return log2string
    End Function


    ''' <summary>
    ''' Returns a list of  LOG records between two dates and output the text in the file (optional)
    ''' </summary>
    Function LogBetweenDates(startDate as Date, endDate as Date, Optional file As String = "") As Collection

        ' CInt rounds TotalDays to the nearest integer, with halves going to the even value. A
        ' 1.5-day span gives 2 and a 2.5-day span gives 2. The span sets the day window of the
        ' text output; the records returned are those of the days from startDate to endDate,
        ' both whole days included. An endDate earlier than startDate gives a negative count.
        Dim numberOfDays As Integer = CInt((endDate - startDate).TotalDays)

        ' The returned Collection is discarded; the call is made for its optional file output.
        LogOfLastNDays (numberOfDays, file)
        Dim l As New List (Of LogEntry)
        ' Times of day are ignored. Start at 10:00 on day D and end at 08:00 on day D+1 keeps
        ' records from midnight at the start of D up to just before the midnight that ends D+1.
        ' The order of _log is kept.
        If _log IsNot Nothing Then l = _log.FindAll(Function(le As LogEntry) le.fecha >= startDate.Date And le.fecha < endDate.Date.AddDays(1))
        Return ListLogEntry2CollectionLogRecord (l)

    End function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Downloads a file from the NEO device using the device library specifying a full path for the local file name
    ''' </summary>
    private Function StartLogDownload(ByRef neo As MELDAREL.Device.NEO240EN, type as LogType, localFilePath As string, localFileName as String) As string

        ' Per-instance guard: a call made while another is in progress returns Nothing without
        ' touching the handlers or the device.
        Static running As Boolean = False

        Dim resultado As string = Nothing
        Dim filen As String = Nothing

        If (running)  Then  'only one running at a time
            Return resultado
        End if

        Dim tmpLocalFilePath As string 
        Dim tmpLocalFileName As string 

        running = true

        tmpLocalFilePath = localFilePath
        tmpLocalFileName = localFileName

        If (tmpLocalFilePath Is Nothing) Then tmpLocalFilePath = String.Empty
        If (tmpLocalFileName Is Nothing) Then tmpLocalFileName = String.Empty

        ' A Nothing or empty folder falls back to the device's working path.
        If (tmpLocalFilePath = String.Empty) Then
            tmpLocalFilePath = neo.NEOLDAWorkingPath
        End If

        ' Default names exist for six types only. Any other type leaves filen Nothing, so nothing
        ' is downloaded and Nothing is returned.
        If (tmpLocalFileName = String.Empty) Then
            If (type.Equals (logType.LOG_TYPE_DIS)) Then
                filen = DEFAULT_DISARM_LOG_FILENAME
            ElseIf (type.Equals (logType.LOG_TYPE_FLT)) Then
                filen = DEFAULT_FAULT_LOG_FILENAME
            ElseIf (type.Equals (logType.LOG_TYPE_EMG)) Then
                filen = DEFAULT_EMERGENCY_LOG_FILENAME
            ElseIf (type.Equals (logType.LOG_TYPE_FLT_BCK)) Then
                filen = DEFAULT_FAULT_BACKUP_LOG_FILENAME
            ElseIf (type.Equals (logType.LOG_TYPE_ERR)) Then
                filen = DEFAULT_ERRORS_LOG_FILENAME
            ElseIf (type.Equals (logType.LOG_TYPE_PA)) Then
                filen = DEFAULT_PA_LOG_FILENAME
            end If
        Else
            'if filename is specified in call then use it
            filen = tmpLocalFileName
        End If

        ' Removing before adding keeps exactly one subscription of each handler, because
        ' RemoveHandler on a handler that is not subscribed does nothing. Repeated downloads
        ' therefore do not raise the download events several times per transfer.
        If (filen IsNot Nothing) Then
            'sets transfer events
            RemoveHandler neo.udp_file_transfer_ok, AddressOf FileTransferOk
            RemoveHandler neo.udp_file_transfer_error, AddressOf FileTransferKo
            RemoveHandler neo.udp_file_transfer_aborted, AddressOf FileTransferAborted
            RemoveHandler neo.udp_file_transfer_denied, AddressOf FileTransferDenied
            AddHandler neo.udp_file_transfer_ok, AddressOf FileTransferOk
            AddHandler neo.udp_file_transfer_error, AddressOf FileTransferKo
            AddHandler neo.udp_file_transfer_aborted, AddressOf FileTransferAborted
            AddHandler neo.udp_file_transfer_denied, AddressOf FileTransferDenied

            'download the file
            resultado = Path.Combine( tmpLocalFilePath, filen )
            neo.foUdpFileReadFromETXSD (filen , tmpLocalFilePath, filen)
        End If

        ' The guard is cleared only after foUdpFileReadFromETXSD returns.
        running = False

        ' resultado joins folder and name. If filen is already a rooted path, Path.Combine yields
        ' filen alone.
        Return resultado

    End Function

    ''' <summary>
    ''' only for PA log. Not circular
    ''' </summary>
    Private Function foDecodePaLog (paLogFilename As String) As Collection

        Dim reader As StreamReader = Nothing
        Dim line As String = string.empty

        Dim j As Integer = 0
        Dim lsResult As New Collection

        ' A missing file gives an empty Collection, not Nothing.
        If (File.Exists (paLogFilename)) Then

            reader = New StreamReader(paLogFilename)
            Try
            line = reader.ReadLine

            While line IsNot Nothing

                ' Each line is split on '.', and only lines with exactly three parts are kept. The
                ' first part is the timestamp, the second the text, and the third is dropped.
                ' Other lines are skipped and get no number.
                Dim strings() As String = line.Split(New Char() {"."c})

                If (strings.Length = 3) Then
                    Dim log As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY
                    Dim old As DateTime
                    ' Parsed with the invariant culture: a three-letter English month, a one- or
                    ' two-digit day and 24-hour time. An unparseable timestamp becomes
                    ' DateTime(0), and the record is still added.
                    Dim format() As String = {"MMM/d/yyyy HH:mm:ss", "MMM/dd/yyyy HH:mm:ss"}

                    If DateTime.TryParseExact(strings(0), format, System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.None, old) Then
                        log.fecha = old
                    else
                        log.fecha = new DateTime (0)
                    end If

                    ' j counts only accepted lines, so index is the 1-based position among valid
                    ' lines. Past 65535, CUShort throws OverflowException.
                    j += 1
                    log.active = True
                    log.code = 0
                    log.index = CUShort(j)
                    log.text = strings(1)

                    lsResult.Add (log)
                End if

                line = reader.ReadLine
            End While

            Finally
                ' Finally closes the reader even if a line throws during parsing.
                reader.Close()
            End Try
        End if

        Return lsResult

    End Function

    ''' <summary>
    ''' Devuelve una coleccion LogTypeRecord from the last downloaded file
    ''' </summary>
    Private Function Logfile2list() As Collection

        Dim logfilename As String = logFile
        Dim lstLogList As Collection = Nothing

        ' A separate NEO240EN instance is created only to run the decoder and is disposed below.
        Dim neo As new MELDAREL.Device.NEO240EN

        'verify file exists  
        If (logfilename Is Nothing) Then
            _log = nothing
        end if

        ' And does not short-circuit, but File.Exists(Nothing) returns False, so a Nothing name
        ' still falls through.
        if (logfilename IsNot Nothing) And (IO.File.Exists ( logfilename))  then 
            ' The PA type uses the text parser above. Every other type uses the library decoder.
            If (_logType = logType.LOG_TYPE_PA) Then
                lstLogList = foDecodePaLog (logfilename)
            Else
                lstLogList = neo.foLogDecode (logfilename)
            End If
        End If

        ' A path that is set but does not exist also reaches the Else branch and clears _log.
        If (lstLogList Is Nothing = False) Then
            _log = New List (Of LogEntry)
            Dim usFEEntries As Integer = lstLogList.Count
            ' The Collection is 1-based, hence 1 To Count. The decoded index is overwritten with
            ' the position i, and more than 65535 entries overflow CUShort.
            For i As Integer = 1 To usFEEntries
                Dim l As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY  = lstLogList.Item (i)
                Dim le As New LogEntry (l)
                le.color = 0
                le.netAddress = _neoNetAddress
                le.device = _neoDeviceName
                le.index = CUShort(i)
                _log.Add (le)
            Next
        Else
            _log = Nothing
        End If

        neo.Dispose()
        neo = Nothing

        if (IsNothing(_log)=false) Then
            ' Sort uses LogEntry.CompareTo: newest first, and at equal times the larger index
            ' first. Log2Txt later re-sorts by index.
            _log.Sort()
        End if


        ' The returned Collection holds LogRecord copies in sorted order. FileTransferOk ignores
        ' it and relies on _log having been replaced.
        Dim myCol As New Collection
        If Not (_log Is Nothing) Then
            For Each le As LogEntry  in _log
                myCol.Add(LogEntry2LogRecord (le))
            Next
        End If

        Return myCol

    End Function

    ''' <summary>
    ''' Idem to Logfile2list, for the file specified
    ''' </summary>
    Public Function Logfile2list( logfilename As String ) As Collection

        ' Unlike the parameterless overload, this one always uses the library decoder, even for
        ' the PA type, keeps each entry's decoded index and does not sort. It still replaces _log.
        Dim lstLogList As Collection = Nothing

        Dim neo As new MELDAREL.Device.NEO240EN

        'verify file exists  
        If (logfilename Is Nothing) Then
            _log = nothing
        end if

        if (logfilename IsNot Nothing) And (IO.File.Exists ( logfilename))  then 
            lstLogList = neo.foLogDecode (logfilename)
        End If

        If (lstLogList Is Nothing = False) Then
            _log = New List (Of LogEntry)
            Dim usFEEntries As Integer = lstLogList.Count
            For i As Integer = 1 To usFEEntries
                Dim l As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY  = lstLogList.Item (i)
                Dim le As New LogEntry (l)
                le.color = 0
                le.netAddress = _neoNetAddress
                le.device = _neoDeviceName
                _log.Add (le)
                le = Nothing
            Next
        Else
            _log = Nothing
        End If

        neo.Dispose()
        neo = Nothing

        Dim myCol As New Collection
        If Not (_log Is Nothing) Then
            For Each le As LogEntry  in _log
                myCol.Add (LogEntry2LogRecord (le))
            Next
        End If

        Return myCol

    End Function

    ''' <summary>
    ''' Returns Decoded LOG in a string VB in the file specified
    ''' </summary>
    private Function LogFile2Txt(logFileName As string, Optional file As String = "") As String

        ' Leaves _log untouched. Each line uses the position i as "000", so 5 prints "005" and
        ' 1000 prints "1000". The date uses the current culture's default format.
        Dim lstLogList As Collection = Nothing
        Dim neo As new MELDAREL.Device.NEO240EN

        Dim Log2String As String = ""

        'verify file exists  
        If (logFileName Is Nothing) Then
            Log2String = ""
        end if

        if (logFileName IsNot Nothing) And (IO.File.Exists ( logFileName))  then 
            lstLogList = neo.foLogDecode (logFileName)
        End If

        If (lstLogList Is Nothing = False) Then
            Dim usFEEntries As Integer = lstLogList.Count
            For i As Integer = 1 To usFEEntries
                Dim l As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY  = lstLogList.Item (i)
                Log2String = Log2String + i.ToString("000") + " , " +  l.fecha.ToString () + " , " + l.text + vbCrLf
            Next
        Else
            Log2String = ""
        End If

        neo.Dispose()
        neo = Nothing

        ' file must not be Nothing. A non-empty path is created or overwritten, even with empty
        ' text.
        If Not ( file.Equals (String.Empty)) Then
            Using sw As StreamWriter = New StreamWriter(file)
                sw.Write(Log2String)
                sw.Flush
                sw.Close
            End Using
        End If

        Return Log2String


    End Function

    Private Sub FileTransferOk()

        ' Guard so that a FileDownloadFinished handler which triggers this notification again does
        ' not start a nested decode.
        Static running As Boolean = False

        Try

            If running Then
                Return

            End If

            running = True

            'get decoded log
            Logfile2list()

            RaiseEvent FileDownloadFinished()

            'leave this line in the event.
            running = False

        Catch ex As Exception
            ' An exception from the decode or from a FileDownloadFinished handler lands here.
            ' Handlers may therefore see Finished followed by Error for one transfer.
            running = False
            RaiseEvent FileDownloadError()
        End Try

    End Sub

    Private Sub FileTransferKo()

        ' Guard that drops a nested call of this handler made while FileDownloadError is being
        ' raised. The aborted and denied handlers below follow the same pattern for their own
        ' events.
        Static running As Boolean = false

        If running Then
            Return  
        End If

        running = true
        RaiseEvent FileDownloadError()

        running = false

    End Sub

    Private Sub FileTransferAborted()

        Static running As Boolean = false

        If running Then
            Return  
        End If

        running = true
        RaiseEvent FileDownloadAborted()
        running = false

    End Sub

    Private Sub FileTransferDenied()

        Static running As Boolean = false

        If running Then
            Return  
        End If

        running = true
        RaiseEvent FileDownloadDenied()
        running = false

    End Sub

#End Region

#Region "private convert functions"

    ''' <summary>
    ''' Copies all eight fields, including color, address and device, so a round trip through
    ''' LogRecord2LogEntry keeps every value.
    ''' </summary>
    private Function LogEntry2LogRecord (ByVal l As LogEntry) As LogRecord
        Dim lr As LogRecord

        lr.active = l.active
        lr.code = l.code
        lr.fecha = l.fecha
        lr.index = l.index
        lr.text = l.text
        lr.color = l.color
        lr.netAddress = l.netAddress
        lr.device = l.device

        Return lr
    End Function

    private Function LogRecord2LogEntry (ByVal l As LogRecord) As LogEntry
        Return new LogEntry ( l.fecha, l.active, l.code, l.index, l.text, l.color, l.netAddress, l.device)
    End Function


    ''' <summary>
    ''' Nothing gives an empty Collection.
    ''' </summary>
    Private Function ListLogEntry2CollectionLogRecord (l As List (Of LogEntry)) As Collection
        Dim c As New Collection

        If (Not (IsNothing (l))) Then
            For Each le In l
                c.Add (LogEntry2LogRecord (le))
            Next
        End If

        Return c
    End Function

    ''' <summary>
    ''' c must not be Nothing. Every element must be a LogRecord, or the loop throws
    ''' InvalidCastException.
    ''' </summary>
    Private Function CollectionLogRecord2ListLogEntry (c As Collection) As List (Of LogEntry)
        Dim l As New List(Of LogEntry)

        For Each lr As LogRecord In c
            l.Add (LogRecord2LogEntry (lr))
        Next

        Return l
    End function

    ''' <summary>
    ''' fecha, active and code can be set only through the constructors. index, color, device,
    ''' netAddress and text stay writable.
    ''' </summary>
    Public Class LogEntry
        Implements iComparable (Of LogEntry)
        Implements IComparer (Of LogEntry)


#Region "defs"

        Dim _fecha As Date
        Dim _active As Boolean
        Dim _code As UShort
        Dim _index As UShort
        Dim _text As String
        Dim _color As Integer
        Dim _device As String
        Dim _netAddress As string

        Public Property fecha() As Date
            Get
                Return _fecha
            End Get
            Private Set(ByVal value As Date)
                _fecha = value
            End Set
        End Property

        Public Property active() As Boolean
            Get
                Return _active
            End Get
            Private Set(ByVal value As Boolean)
                _active = value
            End Set
        End Property

        Public Property code() As UShort
            Get
                Return _code
            End Get
            Private Set(ByVal value As UShort)
                _code = value
            End Set
        End Property

        Public Property index() As UShort
            Get
                Return _index
            End Get
            Set(ByVal value As UShort)
                _index = value
            End Set
        End Property

        Public Property color() As Integer
            Get
                Return _color
            End Get
            Set(ByVal value As Integer)
                _color = value
            End Set
        End Property

        Public Property device() As String
            Get
                Return _device
            End Get
            Set(ByVal value As String)
                _device = value
            End Set
        End Property

        Public Property netAddress() As String
            Get
                Return _netAddress
            End Get
            Set(ByVal value As String)
                _netAddress = value
            End Set
        End Property

        Public Property text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = value
            End Set
        End Property

#End Region

        Public Sub New (ByVal fecha As Date, active As Boolean, code As UShort, index As UShort, text As String, color As Int32, netAddress As String, device As String)
            _fecha = fecha
            _active = active
            _code = code
            _index = index
            _text = text
            _color = color
            _device = device
            _netAddress = netAddress
        End Sub


        ''' <summary>
        ''' Built from a device entry, color stays 0 and device and netAddress stay Nothing until
        ''' the caller fills them in.
        ''' </summary>
        Public Sub New (ByVal l As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY)
            _fecha = l.fecha
            _active = l.active
            _code = l.code
            _index = l.index
            _text = l.text
        End Sub

        Public Function CompareTo(ByVal other As LogEntry) As Integer Implements IComparable(Of LogEntry).CompareTo
            Return Compare (Me, other)
        End Function

        ''' <summary>
        ''' Orders entries newest first, and at equal times the larger index first. With equal
        ''' times, indexes 3 and 5 give Compare = 1, so 5 sorts ahead of 3.
        ''' </summary>
        Public Function Compare(ByVal x As LogEntry, ByVal y As LogEntry) As Integer  Implements IComparer(Of LogEntry).Compare

            If (0 = Date.Compare(x._fecha, y._fecha)) Then
                If (x._index > y._index) Then
                    Return -1
                Else
                    If (x._index < y._index) Then
                        Return 1
                    Else
                        Return 0
                    End If
                End If
            Else
                Return (x._fecha.CompareTo (y._fecha) * -1)
            End If

        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' Equal means the same timestamp and index, and text and the other fields are ignored.
            ' obj must be a LogEntry, or CType throws InvalidCastException.
            Return CompareTo (CType (obj, LogEntry)) = 0
        End Function

        Public Overrides Function ToString() As String
            ' _text must not be Nothing, since ToString is called on it.
            Return _fecha.ToString & ", " & _text.ToString
        End Function

    End Class

#End Region

End Class

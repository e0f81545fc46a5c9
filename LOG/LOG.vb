' Downloads event logs from a NEO240EN device, decodes them into a list of entries and exports
' them as text or JSON. DownloadFile records the device name, address and log type.
' StartLogDownload then picks the remote file name, hooks the device's transfer events and
' requests the file. When the device reports success, FileTransferOk decodes the local file into
' _log and raises FileDownloadFinished. The day window set by LogOfLastNDays or LogBetweenDates is
' kept in _numberOfDays and reused by Log2Txt and Log2Json, so the window must be set before
' exporting.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json
Public Class LOG
    Implements IDisposable

    ''' <summary>
    ''' Remote file names on the device, one per log type. StartLogDownload picks among them when no
    ''' local file name is given, and the downloaded local copy takes the same name.
    ''' </summary>
    Public Const DEFAULT_DISARM_LOG_FILENAME As String = "logDIS.bkp"
    Public Const DEFAULT_FAULT_LOG_FILENAME As String = "logFLT.bkp"
    Public Const DEFAULT_EMERGENCY_LOG_FILENAME As String = "logEMG.bkp"
    Public Const DEFAULT_FAULT_BACKUP_LOG_FILENAME As String = "logFLT.bkp"
    Public Const DEFAULT_ERRORS_LOG_FILENAME As String = "logERR.bin"
    Public Const DEFAULT_PA_LOG_FILENAME = "user.log"

    ''' <summary>
    ''' Evento en la descarga del log
    ''' </summary>
    Public Event FileDownloadFinished()
    ''' <summary>
    ''' Raised when the device reports a transfer error or when decoding the downloaded file throws.
    ''' DownloadFile also raises it at once when the device isn't connected.
    ''' </summary>
    Public Event FileDownloadError()
    Public Event FileDownloadAborted()
    Public Event FileDownloadDenied()

#Region "Properties"
    ''' <summary>
    ''' Contenido del log.
    ''' </summary>
    ''' <returns></returns>

    Public Property log As Collection
        Get
            ' Each read builds a new Collection of new LogRecord copies from _log, so editing the
            ' returned items leaves _log unchanged. A log that was never loaded (_log Nothing)
            ' yields an empty Collection.
            Return ListLogEntry2CollectionLogRecord(_log)
        End Get
        Set(value As Collection)
            ' Replaces _log with LogEntry objects rebuilt from the records. Every item must be a
            ' LogRecord and value must not be Nothing, because the conversion walks it with a
            ' typed For Each.
            _log = CollectionLogRecord2ListLogEntry(value)
        End Set
    End Property
    ''' <summary>
    ''' Path y nombre del fichero contenedor de los registros del log.
    ''' </summary>
    ''' <returns></returns>
    Public Property logFile As String
        Get
            Return _logBinFile
        End Get
        Set(value As String)
            ' Holds the local path of the downloaded file. DownloadFile overwrites it with the
            ' path StartLogDownload returns, and the parameterless Logfile2list decodes whatever
            ' file it names.
            _logBinFile = value
        End Set
    End Property
    ''' <summary>
    ''' Nombre del dispositvo que ha descargado el log.
    ''' </summary>
    ''' <returns></returns>
    Public Property neoDeviceName As String
        Get
            Return _neoDeviceName
        End Get
        Set(value As String)
            _neoDeviceName = value
        End Set
    End Property

    ''' <summary>
    ''' Dirección IP del equipo del que emana el log.
    ''' </summary>
    ''' <returns></returns>
    Public Property neoNetAddress As String
        Get
            Return _neoNetAddress
        End Get
        Set(value As String)
            _neoNetAddress = value
        End Set
    End Property
    ''' <summary>
    ''' Tipo de log actual.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property logType
        Get
            Return _logType
        End Get
    End Property
    Public ReadOnly Property logIsPA As Boolean
        Get
            ' True only for the PA log, whose file is plain text read by foDecodePaLog rather than
            ' by the device's binary decoder.
            If _logType = LogType.LOG_TYPE_PA Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Encabezados que se pueden añadir al texto.
    ''' </summary>
    ''' <returns></returns>
    Public Property logHeaders As String()
        Get
            Return _logHeaders
        End Get

        Set(value As String())
            ' Headers are written at the top of the Log2Txt output, joined as given with no
            ' separator, so a header needs its own line break to stand on a separate line.
            _logHeaders = value
        End Set
    End Property
#End Region
#Region "Miembros ocultos"
    ''' Contenido del log.
    Private _log As List(Of LogEntry) = Nothing
    ''' Identificador interno de la creación del log
    Private _id As Integer
    ''' Path y nombre del fichero contenedor de los registros del log.
    Private _logBinFile As String = Nothing
    ''' Nombre del dispositivo que ha descargado el log.
    Private _neoDeviceName As String
    ''' Dirección del dispositivo del que procede el log.
    Private _neoNetAddress As String
    ''' Número de días que contiene el log a descargar (0 - todos los días)
    Private _numberOfDays As Integer
    '' Ultimo log que se ha descargado
    Private _logType As LogType
    ''' Descripción del dispositivo que ha descargado el log.
    Private _neoDescription As String
    ''' Cabeceras del log
    Private _logHeaders As String() = {}

    ''' <summary>
    ''' Set once the managed state has been released, after which further Dispose calls do nothing.
    ''' </summary>
    Private _disposed As Boolean = False

#End Region
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag is only set when disposing is True. A call with False leaves every field
        ' untouched, and a later Dispose() still runs the cleanup.
        If (Not _disposed) Then
            If (disposing) Then
                _disposed = True
                _id = 0
                If _log IsNot Nothing Then _log.Clear()
                _log = Nothing
                _logBinFile = Nothing
                _neoDeviceName = Nothing
                _neoNetAddress = Nothing

            End If


        End If
    End Sub

    Public Sub DownloadFile(ByRef neo As MELDAREL.Device.NEO240EN, type As LogType,
                            deviceName As String, deviceAddress As String,
                            filepath As String, localfilename As String)
        ' Without a connection no transfer is attempted, and FileDownloadError is raised
        ' synchronously on the caller's thread.
        If neo.Connected Then
            ' A Static local in an instance method, so each LOG object remembers the type of its
            ' last requested download across calls.
            Static lastLog As String = ""
            ' Name, type and address are stored before the transfer starts because the success
            ' handler picks its decoder by _logType and stamps each entry with the device name and
            ' address.
            _neoDeviceName = deviceName
            _logType = type
            _neoNetAddress = deviceAddress
            ' Every branch records the requested type in lastLog and starts a new download. The
            ' returned path replaces logFile, and it is Nothing when StartLogDownload was busy or
            ' the type had no file name.
            If String.IsNullOrEmpty(logFile) Then
                '' No hay fichero previo
                lastLog = type.ToString
                logFile = StartLogDownload(neo, type, filepath, localfilename)

            Else
                If String.IsNullOrEmpty(lastLog) Or String.Equals(lastLog, type.ToString) Then
                    '' No hay log anterior, es la primera descarga
                    '' o hay descarga de un log anterior del mismo tipo
                    lastLog = type.ToString
                    logFile = StartLogDownload(neo, type, filepath, localfilename)
                Else
                    '' Hay descarga de un tipo de log distinto
                    '' Guardamos el nombre del log actual.
                    lastLog = type.ToString
                    logFile = StartLogDownload(neo, type, filepath, localfilename)
                End If
            End If
        Else
            RaiseEvent FileDownloadError()
        End If

    End Sub

    ''' <summary>
    ''' Builds the text export: headers, then a title line with device, address, type and day
    ''' window, then one line per entry in the current window. The same text is written to file when
    ''' a path is given.
    ''' </summary>
    Public Function Log2Txt(Optional ByVal file As String = "") As String
        Dim s As String = ""
        ' With no loaded log the result is an empty string, and a given file is still created with
        ' that empty text.
        If _log Is Nothing Then
            s = ""
        Else
            '' añadimos las cabeceras
            If Not _logHeaders Is Nothing Then
                For i As Integer = 0 To _logHeaders.Length - 1
                    s = s & _logHeaders(i)
                Next
            End If
            '' lo hacemos cronológico
            Dim listEntries As Collection = LogOfLastNDays(_numberOfDays)
            '' formateamos
            Dim rango As String = ""
            ' The title tag names the window: 1 gives " [last day]", 7 gives " [last 7 days]", and
            ' 0 or less adds nothing.
            If _numberOfDays > 0 Then
                If _numberOfDays = 1 Then
                    rango = " [last day]"
                Else
                    rango = " [last " & _numberOfDays.ToString & " days]"
                End If
            End If

            s &= _neoDeviceName & " [" & _neoNetAddress & "] - " &
                 _logType.ToString & rango &
                 vbCrLf & vbCrLf
            Dim lDet As List(Of LogEntry) = CollectionLogRecord2ListLogEntry(listEntries)
            ' Sorts by index, highest first, so indexes 1, 2 and 3 print as 0003, 0002, 0001.
            ' After the parameterless Logfile2list the index is the entry's position in the
            ' decoded file.
            lDet.Sort(Function(a As LogEntry, b As LogEntry) b.index.CompareTo(a.index))
            If lDet.Count = 0 Then
                s &= "<log is empty>"
            Else
                For Each entry As LogEntry In lDet
                    ' The index is padded to four digits, and each line holds index, date and text
                    ' separated by " , ".
                    s = s & entry.index.ToString("0000") & " , " &
                    entry.fecha.ToString("dd/MM/yyyy HH:mm:ss") & " , " &
                    entry.text & vbCrLf
                Next

            End If
        End If
        ' Text is written only when a path is given; StreamWriter creates the file or overwrites
        ' an existing one.
        If Not file.Equals("") Then
            Using sw As New StreamWriter(file)
                sw.Write(s)
                sw.Flush()
                sw.Close()
            End Using

        End If
        Return s
    End Function


    ''' <summary>
    ''' Returns the entries inside a window of n days and stores n in _numberOfDays, which later
    ''' Log2Txt and Log2Json calls reuse. An n of 0 or less returns the whole log.
    ''' </summary>
    Public Function LogOfLastNDays(n As Integer, Optional file As String = "") As Collection
        ' With Resume Next a failing statement is skipped and execution goes on, so an error can
        ' leave the result partial instead of being raised.
        On Error Resume Next

        Dim l As New List(Of LogEntry)

        Dim c As New Collection
        _numberOfDays = n
        If n <= 0 Then
            l = _log
        Else
            '' del día actual hasta n días atrás
            Dim endDate As DateTime = DateTime.Today.AddDays(+1)
            Dim startDate As DateTime = DateTime.Today.AddDays(-n)
            If Not IsNothing(_log) Then
                For Each le As LogEntry In _log
                    If le.fecha >= startDate And le.fecha <= endDate Then
                        l.Add(le)
                    End If

                Next
            End If


        End If
        ' A Nothing _log yields an empty Collection, since the conversion skips a Nothing list.
        c = ListLogEntry2CollectionLogRecord(l)
        ' The text export runs after _numberOfDays is updated, so the file reflects this window.
        ' Log2Txt calls back here without a file, so the calls don't loop.
        If Not file.Equals("") Then Log2Txt(file)

        Return c
    End Function
    Public Function LogBetweenDates(startDate As DateTime, endDate As DateTime,
                                    Optional file As String = "") As Collection
        ' CInt rounds to the nearest whole number, with halves going to even, so 2.5 days becomes
        ' 2 and 3.5 becomes 4. The length of the span sets the day window used by the exports,
        ' and the returned entries are those of the days from startDate to endDate, both whole
        ' days included, as LogOfLastNDays counts days.
        Dim days As Integer = CInt((endDate - startDate).TotalDays)
        LogOfLastNDays(days, file)
        Dim l As New List(Of LogEntry)
        ' The returned list is filtered by the dates themselves, not by the rounded count. A start
        ' at 15:00 and an end at 08:00 two days later span 1.71 days, so a window of 2 is saved,
        ' while the list keeps three calendar days.
        If Not IsNothing(_log) Then l = _log.FindAll(Function(le As LogEntry) le.fecha >= startDate.Date And le.fecha < endDate.Date.AddDays(1))
        Return ListLogEntry2CollectionLogRecord(l)
    End Function


    ''' <summary>
    ''' Writes a JSON snapshot of the current window together with device name, address,
    ''' description, type, window size and time of export, replacing any existing file.
    ''' </summary>
    Public Sub Log2Json(FileName As String)
        ' Errors are passed on to the caller.
        On Error GoTo 0
        Dim log As New JsonLogFile
        '' pasamos la colección a un array
        Dim c As Collection = LogOfLastNDays(_numberOfDays)
        ' Collection items are numbered from 1, so the array is sized to Count and filled from
        ' index 0 with a separate counter.
        ReDim log.data(0 To c.Count - 1)

        Dim iter As Integer = 0
        For Each rc As LogRecord In c
            log.data(iter) = rc
            iter += 1
        Next
        '' pasamos valores restantes
        log.fecha = Date.Now
        log.device = _neoDeviceName
        log.netAddress = _neoNetAddress
        log.description = _neoDescription
        log.logType = _logType
        log.numberOfDays = _numberOfDays

        Dim json As String = JsonConvert.SerializeObject(log)
        Using file As New StreamWriter(FileName)
            file.Write(json)
        End Using
    End Sub
    ''' <summary>
    ''' Reads a file written by Log2Json and returns its content as a JsonLogFile. _log and the
    ''' other fields of this object are not changed.
    ''' </summary>
    Public Function Json2Log(FileName As String) As JsonLogFile
        On Error GoTo 0
        Dim file As New StreamReader(FileName)
        Dim buffer As String = ""
        Dim json As String = ""
        ' Lines are joined without separators, which keeps the JSON readable by the parser because
        ' line breaks between tokens carry no meaning.
        Do
            buffer = file.ReadLine
            If buffer Is Nothing Then

            Else
                json &= buffer
            End If
        Loop While buffer IsNot Nothing
        file.Close()

        Return JsonConvert.DeserializeObject(Of JsonLogFile)(json)
    End Function


    ''' <summary>
    ''' Reports the progress and elapsed time of the device's current transfer through the ByRef
    ''' arguments, and returns True while a file is being received or sent.
    ''' </summary>
    Public Function fbLogTransferStatus(ByRef neo As MELDAREL.Device.NEO240EN,
                              ByRef progress As Byte,
                              ByRef h As Integer,
                              ByRef m As Integer,
                              ByRef s As Integer) As Boolean
        On Error Resume Next
        Dim ret As Boolean = False
        ' Outputs are zeroed first, so a disconnected device reports 0 for every value and False.
        progress = 0
        h = 0
        m = 0
        s = 0
        If neo.Connected Then
            progress = neo.FileTransferStatus.progress
            h = neo.FileTransferStatus.elapsedTime.Hours
            m = neo.FileTransferStatus.elapsedTime.Minutes
            s = neo.FileTransferStatus.elapsedTime.Seconds
            ret = neo.FileTransferStatus.recieving Or neo.FileTransferStatus.sending
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Descarga un log al directorio de trabajo
    ''' </summary>
    ''' <param name="neo">Dispositivo desde el que descargar</param>
    ''' <param name="type">Tipo de Log a descargar</param>
    ''' <returns></returns>
    Private Function StartLogDownload(ByRef neo As MELDAREL.Device.NEO240EN, type As LogType,
                             localFilePath As String, localFileName As String) As String
        ' Static per instance: a call arriving while another is still issuing its request returns
        ' Nothing and requests nothing.
        Static _busy As Boolean = False

        Dim neoPath As String = Nothing
        Dim neoFileName As String = Nothing

        If _busy Then Return neoPath
        _busy = True
        ' Nothing arguments become empty strings, so Nothing and empty both fall back to the
        ' defaults below.
        If localFilePath Is Nothing Then localFilePath = String.Empty
        If localFileName Is Nothing Then localFileName = String.Empty

        ' Ruta local
        If localFilePath = String.Empty Then
            ' Without a local folder, the device object's working path is used.
            localFilePath = neo.NEOLDAWorkingPath
        End If
        ' A given local file name overrides the type table and is used both as the remote name and
        ' as the local name.
        If localFileName = String.Empty Then
            ' Decide el nombre del archivo potencial archivo de log
            If type.Equals(logType.LOG_TYPE_DIS) Then
                neoFileName = DEFAULT_DISARM_LOG_FILENAME
            ElseIf type.Equals(logType.LOG_TYPE_FLT) Then
                neoFileName = DEFAULT_FAULT_LOG_FILENAME
            ElseIf type.Equals(logType.LOG_TYPE_EMG) Then
                neoFileName = DEFAULT_EMERGENCY_LOG_FILENAME
            ElseIf type.Equals(logType.LOG_TYPE_FLT_BCK) Then
                neoFileName = DEFAULT_FAULT_BACKUP_LOG_FILENAME
            ElseIf type.Equals(logType.LOG_TYPE_ERR) Then
                neoFileName = DEFAULT_ERRORS_LOG_FILENAME
            ElseIf type.Equals(logType.LOG_TYPE_PA) Then
                neoFileName = DEFAULT_PA_LOG_FILENAME
            End If
        Else
            neoFileName = localFileName
        End If
        ' Descarga el archivo
        If Not neoFileName Is Nothing Then
            ' Handlers are removed before being added so repeated downloads on the same device
            ' leave one subscription per event for this object. Removing a handler that isn't
            ' attached does nothing.
            RemoveHandler neo.udp_file_transfer_ok, AddressOf FileTransferOk
            RemoveHandler neo.udp_file_transfer_error, AddressOf FileTransferKo
            RemoveHandler neo.udp_file_transfer_aborted, AddressOf FileTransferAborted
            RemoveHandler neo.udp_file_transfer_denied, AddressOf FileTransferDenied
            AddHandler neo.udp_file_transfer_ok, AddressOf FileTransferOk
            AddHandler neo.udp_file_transfer_error, AddressOf FileTransferKo
            AddHandler neo.udp_file_transfer_aborted, AddressOf FileTransferAborted
            AddHandler neo.udp_file_transfer_denied, AddressOf FileTransferDenied
            ' The returned path is built before the request and names where the file is expected.
            ' Arrival is signalled only through FileTransferOk.
            neoPath = IO.Path.Combine(localFilePath, neoFileName)
            neo.foUdpFileReadFromETXSD(neoFileName, localFilePath, neoFileName)
        End If
        _busy = False

        ' Nothing is returned when no name matched the type; in that case no handlers are hooked
        ' and no transfer is requested.
        Return neoPath
    End Function
    ''' <summary>
    ''' Analiza un archivo PA_CVT
    ''' </summary>
    ''' <param name="paLogFilename">Fichero con las entradas del PA_CVT</param>
    ''' <returns>Una colección de entradas logRec (activos)</returns>
    Private Function foDecodePaLog(paLogFilename As String) As Collection
        Dim foLogRecord As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY
        Dim sr As StreamReader = Nothing
        Dim fileLine As String = String.Empty
        Dim findex As Integer = 0

        Dim logCollection As New Collection
        ' A missing file gives an empty Collection instead of an error.
        If File.Exists(paLogFilename) Then
            sr = New StreamReader(paLogFilename)
            Try
            Do
                fileLine = sr.ReadLine

                If fileLine Is Nothing Then
                    'eof
                    Exit Do
                End If
                ' A kept line must split on "." into exactly three parts: date, text and a third
                ' part that is not used. A line whose text contains a dot gives more parts and is
                ' skipped.
                Dim fields As String() = fileLine.Split(".")
                If fields.Length = 3 Then
                    Dim sdate As String = fields(0)
                    Dim fecha As DateTime
                    ' The date must use an English month abbreviation, a numeric day, a four-digit
                    ' year and a 24-hour time, read with the invariant culture. Otherwise the
                    ' entry is kept with a DateTime of zero ticks.
                    If DateTime.TryParseExact(sdate,
                                      {"MMM/d/yyyy HH:mm:ss",
                                       "MMM/dd/yyyy HH:mm:ss"},
                                    CultureInfo.InvariantCulture,
                                DateTimeStyles.None, fecha) Then
                        foLogRecord.fecha = fecha
                    Else
                        foLogRecord.fecha = New DateTime(0)
                    End If

                    ' The index counts accepted lines only, starting at 1, and every entry is
                    ' stored as active with code 0.
                    findex += 1
                    foLogRecord.active = True
                    foLogRecord.code = 0

                    foLogRecord.index = findex
                    foLogRecord.text = fields(1)

                    logCollection.Add(foLogRecord)
                End If

            Loop
            Finally
                ' Finally closes the reader even when reading throws.
                sr.Close()
            End Try

        End If

        Return logCollection
    End Function
    ''' <summary>
    ''' Convierte un fichero LOGxxx.BIN -> List(Of Log)
    ''' </summary>
    ''' <returns>Collection(Of Log)</returns>
    Private Function Logfile2list() As Collection
        ' Decodes the file named by logFile into _log with the decoder for _logType, renumbers
        ' entries 1 to n in decoded order, sorts them newest first and returns LogRecord copies.
        ' FileTransferOk relies on the _log this leaves behind.
        Dim logfilename As String = logFile
        Dim collRecords As Collection = Nothing
        ' A separate device object is created only to use its binary decoder, and it is disposed
        ' once decoding is over.
        Dim neo240 As New MELDAREL.Device.NEO240EN
        ' A Nothing name or a missing file leaves collRecords Nothing, which clears _log below.
        If logfilename Is Nothing Then _log = Nothing

        If Not logfilename Is Nothing And System.IO.File.Exists(logfilename) Then
            '' Detectamos que tipo de log se quiere descargar
            If _logType = logType.LOG_TYPE_PA Then
                '' procesamos un log distinto
                collRecords = foDecodePaLog(logfilename)
            Else
                collRecords = neo240.foLogDecode(logfilename)
            End If
        End If
        If Not collRecords Is Nothing Then
            _log = New List(Of LogEntry)
            For i As Integer = 1 To collRecords.Count
                '' pasamos de Collection a List(Of Log)
                Dim a As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY = collRecords.Item(i)
                Dim l As New LogEntry(a)
                l.color = 0
                l.netAddress = _neoNetAddress
                l.device = _neoDeviceName
                '' en la nueva versión del log no tiene sentido este campo
                '' ya que en vez del tipo de incidencia se incluyen todas disponibles en memoria
                l.index = i
                _log.Add(l)
            Next

        Else
            _log = Nothing
        End If

        neo240.Dispose()
        neo240 = Nothing

        '' ordenamos por fecha
        If Not IsNothing(_log) Then
            ' Sort uses LogEntry.CompareTo: newest date first, and for equal dates the higher
            ' index first. Two entries in the same second with indexes 4 and 9 end up as 9 then 4.
            _log.Sort()
        End If
        Dim cll As New Collection
        If Not _log Is Nothing Then
            For Each l As LogEntry In _log
                cll.Add(LogEntry2LogRecord(l))
            Next
        End If
        Return cll
    End Function

    ''' <summary>
    ''' Decodes the given file with the device's binary decoder regardless of _logType. It keeps
    ''' each entry's own index and the decoded order without sorting, and replaces _log but leaves
    ''' logFile unchanged.
    ''' </summary>
    Public Function Logfile2list(logfilename As String) As Collection
        Dim collRecords As Collection = Nothing
        Dim neo240 As New MELDAREL.Device.NEO240EN
        If logfilename Is Nothing Then _log = Nothing

        If Not logfilename Is Nothing And IO.File.Exists(logfilename) Then
            collRecords = neo240.foLogDecode(logfilename)
        End If
        If Not collRecords Is Nothing Then
            _log = New List(Of LogEntry)
            For i As Integer = 1 To collRecords.Count
                '' pasamos de Collection a List(Of Log)
                Dim a As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY = collRecords.Item(i)
                Dim l As New LogEntry(a)
                l.color = 0
                l.netAddress = _neoNetAddress
                l.device = _neoDeviceName
                _log.Add(l)
                l = Nothing
            Next
        Else
            _log = Nothing
        End If
        neo240.Dispose()
        neo240 = Nothing

        Dim cll As New Collection
        If Not _log Is Nothing Then
            For Each l As LogEntry In _log
                cll.Add(LogEntry2LogRecord(l))
            Next
        End If
        Return cll

    End Function
    ''' <summary>
    ''' Formats a binary log file straight from the decoder without touching _log. Each line holds a
    ''' three-digit position number, the date in the current culture's default format and the text.
    ''' </summary>
    Private Function LogFile2Txt(logFileName As String, Optional ByVal file As String = "") As String

        Dim records As Collection = Nothing
        Dim neo240 As New MELDAREL.Device.NEO240EN
        Dim LogRecord As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY
        Dim s As String = ""

        If logFileName Is Nothing Then s = ""

        If Not logFileName Is Nothing And IO.File.Exists(logFileName) Then
            records = neo240.foLogDecode(logFileName)
        End If
        If Not records Is Nothing Then
            For i As Integer = 1 To records.Count
                LogRecord = records.Item(i)
                s = s & i.ToString("000") & " , " &
                LogRecord.fecha.ToString & " , " &
                LogRecord.text & vbCrLf
            Next
        Else
            s = ""
        End If
        neo240.Dispose()
        neo240 = Nothing
        If Not file.Equals("") Then
            Using sw As New StreamWriter(file)
                sw.Write(s)
                sw.Flush()
                sw.Close()
            End Using

        End If
        Return s

    End Function


#Region "Events"
    Private Sub FileTransferOk()

        ' Drops a re-entrant notification while the decode is running. When decoding fails,
        ' FileDownloadError is raised instead of FileDownloadFinished.
        Static bInProgress As Boolean = False
        If (bInProgress) Then Exit Sub
        bInProgress = True
        Try
            ' The returned Collection is discarded. What matters is _log, which the log property
            ' and the exports read after FileDownloadFinished.
            Logfile2list()

            RaiseEvent FileDownloadFinished()

        Catch ex As Exception
            RaiseEvent FileDownloadError()
        Finally
            bInProgress = False
        End Try

    End Sub

    Private Sub FileTransferKo()
        ' Each handler has its own per-instance flag, so the same notification raised again from
        ' inside a subscriber is dropped.
        Static bInProgress As Boolean = False
        If (bInProgress) Then Exit Sub
        bInProgress = True
        RaiseEvent FileDownloadError()
        bInProgress = False
    End Sub

    Private Sub FileTransferAborted()
        Static bInProgress As Boolean = False
        If (bInProgress) Then Exit Sub
        bInProgress = True
        RaiseEvent FileDownloadAborted()
        bInProgress = False
    End Sub

    Private Sub FileTransferDenied()
        Static bInProgress As Boolean = False
        If (bInProgress) Then Exit Sub
        bInProgress = True
        RaiseEvent FileDownloadDenied()
        bInProgress = False
    End Sub
#End Region

    ''' <summary>
    ''' Copies field by field into a new LogRecord, so the record holds its own copies of the
    ''' values.
    ''' </summary>
    Private Function LogEntry2LogRecord(l As LogEntry) As LogRecord
        Dim x As New LogRecord
        x.active = l.active
        x.code = l.code
        x.fecha = l.fecha
        x.index = l.index
        x.text = l.text
        x.color = l.color
        x.netAddress = l.netAddress
        x.device = l.device
        Return x
    End Function
    Private Function LogRecord2LogEntry(l As LogRecord) As LogEntry
        ' Builds a new entry through the full constructor, the only way to set fecha, active and
        ' code, whose setters are private.
        Return New LogEntry(l.fecha, l.active, l.code, l.index, l.text, l.color, l.netAddress, l.device)
    End Function
    ''' <summary>
    ''' Transforma una lista de logs a una colección de registros de log.
    ''' </summary>
    ''' <param name="l">Lista de logs.</param>
    ''' <returns>Colección de logRecords.</returns>
    Private Function ListLogEntry2CollectionLogRecord(l As List(Of LogEntry)) As Collection
        Dim c As New Collection
        If Not IsNothing(l) Then
            For Each le As LogEntry In l
                c.Add(LogEntry2LogRecord(le))
            Next
        End If
        Return c
    End Function
    ''' <summary>
    ''' Transforma una colección de registros de log en una lista de logs.
    ''' </summary>
    ''' <param name="c">Colección de logRecords.</param>
    ''' <returns>Lista de Logs.</returns>
    Private Function CollectionLogRecord2ListLogEntry(c As Collection) As List(Of LogEntry)
        Dim l As New List(Of LogEntry)
        ' A typed loop: an item that isn't a LogRecord raises InvalidCastException, and a Nothing
        ' collection is not accepted.
        For Each r As LogRecord In c
            l.Add(LogRecord2LogEntry(r))
        Next
        Return l
    End Function

    ''' <summary>
    ''' Entrada de un log.
    ''' </summary>
    Public Class LogEntry
        Implements IComparable(Of LogEntry), IComparer(Of LogEntry)

        ''' <summary>
        ''' Compare reads these fields directly. fecha, active and code can only be set through a
        ''' constructor, while index, color, device, netAddress and text stay writable for the
        ''' loaders.
        ''' </summary>
        Private _fecha As DateTime
        Private _active As Boolean
        Private _code As UShort
        Private _index As UShort
        Private _text As String
        Private _color As Integer
        Private _device As String
        Private _netAddress As String

        Public Property fecha As DateTime
            Get
                Return _fecha
            End Get
            Private Set(value As DateTime)
                _fecha = value
            End Set
        End Property

        Public Property active As Boolean
            Get
                Return _active
            End Get
            Private Set(value As Boolean)
                _active = value
            End Set
        End Property

        Public Property code As UShort
            Get
                Return _code
            End Get
            Private Set(value As UShort)
                _code = value
            End Set
        End Property

        Public Property index As UShort
            Get
                Return _index
            End Get
            Set(value As UShort)
                _index = value
            End Set
        End Property

        Public Property color As Integer
            Get
                Return _color
            End Get
            Set(value As Integer)
                _color = value
            End Set
        End Property

        Public Property device As String
            Get
                Return _device
            End Get
            Set(value As String)
                _device = value
            End Set
        End Property

        Public Property netAddress As String
            Get
                Return _netAddress
            End Get
            Set(value As String)
                _netAddress = value
            End Set
        End Property

        Public Property text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
            End Set
        End Property

        Public Sub New(fecha As DateTime, active As Boolean, code As UShort, index As UShort,
                       text As String, color As Integer, netAddress As String, device As String)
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
        ''' Conversion from a decoded device record sets date, flag, code, index and text. color
        ''' stays 0, and device and netAddress stay Nothing until the loader fills them.
        ''' </summary>
        Public Sub New(l As MELDAREL.Device.NEO240EN.stNEO_LOG_ENTRY)
            _fecha = l.fecha
            _active = l.active
            _code = l.code
            _index = l.index
            _text = l.text
        End Sub

        Public Function CompareTo(other As LogEntry) As Integer Implements IComparable(Of LogEntry).CompareTo
            Return Compare(Me, other)
        End Function

        ''' <summary>
        ''' Orders newest first: a later fecha gives -1 by negating DateTime.CompareTo, and for
        ''' equal dates the higher index sorts first. Equal date and index give 0.
        ''' </summary>
        Public Function Compare(x As LogEntry, y As LogEntry) As Integer Implements IComparer(Of LogEntry).Compare
            Dim result As Integer
            If x._fecha = y._fecha Then
                If x._index > y._index Then
                    result = -1
                ElseIf x._index < y._index Then
                    result = 1
                Else
                    result = 0
                End If
            Else
                result = x._fecha.CompareTo(y._fecha) * -1
            End If
            Return result
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Equality follows the ordering, so two entries with the same date and index are equal
            ' even when their text differs.
            Return CompareTo(CType(obj, LogEntry)) = 0
        End Function

        Public Overrides Function ToString() As String
            Return _fecha.ToString & ", " & _text.ToString
        End Function
    End Class

End Class

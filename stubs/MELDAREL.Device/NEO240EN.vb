' Stand-in for the maker's device library MELDAREL.Device.NEO240EN (NEO controllers and
' extensions), which can't be had. Only the members the program calls; see README.
' Each instance keeps one unit's configuration (NeoConfig) in memory. Offline, the setters change
' only that memory; online, they also send it to the unit stand-in (stubs/NEOUnit), which keeps it
' on its "SD card" folder. Link to the unit: UDP datagrams "NDEV" + op + data (see UnitLink.vb).
Imports System.Threading

Namespace MELDAREL.Device
    <Serializable()>
    Partial Public Class NEO240EN
        Implements IDisposable, Runtime.Serialization.ISerializable

        ''' <summary>The configuration of the unit (offline: the project's values).</summary>
        Public NeoConfig As sNEO240EN_NEO_CONFIG
        Public ReadOnly Property FileTransferStatus As New sFILE_TRANSFER_STATUS
        Public Property NEOLDAWorkingPath As String = IO.Path.GetTempPath()
        Public Property disableVAEventsRestrictions As Boolean
        Public ReadOnly Property UnderSimeControl As Boolean = False
        Public ReadOnly Property Updating As Boolean
            Get
                Return _uploading
            End Get
        End Property

        Public Event data_On_Date()
        Public Event device_reset_occurred()
        Public Event evUploadOfflineValuesFinished()
        Public Event evUploadOfflineValuesAborted()
        Public Event evUploadOfflineValuesError()
        Public Event evUploadOfflineValuesEMG()
        Public Event evUploadOfflineValuesConnectionLost()
        Public Event evUploadOfflineValuesOnDateTimeout()
        Public Event evUploadOfflineValuesModelMismatch()
        Public Event evUploadOfflineValuesFirmwareVersionUnknown()
        Public Event evUploadOfflineValuesEtxFirmwareVersionNoCompatible(deviceEtxFw As UInt16)
        Public Event evUploadOfflineValuesFirmwareErrorFlexnet()

        Private ReadOnly _model As NEO_DEVICE_MODELS
        Private Shared _uiSync As SynchronizationContext
        Private _sync As SynchronizationContext = fUiSync()
        Private _online As Boolean
        Private _onDate As Boolean
        Private _offlineCopy As Byte()          ' project values kept while online
        Private _uploading As Boolean
        Private _uploadProgress As Integer
        Private _uploadMessage As String = String.Empty
        Private _updateLog As New Dictionary(Of String, sUPDATING_ITEM_RESULT)

        Public Sub New()
            Me.New(NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060, False)
        End Sub

        Public Sub New(model As NEO_DEVICE_MODELS, isNeoPlus As Boolean)
            _model = model
            pSetDefaultOfflineValues()
        End Sub

        ''' <summary>The project file (BinaryFormatter) keeps the model and the configuration, as the unit's config file.</summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            _model = CType(info.GetInt32("model"), NEO_DEVICE_MODELS)
            NeoConfig = fDeserialize(CType(info.GetValue("config", GetType(Byte())), Byte()))
        End Sub

        Public Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext) Implements Runtime.Serialization.ISerializable.GetObjectData
            info.AddValue("model", CInt(_model))
            info.AddValue("config", fbSerialize(NeoConfig))
        End Sub

        ''' <summary>The UI thread's context; an instance read from a project file on another thread takes it too, or, when
        ''' none was made on the UI thread before, takes it when the program sets it on line (pSetOnline, on the UI thread).</summary>
        Private Shared Function fUiSync() As SynchronizationContext
            If SynchronizationContext.Current IsNot Nothing Then _uiSync = SynchronizationContext.Current
            Return _uiSync
        End Function

#Region "Results"
        Friend Shared Function Result(state As Integer) As Collection
            Dim c As New Collection
            c.Add(state, "state")
            Return c
        End Function

        ''' <summary>Raises an event on the thread that created this instance (the UI), when it has one.</summary>
        Private Sub Raise(a As Action)
            If _sync Is Nothing Then a() Else _sync.Post(Sub(o) a(), Nothing)
        End Sub
#End Region

#Region "Connection and on-line state"
        Public ReadOnly Property Online As Boolean
            Get
                Return _online
            End Get
        End Property

        ''' <summary>True when the values are up to date: off line always, on line once read from the unit.</summary>
        Public Function OnDate(Optional version As NEO_DATA_VERSIONS = NEO_DATA_VERSIONS.ALL) As Boolean
            Return Not _online OrElse (_onDate AndAlso Connected)
        End Function

        Public Function get_OnDate(version As NEO_DATA_VERSIONS) As Boolean
            Return OnDate(version)
        End Function

        Public ReadOnly Property ApVer As String
            Get
                Return If(Connected, _unitFw, String.Empty)
            End Get
        End Property

        ''' <summary>Firmware version of the unit as a number (3.04 = 304); 0 while not connected.</summary>
        Public ReadOnly Property EtxFwVer As UInt16
            Get
                If Not Connected Then Return 0
                Return fiVersionNumber(_unitFw)
            End Get
        End Property

        ''' <summary>The model name the unit reports (as in its discovery reply, e.g. NEO8060+).</summary>
        Public ReadOnly Property RemoteModelString As String
            Get
                Return If(Connected, _unitModelName, String.Empty)
            End Get
        End Property

        ''' <summary>"8060-3.04" gives 304.</summary>
        Friend Shared Function fiVersionNumber(apVer As String) As UInt16
            Dim v As Double
            If apVer Is Nothing Then Return 0
            Dim s As String = apVer.Substring(apVer.LastIndexOf("-"c) + 1)
            If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then Return CUShort(Math.Round(v * 100))
            Return 0
        End Function

        Private Shared ReadOnly MODEL_TAGS As String() = {"", "8060", "8250", "8120", "8060S", "4250", "4500", "4500L", "4250L"}

        ''' <summary>Model from a firmware version text "tag-version" (e.g. "8250-3.04").</summary>
        Public Shared Function foGetNeoModelCodeFromApVer(apVer As String, ByRef model As NEO_DEVICE_MODELS) As Collection
            Dim i As Integer = If(apVer Is Nothing OrElse Not apVer.Contains("-"), -1, Array.IndexOf(MODEL_TAGS, apVer.Substring(0, apVer.IndexOf("-"c))))
            If i <= 0 Then Return Result(NEO_RESULT.FAILED)
            model = CType(i, NEO_DEVICE_MODELS)
            Return Result(NEO_RESULT.OK)
        End Function

        Public Function foConnect(ip As String, port As Integer, unused As Boolean, tag As String) As Collection
            Dim addr As Net.IPAddress = Nothing
            If Not Net.IPAddress.TryParse(ip, addr) OrElse port <= 0 OrElse port > 65535 Then Return Result(NEO_RESULT.CONN_ERR)
            pOpenLink(New Net.IPEndPoint(addr, port), tag)
            Return Result(NEO_RESULT.OK)
        End Function

        ''' <summary>Goes on line. With update, uploads these (offline) values to the unit, else reads the unit's.</summary>
        Public Function pSetOnline(Optional update As Boolean = False, Optional etxFwMin As Integer = 0, Optional unused As Integer = 0, Optional etxFwExpected As Integer = 0) As Collection
            If _link Is Nothing Then Return Result(NEO_RESULT.CONN_ERR)
            If _sync Is Nothing Then _sync = fUiSync()
            If Not _online Then _offlineCopy = fbSerialize(NeoConfig)
            _online = True
            If update Then
                If Not Connected Then Return Result(NEO_RESULT.CONN_ERR)
                _updateLog.Clear()
                _uploading = True
                _uploadProgress = 0
                Dim t As New Thread(Sub() pUploadOfflineValues(etxFwMin)) With {.IsBackground = True}
                t.Start()
            Else
                _onDate = False
            End If
            Return Result(NEO_RESULT.OK)
        End Function

        ''' <summary>Goes off line. The values read from the unit stay the project's when they are on date (the program
        ''' warns before unlinking or saving data that is not) or with copyOn2Off; else the project's own come back.</summary>
        Public Sub pSetOffline(Optional copyOn2Off As Boolean = False)
            If _online AndAlso Not copyOn2Off AndAlso Not _onDate AndAlso _offlineCopy IsNot Nothing Then NeoConfig = fDeserialize(_offlineCopy)
            _online = False
            _onDate = False
            _offlineCopy = Nothing
        End Sub

        Public Sub pClose()
            pSetOffline(True)
            pCloseLink()
        End Sub

        Public Function fiUpdatingProgress(ByRef message As String) As Integer
            message = _uploadMessage
            Return _uploadProgress
        End Function

        Public Function foGetUpdateLog() As Dictionary(Of String, sUPDATING_ITEM_RESULT)
            Return New Dictionary(Of String, sUPDATING_ITEM_RESULT)(_updateLog)
        End Function

        Private Sub pUploadOfflineValues(etxFwMin As Integer)
            Try
                If _unitModel <> CInt(NeoConfig.deviceInfo.modelCode) Then
                    Raise(Sub() RaiseEvent evUploadOfflineValuesModelMismatch())
                ElseIf EtxFwVer = 0 Then
                    Raise(Sub() RaiseEvent evUploadOfflineValuesFirmwareVersionUnknown())
                ElseIf EtxFwVer < etxFwMin Then
                    Dim fw As UInt16 = EtxFwVer
                    Raise(Sub() RaiseEvent evUploadOfflineValuesEtxFirmwareVersionNoCompatible(fw))
                ElseIf NeoConfig.systemStatus.EMG_Active Then
                    Raise(Sub() RaiseEvent evUploadOfflineValuesEMG())
                Else
                    _uploadMessage = eUPDATING_ITEMS.config.ToString
                    Dim data As Byte() = fbSerialize(NeoConfig)
                    Dim st As Byte = pWriteRemote(CONFIG_FILE, data, Sub(p) _uploadProgress = p)
                    If st = ST_OK Then
                        _onDate = False     ' read back: the values sent, with the unit's own identity (firmware, serial, MAC)
                        Raise(Sub() RaiseEvent evUploadOfflineValuesFinished())
                    ElseIf Not Connected Then
                        Raise(Sub() RaiseEvent evUploadOfflineValuesConnectionLost())
                    Else
                        _updateLog(eUPDATING_ITEMS.config.ToString) = New sUPDATING_ITEM_RESULT With {.item = eUPDATING_ITEMS.config, .result = Result(NEO_RESULT.FAILED)}
                        Raise(Sub() RaiseEvent evUploadOfflineValuesError())
                    End If
                End If
            Finally
                _uploading = False
            End Try
        End Sub

        ''' <summary>Reads the unit's configuration into NeoConfig (the link thread calls it once connected).</summary>
        Private Sub pReadOnlineValues()
            Dim changes As Integer = _changes
            Dim data As Byte() = pReadRemote(CONFIG_FILE, Nothing)
            Dim cfg As sNEO240EN_NEO_CONFIG
            If data IsNot Nothing AndAlso data.Length > 0 Then
                cfg = fDeserialize(data)
            Else
                ' A unit never configured: its factory values, at the address it answers on.
                cfg = fDefaultConfig(CType(_unitModel, NEO_DEVICE_MODELS))
                cfg.ethConfig.ip = _linkAddress
            End If
            cfg.deviceInfo.serial = _unitSerial
            cfg.deviceInfo.ap_ver = _unitFw
            cfg.deviceInfo.etxFwVer = fiVersionNumber(_unitFw)
            cfg.deviceInfo.mac = fbParseMac(_unitMac)
            cfg.deviceInfo.modelo = _unitModelName
            If changes <> _changes Then Return     ' a setter ran meanwhile: read again, so its change is not lost
            NeoConfig = cfg
            _onDate = True
            Raise(Sub() RaiseEvent data_On_Date())
        End Sub

        Public Sub foGetNeoData(version As NEO_DATA_VERSIONS)
            If _online Then _onDate = False
        End Sub

        Public Sub SetParameterSyncEnable(version As NEO_DATA_VERSIONS, enable As Boolean)
        End Sub

        Public Sub foSetUdpClientRuntimeMode(enable As Boolean)
        End Sub

        Public Sub pSetLanguage(language As String)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            pCloseLink()
        End Sub
#End Region

#Region "Offline values"
        ''' <summary>Sets the factory values of this instance's model as the (offline) configuration; a project
        ''' being opened (a = False) keeps its own configuration.</summary>
        Public Sub pSetDefaultOfflineValues(Optional a As Boolean = True, Optional b As Boolean = True, Optional c As Boolean = True, Optional etxFw As Integer = 0)
            If a OrElse NeoConfig.deviceInfo.outputsCount = 0 Then NeoConfig = fDefaultConfig(_model)
            If etxFw > 0 Then NeoConfig.deviceInfo.etxFwVer = CUShort(etxFw)
        End Sub

        Friend Shared Function fiOutputsCount(model As NEO_DEVICE_MODELS) As Integer
            Select Case model
                Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250_L
                    Return 4
                Case Else
                    Return 8
            End Select
        End Function

        Friend Const SOURCES_COUNT As Integer = 8
        Friend Const GPIO_COUNT As Integer = 8
        Friend Const EQ_BARS As Integer = 10

        Friend Shared Function fDefaultConfig(model As NEO_DEVICE_MODELS) As sNEO240EN_NEO_CONFIG
            Dim n As Integer = fiOutputsCount(model)
            Dim c As New sNEO240EN_NEO_CONFIG
            With c.deviceInfo
                .modelCode = model
                .modelo = model.ToString
                .serial = String.Empty
                .place = String.Empty
                .ap_ver = String.Empty
                .so_ver = String.Empty
                .mac = New Byte(5) {}
                .outputsCount = CByte(n)
                .passL2 = String.Empty
                .passL3 = String.Empty
                .ScreenSaver.hiLevel = 100
                .ScreenSaver.loLevel = 10
                .masterBkpConfig.MainMasterIP = New Byte(3) {}
                .masterBkpConfig.BackupMasterIP = New Byte(3) {}
            End With
            c.serialPorts.PA.stopBits = SERIAL_STOP_BITS.ONE
            c.serialPorts.VA.stopBits = SERIAL_STOP_BITS.ONE
            c.ethConfig = New sNEO240EN_ETHERNET_CONFIG With {.ip = {192, 168, 1, 100}, .mask = {255, 255, 255, 0}, .gateway = {192, 168, 1, 1}, .dns = {192, 168, 1, 1}, .vlan_datos = 1, .vlan_audio = 1}
            c.eci.zonalEnable = New Boolean(n - 1) {}
            c.eci.zonalFltEnable = New Boolean(n - 1) {}
            c.eci.zonalNCMode = New Boolean(n - 1) {}
            c.eci.Zx_status = New ECI_FAULT_STATUS(n - 1) {}
            c.eci.Zx_values = New Boolean(n - 1) {}
            c.zm.zones = New sT_ZONE_STATUS(n - 1) {}
            c.zm.outputs = New sT_OUTPUT_STATUS(n - 1) {}
            c.zm_ex.outputs = New sT_EX_OUTPUT_STATUS(n - 1) {}
            c.adau.outProc = New sNEO240EN_OUT_CHANNEL_CONFIG(n - 1) {}
            c.adau.outputDelay.valueMs = New Byte(n - 1) {}
            c.lineSupervisor.eol = New sNEO240EN_EOL(n - 1) {}
            c.ioPins.ov = New sNEO240EN_OV(n - 1) {}
            For i As Integer = 0 To n - 1
                c.zm.zones(i) = New sT_ZONE_STATUS With {.id = CUShort(i + 1), .name = "Z" & (i + 1).ToString("00"), .desc = String.Empty, .size = 1, .source = 0}
                c.zm.outputs(i) = New sT_OUTPUT_STATUS With {.id = CUShort(i + 1), .name = "O" & (i + 1).ToString("00"), .desc = String.Empty, .zone = CUShort(i + 1)}
                c.zm_ex.outputs(i) = New sT_EX_OUTPUT_STATUS With {.localId = CByte(i + 1), .zone_id = CUShort(i + 1)}
                c.adau.outProc(i).eq_bar = fDefaultEq()
                c.ioPins.ov(i) = New sNEO240EN_OV With {.zoneId = CUShort(i + 1), .actions = New UShort() {}}
            Next
            c.zm.sources = New sT_SOURCE_STATUS(SOURCES_COUNT - 1) {}
            c.zm_ex.liveSources = New sT_LIVE_SOURCE(SOURCES_COUNT - 1) {}
            c.adau.inProc = New sNEO240EN_IN_CHANNEL_CONFIG(SOURCES_COUNT - 1) {}
            For i As Integer = 0 To SOURCES_COUNT - 1
                c.zm.sources(i) = New sT_SOURCE_STATUS With {.id = CByte(i + 1), .name = "S" & (i + 1).ToString("00"), .desc = String.Empty}
                c.zm_ex.liveSources(i) = New sT_LIVE_SOURCE With {.name = c.zm.sources(i).name}
                c.adau.inProc(i).eq_bar = fDefaultEq()
            Next
            c.zm.sources_cn = New sT_SOURCE_CN_STATUS() {}
            c.zm.groups = New stGROUP_CONFIG() {}
            c.zm.cnBroadcast.disabledSources = New Byte() {}
            With c.ampSupervisionConfig
                .chEnable = New Boolean(n - 1) {}
                .lineAbModeEnable = New Boolean(n - 1) {}
                .lineClassAModeEnable = New Boolean(n - 1) {}
                .lineProtectEnable = New Boolean(n - 1) {}
                .lineZmeasEnable = New Boolean(n - 1) {}
                .zCalibrationState = New Byte(n - 1) {}
                .zNominal = New UShort(n - 1) {}
                .zNominalA = New UShort(n - 1) {}
                .zNominalB = New UShort(n - 1) {}
                .zLowerTolerance = 20
                .zUpperTolerance = 20
                .zHWMin = 4
                .zHWMax = 2000
            End With
            c.ioPins.gpio = New sNEO240EN_GPIO(GPIO_COUNT - 1) {}
            c.events = New sNEO240EN_EVENTS_STATUS With {.aInstalled = New sT_ACTION() {}, .cInstalled = New sT_CONDITION() {}, .eInstalled = New sT_EVENT() {}, .tInstalled = New sT_TRIGGER() {}, .cActive = New Byte() {}, .tActive = New String() {}}
            c.presets = New sT_PRESET() {}
            c.audioRecords = New sT_AUDIO_RECORD() {}
            c.flexnetSlaves = New sNEO240EN_FLEXNET_SLAVE() {}
            c.vcc = New sNEO240EN_VCC() {}
            c.zalrovio = New sNEO240EN_ZALROVIO With {.busConfiguredMode = ZALROVIO_BUS_MODES.AUTO_DETECTION, .devices = New sNEO240EN_ZALROVIO_DEVICE() {}, .devicesV2 = New sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO() {}, .discovered = New sNEO240EN_ZALROVIO_DISCOVERED() {}}
            c.acsinetConfig = New stACSINET_CONFIG With {.domainName = String.Empty, .concurrency = 1, .senderUIDList = New UInteger(127) {}, .senderCfgFlagsList = New Byte(127) {}}
            c.acsinetRuntime.acsinetSenderStatusList = New stACSINET_SENDER_STATUS() {}
            c.reles = New Boolean(n - 1) {}     ' one relay per override output (ioPins.ov)
            Return c
        End Function

        Private Shared Function fDefaultEq() As sNEO240EN_EQ_BAR()
            Dim eq(EQ_BARS - 1) As sNEO240EN_EQ_BAR
            For i As Integer = 0 To EQ_BARS - 1
                eq(i).freq = CUInt(31 * Math.Pow(2, i))
                eq(i).Q_Slope = 1.0F
            Next
            Return eq
        End Function

        ''' <summary>The configuration as bytes (gzip of XML): the unit's config file, backups, exports.</summary>
        Friend Shared Function fbSerialize(cfg As sNEO240EN_NEO_CONFIG) As Byte()
            Using ms As New IO.MemoryStream
                Using gz As New IO.Compression.GZipStream(ms, IO.Compression.CompressionMode.Compress)
                    CfgSerializer.Serialize(gz, cfg)
                End Using
                Return ms.ToArray()
            End Using
        End Function

        Friend Shared Function fDeserialize(data As Byte()) As sNEO240EN_NEO_CONFIG
            Using gz As New IO.Compression.GZipStream(New IO.MemoryStream(data), IO.Compression.CompressionMode.Decompress)
                Return CType(CfgSerializer.Deserialize(gz), sNEO240EN_NEO_CONFIG)
            End Using
        End Function

        Private Shared _cfgSerializer As Xml.Serialization.XmlSerializer
        Private Shared ReadOnly Property CfgSerializer As Xml.Serialization.XmlSerializer
            Get
                If _cfgSerializer Is Nothing Then _cfgSerializer = New Xml.Serialization.XmlSerializer(GetType(sNEO240EN_NEO_CONFIG))
                Return _cfgSerializer
            End Get
        End Property

        ''' <summary>Writes the whole configuration to a stream (e.g. to copy it to a backup controller).</summary>
        Public Function fbGetOfflineConfig(ByRef stream As IO.MemoryStream) As Boolean
            If stream Is Nothing Then stream = New IO.MemoryStream
            Dim b As Byte() = fbSerialize(NeoConfig)
            stream.SetLength(0)
            stream.Write(b, 0, b.Length)
            stream.Position = 0
            Return True
        End Function

        ''' <summary>Takes a configuration written by fbGetOfflineConfig, keeping this unit's own identity.</summary>
        Public Sub pCopyOnlineValuesToOfflineValues(stream As IO.MemoryStream)
            Dim own As sNEO240EN_DEVICE_INFO = NeoConfig.deviceInfo
            Dim eth As sNEO240EN_ETHERNET_CONFIG = NeoConfig.ethConfig
            NeoConfig = fDeserialize(stream.ToArray())
            NeoConfig.deviceInfo.serial = own.serial
            NeoConfig.deviceInfo.mac = own.mac
            NeoConfig.deviceInfo.masterBkpConfig = own.masterBkpConfig
            NeoConfig.ethConfig = eth
        End Sub

        Public Sub pConvertACSItoZALROVIO2()
            NeoConfig.zalrovio.busConfiguredMode = ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_ACSINET
        End Sub

        Private Shared Function fbParseMac(mac As String) As Byte()
            Dim b(5) As Byte
            If mac IsNot Nothing Then
                Dim p As String() = mac.Split(":"c, "-"c)
                For i As Integer = 0 To Math.Min(5, p.Length - 1)
                    Byte.TryParse(p(i), Globalization.NumberStyles.HexNumber, Nothing, b(i))
                Next
            End If
            Return b
        End Function
#End Region

    End Class
End Namespace

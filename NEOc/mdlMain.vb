Option Strict Off
Option Explicit On 

Imports System.ComponentModel
Imports System.Threading
Imports MELDAREL.eCloud
Imports log4net
Imports Microsoft.Win32

Partial Module mdlMain
    Friend Const cSHOW_WELCOME As Boolean = True ' Show or not Welcome banner
    Friend Const cBETA_VERSION As Boolean = False ' To enable NEOConsole Beta version
    Friend Const cBETA_VERSION_SUFFIX As String = "1" ' This will appear at the end of the version number
    ''' <summary>
    ''' Ten times shorter than the 100 used by the other retrieval timers.
    ''' </summary>
    Friend Const TMR_NEO_PA_MICS_DATA_RETRIEVAL As Integer = 10 ' Timer for Paging Access Mics configuration data retrieval

    Friend Const TMR_NEO_GPIO_DATA_RETRIEVAL As Integer = 100 ' Timer for GPIO configuration data retrieval
    Friend Const TMR_NEO_STATUS_INPUTS_DATA_RETRIEVAL As Integer = 100 ' Timer for Status Input configuration data retrieval
    Friend Const TMR_NEO_SPEAKER_LINES_DATA_RETRIEVAL As Integer = 100 ' Timer for Speaker Lines configuration data retrieval
    Friend Const TMR_NEO_INFO_DATA_RETRIEVAL As Integer = 100 ' Timer for Info configuration data retrieval
    Friend Const TMR_NEO_ACCESS_DATA_RETRIEVAL As Integer = 100 ' Timer for Access configuration data retrieval
    Friend Const TMR_NEO_PTT_CONFIG_DATA_RETRIEVAL As Integer = 100 ' Timer for PTT's configuration data retrieval
    Friend Const TMR_NEO_COBRANET_CONFIG_DATA_RETRIEVAL As Integer = 100 ' Timer for Cobranet config data retrieval
    Friend Const TMR_NEO_SCREENSAVER_CONFIG_DATA_RETRIEVAL As Integer = 100 ' Timer for Screensaver config data retrieval
    Friend Const TMR_NEO_VLAN_CONFIG_DATA_RETRIEVAL As Integer = 100 ' Timer for VLAN config data retrieval
    Friend Const TMR_NEO_PRIO_CONFIG_DATA_RETRIEVAL As Integer = 100 ' Timer for Priorities config data retrieval
    Friend Const TMR_NEO_LIVE_SOURCES_DATA_RETRIEVAL As Integer = 100 ' Timer for Live Sources config data retrieval
    Friend Const TMR_NEO_ADVANCED_DATA_RETRIEVAL As Integer = 100 ' Timer for Advanced config data retrieval
    Friend Const TMR_NEO_SERIAL_PORTS_DATA_RETRIEVAL As Integer = 100 ' Timer for Serial Port's configuration data retrieval
    Friend Const TMR_NEO_OUTPUTS_DELAYS_DATA_RETRIEVAL As Integer = 100 ' Timer for Outputs Delays config data retrieval
    Friend Const TMR_VA_CONFIG_GENERAL_DATA_RETRIEVAL As Integer = 100 ' Timer for configuration General info data retrieval
    Friend Const TMR_NEO_CHECK_FILE_TRANFER As Integer = 1000 ' Timer for checking if file transfer is still active
    Friend Const TMR_NEO_CHECK_FILE_TRANFER_TIMEOUT As Integer = 100 ' Timer for checking if file transfer is still active
    Friend Const TMR_NEO_PAZC_DATA_RETRIEVAL As Integer = 100 ' Timer for Paging Zones (CRCs) configuration data retrieval    
    ''' <summary>
    ''' Ten times the 100 used by TMR_NEO_OTHER_DATA_RETRIEVAL_TIMEOUT.
    ''' </summary>
    Friend Const TMR_NEO_ZONES_DATA_RETRIEVAL_TIMEOUT As Integer = 1000 ' Timer for Zones configuration data retrieval timeout
    Friend Const TMR_NEO_OTHER_DATA_RETRIEVAL_TIMEOUT As Integer = 100 ' Timer for Other configuration data retrieval timeout
    Private Const TMR_NEO_ON_DATE As Integer = 100
    Private Const TMR_NEO_EVENTS_DATA_RETRIEVAL As Integer = 100
    Private Const TMR_NEO_ZONES_DATA_RETRIEVAL As Integer = 100
    Private Const TMR_NEO_PRESETS_DATA_RETRIEVAL As Integer = 100
    Private Const TMR_CHECK_ONLINE_DEVICES As Integer = 100
    Private Const TMR_NEO_CHECK_FIRMWARE_UPDATE As Integer = 1000
    Private Const ONLINE_DEVICE_TIMEOUT As Integer = 10
    Private Const MAX_RECENT_PRJS As Integer = 10
    Public Const SPANISH_LANGUAGE As String = "es-ES"    ' Spanish language
    Public Const ENGLISH_LANGUAGE As String = "en-US"        ' English language
    Public Const FRENCH_LANGUAGE As String = "fr-FR"     ' French language
    Public Const GERMAN_LANGUAGE As String = "de-DE"     ' German language
    Public Const ITALIAN_LANGUAGE As String = "it-IT"        ' Italian language
    Public Const TURKISH_LANGUAGE As String = "tr-TR"        ' Turkish language
    Public Const SLOVAK_LANGUAGE As String = "sk-SK"     ' Slovak language
    Public Const RUSSIAN_LANGUAGE As String = "ru-RU"    ' Russian language

    ''' <summary>
    ''' Typed as Object, so indexing or looping over it is late-bound; ReadOnly fixes only the
    ''' reference, not the array's elements.
    ''' </summary>
    Public ReadOnly ARRAY_LANGUAGES As Object = {SPANISH_LANGUAGE, ENGLISH_LANGUAGE, FRENCH_LANGUAGE, GERMAN_LANGUAGE, ITALIAN_LANGUAGE, TURKISH_LANGUAGE, SLOVAK_LANGUAGE, RUSSIAN_LANGUAGE}

    ''' <summary>
    ''' In .NET custom formats "/" is the culture's date separator, so these can print "." or "-"
    ''' under some cultures unless an invariant culture is used.
    ''' </summary>
    Public Const DATE_DDMMYYYY As String = "dd/MM/yyyy"
    Public Const DATE_MMDDYYYY As String = "MM/dd/yyyy"
    Public Const DATE_YYYYMMDD As String = "yyyy/MM/dd"
    ''' <summary>
    ''' Day comes before month here, unlike the other year-first format.
    ''' </summary>
    Public Const DATE_YYYYDDMM As String = "yyyy/dd/MM"

    ' UDP port of the INTERCALL NEO DLL
    Public Const NEO_DLL_PORT_UDP As Integer = 60000

    ' Translate GPIO_X source from Trigger record to Doors in ECI
    Public Const TRIGGER_GPIO_ECI_NEO_OFFSET As Byte = 20
    Public Const TRIGGER_GPIO_ECI_PA_COMBO_OFFSET As Byte = 14

    ' EQ filters definition
    Public Const CH_EQ_FREQ_MIN As Integer = 3
    Public Const CH_EQ_FREQ_MAX As Integer = 20000
    ''' <summary>
    ''' Q is a Double with a lower bound of 0.01, so a Q of zero is out of range, while the upper
    ''' bound stays a whole 16.
    ''' </summary>
    Public Const CH_EQ_Q_MIN As Double = 0.01
    Public Const CH_EQ_Q_MAX As Integer = 16
    Public Const CH_EQ_GAIN_MIN As Integer = -10
    Public Const CH_EQ_GAIN_MAX As Integer = 10
    ''' <summary>
    ''' Coefficient limits are tied to CH_EQ_Q_MAX, so raising the Q ceiling also widens the
    ''' coefficient range, currently -16.0 to 16.0.
    ''' </summary>
    Public Const CH_EQ_COEF_MAX As Double = CH_EQ_Q_MAX
    Public Const CH_EQ_COEF_MIN As Double = -CH_EQ_Q_MAX

    ' Various
    Public Const MSG_EM As String = "EM"
    Public Const MSG_AL As String = "AL"
    Public Const MSG_EVAC As String = "EVAC"
    Public Const MSG_ALERT As String = "ALERT"

    ' Print Project
    Public Const TMP_PRINT_FILE As String = "printprj.txt"

    Public OPTIONS_TRIGGER_INPUTLEVEL_MAX As Integer = 0
    Public OPTIONS_TRIGGER_INPUTLEVEL_MIN As Integer = 100

    ''' <summary>
    ''' Assigning a new object to a WithEvents field moves its Handles-bound handlers to that object
    ''' and detaches them from the previous one.
    ''' </summary>
    Public WithEvents appDiscover As clsDiscover : Public WithEvents appGUI As clsNEOcGUI : Public appModel As clsProject

    ''' <summary>
    ''' Declared As Object, so these hold boxed UShort values and, with Option Strict Off, every
    ''' comparison or arithmetic on them is late-bound at run time.
    ''' </summary>
    Public ZALROVIO_TOTAL_DIRS As Object = CType(32, UShort)
    Public ZALROVIO_TOTAL_BUTTONS As Object = CType(64, UShort) '32 Buttons * 2 commands each one = 64

    Public TimeAutoUpdate As Boolean = False
    Friend neoDataUpdated As Boolean = False
    Friend neoUpdateZones As Boolean = False
    Private neoUpdatePresets As Boolean = False
    Friend neoUpdateEvents As Boolean = False
    Friend neoUpdateZALROVIOMics As Boolean = False
    Friend neoUpdateOther As Boolean = False
    Friend restarting As Boolean = False

#Region "Strings limits"

    ' Max name length and descriptions length
    Public Const cEM_MAX_ITEM_NAME_LENGTH As UShort = 31
    Public Const cEM_MAX_ITEM_DESC_LENGTH As UShort = 63
    Public Const cEM_MAX_TRIGGER_CMD_LENGTH As UShort = 64
    ''' <summary>
    ''' UDP action commands allow 54 characters, six fewer than the 60 allowed on 485.
    ''' </summary>
    Public Const cEM_MAX_ACTION_CMD_UDP_LENGTH As Integer = 54
    Public Const cEM_MAX_ACTION_CMD_485_LENGTH As Integer = 60
    Public Const cEM_MAX_CONDITION_EXPR_LENGTH As UShort = 64

    Public Const cMAX_AUDIO_RECORD_NAME_LENGTH As Short = 31
    Public Const cMAX_AUDIO_RECORD_DESC_LENGTH As Short = 31
    Public Const cMAX_NAME_LENGTH As Short = 32
    Public Const cMAX_DESC_LENGTH As Short = 64
    Public Const cMAX_PAZC_DESC_LENGTH As Short = 64
    Public Const cMAX_ZALROVIO_DESC_LENGTH As UShort = 64
    Public Const cMAX_ZALROVIO2_DESC_LENGTH As UShort = 32
    Public Const cMAX_NEO_PLACE_LENGTH As Integer = 30
    Public Const cMAX_NEO_SN_LENGTH As Integer = 8

#End Region

    ''' <summary>
    ''' None of these arrays has a size, so each is Nothing until assigned and indexing one earlier
    ''' throws.
    ''' </summary>
    Public COMBO_OPS_SYS_CTRL_MODELS() As String
    Public COMBO_OPS_SYS_CTRL_PLUS_MODELS() As String
    Public COMBO_OPS_SYS_EXT_MODELS() As String
    Public COMBO_OPS_SYS_EXT_PLUS_MODELS() As String
    Public DISCOVER_SYS_CTRL_MODELS() As String
    Public DISCOVER_SYS_CTRL_PLUS_MODELS() As String
    Public DISCOVER_SYS_EXT_MODELS() As String
    Public DISCOVER_SYS_EXT_PLUS_MODELS() As String
    Public COMBO_OPS_TRIGGERS_VA() As String
    Public COMBO_OPS_TRIGGERS_PA() As String
    Public COMBO_OPS_TRIGGER_SYS_STATUS_ARG1() As String
    Public COMBO_OPS_TRIGGER_SYS_STATUS_ARG2() As String
    Public COMBO_OPS_TRIGGER_EVENT_ARG2() As String
    Public COMBO_OPS_COMMAND_FORMAT() As String
    Public COMBO_OPS_TRIGGERS_DATE() As String
    Public COMBO_OPS_TRIGGERS_TIME() As String
    Public COMBO_OPS_WEEKDAYS() As String
    Public COMBO_OPS_TRIGGER_GPIO() As String
    Public COMBO_OPS_COMMAND_TYPE() As String
    Public COMBO_OPS_TRIGGER_COMMAND_TYPE_PA() As String
    Public COMBO_OPS_TRIGGER_COMMAND_TYPE_VA() As String
    Public COMBO_OPS_ACTION_COMMAND_TYPE_PA() As String
    Public COMBO_OPS_ACTION_COMMAND_TYPE_VA() As String
    Public COMBO_OPS_SOURCE_ZONE() As String
    Public COMBO_OPS_ACTIONS_VA() As String
    Public COMBO_OPS_ACTIONS_PA() As String
    Public COMBO_OPS_EVENT_STATUS() As String
    Public COMBO_OPS_EVENT_OVERRIDE() As String
    Public COMBO_OPS_YES_NO() As String
    Public COMBO_OPS_ENABLE_DISABLE() As String
    Public COMBO_OPS_ZALROVIO_DEVICE_MODELS_PA() As String
    Public COMBO_OPS_ZALROVIO_DEVICE_MODELS_VA() As String
    Public COMBO_OPS_ZALROVIO_BUS_MODE() As String
    Public COMBO_OPS_ZALROVIO2_DEVICE_MODELS() As String
    Public COMBO_OPS_GPIO_DIR() As String
    Public COMBO_OPS_ACCESS_CONTROL() As String
    Friend COMBO_OPS_SPK_LINES_IMP_SUP() As String
    Public COMBO_OPS_SPK_LINES_EOL_IN() As String
    ' Equalization filters combo: In and Out
    ' Each out is selected into a section
    Public COMBO_CH_IN_EQ_FILTERS() As String
    Public COMBO_CH_OUT_EQ_FILTERS() As String
    Public COMBO_EQ_FILTERS_VALUES() As Byte
    Public COMBO_ZONE_GROUP_TYPES() As String
    Public COMBO_ZONE_GROUP_VALUES() As Byte ' Same reference as GROUP_TYPES
    Public COMBO_OPS_RESET_ETHERNET_CONFIG() As String
    Public COMBO_OPS_COBRANET_BROADCAST() As String
    Public COMBO_OPS_SAMPLE_RATE() As String

    Public COMBO_OPS_SERIAL_PORT_BAUDRATE_PA() As String
    Public COMBO_OPS_SERIAL_PORT_BAUDRATE_VA() As String
    Public COMBO_OPS_SERIAL_PORT_PARITY() As String
    Public COMBO_OPS_SERIAL_PORT_STOPBITS() As String
    Public COMBO_OPS_SERIAL_PORT_MODE_PA() As String
    Public COMBO_OPS_SERIAL_PORT_MODE_VA() As String
    Public COMBO_OPS_STATUS_OUT_CONFIG() As String

    Public Language As String
    Public DateFormat As String ' For now, this will be the default NEOc date format. In a close release will be configurable

#Region "NEO languages"
    ' NEOc and NEO must share same languages descriptions
    Public RECENT_PRJS() As String

    ' Avaliable NEO controller descriptions will be able to change, depending on language
    Public NEO_CONTROLLER_LANG_DESCRIPTIONS As List(Of String)

    ' Avaliable NEO standalone descriptions will be able to change, depending on language
    Public NEO_STANDALONE_LANG_DESCRIPTIONS As List(Of String)

    ' Avaliable NEO extension descriptions will be able to change, depending on language
    Public NEO_EXTENSION_LANG_DESCRIPTIONS As List(Of String)

    ' All available lang descriptions: Controller/Standalone + Extensions
    Public NEO_LANG_DESCRIPTIONS As List(Of String)
#End Region

    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread, so a slow handler there delays the
    ''' interface and the other timers.
    ''' </summary>
    Friend tmrNEOEventsDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOPresetsDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOZonesDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOZoneGroups As System.Windows.Forms.Timer
    Friend tmrZalrovioDevsDataRetrieval As System.Windows.Forms.Timer
    ''' <summary>
    ''' A Mutex is owned by the thread that acquired it and must be released on that same thread.
    ''' </summary>
    Friend mutProcessingPaMics As System.Threading.Mutex
    Friend tmrNEOGpioDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOStatusInputsDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOSpeakerLinesDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOInfoDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOAccessDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOPttConfigDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOAdvancedDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOSerialPortsDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOCobranetDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOScreensaverDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOFlexNetDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOPrioConfig As System.Windows.Forms.Timer
    Friend tmrNEOLiveSources As System.Windows.Forms.Timer
    Friend tmrNEOOutputDelays As System.Windows.Forms.Timer
    Friend tmrPAZCdataRetrieval As System.Windows.Forms.Timer
    Friend tmrVAConfigGeneralDataRetrieval As System.Windows.Forms.Timer
    Friend tmrNEOonDate As System.Windows.Forms.Timer
    Friend tmrCheckOnlineDevices As System.Windows.Forms.Timer
    Friend tmrCheckCloudConnLost As System.Windows.Forms.Timer
    Friend tmrCheckFileTransfer As System.Windows.Forms.Timer
    Friend tmrCheckFirmwareUpdate As System.Windows.Forms.Timer
    Friend mutFileTransfer As System.Threading.Mutex
    Friend mutProcessingOther As System.Threading.Mutex
    Friend mutEquipment As System.Threading.Mutex

    Friend L4ToGrpcBridge As MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient
    Friend cloudMode As Boolean
    Friend cloudCred As String
    Friend cloudConnActive As Boolean
    Friend cloudConnEstablished As Boolean
    Friend cloudConnLost As Boolean
    ''' <summary>
    ''' A cancelled CancellationTokenSource cannot be reset, so a new instance is needed before any
    ''' further cancellable work.
    ''' </summary>
    Friend cloudCancellationSource As CancellationTokenSource

    Friend lastECloudFirebaseUserUid As String = String.Empty
    Friend cloudUserParentName As String = String.Empty
    Friend cloudCoreParentName As String = String.Empty
    Friend cloudUserRealName As String = String.Empty
    Friend dbEvacCloud As FireBaseClient.FireBaseRealTimeDataBase
    Private _firebaseLifecycleRequest As Long
    ''' <summary>
    ''' Starts as an already completed task, so awaiting it before any cleanup has been scheduled
    ''' returns at once instead of failing on Nothing.
    ''' </summary>
    Private _firebaseCleanupTask As Task = Task.CompletedTask
    ''' <summary>
    ''' ReadOnly keeps this lock object's reference fixed, so every SyncLock on it locks the same
    ''' instance.
    ''' </summary>
    Private ReadOnly _firebaseLifecycleSync As New Object()
    ''' <summary>
    ''' Initial and maximum count of 1 lets only one caller in at a time; unlike a SyncLock it can
    ''' be awaited and is not tied to a thread.
    ''' </summary>
    Private ReadOnly _firebaseLifecycleGate As New SemaphoreSlim(1, 1)
End Module

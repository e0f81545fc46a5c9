Option Strict Off
Option Explicit On

Imports System.Configuration
Imports System.Globalization
Imports System.Threading
Imports SR = NEOc.My.Resources.StringResources

' Arranque de la aplicación: Sub Main (StartupObject NEOc.mdlMain), inicialización de la
' configuración, tablas, objetos GUI, temporizadores y enlace de los eventos de clsNEOcGUI.
Partial Module mdlMain

    ''' <summary>
    ''' WinForms windows and the OpenFileDialog/SaveFileDialog created later need a single-threaded
    ''' apartment, so the thread running Main must be STA.
    ''' </summary>
    <STAThread>
    Public Sub Main()
        ' Both calls must come before any form or control exists.
        ' SetCompatibleTextRenderingDefault throws InvalidOperationException once a window has
        ' been created, and pInitApp creates several dialog forms.
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        ' All of pInitApp runs before the login dialog is built. The start form is therefore
        ' created after the thread culture is set, and its resource strings load in the configured
        ' language.
        pInitApp()

        ' Login: Cancelar termina la aplicación
        clsNEOcGUI.frmStart = New clsFrmStart
        ' Any result other than OK returns from Main without starting a message loop, so the
        ' process ends. The timers built in pInitApp were never enabled, and the main windows are
        ' never created.
        If clsNEOcGUI.frmStart.ShowDialog() <> DialogResult.OK Then Return
        ' ShowDialog hides a modal form but does not dispose it. Its controls and properties can
        ' still be read here, and again on the ShowCurrentUserAndProfile line below.
        With clsNEOcGUI.frmStart
            cloudMode = .CloudModeOn
            cloudCred = .tbxPass.Text
            ' CType throws InvalidCastException unless the login step left
            ' My.User.CurrentPrincipal holding an object that implements clsIPrincipal, so a
            ' successful login must install such a principal.
            clsNEOcGUI.currentProfile = CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole()
            ' Screen.FromRectangle picks the monitor that holds the largest part of the login
            ' dialog's bounds, and that monitor is stored for the session.
            clsNEOcGUI.StartScreen = Screen.FromRectangle(.Bounds)
        End With

        ' The session windows are created only after login, because cloudMode, read from the start
        ' form just above, decides whether the cloud window is built.
        pCreateMainWindows()
        ' This uses appGUI, built in pInitApp, and the user and profile values captured from
        ' frmStart after the dialog closed.
        appGUI.ShowCurrentUserAndProfile(My.User.Name, clsNEOcGUI.currentProfile.fsGetProfileName(), clsNEOcGUI.frmStart.UserParentName, clsNEOcGUI.frmStart.UserRealName)
        ' The message loop runs until frmMain closes, and Main then returns. Forms timers tick and
        ' GUI events are dispatched only while this loop is pumping.
        Application.Run(clsNEOcGUI.frmMain)
    End Sub

    ' Configuración, tablas, objetos GUI y temporizadores, antes del login
    Friend Sub pInitApp()
        ' Application.ThreadException only sees exceptions raised on the UI thread inside the
        ' WinForms message loop. It must be attached before Application.Run. Exceptions thrown
        ' directly during pInitApp, outside a loop, do not reach this handler.
        AddHandler Application.ThreadException, AddressOf Application_ThreadException
        ' With no arguments, XmlConfigurator reads the log4net section of the application
        ' configuration file. It runs this early so the initialisation steps that follow can
        ' already log.
        log4net.Config.XmlConfigurator.Configure()

        ' Command-line arguments are handled first, before configuration, users, contacts and
        ' login state are initialised and before appSettings is read below.
        pProcessCommandLineArguments(My.Application.CommandLineArgs)
        appConfigInit()
        appUsersInit()
        appContactsInit()
        appStartLoginStateInit()
        pCreateDefaultFolders()

        ' Preferencias guardadas en appSettings
        With ConfigurationManager.AppSettings
            ' Language must name a valid culture. A missing key yields Nothing, and the
            ' CultureInfo constructor on the culture-setting line below throws for Nothing or an
            ' unknown name.
            Language = .Item("Language")
            DateFormat = .Item("DateFormat")
            ' CBool accepts "True"/"False" text and numeric strings, with any non-zero number
            ' giving True. Other text throws InvalidCastException.
            TimeAutoUpdate = CBool(.Item("TimeAutoUpdate"))
            ' ReDim without Preserve allocates a fresh array of MAX_RECENT_PRJS slots, indices 0
            ' to MAX_RECENT_PRJS-1. The configuration keys are 1-based, so with MAX_RECENT_PRJS =
            ' 5, keys RecentPrj1 to RecentPrj5 fill slots 0 to 4. A missing key leaves Nothing in
            ' its slot.
            ReDim RECENT_PRJS(MAX_RECENT_PRJS - 1)
            For i As Integer = 0 To MAX_RECENT_PRJS - 1
                RECENT_PRJS(i) = .Item("RecentPrj" & (i + 1))
            Next
        End With
        ' Both culture properties are set only on the thread running Main. Threads started later
        ' take the system default unless they set their own. The culture must be in place before
        ' pFillComboTables, which reads its day names and localized resource strings.
        clsNEOcGUI.currentCulture = New CultureInfo(Language)
        Thread.CurrentThread.CurrentCulture = clsNEOcGUI.currentCulture
        Thread.CurrentThread.CurrentUICulture = clsNEOcGUI.currentCulture

        ' The SR properties return text in the current UI culture at the moment of the call. The
        ' arrays filled here keep that language until pFillComboTables runs again.
        pFillComboTables()

        ' Assigning appGUI hooks the Handles appGUI.evXxx handlers of this module. pJoinGuiEvents
        ' then adds the handlers from other modules through the shared clsNEOcGUI events.
        appGUI = clsNEOcGUI.foGetNEOcGUI()
        pJoinGuiEvents()

        ' Three distinct clsFrmDialog instances are created, one per shared field, so each field
        ' keeps its own form object.
        clsNEOcGUI.frmDialog = New clsFrmDialog
        clsNEOcGUI.frmCloudDialog = New clsFrmDialog
        clsNEOcGUI.frmSyncDialog = New clsFrmDialog
        clsNEOcGUI.dlgOpenFile = New OpenFileDialog
        clsNEOcGUI.dlgSaveFile = New SaveFileDialog
        ' The project model is built from the default temporary-files path and the project file
        ' extension. It exists before login, so every later handler can assume appModel is not
        ' Nothing.
        appModel = New clsProject(DEFAULT_TEMP_FILES_FULLPATH, EXTENSION_FILE_PROJECT)
        neoLog = New LOG.LOG
        ' colOnlineDevices is a Visual Basic Collection, which is 1-based and allows optional
        ' string keys. colOnlineNeoMasters is keyed by string, and adding an existing key to it
        ' throws ArgumentException.
        colOnlineDevices = New Collection
        colOnlineNeoMasters = New Dictionary(Of String, MELDAREL.Device.NEO240EN)
        ' Each Mutex is unnamed and created unowned, so it is local to this process and any thread
        ' can take it first. A Mutex is thread-affine: it must be released by the thread that
        ' acquired it. Separate mutexes keep one area's lock from blocking another's.
        mutEquipment = New Mutex : mutProcessingOther = New Mutex : mutFileTransfer = New Mutex
        mutProcessingPaMics = New Mutex : mutOnlineDevices = New Mutex
        mutProcessingZones = New Mutex : mutexProcessingEvents = New Mutex
        ' Timers are created last and left disabled. Their tick handlers run on the UI thread once
        ' Application.Run pumps messages.
        pCreateTimers()
    End Sub

    ' Ventanas de la sesión, tras el login
    Friend Sub pCreateMainWindows()
        ' Outside cloud mode frmECloud is not assigned here, so any code that uses it must first
        ' check cloudMode.
        If cloudMode Then clsNEOcGUI.frmECloud = New clsFormECloud
        clsNEOcGUI.frmWelcome = New clsFormWelcome
        clsNEOcGUI.frmDiscover = New clsFormDiscover
        clsNEOcGUI.frmFirmware = New clsFormFirmware
        clsNEOcGUI.frmUploadAudioFiles = New clsFormUploadAudioFiles
        ' frmMain is created after the other session windows and then receives RECENT_PRJS. That
        ' array is filled in pInitApp, so pCreateMainWindows relies on pInitApp having run first.
        clsNEOcGUI.frmMain = New clsFrmMain
        clsNEOcGUI.frmMain.pUpdateRecentProjects(RECENT_PRJS)
    End Sub

    ' Tablas de opciones de los combos y modelos reconocidos en la búsqueda de equipos
    Private Sub pFillComboTables()
        ' There are two parallel model tables. The COMBO_OPS_* arrays hold STR_SCREEN_* display
        ' names, and the DISCOVER_* arrays hold STR_* names used when matching found devices.
        COMBO_OPS_SYS_CTRL_MODELS = {STR_SCREEN_SYS_CTRL_8060}
        COMBO_OPS_SYS_CTRL_PLUS_MODELS = {STR_SCREEN_SYS_CTRL_8060_PLUS}
        COMBO_OPS_SYS_EXT_MODELS = {STR_SCREEN_SYS_EXT_8120, STR_SCREEN_SYS_EXT_8250, STR_SCREEN_SYS_EXT_4250, STR_SCREEN_SYS_EXT_4500, STR_SCREEN_SYS_EXT_4500_L}
        COMBO_OPS_SYS_EXT_PLUS_MODELS = {STR_SCREEN_SYS_EXT_8250_PLUS, STR_SCREEN_SYS_EXT_4250_PLUS, STR_SCREEN_SYS_EXT_4500_PLUS, STR_SCREEN_SYS_EXT_4500_L_PLUS}
        DISCOVER_SYS_CTRL_MODELS = {STR_SYS_CTRL_8060}
        DISCOVER_SYS_CTRL_PLUS_MODELS = {STR_SYS_CTRL_8060_PLUS}
        DISCOVER_SYS_EXT_MODELS = {STR_SYS_EXT_8120, STR_SYS_EXT_8250, STR_SYS_EXT_4250, STR_SYS_EXT_4500, STR_SYS_EXT_4500_L}
        ' This list has eight entries: the four STR_* plus-extension names followed by four
        ' MELDAREL resource strings. Its positions do not line up with the four-entry
        ' COMBO_OPS_SYS_EXT_PLUS_MODELS.
        DISCOVER_SYS_EXT_PLUS_MODELS = {STR_SYS_EXT_8250_PLUS, STR_SYS_EXT_4250_PLUS, STR_SYS_EXT_4500_PLUS, STR_SYS_EXT_4500_L_PLUS,
                                        My.Resources.MELDAREL.SYS_EX_8250_PLUS_DISC, My.Resources.MELDAREL.SYS_EX_4250_PLUS_DISC,
                                        My.Resources.MELDAREL.SYS_EX_4500_PLUS_DISC, My.Resources.MELDAREL.SYS_EX_4500L_PLUS_DISC}

        ' Gestor de eventos
        COMBO_OPS_TRIGGERS_PA = {SR.NivelEntrada, SR.Condicion, SR.Comando, SR.Fecha, SR.Evento, SR.GPIOentrada, SR.ECIentrada, SR.Tiempo, SR.ZALROVIO, SR.EstadoDelSistema}
        ' Arrays are reference types, so the VA name points to the same array object as the PA
        ' one. Changing an element through either name changes both. The same aliasing applies to
        ' the action, command-type, baud-rate and serial-mode pairs below.
        COMBO_OPS_TRIGGERS_VA = COMBO_OPS_TRIGGERS_PA
        ' System-status triggers take two arguments, each chosen from its own four-entry list.
        COMBO_OPS_TRIGGER_SYS_STATUS_ARG1 = {SR.PA, SR.VA, SR.FLT, SR.DIS}
        COMBO_OPS_TRIGGER_SYS_STATUS_ARG2 = {SR.Entrar, SR.Salir, SR.Activo, SR.Inactivo}
        COMBO_OPS_TRIGGER_EVENT_ARG2 = {SR.IniciaEjecución, SR.FinalizaEjecución, SR.EnEjecución, SR.Detenido}
        COMBO_OPS_COMMAND_FORMAT = {SR.ASCII, SR.HEX}
        ' Date triggers offer five repetition kinds, while time triggers offer only a single time
        ' or a period.
        COMBO_OPS_TRIGGERS_DATE = {SR.Unica, SR.Periodo, SR.Anual, SR.Mensual, SR.Semanal}
        COMBO_OPS_TRIGGERS_TIME = {SR.Unico, SR.Periodo}
        ' In .NET, AbbreviatedDayNames always starts with Sunday at index 0, whatever the
        ' culture's FirstDayOfWeek. The names come from the culture set in pInitApp.
        COMBO_OPS_WEEKDAYS = clsNEOcGUI.currentCulture.DateTimeFormat.AbbreviatedDayNames
        ' GPIO G01..G14, luego las puertas ECI (número + TRIGGER_GPIO_ECI_NEO_OFFSET)
        COMBO_OPS_TRIGGER_GPIO = Enumerable.Range(1, TRIGGER_GPIO_ECI_PA_COMBO_OFFSET).Select(Function(i) "G" & i.ToString("00")).Concat(
                                 Enumerable.Range(TRIGGER_GPIO_ECI_NEO_OFFSET + 1, 8).Select(Function(i) "E" & i.ToString("00"))).ToArray
        ' PA offers two trigger command channels. VA offers the same two plus a second RS-485
        ' port.
        COMBO_OPS_TRIGGER_COMMAND_TYPE_PA = {SR.UDP, SR.RS4851puertoPA}
        COMBO_OPS_TRIGGER_COMMAND_TYPE_VA = {SR.UDP, SR.RS4851puertoPA, SR.RS4851puertoVA}
        COMBO_OPS_ACTION_COMMAND_TYPE_PA = COMBO_OPS_TRIGGER_COMMAND_TYPE_PA
        COMBO_OPS_ACTION_COMMAND_TYPE_VA = COMBO_OPS_TRIGGER_COMMAND_TYPE_VA
        COMBO_OPS_SOURCE_ZONE = {SR.Fuente, SR.Zona}
        ' PA and VA share this 17-entry action list through the alias on the next line.
        COMBO_OPS_ACTIONS_PA = {SR.NivelDeVolumen, SR.CambioDeVolumen, SR.Mute, SR.Comando, SR.Retardo, SR.EjecutarAcciones, SR.GPIO, SR.Override,
                                SR.AccionErrorExterno, SR.Mensaje, SR.Rutar, SR.IniciarEmergencia, SR.DetenerEmergencia, SR.DeshacerCambios,
                                SR.AccionALERTzonal, SR.AccionEVACzonal, SR.AccionEMGzonal}
        COMBO_OPS_ACTIONS_VA = COMBO_OPS_ACTIONS_PA
        COMBO_OPS_EVENT_OVERRIDE = {SR.Completo, SR.Parcial}
        ' The first option, Cualquiera, is followed by three microphone model display names.
        COMBO_OPS_ZALROVIO_DEVICE_MODELS_PA = {SR.Cualquiera, STR_SCREEN_SYS_MIC_PA, STR_SCREEN_SYS_MIC_PA_PLUS, STR_SCREEN_SYS_MIC_E}

        ' Páginas de equipo
        COMBO_OPS_YES_NO = {SR.Si, SR.No}
        ' Like the yes/no list just above, this is a two-entry choice with the positive option
        ' first.
        COMBO_OPS_ENABLE_DISABLE = {SR.Habilitado, SR.Deshabilitado}
        COMBO_OPS_COBRANET_BROADCAST = {SR.Deshabilitado, SR.HabilitacionDinamica, SR.HabilitacionPermanente}
        ' The reset option is a two-entry list with the yes text first.
        COMBO_OPS_RESET_ETHERNET_CONFIG = {SR.ResetearConfiguracionEthernetSi, SR.ResetearConfiguracionEthernetNo}
        COMBO_OPS_SAMPLE_RATE = {SR._24KHz, SR._48KHz}
        COMBO_OPS_ZALROVIO_BUS_MODE = {SR.ACSIbusModeAutodetect, SR.ACSIbusModeVersion1, SR.ACSIbusModeVersion2}
        COMBO_OPS_GPIO_DIR = {SR.Entrada, SR.Salida}
        COMBO_OPS_ACCESS_CONTROL = {SR.Pin, SR.Confirmar}
        COMBO_OPS_SPK_LINES_IMP_SUP = {SR.Ninguna, SR.ImpMedSingleLine, SR.ImpMedAyB, SR.ImpMedClaseA}
        COMBO_OPS_SPK_LINES_EOL_IN = {SR.Ninguna, SR.LineaA, SR.LineaB, SR.LineasAyB}
        ' fsGetStatusOutConfig is called with 0 to 3 in order, so the combo index equals the
        ' argument used to build the entry. For example, selected index 2 was produced by
        ' fsGetStatusOutConfig(2).
        COMBO_OPS_STATUS_OUT_CONFIG = {fsGetStatusOutConfig(0), fsGetStatusOutConfig(1), fsGetStatusOutConfig(2), fsGetStatusOutConfig(3)}
        ' This array runs parallel to COMBO_CH_OUT_EQ_FILTERS, with nine codes for nine names, so
        ' index k pairs a code with a name. Index 0 pairs 0 with EqFilterNone, and index 8 pairs
        ' 168 with the IIR-coefficient filter. There is no 165.
        COMBO_EQ_FILTERS_VALUES = {0, 160, 161, 162, 163, 164, 166, 167, 168}
        ' The input list on the following lines is this array minus its last element. The
        ' IIR-coefficient entry must stay last, or inputs would lose a different filter.
        COMBO_CH_OUT_EQ_FILTERS = {SR.EqFilterNone, SR.EqFilterPeaking, SR.EqFilterLowShelf, SR.EqFilterHighShelf, SR.EqFilterLowPass, SR.EqFilterHighPass,
                                   SR.EqFilterLowPassButterworth, SR.EqFilterHighPassButterworth, SR.EqFilterIIRCoefficient}
        ' Las entradas no admiten coeficientes IIR (168)
        COMBO_CH_IN_EQ_FILTERS = COMBO_CH_OUT_EQ_FILTERS.Take(COMBO_CH_OUT_EQ_FILTERS.Length - 1).ToArray
        ' En el orden de ZM_GROUP_TYPES
        COMBO_ZONE_GROUP_TYPES = {SR.GruposGrupoDeZonas, SR.GruposGrupoDeGrupos, SR.GruposTodasLasZonas, SR.GruposTodosLosGrupos}
        ' Baud rates are stored as text, and consumers convert them. The VA list is the same array
        ' object.
        COMBO_OPS_SERIAL_PORT_BAUDRATE_PA = {"9600", "19200", "38400", "57600", "115200"}
        COMBO_OPS_SERIAL_PORT_BAUDRATE_VA = COMBO_OPS_SERIAL_PORT_BAUDRATE_PA
        ' Parity is offered as none, odd and even, in that order.
        COMBO_OPS_SERIAL_PORT_PARITY = {SR.Ninguna, SR.Impar, SR.Par}
        ' Stop bits are stored as the strings "1" and "2".
        COMBO_OPS_SERIAL_PORT_STOPBITS = {"1", "2"}
        COMBO_OPS_SERIAL_PORT_MODE_PA = {SR.RS232, SR.RS485}
        COMBO_OPS_SERIAL_PORT_MODE_VA = COMBO_OPS_SERIAL_PORT_MODE_PA

        ' Descripciones de los NEO en todos los idiomas
        NEO_CONTROLLER_LANG_DESCRIPTIONS = New List(Of String)
        ' These lists are recreated on each call, so filling the tables again does not pile up
        ' entries.
        NEO_STANDALONE_LANG_DESCRIPTIONS = New List(Of String)
        NEO_EXTENSION_LANG_DESCRIPTIONS = New List(Of String)
        ' Each ARRAY_LANGUAGES entry must be a valid culture name, or the CultureInfo constructor
        ' throws. GetString falls back through parent cultures to the neutral resources, and
        ' returns Nothing only if the key exists in none of them.
        For Each lang As String In ARRAY_LANGUAGES
            Dim ci As New CultureInfo(lang)
            NEO_CONTROLLER_LANG_DESCRIPTIONS.Add(SR.ResourceManager.GetString("Controller", ci))
            NEO_STANDALONE_LANG_DESCRIPTIONS.Add(SR.ResourceManager.GetString("Standalone", ci))
            NEO_EXTENSION_LANG_DESCRIPTIONS.Add(SR.ResourceManager.GetString("Extension", ci))
        Next
        ' The result keeps every controller text first, then every standalone text, then every
        ' extension text. With three languages, indices 0 to 2 are controller, 3 to 5 standalone,
        ' and 6 to 8 extension.
        NEO_LANG_DESCRIPTIONS = NEO_CONTROLLER_LANG_DESCRIPTIONS.Concat(NEO_STANDALONE_LANG_DESCRIPTIONS).Concat(NEO_EXTENSION_LANG_DESCRIPTIONS).ToList
    End Sub

    ''' <summary>
    ''' Assigning to the function name sets the return value. The interval is in milliseconds, and
    ''' values below 1 make the Interval setter throw ArgumentOutOfRangeException. The timer comes
    ''' back disabled, so callers must set Enabled or call Start.
    ''' </summary>
    Private Function foNewTimer(ByVal interval As Integer, ByVal tick As EventHandler) As System.Windows.Forms.Timer
        foNewTimer = New System.Windows.Forms.Timer With {.Interval = interval}
        AddHandler foNewTimer.Tick, tick
    End Function

    ''' <summary>
    ''' Every timer is a System.Windows.Forms.Timer stored in a module field. Ticks are queued to
    ''' the UI thread, so a slow tick handler delays the interface and other ticks.
    ''' </summary>
    Private Sub pCreateTimers()
        tmrNEOEventsDataRetrieval = foNewTimer(TMR_NEO_EVENTS_DATA_RETRIEVAL, AddressOf hAPI_NEOEventsDataRetrieval)
        tmrNEOPresetsDataRetrieval = foNewTimer(TMR_NEO_PRESETS_DATA_RETRIEVAL, AddressOf hAPI_NEOPresetsDataRetrieval)
        tmrNEOZonesDataRetrieval = foNewTimer(TMR_NEO_ZONES_DATA_RETRIEVAL, AddressOf hAPI_NEOZonesDataRetrieval)
        ' Zone groups reuse the zone interval constant, so the zone and zone-group timers tick at
        ' the same period.
        tmrNEOZoneGroups = foNewTimer(TMR_NEO_ZONES_DATA_RETRIEVAL, AddressOf hAPI_ZoneGroupsDataRetrieval)
        ' The device timer on this line takes its period from the PA-microphone interval constant.
        tmrZalrovioDevsDataRetrieval = foNewTimer(TMR_NEO_PA_MICS_DATA_RETRIEVAL, AddressOf hAPI_NEOZalrovioDevsDataRetrieval)
        tmrNEOGpioDataRetrieval = foNewTimer(TMR_NEO_GPIO_DATA_RETRIEVAL, AddressOf hAPI_NEOGpioDataRetrieval)
        tmrNEOStatusInputsDataRetrieval = foNewTimer(TMR_NEO_STATUS_INPUTS_DATA_RETRIEVAL, AddressOf hAPI_NEOStatusInputsDataRetrieval)
        tmrNEOSpeakerLinesDataRetrieval = foNewTimer(TMR_NEO_SPEAKER_LINES_DATA_RETRIEVAL, AddressOf hAPI_NEOSpeakerLinesDataRetrieval)
        tmrNEOInfoDataRetrieval = foNewTimer(TMR_NEO_INFO_DATA_RETRIEVAL, AddressOf hAPI_NeoInfoDataRetrieval)
        tmrNEOAccessDataRetrieval = foNewTimer(TMR_NEO_ACCESS_DATA_RETRIEVAL, AddressOf hAPI_NeoAccessDataRetrieval)
        tmrNEOPttConfigDataRetrieval = foNewTimer(TMR_NEO_PTT_CONFIG_DATA_RETRIEVAL, AddressOf hAPI_NeoPttConfigDataRetrieval)
        tmrNEOAdvancedDataRetrieval = foNewTimer(TMR_NEO_ADVANCED_DATA_RETRIEVAL, AddressOf hAPI_NeoAdvancedDataRetrieval)
        tmrNEOSerialPortsDataRetrieval = foNewTimer(TMR_NEO_SERIAL_PORTS_DATA_RETRIEVAL, AddressOf hAPI_NeoSerialPortsDataRetrieval)
        tmrNEOCobranetDataRetrieval = foNewTimer(TMR_NEO_COBRANET_CONFIG_DATA_RETRIEVAL, AddressOf hAPI_NeoCobranetDataRetrieval)
        tmrNEOScreensaverDataRetrieval = foNewTimer(TMR_NEO_SCREENSAVER_CONFIG_DATA_RETRIEVAL, AddressOf hAPI_NeoScreensaverDataRetrieval)
        ' FlexNet polling takes its period from the VLAN interval constant.
        tmrNEOFlexNetDataRetrieval = foNewTimer(TMR_NEO_VLAN_CONFIG_DATA_RETRIEVAL, AddressOf hAPI_NeoFlexNetDataRetrieval)
        tmrNEOPrioConfig = foNewTimer(TMR_NEO_PRIO_CONFIG_DATA_RETRIEVAL, AddressOf hAPI_NeoPrioConfigDataRetrieval)
        tmrNEOLiveSources = foNewTimer(TMR_NEO_LIVE_SOURCES_DATA_RETRIEVAL, AddressOf hAPI_NeoLiveSourcesDataRetrieval)
        tmrNEOOutputDelays = foNewTimer(TMR_NEO_OUTPUTS_DELAYS_DATA_RETRIEVAL, AddressOf hAPI_NeoOutputDelaysDataRetrieval)
        tmrPAZCdataRetrieval = foNewTimer(TMR_NEO_PAZC_DATA_RETRIEVAL, AddressOf hAPI_PAZCdataRetrieval)
        tmrVAConfigGeneralDataRetrieval = foNewTimer(TMR_VA_CONFIG_GENERAL_DATA_RETRIEVAL, AddressOf hAPI_VAConfigGeneralDataRetrieval)
        ' This date timer is created in the same disabled state as the polling timers above.
        tmrNEOonDate = foNewTimer(TMR_NEO_ON_DATE, AddressOf hAPI_NeoOnDate)
        ' The online-device check is created disabled like the others, and runs on the UI thread
        ' once enabled.
        tmrCheckOnlineDevices = foNewTimer(TMR_CHECK_ONLINE_DEVICES, AddressOf hAPI_CheckOnlineDevices)
        ' File-transfer and firmware-upload checks use hNEO_ handlers rather than hAPI_ ones.
        tmrCheckFileTransfer = foNewTimer(TMR_NEO_CHECK_FILE_TRANFER, AddressOf hNEO_CheckFileTransfer)
        tmrCheckFirmwareUpdate = foNewTimer(TMR_NEO_CHECK_FIRMWARE_UPDATE, AddressOf hNEO_CheckFirmwareUpload)
    End Sub

    ' Los manejadores de mdlMain se enlazan con Handles appGUI.evXxx; los de otros módulos, aquí.
    Private Sub pJoinGuiEvents()
        ' These are shared events reached through the class name, so binding does not depend on
        ' appGUI. Each AddHandler adds another subscription: running pJoinGuiEvents twice would
        ' call every handler twice per event.
        AddHandler clsNEOcGUI.evNewProject, AddressOf hGui_NewProject
        AddHandler clsNEOcGUI.evOpenProject, AddressOf hGui_OpenProject
        AddHandler clsNEOcGUI.evCloseProject, AddressOf hGui_CloseProject
        AddHandler clsNEOcGUI.evSaveProject, AddressOf hGui_SaveProject
        AddHandler clsNEOcGUI.evSaveAsProject, AddressOf hGui_SaveAsProject
        AddHandler clsNEOcGUI.evPrintProject, AddressOf hGui_PrintProject
        ' Project file operations, including open, save, print and recent projects, end here. The
        ' system link, import, export and unlink handlers follow.
        AddHandler clsNEOcGUI.evOpenRecentProjectEvent, AddressOf hGui_OpenRecentProject
        AddHandler clsNEOcGUI.evChangeSystemLinkState, AddressOf hGui_ChangeSystemLinkState
        AddHandler clsNEOcGUI.evImportSystemFromProject, AddressOf hGui_ImportSystemFromProject
        AddHandler clsNEOcGUI.evExportSystemFromProject, AddressOf hGui_ExportSystemFromProject
        AddHandler clsNEOcGUI.evUnlinkSystemFromProject, AddressOf hGui_UnlinkSystemFromProject
        AddHandler clsNEOcGUI.evImportPreferences, AddressOf hGui_ImportPreferences
        AddHandler clsNEOcGUI.evExportPreferences, AddressOf hGui_ExportPreferences
        ' Log requests come in two steps: one asks for the number of days, the other for the list.
        AddHandler clsNEOcGUI.evRequestLogNumDays, AddressOf hGui_LogRequestLogNumDays
        AddHandler clsNEOcGUI.evRequestLogList, AddressOf hGui_LogRequestLogList
        ' Discovery window and device operations are bound here. The handlers for discovering a
        ' range, a single device or all devices follow.
        AddHandler clsNEOcGUI.evDeviceDiscoverShowWindow, AddressOf hGui_DeviceDiscoverShowWindow
        AddHandler clsNEOcGUI.evDeviceDiscoverStart, AddressOf hGui_DeviceDiscoverStart
        AddHandler clsNEOcGUI.evDeviceDiscoverStop, AddressOf hGui_DeviceDiscoverStop
        AddHandler clsNEOcGUI.evAddNewLiveEquipment, AddressOf hGui_AddNewLiveEquipment
        AddHandler clsNEOcGUI.evImportSystemFromDevice, AddressOf hGui_ImportSystemFromDevice
        AddHandler clsNEOcGUI.evAssignLiveEquipment, AddressOf hGui_AssignLiveEquipment
        AddHandler clsNEOcGUI.evIdentifyDevice, AddressOf hGui_IdentifyDevice
        AddHandler clsNEOcGUI.evChangeDeviceIP, AddressOf hGui_ChangeDeviceIP
        AddHandler clsNEOcGUI.evDiscoverFactoryReset, AddressOf hGui_DiscoverFactoryReset
        AddHandler clsNEOcGUI.evUnlinkExtension, AddressOf hGui_UnlinkExtension
        AddHandler clsNEOcGUI.evUnassignLiveEquipment, AddressOf hGui_UnassignLiveEquipment
        AddHandler clsNEOcGUI.evDiscoverFromHereToThere, AddressOf hGui_DiscoverFromHereToThere
        AddHandler clsNEOcGUI.evDiscoverThis, AddressOf hGui_DiscoverThis
        AddHandler clsNEOcGUI.evDiscoverAll, AddressOf hGui_DiscoverAll
        ' Handler names do not always match event names. Here evDeviceFirmwareActionRequest goes
        ' to hGui_FirmwareDeviceUpdateRequest, so trace by event name.
        AddHandler clsNEOcGUI.evDeviceFirmwareStart, AddressOf hGui_FirmwareDeviceDiscoverStart
        AddHandler clsNEOcGUI.evDeviceFirmwareStop, AddressOf hGui_FirmwareDeviceDiscoverStop
        AddHandler clsNEOcGUI.evDeviceFirmwareActionRequest, AddressOf hGui_FirmwareDeviceUpdateRequest
        AddHandler clsNEOcGUI.evRequestPresetList, AddressOf hGui_PresetsRequestPresetList
        AddHandler clsNEOcGUI.evLoadPreset, AddressOf hGui_PresetsLoadPreset
        ' evAddPreset is handled by hGui_PresetsSaveCurrentPreset.
        AddHandler clsNEOcGUI.evAddPreset, AddressOf hGui_PresetsSaveCurrentPreset
        AddHandler clsNEOcGUI.evReplacePreset, AddressOf hGui_PresetsReplacePreset
        AddHandler clsNEOcGUI.evDeletePreset, AddressOf hGui_PresetsDeletePreset
        AddHandler clsNEOcGUI.evExportPresetToFile, AddressOf hGui_PresetsExportPresetToFile
        AddHandler clsNEOcGUI.evImportPresetFromFile, AddressOf hGui_PresetsImportPresetFromFile
        ' Preset refresh has a stop/start pair of events. The zone, GPIO, status input, speaker
        ' line and other pages below follow the same pattern.
        AddHandler clsNEOcGUI.evStopPresetListRefresh, AddressOf hGui_PresetsStopPresetListRefresh
        AddHandler clsNEOcGUI.evStartPresetListRefresh, AddressOf hGui_PresetsStartPresetListRefresh
        ' The event manager has events for triggers, conditions, actions, whole events, file
        ' import/export, factory reset and edit mode.
        AddHandler clsNEOcGUI.evStartEventManagement, AddressOf hGui_EventsStartEventManagement
        AddHandler clsNEOcGUI.evStopEventManagement, AddressOf hGui_EventsStopEventManagement
        AddHandler clsNEOcGUI.evDeleteTrigger, AddressOf hGui_EventsDeleteTrigger
        AddHandler clsNEOcGUI.evAddTrigger, AddressOf hGui_EventsAddTrigger
        AddHandler clsNEOcGUI.evAddCondition, AddressOf hGui_EventsAddCondition
        AddHandler clsNEOcGUI.evDeleteCondition, AddressOf hGui_EventsDeleteCondition
        AddHandler clsNEOcGUI.evConditionExpression, AddressOf hGui_EventsConditionExpression
        AddHandler clsNEOcGUI.evDeleteAction, AddressOf hGui_EventsDeleteAction
        AddHandler clsNEOcGUI.evAddAction, AddressOf hGui_EventsAddAction
        AddHandler clsNEOcGUI.evEditAction, AddressOf hGui_EventsEditAction
        AddHandler clsNEOcGUI.evEditActionApply, AddressOf hGui_EventsEditActionApply
        AddHandler clsNEOcGUI.evDeleteEvent, AddressOf hGui_EventsDeleteEvent
        AddHandler clsNEOcGUI.evAddEvent, AddressOf hGui_EventsAddEvent
        AddHandler clsNEOcGUI.evEnableEvent, AddressOf hGui_EventsEnableEvent
        AddHandler clsNEOcGUI.evEnableEvents, AddressOf hGui_EventsEnableEvents
        AddHandler clsNEOcGUI.evEventEditStart, AddressOf hGui_EventsEditEventStart
        AddHandler clsNEOcGUI.evEventEditApply, AddressOf hGui_EventsEditEventApply
        AddHandler clsNEOcGUI.evExportEventsToFile, AddressOf hGui_EventsExportToFile
        AddHandler clsNEOcGUI.evImportEventsFromFile, AddressOf hGui_EventsImportFromFile
        AddHandler clsNEOcGUI.evEventsFactoryReset, AddressOf hGui_EventsFactoryReset
        AddHandler clsNEOcGUI.evEnterEventsEditMode, AddressOf hGui_EnterEventsEditMode
        AddHandler clsNEOcGUI.evExitEventsEditMode, AddressOf hGui_ExitEventsEditMode
        ' The remove-backup event goes to hGui_RemoveProjectBackup, whose name lacks the word
        ' Uploaded.
        AddHandler clsNEOcGUI.evUploadProjectBackup, AddressOf hGui_UploadProjectBackup
        AddHandler clsNEOcGUI.evDownloadProjectBackup, AddressOf hGui_DownloadProjectBackup
        AddHandler clsNEOcGUI.evRemoveUploadedProjectBackup, AddressOf hGui_RemoveProjectBackup
        ' Zone editing includes single and multiple routing and mute. Separate events cover VA
        ' volume and enabling or disabling all VA volumes.
        AddHandler clsNEOcGUI.evStartZoneRefresh, AddressOf hGui_StartZoneRefresh
        AddHandler clsNEOcGUI.evStopZoneRefresh, AddressOf hGui_StopZoneRefresh
        AddHandler clsNEOcGUI.evAddZone, AddressOf hGui_AddZone
        AddHandler clsNEOcGUI.evAddNZones, AddressOf hGui_AddNZones
        AddHandler clsNEOcGUI.evDeleteZone, AddressOf hGui_DeleteZone
        AddHandler clsNEOcGUI.evDeleteZones, AddressOf hGui_DeleteZones
        AddHandler clsNEOcGUI.evSetDefaultZoneConfig, AddressOf hGui_SetDefaultZoneConfig
        AddHandler clsNEOcGUI.evCopyVolsPAtoVA, AddressOf hGui_CopyVolsPAtoVA
        AddHandler clsNEOcGUI.evEnableAllVAvols, AddressOf hGui_EnableAllVAvols
        AddHandler clsNEOcGUI.evDisableAllVAvols, AddressOf hGui_DisableAllVAvols
        AddHandler clsNEOcGUI.evZoneEditNameDesc, AddressOf hGui_ZoneEditNameDesc
        AddHandler clsNEOcGUI.evZoneEditDisarm, AddressOf hGui_ZoneEditDisarm
        AddHandler clsNEOcGUI.evZoneEditVolume, AddressOf hGui_ZoneEditVolume
        AddHandler clsNEOcGUI.evZoneEditVolumeVA, AddressOf hGui_ZoneEditVolumeVA
        AddHandler clsNEOcGUI.evZoneEditRouting, AddressOf hGui_ZoneEditRouting
        AddHandler clsNEOcGUI.evMultiZoneEditRouting, AddressOf hGui_MultiZoneEditRouting
        AddHandler clsNEOcGUI.evZoneEditChannels, AddressOf hGui_ZoneEditChannels
        AddHandler clsNEOcGUI.evZoneEditOverrides, AddressOf hGui_ZoneEditOverrides
        AddHandler clsNEOcGUI.evZoneEditMute, AddressOf hGui_ZoneEditMute
        AddHandler clsNEOcGUI.evZoneEditMultiMute, AddressOf hGui_ZoneEditMultiMute
        ' Zone groups, ZALROVIO devices and PAZC devices each have start/stop refresh events plus
        ' their configuration events.
        AddHandler clsNEOcGUI.evZoneGroupsStartRefresh, AddressOf hGui_ZoneGroupsStartRefresh
        AddHandler clsNEOcGUI.evZoneGroupsStopRefresh, AddressOf hGui_ZoneGroupsStopRefresh
        AddHandler clsNEOcGUI.evZoneGroupsSetConfig, AddressOf hGui_ZoneGroupsSetConfig
        AddHandler clsNEOcGUI.evZalrovioDevsStartRefresh, AddressOf hGui_ZalrovioDevsStartRefresh
        AddHandler clsNEOcGUI.evZalrovioDevsStopRefresh, AddressOf hGui_ZalrovioDevsStopRefresh
        AddHandler clsNEOcGUI.evZalrovioDevAdd, AddressOf hGui_ZalrovioDevAdd
        AddHandler clsNEOcGUI.evZalrovio2SetConfig, AddressOf hGui_Zalrovio2SetConfig
        AddHandler clsNEOcGUI.evZalrovio2DevDelete, AddressOf hGui_Zalrovio2DevDelete
        AddHandler clsNEOcGUI.evZALROVIONetDeviceLocking, AddressOf hGui_ZALROVIONetDeviceLocking
        AddHandler clsNEOcGUI.evPAZCDevsStartRefresh, AddressOf hGui_PAZCDevsStartRefresh
        AddHandler clsNEOcGUI.evPAZCDevsStopRefresh, AddressOf hGui_PAZCDevsStopRefresh
        AddHandler clsNEOcGUI.evPAZCrequestFreeAddresses, AddressOf hGui_PAZCrequestFreeAddresses
        AddHandler clsNEOcGUI.evPAZCrequestZones, AddressOf hGui_PAZCrequestZones
        AddHandler clsNEOcGUI.evPAZCconfig, AddressOf hGui_PAZCconfig
        ' Audio sources have name, volume and mute events. Audio messages have upload-queue
        ' control, download, info, delete and EVAC/ALERT marking events.
        AddHandler clsNEOcGUI.evAudioSourceEditNameDesc, AddressOf hGui_AudioSourceEditNameDesc
        AddHandler clsNEOcGUI.evAudioSourceEditVolume, AddressOf hGui_AudioSourceEditVolume
        AddHandler clsNEOcGUI.evAudioSourceEditMute, AddressOf hGui_AudioSourceEditMute
        AddHandler clsNEOcGUI.evAudioMsgUploadList, AddressOf hGui_AudioMsgUploadList
        AddHandler clsNEOcGUI.evAudioMsgAbortList, AddressOf hGui_AudioMsgAbortList
        AddHandler clsNEOcGUI.evAudioMsgRetryList, AddressOf hGui_AudioMsgRetryList
        AddHandler clsNEOcGUI.evAudioMsgClearFromQueue, AddressOf hGui_AudioMsgClearFromQueue
        AddHandler clsNEOcGUI.evAudioMsgDownload, AddressOf hGui_AudioMsgDownload
        AddHandler clsNEOcGUI.evAudioMsgOpenUploader, AddressOf hGui_AudioMsgOpenUploader
        AddHandler clsNEOcGUI.evAudioMsgSetInfo, AddressOf hGui_AudioMsgSetInfo
        AddHandler clsNEOcGUI.evAudioMsgDelete, AddressOf hGui_AudioMsgDelete
        AddHandler clsNEOcGUI.evAudioMsgSetAsEVAC, AddressOf hGui_AudioMsgSetAsEVAC
        AddHandler clsNEOcGUI.evAudioMsgSetAsALERT, AddressOf hGui_AudioMsgSetAsALERT
        ' GPIO and status inputs are bound here, and speaker lines, impedance calibration and
        ' tolerance follow.
        AddHandler clsNEOcGUI.evGpioEditFunction, AddressOf hGui_GpioEditFunction
        AddHandler clsNEOcGUI.evGpioStartRefresh, AddressOf hGui_GpioStartRefresh
        AddHandler clsNEOcGUI.evGpioStopRefresh, AddressOf hGui_GpioStopRefresh
        AddHandler clsNEOcGUI.evStatusInputEnable, AddressOf hGui_StatusInputEnable
        AddHandler clsNEOcGUI.evStatusInputEditFunction, AddressOf hGui_StatusInputEditFunction
        AddHandler clsNEOcGUI.evStatusInputEditNCMode, AddressOf hGui_StatusInputEditNCMode
        AddHandler clsNEOcGUI.evStatusInputsStartRefresh, AddressOf hGui_StatusInputsStartRefresh
        AddHandler clsNEOcGUI.evStatusInputsStopRefresh, AddressOf hGui_StatusInputsStopRefresh
        AddHandler clsNEOcGUI.evSpeakerLinesStartRefresh, AddressOf hGui_SpeakerLinesStartRefresh
        AddHandler clsNEOcGUI.evSpeakerLinesStopRefresh, AddressOf hGui_SpeakerLinesStopRefresh
        AddHandler clsNEOcGUI.evSpeakerLineChangeEOL, AddressOf hGui_SpeakerLineChangeEOL
        AddHandler clsNEOcGUI.evSpeakerLineChangeNomImp, AddressOf hGui_SpeakerLineChangeNomImp
        AddHandler clsNEOcGUI.evSpeakerLineEnableImpSup, AddressOf hGui_SpeakerLineEnableImpSup
        AddHandler clsNEOcGUI.evSpeakerLineEnableImpSupProt, AddressOf hGui_SpeakerLineEnableImpSupProt
        AddHandler clsNEOcGUI.evChOutEnableAmpChSup, AddressOf hGui_ChOutEnableAmpChSup
        AddHandler clsNEOcGUI.evCalibrateSpeakerLinesImpedance, AddressOf hGui_CalibrateSpeakerLinesImpedance
        AddHandler clsNEOcGUI.evSpeakerLinesImpedanceTolerance, AddressOf hGui_SpeakerLinesImpedanceTolerance
        ' Device information and removal handlers are bound here, including removing or unlinking
        ' extensions and the master.
        AddHandler clsNEOcGUI.evNeoInfoEditPlace, AddressOf hGui_NeoInfoEditPlace
        AddHandler clsNEOcGUI.evRemoveNEOextensions, AddressOf hGui_RemoveNEOextensions
        AddHandler clsNEOcGUI.evRemoveNEOmaster, AddressOf hGui_RemoveNEOmaster
        AddHandler clsNEOcGUI.evUnlinkNEOextensions, AddressOf hGui_UnlinkNEOextensions
        AddHandler clsNEOcGUI.evLaunchFlexnetDiscover, AddressOf hGui_LaunchFlexnetDiscover
        AddHandler clsNEOcGUI.evNeoInfoStartRefresh, AddressOf hGui_NeoInfoStartRefresh
        AddHandler clsNEOcGUI.evNeoinfoStopRefresh, AddressOf hGui_NeoInfoStopRefresh
        AddHandler clsNEOcGUI.evResetNEOdevice, AddressOf hGui_ResetNEOdevice
        ' This cloud handler is bound in every mode, since binding happens before login decides
        ' cloudMode.
        AddHandler clsNEOcGUI.evECloudGetDeviceLink, AddressOf hGui_ECloudGetDeviceLink
        ' Access control, PTT, VA general, advanced and serial-port pages each pair edit events
        ' with start/stop refresh events.
        AddHandler clsNEOcGUI.evNeoAccessEditAccess, AddressOf hGui_NeoAccessEditAccess
        AddHandler clsNEOcGUI.evNeoAccessEditPin, AddressOf hGui_NeoAccessEditPin
        AddHandler clsNEOcGUI.evNeoAccessStartRefresh, AddressOf hGui_NeoAccessStartRefresh
        AddHandler clsNEOcGUI.evNeoAccessStopRefresh, AddressOf hGui_NeoAccessStopRefresh
        AddHandler clsNEOcGUI.evNeoPttConfigEditValue, AddressOf hGui_NeoPttConfigEditValue
        AddHandler clsNEOcGUI.evNeoPttConfigStartRefresh, AddressOf hGui_NeoPttConfigStartRefresh
        AddHandler clsNEOcGUI.evNeoPttConfigStopRefresh, AddressOf hGui_NeoPttConfigStopRefresh
        AddHandler clsNEOcGUI.evVAConfigGeneralChange, AddressOf hGui_VAConfigGeneralChange
        AddHandler clsNEOcGUI.evVAConfigGeneralStartRefresh, AddressOf hGui_VAConfigGeneralStartRefresh
        AddHandler clsNEOcGUI.evVAConfigGeneralStopRefresh, AddressOf hGui_VAConfigGeneralStopRefresh
        AddHandler clsNEOcGUI.evNeoAdvancedDoAction, AddressOf hGui_NeoAdvancedDoAction
        AddHandler clsNEOcGUI.evNeoAdvancedEditParameter, AddressOf hGui_NeoAdvancedEditParameter
        AddHandler clsNEOcGUI.evNeoAdvancedStartRefresh, AddressOf hGui_NeoNeoAdvancedStartRefresh
        AddHandler clsNEOcGUI.evNeoAdvancedStopRefresh, AddressOf hGui_NeoAdvancedStopRefresh
        AddHandler clsNEOcGUI.evNeoSerialPortsEditParameter, AddressOf hGui_NeoSerialPortsEditParameter
        AddHandler clsNEOcGUI.evNeoSerialPortsStartRefresh, AddressOf hGui_NeoNeoSerialPortsStartRefresh
        AddHandler clsNEOcGUI.evNeoSerialPortsStopRefresh, AddressOf hGui_NeoSerialPortsStopRefresh
        ' Preferences cover languages, date formats, users and contact information.
        AddHandler clsNEOcGUI.evPrefsRequestLanguages, AddressOf hGui_PrefsRequestLanguages
        AddHandler clsNEOcGUI.evPrefsRequestDateFormats, AddressOf hGui_PrefsRequestDateFormats
        AddHandler clsNEOcGUI.evPrefsRequestUsers, AddressOf hGui_PrefsRequestUsers
        AddHandler clsNEOcGUI.evPrefsRequestContactInfo, AddressOf hGui_PrefsRequestContactInfo
        AddHandler clsNEOcGUI.evPrefsSetLanguage, AddressOf hGui_PrefsSetLanguage
        AddHandler clsNEOcGUI.evPrefsSetDateFormat, AddressOf hGui_PrefsSetDateFormat
        AddHandler clsNEOcGUI.evPrefsAddUser, AddressOf hGui_PrefsAddUser
        AddHandler clsNEOcGUI.evPrefsEditUser, AddressOf hGui_PrefsEditUser
        AddHandler clsNEOcGUI.evPrefsDeleteUser, AddressOf hGui_PrefsDeleteUser
        AddHandler clsNEOcGUI.evPrefsAddContactInfo, AddressOf hGui_PrefsAddContactInfo
        AddHandler clsNEOcGUI.evPrefsEditContactInfo, AddressOf hGui_PrefsEditContactInfo
        AddHandler clsNEOcGUI.evPrefsDeleteContactInfo, AddressOf hGui_PrefsDeleteContactInfo
        AddHandler clsNEOcGUI.evShowHelp, AddressOf hGui_ShowHelp
        ' evCheckUpdate is handled by hGui_checkAppUpdate.
        AddHandler clsNEOcGUI.evCheckUpdate, AddressOf hGui_checkAppUpdate
        ' These request events ask for zone output channels, overrides, available inputs and spare
        ' channels before channel editing.
        AddHandler clsNEOcGUI.evRequestZoneOutputChannels, AddressOf hGui_RequestZoneOutputChannels
        AddHandler clsNEOcGUI.evRequestZoneOutputOverrides, AddressOf hGui_RequestZoneOutputOverrides
        AddHandler clsNEOcGUI.evRequestAvailableAudioInputs, AddressOf hGui_RequestAvailableAudioInputs
        AddHandler clsNEOcGUI.evRequestAvailableSpareChannels, AddressOf hGui_RequestAvailableSpareChannels
        AddHandler clsNEOcGUI.evRequestChEqBands, AddressOf hGui_RequestChEqBands
        AddHandler clsNEOcGUI.evSetChEqBands, AddressOf hGui_SetChEqBands
        AddHandler clsNEOcGUI.evChEditNameDesc, AddressOf hGui_ChEditNameDesc
        AddHandler clsNEOcGUI.evChEditVolume, AddressOf hGui_ChEditVolume
        ' evChEditOutputVolume is handled by hGui_ChOutEditOutputVolume.
        AddHandler clsNEOcGUI.evChEditOutputVolume, AddressOf hGui_ChOutEditOutputVolume
        AddHandler clsNEOcGUI.evChEditVolumeVA, AddressOf hGui_ChEditVolumeVA
        AddHandler clsNEOcGUI.evChEditMute, AddressOf hGui_ChEditMute
        AddHandler clsNEOcGUI.evChEditMultiMute, AddressOf hGui_ChEditMultiMute
        AddHandler clsNEOcGUI.evChEditEq, AddressOf hGui_ChEditEq
        AddHandler clsNEOcGUI.evChInEditLSE, AddressOf hGui_ChInEditLSE
        AddHandler clsNEOcGUI.evChOutEditLoudness, AddressOf hGui_ChOutEditLoud
        AddHandler clsNEOcGUI.evChOutEditSetAsSpareChannel, AddressOf hGui_ChOutEditSetAsSpareChannel
        AddHandler clsNEOcGUI.evChOutEditSpareChannel, AddressOf hGui_ChOutEditSpareChannel
        ' CobraNet sources and broadcast values, plus an AES67 stream information request, are
        ' bound here.
        AddHandler clsNEOcGUI.evCobranetStartRefresh, AddressOf hGui_NeoCobranetStartRefresh
        AddHandler clsNEOcGUI.evCobranetStopRefresh, AddressOf hGui_NeoCobranetStopRefresh
        AddHandler clsNEOcGUI.evCobranetAddSource, AddressOf hGui_NeoCobranetAddSource
        AddHandler clsNEOcGUI.evCobranetRemoveSource, AddressOf hGui_NeoCobranetRemoveSource
        AddHandler clsNEOcGUI.evCobranetEditSource, AddressOf hGui_NeoCobranetEditSource
        AddHandler clsNEOcGUI.evGetAES67StreamInfo, AddressOf hGui_GetAES67StreamInfo
        AddHandler clsNEOcGUI.evCobranetEditBroadcastValue, AddressOf hGui_NeoCobranetEditBroadcastValues
        AddHandler clsNEOcGUI.evScreensaverStartRefresh, AddressOf hGui_NeoScreensaverStartRefresh
        AddHandler clsNEOcGUI.evScreensaverStopRefresh, AddressOf hGui_NeoScreensaverStopRefresh
        AddHandler clsNEOcGUI.evScreensaverEditValue, AddressOf hGui_NeoScreensaverEditValues
        ' evMasterBackupEditValues is handled by hGui_NeoPlusMasterBackupEditValues.
        AddHandler clsNEOcGUI.evMasterBackupEditValues, AddressOf hGui_NeoPlusMasterBackupEditValues
        AddHandler clsNEOcGUI.evFlexNetStartRefresh, AddressOf hGui_NeoFlexNetStartRefresh
        AddHandler clsNEOcGUI.evFlexNetStopRefresh, AddressOf hGui_NeoFlexNetStopRefresh
        ' evVLANEditValue is handled by hGui_NeoVLANEditValues, on the FlexNet page.
        AddHandler clsNEOcGUI.evVLANEditValue, AddressOf hGui_NeoVLANEditValues
        ' Single device settings are bound here: subnet broadcast, port X behaviour on emergency,
        ' ECI options, status output and recording output polarity.
        AddHandler clsNEOcGUI.evNeoEnableSubnetBroadcastMode, AddressOf hGui_NeoEnableSubnetBroadcastMode
        AddHandler clsNEOcGUI.evNeoEnablePortXAudioOnEMGEdit, AddressOf hGui_NeoEnablePortXAudioOnEMGEdit
        AddHandler clsNEOcGUI.evNeoEnablePortXDataOnEMGEdit, AddressOf hGui_NeoEnablePortXDataOnEMGEdit
        AddHandler clsNEOcGUI.evSetNeoECIGeneralEntryPoint, AddressOf hGui_SetNeoECIGeneralEntryPoint
        AddHandler clsNEOcGUI.evSetNeoStatusOutConfig, AddressOf hGui_SetNeoStatusOutConfig
        AddHandler clsNEOcGUI.evSetNeoECIautoReset, AddressOf hGui_SetNeoECIautoReset
        AddHandler clsNEOcGUI.evSetNeoECIqueueVAmsgs, AddressOf hGui_SetNeoECIqueueVAmsgs
        AddHandler clsNEOcGUI.evSetNeoRecOutActiveHigh, AddressOf hGui_SetNeoRecOutActiveHigh
        ' Priority configuration, live sources and output delays each have start/stop refresh
        ' events and one set event.
        AddHandler clsNEOcGUI.evPrioConfigStartRefresh, AddressOf hGui_NeoPrioConfigStartRefresh
        AddHandler clsNEOcGUI.evPrioConfigStopRefresh, AddressOf hGui_NeoPrioConfigStopRefresh
        AddHandler clsNEOcGUI.evSetInputPrioGain, AddressOf hGui_NeoSetInputPrioGain
        AddHandler clsNEOcGUI.evSetOutChPrioConfig, AddressOf hGui_NeoSetOutChPrioConfig
        AddHandler clsNEOcGUI.evLiveSourcesStartRefresh, AddressOf hGui_NeoLiveSourcesStartRefresh
        AddHandler clsNEOcGUI.evLiveSourcesStopRefresh, AddressOf hGui_NeoLiveSourcesStopRefresh
        AddHandler clsNEOcGUI.evSetLiveSourceConfiguration, AddressOf hGui_SetLiveSourceConfiguration
        AddHandler clsNEOcGUI.evOutputDelaysStartRefresh, AddressOf hGui_NeoOutputDelaysStartRefresh
        AddHandler clsNEOcGUI.evOutputDelaysStopRefresh, AddressOf hGui_NeoOutputDelaysStopRefresh
        AddHandler clsNEOcGUI.evSetOutputDelays, AddressOf hGui_NeoSetOutputDelays
    End Sub

End Module

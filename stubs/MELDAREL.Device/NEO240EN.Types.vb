' Stand-in for the maker's device library MELDAREL.Device.NEO240EN (see NEO240EN.vb): the nested
' types the program uses — result codes, models, the configuration tree NeoConfig and the records of
' events, audio files, presets and logs. Only the names the program uses; values are this stand-in's.
Namespace MELDAREL.Device
    Partial Public Class NEO240EN

#Region "Enums"
        Public Enum NEO_RESULT
            FAILED = 0
            OK = 1
            NEO_TCP_NODATA = 2
            CONN_ERR = 3
            cancelled = 4
            API_RESULT_NO_FILE = 5
            FILE_MODEL_MISMATCH = 6
            INVALID_DEV_ADDR = 7
            EQK_NOT_RECOGNIZED = 8
            EMERGENCY_MODE = 9
            FUNC_NOT_AVAIL_BASE_DEVICE = 10
            ERROR_command_denied_in_sys_emg = 11
            ERROR_command_denied_in_sys_fault = 12
            ERROR_unavilable_in_sys_emg = 13
            ERR_NEO240EN_UNKNOWN = 20
            ERR_NEO240EN_COMM_NO_COMMUNICATION = 21
            ERR_NEO240EN_COMM_NOT_ALLOWED_FORMAT = 22
            ERR_NEO240EN_INVALID_OPERANDS = 23
            ERR_NEO240EN_FW_EMG = 24
            ERR_NEO240EN_MAX_NUMBER_AUDIO_FILES_REACHED = 25
            WARNING_ERR_INVALID_NAME_TOO_LONG = 30
            WARNING_ERR_INVALID_DESCRIPTION_TOO_LONG = 31
            WARNING_ERR_INVALID_FILE_PATH = 32
            WARNING_ERR_INVALID_AUDIO_INCOMPATIBLE_CODEC = 33
            WARNING_ERR_INVALID_TOO_LARGE = 34
            WARNING_ERR_AUDIO_NOT_ENOUGH_SPACE = 35
        End Enum

        ''' <summary>Model codes; ToString gives the model name the program shows and compares.</summary>
        Public Enum NEO_DEVICE_MODELS
            UNCONFIGURED = 0
            SYSTEM_CONTROLLER_8060 = 1
            SYSTEM_EXTENDER_8250 = 2               ' 2 and 3: the 8-output extensions, as NEOExtension and Sys count them
            SYSTEM_EXTENDER_8120 = 3
            SYSTEM_CONTROLLER_8060_STAND_ALONE = 4
            SYSTEM_EXTENDER_4250 = 5
            SYSTEM_EXTENDER_4500 = 6
            SYSTEM_EXTENDER_4500_L = 7
            SYSTEM_EXTENDER_4250_L = 8
            NEO_8_STANDARD = 9
            NEO_8_INTERNAL_NETWORK = 10
            NeoExtension4 = SYSTEM_EXTENDER_4250        ' the 4-output extensions under the names the page filters use
            NeoExtension4X = SYSTEM_EXTENDER_4500
            NeoExtension4CN = SYSTEM_EXTENDER_4500_L
            NeoExtensionOEM = SYSTEM_EXTENDER_4250_L
            NEO_2011_REV3 = 15
            NEO_3040_4Z = 16
            NEO_3040_8Z = 17
            NEO_3040_PLUS = 18
            NEO_R5040 = 19
            NEO_R8080 = 20
            NEOEX = 21
        End Enum

        Public Enum MELDAREL_DEVICE_MODELS
            MIC_PA = 1
            MIC_E = 2
        End Enum

        Public Enum NEO_DATA_VERSIONS
            ALL = 0
            ALL_FORCED_CHECKED = 1
            deviceInfo = 2
            deviceEthConfig = 3
            FW_VERSION = 4
            TEXTS = 5
            NEOC = 6
            ELCT_UV = 7
            ACSIdevs = 8
            ZONE_GROUPS = 9
            ONE_MINUTELY_DATA = 10
            NEO_PAZC_CFG = 11
            DEVICE_INPUT_OUTPUT = 12
            _timeAutoUpdateEnable = 13
        End Enum

        Public Enum NEO_EVENT_CLASS
            GPIO_STATUS = 1
        End Enum

        Public Enum AUDIO_RECORD_TX_STATUS
            PENDING = 0
            TRANSMITTING = 1
            COMPLETED_OK = 2
            COMPLETED_ERR_UNKNOWN = 3
            COMPLETED_ERR_FORMAT = 4
            ABORTED = 5
        End Enum

        Public Enum AUDIO_SAMPLE_RATES
            SAMPLE_24KHZ = 24000
            SAMPLE_48KHZ = 48000
        End Enum

        Public Enum ECI_FAULT_STATUS
            NO_STATUS_READ = 0
            DISABLED = 1
            LINE_OPEN = 2
            [SHORT] = 3
            Unknown1 = 4
            Unknown2 = 5
        End Enum

        Public Enum ECI_STATUS_OUT_FLTDIS_MODES   ' codes 0 to 3 as the program's mode texts (fsGetStatusOutConfig)
            DIS_steady_FLT_blink = 0
            DIS_steady_FLT_off = 1
            FLT_steady_DIS_blink = 2
            FLT_steady_DIS_off = 3
            STATUS_OUT_PORT_A_TO_G_STATUS = 4
        End Enum


        ''' <summary>Items of an upload of offline values; the update log is keyed by these names.</summary>
        Public Enum eUPDATING_ITEMS
            config
            location
            flexnet
            flexnet_vlan
            flexnet_xemg_audio_port
            flexnet_xemg_data_port
            flexnet_xemg_in_eci
            admin_ch2_conf
            admin_ch2_pwd
            admin_ch3_conf
            admin_ch3_pwd
            screensavers
            gpio
            in_eci
            in_eci_zonal
            in_status
            in_eol
            impedance_main
            impedance_total
            impedance_nominal
            impedance_nominal_A
            impedance_nominal_B
            impedance_protection
            audio_input_config
            audio_input_name_and_description
            audio_input_volume
            audio_input_volume_va
            audio_input_mute
            audio_input_xeq
            audio_input_xeq_enable
            audio_input_lse
            live_source_name
            in_audio_cobranet
            in_audio_cobranet_add
            in_audio_cobranet_delete
            in_audio_cobranet_mute
            in_audio_cobranet_volume
            in_audio_cobranet_volume_va
            in_audio_cobranet_tx_name_description
            in_audio_cobranet_bundle_number
            in_audio_cobranet_dif_expansion_card_cobranets
            in_audio_cobranet_dif_expansion_card_cobranets_bundle_ch
            in_audio_aes67_custom_streams
            in_audio_aes67_mc_addr
            in_audio_aes67_txstream
            in_audio_aes67_txstream_membership
            out_amp_config
            out_amp_name_and_description
            out_amp_volume
            out_amp_mute
            out_amp_loudness
            out_amp_xeq
            out_amp_xeq_enable
            out_amp_zone
            out_amp_reserve_channel
            out_amp_reserve_yes
            out_amp_reserve_no
            out_amp_supervision_en
            zones_config
            zones_groups_config
            zones_link
            zones_all_unlink
            zone_info
            zone_name_and_description
            zone_volume
            zone_volume_va
            zone_mute
            zone_disarm
            zone_routing
            zone_unlink
            override_config
            override_ptt
            ptt_priorities_general_all_call_pa_enable
            ptt_priorities_general_all_call_va_enable
            ptt_priorities_general_loop_supervision_enable
            ptt_priorities_general_pa_dingdong
            ptt_priorities_general_va_dingdong
            ptt_priorities_general_ptt_va_disable_supervision
            ptt_priorities_general_volumes
            volume_priorities_amp_output_priorities
            volume_priorities_general_inputs_priorities
            va_config_general_acs_pa_supply
            va_config_general_acs_pa_batt_supply
            va_config_general_enable_eco_triggers_with_udp
            va_config_general_enable_overrides_with_pa_mics
            va_config_general_mics_va_expansion_card_secondary_pa
            system_events_config
            acsinet
            acs_gentw_config
            acs_gentw_vol_pa
            acs_gentw_vol_va
            vcc64_config
            vcc64_config_group_id
            vcc64_unlink
            vcc64_unlink_all
        End Enum

        Public Enum GROUP_CONFIG_VALIDATION_RESULTS
            eOk = 0
            eIdError
            eRepeatedIdError
            eItemInvalidError
            eZoneRepeatedError
            eIncludeAllZonesIdError
            eIncludeAllGroupIdError
            eCircularDependError
            eCircularDependYouError
            eRecursivityLevelExceededError
        End Enum

        Public Enum LIVE_SOURCES_MODE_FLAGS
            MODE_VOL_OVERRIDE = 1
        End Enum

        Public Enum TRIGGER_SYS_TYPES As Byte
            PA = 0
            VA = 1
            FLT = 2
            DIS = 3
        End Enum

        Public Enum TRIGGER_ACTIVATION_TYPES As Byte
            Entrar = 0
            Sortir = 1
            Activar = 2
            Desactivar = 3
        End Enum

        Public Enum ACTION_EVENT_TYPES As Byte
            Initia_execucio = 0
            En_execucio = 1
            Finalitza_execucio = 2
            Detingut = 3
        End Enum

        ''' <summary>Ids of the VA general options (the rows of the VA page, 1 to 5).</summary>
        Public Enum VA_CONFIG_GENERAL_CMD
            MIC_PA = 1
            SRC_PA = 2
            SRC_PA_BATT = 3
            PORT_X_AUDIO_EMG = 4
            PORT_X_DATA_EMG = 5
        End Enum

        Public Enum ZALROVIO_BUS_MODES As Byte
            AUTO_DETECTION = 0          ' the values are the options of the bus mode combo: auto, version 1, version 2
            AMCP_1 = 1
            ZALROVIO_BUS_MODE_ACSINET = 2
            ZALROVIO_BUS_MODE_ZALROVIO2_SECONDARY = 3
            ZALROVIO2_COMPATIBLE_MODE = 4
            NO_DEFINED = 255
        End Enum

        Public Enum ZALROVIO_DEVICE_TYPES As Byte        ' 1, 2, 6, 7: the codes the program reads in a table (mdlMain.pCheckZALROVIO)
            NON_DEFINED = 0
            MICROPHONE_PA = 1
            MICROPHONE_E = 2
            NEX0 = 5
            NEO_VIRTUAL_C2 = 6
            MICROPHONE_PA_PLUS = 7
        End Enum

        Public Enum ZM_GROUP_TYPES As Byte
            ZM_GROUP_TYPE_ZONES = 0
            ZM_GROUP_TYPE_GROUPS = 1
            ZM_GROUP_TYPE_ALL_ZONES = 2
            ZM_GROUP_TYPE_ALL_GROUPS = 3
        End Enum

        ''' <summary>Result of a GPIO setting: the same numbers as NEO_RESULT.</summary>
        Public Enum enRESULT_CODES
            CONN_ERR = NEO_RESULT.CONN_ERR
            OK = NEO_RESULT.OK
            ERR_NEO240EN_INVALID_OPERANDS = NEO_RESULT.ERR_NEO240EN_INVALID_OPERANDS
        End Enum

        Public Enum EOL_STATUS_CODES As Byte
            EOL_OK = 0
            EOL_FAULT = 1
        End Enum

        Public Enum SERIAL_MODES As Byte   ' the options of the port mode combo
            RS232 = 0
            RS485 = 1
        End Enum
        Public Enum SERIAL_BAUD_RATES As Byte
            BR_9600 = 0
            BR_19200 = 1
            BR_38400 = 2
            BR_57600 = 3
            BR_115200 = 4
        End Enum
        Public Enum SERIAL_PARITY As Byte
            NONE = 0
            ODD = 1
            EVEN = 2
        End Enum
        Public Enum SERIAL_STOP_BITS As Byte
            ONE = 1
            TWO = 2
        End Enum

        Public Enum UDP_TRANSFER_DENIED_REASONS
            BUSY = 0
            NOT_ALLOWED = 1
        End Enum
#End Region

#Region "Configuration tree"
        Public Structure sNEO240EN_NEO_CONFIG
            Public deviceInfo As sNEO240EN_DEVICE_INFO
            Public ethConfig As sNEO240EN_ETHERNET_CONFIG
            Public eci As sNEO240EN_ECI_CONFIG
            Public zm As sT_ZONE_MANAGER
            Public zm_ex As sT_ZONE_MANAGER_EX
            Public adau As sNEO240EN_ADAU_CONFIG
            Public ampSupervisionConfig As sNEO240EN_AMP_SUPERVISION_CONFIG
            Public lineSupervisor As sNEO240EN_LINE_SUPERVISOR
            Public powerConfig As sNEO240EN_POWER_CONFIG
            Public serialPorts As sNEO240EN_SERIAL_PORTS
            Public systemStatus As sNEO240EN_SYSTEM_STATUS
            Public events As sNEO240EN_EVENTS_STATUS
            Public ioPins As stIO_PINS
            Public presets As sT_PRESET()
            Public audioRecords As sT_AUDIO_RECORD()
            Public flexnetSlaves As sNEO240EN_FLEXNET_SLAVE()
            Public flexnetSlaveConfig As sNEO240EN_FLEXNET_SLAVE_CONFIG
            Public vcc As sNEO240EN_VCC()
            Public zalrovio As sNEO240EN_ZALROVIO
            Public acsinetConfig As stACSINET_CONFIG
            Public acsinetRuntime As stACSINET_RUNTIME
            Public recOutActiveHigh As Boolean
            Public reles As Boolean()
        End Structure

        Public Structure sNEO240EN_DEVICE_INFO
            Public modelCode As NEO_DEVICE_MODELS
            Public modelo As String
            Public serial As String
            Public mac As Byte()
            Public place As String
            Public ap_ver As String
            Public so_ver As String
            Public etxFwVer As UShort
            Public etxBuildNum As UShort
            Public frontBuildNum As UShort
            Public outputsCount As Byte
            Public passL2 As String
            Public passL2Enable As Boolean
            Public passL3 As String
            Public passL3Enable As Boolean
            Public ScreenSaver As sT_SCREEN_SAVER_CONFIG
            Public masterBkpConfig As sNEO240EN_MASTER_BKP_CONFIG
            Public Disable_system_beep As Boolean
            Public disableNetworkBackupLinkSupervision As Boolean
            Public enableAllCallPttPa As Boolean
            Public enableAllCallPttVa As Boolean
            Public enableAudioLinkSupervision As Boolean
            Public enableFlexnetSubnetBroadcast As Boolean
            Public enableOverrideWithPAMics As Boolean
            Public enablePortXAudioOnEMG As Boolean
            Public enablePortXDataOnEMG As Boolean
            Public enableUDPTriggerEcho As Boolean
            Public PA_MIC_in_VA_Enable As Boolean
            Public PA_SRC_in_Batt_Enable As Boolean
            Public PA_SRC_in_VA_Enable As Boolean
            Public Ptt_ding_dong_in_PA As Boolean
            Public Ptt_ding_dong_in_VA As Boolean
            Public Ptt_supervision_disabled As Boolean
        End Structure

        Public Structure sT_SCREEN_SAVER_CONFIG
            Public enable As Boolean
            Public hiLevel As Byte
            Public loLevel As Byte
        End Structure

        Public Structure sNEO240EN_MASTER_BKP_CONFIG
            Public enable As Boolean
            Public iAmBackup As Boolean
            Public MainMasterIP As Byte()
            Public BackupMasterIP As Byte()
            Public modeHibernationActive As Boolean
        End Structure

        Public Structure sNEO240EN_ETHERNET_CONFIG
            Public ip As Byte()
            Public mask As Byte()
            Public gateway As Byte()
            Public dns As Byte()
            Public vlan_datos As UShort
            Public vlan_audio As UShort
        End Structure

        Public Structure sNEO240EN_ECI_CONFIG
            Public generalEnable As Boolean
            Public generalFltEnable As Boolean
            Public generalNCMode As Boolean
            Public generalEciEntryPoint As UShort
            Public enableAutoReset As Boolean
            Public avoidVaMsgCutMode As Boolean
            Public statusOutFLTDISMode As ECI_STATUS_OUT_FLTDIS_MODES
            Public statusOutNormallyClosed As Boolean
            Public zonalEnable As Boolean()
            Public zonalFltEnable As Boolean()
            Public zonalNCMode As Boolean()
            Public EMG_status As ECI_FAULT_STATUS
            Public EMG_value As Boolean
            Public RST_status As ECI_FAULT_STATUS
            Public RST_value As Boolean
            Public Zx_status As ECI_FAULT_STATUS()
            Public Zx_values As Boolean()
        End Structure

        Public Structure sT_ZONE_MANAGER
            Public zones As sT_ZONE_STATUS()
            Public sources As sT_SOURCE_STATUS()
            Public sources_cn As sT_SOURCE_CN_STATUS()
            Public outputs As sT_OUTPUT_STATUS()
            Public groups As stGROUP_CONFIG()
            Public cnBroadcast As sT_CN_BROADCAST
        End Structure

        Public Structure sT_ZONE_STATUS
            Public id As UShort
            Public name As String
            Public desc As String
            Public gain As SByte
            Public gainVA As SByte
            Public gainVAenabled As Boolean
            Public mute As Boolean
            Public disarmed As Boolean
            Public emgActive As Boolean
            Public fltActive As Boolean
            Public size As UShort
            Public source As Byte
        End Structure

        Public Structure sT_SOURCE_STATUS
            Public id As Byte
            Public name As String
            Public desc As String
            Public gain As SByte
            Public gainVA As SByte
            Public gainVAenabled As Boolean
            Public mute As Boolean
            Public enhancer As Boolean
            Public equalizer As Boolean
        End Structure

        Public Structure sT_SOURCE_CN_STATUS
            Public id As Byte
            Public name As String
            Public desc As String
            Public gain As SByte
            Public gainVA As SByte
            Public gainVAenabled As Boolean
            Public mute As Boolean
            Public enhancer As Boolean
            Public equalizer As Boolean
            Public cn_bundle As UShort
            Public cn_channel As Byte
            Public fastLink As Boolean
            Public hidden As Boolean
            Public permanent As Boolean
        End Structure

        Public Structure sT_OUTPUT_STATUS
            Public id As UShort
            Public name As String
            Public desc As String
            Public gain As SByte
            Public localGain As SByte
            Public zoneGain As SByte
            Public mute As Boolean
            Public loudness As Boolean
            Public equalizer As Boolean
            Public zone As UShort
            Public isBackupCh As Boolean
            Public bkpChannel As UShort
            Public swicthedToBkp As Boolean
            Public fltActive As Boolean
        End Structure

        Public Structure sT_CN_BROADCAST
            Public enable As Boolean
            Public dinamic As Boolean
            Public encryptAudio As Boolean
            Public privateMode As Boolean
            Public sapAnnouncement As Boolean
            Public bundle As UShort
            Public disabledSources As Byte()
        End Structure

        Public Structure stGROUP_CONFIG
            Public id As UShort
            Public type As ZM_GROUP_TYPES
            Public desc As String
            Public itemIdList As UShort()
            Public recursivityLevel As Byte
            Public Function Clone() As stGROUP_CONFIG
                Dim c As stGROUP_CONFIG = Me
                If itemIdList IsNot Nothing Then c.itemIdList = CType(itemIdList.Clone(), UShort())
                Return c
            End Function
            ''' <summary>True when both hold the same group.</summary>
            Public Function Compare(o As stGROUP_CONFIG) As Boolean
                Return id = o.id AndAlso type = o.type AndAlso desc = o.desc AndAlso
                    If(itemIdList, New UShort() {}).SequenceEqual(If(o.itemIdList, New UShort() {}))
            End Function
        End Structure

        Public Structure sT_ZONE_MANAGER_EX
            Public outputs As sT_EX_OUTPUT_STATUS()
            Public liveSources As sT_LIVE_SOURCE()
            Public prioInVol As SByte
            Public liveSourceTxBundle As UShort
            Public liveSourceTxAudioEncrypt As Boolean
            Public liveSourceTxPrivateMode As Boolean
            Public liveSourceTxSapAnnouncement As Boolean
        End Structure

        Public Structure sT_EX_OUTPUT_STATUS
            Public localId As Byte
            Public zone_id As UShort
            Public isBackupCh As Boolean
            Public bkpChannel As UShort
            Public swicthedToBkp As Boolean
            Public prio_gain As SByte
            Public prio_modeMuteOverride As Boolean
            Public prio_modeVolOffset As Boolean
            Public prio_modeVolOverride As Boolean
        End Structure

        Public Structure sNEO240EN_OUT_CHANNEL_do_prio_conf
            Public id As UShort
            Public localId As Byte
            Public isBackupCh As Boolean
            Public bkpChannel As UShort
            Public equalizer As Boolean
        End Structure

        Public Structure sT_LIVE_SOURCE
            Public name As String
            Public volume As SByte
            Public prioLevel As Byte
            Public overridesSysVol As Boolean
            Public txDisabled As Boolean
        End Structure

        Public Structure sNEO240EN_ADAU_CONFIG
            Public inProc As sNEO240EN_IN_CHANNEL_CONFIG()
            Public outProc As sNEO240EN_OUT_CHANNEL_CONFIG()
            Public outputDelay As sNEO240EN_OUTPUT_DELAY
        End Structure

        Public Structure sNEO240EN_IN_CHANNEL_CONFIG
            Public eq_bar As sNEO240EN_EQ_BAR()
        End Structure

        Public Structure sNEO240EN_OUT_CHANNEL_CONFIG
            Public eq_bar As sNEO240EN_EQ_BAR()
        End Structure

        Public Structure sNEO240EN_EQ_BAR
            Public enable As Boolean
            Public type As Byte
            Public freq As UInteger
            Public gain As Short
            Public boost As Short
            Public Q_Slope As Single
            Public coef As Single()
        End Structure

        Public Structure sNEO240EN_OUTPUT_DELAY
            Public valueMs As Byte()
        End Structure

        Public Structure sNEO240EN_AMP_SUPERVISION_CONFIG
            Public chEnable As Boolean()
            Public lineAbModeEnable As Boolean()
            Public lineClassAModeEnable As Boolean()
            Public lineProtectEnable As Boolean()
            Public lineZmeasEnable As Boolean()
            Public zCalibrationState As Byte()
            Public zNominal As UShort()
            Public zNominalA As UShort()
            Public zNominalB As UShort()
            Public zLowerTolerance As UShort
            Public zUpperTolerance As UShort
            Public zHWMin As UShort
            Public zHWMax As UShort
        End Structure

        Public Structure sNEO240EN_LINE_SUPERVISOR
            Public eol As sNEO240EN_EOL()
        End Structure

        Public Structure sNEO240EN_EOL
            Public enableA As Boolean
            Public enableB As Boolean
            Public statusA As EOL_STATUS_CODES
            Public statusB As EOL_STATUS_CODES
        End Structure

        Public Structure sNEO240EN_POWER_CONFIG
            Public main_supervision As Boolean
            Public batt_supervision As Boolean
            Public chg_supervision As Boolean
            Public internalAcDcIMonitor As Boolean
            Public main_error As Boolean
            Public batt_error As Boolean
            Public chg_error As Boolean
            Public ac_pwr_input_error As Boolean
            Public dc_pwr_input_error As Boolean
        End Structure

        Public Structure sNEO240EN_SERIAL_PORTS
            Public PA As sNEO240EN_SERIAL_PORT
            Public VA As sNEO240EN_SERIAL_PORT
        End Structure

        Public Structure sNEO240EN_SERIAL_PORT
            Public mode As SERIAL_MODES
            Public baud_rate As SERIAL_BAUD_RATES
            Public parity As SERIAL_PARITY
            Public stopBits As SERIAL_STOP_BITS
            Public workingInVccMode As Boolean
        End Structure

        Public Structure sNEO240EN_SYSTEM_STATUS
            Public EMG_Active As Boolean
            Public FLT_Active As Boolean
            Public DIS_Active As Boolean
            Public ZALROVIO_Mode As ZALROVIO_BUS_MODES
        End Structure

        Public Structure stIO_PINS
            Public gpio As sNEO240EN_GPIO()
            Public ov As sNEO240EN_OV()
        End Structure

        Public Structure sNEO240EN_GPIO
            Public dirOutput As Boolean
            Public activationValue As Boolean
            Public currValue As Boolean
            Public actions As UShort()
            Public triggers As UShort()
        End Structure

        Public Structure sNEO240EN_OV
            Public zoneId As UShort
            Public actions As UShort()
        End Structure

        Public Structure sNEO240EN_FLEXNET_SLAVE
            Public id As Byte
            Public IP As Byte()
            Public modelCode As NEO_DEVICE_MODELS
            Public meldarelDeviceCode As Byte
            Public outputsCount As Byte
            Public firstOutputId As UShort
            Public missing As Boolean
        End Structure

        Public Structure sNEO240EN_FLEXNET_SLAVE_CONFIG
            Public linkActive As Boolean
            Public masterIP As Byte()
        End Structure

        Public Structure sNEO240EN_VCC
            Public addr As Byte
            Public zoneId As UShort
            Public info As String
        End Structure

        Public Structure sNEO240EN_ZALROVIO
            Public busConfiguredMode As ZALROVIO_BUS_MODES
            Public busRuntimeMode As ZALROVIO_BUS_MODES
            Public discoverEnabled As Boolean
            Public devices As sNEO240EN_ZALROVIO_DEVICE()
            Public devicesV2 As sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO()
            Public discovered As sNEO240EN_ZALROVIO_DISCOVERED()
        End Structure

        Public Structure sNEO240EN_ZALROVIO_DEVICE
            Public installed As Boolean
        End Structure

        Public Structure sNEO240EN_ZALROVIO_DISCOVERED
            Public addr As Byte
            Public type As ZALROVIO_DEVICE_TYPES
            Public word As UShort
            Public fwVer As String
            Public fwNextVer As String
            Public fwProgress As Byte
        End Structure

        Public Structure sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO
            Public addr As Byte
            Public type As ZALROVIO_DEVICE_TYPES
            Public installed As Boolean
            Public supervision As Boolean
            Public description As String
            Public customPrio As Byte
            Public volPA As SByte
            Public volVA As SByte
            Public btnAssignation As Byte()
            Public btnInGroupMode As Boolean()
            Public Function Clone() As sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO
                Dim c As sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO = Me
                If btnAssignation IsNot Nothing Then c.btnAssignation = CType(btnAssignation.Clone(), Byte())
                If btnInGroupMode IsNot Nothing Then c.btnInGroupMode = CType(btnInGroupMode.Clone(), Boolean())
                Return c
            End Function
            ''' <summary>True when both describe the same microphone the same way.</summary>
            Public Function Compare(o As sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO) As Boolean
                Return addr = o.addr AndAlso type = o.type AndAlso installed = o.installed AndAlso supervision = o.supervision AndAlso
                    description = o.description AndAlso customPrio = o.customPrio AndAlso volPA = o.volPA AndAlso volVA = o.volVA AndAlso
                    If(btnAssignation, New Byte() {}).SequenceEqual(If(o.btnAssignation, New Byte() {})) AndAlso
                    If(btnInGroupMode, New Boolean() {}).SequenceEqual(If(o.btnInGroupMode, New Boolean() {}))
            End Function
        End Structure

        Public Structure stACSINET_CONFIG
            Public domainName As String
            Public domainUID As UInteger
            Public concurrency As Byte
            Public senderCount As Byte
            Public senderUIDList As UInteger()
            Public senderCfgFlagsList As Byte()
            Public Function Clone() As stACSINET_CONFIG
                Dim c As stACSINET_CONFIG = Me
                If senderUIDList IsNot Nothing Then c.senderUIDList = CType(senderUIDList.Clone(), UInteger())
                If senderCfgFlagsList IsNot Nothing Then c.senderCfgFlagsList = CType(senderCfgFlagsList.Clone(), Byte())
                Return c
            End Function
        End Structure

        Public Structure stACSINET_RUNTIME
            Public receiverUID As UInteger
            Public receiverModelCode As Byte
            Public receiverBackupUID As UInteger
            Public receiverBackupModelCode As Byte
            Public receiverHasBackupConfiguration As Boolean
            Public acsinetSenderStatusList As stACSINET_SENDER_STATUS()
        End Structure

        Public Structure stACSINET_SENDER_STATUS
            Public deviceUID As UInteger
            Public deviceModel As Byte
            Public sourceId As Byte
            Public micsCount As Byte
            Public statusFlags As UShort
            Public linkError As Boolean
            Public lock As Boolean
            Public supervisionEnabled As Boolean
            Public talking As Boolean
            Public talkingMicAddr As Byte
            Public talkingMicModel As Byte
        End Structure
#End Region

#Region "Events, presets, audio records, logs"
        Public Structure sNEO240EN_EVENTS_STATUS
            Public aInstalled As sT_ACTION()
            Public cInstalled As sT_CONDITION()
            Public eInstalled As sT_EVENT()
            Public tInstalled As sT_TRIGGER()
            Public aCount As Byte
            Public cCount As Byte
            Public eCount As Byte
            Public tCount As Byte
            Public cActive As Byte()
            Public tActive As String()
        End Structure

        Public Structure sT_ACTION
            Public id As Byte
            Public in_use As Boolean
            Public name As String
            Public desc As String
            Public expr As String
            Public action As Byte()
        End Structure

        Public Structure sT_CONDITION
            Public id As Byte
            Public in_use As Boolean
            Public name As String
            Public desc As String
            Public expr As String
        End Structure

        ''' <summary>A trigger as fDecodeTrigger gives it: info is the text shown, values the arguments it was built with.</summary>
        Public Structure sT_TRIGGER_INFO
            Public info As String
            Public values As Object()
        End Structure

        Public Structure sT_TRIGGER
            Public id As Byte
            Public in_use As Boolean
            Public name As String
            Public desc As String
            Public code As String
            Public data As Byte()
        End Structure

        Public Structure sT_EVENT
            Public id As Byte
            Public uiid As UShort
            Public in_use As Boolean
            Public enabled As Boolean
            Public name As String
            Public desc As String
            Public prio As Byte
            Public cond_in As Byte
            Public cond_out As Byte
            Public ret As Byte
            Public partialEvent As Boolean
            Public undoChanges As Boolean
            Public vaEvent As Boolean
            Public evacSequence As Boolean
            Public rememberTrig As Boolean
            Public repetitions As Byte
            Public to_min As Byte
            Public to_sec As Byte
            Public actions As Byte()
            Public lastExecution As Date
        End Structure

        ' Decoded actions (fDecodeAction): one structure per action type, "info" is the text shown, name and desc the installed action's.
        Public Structure sT_Action_Volume
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public vol As Short
            Public sources As UShort()
            Public zones As UShort()
        End Structure
        Public Structure sT_Action_Volume_Incr
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public vol_incr As Short
            Public sources As UShort()
            Public zones As UShort()
        End Structure
        Public Structure sT_Action_Mute
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public mute As Boolean
            Public sources As UShort()
            Public zones As UShort()
        End Structure
        Public Structure sT_Action_Command_RS485
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public is_text_cmd As Boolean
            Public cmd_text As String
            Public cmd_bin As Byte()
            Public portVa As Boolean
        End Structure
        Public Structure sT_Action_Command_UDP
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public is_text_cmd As Boolean
            Public cmd_text As String
            Public cmd_bin As Byte()
            Public ip As String
            Public port As UShort
        End Structure
        Public Structure sT_Action_GPIO
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public value As Boolean
            Public gpio As UShort()
            Public override As UShort()
        End Structure
        Public Structure sT_Action_Set_External_Fault
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public enable As Boolean
            Public errors As UShort()
        End Structure
        Public Structure sT_Action_Play_Msg
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public msgId As String
            Public repetitions As UShort
            Public loopMode As Boolean
            Public playerSlot As Byte
        End Structure
        Public Structure sT_Action_Route
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public source As UShort
            Public zones As UShort()
        End Structure
        Public Structure sT_Action_Execute_Other_Actions
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public actions As UShort()
        End Structure
        Public Structure sT_Action_Delay
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public action As Byte()
            Public hours As Byte
            Public minutes As Byte
            Public seconds As Byte
        End Structure
        Public Structure sT_Action_Enter_EMG
            Public id As Byte
            Public info As String
            Public name, desc As String
        End Structure
        Public Structure sT_Action_Exit_EMG
            Public id As Byte
            Public info As String
            Public name, desc As String
        End Structure
        Public Structure sT_Action_Undo_Changes
            Public id As Byte
            Public info As String
            Public name, desc As String
        End Structure
        Public Structure sT_Action_Evac_Zone
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public enable As Boolean
            Public zones As UShort()
        End Structure
        Public Structure sT_Action_Alert_Zone
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public enable As Boolean
            Public zones As UShort()
        End Structure
        Public Structure sT_Action_Set_Zone_EMG
            Public id As Byte
            Public info As String
            Public name, desc As String
            Public enable As Boolean
            Public zones As UShort()
        End Structure

        Public Structure sT_PRESET
            Public id As SByte
            Public name As String
            Public desc As String
            Public dt As Date
        End Structure

        Public Structure sT_AUDIO_RECORD
            Public id As String
            Public name As String
            Public desc As String
            Public size As UInteger
            Public min As Byte
            Public sec As Byte
            Public sampleRate As UInteger
            Public isAlertFile As Boolean
            Public isEvacFile As Boolean
        End Structure

        Public Structure sAUDIO_RECORD_TX_INFO
            Public uid As UInteger
            Public name As String
            Public oriFilePath As String
            Public status As AUDIO_RECORD_TX_STATUS
            Public txProgress As Integer
            Public auxFileSize As Long
        End Structure

        Public Structure sUPDATING_ITEM_RESULT
            Public item As eUPDATING_ITEMS
            Public result As Collection
        End Structure

        Public Structure stNEO_LOG_ENTRY
            Public fecha As Date
            Public active As Boolean
            Public code As UShort
            Public index As UShort
            Public text As String
        End Structure

        Public Structure sAMP_SUPERVISION_CH
            Public accuracy As Byte
            Public statusFlags As UShort
            Public statusAbFlags As UShort
            Public zSense_mean As UShort
        End Structure

        Public Structure sAMP_SUPERVISION_DATA
            Public ch As sAMP_SUPERVISION_CH()
        End Structure

        Public Class sFILE_TRANSFER_STATUS
            Public sending As Boolean
            Public recieving As Boolean
            Public progress As Integer
            Public elapsedTime As TimeSpan
        End Class
#End Region

    End Class
End Namespace

' Holds only constants and has no methods or state, so other code reads each one as
' PostMELDAREL.cName. The string constants are grouped by name prefix (cGNR_, cAMP_, cMIC_,
' cGPIO_, cCNTL_, cSND_, cMTX_, cWSCK_, cSIP_ and others), beside three separator characters. The
' integer constants hold notification, log, type and result codes. Several integer groups reuse
' the same numbers, so a number's meaning depends on which group the caller compares it with.
Imports System.Security.Policy

Public Class PostMELDAREL

    ''' <summary>
    ''' Each value is a case-sensitive literal. Renaming a constant keeps its text, but editing the
    ''' literal, even only its case, changes the text that every user of the constant produces or
    ''' compares.
    ''' </summary>
    Public Const cGNR_STATE_RETURN = "state"
    Public Const cGNR_STATE_DEVICE = "stateDevice"
    Public Const cGNR_IP = "addressIP"
    Public Const cGNR_VERSION = "version"
    Public Const cGNR_SUBNET = "subNet"
    Public Const cGNR_MAC = "addressMac"
    Public Const cGNR_GATEWAY = "gateway"

    ''' <summary>
    ''' Every cAMP_ value starts with "amp". So cAMP_PRIORITY ("ampPriority") and cMIC_PRIORITY
    ''' ("priority") stay different strings.
    ''' </summary>
    Public Const cAMP_GAIN = "ampGain"
    Public Const cAMP_TEMPERATURE = "ampTemperature"
    Public Const cAMP_POWER = "ampPower"
    Public Const cAMP_SIGNAL = "ampSignal"
    Public Const cAMP_CLIP = "ampClip"
    Public Const cAMP_PROTECTED = "ampProtected"
    Public Const cAMP_TESTINGTONE = "ampTestingTone"
    Public Const cAMP_VENTILATION = "ampVentilation"
    Public Const cAMP_PRIORITY = "ampPriority"
    Public Const cAMP_OVERTEMP = "ampOverTemp"
    Public Const cAMP_LEVEL_SIGNAL = "ampLevelSignal"
    Public Const cAMP_SHORTLINE = "ampShortLine"
    Public Const cAMP_OUTPUTVOLTAGE = "ampOutputVoltage"
    Public Const cAMP_INPUTVOLTAGE = "ampInputVoltage"
    Public Const cAMP_POWERAMPLIFIER = "ampPowerAmplifier"
    Public Const cAMP_ANTICLIP = "ampAntiClip"
    Public Const cAMP_FUSE = "ampFuse"
    Public Const cAMP_GAIN_IN = "ampGainInput"
    Public Const cAMP_SPEAKER_STATUS = "ampSpeakerStatus"

    ''' <summary>
    ''' Unlike the cAMP_ group, only cMIC_TYPEDEVICE and cMIC_MESSAGE carry a "mic" start in their
    ''' value. The rest, such as "word" or "busy", are bare names.
    ''' </summary>
    Public Const cMIC_WORD = "word"
    Public Const cMIC_BUSY = "busy"
    Public Const cMIC_TALKBUTTONDOWN = "talkButtonDown"
    Public Const cMIC_STATECAPSULE = "stateCapsule"
    Public Const cMIC_SELECTBUTTON = "selectButton"
    Public Const cMIC_PRIORITY = "priority"
    Public Const cMIC_BUSYPRIORITY = "busyPriority"
    Public Const cMIC_SELECTTALK = "selectTalk"
    Public Const cMIC_STATEAUXILIARYSYSTEM = "stateAuxiliarySystem"
    Public Const cMIC_BUZZER = "buzzer"
    Public Const cMIC_OLDCONTROLSYSTEMSUPPORT = "oldControlSystemSupport"
    Public Const cMIC_TYPEDEVICE = "micTypeDevice"
    Public Const cMIC_MESSAGE = "micMessage"
    Public Const cMIC_MEASURECAPSULE = "measureCapsule"
    Public Const cMIC_MIN_MEASURECAPSULE = "minMeasureCapsule"
    Public Const cMIC_MAX_MEASURECAPSULE = "maxMeasureCapsule"
    Public Const cMIC_ENABLE_BUTTON_ALL_ZONE = "enableButtonAllZone"
    Public Const cMIC_KEYPAD_LOCK = "keypadLock"
    Public Const cMIC_LOCKED_BUTTON = "lockedButton"
    Public Const cMIC_SELECT_ALL_ZONE = "selectAllZone"

    Public Const cGPIO_CONTACTLOCKINPUT = "contactLockInput"
    Public Const cGPIO_CONTACTLOCKOUTPUT = "contactLockOutput"
    Public Const cGPIO_CONTACTLOCK24V = "contactLock24V"

    ''' <summary>
    ''' cCNTL_STATEAUXILARYSYSTEM holds "auxiliarySystem", while cMIC_STATEAUXILIARYSYSTEM holds
    ''' "stateAuxiliarySystem". The two differ in text, not just in constant name.
    ''' </summary>
    Public Const cCNTL_STATESYSTEM = "stateSystem"
    Public Const cCNTL_STATEMICROFONE = "stateMicrofone"
    Public Const cCNTL_STATELINESPEAKER = "stateLineSpeaker"
    Public Const cCNTL_STATESDCARD = "stateSdCard"
    Public Const cCNTL_STATESAI = "stateSAI"
    Public Const cCNTL_STATEFIRE = "stateFire"
    Public Const cCNTL_CONMUTATION = "conmutation"
    Public Const cCNTL_MIC_GAIN = "micGain"
    Public Const cCNTL_MIC_ACTIVE = "micActive"
    Public Const cCNTL_MESSAGEACTIVE = "messageActive"
    Public Const cCNTL_STATEAUXILARYSYSTEM = "auxiliarySystem"
    Public Const cCNTL_MEASUREMENTSTATELINE = "measurementStateLine"
    Public Const cCNTL_MEASUREMENTVOLTAGE = "measurementVoltage"
    Public Const cCNTL_MEASUREMENTINTENCITY = "measurementIntencity"
    Public Const cCNTL_MEASUREMENTIMPEDANCE = "measurementImpedance"
    Public Const cCNTL_MEASUREMENTPOWER = "measurementPower"
    Public Const cCNTL_STATEAMPLIFIERPRIMARY = "stateAmplifierPrimary"
    Public Const cCNTL_STATEAMPLIFIERSECUNDARY = "stateAmplifierSecundary"
    Public Const cCNTL_PROTECTION_RELAY = "protectionRelay"
    Public Const cCNTL_LINEACTIVATION = "lineActivation"
    Public Const cCNTL_AMPPROTECTION = "ampProtection"
    Public Const cCNTL_MAXCONMUTATION = "maxConmutation"
    Public Const cCNTL_STATELINE = "stateLine"
    Public Const cCNTL_AUTOMATIC_SHORT_PROTECTION = "automaticShortProtection"

    Public Const cSND_STATE_PLAYER = "sndStatePlayer"
    Public Const cSND_STATE_RECORDING = "sndStateRecording"
    Public Const cSND_PLAY = "sndPlay"
    Public Const cSND_REPEAT = "sndRepeat"
    Public Const cSND_FILE_SIZE = "sndFileSize"
    Public Const cSND_CURRENT_POSITION_FILE = "sndCurrentPositionFile"
    Public Const cSND_FILE_NAME = "sndFileName"
    Public Const cSND_RECORDING = "sndRecording"
    Public Const cSND_ID_FILE = "sndIdFile"
    Public Const cSND_DINGDONG_STATE = "sndDingDongState"
    Public Const cSND_DINGDONG_CURRENT_ID = "sndDingDongCurrentID"

    ''' <summary>
    ''' Most cMTX_ values start with "mtx", but the two vumeter values do not ("inputVumeter",
    ''' "outputVumeter").
    ''' </summary>
    Public Const cMTX_STATUS = "mtxStatus"
    Public Const cMTX_NUMINPUTAUDIOCHANNEL = "mtxNumInputAudioChannel"
    Public Const cMTX_NUMOUTPUTAUDIOCHANNEL = "mtxNumOutputAudioChannel"
    Public Const cMTX_GAININPUTAUDIOCHANNEL = "mtxGainInputAudioChannel"
    Public Const cMTX_GAINOUTPUTAUDIOCHANNEL = "mtxGainOutputAudioChannel"
    Public Const cMTX_ROUTING = "mtxRouting"
    Public Const cMTX_INPUTVUMETER = "inputVumeter"
    Public Const cMTX_OUTPUTVUMETER = "outputVumeter"
    Public Const cMTX_STATUS_ZES = "mtxStatusZES"
    Public Const cMTX_STATUS_OUTPUTAUDIOCHANNEL = "mtxStatusOutputAudioChannel"
    Public Const cMTX_STATUS_INPUTAUDIOCHANNEL = "mtxStatusInputAudioChannel"

    Public Const cMTX_CONFIG_ZES22 = "mtxConfigZES"""

    ''' <summary>
    ''' These values put "WebSocket" at the end, not as a leading prefix.
    ''' </summary>
    Public Const cWSCK_USER = "userWebSocket"
    Public Const cWSCK_ID = "idWebSocket"
    Public Const cWSCK_IP = "ipWebSocket"
    Public Const cWSCK_OPEN = "openWebSocket"

    ''' <summary>
    ''' Each separator is a one-character string. Text split or joined on "@", "{" or "}" cannot
    ''' tell a separator from the same character inside a value.
    ''' </summary>
    Public Const cSEPARATOR_PARAMETRES = "@"
    Public Const cSEPARATOR_ARRAY_START = "{"
    Public Const cSEPARATOR_ARRAY_END = "}"


    Public Const cZN_GAIN = "zoneGain"
    Public Const cINPUTSOURCE_GAIN = "inputSourceGain"

    ''' <summary>
    ''' Notification codes run from 1 to 7 with no gaps; 0 is not used by any of them.
    ''' </summary>
    Public Const cNOTIFY_EMERGENCY_STATE = 1
    Public Const cNOTIFY_AUXILIARY_SYSTEM_STATE = 2
    Public Const cNOTIFY_NO_CONNECTION = 3
    Public Const cNOTIFY_INCIDENCE_ZONE = 4
    Public Const cNOTIFY_NO_SERVICE_ZONE = 5
    Public Const cNOTIFY_BUSY_SERVICE = 6
    Public Const cNOTIFY_LOGGED_USER = 7
    ''' <summary>
    ''' Equals both the highest notification code and the count of codes 1 through 7. A new
    ''' notification code needs this raised as well, or the count no longer covers it.
    ''' </summary>
    Public Const cNOTIFY_NUM = 7

    ''' <summary>
    ''' These values start with a capital "Sip", unlike most values here.
    ''' </summary>
    Public Const cSIP_FINAL_STATUS = "SipFinalStatus"
    Public Const cSIP_ID_SESSION = "SipIdSession"
    Public Const cSIP_STATUS_REFRESH = "SipStatusRefresh"
    Public Const cSIP_CALLING_NUMBER = "SipCallingNumber"

    'Log
    Public Const cLOG_START_APPLICATION = 75
    ''' <summary>
    ''' Log codes run consecutively from 75 (start of application, just above) to 94.
    ''' </summary>
    Public Const cLOG_END_APPLICATION = 76
    Public Const cLOG_CONNECTED_DEVICE = 77
    Public Const cLOG_DISCONNECTED_DEVICE = 78
    Public Const cLOG_ZONEGAIN = 79
    Public Const cLOG_SOURCEGAIN = 80
    Public Const cLOG_ROUTE = 81
    Public Const cLOG_PLAYM = 82
    Public Const cLOG_STOPM = 83
    Public Const cLOG_REPEATM = 84
    Public Const cLOG_RECORDM = 85
    Public Const cLOG_SAVERECORDM = 86
    Public Const cLOG_PRESETM_LOAD = 87
    Public Const cLOG_PRESETM_SAVE = 88
    Public Const cLOG_PRESETM_DELETE = 89
    Public Const cLOG_EMERGENCYM_LOAD = 90
    Public Const cLOG_EMERGENCYM_UNLOAD = 91
    Public Const cLOG_SYSTEMMONITOR = 92
    Public Const cLOG_MGAINSYSTEMMONITOR = 93
    Public Const cLOG_LICENSES_EXCEEDED = 94
    ''' <summary>
    ''' Jumps from 94 to 99, so 95 to 98 are unused by the log codes in this class.
    ''' </summary>
    Public Const cLOG_EVENT_PROG = 99

    Public Const cICX_CALL_REQUEST_LIST = "ICXCallRequestList"

    ''' <summary>
    ''' Two of these values start with a capital letter and "bbddFiles" starts lowercase.
    ''' </summary>
    Public Const cFILESYNC_LOCAL_FILES = "LocalFiles"
    Public Const cFILESYNC_FTP_FILES = "FtpFiles"
    Public Const cFILESYNC_BBDD_FILES = "bbddFiles"

    ''' <summary>
    ''' Type codes run from 0 to 4, with 0 standing for no type.
    ''' </summary>
    Public Const cTYPE_NOTHING = 0
    Public Const cTYPE_ZONE = 1
    Public Const cTYPE_AMP = 2
    Public Const cTYPE_MATRIX = 3
    Public Const cTYPE_MIC = 4

    Public Const cEVPROG_LIST = "evProg_List"

    ''' <summary>
    ''' Result codes run from -1 to 11. Success is cOK = 1, while 0 is cGENERIC, so a success test
    ''' must compare against cOK rather than zero.
    ''' </summary>
    Public Const cEMPTY = -1
    Public Const cGENERIC = 0
    Public Const cOK = 1
    Public Const cPARAMETER = 2
    Public Const cOFFLINE = 3
    Public Const cSYNCHRONIZING = 4
    Public Const cDEVICEBUSY = 5
    Public Const cSQLITECONNECTION = 6
    Public Const cPATHNOTEXIST = 7
    Public Const cCONNECTEDDEVICE = 8
    Public Const cWRONGDEVICE = 9
    Public Const cIPBUSY = 10
    Public Const cOPEN_FILE = 11

    ''' <summary>
    ''' These share values with the general result codes: 2 equals cPARAMETER, 3 equals cOFFLINE and
    ''' 4 equals cSYNCHRONIZING. An integer result alone cannot say which set it belongs to.
    ''' </summary>
    Public Const cEVPROG_ARCHIVENOTEXIST = 2
    Public Const cEVPROG_ARCHIVEERROR = 3
    Public Const cEVPROG_BUSYPLAYER = 4

End Class

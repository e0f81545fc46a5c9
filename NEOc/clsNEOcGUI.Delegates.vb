' Declares the delegate types nested in clsNEOcGUI, plus one small structure describing a selected
' tree item, with Option Explicit forcing every variable in this file to be declared. Every
' delegate is a Sub, so none returns a value, and data can only flow back to the code that invokes
' one through its ByRef parameters, which a handler overwrites. Most parameters are plain strings
' or string arrays, so parsing, range checks and matching of related arguments fall to whatever
' code binds to these shapes. Because the class is Partial, these nested types are visible to all
' its other parts, and outside code names them as clsNEOcGUI followed by the delegate name.
Option Explicit On

Imports MELDAREL.Device.NEO240EN
Imports System.Collections.ObjectModel
Imports MELDAREL.Device

Partial Public Class clsNEOcGUI

    ''' <summary>
    ''' A preset is described here by name, description and target only; the delete, export, load
    ''' and replace shapes further down identify a preset by an SByte id instead.
    ''' </summary>
    Public Delegate Sub evAddPresetEventHandler(ByVal name As String, ByVal desc As String, ByVal target As Sys.SYSCTRL_TARGET)
    ''' <summary>
    ''' The three trailing arguments are typed Object, so any value can be passed, with numbers
    ''' boxed; interpreting them according to the type string is left to the handler, and a mismatch
    ''' surfaces only at run time when it casts.
    ''' </summary>
    Public Delegate Sub evAddTriggerEventHandler(ByVal id As String, ByVal name As String, ByVal desc As String, ByVal type As String, ByVal arg1 As Object, ByVal arg2 As Object, ByVal arg3 As Object)
    ''' <summary>
    ''' Parameterless shapes like this one carry no data, so a handler must find any context it
    ''' needs outside the call.
    ''' </summary>
    Public Delegate Sub evAddZoneEventHandler()
    Public Delegate Sub evAssignLiveEquipmentEventHandler(ByVal discoveredDevice As clsDiscover.sDISCOVERED_DEVICE, ByVal projectDeviceKey As String)
    ''' <summary>
    ''' uids and target are two separate arrays; nothing in the signature ties their lengths
    ''' together, so pairing them index by index relies on the caller passing equal lengths.
    ''' evAudioMsgRetryListEventHandler has the same shape.
    ''' </summary>
    Public Delegate Sub evAudioMsgAbortListEventHandler(ByVal uids() As UInt32, ByVal target() As Sys.SYSCTRL_TARGET)
    ''' <summary>
    ''' Carries a single target and a targets array next to the uids array, plus four independent
    ''' Boolean flags; the signature does not rank the flags when several are True, so any
    ''' precedence is decided by the handler.
    ''' </summary>
    Public Delegate Sub evAudioMsgClearFromQueueEventHandler(ByVal target As Sys.SYSCTRL_TARGET, ByVal cleanFailed As Boolean, ByVal cleanAborted As Boolean, ByVal cleanSucceded As Boolean, ByVal clrAll As Boolean, ByVal uids() As UInt32, ByVal targets() As Sys.SYSCTRL_TARGET)
    ''' <summary>
    ''' The type accepts an empty ids array or Nothing, so handlers decide what either means.
    ''' </summary>
    Public Delegate Sub evAudioMsgDeleteEventHandler(ByVal target As Sys.SYSCTRL_TARGET, ByVal ids() As String)
    Public Delegate Sub evAudioMsgDownloadEventHandler(ByVal target As Sys.SYSCTRL_TARGET, ByVal path As String, ByVal id As String, ByVal name As String)
    Public Delegate Sub evAudioMsgOpenUploaderEventHandler()
    Public Delegate Sub evAudioMsgRetryListEventHandler(ByVal uids() As UInt32, ByVal target() As Sys.SYSCTRL_TARGET)
    Public Delegate Sub evAudioMsgSetAsALERTEventHandler(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String)
    Public Delegate Sub evAudioMsgSetAsEVACEventHandler(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String)
    Public Delegate Sub evAudioMsgSetInfoEventHandler(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String, ByVal name As String, ByVal desc As String)
    Public Delegate Sub evAudioMsgUploadListEventHandler(ByVal files() As String, ByVal target As Sys.SYSCTRL_TARGET)
    ''' <summary>
    ''' Mute and volume travel as String rather than Boolean or a number, so the caller must send
    ''' the textual form the handler parses; the zone mute shapes near the end take a Boolean
    ''' instead.
    ''' </summary>
    Public Delegate Sub evAudioSourceEditMuteEventHandler(ByVal id As String, ByVal mute As String)
    Public Delegate Sub evAudioSourceEditNameDescEventHandler(ByVal id As String, ByVal name As String, ByVal desc As String)
    Public Delegate Sub evAudioSourceEditVolumeEventHandler(ByVal id As String, ByVal vol As String)
    Public Delegate Sub evCalibrateSpeakerLinesImpedanceEventHandler(ByVal devKey As String, ByVal ids() As String)
    ''' <summary>
    ''' The channel kind comes from clsFormZoneList.ItemTypeToShow, so the same id string can be
    ''' read against different channel kinds by one delegate.
    ''' </summary>
    Public Delegate Sub evChEditEqEventHandler(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal eq As String)
    ''' <summary>
    ''' One mute value is given for the whole ids array, so a multi-selection cannot carry a
    ''' different state per channel through this shape.
    ''' </summary>
    Public Delegate Sub evChEditMultiMuteEventHandler(ByVal ids() As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal mute As String)
    Public Delegate Sub evChEditMuteEventHandler(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal mute As String)
    Public Delegate Sub evChEditNameDescEventHandler(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal name As String, ByVal desc As String)
    ''' <summary>
    ''' Unlike the next line, no chType is passed, so the id alone has to identify the channel.
    ''' </summary>
    Public Delegate Sub evChEditOutputVolumeEventHandler(ByVal id As String, ByVal vol As String)
    Public Delegate Sub evChEditVolumeEventHandler(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal vol As String)
    ''' <summary>
    ''' The enable flag and the volume are separate arguments, so a call with enable False still
    ''' carries a volume string.
    ''' </summary>
    Public Delegate Sub evChEditVolumeVAEventHandler(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal enable As Boolean, ByVal vol As String)
    Public Delegate Sub evChInEditLSEEventHandler(ByVal id As String, ByVal lse As String)
    Public Delegate Sub evChOutEditLoudnessEventHandler(ByVal id As String, ByVal loud As String)
    ''' <summary>
    ''' This and the next line both key a channel by its id plus devkey; this one switches a
    ''' Boolean, the next names another channel by spareChId.
    ''' </summary>
    Public Delegate Sub evChOutEditSetAsSpareChannelEventHandler(ByVal chId As String, ByVal enable As Boolean, ByVal devkey As String)
    Public Delegate Sub evChOutEditSpareChannelEventHandler(ByVal chId As String, ByVal spareChId As String, ByVal devkey As String)
    Public Delegate Sub evChOutEnableAmpChSupEventHandler(ByVal devKey As String, ByVal id As String, ByVal val As Boolean)
    Public Delegate Sub evChangeConnectionModeEventHandler()
    Public Delegate Sub evChangeDateFormatEventHandler()
    ''' <summary>
    ''' The current IP is passed alongside the MAC and the new IP, so a handler has the old address
    ''' to reach the device; all three are unvalidated strings.
    ''' </summary>
    Public Delegate Sub evChangeDeviceIPEventHandler(ByVal deviceMAC As String, ByVal deviceIP As String, ByVal newIP As String)
    Public Delegate Sub evChangeLanguageEventHandler()
    Public Delegate Sub evChangeSystemLinkStateEventHandler(ByVal update As Boolean)
    Public Delegate Sub evCheckUpdateEventHandler()
    Public Delegate Sub evCloseProjectEventHandler()
    ''' <summary>
    ''' Address and port arrive as strings, so the handler must still parse and range-check the
    ''' port.
    ''' </summary>
    Public Delegate Sub evCobranetAddSourceEventHandler(ByVal name As String, ByVal desc As String, ByVal bundle As String, ByVal channel As String, ByVal ipAddr As String, ByVal port As String)
    ''' <summary>
    ''' sourceEnable is an array among scalar strings; its length is not fixed by the type.
    ''' </summary>
    Public Delegate Sub evCobranetEditBroadcastValueEventHandler(ByVal devKey As String, ByVal enable As String, ByVal bundle As String, ByVal privMode As String, ByVal sourceEnable() As String, ByVal audioEncrypt As String, ByVal SapAnnounce As String)
    Public Delegate Sub evCobranetEditSourceEventHandler(ByVal id As String, ByVal bundle As String, ByVal channel As String, ByVal fastLink As Boolean)
    Public Delegate Sub evCobranetRemoveSourceEventHandler(ByVal id As String)
    ''' <summary>
    ''' Every StartRefresh shape in this file carries only a waitTxt string, and every StopRefresh
    ''' shape takes no arguments.
    ''' </summary>
    Public Delegate Sub evCobranetStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evCobranetStopRefreshEventHandler()
    Public Delegate Sub evConditionExpressionEventHandler(ByVal id As String, ByVal expr As String, ByVal name As String, ByVal desc As String)
    Public Delegate Sub evCopyVolsPAtoVAEventHandler()
    ''' <summary>
    ''' The delete shapes for actions, conditions, events and triggers all take a string array, so
    ''' one call can name several items.
    ''' </summary>
    Public Delegate Sub evDeleteActionEventHandler(ByVal ids() As String)
    Public Delegate Sub evDeleteConditionEventHandler(ByVal ids() As String)
    Public Delegate Sub evDeleteEventEventHandler(ByVal ids() As String)
    ''' <summary>
    ''' Preset ids are SByte, so only -128 to 127 fit; with VB's default overflow checking,
    ''' CSByte(200) throws OverflowException while building the call, before any handler runs.
    ''' </summary>
    Public Delegate Sub evDeletePresetEventHandler(ByVal id As SByte, ByVal target As Sys.SYSCTRL_TARGET)
    Public Delegate Sub evDeleteTriggerEventHandler(ByVal ids() As String)
    Public Delegate Sub evDeleteZoneEventHandler(ByVal id As String)
    ''' <summary>
    ''' Sits beside the single-id form above; this array form also accepts an empty array or
    ''' Nothing, which the handler must treat.
    ''' </summary>
    Public Delegate Sub evDeleteZonesEventHandler(ByVal id() As String)
    Public Delegate Sub evDeviceDiscoverShowWindowEventHandler()
    Public Delegate Sub evDeviceDiscoverStartEventHandler()
    Public Delegate Sub evDeviceDiscoverStopEventHandler()
    ''' <summary>
    ''' Both firmware selectors are types nested in clsFormFirmware, and a directory array travels
    ''' with a single path string.
    ''' </summary>
    Public Delegate Sub evDeviceFirmwareActionRequestEventHandler(ByVal devFwType As clsFormFirmware.FirmwareDevices, ByVal action As clsFormFirmware.FirmwareAction, ByVal dirs() As String, ByVal path As String)
    Public Delegate Sub evDeviceFirmwareStartEventHandler()
    Public Delegate Sub evDeviceFirmwareStopEventHandler()
    Public Delegate Sub evDeviceFirmwareUpdateKoEventHandler()
    Public Delegate Sub evDeviceFirmwareUpdateOkEventHandler()
    Public Delegate Sub evDisableAllVAvolsEventHandler()
    Public Delegate Sub evDiscoverAllEventHandler()
    Public Delegate Sub evDiscoverFactoryResetEventHandler(ByVal deviceMAC As String, ByVal deviceIP As String)
    ''' <summary>
    ''' The range ends are plain strings; the type does not enforce that startIp comes before endIp.
    ''' evLaunchFlexnetDiscoverEventHandler has the same pair.
    ''' </summary>
    Public Delegate Sub evDiscoverFromHereToThereEventHandler(ByVal startIp As String, ByVal endIp As String)
    Public Delegate Sub evDiscoverThisEventHandler(ByVal ip As String)
    Public Delegate Sub evDownloadProjectBackupEventHandler(ByVal sysSel As Sys.SYSCTRL_SELECTION)
    Public Delegate Sub evECloudGetDeviceLinkEventHandler(ByVal key As String)
    ''' <summary>
    ''' args is an Object array beside a single Object action; its element count and types are
    ''' agreed only between raiser and handler. The next line is the same shape without args.
    ''' </summary>
    Public Delegate Sub evEditActionApplyEventHandler(ByVal id As String, ByVal type As String, ByVal subtype As String, ByVal action As Object, ByVal args() As Object)
    Public Delegate Sub evEditActionEventHandler(ByVal id As String, ByVal type As String, ByVal subtype As String, ByVal action As Object)
    Public Delegate Sub evEnableAllVAvolsEventHandler()
    ''' <summary>
    ''' State is a String here but a Boolean in the bulk form on the next line, so single and bulk
    ''' enabling expect different argument forms.
    ''' </summary>
    Public Delegate Sub evEnableEventEventHandler(ByVal id As String, ByVal state As String)
    Public Delegate Sub evEnableEventsEventHandler(ByVal ids() As String, ByVal state As Boolean)
    Public Delegate Sub evEnterEventsEditModeEventHandler()
    Public Delegate Sub evEventEditApplyEventHandler(ByVal id As String, ByVal type As String, ByVal ev As Object, ByVal args() As Object)
    ''' <summary>
    ''' Priority, override, stackable and timeout travel as strings while state, isVA and isEvac are
    ''' Booleans; ev carries whatever further payload both sides agree on.
    ''' </summary>
    Public Delegate Sub evEventEditStartEventHandler(ByVal type As String, ByVal id As String, ByVal name As String, ByVal desc As String, ByVal state As Boolean, ByVal isVA As Boolean, ByVal isEvac As Boolean, ByVal priority As String, ByVal override As String, ByVal stackable As String, ByVal timeout As String, ByVal ev As Object)
    Public Delegate Sub evEventsFactoryResetEventHandler()
    Public Delegate Sub evExitAppEventHandler()
    ''' <summary>
    ''' The single Boolean is the only thing distinguishing the two ways of leaving, since both go
    ''' through this one delegate type.
    ''' </summary>
    Public Delegate Sub evExitEventsEditModeEventHandler(ByVal confirmChanges As Boolean)
    Public Delegate Sub evExportEventsToFileEventHandler()
    Public Delegate Sub evExportPreferencesEventHandler()
    Public Delegate Sub evExportPresetToFileEventHandler(ByVal id As SByte, ByVal target As Sys.SYSCTRL_TARGET)
    Public Delegate Sub evExportSystemFromProjectEventHandler()
    Public Delegate Sub evFlexNetStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evFlexNetStopRefreshEventHandler()
    ''' <summary>
    ''' streamInfo is ByRef, and because the delegate is a Sub, writing to it is how a handler hands
    ''' text back; if the handler leaves it unassigned, the caller's variable keeps its prior value.
    ''' </summary>
    Public Delegate Sub evGetAES67StreamInfoEventHandler(ByVal streamId As String, ByRef streamInfo As String)
    Public Delegate Sub evGpioEditFunctionEventHandler(ByVal id As String, ByVal func As String)
    Public Delegate Sub evGpioStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evGpioStopRefreshEventHandler()
    Public Delegate Sub evIdentifyDeviceEventHandler(ByVal deviceMAC As String, ByVal deviceIP As String)
    Public Delegate Sub evImportEventsFromFileEventHandler()
    Public Delegate Sub evImportPreferencesEventHandler()
    Public Delegate Sub evImportPresetFromFileEventHandler(ByVal target As Sys.SYSCTRL_TARGET)
    Public Delegate Sub evImportSystemFromDeviceEventHandler(ByVal discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)
    Public Delegate Sub evImportSystemFromProjectEventHandler()
    Public Delegate Sub evLaunchFlexnetDiscoverEventHandler(ByVal startIP As String, ByVal endIP As String)
    Public Delegate Sub evLiveSourcesStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evLiveSourcesStopRefreshEventHandler()
    Public Delegate Sub evLoadPresetEventHandler(ByVal id As SByte, ByVal target As Sys.SYSCTRL_TARGET)
    Public Delegate Sub evMasterBackupEditValuesEventHandler(ByVal enable As Boolean, ByVal masterIp As String, ByVal backupIp As String)
    Public Delegate Sub evMasterBackupStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evMasterBackupStopRefreshEventHandler()
    Public Delegate Sub evMultiZoneEditRoutingEventHandler(ByVal ids() As String, ByVal source As String)
    Public Delegate Sub evNeoAccessEditAccessEventHandler(ByVal id As String, ByVal access As String)
    Public Delegate Sub evNeoAccessEditPinEventHandler(ByVal id As String, ByVal pin As String)
    Public Delegate Sub evNeoAccessStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evNeoAccessStopRefreshEventHandler()
    ''' <summary>
    ''' Has exactly the same parameter list as evNeoSerialPortsDoActionEventHandler, yet the two are
    ''' distinct delegate types, so an instance of one cannot be stored in a variable of the other
    ''' without building a new delegate.
    ''' </summary>
    Public Delegate Sub evNeoAdvancedDoActionEventHandler(ByVal id As String, ByVal param As String, ByVal action As String, ByVal devKey As String)
    Public Delegate Sub evNeoAdvancedEditParameterEventHandler(ByVal id As String, ByVal value As String, ByVal devkey As String)
    Public Delegate Sub evNeoAdvancedStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evNeoAdvancedStopRefreshEventHandler()
    Public Delegate Sub evNeoEnablePortXAudioOnEMGEditEventHandler(ByVal val As String)
    Public Delegate Sub evNeoEnablePortXDataOnEMGEditEventHandler(ByVal val As String)
    Public Delegate Sub evNeoEnableSubnetBroadcastModeEventHandler(ByVal val As Boolean)
    Public Delegate Sub evNeoInfoEditPlaceEventHandler(ByVal key As String, ByVal place As String)
    Public Delegate Sub evNeoInfoStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evNeoPttConfigEditValueEventHandler(ByVal id As String, ByVal value As String)
    Public Delegate Sub evNeoPttConfigStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evNeoPttConfigStopRefreshEventHandler()
    Public Delegate Sub evNeoSerialPortsDoActionEventHandler(ByVal id As String, ByVal param As String, ByVal action As String, ByVal devKey As String)
    ''' <summary>
    ''' Serial settings all arrive as strings; only portVA is typed, as Boolean.
    ''' </summary>
    Public Delegate Sub evNeoSerialPortsEditParameterEventHandler(ByVal portVA As Boolean, ByVal serialMode As String, ByVal baud_rate As String, ByVal parity As String, ByVal stopBits As String)
    Public Delegate Sub evNeoSerialPortsStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evNeoSerialPortsStopRefreshEventHandler()
    Public Delegate Sub evNeoinfoStopRefreshEventHandler()
    Public Delegate Sub evNewProjectEventHandler()
    Public Delegate Sub evOpenProjectEventHandler()
    Public Delegate Sub evOpenRecentProjectEventEventHandler(ByVal recentPrj As String)
    Public Delegate Sub evOutputDelaysStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evOutputDelaysStopRefreshEventHandler()
    Public Delegate Sub evPAZCDevsStartRefreshEventHandler(ByVal waitTxT As String)
    Public Delegate Sub evPAZCDevsStopRefreshEventHandler()
    Public Delegate Sub evPAZCconfigEventHandler(ByVal addr As String, ByVal zone As String, ByVal desc As String, ByVal add As Boolean)
    ''' <summary>
    ''' Both request shapes here and on the next line hand an array back ByRef, so a handler
    ''' replaces the caller's array reference outright; if no handler assigns it, the caller's array
    ''' stays as it was, possibly Nothing.
    ''' </summary>
    Public Delegate Sub evPAZCrequestFreeAddressesEventHandler(ByRef freeAddresses() As String)
    Public Delegate Sub evPAZCrequestZonesEventHandler(ByRef zones() As String)
    Public Delegate Sub evPrefsAddContactInfoEventHandler(ByVal name As String, ByVal comp As String, ByVal addr As String, ByVal email As String, ByVal tel As String)
    ''' <summary>
    ''' The two password strings are carried separately; any comparison between them is left to the
    ''' handler.
    ''' </summary>
    Public Delegate Sub evPrefsAddUserEventHandler(ByVal name As String, ByVal profile As String, ByVal pass1 As String, ByVal pass2 As String)
    Public Delegate Sub evPrefsDeleteContactInfoEventHandler(ByVal name As String)
    Public Delegate Sub evPrefsDeleteUserEventHandler(ByVal name As String)
    ''' <summary>
    ''' currentName identifies the existing entry while name carries the value to store, so editing
    ''' the entry and renaming it share one call; the user edit shape on the next line uses the same
    ''' pair.
    ''' </summary>
    Public Delegate Sub evPrefsEditContactInfoEventHandler(ByVal currentName As String, ByVal name As String, ByVal comp As String, ByVal addr As String, ByVal email As String, ByVal tel As String)
    Public Delegate Sub evPrefsEditUserEventHandler(ByVal currentName As String, ByVal name As String, ByVal profile As String, ByVal pass1 As String, ByVal pass2 As String)
    Public Delegate Sub evPrefsRequestContactInfoEventHandler()
    Public Delegate Sub evPrefsRequestDateFormatsEventHandler()
    Public Delegate Sub evPrefsRequestLanguagesEventHandler()
    Public Delegate Sub evPrefsRequestUsersEventHandler()
    Public Delegate Sub evPrefsSetDateFormatEventHandler(ByVal df As String)
    Public Delegate Sub evPrefsSetLanguageEventHandler(ByVal lang As String)
    Public Delegate Sub evPrintProjectEventHandler(ByVal toFile As Boolean)
    Public Delegate Sub evPrioConfigStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evPrioConfigStopRefreshEventHandler()
    Public Delegate Sub evRemoveEquipmentEventHandler(ByVal key As String)
    Public Delegate Sub evRemoveNEOextensionsEventHandler(ByVal flexnetIds() As String)
    Public Delegate Sub evRemoveNEOmasterEventHandler(ByVal key As String)
    Public Delegate Sub evRemoveUploadedProjectBackupEventHandler(ByVal sysSel As Sys.SYSCTRL_SELECTION)
    Public Delegate Sub evReplacePresetEventHandler(ByVal id As SByte, ByVal name As String, ByVal desc As String, ByVal target As Sys.SYSCTRL_TARGET)
    ''' <summary>
    ''' outs is a ByRef Collection, so a handler may fill the caller's collection or replace it with
    ''' a new instance; with several handlers bound, each receives the reference left by the one
    ''' before, in invocation order.
    ''' </summary>
    Public Delegate Sub evRequestAvailableAudioInputsEventHandler(ByRef outs As Collection)
    ''' <summary>
    ''' chId and devKey select what is asked for, and the answer comes back through sprs.
    ''' </summary>
    Public Delegate Sub evRequestAvailableSpareChannelsEventHandler(ByVal chId As String, ByVal devKey As String, ByRef sprs As Collection)
    ''' <summary>
    ''' The reading counterpart of evSetChEqBandsEventHandler, keyed by the same id and chType pair
    ''' but returning eqBands by reference.
    ''' </summary>
    Public Delegate Sub evRequestChEqBandsEventHandler(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByRef eqBands As Collection)
    Public Delegate Sub evRequestLogListEventHandler(ByVal device As String, ByVal key As String)
    Public Delegate Sub evRequestLogNumDaysEventHandler(ByVal n As Integer, ByVal t As LOG.LogType, ByVal saveFile As Boolean, ByVal devKey As String)
    ''' <summary>
    ''' Both gain bounds are ByRef Integers written by the handler; if it assigns neither, freshly
    ''' declared caller variables stay at 0 and 0.
    ''' </summary>
    Public Delegate Sub evRequestMinMaxGainEventHandler(ByVal itemType As clsFormZoneList.ItemTypeToShow, ByRef minGain As Integer, ByRef maxGain As Integer)
    Public Delegate Sub evRequestPresetListEventHandler()
    ''' <summary>
    ''' Two collections come back ByRef for one zone id; evRequestZoneOutputOverridesEventHandler on
    ''' the next line follows the same pattern.
    ''' </summary>
    Public Delegate Sub evRequestZoneOutputChannelsEventHandler(ByVal id As String, ByRef chs As Collection, ByRef chsZone As Collection)
    Public Delegate Sub evRequestZoneOutputOverridesEventHandler(ByVal id As String, ByRef ovs As Collection, ByRef ovsZone As Collection)
    Public Delegate Sub evResetNEOdeviceEventHandler(ByVal key As String)
    Public Delegate Sub evRestartAppEventHandler()
    Public Delegate Sub evSaveAsProjectEventHandler()
    Public Delegate Sub evSaveProjectEventHandler()
    ''' <summary>
    ''' enable, hi and lo are all strings, so no numeric limits are enforced by the type.
    ''' </summary>
    Public Delegate Sub evScreensaverEditValueEventHandler(ByVal enable As String, ByVal hi As String, ByVal lo As String)
    Public Delegate Sub evScreensaverStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evScreensaverStopRefreshEventHandler()
    ''' <summary>
    ''' Same id and chType pair as the request shape above, but eqBands is ByVal, so a handler can
    ''' change the collection's contents yet cannot replace the caller's reference.
    ''' </summary>
    Public Delegate Sub evSetChEqBandsEventHandler(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal eqBands As Collection)
    Public Delegate Sub evSetDefaultZoneConfigEventHandler()
    ''' <summary>
    ''' The volume is a Decimal here, unlike most volume arguments in this file, which are strings.
    ''' </summary>
    Public Delegate Sub evSetInputPrioGainEventHandler(ByVal devKey As String, ByVal prioVol As Decimal)
    Public Delegate Sub evSetLiveSourceConfigurationEventHandler(ByVal devKey As String, ByVal idLiveSrc As String, ByVal srcPrio As String, ByVal ovSysVol As Boolean, ByVal vol As String)
    Public Delegate Sub evSetNeoECIGeneralEntryPointEventHandler(ByVal val As String)
    Public Delegate Sub evSetNeoECIautoResetEventHandler(ByVal val As Boolean)
    Public Delegate Sub evSetNeoECIqueueVAmsgsEventHandler(ByVal val As Boolean)
    Public Delegate Sub evSetNeoRecOutActiveHighEventHandler(ByVal val As Boolean)
    Public Delegate Sub evSetNeoStatusOutConfigEventHandler(ByVal ncval As Boolean, ByVal modeval As String)
    ''' <summary>
    ''' Three independent override Booleans accompany a volume string, so any combination of them
    ''' can be sent.
    ''' </summary>
    Public Delegate Sub evSetOutChPrioConfigEventHandler(ByVal devkey As String, ByVal chOut As String, ByVal vol As String, ByVal ovMute As Boolean, ByVal ovVol As Boolean, ByVal offVol As Boolean)
    Public Delegate Sub evSetOutputDelaysEventHandler(ByVal devKey As String, ByVal delays() As String)
    Public Delegate Sub evShowHelpEventHandler()
    Public Delegate Sub evSpeakerLineChangeEOLEventHandler(ByVal devKey As String, ByVal id As String, ByVal eolSup As String)
    ''' <summary>
    ''' param is a Byte, so it is limited to 0 through 255.
    ''' </summary>
    Public Delegate Sub evSpeakerLineChangeNomImpEventHandler(ByVal devKey As String, ByVal id As String, ByVal imp As String, ByVal param As Byte)
    Public Delegate Sub evSpeakerLineEnableImpSupEventHandler(ByVal devKey As String, ByVal id As String, ByVal impSup As String)
    Public Delegate Sub evSpeakerLineEnableImpSupProtEventHandler(ByVal devKey As String, ByVal id As String, ByVal prot As Boolean)
    ''' <summary>
    ''' Both tolerances are UShort, so each lies between 0 and 65535 and neither can be negative;
    ''' the type does not require lowerZtol to be below upperZtol.
    ''' </summary>
    Public Delegate Sub evSpeakerLinesImpedanceToleranceEventHandler(ByVal devKey As String, ByVal lowerZtol As UShort, ByVal upperZtol As UShort)
    Public Delegate Sub evSpeakerLinesStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evSpeakerLinesStopRefreshEventHandler()
    ''' <summary>
    ''' Unlike the other start shapes, this one adds isVA before waitTxt, while its stop counterpart
    ''' further down still takes no arguments.
    ''' </summary>
    Public Delegate Sub evStartEventManagementEventHandler(ByVal isVA As Boolean, ByVal waitTxt As String)
    Public Delegate Sub evStartPresetListRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evStartZoneRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evStatusInputEditFunctionEventHandler(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)
    Public Delegate Sub evStatusInputEditNCModeEventHandler(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)
    Public Delegate Sub evStatusInputEnableEventHandler(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)
    Public Delegate Sub evStatusInputsStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evStatusInputsStopRefreshEventHandler()
    Public Delegate Sub evStopEventManagementEventHandler()
    Public Delegate Sub evStopPresetListRefreshEventHandler()
    Public Delegate Sub evStopZoneRefreshEventHandler()
    ''' <summary>
    ''' Only type and key are passed; sSELECTED_TREE_ITEM at the end of the file pairs the same two
    ''' strings with a view value.
    ''' </summary>
    Public Delegate Sub evTreeItemSelectedEventHandler(ByVal type As String, ByVal key As String)
    Public Delegate Sub evUnassignLiveEquipmentEventHandler(ByVal projectDeviceKey As String)
    Public Delegate Sub evUnlinkExtensionEventHandler(ByVal deviceIP As String)
    Public Delegate Sub evUnlinkNEOextensionsEventHandler(ByVal flexnetIds() As String)
    Public Delegate Sub evUnlinkSystemFromProjectEventHandler()
    Public Delegate Sub evUploadProjectBackupEventHandler(ByVal sysSel As Sys.SYSCTRL_SELECTION)
    Public Delegate Sub evVAConfigGeneralChangeEventHandler(ByVal id As String, ByVal action As String)
    Public Delegate Sub evVAConfigGeneralStartRefreshEventHandler(ByVal waitTxt As String)
    Public Delegate Sub evVAConfigGeneralStopRefreshEventHandler()
    ''' <summary>
    ''' Two string values and a Boolean are sent together, so one call covers both values at once.
    ''' </summary>
    Public Delegate Sub evVLANEditValueEventHandler(ByVal data As String, ByVal audio As String, ByVal onDevice As Boolean)
    Public Delegate Sub evZoneEditChannelsEventHandler(ByVal id As String, ByVal chs() As String)
    Public Delegate Sub evZoneEditDisarmEventHandler(ByVal id As String, ByVal dis As String)
    ''' <summary>
    ''' Zone mute is a Boolean in both the multi and single forms, unlike channel mute above, which
    ''' is a String.
    ''' </summary>
    Public Delegate Sub evZoneEditMultiMuteEventHandler(ByVal ids() As String, ByVal mute As Boolean)
    Public Delegate Sub evZoneEditMuteEventHandler(ByVal id As String, ByVal mute As Boolean)
    Public Delegate Sub evZoneEditNameDescEventHandler(ByVal id As String, ByVal name As String, ByVal desc As String)
    Public Delegate Sub evZoneEditOverridesEventHandler(ByVal id As String, ByVal ovs() As String)
    Public Delegate Sub evZoneEditRoutingEventHandler(ByVal id As String, ByVal source As String)
    Public Delegate Sub evZoneEditVolumeEventHandler(ByVal id As String, ByVal vol As String)
    Public Delegate Sub evZoneEditVolumeVAEventHandler(ByVal id As String, ByVal enable As Boolean, ByVal vol As String)
    ''' <summary>
    ''' justCheck travels with the full group array, so checking and applying share one call shape
    ''' and one set of data.
    ''' </summary>
    Public Delegate Sub evZoneGroupsSetConfigEventHandler(ByVal zoneGroups() As stGROUP_CONFIG, ByVal justCheck As Boolean)
    Public Delegate Sub evZoneGroupsStartRefreshEventHandler(ByVal waitTxT As String)
    Public Delegate Sub evZoneGroupsStopRefreshEventHandler()

    ''' <summary>
    ''' A value type: assigning it copies all three fields, so changing a copy leaves the original
    ''' untouched; a default instance has Nothing in both strings and view at the default value of
    ''' its type.
    ''' </summary>
    Public Structure sSELECTED_TREE_ITEM
        ''' <summary>
        ''' Dim inside a Structure declares a Public field, so all three members are readable and
        ''' writable from outside.
        ''' </summary>
        Dim type As String
        Dim key As String
        ''' <summary>
        ''' The third field, absent from the parameters of evTreeItemSelectedEventHandler, so it
        ''' must be filled separately from that call's arguments.
        ''' </summary>
        Dim view As clsFrmMain.MainFormView

    End Structure

End Class

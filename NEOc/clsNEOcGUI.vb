Imports System.Globalization
Imports FireBaseClient

Partial Public Class clsNEOcGUI
#Region "Private members"
    ''' <summary>
    ''' Private Shared, so there is one slot for the whole application domain, visible only
    ''' inside clsNEOcGUI, including its other partial parts.
    ''' </summary>
    Private Shared _thisGUI As clsNEOcGUI
#End Region 'Private members

#Region "Structures definitions"
#End Region    'Structures definitions

#Region "GUI declaration"
    'Main frames
    Public Shared frmStart As clsFrmStart
    ''' <summary>
    ''' These shared references can be reached from any thread, but Windows Forms controls must
    ''' only be touched on the thread that created them, so a worker thread has to go through
    ''' Invoke or BeginInvoke. The fields stay Nothing until assigned. They are not WithEvents,
    ''' so their events reach code only through AddHandler.
    ''' </summary>
    Public Shared frmMain As clsFrmMain
    ''' <summary>
    ''' Three fields of the same type. Each can hold its own instance, and assigning one leaves
    ''' the others unchanged.
    ''' </summary>
    Public Shared frmDialog As clsFrmDialog
    Public Shared frmCloudDialog As clsFrmDialog
    Public Shared frmSyncDialog As clsFrmDialog
    ''' <summary>
    ''' frmWelcome and frmECloud are plain Public Shared fields, like frmMain, not WithEvents. No
    ''' Handles clause can name them, so their events reach code only through AddHandler.
    ''' </summary>
    Public Shared frmWelcome As clsFormWelcome
    Public Shared frmECloud As clsFormECloud

    ''' <summary>
    ''' WithEvents means that assigning a new form here moves any Handles-clause handlers from
    ''' the old instance to the new one, and assigning Nothing detaches them. Events from a form
    ''' that is created and held only elsewhere are not seen through these handlers. Friend
    ''' limits access to this assembly.
    ''' </summary>
    Friend Shared WithEvents frmDiscover As clsFormDiscover
    ''' <summary>
    ''' frmFirmware, frmUploadAudioFiles and frmLogsList follow the same WithEvents rule as
    ''' frmDiscover. Assigning a new form to one of them moves its Handles-clause handlers to the
    ''' new form, so the old form's events stop being handled even if that form stays open.
    ''' </summary>
    Friend Shared WithEvents frmFirmware As clsFormFirmware
    Friend Shared WithEvents frmUploadAudioFiles As clsFormUploadAudioFiles
    Friend Shared WithEvents frmLogsList As clsFormLogsList

    ''' <summary>
    ''' Not WithEvents, unlike the forms above, so events of this grid form are only received
    ''' through AddHandler.
    ''' </summary>
    Public Shared frmFW As clsFrmDatagridTemplate

    ''' <summary>
    ''' One shared instance per dialog. Filter, FileName, InitialDirectory and Title keep their
    ''' values from the last use, so set each one needed before calling ShowDialog.
    ''' </summary>
    Public Shared dlgOpenFile As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' dlgSaveFile is reused the same way as dlgOpenFile. Properties such as OverwritePrompt and
    ''' DefaultExt also keep their last values between uses, and the field holds Nothing until an
    ''' instance is assigned.
    ''' </summary>
    Public Shared dlgSaveFile As System.Windows.Forms.SaveFileDialog

#End Region 'GUI declaration

    ''' <summary>
    ''' sSELECTED_TREE_ITEM is a value type. Assigning selectedTreeItem.path here changes the
    ''' shared field in place, but copying selectedTreeItem into a local and editing the copy
    ''' leaves the shared value unchanged. Until first set, both strings are Nothing and level
    ''' is 0.
    ''' </summary>
    Public Shared selectedTreeItem As sSELECTED_TREE_ITEM

    ''' <summary>
    ''' Nothing until a profile is assigned, so readers must allow for that.
    ''' </summary>
    Public Shared currentProfile As clsUserProfile
#Region "Culture Property"
    ''' <summary>
    ''' This is only a stored reference. Assigning it does not change
    ''' Thread.CurrentThread.CurrentCulture or CurrentUICulture, so formatting and resource
    ''' lookup follow it only where code passes it explicitly. It is Nothing until assigned.
    ''' </summary>
    Public Shared currentCulture As CultureInfo
#End Region 'Culture Property
#Region "Events definitions"
    ''' <summary>
    ''' These are Shared events, so every handler attached with AddHandler stays in one
    ''' application-wide list until RemoveHandler is called. A form that subscribes and is then
    ''' closed without removing its handlers stays reachable and keeps being called.
    ''' </summary>
    Public Shared Event evNewProject As evNewProjectEventHandler
    ''' <summary>
    ''' evOpenProject carries no arguments, unlike evOpenRecentProjectEvent, which receives the
    ''' recentPrj string from raiseOpenRecentProjectEvent.
    ''' </summary>
    Public Shared Event evOpenProject As evOpenProjectEventHandler
    Public Shared Event evCloseProject As evCloseProjectEventHandler
    Public Shared Event evSaveProject As evSaveProjectEventHandler
    Public Shared Event evSaveAsProject As evSaveAsProjectEventHandler
    Public Shared Event evPrintProject As evPrintProjectEventHandler
    ''' <summary>
    ''' The event name itself ends in Event, so AddHandler must name evOpenRecentProjectEvent, and
    ''' its delegate type is evOpenRecentProjectEventEventHandler.
    ''' </summary>
    Public Shared Event evOpenRecentProjectEvent As evOpenRecentProjectEventEventHandler
    ''' <summary>
    ''' evExitApp and evRestartApp take no arguments. raiseExitAppEvent and raiseRestartAppEvent
    ''' return only after every attached handler has run, so code after those calls still executes
    ''' unless a handler throws.
    ''' </summary>
    Public Shared Event evExitApp As evExitAppEventHandler
    Public Shared Event evRestartApp As evRestartAppEventHandler
    ''' <summary>
    ''' evChangeConnectionMode, evChangeLanguage and evChangeDateFormat carry no new value, so a
    ''' handler has to read the current setting from somewhere other than the event arguments.
    ''' </summary>
    Public Shared Event evChangeConnectionMode As evChangeConnectionModeEventHandler
    Public Shared Event evChangeLanguage As evChangeLanguageEventHandler
    Public Shared Event evChangeDateFormat As evChangeDateFormatEventHandler
    ''' <summary>
    ''' raiseTreeItemSelected fires this only when type, key or view changed. Handlers receive type
    ''' and key but not the view; they can read selectedTreeItem.view, which is already updated when
    ''' the event fires.
    ''' </summary>
    Public Shared Event evTreeItemSelected As evTreeItemSelectedEventHandler
    Public Shared Event evChangeSystemLinkState As evChangeSystemLinkStateEventHandler
    Public Shared Event evImportSystemFromProject As evImportSystemFromProjectEventHandler
    Public Shared Event evExportSystemFromProject As evExportSystemFromProjectEventHandler
    Public Shared Event evUnlinkSystemFromProject As evUnlinkSystemFromProjectEventHandler
    Public Shared Event evImportPreferences As evImportPreferencesEventHandler
    Public Shared Event evExportPreferences As evExportPreferencesEventHandler

    ''' <summary>
    ''' Handlers get type, address and model in that order, all as strings, exactly as
    ''' raiseAddNewEquipment forwards them.
    ''' </summary>
    Public Shared Event evAddNewEquipment As evAddNewEquipmentEventHandler
    ''' <summary>
    ''' evRemoveEquipment identifies the equipment by its key string alone.
    ''' </summary>
    Public Shared Event evRemoveEquipment As evRemoveEquipmentEventHandler

    ''' <summary>
    ''' A Visual Basic event cannot use a delegate that has a return type. The Request events
    ''' therefore cannot hand a value back from a handler, so any answer has to travel through
    ''' the arguments or through a later call.
    ''' </summary>
    Public Shared Event evRequestLogNumDays As evRequestLogNumDaysEventHandler
    ''' <summary>
    ''' An omitted key reaches handlers as an empty string, but a caller that passes Nothing
    ''' explicitly sends Nothing. Handlers should therefore test with String.IsNullOrEmpty rather
    ''' than comparing to an empty string.
    ''' </summary>
    Public Shared Event evRequestLogList As evRequestLogListEventHandler

    ''' <summary>
    ''' evDeviceDiscoverShowWindow, evDeviceDiscoverStart and evDeviceDiscoverStop take no
    ''' arguments. Each raise runs all of its handlers to completion before the raiser returns.
    ''' </summary>
    Public Shared Event evDeviceDiscoverShowWindow As evDeviceDiscoverShowWindowEventHandler
    Public Shared Event evDeviceDiscoverStart As evDeviceDiscoverStartEventHandler
    Public Shared Event evDeviceDiscoverStop As evDeviceDiscoverStopEventHandler
    Public Shared Event evAddNewLiveEquipment As evAddNewLiveEquipmentEventHandler
    Public Shared Event evImportSystemFromDevice As evImportSystemFromDeviceEventHandler
    ''' <summary>
    ''' raiseConnectLiveEquipment raises this event with the discovered device first and the project
    ''' device key second.
    ''' </summary>
    Public Shared Event evAssignLiveEquipment As evAssignLiveEquipmentEventHandler
    Public Shared Event evIdentifyDevice As evIdentifyDeviceEventHandler
    Public Shared Event evChangeDeviceIP As evChangeDeviceIPEventHandler
    Public Shared Event evDiscoverFactoryReset As evDiscoverFactoryResetEventHandler
    ''' <summary>
    ''' evUnlinkExtension receives only an IP with no MAC, unlike the identify, change-IP and
    ''' factory-reset events above it.
    ''' </summary>
    Public Shared Event evUnlinkExtension As evUnlinkExtensionEventHandler
    Public Shared Event evUnassignLiveEquipment As evUnassignLiveEquipmentEventHandler
    Public Shared Event evDiscoverFromHereToThere As evDiscoverFromHereToThereEventHandler
    Public Shared Event evDiscoverThis As evDiscoverThisEventHandler
    Public Shared Event evDiscoverAll As evDiscoverAllEventHandler
    Public Shared Event evDeviceFirmwareStart As evDeviceFirmwareStartEventHandler
    Public Shared Event evDeviceFirmwareStop As evDeviceFirmwareStopEventHandler
    Public Shared Event evDeviceFirmwareUpdateOk As evDeviceFirmwareUpdateOkEventHandler
    Public Shared Event evDeviceFirmwareUpdateKo As evDeviceFirmwareUpdateKoEventHandler
    Public Shared Event evDeviceFirmwareActionRequest As evDeviceFirmwareActionRequestEventHandler
    Public Shared Event evRequestPresetList As evRequestPresetListEventHandler
    Public Shared Event evLoadPreset As evLoadPresetEventHandler
    Public Shared Event evAddPreset As evAddPresetEventHandler
    Public Shared Event evReplacePreset As evReplacePresetEventHandler
    Public Shared Event evDeletePreset As evDeletePresetEventHandler
    Public Shared Event evExportPresetToFile As evExportPresetToFileEventHandler
    Public Shared Event evImportPresetFromFile As evImportPresetFromFileEventHandler

    Public Shared Event evStopPresetListRefresh As evStopPresetListRefreshEventHandler
    ''' <summary>
    ''' raiseStartPresetListRefresh passes a waitTxt string, while Stop refresh raisers such as
    ''' raiseNeoInfoStopRefresh pass nothing. Only the Start side hands its handlers text.
    ''' </summary>
    Public Shared Event evStartPresetListRefresh As evStartPresetListRefreshEventHandler

    ''' <summary>
    ''' evStartEventManagement receives isVA before waitTxt, the reverse of the usual text-first
    ''' order of the other Start refresh events.
    ''' </summary>
    Public Shared Event evStartEventManagement As evStartEventManagementEventHandler
    Public Shared Event evStopEventManagement As evStopEventManagementEventHandler
    ''' <summary>
    ''' evDeleteTrigger, evDeleteCondition, evDeleteAction and evDeleteEvent each take a String
    ''' array of ids. One raise can carry several deletions, and an empty array still raises the
    ''' event.
    ''' </summary>
    Public Shared Event evDeleteTrigger As evDeleteTriggerEventHandler
    ''' <summary>
    ''' arg1, arg2 and arg3 are typed As Object, so handlers must cast them. A cast to the wrong
    ''' type fails only at run time, not at compile time.
    ''' </summary>
    Public Shared Event evAddTrigger As evAddTriggerEventHandler
    ''' <summary>
    ''' evAddCondition carries the expression, name and description with no id.
    ''' evConditionExpression adds an id in front of the same three strings.
    ''' </summary>
    Public Shared Event evAddCondition As evAddConditionEventHandler
    Public Shared Event evDeleteCondition As evDeleteConditionEventHandler
    Public Shared Event evConditionExpression As evConditionExpressionEventHandler
    Public Shared Event evDeleteAction As evDeleteActionEventHandler
    ''' <summary>
    ''' evAddAction passes action As Object, so, as with the trigger arguments, handlers cast it and
    ''' a mismatch shows up only at run time.
    ''' </summary>
    Public Shared Event evAddAction As evAddActionEventHandler
    Public Shared Event evEditAction As evEditActionEventHandler
    ''' <summary>
    ''' evEditActionApply carries the same four values as evEditAction plus an args array of Object.
    ''' </summary>
    Public Shared Event evEditActionApply As evEditActionApplyEventHandler
    Public Shared Event evDeleteEvent As evDeleteEventEventHandler
    ''' <summary>
    ''' evAddEvent passes eleven values. state, stackable, isVA and isEvac are Boolean; priority,
    ''' override and timeout are strings; and ev is As Object for handlers to cast.
    ''' </summary>
    Public Shared Event evAddEvent As evAddEventEventHandler
    Public Shared Event evEnableEvent As evEnableEventEventHandler
    Public Shared Event evEnableEvents As evEnableEventsEventHandler

    Public Shared Event evEventEditStart As evEventEditStartEventHandler
    ''' <summary>
    ''' evEventEditApply puts id before type, the reverse of evEventEditStart, which starts with
    ''' type.
    ''' </summary>
    Public Shared Event evEventEditApply As evEventEditApplyEventHandler
    Public Shared Event evExportEventsToFile As evExportEventsToFileEventHandler
    Public Shared Event evImportEventsFromFile As evImportEventsFromFileEventHandler
    Public Shared Event evEventsFactoryReset As evEventsFactoryResetEventHandler

    Public Shared Event evEnterEventsEditMode As evEnterEventsEditModeEventHandler
    Public Shared Event evExitEventsEditMode As evExitEventsEditModeEventHandler

    Public Shared Event evUploadProjectBackup As evUploadProjectBackupEventHandler
    Public Shared Event evDownloadProjectBackup As evDownloadProjectBackupEventHandler
    Public Shared Event evRemoveUploadedProjectBackup As evRemoveUploadedProjectBackupEventHandler

    Public Shared Event evStartZoneRefresh As evStartZoneRefreshEventHandler
    Public Shared Event evStopZoneRefresh As evStopZoneRefreshEventHandler
    Public Shared Event evAddZone As evAddZoneEventHandler
    Public Shared Event evAddNZones As evAddNZonesEventHandler
    Public Shared Event evDeleteZone As evDeleteZoneEventHandler
    Public Shared Event evDeleteZones As evDeleteZonesEventHandler
    Public Shared Event evSetDefaultZoneConfig As evSetDefaultZoneConfigEventHandler
    Public Shared Event evCopyVolsPAtoVA As evCopyVolsPAtoVAEventHandler
    Public Shared Event evEnableAllVAvols As evEnableAllVAvolsEventHandler
    Public Shared Event evDisableAllVAvols As evDisableAllVAvolsEventHandler
    ''' <summary>
    ''' evZoneEditNameDesc sends id, name and description. evChEditNameDesc carries the same strings
    ''' with a channel type inserted after the id.
    ''' </summary>
    Public Shared Event evZoneEditNameDesc As evZoneEditNameDescEventHandler
    Public Shared Event evZoneEditDisarm As evZoneEditDisarmEventHandler
    ''' <summary>
    ''' Zone volumes travel as strings, so parsing and range checks fall to the handlers, as they do
    ''' for channel volumes.
    ''' </summary>
    Public Shared Event evZoneEditVolume As evZoneEditVolumeEventHandler
    ''' <summary>
    ''' evZoneEditVolumeVA puts an enable flag before the volume string, the same order as
    ''' evChEditVolumeVA minus the channel type.
    ''' </summary>
    Public Shared Event evZoneEditVolumeVA As evZoneEditVolumeVAEventHandler
    Public Shared Event evZoneEditRouting As evZoneEditRoutingEventHandler
    ''' <summary>
    ''' The single source string applies to every id in the array, so handlers route all listed
    ''' zones to the same source.
    ''' </summary>
    Public Shared Event evMultiZoneEditRouting As evMultiZoneEditRoutingEventHandler
    Public Shared Event evZoneEditChannels As evZoneEditChannelsEventHandler
    Public Shared Event evZoneEditOverrides As evZoneEditOverridesEventHandler
    ''' <summary>
    ''' Zone mute is a Boolean here, while evChEditMute passes mute as a String, so the two kinds of
    ''' handler must read the value differently.
    ''' </summary>
    Public Shared Event evZoneEditMute As evZoneEditMuteEventHandler
    Public Shared Event evZoneEditMultiMute As evZoneEditMultiMuteEventHandler

    Public Shared Event evZoneGroupsStartRefresh As evZoneGroupsStartRefreshEventHandler
    Public Shared Event evZoneGroupsStopRefresh As evZoneGroupsStopRefreshEventHandler
    ''' <summary>
    ''' justCheck arrives as False whenever the caller of raiseZoneGroupsSetConfig omits it, so a
    ''' handler sees True only when a caller passes it explicitly.
    ''' </summary>
    Public Shared Event evZoneGroupsSetConfig As evZoneGroupsSetConfigEventHandler

    Public Shared Event evZalrovioDevsStartRefresh As evZalrovioDevsStartRefreshEventHandler
    Public Shared Event evZalrovioDevsStopRefresh As evZalrovioDevsStopRefreshEventHandler
    ''' <summary>
    ''' sysZones and buttonZones are ByRef, so a handler may replace either Collection and the
    ''' caller receives the new one. With several handlers, each sees what the previous one left.
    ''' </summary>
    Public Shared Event evZalrovioDevRequestButtonZones As evZalrovioDevRequestButtonZonesEventHandler
    ''' <summary>
    ''' The edit event takes the button zones as a String array, while the request event above
    ''' exchanges them as Collections.
    ''' </summary>
    Public Shared Event evZalrovioDevEditButtonZones As evZalrovioDevEditButtonZonesEventHandler
    Public Shared Event evZalrovioDevEditPrio As evZalrovioDevEditPrioEventHandler
    Public Shared Event evZalrovioDevEditDesc As evZalrovioDevEditDescEventHandler
    Public Shared Event evZalrovioDevEditVolPA As evZalrovioDevEditVolPAEventHandler
    Public Shared Event evZalrovioDevEditVolVA As evZalrovioDevEditVolVAEventHandler
    Public Shared Event evZalrovioDevAdd As evZalrovioDevAddEventHandler
    Public Shared Event evZalrovioDevDelete As evZalrovioDevDeleteEventHandler
    Public Shared Event evZalrovioDevRequestFreeZalrovioDirs As evZalrovioDevRequestFreeZalrovioDirsEventHandler
    Public Shared Event evZalrovio2SetConfig As evZalrovio2SetConfigEventHandler
    Public Shared Event evZalrovio2DevDelete As evZalrovio2DevDeleteEventHandler
    Public Shared Event evZALROVIONetDeviceLocking As evZALROVIONetDeviceLockingEventHandler

    Public Shared Event evPAZCDevsStartRefresh As evPAZCDevsStartRefreshEventHandler
    Public Shared Event evPAZCDevsStopRefresh As evPAZCDevsStopRefreshEventHandler
    Public Shared Event evPAZCrequestFreeAddresses As evPAZCrequestFreeAddressesEventHandler
    Public Shared Event evPAZCrequestZones As evPAZCrequestZonesEventHandler
    Public Shared Event evPAZCconfig As evPAZCconfigEventHandler

    Public Shared Event evAudioSourceEditNameDesc As evAudioSourceEditNameDescEventHandler
    Public Shared Event evAudioSourceEditVolume As evAudioSourceEditVolumeEventHandler
    Public Shared Event evAudioSourceEditMute As evAudioSourceEditMuteEventHandler

    Public Shared Event evAudioMsgUploadList As evAudioMsgUploadListEventHandler
    Public Shared Event evAudioMsgAbortList As evAudioMsgAbortListEventHandler
    Public Shared Event evAudioMsgRetryList As evAudioMsgRetryListEventHandler
    Public Shared Event evAudioMsgClearFromQueue As evAudioMsgClearFromQueueEventHandler
    Public Shared Event evAudioMsgDownload As evAudioMsgDownloadEventHandler
    Public Shared Event evAudioMsgOpenUploader As evAudioMsgOpenUploaderEventHandler
    Public Shared Event evAudioMsgSetInfo As evAudioMsgSetInfoEventHandler
    Public Shared Event evAudioMsgDelete As evAudioMsgDeleteEventHandler
    Public Shared Event evAudioMsgSetAsEVAC As evAudioMsgSetAsEVACEventHandler
    Public Shared Event evAudioMsgSetAsALERT As evAudioMsgSetAsALERTEventHandler

    Public Shared Event evGpioEditFunction As evGpioEditFunctionEventHandler
    Public Shared Event evGpioStartRefresh As evGpioStartRefreshEventHandler
    Public Shared Event evGpioStopRefresh As evGpioStopRefreshEventHandler
    Public Shared Event evStatusInputEnable As evStatusInputEnableEventHandler
    Public Shared Event evStatusInputEditFunction As evStatusInputEditFunctionEventHandler
    Public Shared Event evStatusInputEditNCMode As evStatusInputEditNCModeEventHandler
    Public Shared Event evStatusInputsStartRefresh As evStatusInputsStartRefreshEventHandler
    Public Shared Event evStatusInputsStopRefresh As evStatusInputsStopRefreshEventHandler

    Public Shared Event evSpeakerLinesStartRefresh As evSpeakerLinesStartRefreshEventHandler
    Public Shared Event evSpeakerLinesStopRefresh As evSpeakerLinesStopRefreshEventHandler
    Public Shared Event evSpeakerLineChangeEOL As evSpeakerLineChangeEOLEventHandler
    Public Shared Event evSpeakerLineChangeNomImp As evSpeakerLineChangeNomImpEventHandler
    Public Shared Event evSpeakerLineEnableImpSup As evSpeakerLineEnableImpSupEventHandler
    Public Shared Event evSpeakerLineEnableImpSupProt As evSpeakerLineEnableImpSupProtEventHandler
    Public Shared Event evChOutEnableAmpChSup As evChOutEnableAmpChSupEventHandler
    Public Shared Event evCalibrateSpeakerLinesImpedance As evCalibrateSpeakerLinesImpedanceEventHandler
    Public Shared Event evSpeakerLinesImpedanceTolerance As evSpeakerLinesImpedanceToleranceEventHandler

    Public Shared Event evNeoInfoEditPlace As evNeoInfoEditPlaceEventHandler

    Public Shared Event evRemoveNEOextensions As evRemoveNEOextensionsEventHandler
    Public Shared Event evRemoveNEOmaster As evRemoveNEOmasterEventHandler
    Public Shared Event evUnlinkNEOextensions As evUnlinkNEOextensionsEventHandler
    ''' <summary>
    ''' startIP and endIP are forwarded as plain strings, with no parsing or ordering check in
    ''' raiseLaunchFlexnetDiscover.
    ''' </summary>
    Public Shared Event evLaunchFlexnetDiscover As evLaunchFlexnetDiscoverEventHandler

    Public Shared Event evNeoInfoStartRefresh As evNeoInfoStartRefreshEventHandler
    ''' <summary>
    ''' This name is spelled with a lower-case i. Visual Basic identifiers ignore case, so
    ''' AddHandler written with evNeoInfoStopRefresh binds to this same event.
    ''' </summary>
    Public Shared Event evNeoinfoStopRefresh As evNeoinfoStopRefreshEventHandler

    ''' <summary>
    ''' evResetNEOdevice and evECloudGetDeviceLink identify the device by a single key string.
    ''' </summary>
    Public Shared Event evResetNEOdevice As evResetNEOdeviceEventHandler

    Public Shared Event evECloudGetDeviceLink As evECloudGetDeviceLinkEventHandler

    ''' <summary>
    ''' The access and PIN values both travel as strings keyed by id, so any format check is left to
    ''' the handlers.
    ''' </summary>
    Public Shared Event evNeoAccessEditAccess As evNeoAccessEditAccessEventHandler
    Public Shared Event evNeoAccessEditPin As evNeoAccessEditPinEventHandler
    Public Shared Event evNeoAccessStartRefresh As evNeoAccessStartRefreshEventHandler
    Public Shared Event evNeoAccessStopRefresh As evNeoAccessStopRefreshEventHandler

    ''' <summary>
    ''' evNeoPttConfigEditValue, like evVAConfigGeneralChange, carries an id and one string value.
    ''' </summary>
    Public Shared Event evNeoPttConfigEditValue As evNeoPttConfigEditValueEventHandler
    Public Shared Event evNeoPttConfigStartRefresh As evNeoPttConfigStartRefreshEventHandler
    Public Shared Event evNeoPttConfigStopRefresh As evNeoPttConfigStopRefreshEventHandler

    Public Shared Event evVAConfigGeneralChange As evVAConfigGeneralChangeEventHandler
    Public Shared Event evVAConfigGeneralStartRefresh As evVAConfigGeneralStartRefreshEventHandler
    Public Shared Event evVAConfigGeneralStopRefresh As evVAConfigGeneralStopRefreshEventHandler

    ''' <summary>
    ''' Handlers receive id, param, action and devKey in that order. All four are strings, so a
    ''' swapped pair still compiles.
    ''' </summary>
    Public Shared Event evNeoAdvancedDoAction As evNeoAdvancedDoActionEventHandler
    Public Shared Event evNeoAdvancedEditParameter As evNeoAdvancedEditParameterEventHandler
    Public Shared Event evNeoAdvancedStartRefresh As evNeoAdvancedStartRefreshEventHandler
    Public Shared Event evNeoAdvancedStopRefresh As evNeoAdvancedStopRefreshEventHandler

    Public Shared Event evNeoSerialPortsDoAction As evNeoSerialPortsDoActionEventHandler
    Public Shared Event evNeoSerialPortsEditParameter As evNeoSerialPortsEditParameterEventHandler
    Public Shared Event evNeoSerialPortsStartRefresh As evNeoSerialPortsStartRefreshEventHandler
    Public Shared Event evNeoSerialPortsStopRefresh As evNeoSerialPortsStopRefreshEventHandler

    Public Shared Event evPrefsRequestLanguages As evPrefsRequestLanguagesEventHandler
    Public Shared Event evPrefsRequestDateFormats As evPrefsRequestDateFormatsEventHandler
    Public Shared Event evPrefsRequestUsers As evPrefsRequestUsersEventHandler
    Public Shared Event evPrefsRequestContactInfo As evPrefsRequestContactInfoEventHandler
    Public Shared Event evPrefsSetLanguage As evPrefsSetLanguageEventHandler
    Public Shared Event evPrefsSetDateFormat As evPrefsSetDateFormatEventHandler
    Public Shared Event evPrefsAddUser As evPrefsAddUserEventHandler
    Public Shared Event evPrefsEditUser As evPrefsEditUserEventHandler
    Public Shared Event evPrefsDeleteUser As evPrefsDeleteUserEventHandler
    ''' <summary>
    ''' Contact info is matched by name. Add sends five strings, Edit sends the current name
    ''' followed by five new values, and Delete sends the name alone.
    ''' </summary>
    Public Shared Event evPrefsAddContactInfo As evPrefsAddContactInfoEventHandler
    Public Shared Event evPrefsEditContactInfo As evPrefsEditContactInfoEventHandler
    Public Shared Event evPrefsDeleteContactInfo As evPrefsDeleteContactInfoEventHandler

    ''' <summary>
    ''' evShowHelp and evCheckUpdate take no arguments.
    ''' </summary>
    Public Shared Event evShowHelp As evShowHelpEventHandler
    Public Shared Event evCheckUpdate As evCheckUpdateEventHandler

    ''' <summary>
    ''' minGain and maxGain are ByRef, and a multicast raise hands the same variables to each
    ''' handler in turn. For example, if the caller presets 0 and 0, one handler sets maxGain to 12
    ''' and a later one sets it to 6, the caller reads 6 because the last write wins.
    ''' </summary>
    Public Shared Event evRequestMinMaxGain As evRequestMinMaxGainEventHandler
    ''' <summary>
    ''' chs and chsZone are ByRef, so a handler may assign new Collection objects and the caller
    ''' receives them. Each later handler sees the Collections the previous handler left.
    ''' </summary>
    Public Shared Event evRequestZoneOutputChannels As evRequestZoneOutputChannelsEventHandler
    Public Shared Event evRequestZoneOutputOverrides As evRequestZoneOutputOverridesEventHandler
    Public Shared Event evRequestAvailableAudioInputs As evRequestAvailableAudioInputsEventHandler
    Public Shared Event evRequestAvailableSpareChannels As evRequestAvailableSpareChannelsEventHandler
    Public Shared Event evRequestChEqBands As evRequestChEqBandsEventHandler
    ''' <summary>
    ''' evSetChEqBands passes the caller's Collection itself. Items a handler adds or removes
    ''' therefore change the caller's Collection, even though the reference cannot be replaced.
    ''' </summary>
    Public Shared Event evSetChEqBands As evSetChEqBandsEventHandler

    Public Shared Event evChEditNameDesc As evChEditNameDescEventHandler
    Public Shared Event evChEditVolume As evChEditVolumeEventHandler
    ''' <summary>
    ''' evChEditOutputVolume has no channel type, unlike evChEditVolume, so its id alone selects the
    ''' output.
    ''' </summary>
    Public Shared Event evChEditOutputVolume As evChEditOutputVolumeEventHandler
    Public Shared Event evChEditVolumeVA As evChEditVolumeVAEventHandler
    ''' <summary>
    ''' mute is a String here, and evChEditMultiMute uses the same String form to apply one value to
    ''' all its ids.
    ''' </summary>
    Public Shared Event evChEditMute As evChEditMuteEventHandler
    Public Shared Event evChEditMultiMute As evChEditMultiMuteEventHandler
    Public Shared Event evChEditEq As evChEditEqEventHandler
    Public Shared Event evChInEditLSE As evChInEditLSEEventHandler
    Public Shared Event evChOutEditLoudness As evChOutEditLoudnessEventHandler
    Public Shared Event evChOutEditSetAsSpareChannel As evChOutEditSetAsSpareChannelEventHandler
    Public Shared Event evChOutEditSpareChannel As evChOutEditSpareChannelEventHandler

    Public Shared Event evCobranetStartRefresh As evCobranetStartRefreshEventHandler
    Public Shared Event evCobranetStopRefresh As evCobranetStopRefreshEventHandler
    Public Shared Event evCobranetAddSource As evCobranetAddSourceEventHandler
    Public Shared Event evCobranetRemoveSource As evCobranetRemoveSourceEventHandler
    Public Shared Event evCobranetEditSource As evCobranetEditSourceEventHandler
    ''' <summary>
    ''' Despite the Get name, this event, like the Request events, cannot return a value through its
    ''' delegate. Any stream information has to come back through its arguments or a later call.
    ''' </summary>
    Public Shared Event evGetAES67StreamInfo As evGetAES67StreamInfoEventHandler
    Public Shared Event evCobranetEditBroadcastValue As evCobranetEditBroadcastValueEventHandler

    Public Shared Event evScreensaverStartRefresh As evScreensaverStartRefreshEventHandler
    Public Shared Event evScreensaverStopRefresh As evScreensaverStopRefreshEventHandler
    Public Shared Event evScreensaverEditValue As evScreensaverEditValueEventHandler

    Public Shared Event evMasterBackupStartRefresh As evMasterBackupStartRefreshEventHandler
    Public Shared Event evMasterBackupStopRefresh As evMasterBackupStopRefreshEventHandler
    Public Shared Event evMasterBackupEditValues As evMasterBackupEditValuesEventHandler

    Public Shared Event evFlexNetStartRefresh As evFlexNetStartRefreshEventHandler
    Public Shared Event evFlexNetStopRefresh As evFlexNetStopRefreshEventHandler

    Public Shared Event evVLANEditValue As evVLANEditValueEventHandler

    ''' <summary>
    ''' Each of these single-setting events has its own delegate type. Changing one signature
    ''' affects only that event and its handlers, never its neighbours.
    ''' </summary>
    Public Shared Event evNeoEnableSubnetBroadcastMode As evNeoEnableSubnetBroadcastModeEventHandler

    Public Shared Event evNeoEnablePortXAudioOnEMGEdit As evNeoEnablePortXAudioOnEMGEditEventHandler

    Public Shared Event evNeoEnablePortXDataOnEMGEdit As evNeoEnablePortXDataOnEMGEditEventHandler

    Public Shared Event evSetNeoECIGeneralEntryPoint As evSetNeoECIGeneralEntryPointEventHandler

    Public Shared Event evSetNeoStatusOutConfig As evSetNeoStatusOutConfigEventHandler

    Public Shared Event evSetNeoECIautoReset As evSetNeoECIautoResetEventHandler

    Public Shared Event evSetNeoECIqueueVAmsgs As evSetNeoECIqueueVAmsgsEventHandler

    Public Shared Event evSetNeoRecOutActiveHigh As evSetNeoRecOutActiveHighEventHandler

    ''' <summary>
    ''' Removing a handler from evPrioConfigStartRefresh leaves any handler on
    ''' evPrioConfigStopRefresh attached, because each event keeps its own handler list.
    ''' </summary>
    Public Shared Event evPrioConfigStartRefresh As evPrioConfigStartRefreshEventHandler
    Public Shared Event evPrioConfigStopRefresh As evPrioConfigStopRefreshEventHandler
    Public Shared Event evSetInputPrioGain As evSetInputPrioGainEventHandler
    Public Shared Event evSetOutChPrioConfig As evSetOutChPrioConfigEventHandler

    Public Shared Event evLiveSourcesStartRefresh As evLiveSourcesStartRefreshEventHandler
    Public Shared Event evLiveSourcesStopRefresh As evLiveSourcesStopRefreshEventHandler
    Public Shared Event evSetLiveSourceConfiguration As evSetLiveSourceConfigurationEventHandler

    ''' <summary>
    ''' The order of these declarations has no effect at run time. Only the order of raises matters,
    ''' and within one event the order of AddHandler calls.
    ''' </summary>
    Public Shared Event evOutputDelaysStartRefresh As evOutputDelaysStartRefreshEventHandler
    Public Shared Event evOutputDelaysStopRefresh As evOutputDelaysStopRefreshEventHandler
    Public Shared Event evSetOutputDelays As evSetOutputDelaysEventHandler

#End Region 'Events definitions

End Class 'clsNEOcGUI

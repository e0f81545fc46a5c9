' Hosts the property area of a window: a filter tree fills the left pane of scProperties, and one
' pre-built view per viewItemList member is stacked in the right pane, with only the current one
' visible. Every view is created and hidden when the window handle is created. Callers then switch
' views through pShowViewItemList, which stores the view's positional parameters for
' pShowCurrentViewItemList to replay. currentViewItemList, currentViewItemListParams and
' itemListShowed are shared state, and the hide, refresh and message methods clear itemListShowed
' so that the next show call displays the current view again. A viewMessages text can replace the
' views: while it is up, pShowViewItemList only records the requested view, and
' pShowCurrentViewItemList later clears the message and shows that view. The one exception is
' NeoInfo while the controller-not-installed message is set.
Imports System.Windows.Forms

Partial Public Class clsFrmPropertyViewMain
    ''' <summary>
    ''' Each view wrapper stays Nothing until the HandleCreated handler builds it. All of them live
    ''' in Panel2 of scProperties except viewFilters, which fills Panel1.
    ''' </summary>
    Public viewFilters As clsFrmPropertyFiltersView
    Public viewItemProps As clsFrmPropertyDataGridView
    Public viewLogList As clsFormLogsList
    ''' <summary>
    ''' The same preset list type is used twice, once per controller target. The backup instance is
    ''' docked at the bottom of Panel2 and is only shown when General.Sistema.MasterBackupEnabled is
    ''' set.
    ''' </summary>
    Public viewPresetList As clsFormPresetList
    Public viewPresetBackupList As clsFormPresetList
    Public viewEventList As clsFormEventList
    Public viewTriggerList As clsFormTriggerList
    Public viewConditionList As clsFormConditionList
    Public viewActionList As clsFormActionList
    Public viewZoneList As clsFormZoneList
    Public viewZoneGroupList As clsFormZoneGroupList
    Public viewZalrovioMicsList As clsFormZalrovioMicsList
    Public viewGpioList As clsFormGpioList
    Public viewNeoCobranetSourcesList As clsFormNeoCobranetSources
    Public viewNeoCnBroadcast As clsFormNeoCobranetBroadcast
    Public viewNeoScreensaver As clsFormNeoScreensaver
    Public viewStatusInputList As clsFormStatusInputList
    Public viewSpeakerLinesList As clsFormSpeakerLinesList
    Public viewNeoInfo As clsFormNeoInfo
    Public viewNeoAccess As clsFormNeoAccess
    Public viewNeoPttConfig As clsFormPttConfig
    Public viewNeoAdvanced As clsFormNEOadvanced
    Public viewNeoSerialPorts As clsFormNEOserialPorts
    Public viewVAConfigGeneral As clsFormVAConfigGeneral
    Public viewPAZClist As clsFormPAZClist
    Public viewNeoFlexNet As clsFormNeoFlexNet
    Public viewNeoPrioConfig As clsFormPrioConfig
    Public viewNeoLiveSources As clsFormLiveSources
    Public viewNeoOutputDelays As clsFormOutputDelays
    Public viewNeoPlusMasterBackup As clsFormMasterBackup
    Public viewNeoPlusZALROVIONetDomain As clsFormZALROVIONetDomain

    ''' <summary>
    ''' The edit-mode toolbar shared by the Actions, Conditions, Events and Triggers views.
    ''' pShowCurrentViewItemList decides whether it is visible.
    ''' </summary>
    Public tsEventEditMode As clsEventEditModeToolbar
    ''' <summary>
    ''' The label that shows a viewMessages text in place of the views. It is a class-level Dim, so
    ''' it is private.
    ''' </summary>
    Dim lblViewMessage As New Label
    ''' <summary>
    ''' Identifies which view currently owns Panel2. Every member except None maps to one view field
    ''' (Presets maps to two), and each Select Case below dispatches on this value.
    ''' </summary>
    Enum viewItemList
        None = 0
        Logs
        Presets
        Events
        Triggers
        Conditions
        Actions
        Zones
        ZoneGroups
        OutputDelays
        ZALROVIO
        PAZC
        NeoFlexNet
        NeoGpio
        NeoStatusInputs
        NeoSpeakerLines
        NeoInfo
        NeoAccess
        NeoPttConfig
        NeoAdvanced
        VaConfig
        NeoCobranetSources
        NeoCobranetBroadcast
        NeoScreensaver
        NeoPrioConfig
        NeoLiveSources
        NeoSerialPorts
        MasterBackup
        ZALROVIONetDomain
    End Enum


    ''' <summary>
    ''' These values also index viewMessageText, so the order of the members and the order of that
    ''' array must stay in step.
    ''' </summary>
    Enum viewMessages
        None = 0
        UpdatingSystem
        ErrorModelMismatch
        ErrorDeviceDisconnected
        ErrorControllerDisconnected
        ErrorControllerNotInstalled
        ErrorModelUnknown
        ErrorFirmwareNotCompatible
    End Enum

    ''' <summary>
    ''' Changed only by pShowViewItemList and pCurrentViewClear. The hide, refresh and show methods
    ''' read it to pick the view.
    ''' </summary>
    Public currentViewItemList As viewItemList = viewItemList.None
    ''' <summary>
    ''' Holds the ParamArray from the last pShowViewItemList call. Each Case in
    ''' pShowCurrentViewItemList reads fixed indices with fixed types; for example, Zones expects a
    ''' String, two Booleans and a clsFormZoneList.ItemTypeToShow, in that order.
    ''' </summary>
    Private currentViewItemListParams() As Object
    ''' <summary>
    ''' True once pShowCurrentViewItemList has displayed the current view, which makes further show
    ''' calls no-ops. pShowViewItemList, the hide and refresh methods and pShowMessage set it back
    ''' to False.
    ''' </summary>
    Private itemListShowed As Boolean = False
    ''' <summary>
    ''' True while lblViewMessage is showing a message. pShowCurrentViewItemList clears it.
    ''' </summary>
    Private messageShowed As Boolean = False
    ''' <summary>
    ''' Keeps the id of the last message passed to pShowMessage. Nothing in this class resets it
    ''' when the label is hidden, so later checks see the last message shown, not necessarily a
    ''' visible one.
    ''' </summary>
    Private messageShowedId As viewMessages = viewMessages.None
    ''' <summary>
    ''' Indexed by the integer value of viewMessages. For example, ErrorModelMismatch (2) selects
    ''' the third entry and None (0) selects String.Empty, so a new message needs an enum member and
    ''' a string at the same position.
    ''' </summary>
    Private ReadOnly viewMessageText() As String = {String.Empty, _
                                                   My.Resources.StringResources.ActualizandoSistema, _
                                                   My.Resources.StringResources.ErrorEquipoModeloNoEsperado, _
                                                   My.Resources.StringResources.ErrorEquipoNoConexion, _
                                                   My.Resources.StringResources.ErrorControladorSistemaNoConexion, _
                                                   My.Resources.StringResources.ErrorControladorSistemaNoInstalado, _
                                                   My.Resources.StringResources.ErrorModeloDeEquipoDesconocido, _
                                                   My.Resources.StringResources.ErrorVersionDeFirmwareNoCompatible}


    ''' <summary>
    ''' Only runs the designer setup. Every view is created later, in the HandleCreated handler, so
    ''' the view fields are still Nothing right after construction.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Builds every view and toolbar, parents each one to a pane of scProperties, docks it and
    ''' hides it, so that later switching only toggles visibility.
    ''' </summary>
    Private Sub clsFrmPropertyViewMain_HandleCreated(sender As System.Object, e As System.EventArgs) Handles Me.HandleCreated
        ' Paints the form through an off-screen buffer, which reduces flicker while views are
        ' swapped in Panel2.
        Me.DoubleBuffered = True
        ' Keeps the two bottom-docked halves (zone audio-message backup and backup presets) sized
        ' to half of Panel2 as it resizes.
        AddHandler scProperties.Panel2.Resize, AddressOf hResizePanel2
        ' The label is hidden, auto-sized and placed at 20,20. It is added to Panel2 before any
        ' view, so it sits at the front of the z-order and draws above the views added after it.
        lblViewMessage.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblViewMessage.Visible = False
        lblViewMessage.AutoSize = True
        lblViewMessage.Top = 20
        lblViewMessage.Left = 20

        scProperties.Panel2.Controls.Add(lblViewMessage)

        viewFilters = New clsFrmPropertyFiltersView
        ' A Form must have TopLevel set to False before WinForms accepts it as a child in another
        ' control's Controls collection. Each hosted form below does the same.
        viewFilters.TopLevel = False
        Me.scProperties.Panel1.Controls.Add(viewFilters)
        viewFilters.Dock = DockStyle.Fill
        viewFilters.Hide()
        ' Expanding the tree can scroll it, so the first node is made the top node again. The
        ' count check avoids indexing Nodes(0) on an empty tree.
        viewFilters.tvFilters.ExpandAll()
        If viewFilters.tvFilters.Nodes.Count > 0 Then viewFilters.tvFilters.TopNode = viewFilters.tvFilters.Nodes(0)

        viewItemProps = New clsFrmPropertyDataGridView
        viewItemProps.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewItemProps)
        viewItemProps.Dock = DockStyle.Fill
        viewItemProps.Hide()

        ' The main-controller preset list fills Panel2. Its new-preset grid is docked above its
        ' list grid, and pHideList hides the whole wrapper.
        viewPresetList = New clsFormPresetList(Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
        Me.scProperties.Panel2.Controls.Add(viewPresetList.frmPresetsPanel)
        viewPresetList.frmPresetsPanel.Dock = DockStyle.Fill
        viewPresetList.frmPresetsDatagrid.Dock = DockStyle.Fill
        viewPresetList.frmNewPresetsDatagrid.Dock = DockStyle.Top
        viewPresetList.pHideList()

        ' The backup-controller preset list is docked at the bottom of Panel2. hResizePanel2 sets
        ' its height to half the pane.
        viewPresetBackupList = New clsFormPresetList(Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)
        Me.scProperties.Panel2.Controls.Add(viewPresetBackupList.frmPresetsPanel)
        viewPresetBackupList.frmPresetsPanel.Dock = DockStyle.Bottom
        viewPresetBackupList.frmPresetsDatagrid.Dock = DockStyle.Fill
        viewPresetBackupList.frmNewPresetsDatagrid.Dock = DockStyle.Top
        viewPresetBackupList.pHideList()

        viewLogList = New clsFormLogsList
        viewLogList.frmLogsListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewLogList.frmLogsListDatagrid)
        viewLogList.frmLogsListDatagrid.Dock = DockStyle.Fill
        viewLogList.frmLogsListDatagrid.Hide()

        ' Panel-based wrappers dock their edit grid at the top and their list grid in the
        ' remaining space, then hide the panel as a whole.
        viewEventList = New clsFormEventList
        Me.scProperties.Panel2.Controls.Add(viewEventList.frmEventsPanel)
        viewEventList.frmEventsPanel.Dock = DockStyle.Fill
        viewEventList.frmEventStatusListDatagrid.Dock = DockStyle.Fill
        viewEventList.frmEventEditDatagrid.Dock = DockStyle.Top
        viewEventList.frmEventsPanel.Hide()

        viewTriggerList = New clsFormTriggerList
        Me.scProperties.Panel2.Controls.Add(viewTriggerList.frmTriggersPanel)
        viewTriggerList.frmTriggersPanel.Dock = DockStyle.Fill
        viewTriggerList.frmTriggerListDatagrid.Dock = DockStyle.Fill
        viewTriggerList.frmTriggerEditDatagrid.Dock = DockStyle.Top
        viewTriggerList.frmTriggersPanel.Hide()


        viewConditionList = New clsFormConditionList
        Me.scProperties.Panel2.Controls.Add(viewConditionList.frmConditionsPanel)
        viewConditionList.frmConditionsPanel.Dock = DockStyle.Fill
        viewConditionList.frmConditionListDatagrid.Dock = DockStyle.Fill
        viewConditionList.frmConditionEditDatagrid.Dock = DockStyle.Top
        viewConditionList.frmConditionsPanel.Hide()

        viewActionList = New clsFormActionList
        Me.scProperties.Panel2.Controls.Add(viewActionList.frmActionsPanel)
        viewActionList.frmActionsPanel.Dock = DockStyle.Fill
        viewActionList.frmActionEditDatagrid.Dock = DockStyle.Top
        viewActionList.frmActionListDatagrid.Dock = DockStyle.Fill
        viewActionList.frmActionsPanel.Hide()

        viewZoneList = New clsFormZoneList
        viewZoneList.frmZoneListDatagrid.TopLevel = False
        ' The zone list owns two forms, a full-pane grid and a bottom band. Both need TopLevel
        ' False to be added to Panel2.
        viewZoneList.frmAudioMsgBackup.TopLevel = False

        Me.scProperties.Panel2.Controls.Add(viewZoneList.frmZoneListDatagrid)
        Me.scProperties.Panel2.Controls.Add(viewZoneList.frmAudioMsgBackup)
        viewZoneList.frmZoneListDatagrid.Dock = DockStyle.Fill
        viewZoneList.frmAudioMsgBackup.Dock = DockStyle.Bottom
        viewZoneList.frmZoneListDatagrid.Hide()
        ' WinForms docks controls from the back of the z-order forward. Sending the bottom band to
        ' the back makes it take its strip before the Fill grid claims the rest, so the grid does
        ' not cover it.
        viewZoneList.frmAudioMsgBackup.SendToBack()
        viewZoneList.frmAudioMsgBackup.Hide()

        viewZoneGroupList = New clsFormZoneGroupList
        viewZoneGroupList.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewZoneGroupList.frmDatagrid)
        viewZoneGroupList.frmDatagrid.Dock = DockStyle.Fill
        viewZoneGroupList.frmDatagrid.Hide()

        viewZalrovioMicsList = New clsFormZalrovioMicsList
        viewZalrovioMicsList.frmListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewZalrovioMicsList.frmListDatagrid)
        viewZalrovioMicsList.frmListDatagrid.Dock = DockStyle.Fill
        viewZalrovioMicsList.frmListDatagrid.Hide()

        viewGpioList = New clsFormGpioList
        viewGpioList.frmGpioListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewGpioList.frmGpioListDatagrid)
        viewGpioList.frmGpioListDatagrid.Dock = DockStyle.Fill
        viewGpioList.frmGpioListDatagrid.Hide()

        viewNeoCobranetSourcesList = New clsFormNeoCobranetSources
        Me.scProperties.Panel2.Controls.Add(viewNeoCobranetSourcesList.frmPanel)
        viewNeoCobranetSourcesList.frmPanel.Dock = DockStyle.Fill
        viewNeoCobranetSourcesList.frmEditDatagrid.Dock = DockStyle.Top
        viewNeoCobranetSourcesList.frmListDatagrid.Dock = DockStyle.Fill
        viewNeoCobranetSourcesList.frmPanel.Hide()

        viewNeoCnBroadcast = New clsFormNeoCobranetBroadcast
        viewNeoCnBroadcast.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoCnBroadcast.frmDatagrid)
        viewNeoCnBroadcast.frmDatagrid.Dock = DockStyle.Fill
        viewNeoCnBroadcast.frmDatagrid.Hide()

        viewNeoScreensaver = New clsFormNeoScreensaver
        viewNeoScreensaver.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoScreensaver.frmDatagrid)
        viewNeoScreensaver.frmDatagrid.Dock = DockStyle.Fill
        viewNeoScreensaver.frmDatagrid.Hide()

        viewNeoFlexNet = New clsFormNeoFlexNet
        viewNeoFlexNet.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoFlexNet.frmDatagrid)
        viewNeoFlexNet.frmDatagrid.Dock = DockStyle.Fill
        viewNeoFlexNet.frmDatagrid.Hide()

        viewNeoPlusMasterBackup = New clsFormMasterBackup
        viewNeoPlusMasterBackup.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoPlusMasterBackup.frmDatagrid)
        viewNeoPlusMasterBackup.frmDatagrid.Dock = DockStyle.Fill
        viewNeoPlusMasterBackup.frmDatagrid.Hide()

        viewNeoPlusZALROVIONetDomain = New clsFormZALROVIONetDomain
        ' This wrapper exposes dbpPanel rather than a form, so it is added and docked without
        ' setting TopLevel.
        Me.scProperties.Panel2.Controls.Add(viewNeoPlusZALROVIONetDomain.dbpPanel)
        viewNeoPlusZALROVIONetDomain.dbpPanel.Dock = DockStyle.Fill
        viewNeoPlusZALROVIONetDomain.dbpPanel.Hide()

        viewStatusInputList = New clsFormStatusInputList
        viewStatusInputList.frmStatusInputsListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewStatusInputList.frmStatusInputsListDatagrid)
        viewStatusInputList.frmStatusInputsListDatagrid.Dock = DockStyle.Fill
        viewStatusInputList.frmStatusInputsListDatagrid.Hide()

        viewSpeakerLinesList = New clsFormSpeakerLinesList
        viewSpeakerLinesList.frmSpeakerLinesDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewSpeakerLinesList.frmSpeakerLinesDatagrid)
        viewSpeakerLinesList.frmSpeakerLinesDatagrid.Dock = DockStyle.Fill
        viewSpeakerLinesList.frmSpeakerLinesDatagrid.Hide()

        viewNeoInfo = New clsFormNeoInfo
        viewNeoInfo.frmNeoInfoDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoInfo.frmNeoInfoDatagrid)
        viewNeoInfo.frmNeoInfoDatagrid.Dock = DockStyle.Fill
        viewNeoInfo.frmNeoInfoDatagrid.Hide()

        viewNeoAccess = New clsFormNeoAccess
        viewNeoAccess.frmNeoAccessDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoAccess.frmNeoAccessDatagrid)
        viewNeoAccess.frmNeoAccessDatagrid.Dock = DockStyle.Fill
        viewNeoAccess.frmNeoAccessDatagrid.Hide()

        viewNeoPttConfig = New clsFormPttConfig
        viewNeoPttConfig.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoPttConfig.frmDatagrid)
        viewNeoPttConfig.frmDatagrid.Dock = DockStyle.Fill
        viewNeoPttConfig.frmDatagrid.Hide()

        viewNeoAdvanced = New clsFormNEOadvanced
        viewNeoAdvanced.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoAdvanced.frmDatagrid)
        viewNeoAdvanced.frmDatagrid.Dock = DockStyle.Fill
        viewNeoAdvanced.frmDatagrid.Hide()

        viewNeoSerialPorts = New clsFormNEOserialPorts
        viewNeoSerialPorts.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoSerialPorts.frmDatagrid)
        viewNeoSerialPorts.frmDatagrid.Dock = DockStyle.Fill
        viewNeoSerialPorts.frmDatagrid.Hide()

        viewNeoPrioConfig = New clsFormPrioConfig
        viewNeoPrioConfig.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoPrioConfig.frmDatagrid)
        viewNeoPrioConfig.frmDatagrid.Dock = DockStyle.Fill
        viewNeoPrioConfig.frmDatagrid.Hide()

        viewNeoLiveSources = New clsFormLiveSources
        viewNeoLiveSources.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoLiveSources.frmDatagrid)
        viewNeoLiveSources.frmDatagrid.Dock = DockStyle.Fill
        viewNeoLiveSources.frmDatagrid.Hide()

        viewNeoOutputDelays = New clsFormOutputDelays
        viewNeoOutputDelays.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewNeoOutputDelays.frmDatagrid)
        viewNeoOutputDelays.frmDatagrid.Dock = DockStyle.Fill
        viewNeoOutputDelays.frmDatagrid.Hide()

        viewVAConfigGeneral = New clsFormVAConfigGeneral
        viewVAConfigGeneral.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewVAConfigGeneral.frmDatagrid)
        viewVAConfigGeneral.frmDatagrid.Dock = DockStyle.Fill
        viewVAConfigGeneral.frmDatagrid.Hide()


        viewPAZClist = New clsFormPAZClist
        viewPAZClist.frmListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(viewPAZClist.frmListDatagrid)
        viewPAZClist.frmListDatagrid.Dock = DockStyle.Fill
        viewPAZClist.frmListDatagrid.Hide()

        ' Added last, the toolbar is at the back of the z-order, so it is docked first and takes
        ' the top strip above whichever Fill view is visible.
        tsEventEditMode = New clsEventEditModeToolbar
        Me.scProperties.Panel2.Controls.Add(tsEventEditMode.tsEventsEditMode)
        tsEventEditMode.tsEventsEditMode.Dock = DockStyle.Top
    End Sub

    ''' <summary>
    ''' Only resets the view selector. It hides nothing and leaves the stored parameters and
    ''' itemListShowed unchanged. A later pShowViewItemList then finds no previous view to hide, and
    ''' a show with itemListShowed False runs the None case, which calls pShowNothing.
    ''' </summary>
    Public Sub pCurrentViewClear()
        On Error Resume Next
        currentViewItemList = viewItemList.None
    End Sub

    ''' <summary>
    ''' Tells the current view that its data is stale, then clears itemListShowed so the next
    ''' pShowCurrentViewItemList call shows it again with the stored parameters. The event-family
    ''' views are called with False. None matches no case and does nothing.
    ''' </summary>
    Public Sub pCurrentViewNeedDataRefresh()
        On Error Resume Next
        Select Case currentViewItemList
            Case clsFrmPropertyViewMain.viewItemList.ZALROVIO
                viewZalrovioMicsList.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.PAZC
                viewPAZClist.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.Actions
                viewActionList.pNeedDataRefresh(False)
            Case clsFrmPropertyViewMain.viewItemList.Conditions
                viewConditionList.pNeedDataRefresh(False)
            Case clsFrmPropertyViewMain.viewItemList.Events
                viewEventList.pNeedDataRefresh(False)
            Case clsFrmPropertyViewMain.viewItemList.NeoAccess
                viewNeoAccess.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoPttConfig
                viewNeoPttConfig.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoGpio
                viewGpioList.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoCobranetSources
                viewNeoCobranetSourcesList.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoCobranetBroadcast
                viewNeoCnBroadcast.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoInfo
                viewNeoInfo.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoSpeakerLines
                viewSpeakerLinesList.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoStatusInputs
                viewStatusInputList.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoPrioConfig
                viewNeoPrioConfig.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoLiveSources
                viewNeoLiveSources.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.Presets
                viewPresetList.pNeedDataRefresh()
                ' Presets covers both controller lists, so both are marked for refresh.
                viewPresetBackupList.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.Triggers
                viewTriggerList.pNeedDataRefresh(False)
            Case clsFrmPropertyViewMain.viewItemList.VaConfig
                viewVAConfigGeneral.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.Zones
                viewZoneList.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.ZoneGroups
                viewZoneGroupList.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.OutputDelays
                viewNeoOutputDelays.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoAdvanced
                viewNeoAdvanced.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoSerialPorts
                viewNeoSerialPorts.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoScreensaver
                viewNeoScreensaver.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.NeoFlexNet
                viewNeoFlexNet.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.MasterBackup
                viewNeoPlusMasterBackup.pNeedDataRefresh()
            Case clsFrmPropertyViewMain.viewItemList.ZALROVIONetDomain
                viewNeoPlusZALROVIONetDomain.pNeedDataRefresh()
            ' Logs has no refresh call here. Only the flag reset below applies, and the next show
            ' requests the log list again through pRequestLogList.
            Case clsFrmPropertyViewMain.viewItemList.Logs
        End Select
        itemListShowed = False
    End Sub

    ''' <summary>
    ''' Hides one view, by default the current one. With both the argument and the current view at
    ''' None, no case matches and only the flag is cleared.
    ''' </summary>
    Public Sub pHideCurrentViewItemList(Optional ByVal vil As viewItemList = viewItemList.None)

        ' The default is resolved before error trapping starts, so the comparison just below sees
        ' the resolved view.
        If vil = viewItemList.None Then vil = currentViewItemList

        On Error Resume Next
        ' The event edit toolbar belongs to the current list. Hiding the previous list, after
        ' pShowViewItemList has shown the new one, leaves it as that show set it.
        If vil = currentViewItemList Then tsEventEditMode.tsEventsEditMode.Hide()
        Select Case vil
            Case clsFrmPropertyViewMain.viewItemList.ZALROVIO
                viewZalrovioMicsList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.PAZC
                viewPAZClist.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.Actions
                viewActionList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.Conditions
                viewConditionList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.Events
                viewEventList.pHideList()
            ' The log view has its own hide method name, pHideLogsList.
            Case clsFrmPropertyViewMain.viewItemList.Logs
                viewLogList.pHideLogsList()
            Case clsFrmPropertyViewMain.viewItemList.NeoAccess
                viewNeoAccess.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoPttConfig
                viewNeoPttConfig.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoGpio
                viewGpioList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoInfo
                viewNeoInfo.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoSpeakerLines
                viewSpeakerLinesList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoStatusInputs
                viewStatusInputList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoPrioConfig
                viewNeoPrioConfig.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoLiveSources
                viewNeoLiveSources.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.Presets
                viewPresetList.pHideList()
                viewPresetBackupList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.Triggers
                viewTriggerList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.VaConfig
                viewVAConfigGeneral.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.Zones
                viewZoneList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.ZoneGroups
                viewZoneGroupList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.OutputDelays
                viewNeoOutputDelays.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoAdvanced
                viewNeoAdvanced.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoSerialPorts
                viewNeoSerialPorts.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoCobranetSources
                viewNeoCobranetSourcesList.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoCobranetBroadcast
                viewNeoCnBroadcast.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoScreensaver
                viewNeoScreensaver.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.NeoFlexNet
                viewNeoFlexNet.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.MasterBackup
                viewNeoPlusMasterBackup.pHideList()
            Case clsFrmPropertyViewMain.viewItemList.ZALROVIONetDomain
                viewNeoPlusZALROVIONetDomain.pHideList()
        End Select

        ' The flag is also cleared when pShowViewItemList hides the previous view right after
        ' showing the new one. After a switch, the flag is therefore False, and the next
        ' pShowCurrentViewItemList call displays the current view again.
        itemListShowed = False
    End Sub

    ''' <summary>
    ''' Displays the view named by currentViewItemList using the stored parameters. It skips all
    ''' work when itemListShowed is already True.
    ''' </summary>
    Public Sub pShowCurrentViewItemList()
        On Error Resume Next

        If itemListShowed Then Exit Sub

        ' This is the only place that clears messageShowed. Hiding the label elsewhere leaves the
        ' flag set until this method runs.
        If messageShowed Then
            messageShowed = False
            lblViewMessage.Hide()
        End If

        ' The toolbar appears only for the Actions, Conditions, Events and Triggers views, and
        ' only when General.Sistema.getEquipmentNEO returns equipment for the active controller.
        ' Every other view hides it.
        Select Case currentViewItemList
            Case clsFrmPropertyViewMain.viewItemList.Actions, clsFrmPropertyViewMain.viewItemList.Conditions, clsFrmPropertyViewMain.viewItemList.Events, clsFrmPropertyViewMain.viewItemList.Triggers
                If General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER) IsNot Nothing Then
                    tsEventEditMode.tsEventsEditMode.Show()
                Else
                    tsEventEditMode.tsEventsEditMode.Hide()
                End If
            Case Else
                tsEventEditMode.tsEventsEditMode.Hide()
        End Select
        Select Case currentViewItemList
            Case clsFrmPropertyViewMain.viewItemList.ZALROVIO
                ' ZALROVIO expects, in order, a String, a clsFormZalrovioMicsList.ItemTypeToShow,
                ' a Boolean and a clsFormZalrovioMicsList.ZalrovioModel.
                viewZalrovioMicsList.pShowList(CStr(currentViewItemListParams(0)), CType(currentViewItemListParams(1), clsFormZalrovioMicsList.ItemTypeToShow), CBool(currentViewItemListParams(2)), CType(currentViewItemListParams(3), clsFormZalrovioMicsList.ZalrovioModel))
            Case clsFrmPropertyViewMain.viewItemList.PAZC
                viewPAZClist.pShowList(CStr(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)))
            Case clsFrmPropertyViewMain.viewItemList.Actions
                viewActionList.pShowList(CBool(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)))
                ' When event editing is not active, each event-family view is forced out of edit
                ' mode after it is shown.
                If Not General.Sistema.EventEditActive Then viewActionList.pUpdateEditMode(False)
            Case clsFrmPropertyViewMain.viewItemList.Conditions
                viewConditionList.pShowList(CBool(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)))
                If Not General.Sistema.EventEditActive Then viewConditionList.pUpdateEditMode(False)
            Case clsFrmPropertyViewMain.viewItemList.Events
                viewEventList.pShowList(CBool(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)))
                If Not General.Sistema.EventEditActive Then viewEventList.pUpdateEditMode(False)
            Case clsFrmPropertyViewMain.viewItemList.Logs
                ' Logs takes two String parameters and passes them to pRequestLogList instead of a
                ' pShowList call.
                viewLogList.pRequestLogList(CStr(currentViewItemListParams(0)), CStr(currentViewItemListParams(1)))
            Case clsFrmPropertyViewMain.viewItemList.NeoAccess
                viewNeoAccess.pShowList(CStr(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.NeoPttConfig
                viewNeoPttConfig.pShowList(CStr(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.NeoGpio
                viewGpioList.pShowList(CStr(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.NeoInfo
                viewNeoInfo.pShowList(CBool(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)), CStr(currentViewItemListParams(2)))
            Case clsFrmPropertyViewMain.viewItemList.NeoSpeakerLines
                viewSpeakerLinesList.pShowList(CStr(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.NeoStatusInputs
                viewStatusInputList.pShowList(CStr(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)))
            Case clsFrmPropertyViewMain.viewItemList.NeoPrioConfig
                viewNeoPrioConfig.pShowList(CStr(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.NeoLiveSources
                viewNeoLiveSources.pShowList(CStr(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.Presets
                viewPresetList.pShowList()
                ' The backup preset list is shown only when General.Sistema.MasterBackupEnabled is
                ' set. Otherwise it stays hidden from setup or from an earlier hide.
                If General.Sistema.MasterBackupEnabled Then viewPresetBackupList.pShowList()
            Case clsFrmPropertyViewMain.viewItemList.Triggers
                viewTriggerList.pShowList(CBool(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)))
                If Not General.Sistema.EventEditActive Then viewTriggerList.pUpdateEditMode(False)
            Case clsFrmPropertyViewMain.viewItemList.VaConfig
                viewVAConfigGeneral.pShowList()
            Case clsFrmPropertyViewMain.viewItemList.Zones
                viewZoneList.pShowList(CStr(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)), CBool(currentViewItemListParams(2)), CType(currentViewItemListParams(3), clsFormZoneList.ItemTypeToShow))
            Case clsFrmPropertyViewMain.viewItemList.ZoneGroups
                viewZoneGroupList.pShowList(CBool(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.OutputDelays
                viewNeoOutputDelays.pShowList(CStr(currentViewItemListParams(0)), CStr(currentViewItemListParams(1)), CStr(currentViewItemListParams(2)))
            ' None clears the pane through pShowNothing, and the flag is still set to True below.
            Case clsFrmPropertyViewMain.viewItemList.None
                pShowNothing()
            Case clsFrmPropertyViewMain.viewItemList.NeoAdvanced
                ' NeoAdvanced expects a clsFormNEOadvanced.FILTERS value first, then a String.
                viewNeoAdvanced.pShowList(CType(currentViewItemListParams(0), clsFormNEOadvanced.FILTERS), CStr(currentViewItemListParams(1)))
            Case clsFrmPropertyViewMain.viewItemList.NeoSerialPorts
                viewNeoSerialPorts.pShowList(CStr(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.NeoCobranetSources
                viewNeoCobranetSourcesList.pShowList(CStr(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)))
            Case clsFrmPropertyViewMain.viewItemList.NeoCobranetBroadcast
                viewNeoCnBroadcast.pShowList(CStr(currentViewItemListParams(0)), CBool(currentViewItemListParams(1)), CBool(currentViewItemListParams(2)))
            Case clsFrmPropertyViewMain.viewItemList.NeoScreensaver
                viewNeoScreensaver.pShowList()
            Case clsFrmPropertyViewMain.viewItemList.NeoFlexNet
                viewNeoFlexNet.pShowList(CStr(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.MasterBackup
                viewNeoPlusMasterBackup.pShowList(CStr(currentViewItemListParams(0)))
            Case clsFrmPropertyViewMain.viewItemList.ZALROVIONetDomain
                ' This view ignores the stored parameters and always receives False.
                viewNeoPlusZALROVIONetDomain.pShowList(False)
            ' Every named member has a case above, so this branch is reached only by a value cast
            ' from an integer outside the enumeration. The flag then stays False.
            Case Else
                Exit Sub
        End Select

        itemListShowed = True
    End Sub

    ''' <summary>
    ''' Switches Panel2 to vil. For example, with Zones current and a call for Events, Events
    ''' becomes current, its parameters are stored, Events is shown, and only then is Zones hidden.
    ''' A call for the view already current leaves the previous view at None, so nothing is hidden,
    ''' the parameters are replaced and the view is shown again.
    ''' </summary>
    Public Sub pShowViewItemList(ByVal vil As viewItemList, ParamArray params() As Object)
        Dim prevviewItemList As viewItemList = viewItemList.None
        itemListShowed = False
        If currentViewItemList <> vil Then
            prevviewItemList = currentViewItemList
            currentViewItemList = vil
        End If
        ' The parameters are stored even when a message blocks the show, so
        ' pShowCurrentViewItemList can display the view later.
        currentViewItemListParams = params

        ' When a message is up, the requested view is only recorded. Because currentViewItemList
        ' is already updated, the call without an argument hides the new view and the toolbar, and
        ' pShowMessage has already hidden the others. NeoInfo is shown anyway when the last
        ' message was the controller-not-installed one.
        If messageShowed AndAlso (Not (messageShowedId = viewMessages.ErrorControllerNotInstalled And vil = viewItemList.NeoInfo)) Then
            pHideCurrentViewItemList()
            Exit Sub
        End If
        ' Hiding the label here does not clear messageShowed. pShowCurrentViewItemList clears it,
        ' and itemListShowed was reset above, so that method does run.
        lblViewMessage.Hide()
        pShowCurrentViewItemList()
        ' The new view is shown before the old one is hidden.
        If Not prevviewItemList = viewItemList.None Then pHideCurrentViewItemList(prevviewItemList)
    End Sub

    ''' <summary>
    ''' Replaces the views with a status message, leaving currentViewItemList and its parameters in
    ''' place for a later show. For example, pShowMessage(ErrorModelMismatch) sets the label to the
    ''' third viewMessageText entry, hides every view, closes the wait dialog and shows the label.
    ''' </summary>
    Public Sub pShowMessage(ByVal message As viewMessages)
        ' The call is skipped while NeoInfo is current and the last message id is
        ' controller-not-installed. It is also skipped when a message is up and its text already
        ' matches the requested one, which avoids hiding and reshowing for the same text.
        If (messageShowedId = viewMessages.ErrorControllerNotInstalled And currentViewItemList = viewItemList.NeoInfo) OrElse (messageShowed And viewMessageText(message) = lblViewMessage.Text) Then
            Exit Sub
        End If
        lblViewMessage.Text = viewMessageText(message)
        messageShowedId = message
        pShowNothing()
        ' The wait dialog is closed through clsNEOcGUI.pHideWaitDialog so the message is not left
        ' behind it.
        clsNEOcGUI.pHideWaitDialog()

        lblViewMessage.Show()
        ' Clearing the flag means the next pShowCurrentViewItemList call shows the view again and
        ' removes the message.
        itemListShowed = False
        messageShowed = True

    End Sub

    ''' <summary>
    ''' Hides every Panel2 view, the item property form and the toolbar. It leaves viewFilters, the
    ''' message label, currentViewItemList and itemListShowed untouched.
    ''' </summary>
    Public Sub pShowNothing()
        ' On Error Resume Next makes an exception from one hide call continue with the next
        ' statement, so the rest of the views are still hidden.
        On Error Resume Next
        viewPresetList.pHideList()
        viewPresetBackupList.pHideList()
        viewLogList.pHideLogsList()
        viewItemProps.Hide()
        tsEventEditMode.tsEventsEditMode.Hide()
        viewEventList.pHideList()
        viewTriggerList.pHideList()
        viewConditionList.pHideList()
        viewActionList.pHideList()
        viewZoneList.pHideList()
        viewZoneGroupList.pHideList()
        viewZalrovioMicsList.pHideList()
        viewGpioList.pHideList()
        viewNeoInfo.pHideList()
        viewNeoAccess.pHideList()
        viewNeoPttConfig.pHideList()
        viewStatusInputList.pHideList()
        viewSpeakerLinesList.pHideList()
        viewVAConfigGeneral.pHideList()
        viewPAZClist.pHideList()
        viewNeoAdvanced.pHideList()
        viewNeoSerialPorts.pHideList()
        viewNeoCobranetSourcesList.pHideList()
        viewNeoCnBroadcast.pHideList()
        viewNeoScreensaver.pHideList()
        viewNeoFlexNet.pHideList()
        viewNeoPrioConfig.pHideList()
        viewNeoLiveSources.pHideList()
        viewNeoOutputDelays.pHideList()
        viewNeoPlusMasterBackup.pHideList()
        viewNeoPlusZALROVIONetDomain.pHideList()
    End Sub

    Private Sub clsFrmPropertyViewMain_ResizeBegin(sender As System.Object, e As System.EventArgs) Handles MyBase.ResizeBegin
        ' Layout is suspended for the whole drag, so the many docked views are not re-laid out at
        ' every intermediate size.
        Me.SuspendLayout()
    End Sub

    Private Sub clsFrmPropertyViewMain_ResizeEnd(sender As System.Object, e As System.EventArgs) Handles MyBase.ResizeEnd
        ' Pairs with the ResizeBegin handler. ResumeLayout performs the layout held back during
        ' the drag once, at the final size.
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Gives each bottom-docked band half of Panel2, and the Fill view above it takes the rest.
    ''' CInt rounds halves to even, so a height of 401 gives 200 and a height of 403 gives 202.
    ''' </summary>
    Private Sub hResizePanel2()
        viewZoneList.frmAudioMsgBackup.Height = CInt(scProperties.Panel2.Height / 2)
        viewPresetBackupList.frmPresetsPanel.Height = CInt(scProperties.Panel2.Height / 2)
    End Sub

End Class

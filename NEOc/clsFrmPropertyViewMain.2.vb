' Builds the property area of the main window and switches what it shows. When the window handle
' is created, every property view is created, docked into the split container (filters in Panel1,
' everything else in Panel2) and hidden. pShowViewItemList records the requested view and its
' parameters, then either shows that view and hides the previous one, or calls the hide routine
' while a status message is up. pShowMessage puts a text label in place of the views and sets
' messageShowed and messageShowedId, which later calls to both public methods check. Resizes of
' Panel2 keep two bottom-docked panels at half its height.
Option Explicit On
Option Strict On
Option Infer Off

Imports NEOc.NeoPtpAP
Imports NEOc.NeoPtpVA
Imports NEOc.NEOcData.PtpZALROVIO
Imports NEOc.NEOcData.Sistema
Imports NEOc.NEOcData.NeoCnBroadcast
Imports NEOc.NEOcData.DomainBchPri
Imports NEOc.NeoPtpDB
Imports NEOc.NeoPtpRD
Imports NEOc.SocketEvents

Partial Public Class clsFrmPropertyViewMain

    ''' <summary>
    ''' Identifies which view occupies Panel2; None is also the marker pShowViewItemList uses for
    ''' "no previous view to hide".
    ''' </summary>
    Public Enum viewItemList
        None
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

    Private Sub clsFrmPropertyViewMain_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated

        ' Paints the form through an off-screen buffer, which cuts flicker when the many docked
        ' views swap.
        Me.DoubleBuffered = True


        ' hResizePanel2 takes no parameters; VB's relaxed delegate conversion still lets it handle
        ' Resize, which passes sender and e.
        AddHandler scProperties.Panel2.Resize, AddressOf hResizePanel2
        ' The label sits at a fixed 20,20 offset in Panel2 and stays hidden until pShowMessage
        ' fills and shows it.
        lblViewMessage.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblViewMessage.Visible = False
        lblViewMessage.AutoSize = True
        lblViewMessage.Top = 20
        lblViewMessage.Left = 20
        scProperties.Panel2.Controls.Add(lblViewMessage)


        Me.viewFilters = New clsFrmPropertyFiltersView()
        ' A form can only be added as a child control when TopLevel is False; Windows Forms
        ' rejects adding a top-level form to a Controls collection.
        Me.viewFilters.TopLevel = False
        Me.scProperties.Panel1.Controls.Add(Me.viewFilters)
        Me.viewFilters.Dock = DockStyle.Fill
        Me.viewFilters.Hide()

        ' Expanding every node can scroll the tree, so setting TopNode to the first root scrolls
        ' it back to the top; the count check avoids indexing an empty tree.
        Me.viewFilters.tvFilters.ExpandAll()
        If Me.viewFilters.tvFilters.Nodes.Count > 0 Then
            Me.viewFilters.tvFilters.TopNode = Me.viewFilters.tvFilters.Nodes(0)
        End If

        Me.viewItemProps = New clsFrmPropertyDataGridView
        Me.viewItemProps.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewItemProps)
        Me.viewItemProps.Dock = DockStyle.Fill
        Me.viewItemProps.Hide()

        ' Two preset lists share Panel2 and differ only in the target passed here; the second one,
        ' built below, is docked to the bottom.
        Me.viewPresetList = New clsFormPresetList(Sys.SYSCTRL_TARGET.SysCtrlTargetUndefined)
        Me.scProperties.Panel2.Controls.Add(Me.viewPresetList.frmPresetsPanel)
        Me.viewPresetList.frmPresetsPanel.Dock = DockStyle.Fill
        Me.viewPresetList.frmPresetsDatagrid.Dock = DockStyle.Fill
        ' The edit grid is docked to the top and the list grid fills, so the list gets whatever
        ' height is left below the editor.
        Me.viewPresetList.frmNewPresetsDatagrid.Dock = DockStyle.Top
        Me.viewPresetList.pHideList()

        ' Docked to the bottom, and kept at half of Panel2's height by hResizePanel2.
        Me.viewPresetBackupList = New clsFormPresetList(Sys.SYSCTRL_TARGET.SysCtrlTargetBackup)
        Me.scProperties.Panel2.Controls.Add(Me.viewPresetBackupList.frmPresetsPanel)
        Me.viewPresetBackupList.frmPresetsPanel.Dock = DockStyle.Bottom
        Me.viewPresetBackupList.frmPresetsDatagrid.Dock = DockStyle.Fill
        Me.viewPresetBackupList.frmNewPresetsDatagrid.Dock = DockStyle.Top
        Me.viewPresetBackupList.pHideList()

        ' The log grid is hidden here, but the event grid docked to the top of it is left at its
        ' default visibility.
        Me.viewLogList = New clsFormLogsList
        Me.viewLogList.frmLogsListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewLogList.frmLogsListDatagrid)
        Me.viewLogList.frmLogsListDatagrid.Dock = DockStyle.Fill
        Me.viewLogList.frmLogsListDatagrid.Hide()
        Me.viewLogList.frmLogsEvent.Dock = DockStyle.Top

        Me.viewEventList = New clsFormEventList
        Me.scProperties.Panel2.Controls.Add(Me.viewEventList.frmEventsPanel)
        Me.viewEventList.frmEventsPanel.Dock = DockStyle.Fill
        Me.viewEventList.frmEventStatusListDatagrid.Dock = DockStyle.Fill
        Me.viewEventList.frmEventEditDatagrid.Dock = DockStyle.Top
        Me.viewEventList.frmEventsPanel.Hide()

        Me.viewTriggerList = New clsFormTriggerList()
        Me.scProperties.Panel2.Controls.Add(Me.viewTriggerList.frmTriggersPanel)
        Me.viewTriggerList.frmTriggersPanel.Dock = DockStyle.Fill
        Me.viewTriggerList.frmTriggerListDatagrid.Dock = DockStyle.Fill
        Me.viewTriggerList.frmTriggerEditDatagrid.Dock = DockStyle.Top
        Me.viewTriggerList.frmTriggersPanel.Hide()


        Me.viewConditionList = New clsFormConditionList()
        Me.scProperties.Panel2.Controls.Add(Me.viewConditionList.frmConditionsPanel)
        Me.viewConditionList.frmConditionsPanel.Dock = DockStyle.Fill
        Me.viewConditionList.frmConditionListDatagrid.Dock = DockStyle.Fill
        Me.viewConditionList.frmConditionEditDatagrid.Dock = DockStyle.Top
        Me.viewConditionList.frmConditionsPanel.Hide()


        Me.viewActionList = New clsFormActionList()
        Me.scProperties.Panel2.Controls.Add(Me.viewActionList.frmActionsPanel)
        Me.viewActionList.frmActionsPanel.Dock = DockStyle.Fill
        Me.viewActionList.frmActionEditDatagrid.Dock = DockStyle.Top
        Me.viewActionList.frmActionListDatagrid.Dock = DockStyle.Fill
        Me.viewActionList.frmActionsPanel.Hide()

        ' The zone view has two forms: the list fills, and the audio-message backup form sits at
        ' the bottom with half of Panel2's height.
        Me.viewZoneList = New clsFormZoneList
        Me.viewZoneList.frmZoneListDatagrid.TopLevel = False
        Me.viewZoneList.frmAudioMsgBackup.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewZoneList.frmZoneListDatagrid)
        Me.scProperties.Panel2.Controls.Add(Me.viewZoneList.frmAudioMsgBackup)
        Me.viewZoneList.frmZoneListDatagrid.Dock = DockStyle.Fill
        Me.viewZoneList.frmAudioMsgBackup.Dock = DockStyle.Bottom
        Me.viewZoneList.frmZoneListDatagrid.Hide()
        ' SendToBack moves this form to the end of Panel2's control collection; Windows Forms
        ' docks children from that end first, so it claims the bottom edge before the zone grid
        ' fills the rest.
        Me.viewZoneList.frmAudioMsgBackup.SendToBack()
        Me.viewZoneList.frmAudioMsgBackup.Hide()

        Me.viewZoneGroupList = New clsFormZoneGroupList
        Me.viewZoneGroupList.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewZoneGroupList.frmDatagrid)
        Me.viewZoneGroupList.frmDatagrid.Dock = DockStyle.Fill
        Me.viewZoneGroupList.frmDatagrid.Hide()

        'Bloque total
        '*************
        Me.viewZalrovioMicsList = New clsFormZalrovioMicsList
        Me.viewZalrovioMicsList.frmListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewZalrovioMicsList.frmListDatagrid)
        Me.viewZalrovioMicsList.frmListDatagrid.Dock = DockStyle.Fill
        Me.viewZalrovioMicsList.frmListDatagrid.Hide()
        '*************

        'Bloque total
        '*************
        Me.viewGpioList = New clsFormGpioList
        Me.viewGpioList.frmGpioListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewGpioList.frmGpioListDatagrid)
        Me.viewGpioList.frmGpioListDatagrid.Dock = DockStyle.Fill
        Me.viewGpioList.frmGpioListDatagrid.Hide()
        '*************

        'Cobranetsources NeoPlus
        '*********************
        Me.viewNeoCobranetSourcesList = New clsFormNeoCobranetSources()
        ' This view is added as a panel, like presets, events, triggers, conditions and actions,
        ' and is hidden as a whole rather than through its grids.
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoCobranetSourcesList.frmPanel)
        Me.viewNeoCobranetSourcesList.frmPanel.Dock = System.Windows.Forms.DockStyle.Fill

        Me.viewNeoCobranetSourcesList.frmEditDatagrid.Dock = System.Windows.Forms.DockStyle.Top
        Me.viewNeoCobranetSourcesList.frmListDatagrid.Dock = DockStyle.Fill
        Me.viewNeoCobranetSourcesList.frmPanel.Hide()
        '*********************

        'Cobranet Broadcast NeoPlus
        '**************************
        Me.viewNeoCnBroadcast = New clsFormNeoCobranetBroadcast()
        Me.viewNeoCnBroadcast.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoCnBroadcast.frmDatagrid)
        Me.viewNeoCnBroadcast.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoCnBroadcast.frmDatagrid.Hide()
        '**************************

        'Screensaver
        '*************
        Me.viewNeoScreensaver = New clsFormNeoScreensaver
        Me.viewNeoScreensaver.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoScreensaver.frmDatagrid)
        Me.viewNeoScreensaver.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoScreensaver.frmDatagrid.Hide()
        '*************

        'Neo FlexNet
        '*************
        Me.viewNeoFlexNet = New clsFormNeoFlexNet
        Me.viewNeoFlexNet.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoFlexNet.frmDatagrid)
        Me.viewNeoFlexNet.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoFlexNet.frmDatagrid.Hide()
        '*************

        'Master Backup
        '*************
        Me.viewNeoPlusMasterBackup = New clsFormMasterBackup
        Me.viewNeoPlusMasterBackup.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoPlusMasterBackup.frmDatagrid)
        Me.viewNeoPlusMasterBackup.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoPlusMasterBackup.frmDatagrid.Hide()
        '*************

        'PAM destination domain
        '*****************************
        Me.viewNeoPlusZALROVIONetDomain = New clsFormZALROVIONetDomain()
        ' The domain view is also added as a panel and hidden as a whole.
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoPlusZALROVIONetDomain.dbpPanel)
        Me.viewNeoPlusZALROVIONetDomain.dbpPanel.Dock = DockStyle.Fill
        Me.viewNeoPlusZALROVIONetDomain.dbpPanel.Hide()
        '*****************************

        'Bloque total
        '*************
        Me.viewStatusInputList = New clsFormStatusInputList
        Me.viewStatusInputList.frmStatusInputsListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewStatusInputList.frmStatusInputsListDatagrid)
        Me.viewStatusInputList.frmStatusInputsListDatagrid.Dock = DockStyle.Fill
        Me.viewStatusInputList.frmStatusInputsListDatagrid.Hide()
        '*************

        'Bloque total
        '*************
        Me.viewSpeakerLinesList = New clsFormSpeakerLinesList
        Me.viewSpeakerLinesList.frmSpeakerLinesDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewSpeakerLinesList.frmSpeakerLinesDatagrid)
        Me.viewSpeakerLinesList.frmSpeakerLinesDatagrid.Dock = DockStyle.Fill
        Me.viewSpeakerLinesList.frmSpeakerLinesDatagrid.Hide()
        '*************

        'Neo Info
        '*************
        Me.viewNeoInfo = New clsFormNeoInfo
        Me.viewNeoInfo.frmNeoInfoDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoInfo.frmNeoInfoDatagrid)
        Me.viewNeoInfo.frmNeoInfoDatagrid.Dock = DockStyle.Fill
        Me.viewNeoInfo.frmNeoInfoDatagrid.Hide()
        '*************

        'Neo Access
        '*************
        Me.viewNeoAccess = New clsFormNeoAccess
        Me.viewNeoAccess.frmNeoAccessDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoAccess.frmNeoAccessDatagrid)
        Me.viewNeoAccess.frmNeoAccessDatagrid.Dock = DockStyle.Fill
        Me.viewNeoAccess.frmNeoAccessDatagrid.Hide()
        '*************

        'PTT
        '*************
        Me.viewNeoPttConfig = New clsFormPttConfig
        Me.viewNeoPttConfig.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoPttConfig.frmDatagrid)
        Me.viewNeoPttConfig.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoPttConfig.frmDatagrid.Hide()
        '*************

        'Advanced
        '*************
        Me.viewNeoAdvanced = New clsFormNEOadvanced
        Me.viewNeoAdvanced.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoAdvanced.frmDatagrid)
        Me.viewNeoAdvanced.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoAdvanced.frmDatagrid.Hide()
        '*************

        'Serial Ports
        '*************
        Me.viewNeoSerialPorts = New clsFormNEOserialPorts
        Me.viewNeoSerialPorts.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoSerialPorts.frmDatagrid)
        Me.viewNeoSerialPorts.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoSerialPorts.frmDatagrid.Hide()
        '*************

        'Prio Config
        '*************
        Me.viewNeoPrioConfig = New clsFormPrioConfig
        Me.viewNeoPrioConfig.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoPrioConfig.frmDatagrid)
        Me.viewNeoPrioConfig.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoPrioConfig.frmDatagrid.Hide()
        '*************

        'Live Sources
        '*************
        Me.viewNeoLiveSources = New clsFormLiveSources
        Me.viewNeoLiveSources.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoLiveSources.frmDatagrid)
        Me.viewNeoLiveSources.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoLiveSources.frmDatagrid.Hide()
        '*************

        'Neo Delay
        '*************
        Me.viewNeoOutputDelays = New clsFormOutputDelays
        Me.viewNeoOutputDelays.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewNeoOutputDelays.frmDatagrid)
        Me.viewNeoOutputDelays.frmDatagrid.Dock = DockStyle.Fill
        Me.viewNeoOutputDelays.frmDatagrid.Hide()
        '*************

        Me.viewVAConfigGeneral = New clsFormVAConfigGeneral
        ' Added without a banner comment, but it follows the same pattern: not top level,
        ' fill-docked, hidden.
        Me.viewVAConfigGeneral.frmDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewVAConfigGeneral.frmDatagrid)
        Me.viewVAConfigGeneral.frmDatagrid.Dock = DockStyle.Fill
        Me.viewVAConfigGeneral.frmDatagrid.Hide()

        'Bloque total
        '*************
        Me.viewPAZClist = New clsFormPAZClist
        Me.viewPAZClist.frmListDatagrid.TopLevel = False
        Me.scProperties.Panel2.Controls.Add(Me.viewPAZClist.frmListDatagrid)
        Me.viewPAZClist.frmListDatagrid.Dock = DockStyle.Fill
        Me.viewPAZClist.frmListDatagrid.Hide()
        '*************


        Me.tsEventEditMode = New clsEventEditModeToolbar()
        Me.scProperties.Panel2.Controls.Add(Me.tsEventEditMode.tsEventsEditMode)
        Me.tsEventEditMode.tsEventsEditMode.Dock = DockStyle.Top

    End Sub

    ''' <summary>
    ''' Callers pass the view to show plus any parameters it needs, e.g.
    ''' pShowViewItemList(viewItemList.Zones). Nothing is created here, so HandleCreated must
    ''' already have built the views.
    ''' </summary>
    Public Sub pShowViewItemList(ByVal vil As viewItemList, ByVal ParamArray params() As Object)
        Dim oldItemList As viewItemList = viewItemList.None
        itemListShowed = False

        ' Example: current Zones and vil Events gives oldItemList = Zones and current Events;
        ' current Zones and vil Zones leaves oldItemList at None.
        If Me.currentViewItemList <> vil Then
            oldItemList = Me.currentViewItemList
            Me.currentViewItemList = vil
        End If
        ' The parameters are replaced on every call, even when the view does not change.
        currentViewItemListParams = params

        ' While a message is up, the requested view is only recorded, not shown; the single
        ' exception is NeoInfo while the controller-not-installed message is active, which falls
        ' through and shows normally.
        If messageShowed AndAlso Not (messageShowedId = viewMessages.ErrorControllerNotInstalled And vil = viewItemList.NeoInfo) Then
            pHideCurrentViewItemList(viewItemList.None)
        Else
            Me.lblViewMessage.Hide()
            Me.pShowCurrentViewItemList()
            If oldItemList <> viewItemList.None Then pHideCurrentViewItemList(oldItemList)
        End If

    End Sub

    ''' <summary>
    ''' The value order must match viewMessageText, because pShowMessage indexes that array with
    ''' CInt(message).
    ''' </summary>
    Public Enum viewMessages
        None
        UpdatingSystem
        ErrorModelMismatch
        ErrorDeviceDisconnected
        ErrorControllerDisconnected
        ErrorControllerNotInstalled
        ErrorModelUnknown
        ErrorFirmwareNotCompatible
    End Enum

    ''' <summary>
    ''' One entry per viewMessages value, in enum order: e.g. ErrorControllerNotInstalled is 5 and
    ''' selects ErrorControladorSistemaNoInstalado at index 5. Adding an enum value without adding
    ''' its text here makes the lookup throw IndexOutOfRangeException.
    ''' </summary>
    Private ReadOnly viewMessageText() As String = {String.Empty, My.Resources.StringResources.ActualizandoSistema,
        My.Resources.StringResources.ErrorEquipoModeloNoEsperado, My.Resources.StringResources.ErrorEquipoNoConexion, My.Resources.StringResources.ErrorControladorSistemaNoConexion,
        My.Resources.StringResources.ErrorControladorSistemaNoInstalado, My.Resources.StringResources.ErrorModeloDeEquipoDesconocido, My.Resources.StringResources.ErrorVersionDeFirmwareNoCompatible}

    Public Sub pShowMessage(ByVal message As viewMessages)
        ' Once the controller-not-installed message has been shown and NeoInfo is the current
        ' view, every new message is ignored, so NeoInfo stays visible; pShowViewItemList makes
        ' the same exception.
        If messageShowedId = viewMessages.ErrorControllerNotInstalled And currentViewItemList = viewItemList.NeoInfo Then Exit Sub
        ' If the same text is already up, this returns early and skips the hide and wait-dialog
        ' calls; with And rather than AndAlso, the array lookup runs even when no message is
        ' showing.
        If messageShowed And viewMessageText(CInt(message)) = Me.lblViewMessage.Text Then Exit Sub
        Me.lblViewMessage.Text = viewMessageText(CInt(message))
        messageShowedId = message
        ' The views are cleared before the label appears, and any open wait dialog is closed.
        pShowNothing()
        clsNEOcGUI.pHideWaitDialog()
        Me.lblViewMessage.Show()

        itemListShowed = False

        ' messageShowed is not reset anywhere in this class, so each later pShowViewItemList call
        ' takes its message branch.
        messageShowed = True

    End Sub

    Private Sub clsFrmPropertyViewMain_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        ' ResizeBegin and ResizeEnd bracket a user's drag of the window edge, so layout of the
        ' docked children is held until the drag finishes; ResumeLayout then lays them out once.
        Me.SuspendLayout()
    End Sub

    Private Sub clsFrmPropertyViewMain_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Me.ResumeLayout()
    End Sub

    Private Sub hResizePanel2()
        ' CInt rounds half to even: a Panel2 height of 301 gives 150.5 and so 150, while 303 gives
        ' 151.5 and so 152.
        Me.viewZoneList.frmAudioMsgBackup.Height = CInt(Me.scProperties.Panel2.Height / 2)
        Me.viewPresetBackupList.frmPresetsPanel.Height = CInt(Me.scProperties.Panel2.Height / 2)
    End Sub

End Class

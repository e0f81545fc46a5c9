''' <summary>
''' Runs a modal editor for a table of bus devices, each device's 64 button assignments and zone or
''' group flags, and, when _isNeoPlus is set, a network domain configuration with its sender list.
''' The constructor keeps two copies of the incoming data: _oldMics and the _old fields are the
''' baseline, while _newMics and the _new fields hold the working state. It then builds a window
''' with a device grid, a button grid and a domain panel, and fills them. Edits live in grid cells,
''' and each device's button arrays are kept on the Tags of hidden cells.
''' pGetZalrovioDevsFromConfigTable reads the grid back into _newMics before add, clone, delete,
''' save, apply and close. Apply raises clsNEOcGUI.raiseZalrovio2SetConfig with either the domain or
''' the device table, and closing compares the read-back state with the baseline and asks before
''' changes are lost.
''' </summary>
Public Class clsFormZalrovioMicsEditor
    Implements IDisposable
    '#########################################################################################################################################################
    '###   INTERNAL VARIABLES                                                                                                                              ###
    '#########################################################################################################################################################
    Public WithEvents _dgZalrovioDevsConfig As clsFormZalrovioMicsList = Nothing
    ''' <summary>
    ''' Button grid wrapper, built from the same list class. It shows the 64 buttons of the single
    ''' selected device: column 0 is the button number, 11 and 12 are the paired zone and group
    ''' checkboxes, and 13 is the assignment.
    ''' </summary>
    Public WithEvents _dgZalrovioDevButtons As clsFormZalrovioMicsList = Nothing
    ''' <summary>
    ''' Domain panel with two grids: a key/value grid for the domain settings and a sender grid. It
    ''' is shown only by pSetZALROVIONetDomain.
    ''' </summary>
    Public WithEvents _dgZALROVIONetDomain As clsFormZALROVIONetDomain = Nothing
    ''' <summary>
    ''' Set by pWindowClose and at the end of hWindowClosing. While it is True, hWindowClosing skips
    ''' the unsaved-changes question.
    ''' </summary>
    Private _closing As Boolean = False
    ''' <summary>
    ''' Guard for the dispose pattern. Once it is set, later Dispose calls do nothing.
    ''' </summary>
    Private _disposed As Boolean = False
    Private _frmWindow As frmWindowTemplate = Nothing
    ''' <summary>
    ''' Embedded form that holds SplitContainer1, with the device grid in Panel1 and the button grid
    ''' in Panel2. The domain panel is added to its Controls as well.
    ''' </summary>
    Private WithEvents _frmZalrovioMicsEditor As frmZalrovioMicsEditor = Nothing
    Private _btnApply As ToolStripButton = Nothing
    Private _btnACSIlocalBus As ToolStripButton = Nothing
    ''' <summary>
    ''' The three view buttons are created only when _isNeoPlus is set. Their Checked state records
    ''' the current view, and pUpdateZalrovioDevsInfo and pRaiseZalrovioConfigApply read it.
    ''' </summary>
    Private _btnZALROVIONetProfiles As ToolStripButton = Nothing
    Private _btnZALROVIONetDomain As ToolStripButton = Nothing
    ''' <summary>
    ''' Sender count control, limited to 0 to 128. Its ValueChanged handler adds or removes sender
    ''' rows at the end of the sender grid.
    ''' </summary>
    Private _nudZALROVIONetSenderNumber As ToolStripNumericUpDown = Nothing
    Private _lblZALROVIONetSenderNumber As ToolStripStatusLabel = Nothing
    ''' <summary>
    ''' The add button is a drop-down. Its items name the device model, and pCbxAddMicClick picks
    ''' the new device's type from the clicked item's text.
    ''' </summary>
    Private _cbxAddMic As ToolStripDropDownButton
    Private _btnDeleteMic As ToolStripButton
    Private _btnCloneMic As ToolStripButton
    Private _btnLoadFromFile As ToolStripButton
    Private _btnSaveTofile As ToolStripButton
    Private _chkEnablePnp As ToolStripCheckBox
    Private _btnSetAllToZoneMode As ToolStripButton
    Private _btnSetAllToGroupMode As ToolStripButton
    Private _btnSetButtonsDefaultConfig As ToolStripButton
    Private _btnClearAllButtonAssignments As ToolStripButton

    ''' <summary>
    ''' Cell value captured at CellBeginEdit. Both grids share it, and their CellEndEdit handlers
    ''' use it to detect a change and to restore the cell when the new value is rejected. Because
    ''' the field is a String, a Boolean cell value is stored as its text, "True" or "False".
    ''' </summary>
    Private _oldCellVal As String = String.Empty

    ''' <summary>
    ''' Baseline table, sorted the same way as the read-back table, so that fbCheckChanges can
    ''' compare the two entry by entry.
    ''' </summary>
    Private _oldMics() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO = {}
    ''' <summary>
    ''' Working table. It is rebuilt from the device grid before add, clone, delete, save, apply and
    ''' close, and it is the table that apply raises.
    ''' </summary>
    Private _newMics() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO = {}
    ''' <summary>
    ''' In ZALROVIO2_COMPATIBLE_MODE, as when _zalrovioRunningModeIsV1 is set, the device limit is 8
    ''' instead of 32, and rows above address 8 are greyed.
    ''' </summary>
    Private _zalrovioMode As MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.AUTO_DETECTION
    Private _zalrovioRunningModeIsV1 As Boolean = False
    ''' <summary>
    ''' Optional suffix for the device grid title. An empty string means no suffix.
    ''' </summary>
    Private _zalrovioModeText As String = String.Empty

    ''' <summary>
    ''' PnP value loaded at construction. fbCheckChanges compares the current value against it.
    ''' </summary>
    Private _oldZalrovioPnP As Boolean = True
    Private _newZalrovioPnP As Boolean = True

    ''' <summary>
    ''' Domain baseline. The working copy is read back from the domain grids only when _isNeoPlus is
    ''' set.
    ''' </summary>
    Private _oldZALROVIONetDomain As MELDAREL.Device.NEO240EN.stACSINET_CONFIG
    Private _newZALROVIONetDomain As MELDAREL.Device.NEO240EN.stACSINET_CONFIG

    Private _configStatus As StatusStrip = Nothing
    Private _lblTotalDevsCount As ToolStripStatusLabel = Nothing
    Private _lblTotalPAdevsCount As ToolStripStatusLabel = Nothing
    Private _lblTotalVAdevsCount As ToolStripStatusLabel = Nothing
    ''' <summary>
    ''' Red strip, docked at the top of the device list, that lists repeated addresses. Apply
    ''' refuses to send while it is visible.
    ''' </summary>
    Private _configErrorStatus As StatusStrip = Nothing
    Private _lblError As ToolStripStatusLabel = Nothing

    ''' <summary>
    ''' False while the device list is being rebuilt, so the SelectionChanged handler does nothing
    ''' during the fill. pUpdateEditorData sets it back to True after the rows exist.
    ''' </summary>
    Private _micListInit As Boolean = False
    ''' <summary>
    ''' Addresses that appear on more than one device row. It is rebuilt by
    ''' pUpdateZalrovioDevsConfigList and kept up to date by address edits. A listed address turns
    ''' its rows red, empties the button grid for that device and blocks apply.
    ''' </summary>
    Private _addrRep As New List(Of Byte)
    ''' <summary>
    ''' PA and VA device counts shown in the status strip. They are set from types when the list is
    ''' filled and recounted from installed rows by pUpdateCount.
    ''' </summary>
    Private _cntPAdevs As Integer
    Private _cntVAdevs As Integer
    ''' <summary>
    ''' When set, the table always has 32 fixed slots, add, delete and clone are hidden, addresses
    ''' cannot be edited, and the three view buttons and the domain view exist.
    ''' </summary>
    Private _isNeoPlus As Boolean
    ''' <summary>
    ''' False when the editor is opened for a backup. Apply, load, save, PnP, the sender count and
    ''' both grids are then disabled or read-only.
    ''' </summary>
    Private _editAllowed As Boolean

    ''' <summary>
    ''' Initial view requested by pShow. ACSINET_PROFILES and ZALROVIO_LOCAL_BUS share one title
    ''' suffix.
    ''' </summary>
    Public Enum ACSINET_ZALROVIO_EDITOR_TAB
        ACSINET_DOMAIN
        ZALROVIO_LOCAL_BUS
        ACSINET_PROFILES
    End Enum

    '#########################################################################################################################################################
    '###   PUBLIC FUNCTIONS                                                                                                                                ###
    '#########################################################################################################################################################
    Public Sub New(ByVal zalrovioDevs() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO, ByVal zalrovioMode As MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES, ByVal zalrovioPnP As Boolean, ByVal zalrovioNetDomainConfig As MELDAREL.Device.NEO240EN.stACSINET_CONFIG,
                   Optional ByVal zalrovioDirSelected As Byte = Nothing, Optional ByVal isNeoPlus As Boolean = False, Optional ByVal isBackup As Boolean = False)
        ' zalrovioDirSelected is the address to preselect, and the default 0 selects nothing.
        ' isBackup turns off every edit control.
        _isNeoPlus = isNeoPlus
        _editAllowed = Not isBackup

        ' When _isNeoPlus is set, the table is normalised to exactly 32 slots, where slot i holds
        ' address i+1. Example: an input with one device at address 5 gives 31 placeholder slots,
        ' which are not installed, and a clone of that device in slot 4.
        If _isNeoPlus Then
            If zalrovioDevs Is Nothing OrElse zalrovioDevs.Length = 0 Then
                ' No input at all gives 32 placeholders in the parameter's place. Each has empty
                ' assignments, so every button defaults to its own number in the button grid.
                ReDim zalrovioDevs(32 - 1)
                For i = 0 To zalrovioDevs.Length - 1
                    zalrovioDevs(i).addr = i + 1
                    zalrovioDevs(i).btnAssignation = New Byte() {}
                    ' 64 flags per device, one for each of the 64 button rows that
                    ' pUpdateZalrovioDevButtonsConfig builds.
                    zalrovioDevs(i).btnInGroupMode = New Boolean(63) {}
                    zalrovioDevs(i).customPrio = Nothing
                    zalrovioDevs(i).description = String.Empty
                    zalrovioDevs(i).installed = False
                    zalrovioDevs(i).supervision = False
                    zalrovioDevs(i).type = Nothing
                    zalrovioDevs(i).volPA = Nothing
                    zalrovioDevs(i).volVA = Nothing
                Next
            Else
                ' Placeholders are built first and then overwritten by the supplied devices, so
                ' any address that is not supplied still gets a slot.
                Dim tempZalrovioDevsList(32 - 1) As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO
                For i = 0 To tempZalrovioDevsList.Length - 1
                    tempZalrovioDevsList(i).addr = i + 1
                    tempZalrovioDevsList(i).btnAssignation = New Byte() {}
                    tempZalrovioDevsList(i).btnInGroupMode = New Boolean(63) {}
                    tempZalrovioDevsList(i).customPrio = Nothing
                    tempZalrovioDevsList(i).description = String.Empty
                    tempZalrovioDevsList(i).installed = False
                    tempZalrovioDevsList(i).supervision = False
                    tempZalrovioDevsList(i).type = Nothing
                    tempZalrovioDevsList(i).volPA = Nothing
                    tempZalrovioDevsList(i).volVA = Nothing
                Next
                For i = 0 To zalrovioDevs.Length - 1
                    ' Each device lands in slot addr-1, so every address must lie from 1 to 32.
                    ' Address 0 or 33 and above index outside the array and throw. If two inputs
                    ' share an address, the later one wins.
                    tempZalrovioDevsList(zalrovioDevs(i).addr - 1) = zalrovioDevs(i).Clone
                Next
                ' Only the local parameter now points at the normalised table. The caller's array
                ' variable is not reassigned, because the parameter is ByVal.
                zalrovioDevs = tempZalrovioDevsList
            End If
        End If

        ' Sorting here gives _oldMics the same order that pGetZalrovioDevsFromConfigTable later gives
        ' the edited table.
        pSortZalrovioDevs(zalrovioDevs)

        ' When _isNeoPlus is not set and Nothing is passed, both tables become empty arrays, so
        ' later Length checks and loops work.
        If zalrovioDevs Is Nothing Then
            ReDim _oldMics(-1)
            ReDim _newMics(-1)
        Else
            ' Both tables receive their own Clone of each entry. _oldMics stays as the baseline
            ' for the close-time comparison, and _newMics is the working table that fills the
            ' grid.
            ReDim _oldMics(zalrovioDevs.Length - 1)
            ReDim _newMics(zalrovioDevs.Length - 1)
            For i = 0 To zalrovioDevs.Length - 1
                _oldMics(i) = zalrovioDevs(i).Clone
                _newMics(i) = zalrovioDevs(i).Clone
            Next
        End If
        _zalrovioMode = zalrovioMode
        _oldZalrovioPnP = zalrovioPnP
        _newZalrovioPnP = zalrovioPnP

        ' The domain configuration gets the same baseline and working split as the device table.
        _oldZALROVIONetDomain = zalrovioNetDomainConfig.Clone
        _newZALROVIONetDomain = zalrovioNetDomainConfig.Clone

        ' Create window
        _frmWindow = New frmWindowTemplate
        ' Layout is suspended while the window is assembled. The matching ResumeLayout is the last
        ' step of the constructor.
        _frmWindow.SuspendLayout()
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.Size = New Drawing.Size(New Drawing.Point(800, 600))
        ' The starting size of 800 by 600 is also the minimum size, so the window cannot shrink
        ' below it.
        _frmWindow.MinimumSize = _frmWindow.Size
        _frmWindow.pnlBottomBar.Show()
        ' FormClosing runs hWindowClosing, which can cancel the close after asking about unsaved
        ' changes. FormClosed runs pWindowClose, which disposes this object.
        AddHandler _frmWindow.FormClosing, AddressOf hWindowClosing
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose
        ' Only a prefix is set here. pShow appends the suffix for the chosen view.
        _frmWindow.lblWindowTitle.Text = mdlOEM.STR_APP_NAME + " - "

        ' More Actions
        _btnApply = New ToolStripButton
        With _btnApply
            ' Apply is disabled for a backup. Its click handler decides between the domain and the
            ' device table from the checked view button.
            .Enabled = _editAllowed
            .Image = My.Resources.applyIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Right
            .Text = My.Resources.StringResources.Aplicar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Drawing.Color.Transparent
        End With
        AddHandler _btnApply.Click, AddressOf pRaiseZalrovioConfigApply

        ' The three view buttons exist only on the extended model. Elsewhere they stay Nothing,
        ' which pRaiseZalrovioConfigApply checks before reading _btnZALROVIONetDomain.
        If _isNeoPlus Then
            'BUTTONS ON MAIN WINDOW TOOLBAR: ACSINET DOMAIN, ZALROVIO LOCAL BUS, ACSINET PROFILES
            _btnACSIlocalBus = New ToolStripButton
            With _btnACSIlocalBus
                .Text = My.Resources.StringResources.ZALROVIOBusLocalBoton
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Alignment = ToolStripItemAlignment.Left
                .Margin = New Padding(0, 0, 5, 0)
            End With
            AddHandler _btnACSIlocalBus.Click, AddressOf pSetACSIlocalBus

            _btnZALROVIONetProfiles = New ToolStripButton
            With _btnZALROVIONetProfiles
                .Text = My.Resources.StringResources.ZALROVIONetPerfilesBoton
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Alignment = ToolStripItemAlignment.Left
                .Margin = New Padding(0, 0, 5, 0)
            End With
            AddHandler _btnZALROVIONetProfiles.Click, AddressOf pSetZALROVIONetProfiles

            _btnZALROVIONetDomain = New ToolStripButton
            With _btnZALROVIONetDomain
                ' Only the domain button toggles by itself on click. The view methods set the
                ' Checked state of all three buttons so that exactly one is checked.
                .CheckOnClick = True
                .Text = My.Resources.StringResources.ZALROVIONetDominio
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Alignment = ToolStripItemAlignment.Left
            End With
            AddHandler _btnZALROVIONetDomain.Click, AddressOf pSetZALROVIONetDomain
            ' The view buttons sit on the left of the main toolbar. Apply is added next,
            ' right-aligned.
            _frmWindow.mnuPrincipalWindow.Items.AddRange(New ToolStripItem() {_btnZALROVIONetDomain, _btnACSIlocalBus, _btnZALROVIONetProfiles})
        End If
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)

        ' Creating form
        _frmZalrovioMicsEditor = New frmZalrovioMicsEditor
        ' A Form must stop being top-level before it can be added to another control's Controls.
        ' WinForms rejects a top-level form as a child.
        _frmZalrovioMicsEditor.TopLevel = False
        _frmWindow.pnlContent.Margin = New Padding(0)
        _frmWindow.pnlContent.Padding = New Padding(0)
        _frmWindow.pnlContent.Controls.Add(_frmZalrovioMicsEditor)
        ' Shown runs pEditorShown. By then the grids have their rows, so the button grid can be
        ' filled for the preselected device.
        AddHandler _frmWindow.Shown, AddressOf pEditorShown
        With _frmZalrovioMicsEditor
            .Dock = DockStyle.Fill
            .Enabled = True
            .Visible = True
        End With

        ' ZALROVIO config
        _dgZalrovioDevsConfig = New clsFormZalrovioMicsList
        _dgZalrovioDevsConfig.frmListDatagrid.TopLevel = False
        _dgZalrovioDevsConfig.frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ACSIdevicesConfiguracion
        ' Grid-level ReadOnly overrides the per-column settings below, so a backup cannot be
        ' edited in any column.
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.ReadOnly = Not _editAllowed
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.MultiSelect = True
        ' Column indexes are shared by both grids built from clsFormZalrovioMicsList. In this device
        ' grid, columns 4 and 13 stay hidden, but their cells' Tag hold each device's group-mode
        ' flags and button assignments.
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(0).Visible = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(1).Visible = True  'ADDRESS
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(3).Visible = _isNeoPlus 'IS INSTALLED
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(4).Visible = False 'IS IN GROUP MODE
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(5).Visible = True  'ZALROVIO MIC TYPE
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(6).Visible = False 'CUSTOM PRIORITY
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(7).Visible = True  'ZALROVIO MIC DESC
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(8).Visible = True  'ZALROVIO MIC SUPERVISION
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(9).Visible = True  'ZALROVIO PA VOL
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(10).Visible = True  'ZALROVIO VA VOL
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(13).Visible = False 'BTN ASSIGNATION
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(14).Visible = False 'BTN FLAGS
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(15).Visible = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(16).Visible = False ' ZALROVIO USE SETUP
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(17).Visible = False ' ZALROVIO USE SUP + RAU SETUP
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(18).Visible = False ' ZALROVIO PLAY MIC STAT SETUP
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(19).Visible = False ' ZALROVIO PLAY REM STAT SETUP

        ' The image and the all-zone/group columns belong to the button grid. Here they are
        ' hidden, except column 20.
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(11).Visible = False 'IMAGE Micrófono
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(12).Visible = False 'IMAGE Notificación recepción zona no silencio
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(20).Visible = True 'CHECK Todos (ZONA / GRUPO)

        ' Fill columns share the spare width in proportion, and MinimumWidth keeps each one from
        ' shrinking below its start width.
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(1).MinimumWidth = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(1).Width = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(3).MinimumWidth = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(3).Width = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(5).MinimumWidth = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(5).Width = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(5).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(7).MinimumWidth = 150
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(7).Width = 150
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(7).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(8).MinimumWidth = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(8).Width = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(8).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(9).Width = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(9).MinimumWidth = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(9).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(10).Width = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(10).MinimumWidth = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(10).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(15).Width = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(15).MinimumWidth = 100
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(15).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        ' Editable here: address, installed, type, description, supervision, both volumes and
        ' priority. Address becomes read-only later when _isNeoPlus is set.
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(0).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(1).ReadOnly = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(3).ReadOnly = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(4).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(5).ReadOnly = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(6).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(7).ReadOnly = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(8).ReadOnly = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(9).ReadOnly = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(10).ReadOnly = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(13).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(14).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(15).ReadOnly = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(16).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(17).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(18).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(19).ReadOnly = True

        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(11).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(12).ReadOnly = True
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(20).ReadOnly = True

        _frmZalrovioMicsEditor.SplitContainer1.Panel1.Controls.Add(_dgZalrovioDevsConfig.frmListDatagrid)
        _dgZalrovioDevsConfig.frmListDatagrid.Dock = DockStyle.Fill
        ' The list form's default toolbar items are removed, and this class's own buttons are
        ' added further down.
        _dgZalrovioDevsConfig.frmListDatagrid.tsToolBar.Items.Clear()
        _dgZalrovioDevsConfig.frmListDatagrid.tsToolBar2.Items.Clear()

        ' The begin and end edit pair keeps _oldCellVal, the button arrays and _addrRep in step
        ' with edits to this grid.
        AddHandler _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectionChanged, AddressOf pZalrovioConfigSelectionChanged
        AddHandler _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pZalrovioDevsConfigBeginEdit
        AddHandler _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pZalrovioDevsConfigEndEdit
        AddHandler _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.CellClick, AddressOf pZalrovioDevsConfigCellClick

        _dgZalrovioDevsConfig.frmListDatagrid.tsToolBar.Show()
        ' The height of the top bar is reduced slightly.
        _dgZalrovioDevsConfig.frmListDatagrid.pnlTopBar.Height -= 2

        ' Status bar for counting devices
        _configStatus = New StatusStrip
        ' Status strip with three spring labels that share its width, showing total, PA and VA
        ' counts.
        With _configStatus
            .SizingGrip = False
            .Padding = New Padding(0)
            .ShowItemToolTips = True
        End With
        ' The strip is added to the device list form, so it follows that list, and
        ' pSetZALROVIONetProfiles can hide it.
        _dgZalrovioDevsConfig.frmListDatagrid.Controls.Add(_configStatus)

        _configErrorStatus = New StatusStrip
        With _configErrorStatus
            .SizingGrip = False
            .Padding = New Padding(0)
            .ShowItemToolTips = True
            .Dock = DockStyle.Top
            ' Shown only while addresses are repeated. pCheckZalrovioDevsErrors toggles it and hides
            ' the grid's top bar meanwhile.
            .Visible = False
        End With
        _dgZalrovioDevsConfig.frmListDatagrid.Controls.Add(_configErrorStatus)

        ' These three labels are written by pUpdateZalrovioDevsInfo and pWriteCount, for example
        ' "…: 10 / 32".
        _lblTotalDevsCount = New ToolStripStatusLabel
        With _lblTotalDevsCount
            .Font = CustomFontBold.GetInstance(9, Drawing.FontStyle.Regular)
            .AutoSize = True
            .Padding = New Padding(2)
            .Margin = New Padding(2)
            .BackColor = Drawing.Color.Transparent
            .BorderSides = ToolStripStatusLabelBorderSides.None
            .BorderStyle = Border3DStyle.Flat
            .AutoToolTip = False
            .Spring = True
            .TextAlign = Drawing.ContentAlignment.MiddleCenter
        End With

        _lblTotalPAdevsCount = New ToolStripStatusLabel
        With _lblTotalPAdevsCount
            .Font = CustomFontBold.GetInstance(9, Drawing.FontStyle.Regular)
            .AutoSize = True
            .Padding = New Padding(2)
            .Margin = New Padding(2)
            .BackColor = Drawing.Color.Transparent
            .BorderSides = ToolStripStatusLabelBorderSides.None
            .BorderStyle = Border3DStyle.Flat
            .AutoToolTip = False
            .Spring = True
            .TextAlign = Drawing.ContentAlignment.MiddleCenter
        End With

        _lblTotalVAdevsCount = New ToolStripStatusLabel
        With _lblTotalVAdevsCount
            .Font = CustomFontBold.GetInstance(9, Drawing.FontStyle.Regular)
            .AutoSize = True
            .Padding = New Padding(2)
            .Margin = New Padding(2)
            .BackColor = Drawing.Color.Transparent
            .BorderSides = ToolStripStatusLabelBorderSides.None
            .BorderStyle = Border3DStyle.Flat
            .AutoToolTip = False
            .Spring = True
            .TextAlign = Drawing.ContentAlignment.MiddleCenter
        End With
        ' Red, bold error label. Its tooltip repeats the text, because a long list of addresses
        ' may not fit.
        _lblError = New ToolStripStatusLabel
        With _lblError
            .Dock = DockStyle.Right
            .Font = CustomFontBold.GetInstance(9, Drawing.FontStyle.Bold)
            .Text = String.Empty
            .TextAlign = Drawing.ContentAlignment.MiddleCenter
            .ForeColor = Drawing.Color.White
            .BackColor = Drawing.Color.Red
            .Margin = New Padding(2)
            .Padding = New Padding(4, 2, 2, 2)
            .BorderSides = ToolStripStatusLabelBorderSides.None
            .BorderStyle = Border3DStyle.Flat
            .Spring = True
            .Overflow = ToolStripItemOverflow.Never
            .AutoToolTip = True
            .Visible = True
        End With

        ' The counts strip and the error strip each hold their own labels.
        _configStatus.Items.AddRange(New ToolStripItem() {_lblTotalDevsCount, _lblTotalPAdevsCount, _lblTotalVAdevsCount})
        _configErrorStatus.Items.AddRange(New ToolStripItem() {_lblError})

        ' Buttons for list
        _cbxAddMic = New ToolStripDropDownButton
        ' Starts disabled. pCheckZalrovioMicsConfigControlsEnable enables it while there are fewer
        ' than 32 rows and the user may edit.
        With _cbxAddMic
            .Enabled = False
            .Text = My.Resources.StringResources.AñadirMicrofono & My.Resources.StringResources.PuntosSuspensivos
            .ShowDropDownArrow = False
            .Image = My.Resources.addIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .Height = 22
            .Margin = New Padding(0, 0, 5, 0)
            ' Each PA item needs PAS_Conf and each VA item needs VAS_Conf, so a profile without
            ' either gets an empty menu.
            If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then .DropDownItems.Add(My.Resources.StringResources.MicrófonoPA + ": " + mdlOEM.STR_SCREEN_SYS_MIC_PA)
            If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then .DropDownItems.Add(My.Resources.StringResources.MicrófonoPA + ": " + mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS)
            If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then .DropDownItems.Add(My.Resources.StringResources.MicrofonoVA + ": " + mdlOEM.STR_SCREEN_SYS_MIC_E)
            If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then .DropDownItems.Add(My.Resources.StringResources.MicrofonoVA + ": " + mdlOEM.STR_SCREEN_SYS_VAP1FES)

        End With
        AddHandler _cbxAddMic.DropDownItemClicked, AddressOf pCbxAddMicClick
        ' The drop-down is drawn by the application's custom renderer.
        AddHandler _cbxAddMic.Paint, AddressOf CustomMenuStripRenderer.hToolStripDropDownButtonPaint


        ' Deletes every selected row. It is enabled while at least one row is selected.
        _btnDeleteMic = New ToolStripButton
        With _btnDeleteMic
            .Enabled = False
            .Image = My.Resources.deleteIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EliminarSeleccionado
            .Font = CustomFont.GetInstance(9, Drawing.FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(0, 0, 5, 0)
            ' AutoSize is turned off while the height is set and then turned on again.
            .AutoSize = False
            .Height = 22
            .AutoSize = True
        End With
        AddHandler _btnDeleteMic.Click, AddressOf pButtonDeleteMic


        ' Duplicates the single selected device. It is enabled only when exactly one row is
        ' selected.
        _btnCloneMic = New ToolStripButton
        With _btnCloneMic
            .Enabled = False
            .Image = My.Resources.addIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.Duplicar
            .Font = CustomFont.GetInstance(9, Drawing.FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(0, 0, 5, 0)
            .AutoSize = False
            .Height = 22
            .AutoSize = True
        End With
        AddHandler _btnCloneMic.Click, AddressOf pButtonCloneMic

        ' Buttons for config
        _btnLoadFromFile = New ToolStripButton
        ' Load replaces the grid with a device table decoded from a binary file.
        With _btnLoadFromFile
            .Enabled = _editAllowed
            .Image = My.Resources.openIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Cargar & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Drawing.Color.Transparent
        End With
        AddHandler _btnLoadFromFile.Click, AddressOf pButtonLoadFromfile

        ' Save encodes the current grid into a binary file.
        _btnSaveTofile = New ToolStripButton
        With _btnSaveTofile
            .Enabled = _editAllowed
            .Image = My.Resources.saveIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Guardar & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Drawing.Color.Transparent
        End With
        AddHandler _btnSaveTofile.Click, AddressOf pButtonSaveTofile

        _chkEnablePnp = New ToolStripCheckBox
        With _chkEnablePnp
            .Text = My.Resources.StringResources.ACSIbusEnablePnP & ": "
            .Margin = New Padding(5, 2, 5, 0)
            ' PnP needs the DEV_Conf permission as well as edit rights.
            .Enabled = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso _editAllowed
        End With
        ' The handler copies the box state into _newZalrovioPnP.
        AddHandler _chkEnablePnp.CheckedChanged, AddressOf pCheckEnablePnPChange

        ' Every toolbar control of the device list is added in a single call, in display order.
        _dgZalrovioDevsConfig.frmListDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {_cbxAddMic, _btnDeleteMic, _btnCloneMic, _btnLoadFromFile, _btnSaveTofile, _chkEnablePnp})

        ' ZALROVIO elements list
        _dgZalrovioDevButtons = New clsFormZalrovioMicsList
        ' The button grid reuses the device list class. Only button number, the two flag
        ' checkboxes, the assignment and column 20 are visible.
        _dgZalrovioDevButtons.frmListDatagrid.TopLevel = False
        _dgZalrovioDevButtons.frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Botones
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.ReadOnly = Not _editAllowed
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.MultiSelect = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(0).Visible = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(1).Visible = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(3).Visible = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(4).Visible = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(5).Visible = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(6).Visible = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(7).Visible = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(8).Visible = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(9).Visible = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(10).Visible = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(13).Visible = True  'BTN ASSIGNATION
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(14).Visible = False 'BTN FLAGS
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(15).Visible = False ' ZALROVIO PRIO
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(16).Visible = False ' ZALROVIO USE SETUP
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(17).Visible = False ' ZALROVIO USE SUP + RAU SETUP
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(18).Visible = False ' ZALROVIO PLAY MIC STAT SETUP
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(19).Visible = False ' ZALROVIO PLAY REM STAT SETUP

        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(11).Visible = True 'IMAGE Micrófono
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(12).Visible = True 'IMAGE Notificación recepción zona no silencio
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(20).Visible = True 'CHECK Todos (ZONA / GRUPO)

        ' Only the flag checkboxes 11 and 12 and the assignment column 13 can be edited in this
        ' grid.
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(0).ReadOnly = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(1).ReadOnly = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(3).ReadOnly = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(4).ReadOnly = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(5).ReadOnly = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(6).ReadOnly = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(7).ReadOnly = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(8).ReadOnly = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(9).ReadOnly = True
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(10).ReadOnly = True

        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(11).ReadOnly = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(12).ReadOnly = False
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(13).ReadOnly = False 'BTN ASSIGNATION
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(14).ReadOnly = True 'BTN FLAGS
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(15).ReadOnly = True 'ZALROVIO PRIO
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(16).ReadOnly = True 'ZALROVIO USE SETUP
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(17).ReadOnly = True 'ZALROVIO USE SUP + RAU SETUP
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(18).ReadOnly = True 'ZALROVIO PLAY MIC STAT SETUP
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(19).ReadOnly = True 'ZALROVIO PLAY REM STAT SETUP
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(20).ReadOnly = True

        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(0).HeaderText = My.Resources.StringResources.ACSIidBoton
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(0).MinimumWidth = 75
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(13).HeaderText = My.Resources.StringResources.ACSIidZonaGrupo
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(13).MinimumWidth = 150
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(13).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' Three characters allow values up to 999 to be typed. Anything Byte.TryParse rejects,
        ' such as 256 or text, is reverted in pZalrovioMicButtonsConfigEndEdit.
        DirectCast(_dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Columns(13), DataGridViewTextBoxColumn).MaxInputLength = 3

        ' The button grid fills the right-hand panel of the split container, and pSetACSIlocalBus
        ' collapses that panel when _isNeoPlus is set.
        _frmZalrovioMicsEditor.SplitContainer1.Panel2.Controls.Add(_dgZalrovioDevButtons.frmListDatagrid)
        _dgZalrovioDevButtons.frmListDatagrid.Dock = DockStyle.Fill
        _dgZalrovioDevButtons.frmListDatagrid.tsToolBar.Items.Clear()

        ' These handlers turn checkbox and assignment edits into changes to the selected device's
        ' Tag arrays.
        AddHandler _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.SelectionChanged, AddressOf pZalrovioMicButtonsSelectionChanged
        AddHandler _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pZalrovioMicButtonsConfigBeginEdit
        AddHandler _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pZalrovioMicButtonsConfigEndEdit
        AddHandler _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.CellClick, AddressOf pZalrovioMicButtonsCellClick

        _dgZalrovioDevButtons.frmListDatagrid.tsToolBar.Show()

        ' Buttons for ZALROVIO devices buttons
        _btnSetAllToZoneMode = New ToolStripButton
        ' The bulk zone and group buttons start disabled. pUpdateZalrovioDevButtonsConfig enables
        ' them only when one editable device is selected.
        With _btnSetAllToZoneMode
            .Enabled = False
            .Image = My.Resources.editIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.ACSIbotonesTodosZona
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Drawing.Color.Transparent
        End With
        AddHandler _btnSetAllToZoneMode.Click, AddressOf pButtonSetAllToZoneMode

        _btnSetAllToGroupMode = New ToolStripButton
        With _btnSetAllToGroupMode
            .Enabled = False
            .Image = My.Resources.editIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.ACSIbotonesTodosGrupo
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Drawing.Color.Transparent
        End With
        AddHandler _btnSetAllToGroupMode.Click, AddressOf pButtonSetAllToGroupMode

        ' The default and clear buttons start enabled whenever edits are allowed.
        ' pUpdateZalrovioDevButtonsConfig later sets all four from the selection.
        _btnSetButtonsDefaultConfig = New ToolStripButton
        With _btnSetButtonsDefaultConfig
            .Enabled = _editAllowed
            .Image = My.Resources.editIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.ACSIbotonesConfigPorDefecto
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Drawing.Color.Transparent
        End With
        AddHandler _btnSetButtonsDefaultConfig.Click, AddressOf pButtonSetButtonsDefaultConfig

        _btnClearAllButtonAssignments = New ToolStripButton
        With _btnClearAllButtonAssignments
            .Enabled = _editAllowed
            .Image = My.Resources.editIcon
            .ImageAlign = Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.ACSIbotonesEliminarAsignaciones
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Drawing.Color.Transparent
        End With
        AddHandler _btnClearAllButtonAssignments.Click, AddressOf pButtonClearAllButtonAssignments
        _dgZalrovioDevButtons.frmListDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {_btnSetAllToZoneMode, _btnSetAllToGroupMode, _btnSetButtonsDefaultConfig, _btnClearAllButtonAssignments})

        ' Set ZALROVIO pnp
        _chkEnablePnp.Checked = _oldZalrovioPnP

        ' The domain wrapper's built-in editing and locking views are turned off.
        _dgZALROVIONetDomain = New clsFormZALROVIONetDomain
        _dgZALROVIONetDomain.pShowEditZALROVIONetConf(False)
        _dgZALROVIONetDomain.pShowLockingZALROVIONetDevs(False)
        _dgZALROVIONetDomain.frmDomainConfigDatagrid.dgvShowInfo.ReadOnly = False
        ' In the domain grid, column 0 is the key and column 2 is the value that
        ' pGetZALROVIONetDomainConfig reads back. Only column 2 can be edited.
        _dgZALROVIONetDomain.frmDomainConfigDatagrid.dgvShowInfo.Columns(1).ReadOnly = True
        _dgZALROVIONetDomain.frmDomainConfigDatagrid.dgvShowInfo.Columns(2).ReadOnly = False
        _dgZALROVIONetDomain.frmDomainConfigDatagrid.dgvShowInfo.Columns(3).ReadOnly = True

        ' In the sender grid, column 1 is the visible flag, 2 the UID-present flag and 4 the UID
        ' in hex. Columns 0, 2, 4 and 10 are read-only here.
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.ReadOnly = False
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(3).Visible = False
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(5).Visible = False
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(7).Visible = False
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(9).Visible = False
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(6).Visible = False
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(8).Visible = False
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(0).ReadOnly = True
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(10).ReadOnly = True
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(4).ReadOnly = True
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Columns(2).ReadOnly = True

        ' The domain panel shares the embedded form with the split container. The view methods
        ' show one and hide the other.
        _frmZalrovioMicsEditor.Controls.Add(_dgZALROVIONetDomain.dbpPanel)

        _nudZALROVIONetSenderNumber = New ToolStripNumericUpDown
        With _nudZALROVIONetSenderNumber
            .Enabled = _editAllowed
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.ACSIbotonesConfigPorDefecto
            .Margin = New Padding(0, 0, 5, 0)
            ' With a minimum of 0, every sender row can be removed.
            DirectCast(.Control, NumericUpDown).Minimum = 0
            ' Allows 0 to 128 senders, matching the 128-entry sender lists that
            ' pGetZALROVIONetDomainConfig pads to.
            DirectCast(.Control, NumericUpDown).Maximum = 128
        End With
        ' Changing the value adds or removes sender rows at the end of the list.
        AddHandler _nudZALROVIONetSenderNumber.ValueChanged, AddressOf pNumberSendersValueChanged
        _lblZALROVIONetSenderNumber = New ToolStripStatusLabel
        With _lblZALROVIONetSenderNumber
            .Font = CustomFont.GetInstance(9, Drawing.FontStyle.Regular)
            .Text = My.Resources.StringResources.ZALROVIONetNumeroEmisores & ":"
            .AutoSize = True
            .Padding = New Padding(2)
            .Margin = New Padding(2)
            .BackColor = Drawing.Color.Transparent
            .BorderSides = ToolStripStatusLabelBorderSides.None
            .BorderStyle = Border3DStyle.Flat
            .AutoToolTip = False
            .TextAlign = Drawing.ContentAlignment.MiddleLeft
        End With
        ' The label goes before the control on the sender grid's toolbar.
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {_lblZALROVIONetSenderNumber, _nudZALROVIONetSenderNumber})

        ' The list must be filled before the error check, because filling it is what populates
        ' _addrRep. It is filled from the copies in _newMics, so button edits change the caller's
        ' table only when applied.
        pUpdateEditorData(_newMics, zalrovioDirSelected)
        ' The error check needs _addrRep, which the fill has just populated.
        pCheckZalrovioDevsErrors()

        ' The domain grids are filled from the baseline, so the read-back at close compares like
        ' with like.
        pUpdateZalrovioNetDomainConfig(_oldZALROVIONetDomain)

        ' All three lists are shown here. The view methods decide later which of them remain
        ' visible.
        _dgZalrovioDevsConfig.frmListDatagrid.Show()
        _dgZalrovioDevButtons.frmListDatagrid.Show()
        _dgZALROVIONetDomain.dbpPanel.Show()

        ' With 32 fixed slots, add, delete and clone are hidden, and address columns 1 and 2
        ' become read-only, so no slot can be moved or removed.
        If _isNeoPlus Then
            _btnCloneMic.Visible = False
            _btnDeleteMic.Visible = False
            _cbxAddMic.Visible = False
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(1).ReadOnly = True
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(2).ReadOnly = True

            ' The local bus view is the starting view. pShow can switch to another view before the
            ' window opens.
            pSetACSIlocalBus()
        End If

        _frmWindow.Refresh()
        _frmWindow.ResumeLayout()

    End Sub

    '******************************************************************************************************************************************************
    '***                                                         PUBLIC SUBROUTINES                                                                         ***
    '******************************************************************************************************************************************************

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Public dispose: releases the resources and then stops finalization.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The resources are released only on the first call, and only when the call comes from Dispose
    ''' rather than from a finalizer.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                If _btnApply IsNot Nothing Then _btnApply.Dispose()
                If _frmWindow IsNot Nothing Then
                    ' The window is closed before it is disposed, so its FormClosing and
                    ' FormClosed handlers run first.
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        ' Set at the end, so every later call is skipped.
        _disposed = True
    End Sub
    ''' <summary>
    ''' Reports whether the editor window is currently shown.
    ''' </summary>
    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible
    End Function
    ''' <summary>
    ''' Switches to the requested view, appends the matching title suffix and then shows the window
    ''' modally over the main form. ShowDialog blocks until the window closes.
    ''' </summary>
    Public Sub pShow(ByVal tab As ACSINET_ZALROVIO_EDITOR_TAB)
        Select Case tab
            Case ACSINET_ZALROVIO_EDITOR_TAB.ACSINET_DOMAIN
                pSetZALROVIONetDomain()
            Case ACSINET_ZALROVIO_EDITOR_TAB.ACSINET_PROFILES
                pSetZALROVIONetProfiles()
            Case ACSINET_ZALROVIO_EDITOR_TAB.ZALROVIO_LOCAL_BUS
                pSetACSIlocalBus()
        End Select
        ' The suffix depends on the view only when _isNeoPlus is set. Otherwise the suffix is
        ' always the device configuration title.
        If _isNeoPlus Then
            Select Case tab
                Case ACSINET_ZALROVIO_EDITOR_TAB.ACSINET_DOMAIN
                    _frmWindow.lblWindowTitle.Text += My.Resources.StringResources.ZALROVIONetDominioConfiguracionGeneral
                Case ACSINET_ZALROVIO_EDITOR_TAB.ACSINET_PROFILES, ACSINET_ZALROVIO_EDITOR_TAB.ZALROVIO_LOCAL_BUS
                    _frmWindow.lblWindowTitle.Text += My.Resources.StringResources.ZALROVIONetConfiguracionBusLocalYPerfiles
            End Select
        Else
            _frmWindow.lblWindowTitle.Text += My.Resources.StringResources.ACSIdevicesConfiguracion
        End If
        ' The caller does not return until the user closes the window. Closing disposes this
        ' object through pWindowClose.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub
    ''' <summary>
    ''' FormClosed handler. It marks the editor as closing and then disposes it, which also disposes
    ''' the window.
    ''' </summary>
    Public Sub pWindowClose()
        _closing = True
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Hides the error strip and brings back the grid's top bar that pCheckZalrovioDevsErrors hid.
    ''' </summary>
    Public Sub pClearZalrovioDevsErrors()
        _configErrorStatus.Visible = False
        _lblError.Visible = False
        _lblError.Text = String.Empty
        _lblError.ToolTipText = _lblError.Text
        _dgZalrovioDevsConfig.frmListDatagrid.pnlTopBar.Visible = True

    End Sub
    ''' <summary>
    ''' Builds the message from _addrRep, sorted, and colours every row. Example: _addrRep {7, 3}
    ''' gives the message "…: 3, 7", and the rows at addresses 3 and 7 turn red.
    ''' </summary>
    Public Sub pCheckZalrovioDevsErrors()
        Dim err As String = String.Empty
        Dim repAddrs As String = String.Empty
        Dim repAddrError As Boolean = False
        _dgZalrovioDevsConfig.frmListDatagrid.SuspendLayout()

        If _addrRep.Count > 0 Then
            err = My.Resources.StringResources.ErrorACSIhayDireccionesRepetidas
            ' The sort happens in place, so _addrRep keeps ascending order from here on.
            _addrRep.Sort()
            repAddrs = String.Join(", ", _addrRep.ToArray)
            err &= ": " & repAddrs
            repAddrError = True
        End If

        If repAddrError Then
            _dgZalrovioDevsConfig.frmListDatagrid.pnlTopBar.Visible = False
            _lblError.Text = err
            _lblError.ToolTipText = _lblError.Text
            _lblError.Visible = True
            _configErrorStatus.Visible = True
        Else
            pClearZalrovioDevsErrors()
        End If

        Dim addr As Byte
        Dim txtColor As Drawing.Color
        ' Each row's colour depends only on its address, so all rows that share a repeated address
        ' get the same colour.
        For row = 0 To _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.RowCount - 1
            addr = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(row).Cells(1).Value
            ' In ZALROVIO II compatible mode, or when running as V1, only 8 devices fit, so rows above
            ' address 8 are greyed. A repeated one among them shows pale red instead of red.
            If (_zalrovioMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO2_COMPATIBLE_MODE Or _zalrovioRunningModeIsV1) AndAlso addr > 8 Then
                ' Example: in compatible mode, a row at address 10 is grey, and a repeated address
                ' 10 is pale red.
                If _addrRep.Contains(addr) Then
                    txtColor = Drawing.Color.FromArgb(255, 255, 160, 160)
                Else
                    txtColor = Drawing.Color.FromArgb(255, 128, 128, 128)
                End If
            ElseIf _addrRep.Contains(addr) Then
                txtColor = Drawing.Color.Red
            Else
                txtColor = Drawing.Color.Black
            End If
            For col = 0 To _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(row).Cells.Count - 1
                ' A cell with a Transparent fore colour is skipped. pZalrovioDevsConfigEndEdit
                ' hides the PA volume of some types this way, and recolouring would reveal it.
                If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(row).Cells(col).Visible AndAlso _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(row).Cells(col).Style.ForeColor <> Drawing.Color.Transparent Then
                    _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(row).Cells(col).Style.ForeColor = txtColor
                End If
            Next
        Next
        _dgZalrovioDevsConfig.frmListDatagrid.Refresh()
        _dgZalrovioDevsConfig.frmListDatagrid.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Called from outside when the bus mode becomes known. It updates the 8-or-32 limit, the row
    ''' colours, the title and the counts.
    ''' </summary>
    Public Sub pUpdateZalrovioBusMode(ByVal newZalrovioMode As MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES, ByVal newZalrovioRunningModeIsV1 As Boolean, ByVal newZalrovioModeText As String)
        _zalrovioMode = newZalrovioMode
        _zalrovioRunningModeIsV1 = newZalrovioRunningModeIsV1
        _zalrovioModeText = newZalrovioModeText
        pCheckZalrovioDevsErrors()
        pUpdateZalrovioDevsInfo()
    End Sub
    '#########################################################################################################################################################
    '###   PRIVATE FUNCTIONS                                                                                                                               ###
    '#########################################################################################################################################################
    Private Sub pUpdateEditorData(ByVal zalrovioMics() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO, ByVal zalrovioDirSelected As Byte)
        ' Refills the device list, re-enables selection handling, selects the given address and
        ' refreshes the toolbar. _micListInit must be True before the selection step, so that the
        ' SelectionChanged it raises rebuilds the button grid.
        pUpdateZalrovioDevsConfigList(zalrovioMics)
        _micListInit = True
        pSelectDeviceByZalrovioDir(zalrovioDirSelected)
        pCheckZalrovioMicsConfigControlsEnable()
    End Sub
    ''' <summary>
    ''' Linear search of _newMics for the index of the given address. It returns -1 when no entry
    ''' matches or when the search throws.
    ''' </summary>
    Private Function fiGetDeviceIndexByDir(ByVal dir As Byte) As Integer
        fiGetDeviceIndexByDir = -1
        Try
            For i = 0 To _newMics.Length - 1
                If _newMics(i).addr = dir Then
                    fiGetDeviceIndexByDir = i
                    Exit For
                End If
            Next
        Catch ex As Exception
            fiGetDeviceIndexByDir = -1
        End Try
    End Function
    ''' <summary>
    ''' Selects the first row with the given address. An address of 0, or one that no row has,
    ''' clears the selection.
    ''' </summary>
    Private Sub pSelectDeviceByZalrovioDir(ByVal dir As Byte)
        Dim dirSelected As Boolean = False

        If dir <> Nothing Then
            Dim fila = 0
            For fila = 0 To _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.RowCount - 1
                ' When a match is found, Exit For leaves fila on that row. It is read after the
                ' loop.
                If dir = CByte(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(fila).Cells(1).Value) Then
                    dirSelected = True
                    Exit For
                End If
            Next
            If dirSelected Then
                ' Making the address cell current also brings the selected row into view.
                _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(fila).Selected = True
                _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.CurrentCell = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(fila).Cells(1)
            End If
        End If

        If Not dirSelected Then
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.ClearSelection()
        End If
    End Sub

    ''' <summary>
    ''' Commits any pending cell edit before the button grid is rebuilt from the new selection, so
    ''' the edit reaches the right row's data.
    ''' </summary>
    Private Sub pZalrovioConfigSelectionChanged()
        If _micListInit Then
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.EndEdit()
            pCheckZalrovioMicsConfigControlsEnable()
            pUpdateZalrovioDevButtonsConfig()
        End If
    End Sub
    ''' <summary>
    ''' Add is allowed while there are fewer than 32 rows, delete with any selection, and clone with
    ''' exactly one selected row. Each also needs DEV_Conf and edit rights. And evaluates every
    ''' permission call.
    ''' </summary>
    Private Sub pCheckZalrovioMicsConfigControlsEnable()
        _cbxAddMic.Enabled = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.RowCount < 32 And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) And _editAllowed
        _btnDeleteMic.Enabled = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count > 0 And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) And _editAllowed
        _btnCloneMic.Enabled = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) And _editAllowed
        _btnLoadFromFile.Enabled = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) And _editAllowed
        _btnSaveTofile.Enabled = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) And _editAllowed
    End Sub
    ''' <summary>
    ''' Puts a clicked checkbox cell into edit mode at once, so the begin and end edit handlers run
    ''' for it.
    ''' </summary>
    Private Sub pZalrovioDevsConfigCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If e.RowIndex >= 0 AndAlso _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.BeginEdit(False)
        End If
    End Sub
    Private Sub pZalrovioDevsConfigBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        ' The type choices are loaded per cell when editing starts. VA types appear only with
        ' VAS_Conf. When _isNeoPlus is set there is also a "none" entry, which stands for an
        ' unused slot.
        If e.ColumnIndex = 5 Then
            If _isNeoPlus Then
                If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                    DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items() = {My.Resources.StringResources.Ninguno, mdlOEM.STR_SCREEN_SYS_MIC_PA, mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS, mdlOEM.STR_SCREEN_SYS_MIC_E, mdlOEM.STR_SCREEN_SYS_VAP1FES}
                Else
                    DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items() = {My.Resources.StringResources.Ninguno, mdlOEM.STR_SCREEN_SYS_MIC_PA, mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS}
                End If
            Else
                If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                    DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items() = {mdlOEM.STR_SCREEN_SYS_MIC_PA, mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS, mdlOEM.STR_SCREEN_SYS_MIC_E, mdlOEM.STR_SCREEN_SYS_VAP1FES}
                Else
                    DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items() = {mdlOEM.STR_SCREEN_SYS_MIC_PA, mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS}
                End If

            End If
        End If
        ' The value captured here is compared by pZalrovioDevsConfigEndEdit to decide whether
        ' anything changed.
        _oldCellVal = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub
    ''' <summary>
    ''' Applies the side effects of a committed cell change and then recolours and recounts the
    ''' grid. Nothing happens if the value equals the one captured at begin edit.
    ''' </summary>
    Private Sub pZalrovioDevsConfigEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim row As DataGridViewRow = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim cellVal As Object = row.Cells(e.ColumnIndex).Value
        Dim refreshButtonGrid As Boolean = False
        Dim valid As Boolean = True

        If _oldCellVal <> cellVal Then

            Select Case e.ColumnIndex

                Case 5 'ZALROVIO MIC TYPE Select
                    ' When _isNeoPlus is not set, only PA and PA plus types keep an editable PA
                    ' volume. For other types the cell becomes read-only, and its Transparent fore
                    ' colour hides the value.
                    If _isNeoPlus OrElse cellVal = mdlOEM.STR_SCREEN_SYS_MIC_PA OrElse cellVal = mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS Then   'If no type device is selected in blank, no custom listening volume is allowed
                        row.Cells(9).ReadOnly = False
                        row.Cells(9).Style.ForeColor = Drawing.Color.Black
                    Else
                        row.Cells(9).ReadOnly = True
                        row.Cells(9).Style.ForeColor = Drawing.Color.Transparent
                    End If
                    ' When the edited row is selected, the button grid title is rewritten below
                    ' with the new type.
                    refreshButtonGrid = row.Selected

                Case 1 'ZALROVIO MIC ADDRESS assignation
                    Dim repAddrCnt = 0
                    Dim repAddr As Boolean = False

                    ' Scans the other rows. repAddr records whether any of them already has the
                    ' new address, and repAddrCnt counts those that still have the old one.
                    For i = 0 To _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows.Count - 1
                        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(i).Cells(e.ColumnIndex).RowIndex <> e.RowIndex Then
                            If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(i).Cells(e.ColumnIndex).Value = cellVal Then
                                repAddr = True
                            ElseIf _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(i).Cells(e.ColumnIndex).Value = _oldCellVal Then
                                repAddrCnt += 1
                            End If
                        End If
                    Next

                    If repAddr Then
                        If Not _addrRep.Contains(cellVal) Then _addrRep.Add(cellVal)
                    Else
                        If _addrRep.Contains(cellVal) Then _addrRep.Remove(cellVal)
                    End If

                    ' The old address stays listed only while two or more other rows still share
                    ' it. Example: rows 3, 3, 3 with one changed to 5 leave two rows at 3, so 3
                    ' stays listed. Rows 3, 3 with one changed to 5 leave one row, so 3 is
                    ' removed.
                    If repAddrCnt > 1 Then
                        If Not _addrRep.Contains(_oldCellVal) Then _addrRep.Add(_oldCellVal)
                    Else
                        If _addrRep.Contains(_oldCellVal) Then _addrRep.Remove(_oldCellVal)
                    End If

                    'Render again row and button panel info
                    row.Selected = False
                    ' Toggling Selected raises SelectionChanged, which rebuilds the button grid
                    ' for the new address. The rebuild leaves the grid empty when the address is
                    ' repeated.
                    row.Selected = True
                    refreshButtonGrid = row.Selected

                Case 7 'ZALROVIO MIC DESC
                    ' The description is cut to 32 characters before validation. Example: a
                    ' 40-character text keeps its first 32. The validated text is written back to
                    ' the cell.
                    If DirectCast(cellVal, String).Length > 32 Then
                        cellVal = DirectCast(cellVal, String).Substring(0, 32)
                    End If

                    cellVal = mdlMain.fsValidateStringForNEO(cellVal)
                    row.Cells(e.ColumnIndex).Value = cellVal

                Case 3 'IS INSTALLED
                    If _isNeoPlus Then
                        ' When _isNeoPlus is set, marking a slot installed while its type is not
                        ' one of the four models, such as "none", sets the type to PA plus.
                        If row.Cells(e.ColumnIndex).Value AndAlso row.Cells(5).Value <> mdlOEM.STR_SCREEN_SYS_MIC_PA AndAlso row.Cells(5).Value <> mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS AndAlso row.Cells(5).Value <> mdlOEM.STR_SCREEN_SYS_MIC_E AndAlso row.Cells(5).Value <> mdlOEM.STR_SCREEN_SYS_VAP1FES Then
                            row.Cells(5).Value = mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS
                        End If
                    End If

                ' These columns need no extra handling. Their changes still lead to the recheck
                ' and recount below.
                Case 8 'ZALROVIO SUPERVISION

                Case 9 'ZALROVIO PA VOL

                Case 10 'ZALROVIO VA VOL

                Case 11 'IMAGE Micrófono

                Case 12 'IMAGE Notificación recepción zona no silencio

                Case 13 'BTN ASSIGNATION

                Case 14 'BTN FLAGS

                Case 15 'ZALROVIO PRIO

            End Select
            If Not valid Then
                row.Cells(e.ColumnIndex).Value = _oldCellVal
            Else
                If refreshButtonGrid Then
                    _dgZalrovioDevButtons.frmListDatagrid.lblTopBarTitle.Text = String.Format(My.Resources.StringResources.ACSIbotonesTitulo, _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(5).Value, _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(1).Value)
                End If
                ' Any accepted change recolours the rows and recounts installed, PA and VA devices
                ' from the grid.
                pCheckZalrovioDevsErrors()
                pUpdateCount()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns the address of the first installed device whose type is 0, or 0 when there is none.
    ''' Apply treats 0 as valid. A Nothing table throws inside the Try, so the result stays 0.
    ''' </summary>
    Private Function pCheckValidModels(ByVal zalrovioDevs As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO()) As Integer
        pCheckValidModels = 0
        Try
            For i = 0 To zalrovioDevs.Length - 1
                If zalrovioDevs(i).installed Then
                    If zalrovioDevs(i).type = 0 Then
                        pCheckValidModels = zalrovioDevs(i).addr
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the table from the grid, one entry per row, and sorts it by address. When
    ''' _isNeoPlus is not set, only installed devices have rows, so entries that are not installed
    ''' do not come back.
    ''' </summary>
    Private Sub pGetZalrovioDevsFromConfigTable(ByRef zalrovioDevs() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO)
        Dim num = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.RowCount
        ReDim zalrovioDevs(num - 1)
        For index = 0 To num - 1

            zalrovioDevs(index).addr = CByte(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(1, index).Value)
            ' The button arrays are the same array objects as the cell Tags, not copies.
            zalrovioDevs(index).btnAssignation = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(13, index).Tag, Byte())
            zalrovioDevs(index).btnInGroupMode = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(4, index).Tag, Boolean())
            zalrovioDevs(index).customPrio = CByte(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(15, index).Value)
            zalrovioDevs(index).description = CStr(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(7, index).Value)
            zalrovioDevs(index).supervision = CBool(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(8, index).Value)
            zalrovioDevs(index).installed = CBool(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(3, index).Value)
            If zalrovioDevs(index).installed Then
                ' The type comes from the displayed text. It is read only for installed rows, and
                ' any row that is not installed becomes NON_DEFINED.
                Select Case _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(5, index).Value
                    Case mdlOEM.STR_SCREEN_SYS_MIC_E
                        zalrovioDevs(index).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_E
                    Case mdlOEM.STR_SCREEN_SYS_MIC_PA
                        zalrovioDevs(index).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA
                    Case mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS
                        zalrovioDevs(index).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA_PLUS
                    Case mdlOEM.STR_SCREEN_SYS_VAP1FES
                        zalrovioDevs(index).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEO_VIRTUAL_C2
                    Case mdlOEM.STR_SCREEN_SYS_NEXO
                        zalrovioDevs(index).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEX0
                    ' Text that matches no model, such as "none", maps to NON_DEFINED.
                    Case Else
                        zalrovioDevs(index).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NON_DEFINED
                End Select
            Else
                zalrovioDevs(index).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NON_DEFINED
            End If
            ' Volumes are converted to signed bytes, so a value outside -128 to 127 throws.
            zalrovioDevs(index).volPA = CSByte(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(9, index).Value)
            zalrovioDevs(index).volVA = CSByte(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(10, index).Value)
        Next
        pSortZalrovioDevs(zalrovioDevs)
    End Sub
    ''' <summary>
    ''' Sorting gives both the baseline and the read-back table the same order, so fbCheckChanges
    ''' can compare them by index.
    ''' </summary>
    Private Sub pSortZalrovioDevs(ByRef zalrovioDevs() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO)
        If zalrovioDevs IsNot Nothing Then
            Dim zalrovioDevsList As List(Of MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO) = zalrovioDevs.ToList
            zalrovioDevsList.Sort(AddressOf fiCompareZalrovioDevs)
            zalrovioDevs = zalrovioDevsList.ToArray
            zalrovioDevsList.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Orders by address, then priority, type, description, PA volume, VA volume and supervision.
    ''' Example: two devices at address 4 with priorities 1 and 2 sort by priority.
    ''' </summary>
    Private Function fiCompareZalrovioDevs(ByVal a As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO, ByVal b As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO) As Integer
        Dim result As Integer = 0
        result = a.addr.CompareTo(b.addr)
        If result = 0 Then result = a.customPrio.CompareTo(b.customPrio)
        If result = 0 Then result = a.type.CompareTo(b.type)
        If result = 0 Then result = a.description.CompareTo(b.description)
        If result = 0 Then result = a.volPA.CompareTo(b.volPA)
        If result = 0 Then result = a.volVA.CompareTo(b.volVA)
        If result = 0 Then result = a.supervision.CompareTo(b.supervision)
        Return result
    End Function
    ''' <summary>
    ''' Clears the grid, counts PA and VA types, adds one row per shown device with its button
    ''' arrays on hidden Tags, and rebuilds _addrRep. It ends by refreshing the title and the
    ''' counts.
    ''' </summary>
    Private Sub pUpdateZalrovioDevsConfigList(ByVal zalrovioDevs() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO)
        _dgZalrovioDevsConfig.pClearList()
        _cntPAdevs = 0
        _cntVAdevs = 0
        If zalrovioDevs IsNot Nothing Then


            'mic list content
            Dim typeText As String = mdlOEM.STR_SYS_UNKNOWN
            Dim rowIndex As Integer = -1
            Dim repAddr As Boolean
            _addrRep.Clear()

            For i = 0 To zalrovioDevs.Length - 1
                ' When _isNeoPlus is not set, only installed devices are shown. When it is set,
                ' all 32 slots are shown.
                If zalrovioDevs(i).installed OrElse _isNeoPlus Then

                    Select Case zalrovioDevs(i).type
                        ' Type 0 shows as "none" and counts as neither PA nor VA.
                        Case 0
                            typeText = My.Resources.StringResources.Ninguno
                        Case MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA
                            typeText = mdlOEM.STR_SCREEN_SYS_MIC_PA
                            _cntPAdevs += 1
                        Case MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA_PLUS
                            typeText = mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS
                            _cntPAdevs += 1
                        Case MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_E
                            typeText = mdlOEM.STR_SCREEN_SYS_MIC_E
                            _cntVAdevs += 1
                        Case MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEO_VIRTUAL_C2
                            typeText = mdlOEM.STR_SCREEN_SYS_VAP1FES
                            _cntVAdevs += 1
                        ' NEX0 counts as PA.
                        Case MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEX0
                            typeText = mdlOEM.STR_SCREEN_SYS_NEXO
                            _cntPAdevs += 1
                        Case Else
                            typeText = mdlOEM.STR_SYS_UNKNOWN
                    End Select
                    ' The returned row index is used below to attach the Tags and to check the new
                    ' row's address.
                    rowIndex = _dgZalrovioDevsConfig.pAddZalrovioMicListEntry(String.Empty, i,
                                                                      String.Empty, String.Empty,
                                                                      String.Empty, zalrovioDevs(i).description,
                                                                      zalrovioDevs(i).addr, String.Empty,
                                                                      zalrovioDevs(i).customPrio, String.Empty,
                                                                      String.Empty, String.Empty,
                                                                      String.Empty, typeText,
                                                                      zalrovioDevs(i).volPA, zalrovioDevs(i).volVA,
                                                                      False, zalrovioDevs(i).supervision, False,
                                                                      False, zalrovioDevs(i).installed, i + 1)
                    ' The button arrays ride on the Tag of hidden cells and are read back by
                    ' pGetZalrovioDevsFromConfigTable.
                    _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(rowIndex).Cells(4).Tag = zalrovioDevs(i).btnInGroupMode
                    _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(rowIndex).Cells(13).Tag = zalrovioDevs(i).btnAssignation
                    repAddr = False
                    ' The new row is compared with the rows already added. Example: when the
                    ' second row at address 5 is added, it finds the first, so 5 is listed, and
                    ' the colouring by address then reaches both rows.
                    For row = 0 To _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows.Count - 1
                        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(row).Index <> rowIndex AndAlso _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(row).Cells(1).Value = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows(rowIndex).Cells(1).Value Then
                            repAddr = True
                            Exit For
                        End If
                    Next
                    If repAddr Then
                        If Not _addrRep.Contains(zalrovioDevs(i).addr) Then _addrRep.Add(zalrovioDevs(i).addr)
                    Else
                        ' When no other row has this address yet, any earlier listing of it is
                        ' dropped.
                        If _addrRep.Contains(zalrovioDevs(i).addr) Then _addrRep.Remove(zalrovioDevs(i).addr)
                    End If
                End If
            Next
        End If
        pUpdateZalrovioDevsInfo()
    End Sub
    ''' <summary>
    ''' Sets the device grid title for the current view and writes the total, PA and VA counts. The
    ''' total counts installed rows in the grid. PA and VA come from the last computed counts.
    ''' </summary>
    Private Sub pUpdateZalrovioDevsInfo()
        Dim maxZalrovioDevs As Integer
        ' The limit is 8 devices in ZALROVIO II compatible mode or when running as V1, and 32
        ' otherwise. Example: 10 installed in compatible mode read 10 / 8.
        If _zalrovioMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO2_COMPATIBLE_MODE Or _zalrovioRunningModeIsV1 Then
            maxZalrovioDevs = 8
        Else
            maxZalrovioDevs = 32
        End If

        ' When _isNeoPlus is set, the title follows the checked view button. In the domain view it
        ' is left unchanged.
        If Not _isNeoPlus Then
            'busMode = ZALROVIO III o ZALROVIO II
            _dgZalrovioDevsConfig.frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ACSIdevicesConfiguracion
            If _zalrovioModeText <> String.Empty Then _dgZalrovioDevsConfig.frmListDatagrid.lblTopBarTitle.Text &= " - " & _zalrovioModeText
        ElseIf _isNeoPlus AndAlso _btnACSIlocalBus.Checked Then
            _dgZalrovioDevsConfig.frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ZALROVIOBusLocal
            If _zalrovioModeText <> String.Empty Then _dgZalrovioDevsConfig.frmListDatagrid.lblTopBarTitle.Text &= " - " & _zalrovioModeText
        ElseIf _isNeoPlus AndAlso _btnZALROVIONetProfiles.Checked Then
            _dgZalrovioDevsConfig.frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ZALROVIONetPerfilesMic
        End If


        Dim totalDevs As Integer = 0
        For i = 0 To _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Rows.Count - 1
            ' The total counts only rows whose installed cell is checked.
            If CBool(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Item(3, i).Value) Then
                totalDevs += 1
            End If
        Next
        Dim strTotalDevs As String = totalDevs.ToString
        _lblTotalDevsCount.Text = My.Resources.StringResources.ACSItotalDevices & ": " & strTotalDevs & " / " & maxZalrovioDevs.ToString
        _lblTotalPAdevsCount.Text = My.Resources.StringResources.ACSItotalPAdevices & ": " & _cntPAdevs.ToString & " / " & strTotalDevs
        _lblTotalVAdevsCount.Text = My.Resources.StringResources.ACSItotalVAdevices & ": " & _cntVAdevs.ToString & " / " & strTotalDevs

        ' pWriteCount rewrites the three labels with the same values.
        pWriteCount(maxZalrovioDevs, totalDevs, _cntPAdevs, _cntVAdevs)
    End Sub
    ''' <summary>
    ''' Recounts from the grid after an edit. Only installed devices count: PA, PA Plus and NEX0 as
    ''' PA, and E and the virtual type as VA. On any failure the labels keep their previous text.
    ''' </summary>
    Private Sub pUpdateCount()
        ' Reading back also sorts, but the grid rows keep their order.
        Try
            Dim devs() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO = {}
            pGetZalrovioDevsFromConfigTable(devs)

            Dim maxZalrovioDevs As Integer
            Dim totalDevs As Integer = 0
            Dim paDevs As Integer = 0
            Dim vaDevs As Integer = 0
            For Each mic As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO In devs
                If mic.installed Then
                    totalDevs += 1

                    Select Case mic.type
                        Case MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA, MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA_PLUS, MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEX0
                            paDevs += 1
                        Case MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_E, MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEO_VIRTUAL_C2
                            vaDevs += 1
                    End Select
                End If
            Next
            ' Stored so that a later pUpdateZalrovioDevsInfo shows the same counts.
            _cntPAdevs = paDevs
            _cntVAdevs = vaDevs

            If _zalrovioMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO2_COMPATIBLE_MODE Or _zalrovioRunningModeIsV1 Then
                maxZalrovioDevs = 8
            Else
                maxZalrovioDevs = 32
            End If

            pWriteCount(maxZalrovioDevs, totalDevs, paDevs, vaDevs)


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Writes "label: value / limit". Example: 10 installed in compatible mode with 3 PA gives "…:
    ''' 10 / 8" and "…: 3 / 10".
    ''' </summary>
    Private Sub pWriteCount(ByVal maxMics As Integer, ByVal totalMic As Integer, ByVal paMic As Integer, ByVal vaMic As Integer)
        _lblTotalDevsCount.Text = String.Format("{0}: {1} / {2}", My.Resources.StringResources.ACSItotalDevices, totalMic, maxMics)
        _lblTotalPAdevsCount.Text = String.Format("{0}: {1} / {2}", My.Resources.StringResources.ACSItotalPAdevices, paMic, totalMic)
        _lblTotalVAdevsCount.Text = String.Format("{0}: {1} / {2}", My.Resources.StringResources.ACSItotalVAdevices, vaMic, totalMic)
    End Sub
    '******************************************************************************************************************************************************
    '***                                         BUTTONS AND BUTTON PANEL GRID                                                                          ***
    '******************************************************************************************************************************************************
    Private Sub pUpdateZalrovioDevButtonsConfig()
        ' Fills the button grid with 64 rows for the single selected device whose address is not
        ' repeated. Otherwise it clears the grid. It then enables the four bulk buttons only when
        ' editing is allowed.
        Dim editEnabled As Boolean = False
        _dgZalrovioDevButtons.frmListDatagrid.SuspendLayout()
        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            Dim rowIdx As Integer = -1
            ' The selected row's address decides whether the button grid can be shown at all.
            Dim index As Byte = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(1).Value
            If Not _addrRep.Contains(index) Then
                Dim btnAss() As Byte = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(13).Tag, Byte())
                Dim btnGrpm() As Boolean = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(4).Tag, Boolean())

                Dim micType As String = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(5).Value
                If _isNeoPlus Then
                    _dgZalrovioDevButtons.frmListDatagrid.lblTopBarTitle.Text = String.Format(My.Resources.StringResources.ZALROVIONetBotonesPerfilTitulo, _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(1).Value)
                Else
                    _dgZalrovioDevButtons.frmListDatagrid.lblTopBarTitle.Text = String.Format(My.Resources.StringResources.ACSIbotonesTitulo, micType, _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(1).Value)
                End If
                Dim buttonIndex As Integer = 0
                Dim buttonAssignment As Byte = 0
                ' The assignment array may be shorter than 64, and missing entries default to
                ' their own button number. Example: {5, 0, 7} gives button 1 → 5, button 2 → 0,
                ' button 3 → 7, and buttons 4 to 64 → their own numbers.
                For row = 1 To 64
                    buttonIndex = row - 1
                    If buttonIndex < btnAss.Length Then
                        buttonAssignment = btnAss(buttonIndex)
                    Else
                        buttonAssignment = row
                    End If
                    ' Column 11, zone, gets the inverse of the group flag, and column 12 gets the
                    ' flag itself, so exactly one of the two is checked. The flag array needs 64
                    ' entries.
                    rowIdx = _dgZalrovioDevButtons.pAddZalrovioMicListEntry(String.Empty, row, String.Empty, buttonAssignment, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, False, False, Not btnGrpm(buttonIndex), btnGrpm(buttonIndex), False, String.Empty)
                    ' An assignment of 0 leaves the button unused, and its row is greyed.
                    If buttonAssignment = 0 Then
                        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(rowIdx).DefaultCellStyle.ForeColor = Drawing.Color.FromArgb(255, 128, 128, 128)
                    Else
                        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(rowIdx).DefaultCellStyle.ForeColor = Drawing.Color.Black
                    End If
                Next

                editEnabled = True

                Dim allowEditMic As Boolean = False

                ' When _isNeoPlus is set, every device can be edited. Otherwise VA types need
                ' VAS_Conf, PA types and NEX0 need PAS_Conf, and any other type cannot be edited.
                ' Edit rights apply on top of all of these.
                If _isNeoPlus Then
                    allowEditMic = True
                ElseIf micType = mdlOEM.STR_SCREEN_SYS_MIC_E Or micType = mdlOEM.STR_SCREEN_SYS_VAP1FES Then
                    allowEditMic = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
                ElseIf micType = mdlOEM.STR_SCREEN_SYS_MIC_PA Or micType = mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS Or micType = mdlOEM.STR_SCREEN_SYS_NEXO Then
                    allowEditMic = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf)
                End If
                allowEditMic = allowEditMic And _editAllowed

                For Each row As DataGridViewRow In _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows
                    ' Row-level ReadOnly blocks the editable flag and assignment columns for
                    ' devices the user may not change.
                    row.ReadOnly = Not allowEditMic
                Next
                editEnabled = allowEditMic

            Else
                _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows.Clear()
            End If
        Else
            _dgZalrovioDevButtons.frmListDatagrid.lblTopBarTitle.Text = String.Empty
            _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows.Clear()
        End If
        _btnSetAllToZoneMode.Enabled = editEnabled
        _btnSetAllToGroupMode.Enabled = editEnabled
        _btnSetButtonsDefaultConfig.Enabled = editEnabled
        _btnClearAllButtonAssignments.Enabled = editEnabled

        _dgZalrovioDevButtons.frmListDatagrid.Refresh()
        _dgZalrovioDevButtons.frmListDatagrid.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Copies column 12, the group flag, of every button row back into the selected device's flag
    ''' array, using column 0 as the 1-based button number. It returns False when exactly one row is
    ''' not selected, or when reading fails.
    ''' </summary>
    Private Function fbReadButtonsMode() As Boolean
        fbReadButtonsMode = True
        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            Try
                Dim btnGrpm() As Boolean = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(4).Tag, Boolean())
                Dim buttonIndex As Byte = 0
                For row = 0 To btnGrpm.Length - 1
                    buttonIndex = _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(row).Cells(0).Value
                    ' The array on the Tag is changed in place and then assigned back to the Tag.
                    btnGrpm(buttonIndex - 1) = _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(row).Cells(12).Value
                Next
                _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(4).Tag = btnGrpm
            Catch ex As Exception
                fbReadButtonsMode = False
            End Try
        Else
            fbReadButtonsMode = False
        End If
        Return fbReadButtonsMode
    End Function
    ''' <summary>
    ''' Rebuilds the selected device's assignments from column 13 and trims the trailing entries
    ''' that equal their own button number. Example: every button at its own number except button 3
    ''' → 9 gives {1, 2, 9}. When every button is at its own number the array becomes empty.
    ''' </summary>
    Private Function fbReadButtonsAssignations() As Boolean
        Dim fbReadButtonsMode As Boolean = True
        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            Try
                Dim btnAssignations() As Byte = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(13).Tag, Byte())

                Dim buttonIndex As Byte = 0
                Dim latestButtonAssignationIndex As Integer = -1
                ReDim btnAssignations(63)
                For row = 0 To btnAssignations.Length - 1
                    buttonIndex = _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(row).Cells(0).Value
                    btnAssignations(buttonIndex - 1) = _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(row).Cells(13).Value
                Next
                For i = 0 To btnAssignations.Length - 1
                    If btnAssignations(i) <> i + 1 Then latestButtonAssignationIndex = i
                Next
                ' A last index of -1 leaves an empty array. Each button missing from the array
                ' later shows its own number.
                ReDim Preserve btnAssignations(latestButtonAssignationIndex)


                _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(13).Tag = btnAssignations
            Catch ex As Exception
                fbReadButtonsMode = False
            End Try
        Else
            fbReadButtonsMode = False
        End If
        Return fbReadButtonsMode
    End Function
    ''' <summary>
    ''' Commits a pending button edit when the selection moves, so its end-edit handler runs first.
    ''' </summary>
    Private Sub pZalrovioMicButtonsSelectionChanged()
        _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.EndEdit()
    End Sub
    ''' <summary>
    ''' Captures the value so that a rejected change can be restored.
    ''' </summary>
    Private Sub pZalrovioMicButtonsConfigBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        _oldCellVal = _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub
    ''' <summary>
    ''' Turns a committed edit of a checkbox or an assignment into an update of the selected
    ''' device's Tag arrays. A change that cannot be applied restores the cell.
    ''' </summary>
    Private Sub pZalrovioMicButtonsConfigEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        Dim row As DataGridViewRow = _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim cellVal As String = CStr(row.Cells(e.ColumnIndex).Value)
        Dim valid As Boolean = True

        If _oldCellVal <> cellVal Then
            Select Case e.ColumnIndex
                Case 11 'IMAGE Micrófono
                    ' Zone and group behave as a pair. The other box takes the edited box's old
                    ' value. Example: unchecking zone, which was True, sets group to True, and
                    ' that value goes into the flag array.
                    If CBool(_oldCellVal) Then
                        row.Cells(12).Value = True
                    Else
                        row.Cells(12).Value = False
                    End If
                    If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                        Try
                            Dim btnGrpm() As Boolean = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(4).Tag, Boolean())
                            Dim buttonIndex As Byte = 0
                            buttonIndex = row.Cells(0).Value
                            ' The button number is 1-based, so button 1 is flag 0.
                            btnGrpm(buttonIndex - 1) = row.Cells(12).Value
                            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(4).Tag = btnGrpm
                        Catch ex As Exception
                            valid = False
                        End Try
                    Else
                        ' Without exactly one selected device there is nowhere to store the flag,
                        ' so the edit is reverted.
                        valid = False
                    End If

                Case 12 'IMAGE Notificación recepción zona no silencio
                    If CBool(_oldCellVal) Then
                        row.Cells(11).Value = True
                    Else
                        row.Cells(11).Value = False
                    End If
                    If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                        Try
                            Dim btnGrpm() As Boolean = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(4).Tag, Boolean())
                            Dim buttonIndex As Byte = 0
                            buttonIndex = row.Cells(0).Value
                            btnGrpm(buttonIndex - 1) = row.Cells(12).Value
                            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(4).Tag = btnGrpm
                        Catch ex As Exception
                            valid = False
                        End Try
                    Else
                        valid = False
                    End If

                Case 13 'BTN ASSIGNATION
                    Dim buttonAssing As Byte
                    ' Byte.TryParse accepts 0 to 255. Text such as "256", "-1" or an empty string
                    ' is rejected and reverted.
                    If Byte.TryParse(cellVal, buttonAssing) Then
                        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                            Try
                                Dim btnAssignations() As Byte = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(13).Tag, Byte())
                                Dim latestButtonAssignationIndex As Integer = -1
                                Dim buttonIndex As Byte = 0
                                buttonIndex = row.Cells(0).Value
                                Dim assignationsLength As Integer = btnAssignations.Length
                                ' Editing a button beyond the array's end grows the array, filling
                                ' the new slots with their own numbers. Example: with length 2,
                                ' setting button 5 to 7 gives {a, b, 3, 4, 7}.
                                If buttonIndex > assignationsLength Then
                                    ReDim Preserve btnAssignations(buttonIndex - 1)
                                    For i = assignationsLength To buttonIndex - 1
                                        btnAssignations(i) = i + 1
                                    Next
                                End If
                                btnAssignations(buttonIndex - 1) = buttonAssing
                                For i = 0 To btnAssignations.Length - 1
                                    If btnAssignations(i) <> i + 1 Then latestButtonAssignationIndex = i
                                Next
                                ' Trailing entries that equal their own number are trimmed, so
                                ' setting button 5 back to 5 shortens that array to {a, b}, or
                                ' less if b is 2.
                                ReDim Preserve btnAssignations(latestButtonAssignationIndex)
                                _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(13).Tag = btnAssignations
                                ' The row is greyed when the button is set to 0 and shown in black
                                ' otherwise.
                                If buttonAssing = 0 Then
                                    _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Drawing.Color.FromArgb(255, 128, 128, 128)
                                Else
                                    _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Drawing.Color.Black
                                End If
                            Catch ex As Exception
                                valid = False
                            End Try
                        Else
                            valid = False
                        End If
                    Else
                        valid = False
                    End If


            End Select
            If Not valid Then
                row.Cells(e.ColumnIndex).Value = _oldCellVal
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same single-click checkbox editing as in the device grid.
    ''' </summary>
    Private Sub pZalrovioMicButtonsCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If e.RowIndex >= 0 AndAlso _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
            _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.BeginEdit(False)
        End If
    End Sub
    ''' <summary>
    ''' Setting Value in code raises no CellEndEdit, so the flags are written back to the Tag by
    ''' calling fbReadButtonsMode explicitly.
    ''' </summary>
    Private Sub pButtonSetAllToZoneMode()
        For Each row As DataGridViewRow In _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows
            row.Cells(11).Value = True
            row.Cells(12).Value = False
        Next
        fbReadButtonsMode()
    End Sub
    ''' <summary>
    ''' Checks group and clears zone on every row, then stores the flags.
    ''' </summary>
    Private Sub pButtonSetAllToGroupMode()
        For Each row As DataGridViewRow In _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows
            row.Cells(11).Value = False
            row.Cells(12).Value = True
        Next
        fbReadButtonsMode()
    End Sub
    ''' <summary>
    ''' Restores every button to its own number in zone mode. Read back, the assignments trim to an
    ''' empty array.
    ''' </summary>
    Private Sub pButtonSetButtonsDefaultConfig()
        For Each row As DataGridViewRow In _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows
            row.Cells(13).Value = row.Cells(0).Value
            row.Cells(11).Value = True
            row.Cells(12).Value = False
        Next
        fbReadButtonsMode()
        fbReadButtonsAssignations()

    End Sub
    ''' <summary>
    ''' Unassigns every button. Read back, the array holds 64 zeros, because no entry equals its own
    ''' number.
    ''' </summary>
    Private Sub pButtonClearAllButtonAssignments()
        For Each row As DataGridViewRow In _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.Rows
            row.Cells(13).Value = 0
        Next
        fbReadButtonsAssignations()

    End Sub

    '******************************************************************************************************************************************************
    '***                                                   ZALROVIO NET DOMAIN                                                                              ***
    '******************************************************************************************************************************************************
    Private Sub pUpdateZalrovioNetDomainConfig(ByVal zalrovioNetDomain As MELDAREL.Device.NEO240EN.stACSINET_CONFIG)
        ' The keys 1, 2 and 3 are what pGetZALROVIONetDomainConfig matches on when it reads the
        ' values back.
        _dgZALROVIONetDomain.pAddZALROVIONetDomainConfigEntry(1, My.Resources.StringResources.ZALROVIONetDominioUID, zalrovioNetDomain.domainUID, My.Resources.StringResources.ZALROVIONetDominioUIDcoment)
        _dgZALROVIONetDomain.pAddZALROVIONetDomainConfigEntry(2, My.Resources.StringResources.ZALROVIONetDominioNombre, zalrovioNetDomain.domainName, String.Empty)
        _dgZALROVIONetDomain.pAddZALROVIONetDomainConfigEntry(3, My.Resources.StringResources.ZALROVIONetDominioConcurrencia, zalrovioNetDomain.concurrency, String.Empty)

        ' Add sender list if any (128 max)
        Dim senderVisible As Boolean = False
        Dim UIDpresent As Boolean = False
        Dim senderName As String = String.Empty
        Dim senderUID As String = String.Empty
        ' One row per sender up to senderCount. An index beyond either list is skipped. Example: a
        ' count of 3 with lists of length 2 gives 2 rows.
        For i = 0 To zalrovioNetDomain.senderCount - 1
            If i < zalrovioNetDomain.senderCfgFlagsList.Length AndAlso i < zalrovioNetDomain.senderUIDList.Length Then
                senderName = My.Resources.StringResources.ZALROVIONetEmisor & " " & (i + 1).ToString
                ' Bit 0 of a sender's flags is the visible checkbox.
                senderVisible = (zalrovioNetDomain.senderCfgFlagsList(i) And &H1) <> 0
                ' A UID of 0 means none. Any other UID is shown as eight uppercase hex digits, for
                ' example 255 → "000000FF".
                UIDpresent = zalrovioNetDomain.senderUIDList(i) <> 0
                If UIDpresent Then
                    senderUID = zalrovioNetDomain.senderUIDList(i).ToString("X8")
                Else
                    senderUID = String.Empty
                End If
                _dgZALROVIONetDomain.pAddZALROVIONetDomainDevicesEntry(senderName, senderVisible, UIDpresent, String.Empty, senderUID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, True)
            End If
        Next

        ' The control shows the stored count, which can exceed the rows added when the lists are
        ' shorter.
        _nudZALROVIONetSenderNumber.Text = zalrovioNetDomain.senderCount
    End Sub
    ''' <summary>
    ''' Reads the domain and sender grids back into zalrovioNetConfig. Both sender lists are padded to
    ''' 128 so every grid row has a slot, and the sender count becomes the row count.
    ''' </summary>
    Private Sub pGetZALROVIONetDomainConfig(ByRef zalrovioNetConfig As MELDAREL.Device.NEO240EN.stACSINET_CONFIG)
        ' Reads the domain grid into the three fields, pads both sender lists to at least 128
        ' entries, and rewrites one flag and one UID per sender row.
        Dim UID As UInt32 = 0

        'Get ZALROVIO NET domain config
        For Each row As DataGridViewRow In _dgZALROVIONetDomain.frmDomainConfigDatagrid.dgvShowInfo.Rows
            ' Rows are found by their key in column 0, so row order does not matter.
            Select Case row.Cells(0).Value
                Case 1
                    zalrovioNetConfig.domainUID = CUInt(row.Cells(2).Value)
                Case 2
                    zalrovioNetConfig.domainName = CStr(row.Cells(2).Value)
                Case 3
                    ' The value is converted to an unsigned integer and then to a byte, so text
                    ' such as "300" throws.
                    zalrovioNetConfig.concurrency = CByte(CUInt(row.Cells(2).Value))
            End Select
        Next

        ' A Nothing list becomes 128 zeros.
        If zalrovioNetConfig.senderUIDList Is Nothing Then
            ReDim zalrovioNetConfig.senderUIDList(-1)
            ReDim zalrovioNetConfig.senderUIDList(128 - 1)
        ElseIf zalrovioNetConfig.senderUIDList.Length < 128 Then
            ' Preserve keeps the existing entries and pads with zeros up to 128.
            ReDim Preserve zalrovioNetConfig.senderUIDList(128 - 1)
        End If
        If zalrovioNetConfig.senderCfgFlagsList Is Nothing Then
            ReDim zalrovioNetConfig.senderCfgFlagsList(-1)
            ReDim zalrovioNetConfig.senderCfgFlagsList(128 - 1)
        ElseIf zalrovioNetConfig.senderCfgFlagsList.Length < 128 Then
            ReDim Preserve zalrovioNetConfig.senderCfgFlagsList(128 - 1)
        End If

        'Get ZALROVIO NET emitters configuration
        With _dgZALROVIONetDomain.frmDomainDevicesDatagrid
            ' The sender count becomes the row count, which the control keeps between 0 and 128.
            zalrovioNetConfig.senderCount = .dgvShowInfo.RowCount
            For i = 0 To .dgvShowInfo.RowCount - 1
                ' Only bit 0 is written, so any other bits a sender's flags had are cleared.
                If CBool(.dgvShowInfo.Rows(i).Cells(1).Value) Then
                    zalrovioNetConfig.senderCfgFlagsList(i) = &H1
                Else
                    zalrovioNetConfig.senderCfgFlagsList(i) = &H0
                End If
                If CBool(.dgvShowInfo.Rows(i).Cells(2).Value) Then
                    Try
                        ' The UID text is parsed as hex, for example "000000FF" → 255. Text that
                        ' cannot be parsed is stored as 0.
                        UID = Convert.ToUInt32(CStr(.dgvShowInfo.Rows(i).Cells(4).Value), 16)
                    Catch ex As Exception
                        UID = 0
                    End Try
                    zalrovioNetConfig.senderUIDList(i) = UID
                Else
                    zalrovioNetConfig.senderUIDList(i) = 0
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Keeps the sender row count equal to the control. Example: going from 3 rows to 5 adds
    ''' senders 4 and 5, visible with no UID. Going to 1 removes the last two rows.
    ''' </summary>
    Private Sub pNumberSendersValueChanged()

        Dim newNumber As Integer
        If Integer.TryParse(DirectCast(_nudZALROVIONetSenderNumber.Control, NumericUpDown).Value, newNumber) AndAlso Not (newNumber < 0 And newNumber > 128) Then
            Dim actNumber As Integer = _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.RowCount
            Dim diff As Integer = newNumber - actNumber
            If diff > 0 Then
                Dim sdevs As String
                For i = 1 To diff
                    sdevs = String.Empty
                    _dgZALROVIONetDomain.pAddZALROVIONetDomainDevicesEntry(My.Resources.StringResources.ZALROVIONetEmisor & " " & (actNumber + i).ToString, True, False, String.Empty, sdevs, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, True)
                Next
            ElseIf diff < 0 Then
                diff = Math.Abs(diff)
                For i = 1 To diff
                    _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.Rows.RemoveAt(_dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.RowCount - 1)
                Next
            End If

        End If
    End Sub
    '******************************************************************************************************************************************************
    '***                                             BUTTONS AND BUTTON PANEL GRID                                                                      ***
    '******************************************************************************************************************************************************
    Private Sub pSetZALROVIONetProfiles()
        ' Profiles view: shows the priority and volume columns with the button grid, and hides the
        ' domain panel, the counts strip and PnP.
        _frmWindow.SuspendLayout()
        _dgZALROVIONetDomain.dbpPanel.Hide()
        _frmZalrovioMicsEditor.SplitContainer1.Show()
        ' The button panel is opened in this view.
        _frmZalrovioMicsEditor.SplitContainer1.Panel2Collapsed = False
        If _isNeoPlus Then
            _btnZALROVIONetDomain.Checked = False
            _btnZALROVIONetProfiles.Checked = True
            _btnACSIlocalBus.Checked = False

            _btnZALROVIONetDomain.Visible = False
            _btnZALROVIONetProfiles.Visible = True
            _btnACSIlocalBus.Visible = True
        End If
        _configStatus.Hide()

        ' Columns 1, 3, 5, 7 and 8 give way to 2, 15, 9 and 10.
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(1).Visible = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(3).Visible = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(5).Visible = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(7).Visible = False
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(8).Visible = False

        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(2).Visible = True  'ADDRESS
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(15).Visible = True 'ZALROVIO MIC PRIO
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(9).Visible = True  'ZALROVIO PA VOL IN PERFILE CHANGE
        _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(10).Visible = True  'ZALROVIO VA VOL IN PERFILE CHANGE


        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count > 0 Then
            ' The current cell moves to a column that is still visible. DataGridView refuses a
            ' hidden current cell.
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.CurrentCell = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(2)
        End If

        _chkEnablePnp.Visible = False

        pUpdateZalrovioDevsInfo()
        _frmWindow.Refresh()
        _frmWindow.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Local bus view: restores the address, installed, type, description and supervision columns,
    ''' the counts strip and PnP. When _isNeoPlus is set it also collapses the button panel.
    ''' </summary>
    Private Sub pSetACSIlocalBus()
        _frmWindow.SuspendLayout()
        _dgZALROVIONetDomain.dbpPanel.Hide()
        _frmZalrovioMicsEditor.SplitContainer1.Show()

        If _isNeoPlus Then
            _frmZalrovioMicsEditor.SplitContainer1.Panel2Collapsed = True
            _btnZALROVIONetDomain.Checked = False
            _btnZALROVIONetProfiles.Checked = False
            _btnACSIlocalBus.Checked = True
            _btnZALROVIONetDomain.Visible = False
            _btnZALROVIONetProfiles.Visible = True
            _btnACSIlocalBus.Visible = True
        End If
        _configStatus.Show()
        If _isNeoPlus Then
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(1).Visible = True  'ADDRESS
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(3).Visible = True 'IS INSTALLED
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(5).Visible = True  'ZALROVIO MIC TYPE
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(7).Visible = True  'ZALROVIO MIC DESC
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(8).Visible = True  'ZALROVIO MIC SUPERVISION


            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(2).Visible = False 'OWNER ADDRESS
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(15).Visible = False 'ZALROVIO MIC PRIO
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(9).Visible = False 'ZALROVIO PA VOL IN PERFILE CHANGE
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.Columns(10).Visible = False 'ZALROVIO VA VOL IN PERFILE CHANGE
        End If

        ' The current cell moves back to the address column, which is visible again.
        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count > 0 Then
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.CurrentCell = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(1)
        End If

        _chkEnablePnp.Visible = True

        pUpdateZalrovioDevsInfo()
        _frmWindow.Refresh()
        _frmWindow.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Domain view: all three view buttons are hidden, so this view stays until the window closes.
    ''' Apply sends the domain configuration because _btnZALROVIONetDomain is checked.
    ''' </summary>
    Private Sub pSetZALROVIONetDomain()
        ' Domain view: hides both device grids and shows the domain panel. When _isNeoPlus is set
        ' it marks the domain button as checked.
        _frmWindow.SuspendLayout()
        _frmZalrovioMicsEditor.SplitContainer1.Hide()
        _dgZALROVIONetDomain.frmDomainConfigDatagrid.Show()
        _dgZALROVIONetDomain.frmDomainDevicesDatagrid.Show()
        _dgZALROVIONetDomain.dbpPanel.Show()
        If _isNeoPlus Then

            _btnZALROVIONetDomain.Checked = True
            _btnZALROVIONetProfiles.Checked = False
            _btnACSIlocalBus.Checked = False

            _btnZALROVIONetDomain.Visible = False
            _btnZALROVIONetProfiles.Visible = False
            _btnACSIlocalBus.Visible = False
        End If
        _frmWindow.Refresh()
        _frmWindow.ResumeLayout()
    End Sub
    Private Sub pRaiseZalrovioConfigApply()
        ' Pending edits in all four grids are committed first, so their end-edit handlers update
        ' the Tags, _addrRep and the values before the read-back.
        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.EndEdit()
        End If
        If _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.EndEdit()
        End If
        If _dgZALROVIONetDomain.frmDomainConfigDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            _dgZALROVIONetDomain.frmDomainConfigDatagrid.dgvShowInfo.EndEdit()
        End If
        If _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.EndEdit()
        End If

        ' AndAlso matters because _btnZALROVIONetDomain is Nothing outside the extended model. The
        ' domain view sends only the domain configuration. The other views send only the devices
        ' and PnP.
        If _btnZALROVIONetDomain IsNot Nothing AndAlso _btnZALROVIONetDomain.Checked Then
            ' Only the domain is sent. The device table, the mode and PnP are passed as Nothing
            ' and False.
            pGetZALROVIONetDomainConfig(_newZALROVIONetDomain)
            clsNEOcGUI.raiseZalrovio2SetConfig(Nothing, Nothing, False, _newZALROVIONetDomain)
        Else
            ' The errors are rechecked. A visible error strip means there are repeated addresses,
            ' and then nothing is sent.
            pCheckZalrovioDevsErrors()
            If _configErrorStatus.Visible Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorACSIconfiguracionNoValida, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
            Else
                pGetZalrovioDevsFromConfigTable(_newMics)
                ' The model check runs on the freshly read table. Example: an installed device at
                ' address 6 with type 0 stops the send with a message naming 6.
                Dim invalidModelAddr As Integer = pCheckValidModels(_newMics)
                If invalidModelAddr = 0 Then
                    _newZalrovioPnP = _chkEnablePnp.Checked
                    ' Sends the device table, the current mode and PnP, with no domain.
                    clsNEOcGUI.raiseZalrovio2SetConfig(_newMics, _zalrovioMode, _newZalrovioPnP, Nothing)
                Else
                    clsNEOcGUI.foShowOkDialog(String.Format(My.Resources.StringResources.ErrorACSImodeloDireccion, invalidModelAddr), mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Commits pending edits, reads the current state, and asks before unsaved changes are lost.
    ''' Answering No cancels the close. Each EndEdit has its own Try, so one failure does not stop
    ''' the others.
    ''' </summary>
    Private Sub hWindowClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Dim configChanged As Boolean

        Try
            If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
                _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.EndEdit()
            End If
        Catch ex As Exception
        End Try
        Try
            If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
                _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.EndEdit()
            End If
        Catch ex As Exception
        End Try
        Try
            If _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
                _dgZalrovioDevButtons.frmListDatagrid.dgvShowInfo.EndEdit()
            End If
        Catch ex As Exception
        End Try

        Try
            If _dgZALROVIONetDomain.frmDomainConfigDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
                _dgZALROVIONetDomain.frmDomainConfigDatagrid.dgvShowInfo.EndEdit()
            End If
        Catch ex As Exception
        End Try
        Try
            If _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
                _dgZALROVIONetDomain.frmDomainDevicesDatagrid.dgvShowInfo.EndEdit()
            End If
        Catch ex As Exception
        End Try

        ' The state is read from the grid, so the edits of this session are compared.
        pGetZalrovioDevsFromConfigTable(_newMics)
        _newZalrovioPnP = _chkEnablePnp.Checked
        ' The baseline is sorted again, so it lines up index by index with the sorted read-back.
        pSortZalrovioDevs(_oldMics)

        ' Outside the extended model the domain is not read back. _newZALROVIONetDomain then still
        ' equals the loaded one and shows no change.
        If _isNeoPlus Then pGetZALROVIONetDomainConfig(_newZALROVIONetDomain)
        ' The comparison covers PnP, the device table and the domain.
        configChanged = fbCheckChanges(_newMics, _newZalrovioPnP, _newZALROVIONetDomain)
        ' The question is skipped once _closing is set, for example for a close that Dispose
        ' starts after FormClosed.
        If Not _closing Then
            If configChanged AndAlso clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoZalrovioPerderCambios, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Question) = DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' Set after a close that was allowed, so any repeated closing pass does not ask again.
        _closing = True
    End Sub

    ''' <summary>
    ''' Checks, in order, PnP, table length, the first differing device, and then the domain fields
    ''' and sender entries, returning True at the first difference. A device difference is returned
    ''' only after the domain checks.
    ''' </summary>
    Private Function fbCheckChanges(ByVal zalrovioDevs() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO, ByVal zalrovioPnp As Boolean, ByVal zalrovioNetDomain As MELDAREL.Device.NEO240EN.stACSINET_CONFIG) As Boolean
        fbCheckChanges = False
        Dim microChanged As Boolean = False
        If _oldZalrovioPnP <> zalrovioPnp Then
            fbCheckChanges = True
            Exit Function
        End If
        If _oldMics.Length <> zalrovioDevs.Length Then
            fbCheckChanges = True
            Exit Function
        Else
            For i = 0 To _oldMics.Length - 1
                If Not _oldMics(i).Compare(_newMics(i)) Then
                    microChanged = True
                    Exit For
                End If
            Next

            'Check ZALROVIO NET config changes
            If _oldZALROVIONetDomain.domainUID <> zalrovioNetDomain.domainUID Then
                fbCheckChanges = True
                Exit Function
            ElseIf _oldZALROVIONetDomain.domainName <> zalrovioNetDomain.domainName Then
                fbCheckChanges = True
                Exit Function
            ElseIf _oldZALROVIONetDomain.concurrency <> zalrovioNetDomain.concurrency Then
                fbCheckChanges = True
                Exit Function
            ElseIf _oldZALROVIONetDomain.senderCount <> zalrovioNetDomain.senderCount Then
                fbCheckChanges = True
                Exit Function
            Else
                ' The sender lists are compared only up to the sender count.
                For i = 0 To zalrovioNetDomain.senderCount - 1
                    If _oldZALROVIONetDomain.senderCfgFlagsList(i) <> zalrovioNetDomain.senderCfgFlagsList(i) Then
                        fbCheckChanges = True
                        Exit Function
                    ElseIf _oldZALROVIONetDomain.senderUIDList(i) <> zalrovioNetDomain.senderUIDList(i) Then
                        fbCheckChanges = True
                        Exit Function
                    End If
                Next
            End If
        End If

        Return microChanged
    End Function
    ''' <summary>
    ''' Returns the lowest of the addresses 1 to 32 that no row uses, or 0 when all 32 are taken.
    ''' Example: used {1, 2, 4} gives 3.
    ''' </summary>
    Private Function fbGetFirstFreeZalrovioDir() As Byte
        Dim freeDir As Byte = Nothing
        Dim usedDirs As New List(Of Byte)
        For i = 0 To _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.RowCount - 1
            usedDirs.Add(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(1, i).Value)
        Next
        For i = 1 To 32
            If Not usedDirs.Contains(i) Then
                freeDir = i
                Exit For
            End If
        Next
        Return freeDir
    End Function
    ''' <summary>
    ''' Returns every free address from 1 to 32. Example: used {1, 2, 4} gives 3 and 5 to 32, which
    ''' is 29 addresses.
    ''' </summary>
    Private Function fbGetFreeZalrovioDirs() As Byte()
        Dim freeDir As New List(Of Byte)
        Dim usedDirs As New List(Of Byte)
        For i = 0 To _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.RowCount - 1
            usedDirs.Add(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo(1, i).Value)
        Next
        For i = 1 To 32
            If Not usedDirs.Contains(i) Then
                freeDir.Add(i)
            End If
        Next
        Return freeDir.ToArray
    End Function
    '***********************************************************************************************************************
    '***                                           WINDOW EVENTS                                                         ***
    '***********************************************************************************************************************
    Private Sub pEditorShown()
        ' Runs the selection logic once the window is up, so the button grid is filled for the
        ' preselected device.
        pZalrovioConfigSelectionChanged()
    End Sub
    '***********************************************************************************************************************
    '***                                           ADD NEW MIC BUTTON EVENTS                                             ***
    '***********************************************************************************************************************
    Private Sub pCbxAddMicClick(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs)
        ' The lowest free address becomes the new device's address. 0 means the bus is full and
        ' shows a message.
        Dim nextZalrovioDir As Byte = fbGetFirstFreeZalrovioDir()

        Dim typeMatched As Boolean = True
        Dim typeIsVirtual As Boolean = False
        If nextZalrovioDir > 0 Then
            If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            End If
            ' The grid is read back first, so edits not yet stored in _newMics survive the
            ' rebuild.
            pGetZalrovioDevsFromConfigTable(_newMics)
            Dim newMic As New MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO With {.supervision = True, .btnAssignation = {}, .btnInGroupMode = {}, .volPA = 0, .volVA = 0, .customPrio = 0, .description = String.Empty, .installed = True}
            ' The texts are tested in this order, so an item whose text contains more than one
            ' model string gets the first matching type.
            If e.ClickedItem.Text.IndexOf(mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS) >= 0 Then
                newMic.type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA_PLUS
            ElseIf e.ClickedItem.Text.IndexOf(mdlOEM.STR_SCREEN_SYS_MIC_PA) >= 0 Then
                newMic.type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA
            ElseIf e.ClickedItem.Text.IndexOf(mdlOEM.STR_SCREEN_SYS_VAP1FES) >= 0 Then
                newMic.type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEO_VIRTUAL_C2
                typeIsVirtual = True
            ElseIf e.ClickedItem.Text.IndexOf(mdlOEM.STR_SCREEN_SYS_MIC_E) >= 0 Then
                newMic.type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_E
                typeIsVirtual = True
            Else
                typeMatched = False
            End If
            If typeMatched Then
                ' E and the virtual type need VAS_Conf. PA and PA plus need PAS_Conf.
                If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                    If typeIsVirtual Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                        Exit Sub
                    End If
                End If
                If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                    If Not typeIsVirtual Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                        Exit Sub
                    End If
                End If
                ' The new device gets 64 group flags, one for each button row.
                newMic.btnInGroupMode = New Boolean(63) {}
                newMic.addr = nextZalrovioDir
                ' The new device is appended at the end of the table, and the grid shows it last
                ' until the next rebuild.
                Dim lstDevs As List(Of MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO) = _newMics.ToList
                lstDevs.Add(newMic)
                _newMics = lstDevs.ToArray
                lstDevs.Clear()
                ' Selection handling is off during the rebuild and is turned back on inside
                ' pUpdateEditorData.
                _micListInit = False
                _dgZalrovioDevsConfig.frmListDatagrid.SuspendLayout()
                pUpdateEditorData(_newMics, newMic.addr)
                _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.ClearSelection()
                pSelectDeviceByZalrovioDir(newMic.addr)
                pCheckZalrovioDevsErrors()
                _dgZalrovioDevsConfig.frmListDatagrid.Refresh()
                _dgZalrovioDevsConfig.frmListDatagrid.ResumeLayout()
            End If
        Else
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.NMaxBusSACI, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
        End If
    End Sub
    ''' <summary>
    ''' Duplicates the selected device a chosen number of times, keeping its type and settings and
    ''' the permission rules of add.
    ''' </summary>
    Private Sub pButtonCloneMic()
        Dim freeZalrovioDirs() As Byte = fbGetFreeZalrovioDirs()


        Dim typeIsVirtual As Boolean = False
        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            If freeZalrovioDirs.Length > 0 Then
                If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Exit Sub
                End If
                Dim typeMatched As Boolean = True
                Dim micType As MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES
                Dim currentType As String = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(5).Value
                If currentType.IndexOf(mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS) >= 0 Then
                    micType = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA_PLUS
                ElseIf currentType.IndexOf(mdlOEM.STR_SCREEN_SYS_MIC_PA) >= 0 Then
                    micType = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA
                ElseIf currentType.IndexOf(mdlOEM.STR_SCREEN_SYS_VAP1FES) >= 0 Then
                    micType = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEO_VIRTUAL_C2
                    typeIsVirtual = True
                ElseIf currentType.IndexOf(mdlOEM.STR_SCREEN_SYS_MIC_E) >= 0 Then
                    micType = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_E
                    typeIsVirtual = True
                Else
                    typeMatched = False
                End If
                If typeMatched Then
                    If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                        If typeIsVirtual Then
                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                            Exit Sub
                        End If
                    End If
                    If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                        If Not typeIsVirtual Then
                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                            Exit Sub
                        End If
                    End If
                    pGetZalrovioDevsFromConfigTable(_newMics)
                    Dim numDevs As Byte
                    ' The user picks 1 to 32 copies. If the dialog is cancelled, numDevs stays 0,
                    ' so no copy is added but the list is still rebuilt.
                    If clsNEOcGUI.foShowNudValueDialog(My.Resources.StringResources.NumeroDeCopias, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Question, 1, 32) = DialogResult.OK AndAlso IsNumeric(clsNEOcGUI.frmDialog.nudValue.Value) Then
                        numDevs = CByte(clsNEOcGUI.frmDialog.nudValue.Value)
                        ' Example: with 30 devices and 5 copies requested, only 2 fit. Yes
                        ' continues with 2, and No aborts.
                        Dim freeDirs As Byte = CByte(32 - _newMics.Count)
                        If freeDirs < numDevs Then
                            If clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.ACSIsoloEspacioParaNdispositivos, freeDirs), mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Question) = DialogResult.No Then
                                Exit Sub
                            Else
                                numDevs = freeDirs
                            End If
                        End If
                    End If
                    Dim newMic As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO
                    Dim newMics As New List(Of MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO)
                    ' Each copy keeps the selected row's address, so after the rebuild that
                    ' address is repeated and flagged until the user changes it.
                    For i = 1 To numDevs
                        ' Each copy gets its own copy of the selected row's button arrays, so the
                        ' button edits of one device leave the others alone.
                        newMic = New MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO With {.supervision = CBool(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(8).Value), .btnAssignation = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(13).Tag, Byte()), .btnInGroupMode = DirectCast(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(4).Tag, Boolean()), .volPA = CSByte(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(9).Value), .volVA = CSByte(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(10).Value), .customPrio = CByte(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(15).Value), .description = CStr(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(7).Value), .addr = CByte(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(1).Value), .installed = CBool(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(3).Value), .type = CByte(micType)}
                        ' The copies are kept in a separate list and appended to the working table
                        ' in one step below.
                        newMics.Add(newMic.Clone)
                    Next
                    Dim lstDevs As List(Of MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO) = _newMics.ToList
                    lstDevs.AddRange(newMics)
                    _newMics = lstDevs.ToArray
                    lstDevs.Clear()
                    newMics.Clear()
                    _micListInit = False
                    _dgZalrovioDevsConfig.frmListDatagrid.SuspendLayout()
                    ' The selection returns to the duplicated address.
                    pUpdateEditorData(_newMics, newMic.addr)
                    pCheckZalrovioDevsErrors()
                    _dgZalrovioDevsConfig.frmListDatagrid.Refresh()
                    _dgZalrovioDevsConfig.frmListDatagrid.ResumeLayout()
                End If
            Else
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.NMaxBusSACI, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes the selected devices from the working table and rebuilds the list with nothing
    ''' selected.
    ''' </summary>
    Private Sub pButtonDeleteMic()
        pGetZalrovioDevsFromConfigTable(_newMics)
        If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count > 0 Then
            If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            End If
            Dim selRows As Integer = _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows.Count
            Dim selDirs As New List(Of Byte)
            Dim selDirsIsVirtual As Boolean = False
            ' A selection that contains any E or virtual device counts as virtual, so only
            ' VAS_Conf is checked for it.
            For i = 0 To selRows - 1
                selDirs.Add(_dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(i).Cells(1).Value)
                If Not selDirsIsVirtual Then
                    If _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(i).Cells(5).Value = mdlOEM.STR_SCREEN_SYS_MIC_E OrElse _dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo.SelectedRows(i).Cells(5).Value = mdlOEM.STR_SCREEN_SYS_VAP1FES Then selDirsIsVirtual = True
                End If
            Next
            If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                If selDirsIsVirtual Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Exit Sub
                End If
            End If
            If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                If Not selDirsIsVirtual Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Exit Sub
                End If
            End If
            If selDirs.Count > 0 Then
                Dim lstDevs As List(Of MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO) = _newMics.ToList
                For Each selDir As Byte In selDirs
                    ' For each selected address, the first entry with that address is removed. Two
                    ' selected rows that share an address remove two entries.
                    For i = 0 To lstDevs.Count - 1
                        If lstDevs(i).addr = selDir Then
                            lstDevs.Remove(lstDevs(i))
                            Exit For
                        End If
                    Next
                Next
                _newMics = lstDevs.ToArray
            End If
            _micListInit = False
            ' An address of Nothing is 0, so no row is selected after the rebuild.
            pUpdateEditorData(_newMics, Nothing)
            pZalrovioConfigSelectionChanged()
            pCheckZalrovioDevsErrors()
        End If
    End Sub
    ''' <summary>
    ''' Loads a device table and PnP from a binary file after confirmation, replacing the grid
    ''' contents.
    ''' </summary>
    Private Sub pButtonLoadFromfile()
        If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If

        Dim selDev() As Byte = {}

        Dim fileDialog As New OpenFileDialog
        Dim newZalrovioDevices() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO = {}
        Dim newZalrovioPnP As Boolean = True
        With fileDialog
            .Title = My.Resources.StringResources.ACSIdispositivos & " - " & My.Resources.StringResources.ACSIloadFromFile
            .DefaultExt = mdlProjectManagement.EXTENSION_FILE_BINARY
            .AddExtension = False
            .InitialDirectory = mdlZoneGroups._groupFilesDir
            .Filter = My.Resources.StringResources.ArchivosBinarios + "|*." + mdlProjectManagement.EXTENSION_FILE_BINARY + "|" + My.Resources.StringResources.TodosLosArchivos + "|*.*"
            .FilterIndex = 0
            .RestoreDirectory = True
        End With
        ' The file is read only after the user confirms that the current configuration will be
        ' lost.
        If fileDialog.ShowDialog = DialogResult.OK Then
            If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoACSIperderConfigActual, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning) = DialogResult.Yes Then
                Try
                    ' The decoder fills both outputs and reports success. A False result or an
                    ' exception shows the failure message.
                    If MELDAREL.Device.NEO240EN.fbDecodeZALROVIO2DevConfiguration(System.IO.File.ReadAllBytes(fileDialog.FileName), newZalrovioPnP, newZalrovioDevices) Then
                        _micListInit = False
                        _chkEnablePnp.Checked = newZalrovioPnP
                        ' The grid is filled straight from the decoded table. _newMics catches up
                        ' at the next read-back.
                        pUpdateEditorData(newZalrovioDevices, Nothing)
                        pZalrovioConfigSelectionChanged()
                        pCheckZalrovioDevsErrors()
                        pUpdateCount()
                        ' The folder is remembered for later file dialogs.
                        mdlZalrovioDevices._zalrovioFilesDir = System.IO.Path.GetDirectoryName(fileDialog.FileName)
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoACSIimportacionCorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Information)
                    Else
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoACSIimportacionIncorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                    End If
                Catch ex As Exception
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoACSIimportacionIncorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                End Try
            End If
        End If
        fileDialog.Dispose()
    End Sub
    ''' <summary>
    ''' Encodes the current grid and PnP into the chosen file.
    ''' </summary>
    Private Sub pButtonSaveTofile()

        Dim fileBinConfig() As Byte = {}
        Dim fileDialog As New SaveFileDialog
        With fileDialog
            .Title = My.Resources.StringResources.ACSIdispositivos & " - " & My.Resources.StringResources.ACSIsaveToFile
            .DefaultExt = mdlProjectManagement.EXTENSION_FILE_BINARY
            .AddExtension = True
            .InitialDirectory = mdlZalrovioDevices._zalrovioFilesDir
            .Filter = My.Resources.StringResources.ArchivosBinarios + " | *." + mdlProjectManagement.EXTENSION_FILE_BINARY
            .FilterIndex = 1
            .RestoreDirectory = True
            .OverwritePrompt = True
        End With
        If fileDialog.ShowDialog = DialogResult.OK Then
            Try
                ' The grid is read back first, so the file holds what is on screen.
                pGetZalrovioDevsFromConfigTable(_newMics)
                _newZalrovioPnP = _chkEnablePnp.Checked
                ' The file is written only after encoding succeeds. Both the encoder failing and
                ' an exception show the failure message.
                If Not MELDAREL.Device.NEO240EN.fbEncodeZALROVIO2DevConfiguration(_newZalrovioPnP, _newMics, fileBinConfig) Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoACSIexportacionIncorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Else
                    System.IO.File.WriteAllBytes(fileDialog.FileName, fileBinConfig)
                    mdlZoneGroups._groupFilesDir = System.IO.Path.GetDirectoryName(fileDialog.FileName)
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoACSIexportacionCorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Information)
                End If
            Catch ex As Exception
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoACSIexportacionIncorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
            End Try

        End If
        fileDialog.Dispose()
    End Sub
    ''' <summary>
    ''' Keeps _newZalrovioPnP in step with the box. Apply, save and close also read the box directly.
    ''' </summary>
    Private Sub pCheckEnablePnPChange(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Runs whenever the box changes, including when the constructor sets it to the loaded
        ' value.
        _newZalrovioPnP = _chkEnablePnp.Checked
    End Sub
End Class

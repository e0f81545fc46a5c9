' Builds a modal discovery window with two grids. The top grid lists the devices defined in the
' open project, rebuilt from General.Sistema by pUpdateProjectDevices. The bottom grid lists
' devices answering on the network, fed one reply at a time through pUpdateLiveDevices. Buttons
' read the selected rows and pass the work on through raise… calls such as
' raiseConnectLiveEquipment or raiseDiscoverThis; this class itself changes only grids, buttons
' and the _liveDevices collection. _liveDevices and the live grid rows are cleared together, and
' new keyed replies are added to both. A timer greys rows that stop answering, and each selection
' change ends in pCheckAssignButtons, which recomputes which actions are allowed.
Imports filteredComboBox
Imports <xmlns:ns="http://schemas.microsoft.com/sqlserver/reporting/2010/01/reportdefinition">

''' <summary>
''' Owns the discovery window, its two embedded grid forms, the toolbar items and the timeout timer.
''' The object is built once and shown as often as needed through pDeviceDiscoverShowWindow. Dispose
''' stops the timer, disposes the grid forms and closes the window.
''' </summary>
Public Class clsFormDiscover
    Implements IDisposable

    ' Discover form datagrid columns header
    ' ---------------------------------------------------------------------------------------------
    Public Const COL_TYPE As Integer = 0
    ''' <summary>
    ''' The column indices 0 to 11 are shared by both grids, and pUpdateProjectDevices fills rows
    ''' from arrays in this same order. The constants, the order of the Columns.Add calls and the
    ''' 12-element rowData arrays must therefore stay aligned. Inserting a column means changing all
    ''' three.
    ''' </summary>
    Public Const COL_KEY As Integer = 1
    ''' <summary>
    ''' The ZALROVIO address and priority columns are hidden, but the attach, add and import
    ''' handlers copy them back into the device info they raise. For the mic and ZALROVIO types, the
    ''' address also becomes the "@" suffix of the IP cell in both grids.
    ''' </summary>
    Public Const COL_ACSIDIR As Integer = 2
    Public Const COL_ACSIPRIO As Integer = 3
    Public Const COL_ID As Integer = 4
    Public Const COL_MODEL As Integer = 5
    Public Const COL_DESC As Integer = 6
    Public Const COL_IP As Integer = 7
    Public Const COL_MAC As Integer = 8
    Public Const COL_FW As Integer = 9
    Public Const COL_SN As Integer = 10
    ''' <summary>
    ''' The last-seen cell shows formatted text, while its Tag holds the Date of the last reply.
    ''' pSetTimeoutDevices compares that Tag with the clock on every tick.
    ''' </summary>
    Public Const COL_LASTSEEN As Integer = 11

    ''' <summary>
    ''' Set at the start of Dispose(True), so any later Dispose call does nothing.
    ''' </summary>
    Private _disposed As Boolean = False                    'track whether dispose has been called
    ''' <summary>
    ''' Keyed by the discovered device key, and only replies with a non-empty key are stored.
    ''' pUpdateProjectDevices reads mac, versionFW, serial, lastSeen and model from it to show live
    ''' data beside project rows. An entry's lastSeen is refreshed by removing it and adding it back
    ''' under the same key.
    ''' </summary>
    Private _liveDevices As Collection                      ' collection of LIVE discovered units
    Private _scDevices As SplitContainer                    ' main panel (split in two screens)
    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses further down receive this grid form's
    ''' selection-change and double-click events. This form sits in the bottom panel.
    ''' </summary>
    Private WithEvents _frmLiveDevices As clsFrmDatagridTemplate
    ''' <summary>
    ''' The project grid form also uses WithEvents for its selection-change handler, and it sits in
    ''' the top panel.
    ''' </summary>
    Private WithEvents _frmProjectDevices As clsFrmDatagridTemplate
    ''' <summary>
    ''' The host window. pDeviceDiscoverShowWindow shows it modally over clsNEOcGUI.frmMain, and
    ''' Dispose closes it.
    ''' </summary>
    Private _frmWindow As frmWindowTemplate

    ' datagrid functionality buttons
    Private btnAssign As ToolStripButton
    Private btnUnassign As ToolStripButton
    Private btnExportSystem As ToolStripButton

    ' Discover MELDAREL project devices - toolbar specific buttons and timers
    ' ---------------------------------------------------------------------------------------------
    Private lblSysDevs As ToolStripLabel
    Private btnAddNew As ToolStripButton
    Private cbxModelNew As ToolStripComboBox
    Private tbxIpNew As ToolStripTextBox
    Private btnRemove As ToolStripButton

    ' Discover MELDAREL detected live devices - toolbar specific buttons and timers
    ' ---------------------------------------------------------------------------------------------
    Private lblDiscDevs As ToolStripLabel
    Private btnAddDiscovered As ToolStripButton
    Private btnIdentify As ToolStripButton
    Private btnChangeIP As ToolStripButton
    Private tbxChangeIP As ToolStripTextBox
    Private btnImportSystem As ToolStripButton
    Private btnUnlink As ToolStripButton
    Private btnFactoryReset As ToolStripButton
    Private lblNetSearch As ToolStripLabel
    Private chkRemoteIP As ToolStripCheckBox
    Private tbxRemoteIP As ToolStripTextBox
    Private chkRemoteIP2 As ToolStripCheckBox
    Private tbxRemoteIP2 As ToolStripTextBox
    Private chkModelFilter As ToolStripCheckBox
    Private cbxModelFilter As ToolStripComboBox
    Private btnRefresh As ToolStripButton
    ''' <summary>
    ''' A Windows Forms timer, so Interval is in milliseconds and Tick runs on the thread that owns
    ''' the window. It is started once in the constructor and stopped only in Dispose, so rows keep
    ''' ageing even while the window is hidden.
    ''' </summary>
    Private tmrTimeoutDevices As Timer

    ''' <summary>
    ''' The class constructor method.
    ''' <remarks>The class constructor sets any textbox object and
    ''' also it initializes any text and aspect needed (colors, events, styles, etc).</remarks>
    ''' </summary>
    Public Sub New()

        ' initial class variables
        _frmLiveDevices = Nothing
        _frmProjectDevices = Nothing
        _frmWindow = Nothing

        ' create and setup discover window
        _frmWindow = New frmWindowTemplate

        ' hide minimize and maximize buttons for DEVICE DISCOVERY WINDOW
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()

        ' setup form style
        _frmWindow.MinimumSize = New Size(New Point(800, 600))

        ' setup window title
        _frmWindow.lblWindowTitle.Text = mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.BuscarEquipos

        ' setup split containers
        _scDevices = New SplitContainer
        ' The split container fills the window's content panel. Panel1 (top) receives the project
        ' grid and Panel2 (bottom) receives the live grid.
        _scDevices.Dock = DockStyle.Fill
        _scDevices.Orientation = Orientation.Horizontal
        _scDevices.SplitterWidth = 5
        _scDevices.BackColor = Color.FromArgb(224, 224, 224)
        _frmWindow.pnlContent.Controls.Add(_scDevices)

        ' set minimun detail panel size for datagrids
        _scDevices.SplitterDistance = CInt(_scDevices.Height / 2)
        ' The splitter starts at half the container's current height. The two minimum sizes keep
        ' each grid at least 100 pixels tall when the user drags the splitter.
        _scDevices.Panel1MinSize = 100
        _scDevices.Panel2MinSize = 100
        _scDevices.BorderStyle = BorderStyle.None

        ' add live devices datagrid
        _frmLiveDevices = New clsFrmDatagridTemplate
        ' A Form can only be added to another control's Controls collection when TopLevel is
        ' False; WinForms refuses to parent a top-level form. The same is done for the project
        ' form below.
        _frmLiveDevices.TopLevel = False
        _frmLiveDevices.Dock = DockStyle.Fill
        _frmLiveDevices.lblTopBarTitle.Text = My.Resources.StringResources.EquiposEncontrados & "  - "
        ' An embedded form stays invisible until Show is called, even after it is added to the
        ' panel.
        _frmLiveDevices.Show()
        ' The top bar is sized and shown here, but it is hidden again further down, where the
        ' toolbars replace it.
        _frmLiveDevices.pnlTopBar.Height = 25
        _frmLiveDevices.pnlTopBar.Show()
        _scDevices.Panel2.Controls.Add(_frmLiveDevices)

        ' add project devices datagrid
        _frmProjectDevices = New clsFrmDatagridTemplate
        _frmProjectDevices.TopLevel = False
        _frmProjectDevices.Dock = DockStyle.Fill
        _scDevices.Panel1.Controls.Add(_frmProjectDevices)
        _frmProjectDevices.lblTopBarTitle.Text = My.Resources.StringResources.EquiposDelSistema
        _frmProjectDevices.Show()

        ' setup handler code for form closing / window closing event
        AddHandler _frmWindow.FormClosed, Sub()
                                              ' Closing the window by any route, including the
                                              ' Close call in Dispose, forwards a discovery stop
                                              ' through raiseDeviceDiscoverStop to clsNEOcGUI.
                                              raiseDeviceDiscoverStop()
                                          End Sub

        ' config datagrids
        ' ---------------------------------------------------------------------------------------------

        With _frmLiveDevices.dgvShowInfo
            ' Both grids are read-only, select full rows and allow one selection at a time.
            ' Because of this, every handler can use SelectedRows(0) as the only selected row.
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True

            ' Type (hidden)
            .Columns.Add(COL_TYPE, String.Empty)
            ' Columns.Add takes a name and a header text, so each integer constant also becomes
            ' the column name. Because the columns are added in index order, each column's index
            ' equals its constant. The hidden columns carry data only the handlers read.
            .Columns(COL_TYPE).Visible = False

            ' Key (hidden)
            .Columns.Add(COL_KEY, String.Empty)
            .Columns(COL_KEY).Visible = False

            ' ZALROVIO Addr. direction (hidden)
            .Columns.Add(COL_ACSIDIR, String.Empty)
            .Columns(COL_ACSIDIR).Visible = False

            ' ZALROVIO Addr. prio (hidden)
            .Columns.Add(COL_ACSIPRIO, String.Empty)
            .Columns(COL_ACSIPRIO).Visible = False


            ' ID
            .Columns.Add(COL_ID, String.Empty)
            ' The ID column has no header text. In live rows it holds the two-digit project Id of
            ' a linked device; in project rows it holds the equipment Id. Both use the {0:00}
            ' format, so Id 7 shows as "07".
            .Columns(COL_ID).MinimumWidth = 40
            .Columns(COL_ID).FillWeight = 40

            ' Model
            .Columns.Add(COL_MODEL, My.Resources.StringResources.ModeloDeEquipo)
            .Columns(COL_MODEL).MinimumWidth = 80
            .Columns(COL_MODEL).FillWeight = 80

            ' Description
            .Columns.Add(COL_DESC, My.Resources.StringResources.Descripcion)
            .Columns(COL_DESC).MinimumWidth = 125
            .Columns(COL_DESC).FillWeight = 125

            ' IP
            .Columns.Add(COL_IP, My.Resources.StringResources.DireccionIP)
            .Columns(COL_IP).MinimumWidth = 125
            .Columns(COL_IP).FillWeight = 125

            ' MAC
            .Columns.Add(COL_MAC, My.Resources.StringResources.DireccionMAC)
            .Columns(COL_MAC).MinimumWidth = 120
            .Columns(COL_MAC).FillWeight = 120

            ' FW Version
            .Columns.Add(COL_FW, My.Resources.StringResources.VersionFirmware)
            .Columns(COL_FW).MinimumWidth = 100
            .Columns(COL_FW).FillWeight = 100

            ' Serial number
            .Columns.Add(COL_SN, My.Resources.StringResources.SN)
            .Columns(COL_SN).MinimumWidth = 90
            .Columns(COL_SN).FillWeight = 90

            ' last seen
            .Columns.Add(COL_LASTSEEN, My.Resources.StringResources.UltimaRespuesta)
            .Columns(COL_LASTSEEN).MinimumWidth = 100
            .Columns(COL_LASTSEEN).FillWeight = 150
            ' With Fill sizing, spare width is shared by FillWeight, and no column goes below its
            ' MinimumWidth. The visible weights sum to 830 (40+80+125+125+120+100+90+150), so the
            ' last-seen column takes about 150/830, roughly 18 percent.
            .Columns(COL_LASTSEEN).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        End With

        ' The project grid gets exactly the same columns as the live grid. pCheckAssignButtons and
        ' mnuAttachMouseClick can therefore compare cells with the same index across the two
        ' grids.
        With _frmProjectDevices.dgvShowInfo
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True

            ' Type (hidden)
            .Columns.Add(COL_TYPE, String.Empty)
            .Columns(COL_TYPE).Visible = False

            ' Key (hidden)
            .Columns.Add(COL_KEY, String.Empty)
            .Columns(COL_KEY).Visible = False

            ' ZALROVIO Addr. direction (hidden)
            .Columns.Add(COL_ACSIDIR, String.Empty)
            .Columns(COL_ACSIDIR).Visible = False

            ' ZALROVIO Addr. prio (hidden)
            .Columns.Add(COL_ACSIPRIO, String.Empty)
            .Columns(COL_ACSIPRIO).Visible = False

            ' ID
            .Columns.Add(COL_ID, String.Empty)
            .Columns(COL_ID).MinimumWidth = 40
            .Columns(COL_ID).FillWeight = 40

            ' Model
            .Columns.Add(COL_MODEL, My.Resources.StringResources.ModeloDeEquipo)
            .Columns(COL_MODEL).MinimumWidth = 80
            .Columns(COL_MODEL).FillWeight = 80

            ' Description
            .Columns.Add(COL_DESC, My.Resources.StringResources.Descripcion)
            .Columns(COL_DESC).MinimumWidth = 125
            .Columns(COL_DESC).FillWeight = 125

            ' IP
            .Columns.Add(COL_IP, My.Resources.StringResources.DireccionIP)
            .Columns(COL_IP).MinimumWidth = 125
            .Columns(COL_IP).FillWeight = 125

            ' MAC
            .Columns.Add(COL_MAC, My.Resources.StringResources.DireccionMAC)
            .Columns(COL_MAC).MinimumWidth = 120
            .Columns(COL_MAC).FillWeight = 120

            ' FW Version
            .Columns.Add(COL_FW, My.Resources.StringResources.VersionFirmware)
            .Columns(COL_FW).MinimumWidth = 100
            .Columns(COL_FW).FillWeight = 100

            ' Serial number
            .Columns.Add(COL_SN, My.Resources.StringResources.SN)
            .Columns(COL_SN).MinimumWidth = 90
            .Columns(COL_SN).FillWeight = 90

            ' last seen
            .Columns.Add(COL_LASTSEEN, My.Resources.StringResources.UltimaRespuesta)
            .Columns(COL_LASTSEEN).MinimumWidth = 100
            .Columns(COL_LASTSEEN).FillWeight = 150
            .Columns(COL_LASTSEEN).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        End With

        ' setup datagrid special functions buttons
        ' ---------------------------------------------------------------------------------------------
        btnAssign = New ToolStripButton
        ' The link and unlink buttons go on the window's main menu strip rather than on a grid
        ' toolbar. They start disabled; only pCheckAssignButtons enables them, after checking both
        ' grid selections and the DEV_Conf permission.
        With btnAssign
            .Image = My.Resources.connectIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Vincular
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .TextAlign = ContentAlignment.MiddleCenter
            AddHandler btnAssign.Click, AddressOf mnuAttachMouseClick
        End With

        btnUnassign = New ToolStripButton
        With btnUnassign
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.disconnectIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Desvincular
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler btnUnassign.Click, AddressOf mnuDetachMouseClick
        End With

        ' Both buttons are added after their click handlers are attached, so they are usable as
        ' soon as pCheckAssignButtons enables them.
        _frmWindow.mnuPrincipalWindow.Items.Add(btnAssign)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnUnassign)


        ' setup toolbars
        ' ---------------------------------------------------------------------------------------------

        ' setup project toolbar
        _frmProjectDevices.pnlTopBar.Hide()
        ' Each grid form swaps its title bar for its toolbar. The project toolbar holds the label,
        ' export, add-new controls and remove.
        _frmProjectDevices.tsToolBar.Show()

        ' project devices toolbar - label
        lblSysDevs = New ToolStripLabel
        With lblSysDevs
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
            .TextAlign = ContentAlignment.TopLeft
            .AutoSize = True
            ' The right padding reuses the COL_SN constant, which is 10, so the label is followed
            ' by 10 pixels of space. The two other toolbar labels use the same value.
            .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)
            .Text = My.Resources.StringResources.EquiposDelSistema & ": "
        End With

        ' project devices toolbar - add button
        btnAddNew = New ToolStripButton
        With btnAddNew
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.AñadirEquipo & ":"
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            ' Starts disabled. Two code paths enable it: hTbxIPNewTextChange when tbxIpNew holds a
            ' valid address, and frmProjectDevicesDatagrid_SelectionChanged when the user has
            ' DEV_Conf.
            .Enabled = False
            AddHandler btnAddNew.Click, AddressOf hBtnAddNewDevice
        End With

        ' project devices toolbar - model selector
        cbxModelNew = New ToolStripComboBox
        With cbxModelNew
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .FlatStyle = FlatStyle.Flat
            .AutoSize = False
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Width = 85
            ' The items are appended in the order CTRL_PLUS, EXT_PLUS, CTRL, EXT, so SelectedIndex
            ' 0 picks the first CTRL_PLUS model. hBtnAddNewDevice tests the lists in a different
            ' order, which matters only for a name present in more than one list.
            .Items.AddRange(COMBO_OPS_SYS_CTRL_PLUS_MODELS)
            .Items.AddRange(COMBO_OPS_SYS_EXT_PLUS_MODELS)
            .Items.AddRange(COMBO_OPS_SYS_CTRL_MODELS)
            .Items.AddRange(COMBO_OPS_SYS_EXT_MODELS)
            .SelectedIndex = 0
            .Margin = New Padding(3, 0, 3, 0)
            .ForeColor = Color.Black
            .AutoCompleteMode = AutoCompleteMode.Append
            .Enabled = False
            ' necesary to avoid the combo item border to be selected
            AddHandler .Paint, AddressOf CustomMenuStripRenderer.hToolStripComboBoxPaint
        End With

        ' project devices toolbar - IP address textbox
        tbxIpNew = New ToolStripTextBox
        With tbxIpNew
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            ' Reads "DiscoverNewIp" from the exe configuration's appSettings. The key must exist:
            ' Settings.Item returns Nothing for a missing key, and reading .Value then throws
            ' inside the constructor.
            .Text = Configuration.ConfigurationManager.OpenExeConfiguration(Configuration.ConfigurationUserLevel.None).AppSettings.Settings.Item("DiscoverNewIp").Value
            .AutoSize = False
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle
            ' This disabled colour is only a starting value; the hTbxIPTextChange call near the
            ' end of the constructor recolours the box by the validity of its text.
            .BackColor = COLOR_TBX_DISABLED
            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center
            .Enabled = False
            ' The handler is attached after Text is set, so loading the configured address does
            ' not run it. btnAddNew therefore keeps its disabled state until a later text change
            ' or the project selection handler.
            AddHandler tbxIpNew.TextChanged, AddressOf hTbxIPNewTextChange
        End With

        ' project devices toolbar - delete device button
        btnRemove = New ToolStripButton
        With btnRemove
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EliminarEquipo
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler btnRemove.Click, AddressOf mnuRemoveMouseClick
        End With

        ' project devices toolbar - export system button
        btnExportSystem = New ToolStripButton
        With btnExportSystem
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.loadIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.ExportarSistema
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .TextAlign = ContentAlignment.MiddleCenter
            ' Export takes no row selection. Its enabled state is decided entirely in
            ' frmProjectDevicesDatagrid_SelectionChanged from permissions and the system status.
            AddHandler btnExportSystem.Click, AddressOf hBtnExportSystemMouseClick
        End With

        ' assing toolbar buttons
        _frmProjectDevices.tsToolBar.Items.AddRange(New ToolStripItem() {lblSysDevs, btnExportSystem, New ToolStripSeparator, btnAddNew, cbxModelNew, tbxIpNew, New ToolStripSeparator, btnRemove})

        ' setup live discover devices toolbar
        _frmLiveDevices.pnlTopBar.Hide()
        ' The live form shows two toolbars. The first holds per-device actions on the selected
        ' row; the second, set up below, holds the search filters and refresh.
        _frmLiveDevices.tsToolBar.Show()

        ' live devices toolbar - label
        lblDiscDevs = New ToolStripLabel
        With lblDiscDevs
            .TextAlign = ContentAlignment.TopLeft
            .AutoSize = True
            .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)
            .Text = My.Resources.StringResources.EquiposEncontrados & ": "
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        End With

        ' live devices toolbar - add button
        btnAddDiscovered = New ToolStripButton
        With btnAddDiscovered
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.AñadirEquipo
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler btnAddDiscovered.Click, AddressOf mnuAddMouseClick
        End With

        btnIdentify = New ToolStripButton
        With btnIdentify
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.searchIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Identificar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler btnIdentify.Click, AddressOf mnuIdentifyMouseClick
        End With

        btnChangeIP = New ToolStripButton
        With btnChangeIP
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.PreferencesIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.CambiarIP & ":"
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler btnChangeIP.Click, AddressOf mnuChangeIPMouseClick
        End With

        ' live devices toolbar - new IP address for live devices
        tbxChangeIP = New ToolStripTextBox
        With tbxChangeIP
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            ' Uses the same "DiscoverRemoteIp" setting as tbxRemoteIP. Unlike the other boxes it
            ' is not disabled here, but the selection handler called at the end of the constructor
            ' disables it when no live row is selected.
            .Text = Configuration.ConfigurationManager.OpenExeConfiguration(Configuration.ConfigurationUserLevel.None).AppSettings.Settings.Item("DiscoverRemoteIp").Value
            .AutoSize = False
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = COLOR_TBX_DISABLED
            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center
            ' tbxChangeIPTextChange keeps btnChangeIP in step with the validity of this text. The
            ' live selection handler then sets btnChangeIP again by row type.
            AddHandler tbxChangeIP.TextChanged, AddressOf tbxChangeIPTextChange
        End With

        btnImportSystem = New ToolStripButton
        With btnImportSystem
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.readIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.ImportarSistema
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .TextAlign = ContentAlignment.MiddleCenter
            ' Enabled by the live selection handler only for neomaster and neomasterplus rows. The
            ' click handler re-checks the type before raising the import.
            AddHandler btnImportSystem.Click, AddressOf hBtnImportSystemMouseClick
        End With

        btnFactoryReset = New ToolStripButton
        With btnFactoryReset
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.factoryIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.ResetDeFrabrica
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .TextAlign = ContentAlignment.MiddleCenter
            ' Enabled by the live selection handler only for neomaster and neoextension rows, and
            ' only when the user has DEV_Conf.
            AddHandler btnFactoryReset.Click, AddressOf mnuFactoryResetMouseClick
        End With

        btnUnlink = New ToolStripButton
        With btnUnlink
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.disconnectIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.LiberarExtensiones
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .TextAlign = ContentAlignment.MiddleCenter
            ' Enabled by the live selection handler for neoextension and neoextensionplus rows. It
            ' is forced off when the user lacks DEV_Conf.
            AddHandler btnUnlink.Click, AddressOf mnuUnlinkExtension
        End With

        ' add toolbar buttons
        _frmLiveDevices.tsToolBar.Items.AddRange(New ToolStripItem() {lblDiscDevs, btnImportSystem, New ToolStripSeparator, btnAddDiscovered, New ToolStripSeparator, btnIdentify, New ToolStripSeparator, btnChangeIP, tbxChangeIP, New ToolStripSeparator, btnFactoryReset, New ToolStripSeparator, btnUnlink})

        ' setup live discover devices toolbar #2
        _frmLiveDevices.tsToolBar2.Show()

        lblNetSearch = New ToolStripLabel
        With lblNetSearch
            .AutoSize = True
            .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)
            .TextAlign = ContentAlignment.TopLeft
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
            .Text = My.Resources.StringResources.BuscarEquipos & ": "
        End With

        ' Both remote-IP checkboxes share hCheckTbxIPChange, which picks the discovery mode:
        ' everything, one address, or a range. It also clears the live list.
        chkRemoteIP = New ToolStripCheckBox
        With chkRemoteIP
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.FiltroPorIP & ":"
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .AutoSize = True
            .Checked = False
            AddHandler .CheckedChanged, AddressOf hCheckTbxIPChange
        End With

        ' remote IP textbox
        tbxRemoteIP = New ToolStripTextBox
        With tbxRemoteIP
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .Text = Configuration.ConfigurationManager.OpenExeConfiguration(Configuration.ConfigurationUserLevel.None).AppSettings.Settings.Item("DiscoverRemoteIp").Value
            .AutoSize = False
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = COLOR_TBX_DISABLED
            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center
            AddHandler tbxRemoteIP.TextChanged, AddressOf hTbxRemoteIPTextChange
        End With

        chkRemoteIP2 = New ToolStripCheckBox
        With chkRemoteIP2
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.a_Hacia
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .AutoSize = True
            .Checked = False
            .Margin = New Padding(5, 0, 0, 0)
            AddHandler .CheckedChanged, AddressOf hCheckTbxIPChange
        End With

        tbxRemoteIP2 = New ToolStripTextBox
        With tbxRemoteIP2
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            ' The range end comes from the "DiscoverRemoteIp2" setting and, like the other
            ' settings reads, requires the key to be present.
            .Text = Configuration.ConfigurationManager.OpenExeConfiguration(Configuration.ConfigurationUserLevel.None).AppSettings.Settings.Item("DiscoverRemoteIp2").Value
            .AutoSize = False
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = COLOR_TBX_DISABLED
            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center
            ' Both remote-IP boxes share hTbxRemoteIPTextChange, which can raise a new discovery
            ' on any keystroke that leaves a valid address.
            AddHandler tbxRemoteIP2.TextChanged, AddressOf hTbxRemoteIPTextChange
        End With

        chkModelFilter = New ToolStripCheckBox
        With chkModelFilter
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.FiltroPorModelo & ":"
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .AutoSize = True
            .Checked = False
            .Margin = New Padding(3, 0, 3, 0)
            ' Toggling the model filter empties the live list. Rows admitted under the old filter
            ' state would otherwise stay, because the filter is applied only when each reply
            ' arrives.
            AddHandler chkModelFilter.CheckedChanged, AddressOf hCheckModelFilter
        End With


        ' live device discover - new discover model filter
        cbxModelFilter = New ToolStripComboBox
        With cbxModelFilter
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .ForeColor = Color.Black
            .FlatStyle = FlatStyle.Flat
            .AutoSize = False
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Width = 85
            .Items.AddRange(COMBO_OPS_SYS_CTRL_PLUS_MODELS)
            .Items.AddRange(COMBO_OPS_SYS_EXT_PLUS_MODELS)
            .Items.AddRange(COMBO_OPS_SYS_CTRL_MODELS)
            .Items.AddRange(COMBO_OPS_SYS_EXT_MODELS)
            ' SelectedIndex is set before the TextChanged handler is attached, so choosing the
            ' default model does not clear anything during construction.
            .SelectedIndex = 0
            .Margin = New Padding(3, 0, 3, 0)
            .AutoCompleteMode = AutoCompleteMode.Append
            ' After construction, changing the filter text clears the live list, but only while
            ' the filter checkbox is checked; see hComboModelFilter.
            AddHandler cbxModelFilter.TextChanged, AddressOf hComboModelFilter
            ' this handler avoid the combo item border to be selected
            AddHandler .Paint, AddressOf CustomMenuStripRenderer.hToolStripComboBoxPaint
        End With

        btnRefresh = New ToolStripButton
        With btnRefresh
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.RefreshIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.ActualizarInfo
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            ' Refresh is the only live-toolbar button enabled from the start, because it needs no
            ' selected row.
            .Enabled = True
            AddHandler btnRefresh.Click, AddressOf mnuRefreshMouseClick
        End With

        ' live device discover - Add items to Filter toolbar
        _frmLiveDevices.tsToolBar2.Items.AddRange(New ToolStripItem() {lblNetSearch, chkModelFilter, cbxModelFilter, New ToolStripSeparator, chkRemoteIP, tbxRemoteIP, chkRemoteIP2, tbxRemoteIP2, New ToolStripSeparator, btnRefresh})

        ' set default combo texts
        Call hTbxIPTextChange(tbxIpNew, New EventArgs)
        Call hTbxIPTextChange(tbxRemoteIP, New EventArgs)
        Call hTbxIPTextChange(tbxRemoteIP2, New EventArgs)

        ' create device collections to hold discovered units
        _liveDevices = New Collection

        ' create and setup discover timeout timer
        tmrTimeoutDevices = New Timer
        ' The handler is attached right after Start. From then on, each tick greys rows whose last
        ' reply is older than DISCOVER_DEVICE_TIMEOUT_SECS.
        tmrTimeoutDevices.Interval = DISCOVER_TMR_DEVICE_TIMEOUT
        tmrTimeoutDevices.Start()
        AddHandler tmrTimeoutDevices.Tick, AddressOf pSetTimeoutDevices

        ' simulate double rowselect
        Call frmLiveDevicesDatagrid_SelectionChanged(Nothing, Nothing)
        Call frmProjectDevicesDatagrid_SelectionChanged(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Standard dispose pattern: all the work is in Dispose(True), and finalization is suppressed
    ''' because the managed objects are already released.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the disposing path does anything, and no finalizer is declared here, so Dispose(False)
    ''' has no effect. _liveDevices is cleared without a Nothing check, so this assumes the
    ''' constructor completed.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not Me._disposed Then
            If disposing Then

                ' The flag is set before any release, so a re-entrant or repeated Dispose returns
                ' at once.
                Me._disposed = True

                If _frmLiveDevices IsNot Nothing Then
                    _frmLiveDevices.Dispose()
                End If

                If _frmProjectDevices IsNot Nothing Then
                    _frmProjectDevices.Dispose()
                End If

                If lblDiscDevs IsNot Nothing Then
                    lblDiscDevs.Dispose()
                End If

                If btnAddDiscovered IsNot Nothing Then
                    btnAddDiscovered.Dispose()
                End If

                If chkRemoteIP IsNot Nothing Then
                    chkRemoteIP.Dispose()
                End If

                If chkModelFilter IsNot Nothing Then
                    chkModelFilter.Dispose()
                End If

                If btnAssign IsNot Nothing Then
                    btnAssign.Dispose()
                End If

                If btnUnassign IsNot Nothing Then
                    btnUnassign.Dispose()
                End If

                If chkRemoteIP IsNot Nothing Then
                    chkRemoteIP.Dispose()
                End If

                If tbxRemoteIP IsNot Nothing Then
                    tbxRemoteIP.Dispose()
                End If

                ' The timer is stopped before disposal so that no further tick reaches
                ' pSetTimeoutDevices on grids being torn down.
                If tmrTimeoutDevices IsNot Nothing Then
                    tmrTimeoutDevices.Stop()
                    tmrTimeoutDevices.Dispose()
                End If

                _liveDevices.Clear()
                _liveDevices = Nothing

                If _scDevices IsNot Nothing Then
                    _scDevices.Dispose()
                End If

                If _frmWindow IsNot Nothing Then
                    ' Close runs before Dispose. If the window is open, its FormClosed handler
                    ' propagates the discovery stop before the form is released.
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports whether the discovery window is currently visible, which is True only while it is
    ''' shown.
    ''' </summary>
    Public Function fbVisible() As Boolean
        Return _frmWindow.Visible
    End Function

    ''' <summary>
    ''' Prepares and opens the window. It clears live data, rebuilds the project grid from
    ''' General.Sistema, recolours the address boxes and re-raises the discovery chosen by the
    ''' checkboxes. It then blocks in ShowDialog until the window closes.
    ''' </summary>
    Public Sub pDeviceDiscoverShowWindow()

        ' clearn up current discovered devices
        _liveDevices.Clear()
        ' The live grid is cleared through the form's dgvShowInfoRowsClear here, while
        ' pRefreshLiveDevices and the filter handlers call Rows.Clear directly.
        _frmLiveDevices.dgvShowInfoRowsClear()

        ' update project live devices
        Call pUpdateProjectDevices()

        ' set last / default search filter values
        hTbxIPTextChange(tbxRemoteIP, New EventArgs)
        hTbxIPTextChange(tbxRemoteIP2, New EventArgs)
        hTbxIPTextChange(tbxChangeIP, New EventArgs)

        ' Raises discover-all, a single address or a range according to the checkboxes, and clears
        ' the live list once more. Replies that arrive after this fill the grid.
        hCheckTbxIPChange()

        ' show discover form
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)

    End Sub

    ''' <summary>
    ''' Empties both the live grid and _liveDevices so they stay in step. Nothing happens if the
    ''' live form does not exist, and any exception is swallowed.
    ''' </summary>
    Public Sub pClearLiveDevices()

        Try

            If _frmLiveDevices IsNot Nothing Then

                ' clear live devices
                Call _frmLiveDevices.dgvShowInfoRowsClear()

                ' clear live devices collection
                _liveDevices.Clear()

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Empties only the project grid. The next pUpdateProjectDevices call without arguments
    ''' rebuilds it from General.Sistema.
    ''' </summary>
    Public Sub pClearProjectDevices()

        Try

            If _frmProjectDevices IsNot Nothing Then

                ' clear project devices
                Call _frmProjectDevices.dgvShowInfoRowsClear()

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Merges one discovery reply into the live grid and _liveDevices, then passes it to the
    ''' project grid. Invoke runs the body on the thread that owns the windows and blocks
    ''' the caller until it ends. Every exception inside is swallowed, so a failing reply leaves
    ''' the grids as far as the update got.
    ''' </summary>
    Public Sub pUpdateLiveDevices(ByVal discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)

        ' On frmMain: while this window opens, Mono runs Invoke on the calling thread for a control whose handle it is still making.
        clsNEOcGUI.frmMain.Invoke(New MethodInvoker(Sub()

                                                     ' Taken once per reply. It is used for the key Tag
                                                     ' on new keyed rows and for the 5-second comparison.
                                                     ' The last-seen texts and tags read Now separately,
                                                     ' so they can differ from it by the time the body
                                                     ' takes.
                                                     Dim currentTime As Date = Now

                                                     Try

                                                         Dim device As IEquipment = Nothing
                                                         Dim updateID As String = String.Empty
                                                         ' Rows and keys to drop are only collected inside
                                                         ' the row loop. They are removed after the loop so
                                                         ' that the Rows collection being enumerated does not
                                                         ' change mid-loop.
                                                         Dim toBeRemovedDevices As New Collection
                                                         Dim deviceKeysToRemove As New Collection 'these keys have to be removed, but the current value we have is the 'last known scan time'. So, if a device with that id wont respond, we'll store the key and the value

                                                         ' true if device already exists on the devices collection
                                                         Dim existingDevice As Boolean = False

                                                         ' true if the discovered model doesn't match the active model filter
                                                         Dim modelFilteredOut As Boolean = False

                                                         ' true if it is a linked device
                                                         Dim existingLinkedDevice As Boolean = False

                                                         ' true if it is an unlinked MELDAREL device
                                                         Dim existingMeldarelOnlyDevice As Boolean = False

                                                         'check if the discovered model corresponds to the one in the comboBox filter, if not, we wont add this device
                                                         If chkModelFilter.Checked Then
                                                             ' Both tests must agree: the model code and the plus
                                                             ' flag. For example, a reply with the filter's model
                                                             ' code but a different plus flag is still filtered
                                                             ' out and never reaches the live grid.
                                                             If foGetNEOModelCodeFromNEOModelString(discoveredDevice.model) <> foGetNEOModelCodeFromNEOModelString(cbxModelFilter.Text) Then
                                                                 modelFilteredOut = True
                                                             End If
                                                             If fbGetModelIsNeoPlus(discoveredDevice.model) <> fbGetModelIsNeoPlus(cbxModelFilter.Text) Then
                                                                 modelFilteredOut = True
                                                             End If
                                                         End If

                                                         ' A filtered-out reply skips the row matching and
                                                         ' the live grid, but it is still passed to
                                                         ' pUpdateProjectDevices below. Project rows are
                                                         ' therefore refreshed whatever the filter shows.
                                                         If Not modelFilteredOut Then

                                                             If General.Sistema IsNot Nothing Then

                                                                 If discoveredDevice.key <> String.Empty Then

                                                                     ' A keyed reply is looked up in the project, and
                                                                     ' only a linked device yields a two-digit ID; for
                                                                     ' example, Id 7 gives "07". A keyless reply counts
                                                                     ' as MELDAREL-only. When General.Sistema is Nothing
                                                                     ' neither flag is set, and the row gets the unlinked
                                                                     ' live colour.
                                                                     device = General.Sistema.getEquipment(discoveredDevice.key)

                                                                     If device IsNot Nothing AndAlso (device.Linked) Then
                                                                         updateID = String.Format("{0:00}", device.Id)
                                                                         existingLinkedDevice = True
                                                                     End If

                                                                 Else

                                                                     existingMeldarelOnlyDevice = True

                                                                 End If

                                                             End If

                                                             ' in mic port each unit can show 255 different devices. The port for all the units is not the same, but the 
                                                             ' ip are the same for all of them, so the address makes the process unique
                                                             If discoveredDevice.type = "mpsmic" OrElse
                                                                discoveredDevice.type = "mpsmicplus" OrElse
                                                                discoveredDevice.type = "vapmic" OrElse
                                                                discoveredDevice.type = "vapdemic" OrElse
                                                                (discoveredDevice.type = "nexoacsi" AndAlso discoveredDevice.ACSIdir > 0) OrElse
                                                                (discoveredDevice.type = STR_SYS_UNKNOWN AndAlso discoveredDevice.ACSIdir > 0) Then
                                                                 ' For example, a reply from IP x with ACSIdir 3
                                                                 ' becomes "x@3". This is the same shape
                                                                 ' pUpdateProjectDevices builds for project mic and
                                                                 ' ZALROVIO rows, and the add, attach and import
                                                                 ' handlers split it off again.
                                                                 discoveredDevice.ip &= "@" & discoveredDevice.ACSIdir.ToString
                                                             End If


                                                             ' A reply is matched to a row first by a non-empty
                                                             ' key. Failing that, it is matched by MAC when both
                                                             ' MACs are non-empty, or by IP when both MACs are
                                                             ' empty. The first row in grid order that matches
                                                             ' wins.
                                                             For Each row As DataGridViewRow In _frmLiveDevices.dgvShowInfo.Rows

                                                                 ' check if device already exists in the devices collection
                                                                 If row.Cells(COL_KEY).Value = discoveredDevice.key And discoveredDevice.key <> String.Empty Then

                                                                     ' A key match is treated as the same unit, whatever
                                                                     ' its MAC or IP, and the row is updated in place.
                                                                     existingDevice = True


                                                                     ' update last seen cell
                                                                     With row.Cells(COL_LASTSEEN)

                                                                         ' The key Tag is refreshed together with the
                                                                         ' last-seen Tag. The MAC branch below reads the key
                                                                         ' Tag to decide whether the row had gone quiet.
                                                                         .Value = Now.ToString(DateFormat & " HH:mm:ss", currentCulture)

                                                                         ' tooltip data
                                                                         row.Cells(COL_LASTSEEN).Tag = Now

                                                                         ' control tag of the key to detect timeout
                                                                         row.Cells(COL_KEY).Tag = Now

                                                                     End With

                                                                     ' update ID cell
                                                                     row.Cells(COL_ID).Value = updateID

                                                                     ' update FW version cell
                                                                     row.Cells(COL_FW).Value = discoveredDevice.versionFW

                                                                     ' update Serial cell
                                                                     row.Cells(COL_SN).Value = discoveredDevice.serial

                                                                     ' update ip cell. only if not user defined (via tag info)
                                                                     If Not row.Cells(COL_IP).Tag Or discoveredDevice.ldadisc Then row.Cells(COL_IP).Value = discoveredDevice.ip

                                                                     ' update on LDAdisc if is true
                                                                     row.Cells(COL_IP).Tag = row.Cells(COL_IP).Tag Or discoveredDevice.ldadisc

                                                                     ' update model cell
                                                                     row.Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)

                                                                     ' The ZALROVIO version tag is overwritten while it is
                                                                     ' empty or 0. Once it holds a positive value, only
                                                                     ' another positive value replaces it, so a reply
                                                                     ' reporting 0 cannot erase a known version. The
                                                                     ' identify rules test this tag for 2.
                                                                     If row.Cells(COL_MODEL).Tag Is Nothing Then
                                                                         ' update tag with ZALROVIO address version readed
                                                                         row.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                     ElseIf row.Cells(COL_MODEL).Tag = 0 Then
                                                                         ' update tag with ZALROVIO address version readed
                                                                         row.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                     ElseIf row.Cells(COL_MODEL).Tag > 0 AndAlso discoveredDevice.ACSIversion > 0 Then
                                                                         ' update tag with ZALROVIO address version readed
                                                                         row.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                     End If

                                                                     ' update description cell
                                                                     row.Cells(COL_DESC).Value = discoveredDevice.description

                                                                     ' change device color row depending on link situation
                                                                     ' ------------------------------------------------------------------------------

                                                                     For Each cell As DataGridViewCell In row.Cells

                                                                         ' Keyed rows are recoloured on every reply, which
                                                                         ' clears any timeout grey. Because the reply has a
                                                                         ' key, only the linked and unlinked colours apply
                                                                         ' here, never the MELDAREL-only one.
                                                                         If existingLinkedDevice Then
                                                                             cell.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE
                                                                         Else
                                                                             cell.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE
                                                                         End If

                                                                     Next

                                                                     ' break row evauation (already found)
                                                                     Exit For

                                                                 ElseIf (row.Cells(COL_MAC).Value <> String.Empty And discoveredDevice.mac <> String.Empty And row.Cells(COL_MAC).Value = discoveredDevice.mac) Or
                                                                        (row.Cells(COL_MAC).Value = String.Empty And discoveredDevice.mac = String.Empty And row.Cells(COL_IP).Value = discoveredDevice.ip) Then

                                                                     ' Only a keyless reply updates a MAC- or IP-matched
                                                                     ' row. A keyed reply that matches a row by MAC or IP
                                                                     ' but not by key falls through to removal. For
                                                                     ' example, a row with key K1 and MAC M, answered by
                                                                     ' key K2 with MAC M, is queued for removal, and a
                                                                     ' new row for K2 is added after the loop.
                                                                     If discoveredDevice.key = String.Empty Then

                                                                         Dim timeoutDevice As Boolean = False

                                                                         ' declare that the device exists
                                                                         existingDevice = True

                                                                         ' update last seen cell
                                                                         With row.Cells(COL_LASTSEEN)
                                                                             ' This branch leaves the key Tag untouched, so a
                                                                             ' keyed row kept alive only by keyless replies ages
                                                                             ' against its last keyed reply.
                                                                             .Value = Now.ToString(DateFormat & " HH:mm:ss", currentCulture)
                                                                             ' tooltip data
                                                                             row.Cells(COL_LASTSEEN).Tag = Now
                                                                         End With

                                                                         ' update only if new one is different of blank (ID only exists on linked devices)
                                                                         If updateID <> String.Empty Then
                                                                             ' Unlike the key branch, an empty ID leaves the
                                                                             ' shown ID as it is, so a keyless reply cannot blank
                                                                             ' a linked row's ID.
                                                                             row.Cells(COL_ID).Value = updateID
                                                                         End If

                                                                         ' update FW version cell
                                                                         row.Cells(COL_FW).Value = discoveredDevice.versionFW

                                                                         ' update Serial cell
                                                                         row.Cells(COL_SN).Value = discoveredDevice.serial

                                                                         ' update ip cell
                                                                         If Not row.Cells(COL_IP).Tag Or discoveredDevice.ldadisc Then row.Cells(COL_IP).Value = discoveredDevice.ip

                                                                         ' update on LDAdisc if is true
                                                                         row.Cells(COL_IP).Tag = row.Cells(COL_IP).Tag Or discoveredDevice.ldadisc

                                                                         ' update model cell
                                                                         row.Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)

                                                                         If row.Cells(COL_MODEL).Tag Is Nothing Then
                                                                             ' update tag with ZALROVIO address version readed
                                                                             row.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                         ElseIf row.Cells(COL_MODEL).Tag = 0 Then
                                                                             ' update tag with ZALROVIO address version readed
                                                                             row.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                         ElseIf row.Cells(COL_MODEL).Tag > 0 AndAlso discoveredDevice.ACSIversion > 0 Then
                                                                             ' update tag with ZALROVIO address version readed
                                                                             row.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                         End If

                                                                         ' update description cell
                                                                         row.Cells(COL_DESC).Value = discoveredDevice.description

                                                                         ' check if the last seen is overdate (more than 5 seconds)
                                                                         ' ------------------------------------------------------------------------------
                                                                         If row.Cells(COL_LASTSEEN).Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_DEVICE_TIMEOUT Then
                                                                             timeoutDevice = True
                                                                         ElseIf DateDiff(DateInterval.Second, row.Cells(COL_KEY).Tag, currentTime) > 5 Then
                                                                             ' A keyless row never gets a key Tag, so DateDiff
                                                                             ' reads Nothing as the default Date. The count then
                                                                             ' runs to billions of seconds, far above 5, and such
                                                                             ' rows are recoloured on every reply.
                                                                             timeoutDevice = True
                                                                         End If

                                                                         ' restore device color row depending on link situation
                                                                         ' ------------------------------------------------------------------------------
                                                                         If timeoutDevice = True Then

                                                                             ' Colours are restored only when the row was timed
                                                                             ' out. Otherwise the row keeps whatever colour it
                                                                             ' already had.
                                                                             For Each cell As DataGridViewCell In row.Cells

                                                                                 If existingLinkedDevice Then
                                                                                     cell.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE
                                                                                 ElseIf existingMeldarelOnlyDevice And row.Cells(COL_KEY).Value = String.Empty Then
                                                                                     ' The MELDAREL-only colour needs both a keyless reply and
                                                                                     ' a row with an empty key. A row still holding a key
                                                                                     ' from an earlier reply gets the unlinked colour
                                                                                     ' instead.
                                                                                     cell.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_MELDAREL_ONLY
                                                                                 Else
                                                                                     cell.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE
                                                                                 End If

                                                                             Next

                                                                         End If

                                                                         ' break row evauation (already found)
                                                                         Exit For

                                                                     End If

                                                                     ' same unit with another key -> remove its row and its key
                                                                     toBeRemovedDevices.Add(row)
                                                                     ' Collection.Add throws when the key is already
                                                                     ' present. The outer Try swallows that and skips the
                                                                     ' rest of this reply, including the queued removals.
                                                                     ' Empty keys are skipped later at removal time.
                                                                     deviceKeysToRemove.Add(row.Cells(COL_KEY).Value, row.Cells(COL_KEY).Value)

                                                                 End If

                                                             Next

                                                         End If

                                                         ' update the projects devices with the discovered device
                                                         Call pUpdateProjectDevices(discoveredDevice)

                                                         ' pUpdateProjectDevices has already run at this
                                                         ' point, so project rows are updated even when the
                                                         ' code below throws and the Try swallows the
                                                         ' exception.
                                                         If Not modelFilteredOut Then

                                                             If Not existingDevice Then

                                                                 ' add to frmLiveDevices unit
                                                                 Dim newRow As New DataGridViewRow
                                                                 With newRow

                                                                     ' create row cells 
                                                                     .CreateCells(_frmLiveDevices.dgvShowInfo)

                                                                     ' apply GREY-ISH color to unit cells
                                                                     If existingLinkedDevice Then
                                                                         .DefaultCellStyle.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE
                                                                     ElseIf existingMeldarelOnlyDevice Then
                                                                         .DefaultCellStyle.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_MELDAREL_ONLY
                                                                     Else
                                                                         .DefaultCellStyle.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE
                                                                     End If

                                                                     ' set row values
                                                                     .Cells(COL_TYPE).Value = discoveredDevice.type
                                                                     ' Every new row gets the reply's key, empty or not.
                                                                     ' Only keyed rows get the key Tag used by the
                                                                     ' 5-second check; keyless rows keep Nothing there.
                                                                     .Cells(COL_KEY).Value = discoveredDevice.key
                                                                     If discoveredDevice.key <> String.Empty Then
                                                                         .Cells(COL_KEY).Tag = currentTime
                                                                     End If
                                                                     .Cells(COL_ACSIDIR).Value = discoveredDevice.ACSIdir
                                                                     .Cells(COL_ACSIPRIO).Value = discoveredDevice.ACSIprio
                                                                     .Cells(COL_ID).Value = updateID
                                                                     .Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)
                                                                     ' Starting ZALROVIO version, refined later by the tag
                                                                     ' rule in the update branches.
                                                                     .Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                     .Cells(COL_DESC).Value = discoveredDevice.description
                                                                     .Cells(COL_IP).Value = discoveredDevice.ip
                                                                     ' The IP Tag starts as the reply's ldadisc flag, and
                                                                     ' each update ORs later flags into it. For example,
                                                                     ' False then True sets it to True; after that, a
                                                                     ' reply with ldadisc False no longer overwrites the
                                                                     ' IP, while one with True still does.
                                                                     .Cells(COL_IP).Tag = discoveredDevice.ldadisc
                                                                     .Cells(COL_MAC).Value = discoveredDevice.mac
                                                                     .Cells(COL_FW).Value = discoveredDevice.versionFW
                                                                     .Cells(COL_SN).Value = discoveredDevice.serial
                                                                     ' The timer compares this Tag, not the text, with
                                                                     ' the clock, so the display format does not affect
                                                                     ' timeouts.
                                                                     .Cells(COL_LASTSEEN).Value = Now.ToString(DateFormat & " HH:mm:ss", currentCulture)
                                                                     ' last seen time to detect timeout
                                                                     .Cells(COL_LASTSEEN).Tag = Now

                                                                 End With

                                                                 ' add row
                                                                 Call _frmLiveDevices.dgvShowInfoRowsAdd(newRow)

                                                                 ' if unit LINKED is NOT yet in the devices collection
                                                                 If discoveredDevice.key <> String.Empty Then
                                                                     ' Keyless replies are shown but never enter
                                                                     ' _liveDevices. As a result, pUpdateProjectDevices
                                                                     ' can only show live MAC, firmware and serial for
                                                                     ' keyed units.
                                                                     _liveDevices.Add(discoveredDevice, discoveredDevice.key)
                                                                 End If

                                                             Else

                                                                 ' Update the discovered Device key with the current time.
                                                                 If discoveredDevice.key <> String.Empty Then

                                                                     ' update discovered device last seen
                                                                     Dim discoveredDeviceItem As clsDiscover.sDISCOVERED_DEVICE = _liveDevices.Item(discoveredDevice.key)
                                                                     ' Remove then Add under the same key stores the
                                                                     ' entry with the new lastSeen. Its MAC, firmware and
                                                                     ' serial stay as first recorded. If the key is
                                                                     ' missing from the collection, Item throws and the
                                                                     ' rest of this reply is skipped.
                                                                     _liveDevices.Remove(discoveredDeviceItem.key)
                                                                     discoveredDeviceItem.lastSeen = discoveredDevice.lastSeen
                                                                     _liveDevices.Add(discoveredDeviceItem, discoveredDeviceItem.key)

                                                                 End If

                                                             End If

                                                             ' The queued rows are removed only now that the row
                                                             ' loop has ended.
                                                             For Each removedRow As DataGridViewRow In toBeRemovedDevices
                                                                 _frmLiveDevices.dgvShowInfo.Rows.Remove(removedRow)
                                                             Next

                                                             For Each key As String In deviceKeysToRemove
                                                                 If key <> String.Empty Then
                                                                     ' Removing a key that _liveDevices does not hold
                                                                     ' throws, and the outer Try then skips the button
                                                                     ' refresh below.
                                                                     _liveDevices.Remove(key)
                                                                 End If
                                                             Next

                                                             ' Rows may have been added, removed or recoloured,
                                                             ' so the assignment buttons and the live-toolbar
                                                             ' buttons are recomputed for the current selection.
                                                             Call pCheckAssignButtons()
                                                             Call frmLiveDevicesDatagrid_SelectionChanged(Nothing, Nothing)

                                                         End If

                                                     Catch ex As Exception

                                                     End Try

                                                 End Sub))

    End Sub

    ''' <summary>
    ''' Works in two modes. Without dd, it rebuilds the whole project grid from General.Sistema.
    ''' With a discovery reply, it refreshes the one project row whose key equals the reply's key.
    ''' connected defaults to True; False clears that row's live data.
    ''' </summary>
    Public Sub pUpdateProjectDevices(Optional ByVal dd As Object = Nothing, Optional ByVal connected As Boolean = True)

        ' Rebuild mode drops rows whose key fbFreeKey reports, or all rows when General.Sistema is
        ' Nothing. It then writes one row per equipment, updating an existing row with the same
        ' key or appending a new one.
        If dd Is Nothing Then

            ' position variable
            Dim pos As Integer

            ' add to the collection all available projected devices
            Dim projectDevices As New Microsoft.VisualBasic.Collection

            ' search and remove from DB old projected devices
            Dim totRows As Integer = _frmProjectDevices.dgvShowInfo.RowCount

            ' rows delete flag (prior to -> will be removed)
            Dim deleteRow As String = String.Empty

            ' if rows
            If totRows > 0 Then
                ' The loop walks backwards so that RemoveAt does not shift rows still to be
                ' visited. Two rows with the same key would make projectDevices.Add throw, and
                ' this method has no handler, so the exception would reach the caller.
                For i As Integer = (totRows - 1) To 0 Step -1
                    ' The surviving keys decide below whether equipment updates an existing
                    ' row or is appended.
                    deleteRow = _frmProjectDevices.dgvShowInfo.Rows(i).Cells(COL_KEY).Value
                    ' if desn't exists any more -> then remove it from the datagrid
                    If General.Sistema Is Nothing OrElse General.Sistema.fbFreeKey(deleteRow) Then
                        ' previously not required -> to save checkings
                        _frmProjectDevices.dgvShowInfo.Rows.RemoveAt(i)
                        ' if active list exists it
                    Else
                        ' else add row to the active project devices collection
                        projectDevices.Add(deleteRow, deleteRow)
                    End If
                Next
            End If

            ' update project devices names
            Dim id As String = String.Empty
            ' These are reset for each equipment. Types that set no port or priority leave them
            ' empty in the row.
            Dim nsPort As String = String.Empty
            Dim prio As String = String.Empty
            Dim description As String = String.Empty
            Dim vccNEOsInfo As String = String.Empty

            ' update using the remaining devices on the collection
            If General.Sistema IsNot Nothing Then
                For Each eq As IEquipment In General.Sistema.Equipment

                    id = String.Empty
                    nsPort = String.Empty
                    prio = String.Empty
                    description = eq.Description
                    ' description keeps the plain text, which is stored as the description cell's
                    ' Tag when an existing row is updated. vccNEOsInfo is the displayed text and
                    ' gains a backup or main suffix for neomasterplus when master backup is
                    ' enabled.
                    vccNEOsInfo = description

                    ' update each row
                    If eq.Type = "neomaster" Then
                        ' Despite its name, id fills the IP column (rowData index 7). NEO masters
                        ' and extensions show the bare IP, which is the same shape live NEO
                        ' replies carry, so pCheckAssignButtons can find the pair equal.
                        id = CType(eq, NEO).IP
                    ElseIf eq.Type = "neomasterplus" Then
                        id = CType(eq, NEO).IP
                        If General.Sistema.MasterBackupEnabled Then
                            If CType(eq, NEO).IsBackup = True Then
                                vccNEOsInfo &= " " & My.Resources.StringResources.EquipoControladorBackup
                            Else
                                vccNEOsInfo &= " " & My.Resources.StringResources.Principal
                            End If
                        End If
                    ElseIf eq.Type = "neoextension" Then
                        id = CType(eq, NEOExtension).IP
                    ElseIf eq.Type = "neoextensionplus" Then
                        id = CType(eq, NEOExtension).IP
                    ElseIf eq.Type = "mpsmic" Then
                        ' For example, an MPS at IP x with Address 3 gives the IP cell "x@3", port
                        ' "3" and its priority. mnuRemoveMouseClick later reads the "3" back from
                        ' this cell.
                        id = CType(eq, MPS).IP & "@" & CType(eq, MPS).Address
                        nsPort = CType(eq, MPS).Address
                        prio = CType(eq, MPS).Priority
                    ElseIf eq.Type = "mpsmicplus" Then
                        id = CType(eq, MPSplus).IP & "@" & CType(eq, MPSplus).Address
                        nsPort = CType(eq, MPSplus).Address
                        prio = CType(eq, MPSplus).Priority
                    ElseIf eq.Type = "vapmic" Then
                        id = CType(eq, FPMic).IP & "@" & CType(eq, FPMic).Address
                        nsPort = CType(eq, FPMic).Address
                        prio = CType(eq, FPMic).Priority
                    ElseIf eq.Type = "vapdemic" Then
                        id = CType(eq, VAP1DE).IP & "@" & CType(eq, VAP1DE).Address
                        nsPort = CType(eq, VAP1DE).Address
                        prio = CType(eq, VAP1DE).Priority
                    ElseIf eq.Type = "nexoacsi" Then
                        id = CType(eq, NEXO_ZALROVIO).IP & "@" & CType(eq, NEXO_ZALROVIO).Address
                        nsPort = CType(eq, NEXO_ZALROVIO).Address
                        prio = CType(eq, NEXO_ZALROVIO).Priority
                    ElseIf eq.Type = "pazc" Then
                        ' pazc rows join IP and address with "#", not "@", and leave port and
                        ' priority empty.
                        id = CType(eq, VCC).IP & "#" & CType(eq, VCC).Address
                    End If

                    ' Twelve values in column order, with live MAC, firmware, serial and last seen
                    ' taken from _liveDevices. Those four stay blank unless a live entry exists
                    ' for the key and its model code matches the project model.
                    Dim rowData As String() = {}
                    ' Items come back from the Collection as Object, so .model, .mac and the other
                    ' members are resolved late-bound at run time.
                    If _liveDevices.Contains(eq.Key) Then
                        If foGetNEOModelCodeFromNEOModelString(_liveDevices(eq.Key).model) = foGetNEOModelCodeFromNEOModelString(eq.Model) Then
                            rowData = {eq.Type, eq.Key, nsPort, prio, String.Format("{0:00}", eq.Id), fsGetScreenModelNamesFromInnerModelNames(eq.Model), vccNEOsInfo, id, _liveDevices(eq.Key).mac, _liveDevices(eq.Key).versionFW, _liveDevices(eq.Key).serial, _liveDevices(eq.Key).lastSeen}
                        Else
                            rowData = {eq.Type, eq.Key, nsPort, prio, String.Format("{0:00}", eq.Id), fsGetScreenModelNamesFromInnerModelNames(eq.Model), vccNEOsInfo, id, "", "", "", ""}
                        End If
                    Else
                        rowData = {eq.Type, eq.Key, nsPort, prio, String.Format("{0:00}", eq.Id), fsGetScreenModelNamesFromInnerModelNames(eq.Model), vccNEOsInfo, id, "", "", "", ""}
                    End If

                    'update existing row data
                    If projectDevices.Contains(eq.Key) Then

                        ' find row
                        pos = 0

                        ' pos ends at the row holding eq.Key. projectDevices holds only keys of
                        ' rows kept by the loop above, so a matching row exists.
                        For pos = 0 To _frmProjectDevices.dgvShowInfo.RowCount - 1
                            If _frmProjectDevices.dgvShowInfo.Rows(pos).Cells(COL_KEY).Value = eq.Key Then Exit For
                        Next

                        ' update each row
                        For z As Integer = 0 To _frmProjectDevices.dgvShowInfo.ColumnCount - 1
                            ' rowData must have at least ColumnCount entries, or this index
                            ' throws.
                            _frmProjectDevices.dgvShowInfo.Rows(pos).Cells(z).Value = rowData(z)
                            ' desc
                            If z = 6 Then _frmProjectDevices.dgvShowInfo.Rows(pos).Cells(z).Tag = description
                        Next

                        ' add new row
                    Else

                        ' change device color row depending on connection & link status
                        If eq.Linked Then

                            ' Only new rows are coloured by eq.Linked; rows updated above keep
                            ' their current colour.
                            Call _frmProjectDevices.dgvShowInfoRowsAdd(rowData, cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE)

                        Else

                            Call _frmProjectDevices.dgvShowInfoRowsAdd(rowData, cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_PROJECT_DEVICE)

                        End If

                    End If

                Next
            End If

        Else

            ' Project devices array
            '  0-type, 1-key, 2-nsPort, 3-nsPrio, 4-id, 5-model
            Dim updateD As clsDiscover.sDISCOVERED_DEVICE

            ' search the unit on the datagridview list, and update / change it if required 
            ' ----------------------------------------------------------------------------------------------

            Dim sysDev As IEquipment = Nothing

            ' if LINKED
            If dd.key <> String.Empty Then

                ' dd is typed Object, so dd.key is resolved late-bound. A reply with an empty key
                ' changes nothing in the project grid.
                updateD = dd

                For Each row As DataGridViewRow In _frmProjectDevices.dgvShowInfo.Rows
                    ' Rows reporting Index -1 are skipped. Only the first row with the reply's key
                    ' is handled, because the method exits after it.
                    If row.Index <> -1 AndAlso row.Cells(COL_KEY).Value = updateD.key Then
                        sysDev = General.Sistema.getEquipment(updateD.key)
                        ' Live data and the linked colour are shown only when connected is True,
                        ' the equipment is linked and its model code equals the reply's. Otherwise
                        ' the row's live cells are blanked and it takes the unlinked project
                        ' colour.
                        If sysDev IsNot Nothing AndAlso (connected And sysDev.Linked And foGetNEOModelCodeFromNEOModelString(sysDev.Model) = foGetNEOModelCodeFromNEOModelString(updateD.model)) Then
                            Try
                                row.Cells(COL_LASTSEEN).Value = Now.ToString(DateFormat & " HH:mm:ss", currentCulture)
                                row.Cells(COL_MAC).Value = updateD.mac
                                row.Cells(COL_FW).Value = updateD.versionFW
                                row.Cells(COL_SN).Value = updateD.serial
                                row.Cells(COL_IP).Tag = row.Cells(COL_IP).Tag Or updateD.ldadisc
                                For Each cell As DataGridViewCell In row.Cells
                                    cell.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE
                                Next
                            Catch ex As Exception
                                ' do nothing
                            End Try
                        Else
                            row.Cells(COL_LASTSEEN).Value = ""
                            row.Cells(COL_MAC).Value = ""
                            row.Cells(COL_FW).Value = ""
                            row.Cells(COL_SN).Value = ""
                            ' change device color row depending on disconnection status
                            For Each cell As DataGridViewCell In row.Cells
                                cell.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_PROJECT_DEVICE
                            Next
                        End If
                        sysDev = Nothing
                        ' exit code, already treated !!
                        Exit Sub
                    End If
                Next

            End If


        End If

    End Sub

    ''' <summary>
    ''' On each tick, every live row whose last-seen Tag is more than DISCOVER_DEVICE_TIMEOUT_SECS
    ''' old takes the timeout colour in all its cells. For example, with a limit of 10, a row last
    ''' seen 12 s before the tick turns grey, while one seen 8 s before stays. Only
    ''' pUpdateLiveDevices recolours a row back.
    ''' </summary>
    Public Sub pSetTimeoutDevices()

        Try

            Dim c As Object = cBACKCOLOR_DGV_ROW_DISCOVER_DEVICE_TIMEOUT
            Dim currentTime As Date = Now

            ' This uses the last-seen Tag, which every new row receives, unlike the key Tag. Keyed
            ' and keyless rows therefore age the same way.
            For Each row As DataGridViewRow In _frmLiveDevices.dgvShowInfo.Rows

                ' check if the last seen is not overdate (more than DISCOVER_DEVICE_TIMEOUT_SECS)
                ' ------------------------------------------------------------------------------

                If DateDiff(DateInterval.Second, row.Cells(COL_LASTSEEN).Tag, currentTime) > DISCOVER_DEVICE_TIMEOUT_SECS Then

                    For Each cell As DataGridViewCell In row.Cells
                        cell.Style.ForeColor = c
                    Next

                End If

            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Forwards the stop to clsNEOcGUI. It is called only from the window's FormClosed handler.
    ''' </summary>
    Private Sub raiseDeviceDiscoverStop()

        ' propagate upwards
        Call clsNEOcGUI.raiseDeviceDiscoverStop()

    End Sub

    ''' <summary>
    ''' Links the selected live unit to the selected project device. It requires a row in each grid,
    ''' and equal model text or else shows a warning. It returns with no action when the key and IP
    ''' already both match, or when the live row has no key.
    ''' </summary>
    Private Sub mnuAttachMouseClick(sender As Object, e As EventArgs)

        ' default button is never pressed state
        sender.BackColor = Color.Transparent
        sender.ForeColor = Color.Black

        ' menu item actions
        If _frmProjectDevices.dgvShowInfo.SelectedRows.Count > 0 And _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 0 Then

            ' avoid device change when live and vinculated device type are different (mark as alert to the user)
            If _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_MODEL).Value = _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_MODEL).Value Then

                ' Proceeds only when the pair is not already linked, that is, the same key and the
                ' same IP. This is the condition under which pCheckAssignButtons offers unlink
                ' instead.
                If _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_KEY).Value <> _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_KEY).Value OrElse _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_IP).Value <> _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_IP).Value Then
                    If _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_KEY).Value <> String.Empty Then

                        ' create dev info
                        Dim info As New clsDiscover.sDISCOVERED_DEVICE

                        ' device info type
                        With _frmLiveDevices.dgvShowInfo.SelectedRows(0)
                            info.type = .Cells(COL_TYPE).Value
                            ' The model is passed as the screen name shown in the cell.
                            ' mnuAddMouseClick and the import handler convert it back to the inner
                            ' name first.
                            info.model = .Cells(COL_MODEL).Value
                            info.ip = .Cells(COL_IP).Value
                            ' For example, "x@3" becomes "x". The address itself travels
                            ' separately in ACSIdir.
                            If info.ip.IndexOf("@") >= 0 Then
                                info.ip = info.ip.Split("@")(0)
                            End If
                            info.mac = .Cells(COL_MAC).Value
                            info.versionFW = .Cells(COL_FW).Value
                            info.serial = .Cells(COL_SN).Value
                            info.key = .Cells(COL_KEY).Value
                            info.description = .Cells(COL_DESC).Value
                            info.ACSIdir = .Cells(COL_ACSIDIR).Value
                            info.ACSIprio = .Cells(COL_ACSIPRIO).Value
                        End With

                        ' raise connect event
                        Call raiseConnectLiveEquipment(info, _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_KEY).Value)

                    End If

                End If

            Else

                ' Models compare by their screen text in both grids, because both columns are
                ' filled through fsGetScreenModelNamesFromInnerModelNames.
                Call foShowOkDialog(My.Resources.StringResources.AvisoModeloEquipoDistinto, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Unlinks by the selected project row's key alone. pCheckAssignButtons enables the button only
    ''' when the selected live and project rows share both key and IP.
    ''' </summary>
    Private Sub mnuDetachMouseClick(sender As Object, e As EventArgs)

        If _frmProjectDevices.dgvShowInfo.SelectedRows.Count > 0 Then
            Call raiseDisconnectLiveEquipment(_frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_KEY).Value)
        End If

    End Sub

    ''' <summary>
    ''' Raises an add for the selected live unit. The model is converted back to its inner name and
    ''' any "@" suffix is stripped from the IP. Double-clicking a live row reaches here through
    ''' PerformClick.
    ''' </summary>
    Private Sub mnuAddMouseClick(sender As Object, e As EventArgs)

        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 0 Then

            Dim discoveredItem As New clsDiscover.sDISCOVERED_DEVICE

            ' insert device based on selected live devices datagrid item
            With _frmLiveDevices.dgvShowInfo

                ' type
                discoveredItem.type = .SelectedRows(0).Cells(COL_TYPE).Value
                discoveredItem.model = fsGetInnerModelNamesFromScreenModelNames(.SelectedRows(0).Cells(COL_MODEL).Value)
                discoveredItem.ip = .SelectedRows(0).Cells(COL_IP).Value
                If discoveredItem.ip.IndexOf("@") >= 0 Then
                    discoveredItem.ip = discoveredItem.ip.Split("@")(0)
                End If
                discoveredItem.mac = .SelectedRows(0).Cells(COL_MAC).Value
                discoveredItem.versionFW = .SelectedRows(0).Cells(COL_FW).Value
                discoveredItem.serial = .SelectedRows(0).Cells(COL_SN).Value
                discoveredItem.key = .SelectedRows(0).Cells(COL_KEY).Value
                discoveredItem.description = .SelectedRows(0).Cells(COL_DESC).Value
                discoveredItem.ACSIdir = .SelectedRows(0).Cells(COL_ACSIDIR).Value
                discoveredItem.ACSIprio = .SelectedRows(0).Cells(COL_ACSIPRIO).Value

            End With

            ' raise event
            Call raiseAddNewLiveEquipment(discoveredItem)

        End If

    End Sub

    ''' <summary>
    ''' Removes the selected project device, then rebuilds the project grid so that rows whose key
    ''' fbFreeKey now reports are dropped.
    ''' </summary>
    Private Sub mnuRemoveMouseClick(sender As Object, e As EventArgs)

        If _frmProjectDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            ' Mic and ZALROVIO types are removed by ZALROVIO address. The part after "@" in the IP
            ' cell goes through CByte, so it must be a number from 0 to 255, and a row of
            ' these types without "@" raises nothing. Other types are removed by key.
            With _frmProjectDevices.dgvShowInfo

                ' identify device type to delete vap mic, MicMPS102Plus or vcc NEOs.
                If .SelectedRows(0).Cells(COL_TYPE).Value = "vapdemic" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "vapmic" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "mpsmic" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "mpsmicplus" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "nexoacsi" Then

                    ' if using micDevices.
                    Dim selectedRowsInfo As String = _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_IP).Value

                    ' if vapmic and mpsmic but not VAP1DE.
                    If selectedRowsInfo.IndexOf("@") >= 0 Then

                        ' get the nsPort selected in the datagrid.
                        Dim nsPortinfo As String = selectedRowsInfo.Split("@")(1)

                        ' raise event delete selected by user.
                        Call clsNEOcGUI.raiseZalrovio2DevDelete(CByte(nsPortinfo))

                    End If

                Else

                    ' raise event delete selected by user.
                    Call raiseRemoveEquipment(.SelectedRows(0).Cells(COL_KEY).Value)

                End If

                ' The rebuild runs on every remove click, whatever the device type.
                Call pUpdateProjectDevices()

            End With

        End If

    End Sub

    ''' <summary>
    ''' Identify accepts NEO master and extension types and any row whose ZALROVIO version tag is 2.
    ''' MAC and the IP cell value are passed as shown, including any "@" suffix.
    ''' </summary>
    Private Sub mnuIdentifyMouseClick(sender As Object, e As EventArgs)

        ' Works on a single selected live row. The type and tag rule matches the one the selection
        ' handler uses to enable the button.
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            With _frmLiveDevices.dgvShowInfo

                ' validate first
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" OrElse
                    (.SelectedRows(0).Cells(COL_MODEL).Tag IsNot Nothing AndAlso .SelectedRows(0).Cells(COL_MODEL).Tag = 2) Then

                    ' send identify event
                    Call raiseIdentifyDevice(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value)

                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Validity is read from the box's BackColor, which tbxChangeIPTextChange sets to
    ''' COLOR_IP_WRONG for an invalid address on an enabled box. Colours and validity must stay
    ''' linked for this check to hold.
    ''' </summary>
    Private Sub mnuChangeIPMouseClick(sender As Object, e As EventArgs)

        ' if ip is wrong -> abort changing device ip
        If tbxChangeIP.BackColor = COLOR_IP_WRONG Then

            Call foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            Exit Sub

        End If

        ' Only NEO master and extension rows are changed. The current MAC and IP cell, plus the
        ' new address, are raised together.
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            With _frmLiveDevices.dgvShowInfo

                ' validate first
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then

                    ' send IP change event
                    Call raiseChangeDeviceIP(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value, tbxChangeIP.Text)

                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' The handler accepts all four NEO types, but the selection handler enables the button only
    ''' for neomaster and neoextension with DEV_Conf.
    ''' </summary>
    Private Sub mnuFactoryResetMouseClick(sender As Object, e As EventArgs)

        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            With _frmLiveDevices.dgvShowInfo

                ' validate first
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then

                    ' send factory reset event
                    Call raiseDiscoverFactoryReset(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value)

                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Releases a NEO extension, identified by the raw IP cell of the selected live row.
    ''' </summary>
    Private Sub mnuUnlinkExtension(sender As Object, e As EventArgs)

        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            With _frmLiveDevices.dgvShowInfo

                ' validate first
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then

                    Call raiseUnlinkExtension(.SelectedRows(0).Cells(COL_IP).Value)

                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Refresh only empties the live view. It raises no discovery, so rows come back as the running
    ''' search keeps answering.
    ''' </summary>
    Private Sub mnuRefreshMouseClick(sender As Object, e As EventArgs)


        Call pRefreshLiveDevices()

    End Sub

    ''' <summary>
    ''' Clears both sides together so _liveDevices never holds a key without a row. Otherwise a
    ''' later reply would reach Collection.Add with a duplicate key.
    ''' </summary>
    Public Sub pRefreshLiveDevices()
        ' clean up current discovered devices
        _liveDevices.Clear()
        _frmLiveDevices.dgvShowInfo.Rows.Clear()
    End Sub
    ''' <summary>
    ''' Only recolours the sender by address validity. On Error Resume Next skips a line that fails,
    ''' such as a sender without Text or BackColor.
    ''' </summary>
    Private Sub hTbxIPTextChange(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        If fbCustomIpCheck(sender.Text) Then
            sender.BackColor = COLOR_IP_OK
        Else
            sender.BackColor = COLOR_IP_WRONG
        End If

    End Sub

    ''' <summary>
    ''' Recolours the sender, then may restart the search. A valid range with both checkboxes set
    ''' raises a range discovery. Otherwise, typing in the first box with its checkbox set raises a
    ''' single-address discovery. The live list is not cleared here, unlike in hCheckTbxIPChange.
    ''' </summary>
    Private Sub hTbxRemoteIPTextChange(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        If fbCustomIpCheck(sender.Text) Then
            sender.BackColor = COLOR_IP_OK
        Else
            sender.BackColor = COLOR_IP_WRONG
        End If

        ' chkRemoteIP2.Enabled mirrors chkRemoteIP.Checked, because hCheckTbxIPChange sets it, so
        ' the range is used only while both checkboxes are effectively on.
        If chkRemoteIP.Checked AndAlso fbCustomIpCheck(tbxRemoteIP.Text) AndAlso chkRemoteIP2.Enabled AndAlso chkRemoteIP2.Checked AndAlso fbCustomIpCheck(tbxRemoteIP2.Text) Then
            raiseDiscoverFromHereToThere(tbxRemoteIP.Text, tbxRemoteIP2.Text)
        ElseIf sender.Equals(tbxRemoteIP) AndAlso chkRemoteIP.Checked AndAlso fbCustomIpCheck(tbxRemoteIP.Text) Then
            raiseDiscoverThis(tbxRemoteIP.Text)
        End If

    End Sub

    ''' <summary>
    ''' Enables btnAddNew whenever the new-device IP is valid, without checking DEV_Conf.
    ''' </summary>
    Private Sub hTbxIPNewTextChange(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        If fbCustomIpCheck(sender.Text) Then
            sender.BackColor = COLOR_IP_OK
            btnAddNew.Enabled = True
        Else
            sender.BackColor = COLOR_IP_WRONG
            btnAddNew.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' A disabled box always takes the disabled colour, whatever its text. btnChangeIP follows
    ''' validity only when the sender is tbxChangeIP.
    ''' </summary>
    Private Sub tbxChangeIPTextChange(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        If fbCustomIpCheck(sender.Text) Then
            If sender.enabled Then
                sender.BackColor = COLOR_IP_OK
            Else
                sender.BackColor = COLOR_TBX_DISABLED
            End If
            If sender.Equals(tbxChangeIP) Then btnChangeIP.Enabled = True
        Else
            If sender.enabled Then
                sender.BackColor = COLOR_IP_WRONG
            Else
                sender.BackColor = COLOR_TBX_DISABLED
            End If
            If sender.Equals(tbxChangeIP) Then btnChangeIP.Enabled = False
        End If

    End Sub

    ' handle change in remote search filter
    ' -----------------------------------------------------------------------------------------------
    Private Sub hCheckTbxIPChange()

        ' A static guard. Unchecking chkRemoteIP inside this method fires CheckedChanged again,
        ' and the guard makes that nested call return at once.
        Static _mutex As Boolean = False

        If Not _mutex Then

            _mutex = True

            ' The range checkbox is usable only while single-address filtering is on. Its own
            ' Checked state is kept, but it is ignored when chkRemoteIP is off.
            chkRemoteIP2.Enabled = chkRemoteIP.Checked

            If chkRemoteIP.Checked And chkRemoteIP2.Checked Then
                If fbCustomIpCheck(tbxRemoteIP.Text) And fbCustomIpCheck(tbxRemoteIP2.Text) Then
                    raiseDiscoverFromHereToThere(tbxRemoteIP.Text, tbxRemoteIP2.Text)
                Else
                    ' When an address is invalid, the checkbox is unchecked and the nested event
                    ' is blocked by the guard, so no discovery event is raised in this pass.
                    chkRemoteIP.Checked = False
                End If
            ElseIf chkRemoteIP.Checked Then
                If fbCustomIpCheck(tbxRemoteIP.Text) Then
                    raiseDiscoverThis(tbxRemoteIP.Text)
                Else
                    chkRemoteIP.Checked = False
                End If
            Else
                ' With single-address filtering off, the search covers everything whatever
                ' chkRemoteIP2 holds.
                Call raiseDiscoverAll()
            End If

            ' Clean up current discovered devices
            Call pRefreshLiveDevices()

            _mutex = False

        End If

    End Sub

    ''' <summary>
    ''' Clears both live sides whenever the filter checkbox changes, so the next replies are judged
    ''' under the new setting.
    ''' </summary>
    Private Sub hCheckModelFilter()

        ' clean up current discovered devices
        _liveDevices.Clear()
        _frmLiveDevices.dgvShowInfo.Rows.Clear()

    End Sub

    ''' <summary>
    ''' A new model name only matters while the filter is active; with the filter off, earlier rows
    ''' stay.
    ''' </summary>
    Private Sub hComboModelFilter()

        ' clean up current discovered devices if the Filter is active
        If chkModelFilter.Checked Then

            _liveDevices.Clear()
            _frmLiveDevices.dgvShowInfo.Rows.Clear()

        End If

    End Sub

    ''' <summary>
    ''' Recomputes the live-toolbar buttons for the selected row, then calls pCheckAssignButtons.
    ''' Under On Error Resume Next a failing line is skipped, so buttons keep the state set before
    ''' the failure.
    ''' </summary>
    Private Sub frmLiveDevicesDatagrid_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _frmLiveDevices.evDgvShowInfoSelectionChanged

        On Error Resume Next

        ' update buttons depending on space availability
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            With _frmLiveDevices.dgvShowInfo

                ' The flag is set True and never changed in this method, so each
                ' "isMasterOrExtension AndAlso" test reduces to the type test beside it.
                Dim isMasterOrExtension As Boolean = True

                ' check for known equipment
                If (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster") OrElse (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension") OrElse
                    (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus") OrElse (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus") OrElse
                    (.SelectedRows(0).Cells(COL_MODEL).Tag IsNot Nothing AndAlso .SelectedRows(0).Cells(COL_MODEL).Tag = 2) Then
                    ' Same rule as mnuIdentifyMouseClick: NEO types, or an ZALROVIO version tag of
                    ' 2.
                    btnIdentify.Enabled = True

                Else
                    btnIdentify.Enabled = False
                End If

                ' Factory reset is offered for neomaster and neoextension only, and then only with
                ' DEV_Conf.
                If (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster") OrElse (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension") Then
                    btnFactoryReset.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
                Else
                    btnFactoryReset.Enabled = False
                End If

                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" Then
                    btnImportSystem.Enabled = True
                Else
                    btnImportSystem.Enabled = False
                End If

                If .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then
                    btnUnlink.Enabled = True
                Else
                    btnUnlink.Enabled = False
                End If

                ' setup botones depending of permissions
                If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then

                    ' setup change IP buttons
                    If isMasterOrExtension Then

                        If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse
                            .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                            .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" OrElse
                            .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then
                            ' tbxChangeIPTextChange is run to recolour the box. The explicit
                            ' btnChangeIP assignment after it then overrides the enable choice
                            ' made inside that call.
                            tbxChangeIP.Enabled = True
                            tbxChangeIPTextChange(tbxChangeIP, Nothing)
                            btnChangeIP.Enabled = True
                        Else
                            tbxChangeIP.Enabled = False
                            tbxChangeIPTextChange(tbxChangeIP, Nothing)
                            btnChangeIP.Enabled = False
                        End If

                    Else

                        tbxChangeIP.Enabled = False
                        tbxChangeIPTextChange(tbxChangeIP, Nothing)
                        btnChangeIP.Enabled = False

                    End If

                    ' setup add device button
                    If (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster") OrElse (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus") OrElse
                        (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension") OrElse (isMasterOrExtension AndAlso .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus") OrElse
                        .SelectedRows(0).Cells(COL_MODEL).Tag IsNot Nothing Then
                        ' Add is offered for the four NEO types or for any row whose model Tag is
                        ' set. Each new live row receives that Tag from ACSIversion when it is
                        ' created.
                        btnAddDiscovered.Enabled = True
                    Else
                        btnAddDiscovered.Enabled = False
                    End If

                Else

                    ' setup button - set text / tooltip
                    btnAddDiscovered.Enabled = False
                    tbxChangeIP.Enabled = False
                    tbxChangeIP.BackColor = COLOR_TBX_DISABLED
                    btnChangeIP.Enabled = False
                    btnUnlink.Enabled = False

                End If

            End With


        Else
            'Ningun device seleccionado
            ' setup identify button - set text / tooltip
            btnIdentify.Enabled = False
            btnFactoryReset.Enabled = False
            btnUnlink.Enabled = False

            ' setup add device / set default text, tooltip and disable to false
            btnAddDiscovered.Enabled = False
            btnChangeIP.Enabled = False
            tbxChangeIP.Enabled = False
            tbxChangeIP.BackColor = COLOR_TBX_DISABLED
        End If


        ' setup assign controls
        Call pCheckAssignButtons()

    End Sub

    ''' <summary>
    ''' Sets the project-toolbar buttons from DEV_Conf and the selection, then calls
    ''' pCheckAssignButtons. Remove needs exactly one selected row, while the add-new controls need
    ''' only the permission.
    ''' </summary>
    Private Sub frmProjectDevicesDatagrid_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _frmProjectDevices.evDgvShowInfoSelectionChanged

        On Error Resume Next

        ' setup botones depending of permissions
        If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then

            ' setup delete button
            If _frmProjectDevices.dgvShowInfo.SelectedRows.Count = 1 Then
                btnRemove.Enabled = True
            Else
                btnRemove.Enabled = False
            End If

            ' setup add new device button
            btnAddNew.Enabled = True
            ' These are enabled without re-checking tbxIpNew, so btnAddNew can be enabled while
            ' the address is invalid until the box's text next changes.
            cbxModelNew.Enabled = True
            tbxIpNew.Enabled = True

            ' setup export project button
            If General.Sistema IsNot Nothing Then
                ' Export needs the PRJ_Upload permission, a defined system controller and a
                ' controller that is not yet linked, on top of DEV_Conf.
                If currentProfile.fbGetPermission(clsUserProfile.appPermissions.PRJ_Upload) And General.Sistema.SysStatus.SysCtrlDefined And Not General.Sistema.SysStatus.SysCtrlLinked Then
                    btnExportSystem.Enabled = True
                Else
                    btnExportSystem.Enabled = False
                End If
            Else
                btnExportSystem.Enabled = False
            End If

        Else

            btnRemove.Enabled = False
            btnAddNew.Enabled = False
            cbxModelNew.Enabled = False
            tbxIpNew.Enabled = False
            btnExportSystem.Enabled = False

        End If

        ' setup assign controls
        Call pCheckAssignButtons()

    End Sub

    ''' <summary>
    ''' Adds the device when a row is double clicked in the live devices list
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmLiveDevicesDatagrid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles _frmLiveDevices.evDgvShowInfoCellDoubleClick

        ' Clicks on the header row have RowIndex -1 and are ignored. The clicked row is selected
        ' first so the add handler reads it.
        If e.RowIndex >= 0 Then
            With _frmLiveDevices.dgvShowInfo
                .Rows(e.RowIndex).Selected = True
            End With
            ' PerformClick on a ToolStripItem has no effect while the item is disabled. A double
            ' click therefore obeys the same enable rules as the button.
            btnAddDiscovered.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Method which check the state and availability of the AssignButtons
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub pCheckAssignButtons()

        ' Offers link or unlink only when one row is selected in each grid. The live model must
        ' not be a mic or VCC screen model, the two model texts must be equal,
        ' fvCheckNeoDescriptions must accept the pair and the live key must be non-empty. Equal
        ' key and IP then means unlink; otherwise it means link.
        On Error Resume Next

        ' setup assign / revert buttons
        Dim activateAttachBtn As Boolean = False
        Dim activateDetachBtn As Boolean = False

        ' only when are one device selected on every datagrid
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 And _frmProjectDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            ' do not allow to assign if selected devices (both) are VCC or VCC NEOs 
            If _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_MODEL).Value <> STR_SCREEN_SYS_MIC_E And
            _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_MODEL).Value <> STR_SCREEN_SYS_MIC_PA And
            _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_MODEL).Value <> STR_SCREEN_SYS_VCC Then

                ' avoid device change when live and vinculated device type are different (mark as alert to the user)
                If _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_MODEL).Value = _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_MODEL).Value Then

                    If fvCheckNeoDescriptions(_frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_DESC).Value, _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_DESC).Value) Then

                        ' A keyless live row can never be linked, so neither button is offered for
                        ' it.
                        If _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_KEY).Value <> String.Empty Then

                            ' if key and IP is the same and key is linked -> then is assigned --> set
                            If _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_KEY).Value = _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_KEY).Value AndAlso
                         _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_IP).Value = _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(COL_IP).Value Then

                                ' activate revert button
                                activateDetachBtn = True

                            Else

                                ' activate link button
                                activateAttachBtn = True

                            End If

                        End If

                    End If

                End If

            End If

        End If

        ' setup vincular / revertir buttons depending of permissions
        If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then

            ' setup assign button - set text / tooltip
            If btnAssign.Enabled <> activateAttachBtn Then btnAssign.Enabled = activateAttachBtn

            ' setup revert button - set text / tooltip
            If btnUnassign.Enabled <> activateDetachBtn Then btnUnassign.Enabled = activateDetachBtn

        Else

            ' Without DEV_Conf both buttons stay off, whatever the selections.
            btnAssign.Enabled = False
            btnUnassign.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' The model comes from the combo text. The lists are tested in the order CTRL,
    ''' CTRL_PLUS, EXT, EXT_PLUS, so a name found in more than one list takes the first matching
    ''' type. A name in none raises nothing.
    ''' </summary>
    Private Sub hBtnAddNewDevice(ByVal sender As Object, ByVal e As EventArgs)

        ' The raised IP is the box's text as typed; its validity was only reflected in the enabled
        ' state of btnAddNew.
        Dim model As String = cbxModelNew.Text

        If COMBO_OPS_SYS_CTRL_MODELS.Contains(model) Then
            ' raise event (type + ip)
            raiseAddNewEquipment("neomaster", tbxIpNew.Text, fsGetInnerModelNamesFromScreenModelNames(model))
        ElseIf COMBO_OPS_SYS_CTRL_PLUS_MODELS.Contains(model) Then
            ' raise event (type + ip)
            raiseAddNewEquipment("neomasterplus", tbxIpNew.Text, fsGetInnerModelNamesFromScreenModelNames(model))
        ElseIf COMBO_OPS_SYS_EXT_MODELS.Contains(model) Then
            ' raise event (type + ip)
            raiseAddNewEquipment("neoextension", tbxIpNew.Text, fsGetInnerModelNamesFromScreenModelNames(model))
        ElseIf COMBO_OPS_SYS_EXT_PLUS_MODELS.Contains(model) Then
            ' raise event (type + ip)
            raiseAddNewEquipment("neoextensionplus", tbxIpNew.Text, fsGetInnerModelNamesFromScreenModelNames(model))
        End If

    End Sub

    ''' <summary>
    ''' Imports from a master only: neomaster or neomasterplus rows. The model goes back to its
    ''' inner name and the IP loses any "@" suffix before the import is raised.
    ''' </summary>
    Private Sub hBtnImportSystemMouseClick(sender As Object, e As EventArgs)

        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 0 Then

            Dim discoveredItem As New clsDiscover.sDISCOVERED_DEVICE

            ' insert device based on selected live devices datagrid item
            With _frmLiveDevices.dgvShowInfo

                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" Then

                    ' type
                    discoveredItem.type = .SelectedRows(0).Cells(COL_TYPE).Value
                    discoveredItem.model = fsGetInnerModelNamesFromScreenModelNames(.SelectedRows(0).Cells(COL_MODEL).Value)
                    discoveredItem.ip = .SelectedRows(0).Cells(COL_IP).Value
                    If discoveredItem.ip.IndexOf("@") >= 0 Then
                        discoveredItem.ip = discoveredItem.ip.Split("@")(0)
                    End If
                    discoveredItem.mac = .SelectedRows(0).Cells(COL_MAC).Value
                    discoveredItem.versionFW = .SelectedRows(0).Cells(COL_FW).Value
                    discoveredItem.serial = .SelectedRows(0).Cells(COL_SN).Value
                    discoveredItem.key = .SelectedRows(0).Cells(COL_KEY).Value
                    discoveredItem.description = .SelectedRows(0).Cells(COL_DESC).Value
                    discoveredItem.ACSIdir = .SelectedRows(0).Cells(COL_ACSIDIR).Value
                    discoveredItem.ACSIprio = .SelectedRows(0).Cells(COL_ACSIPRIO).Value

                    ' raise event
                    Call raiseImportSystemFromDevice(discoveredItem)

                Else

                    ' nothing to do (just a valid pad unit/model)
                    Exit Sub

                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Raises the export with no arguments. What is exported is decided by the receiver, not by any
    ''' grid selection.
    ''' </summary>
    Private Sub hBtnExportSystemMouseClick(sender As Object, e As EventArgs)

        ' send event
        Call raiseExportSystemFromProject()

    End Sub

End Class

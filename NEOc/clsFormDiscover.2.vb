Imports System.Configuration

Partial Public Class clsFormDiscover
    Implements IDisposable

#Region "Constants"
#End Region

#Region "Event Declarations"
#End Region

#Region "Class Variables"
#End Region

#Region "Constructors and Destructor Region"
    ''' <summary>
    ''' Builds every control in a fixed order: window, split container, the two embedded grid forms,
    ''' grid columns, menu and toolbar items, then the initial address checks, the live collection
    ''' and the timer. Every toolbar and menu button except btnRefresh starts with Enabled = False.
    ''' Three appSettings keys are read from the executable's configuration (DiscoverNewIp,
    ''' DiscoverRemoteIp, DiscoverRemoteIp2). Each key must be present: a missing key makes
    ''' Settings(...) Nothing, and reading .Value then throws out of the constructor.
    ''' </summary>
    Public Sub New()
        _frmWindow = New frmWindowTemplate
        With _frmWindow
            'Init window
            .pnlTopBarRightMin.Hide()
            .pnlTopBarRightMax.Hide()
            ' Together with the 100-pixel panel minimums set below, the 800 x 600 floor keeps both
            ' grid halves and their toolbars visible when the window is shrunk.
            .MinimumSize = New System.Drawing.Size(New Point(800, 600))

            'Init window title
            .lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.BuscarEquipos
        End With

        ' Horizontal orientation stacks the panels. Panel1, on top, receives the project grid and
        ' Panel2, below, the live grid.
        _scDevices = New SplitContainer
        With _scDevices
            .Dock = DockStyle.Fill
            .Orientation = Orientation.Horizontal
            .SplitterWidth = 5
            .BackColor = Color.FromArgb(224, 224, 224)
        End With
        _frmWindow.pnlContent.Controls.Add(_scDevices)
        ' SplitterDistance is set only after the container has joined pnlContent, so Height / 2
        ' uses its size at that point. The Double result is converted to Integer by rounding, so a
        ' height of 401 gives 200.5, which becomes 200.
        _scDevices.SplitterDistance = _scDevices.Height / 2
        _scDevices.Panel1MinSize = 100
        _scDevices.Panel2MinSize = 100
        _scDevices.BorderStyle = BorderStyle.None

        'Init child frm - _frmLiveDevices
        _frmLiveDevices = New clsFrmDatagridTemplate
        With _frmLiveDevices
            ' TopLevel must be False before the form is added to a panel, because WinForms refuses
            ' to place a top-level form inside another control.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .lblTopBarTitle.Text = My.Resources.EquiposEncontrados & "  - "
            .Show()
            .pnlTopBar.Height = 25
            .pnlTopBar.Show()
            _scDevices.Panel2.Controls.Add(_frmLiveDevices)
        End With

        'Init child frm - _frmProjectDevices
        _frmProjectDevices = New clsFrmDatagridTemplate
        With _frmProjectDevices
            .TopLevel = False
            .Dock = DockStyle.Fill
            _scDevices.Panel1.Controls.Add(_frmProjectDevices)
            .lblTopBarTitle.Text = My.Resources.EquiposDelSistema
            .Show()
        End With

        ' Closing the shown window, whether the user closes it or Dispose does, raises FormClosed
        ' and with it the discovery-stop request. The handler takes no parameters and is attached
        ' through VB's relaxed delegate conversion.
        AddHandler _frmWindow.FormClosed, AddressOf raiseDeviceDiscoverStop

        'Live Devices datagrid setup
        With _frmLiveDevices.dgvShowInfo
            ' FullRowSelect with MultiSelect off means SelectedRows holds at most one row, which
            ' is why every handler reads only SelectedRows(0).
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' With no new-row placeholder, RowCount equals the number of real rows. The index
            ' loops in pUpdateProjectDevices depend on this.
            .AllowUserToAddRows = False
            .ReadOnly = True

            ' Both grids get the same twelve columns in the same order, the first four hidden.
            ' That order fixes each column's index. Several things depend on it: the literal
            ' Cells(0), Cells(1), Cells(5) and Cells(7) reads in the click handlers, the
            ' cross-grid comparisons in mnuAttachMouseClick, and the positional twelve-value array
            ' in pUpdateProjectDevices. A column added or moved must change in both grids and in
            ' that array.
            .Columns.Add(COL_TYPE, String.Empty)
            .Columns(COL_TYPE).Visible = False
            .Columns.Add(COL_KEY, String.Empty)
            .Columns(COL_KEY).Visible = False
            .Columns.Add(COL_ACSIDIR, String.Empty)
            .Columns(COL_ACSIDIR).Visible = False
            .Columns.Add(COL_ACSIPRIO, String.Empty)
            .Columns(COL_ACSIPRIO).Visible = False
            .Columns.Add(COL_ID, String.Empty)
            ' The visible fill weights add up to 830 (40 + 80 + 125 + 125 + 120 + 100 + 90 + 150).
            ' At 830 pixels of fill width each column gets its weight in pixels, and at 1660 each
            ' doubles, never going below its MinimumWidth.
            .Columns(COL_ID).MinimumWidth = 40
            .Columns(COL_ID).FillWeight = 40
            .Columns.Add(COL_MODEL, My.Resources.ModeloDeEquipo)
            .Columns(COL_MODEL).MinimumWidth = 80
            .Columns(COL_MODEL).FillWeight = 80
            .Columns.Add(COL_DESC, My.Resources.Descripcion)
            .Columns(COL_DESC).MinimumWidth = 125
            .Columns(COL_DESC).FillWeight = 125
            .Columns.Add(COL_IP, My.Resources.DireccionIP)
            .Columns(COL_IP).MinimumWidth = 125
            .Columns(COL_IP).FillWeight = 125
            .Columns.Add(COL_MAC, My.Resources.DireccionMAC)
            .Columns(COL_MAC).MinimumWidth = 120
            .Columns(COL_MAC).FillWeight = 120
            .Columns.Add(COL_FW, My.Resources.VersionFirmware)
            .Columns(COL_FW).MinimumWidth = 100
            .Columns(COL_FW).FillWeight = 100
            .Columns.Add(COL_SN, My.Resources.SN)
            .Columns(COL_SN).MinimumWidth = 90
            .Columns(COL_SN).FillWeight = 90
            .Columns.Add(COL_LASTSEEN, My.Resources.UltimaRespuesta)
            .Columns(COL_LASTSEEN).MinimumWidth = 100
            .Columns(COL_LASTSEEN).FillWeight = 150
            ' With the highest weight, 150, the last-seen column takes the largest share of any
            ' extra width.
            .Columns(COL_LASTSEEN).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        End With

        'Project Devices datagrid setup
        With _frmProjectDevices.dgvShowInfo
            ' This layout matches the live grid exactly. mnuAttachMouseClick needs that, because
            ' it compares cells by index across the two grids.
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True

            .Columns.Add(COL_TYPE, String.Empty)
            .Columns(COL_TYPE).Visible = False
            .Columns.Add(COL_KEY, String.Empty)
            .Columns(COL_KEY).Visible = False
            .Columns.Add(COL_ACSIDIR, String.Empty)
            .Columns(COL_ACSIDIR).Visible = False
            .Columns.Add(COL_ACSIPRIO, String.Empty)
            .Columns(COL_ACSIPRIO).Visible = False
            .Columns.Add(COL_ID, String.Empty)
            .Columns(COL_ID).MinimumWidth = 40
            .Columns(COL_ID).FillWeight = 40
            .Columns.Add(COL_MODEL, My.Resources.ModeloDeEquipo)
            .Columns(COL_MODEL).MinimumWidth = 80
            .Columns(COL_MODEL).FillWeight = 80
            .Columns.Add(COL_DESC, My.Resources.Descripcion)
            .Columns(COL_DESC).MinimumWidth = 125
            .Columns(COL_DESC).FillWeight = 125
            .Columns.Add(COL_IP, My.Resources.DireccionIP)
            .Columns(COL_IP).MinimumWidth = 125
            .Columns(COL_IP).FillWeight = 125
            .Columns.Add(COL_MAC, My.Resources.DireccionMAC)
            .Columns(COL_MAC).MinimumWidth = 120
            .Columns(COL_MAC).FillWeight = 120
            .Columns.Add(COL_FW, My.Resources.VersionFirmware)
            .Columns(COL_FW).MinimumWidth = 100
            .Columns(COL_FW).FillWeight = 100
            .Columns.Add(COL_SN, My.Resources.SN)
            .Columns(COL_SN).MinimumWidth = 90
            .Columns(COL_SN).FillWeight = 90
            .Columns.Add(COL_LASTSEEN, My.Resources.UltimaRespuesta)
            .Columns(COL_LASTSEEN).MinimumWidth = 100
            .Columns(COL_LASTSEEN).FillWeight = 150
            .Columns(COL_LASTSEEN).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        End With

        'Operations menu setup
        btnAssign = New ToolStripButton
        ' These two go on the window's own menu strip rather than a grid toolbar. Attach reads a
        ' selected row from each grid; detach reads only the project grid's.
        With btnAssign
            .Image = My.Resources.connectIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.Vincular
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .TextAlign = ContentAlignment.MiddleCenter
            AddHandler .Click, AddressOf mnuAttachMouseClick
        End With

        btnUnassign = New ToolStripButton
        With btnUnassign
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.disconnectIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.Desvincular
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler .Click, AddressOf mnuDetachMouseClick
        End With
        _frmWindow.mnuPrincipalWindow.Items.Add(btnAssign)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnUnassign)

        'Project Devices toolbar setup
        With _frmProjectDevices.pnlTopBar
            ' The project form swaps its title panel for tsToolBar, which carries the label,
            ' buttons and inputs built below in display order.
            .Hide()
        End With
        With _frmProjectDevices.tsToolBar
            .Show()
        End With
        With _frmProjectDevices
            'Label setup/creation
            lblSysDevs = New ToolStripLabel
            With lblSysDevs
                .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
                .TextAlign = ContentAlignment.TopLeft
                .AutoSize = True
                .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)
                .Text = My.Resources.EquiposDelSistema & ": "
            End With
            'Button setup/creation
            btnAddNew = New ToolStripButton
            With btnAddNew
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.AñadirEquipo & ":"
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf hBtnAddNewDevice
            End With
            'Model Combobox setup/creation
            cbxModelNew = New ToolStripComboBox
            ' Models are listed from the CTRL_PLUS, EXT_PLUS, CTRL and EXT arrays, in that order.
            ' SelectedIndex 0 preselects the first CTRL_PLUS entry, so that array must not be
            ' empty. hBtnAddNewDevice later infers the device type from whichever array contains
            ' the chosen text.
            With cbxModelNew
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .FlatStyle = FlatStyle.Flat
                .AutoSize = False
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Width = 85
                .Items.AddRange(COMBO_OPS_SYS_CTRL_PLUS_MODELS)
                .Items.AddRange(COMBO_OPS_SYS_EXT_PLUS_MODELS)
                .Items.AddRange(COMBO_OPS_SYS_CTRL_MODELS)
                .Items.AddRange(COMBO_OPS_SYS_EXT_MODELS)
                .SelectedIndex = 0
                .Margin = New Padding(3, 0, 3, 0)
                .ForeColor = Color.Black
                .AutoCompleteMode = AutoCompleteMode.Append
                .Enabled = False
                AddHandler .Paint, AddressOf CustomMenuStripRenderer.hToolStripComboBoxPaint
            End With
            'Target Address datagrid setup/creation
            tbxIpNew = New ToolStripTextBox
            With tbxIpNew
                ' 15 characters is the length of the longest dotted IPv4 text, 255.255.255.255.
                .MaxLength = 15
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                ' The configured text is assigned before TextChanged is hooked, so no handler sees
                ' it until the explicit hTbxIPTextChange calls near the end of the constructor.
                .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("DiscoverNewIp").Value
                .AutoSize = False
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Width = 100
                .BorderStyle = BorderStyle.FixedSingle
                .BackColor = COLOR_TBX_DISABLED
                .Margin = New Padding(3, 0, 3, 0)
                .TextBoxTextAlign = HorizontalAlignment.Center
                .Enabled = False
                AddHandler .TextChanged, AddressOf hTbxIPNewTextChange
            End With
            'Add, remove and import/export button setup/creation
            btnRemove = New ToolStripButton
            With btnRemove
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.EliminarEquipo
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf mnuRemoveMouseClick
            End With
            btnExportSystem = New ToolStripButton
            With btnExportSystem
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.loadIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.ExportarSistema
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                .TextAlign = ContentAlignment.MiddleCenter
                AddHandler .Click, AddressOf hBtnExportSystemMouseClick
            End With
            'Insertion of all items on the toolbar
            .tsToolBar.Items.AddRange({
                lblSysDevs,
                btnExportSystem,
                New ToolStripSeparator,
                btnAddNew,
                cbxModelNew,
                tbxIpNew,
                New ToolStripSeparator,
                btnRemove
            })
        End With

        'Live Devices Toolbars setup
        With _frmLiveDevices.pnlTopBar
            ' The live form likewise hides its title panel and uses tsToolBar for actions on the
            ' selected live row. Its second strip, tsToolBar2, holds the search filters.
            .Hide()
        End With

        With _frmLiveDevices.tsToolBar
            .Show()
        End With

        With _frmLiveDevices
            'Label setup/creation
            lblDiscDevs = New ToolStripLabel
            With lblDiscDevs
                .TextAlign = ContentAlignment.TopLeft
                .AutoSize = True
                .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)
                .Text = My.Resources.EquiposEncontrados & ": "
                .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
            End With
            'Buttons add, identify, change ip, factory reset and unlink
            btnAddDiscovered = New ToolStripButton
            With btnAddDiscovered
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.AñadirEquipo
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf mnuAddMouseClick
            End With
            btnIdentify = New ToolStripButton
            With btnIdentify
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.searchIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.Identificar
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf mnuIdentifyMouseClick
            End With
            btnChangeIP = New ToolStripButton
            With btnChangeIP
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.PreferencesIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                ' The trailing colon leads into tbxChangeIP, which follows this button on the
                ' strip and supplies the new address.
                .Text = My.Resources.CambiarIP & ":"
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf mnuChangeIPMouseClick
            End With
            btnFactoryReset = New ToolStripButton
            With btnFactoryReset
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.factoryIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.ResetDeFrabrica
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                .TextAlign = ContentAlignment.MiddleCenter
                AddHandler .Click, AddressOf mnuFactoryResetMouseClick
            End With
            btnUnlink = New ToolStripButton
            With btnUnlink
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.disconnectIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.LiberarExtensiones
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                .TextAlign = ContentAlignment.MiddleCenter
                AddHandler .Click, AddressOf mnuUnlinkExtension
            End With
            'Target Address datagrid for change
            tbxChangeIP = New ToolStripTextBox
            ' Unlike the other address boxes, this one is not disabled. It is seeded from the same
            ' DiscoverRemoteIp key as tbxRemoteIP.
            With tbxChangeIP
                .MaxLength = 15
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("DiscoverRemoteIp").Value
                .AutoSize = False
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Width = 100
                .BorderStyle = BorderStyle.FixedSingle
                ' mnuChangeIPMouseClick reads this box's BackColor as its validity mark and
                ' refuses to send while it equals COLOR_IP_WRONG. The colour therefore carries
                ' meaning beyond appearance.
                .BackColor = COLOR_TBX_DISABLED
                .Margin = New Padding(3, 0, 3, 0)
                .TextBoxTextAlign = HorizontalAlignment.Center
                AddHandler .TextChanged, AddressOf tbxChangeIPTextChange
            End With
            'Import system button setup/creation
            btnImportSystem = New ToolStripButton
            With btnImportSystem
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.readIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.ImportarSistema
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                .TextAlign = ContentAlignment.MiddleCenter
                AddHandler .Click, AddressOf hBtnImportSystemMouseClick
            End With
            'Buttons insertion
            .tsToolBar.Items.AddRange({lblDiscDevs,
                                       btnImportSystem,
                                       New ToolStripSeparator,
                                       btnAddDiscovered,
                                      New ToolStripSeparator,
                                       btnIdentify,
                                       New ToolStripSeparator,
                                       btnChangeIP,
                                       tbxChangeIP,
                                       New ToolStripSeparator,
                                       btnFactoryReset,
                                       New ToolStripSeparator,
                                       btnUnlink})
        End With

        'Live Devices Toolbar2 setup
        With _frmLiveDevices
            ' tsToolBar2 holds the discovery scope: the model filter, the single address or
            ' address range, and refresh.
            .tsToolBar2.Show()
        End With
        With _frmLiveDevices
            'Label setup/creation
            lblNetSearch = New ToolStripLabel
            With lblNetSearch
                .AutoSize = True
                .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)
                .TextAlign = ContentAlignment.TopLeft
                .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
                .Text = My.Resources.BuscarEquipos & ": "
            End With
            'CheckBox and textbox setup
            chkRemoteIP = New ToolStripCheckBox
            ' Both address checkboxes share hCheckTbxIPChange. Toggling either one re-runs the
            ' choice of discovery command and clears the live view.
            With chkRemoteIP
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.FiltroPorIP & ":"
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
                .Checked = False

                AddHandler .CheckedChanged, AddressOf hCheckTbxIPChange
            End With
            tbxRemoteIP = New ToolStripTextBox
            With tbxRemoteIP
                .MaxLength = 15
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                ' Both range boxes share hTbxRemoteIPTextChange as their TextChanged handler. Like
                ' the other boxes, this one gets its text before the handler is attached.
                .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("DiscoverRemoteIp").Value
                .AutoSize = False
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Width = 100
                .BorderStyle = BorderStyle.FixedSingle
                .BackColor = COLOR_TBX_DISABLED
                .Margin = New Padding(3, 0, 3, 0)
                .TextBoxTextAlign = HorizontalAlignment.Center

                AddHandler .TextChanged, AddressOf hTbxRemoteIPTextChange
            End With
            ' Meaningful only with chkRemoteIP checked. hCheckTbxIPChange enables this box from
            ' chkRemoteIP.Checked and sends a range discovery only when both boxes are checked.
            chkRemoteIP2 = New ToolStripCheckBox
            With chkRemoteIP2
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.a_Hacia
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
                .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("DiscoverRemoteIp2").Value
                .AutoSize = False
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Width = 100
                .BorderStyle = BorderStyle.FixedSingle
                .BackColor = COLOR_TBX_DISABLED
                .Margin = New Padding(3, 0, 3, 0)
                .TextBoxTextAlign = HorizontalAlignment.Center

                AddHandler .TextChanged, AddressOf hTbxRemoteIPTextChange
            End With
            'Checkbox and ComboBox for model filter setup/creation
            chkModelFilter = New ToolStripCheckBox
            ' Starts unchecked, so pUpdateLiveDevices accepts every model until the user turns the
            ' filter on.
            With chkModelFilter
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.FiltroPorModelo & ":"
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
                .Checked = False
                .Margin = New Padding(3, 0, 3, 0)

                AddHandler .CheckedChanged, AddressOf hCheckModelFilter
            End With

            ' Has the same items as cbxModelNew. Its Text is the filter value that
            ' pUpdateLiveDevices compares both by model code and by fbGetModelIsNeoPlus.
            ' TextChanged is hooked so that a new choice clears the live view while the filter is
            ' on.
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
                .SelectedIndex = 0
                .Margin = New Padding(3, 0, 3, 0)
                .AutoCompleteMode = AutoCompleteMode.Append

                AddHandler .TextChanged, AddressOf hComboModelFilter
                AddHandler .Paint, AddressOf CustomMenuStripRenderer.hToolStripComboBoxPaint
            End With
            'refresh button setup/creation
            btnRefresh = New ToolStripButton
            ' The only button enabled from the start, because refreshing needs no selection.
            With btnRefresh
                .TextAlign = ContentAlignment.MiddleCenter
                .Image = My.Resources.RefreshIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.ActualizarInfo
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = True
                AddHandler .Click, AddressOf mnuRefreshMouseClick
            End With
            'Insertion of all items on the toolbar2
            .tsToolBar2.Items.AddRange({lblNetSearch,
                                        chkModelFilter,
                                        cbxModelFilter,
                                        New ToolStripSeparator,
                                        chkRemoteIP,
                                        tbxRemoteIP,
                                        chkRemoteIP2,
                                        tbxRemoteIP2,
                                        New ToolStripSeparator,
                                        btnRefresh})
        End With

        ' Initialize collections that hold the devices
        hTbxIPTextChange(tbxIpNew, New EventArgs)
        ' This call and its neighbours apply the text handler to the configured texts, since those
        ' were assigned before TextChanged was hooked. tbxChangeIP is handled later, by
        ' pDeviceDiscoverShowWindow.
        hTbxIPTextChange(tbxRemoteIP, New EventArgs)
        hTbxIPTextChange(tbxRemoteIP2, New EventArgs)

        ' _liveDevices is a VB Collection keyed by device key. Only reports with a non-empty key
        ' enter it; rows from empty-key reports exist only in the grid.
        _liveDevices = New Collection

        'Initialize the timeout handler timer
        tmrTimeoutDevices = New Timer
        ' A Windows Forms timer raises Tick on the UI thread, so pSetTimeoutDevices can touch the
        ' grid without Invoke. Starting it before AddHandler loses no tick, because ticks are
        ' dispatched only once the message loop runs again.
        tmrTimeoutDevices.Interval = DISCOVER_TMR_DEVICE_TIMEOUT
        tmrTimeoutDevices.Start()
        AddHandler tmrTimeoutDevices.Tick, AddressOf pSetTimeoutDevices

        'Check the datagrids selections so that the buttons are set properly
        frmLiveDevicesDatagrid_SelectionChanged(Nothing, Nothing)
        frmProjectDevicesDatagrid_SelectionChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs the managed clean-up once and tells the runtime not to finalize this object afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the disposing path does any work and sets _disposed, so a second Dispose call returns
    ''' at once. Afterwards _liveDevices is Nothing and the forms are disposed, so no other method
    ''' of this class should be called on the instance.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                _disposed = True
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
                If tmrTimeoutDevices IsNot Nothing Then
                    ' The timer is stopped before it is disposed, so no further Tick reaches
                    ' pSetTimeoutDevices while the grids are being torn down.
                    Me.tmrTimeoutDevices.Stop()
                    Me.tmrTimeoutDevices.Dispose()
                End If
                _liveDevices.Clear()
                _liveDevices = Nothing
                If _scDevices IsNot Nothing Then
                    Me._scDevices.Dispose()
                End If
                If _frmWindow IsNot Nothing Then
                    ' Close comes before Dispose, so a window that is still shown raises
                    ' FormClosed, and with it the discovery-stop request, before it is released.
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports whether the discovery window is currently shown.
    ''' </summary>
    Public Function fbVisible() As Boolean
        Return _frmWindow.Visible
    End Function
#End Region

#Region "Class Private functions"
    ''' <summary>
    ''' Resets state and starts discovery before showing the window. The live grid and collection
    ''' are emptied, the project grid is rebuilt from General.Sistema, and the three address boxes
    ''' are re-checked. hCheckTbxIPChange then sends the discovery command that matches the
    ''' checkboxes. ShowDialog blocks this call until the window closes, and the FormClosed hook
    ''' then raises the stop request.
    ''' </summary>
    Public Sub pDeviceDiscoverShowWindow()
        _liveDevices.Clear()
        _frmLiveDevices.dgvShowInfoRowsClear()
        pUpdateProjectDevices()
        hTbxIPTextChange(tbxRemoteIP, New EventArgs)
        hTbxIPTextChange(tbxRemoteIP2, New EventArgs)
        hTbxIPTextChange(tbxChangeIP, New EventArgs)
        ' Called here with no arguments; the same method also serves as the CheckedChanged handler
        ' of both address checkboxes.
        hCheckTbxIPChange()

        _frmWindow.ShowDialog(frmMain)

    End Sub

    ''' <summary>
    ''' Empties the grid and the keyed collection together so the two stay consistent. Any exception
    ''' is swallowed.
    ''' </summary>
    Public Sub pClearLiveDevices()
        Try
            If _frmLiveDevices IsNot Nothing Then
                _frmLiveDevices.dgvShowInfoRowsClear()
                _liveDevices.Clear()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears only the rows, which pUpdateProjectDevices() can rebuild from General.Sistema. The
    ''' live collection is left untouched.
    ''' </summary>
    Public Sub pClearProjectDevices()
        Try
            If _frmProjectDevices IsNot Nothing Then
                _frmProjectDevices.dgvShowInfoRowsClear()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Merges one discovery report into the live grid. Control.Invoke runs the body on the thread
    ''' that owns _frmLiveDevices and waits for it to finish, so reports are applied one at a time.
    ''' The steps are: model filter, project match, address suffix, row match, project grid update,
    ''' insert or refresh, then duplicate removal. Any exception is swallowed, leaving the grid as
    ''' far as the update got.
    ''' </summary>
    Public Sub pUpdateLiveDevices(discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)

        _frmLiveDevices.Invoke(New MethodInvoker(
            Sub()

                ' Captured once so the new row's COL_KEY.Tag and the 5-second check in the
                ' empty-key branch use the same instant.
                Dim actualDateTime As DateTime = Now

                Try
                    Dim projectDevice As IEquipment = Nothing
                    Dim found As Boolean = False
                    Dim notifSeviceId As String = String.Empty
                    Dim equipmentKey As String = String.Empty
                    Dim removeRowsCollection As New Collection
                    Dim removeIdsCollection As New Collection
                    Dim freeNotif As Boolean = False
                    Dim onlyMeldarel As Boolean = False

                    'Check if the remove filter is active (after checking all modifiers possible are mutually exclusive)
                    If chkModelFilter.Checked Then

                        'The original model string is not the same
                        If (mdlMain.foGetNEOModelCodeFromNEOModelString(discoveredDevice.model) <> mdlMain.foGetNEOModelCodeFromNEOModelString(cbxModelFilter.Text)) Then
                            'We need to exclude this device (model mismatches the filter) but first we check if there is a repeated row in the datagrid
                            freeNotif = True
                        End If

                        'The original and new model strings have different type of device
                        If (fbGetModelIsNeoPlus(discoveredDevice.model) <> fbGetModelIsNeoPlus(cbxModelFilter.Text)) Then
                            'We need to exclude this device (model mismatches the filter) but first we check if there is a repeated row in the datagrid
                            freeNotif = True
                        End If

                    End If

                    ' When the filter rejects the report, neither the live grid nor _liveDevices
                    ' changes. pUpdateProjectDevices(discoveredDevice) below still runs, so a
                    ' filtered-out device can still refresh its project row.
                    If freeNotif = False Then

                        ' Check for any matching project device
                        If Not General.Sistema Is Nothing Then

                            ' Only a linked project device counts. notifSeviceId becomes the
                            ' two-digit Id (Id 7 gives "07"), and an unlinked match is discarded.
                            ' An empty key marks an MELDAREL report, which can only be matched by MAC
                            ' or IP. onlyMeldarel is set only when General.Sistema exists.
                            If discoveredDevice.key <> String.Empty Then
                                projectDevice = General.Sistema.getEquipment(discoveredDevice.key)
                                If Not projectDevice Is Nothing Then
                                    If projectDevice.Linked = True Then
                                        notifSeviceId = String.Format("{0:00}", projectDevice.Id)
                                    Else
                                        projectDevice = Nothing
                                    End If
                                End If
                            Else
                                'MELDAREL discovery
                                onlyMeldarel = True
                            End If
                        End If

                        'Review and adjust the ZALROVIO adresses if needed
                        If discoveredDevice.type = "mpsmic" _
                            OrElse discoveredDevice.type = "mpsmicplus" _
                            OrElse discoveredDevice.type = "vapmic" _
                            OrElse discoveredDevice.type = "vapdemic" _
                            OrElse (discoveredDevice.type = "nexoacsi" AndAlso discoveredDevice.ACSIdir > 0) _
                            OrElse (discoveredDevice.type = STR_SYS_UNKNOWN AndAlso discoveredDevice.ACSIdir > 0) Then

                            ' The ZALROVIO address is appended to the IP, e.g. ACSIdir 3 gives
                            ' "<ip>@3". The fallback match below compares this full string, so
                            ' devices reporting one IP with different ZALROVIO addresses stay in
                            ' separate rows. The four microphone types always get the suffix, even
                            ' at address 0. nexoacsi and unknown types get it only above 0. The
                            ' command handlers split at "@" to get the plain IP back.
                            discoveredDevice.ip = discoveredDevice.ip & "@" & discoveredDevice.ACSIdir.ToString
                        End If

                        'Verify and introduce the discovered device into the datagrid
                        For Each dgvr As DataGridViewRow In _frmLiveDevices.dgvShowInfo.Rows

                            'Check that the discovered device row already exists
                            If dgvr.Cells(COL_KEY).Value = discoveredDevice.key And discoveredDevice.key <> String.Empty Then
                                ' A keyed report matches its own row by key. The row gets fresh
                                ' last-seen text and Date, plus a fresh COL_KEY.Tag that the
                                ' 5-second rule in the empty-key branch measures from. It is
                                ' always recoloured as linked or unlinked, which also clears a
                                ' timeout colour set by pSetTimeoutDevices.
                                found = True
                                With dgvr
                                    'Update the row for this existing device
                                    .Cells(COL_LASTSEEN).Value = Now.ToString(DateFormat & " HH:mm:ss", currentCulture)
                                    ' pSetTimeoutDevices measures staleness from this Date, not
                                    ' from the formatted text.
                                    .Cells(COL_LASTSEEN).Tag = Now
                                    .Cells(COL_KEY).Tag = Now
                                    ' Set even when empty, so a row whose project device is not
                                    ' linked shows no ID.
                                    .Cells(COL_ID).Value = notifSeviceId
                                    .Cells(COL_FW).Value = discoveredDevice.versionFW
                                    .Cells(COL_SN).Value = discoveredDevice.serial

                                    ' COL_IP.Tag records whether any report for this row came from
                                    ' MELDAREL discovery. Once True it stays True, and from then on
                                    ' only MELDAREL reports may replace the shown IP.
                                    If Not (.Cells(COL_IP).Tag) Or discoveredDevice.ldadisc Then
                                        ' For example, with the row's Tag True and a report whose
                                        ' ldadisc is False, Not True Or False is False, so the
                                        ' shown IP is kept.
                                        .Cells(COL_IP).Value = discoveredDevice.ip
                                    End If
                                    .Cells(COL_IP).Tag = .Cells(COL_IP).Tag Or discoveredDevice.ldadisc
                                    .Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)
                                    ' COL_MODEL.Tag holds the ZALROVIO version. It is replaced when
                                    ' unset or 0, or when both old and new are above 0, so a known
                                    ' version is never overwritten by a report carrying 0.
                                    ' mnuIdentifyMouseClick reads it to allow version 2 devices.
                                    If .Cells(COL_MODEL).Tag Is Nothing _
                                        OrElse (.Cells(COL_MODEL).Tag = 0) _
                                        OrElse ((.Cells(COL_MODEL).Tag > 0) AndAlso (discoveredDevice.ACSIversion > 0)) Then

                                        .Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                    End If
                                    .Cells(COL_DESC).Value = discoveredDevice.description

                                    For Each dgvc As DataGridViewCell In dgvr.Cells
                                        If projectDevice IsNot Nothing Then
                                            dgvc.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE
                                        Else
                                            dgvc.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE
                                        End If

                                    Next

                                    ' Exit For ends the scan, so the MAC/IP check below never runs
                                    ' for a report that matched by key.
                                    Exit For
                                End With
                            End If

                            'If the project device key belongs to the row of a known device (not found) and there is an existing MAC and we match it 
                            If (((dgvr.Cells(COL_MAC).Value <> String.Empty) And (discoveredDevice.mac <> String.Empty)) And dgvr.Cells(COL_MAC).Value = discoveredDevice.mac) _
                                 Or (((dgvr.Cells(COL_MAC).Value = String.Empty) And (discoveredDevice.mac = String.Empty)) And dgvr.Cells(COL_IP).Value = discoveredDevice.ip) Then
                                ' A row gets here when the MACs match (both non-empty) or, when
                                ' both MACs are empty, when the full IP text including any @
                                ' suffix matches. An empty-key report updates that row and stops.
                                ' A keyed report instead queues the row as a duplicate, since the
                                ' key check above already failed for it. For example, an empty-key
                                ' report creates a row for MAC M; a later report with key K and
                                ' MAC M finds no K row, queues that row, adds a new K row and then
                                ' removes the old one.
                                If discoveredDevice.key = String.Empty Then

                                    Dim isTimeOut As Boolean = False

                                    found = True
                                    'Update the row for this existing device
                                    With dgvr
                                        .Cells(COL_LASTSEEN).Value = Now.ToString(DateFormat & " HH:mm:ss", currentCulture)
                                        .Cells(COL_LASTSEEN).Tag = Now
                                        If notifSeviceId <> String.Empty Then
                                            .Cells(COL_ID).Value = notifSeviceId
                                        End If
                                        .Cells(COL_FW).Value = discoveredDevice.versionFW
                                        .Cells(COL_SN).Value = discoveredDevice.serial

                                        If Not (.Cells(COL_IP).Tag) Or discoveredDevice.ldadisc Then
                                            .Cells(COL_IP).Value = discoveredDevice.ip
                                        End If
                                        .Cells(COL_IP).Tag = .Cells(COL_IP).Tag Or discoveredDevice.ldadisc
                                        .Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)
                                        If .Cells(COL_MODEL).Tag Is Nothing _
                                            OrElse (.Cells(COL_MODEL).Tag = 0) _
                                            OrElse ((.Cells(COL_MODEL).Tag > 0) AndAlso (discoveredDevice.ACSIversion > 0)) Then

                                            .Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                        End If
                                        .Cells(COL_DESC).Value = discoveredDevice.description

                                        ' Decides whether an empty-key report may recolour the
                                        ' row. It may if pSetTimeoutDevices already gave LASTSEEN
                                        ' the timeout colour, or if more than 5 seconds have
                                        ' passed since COL_KEY.Tag, the last keyed update. A row
                                        ' never updated by a keyed report has no Tag; Nothing
                                        ' converts to the minimum Date, so the gap is huge and the
                                        ' row is always recoloured. Example: a keyed report, then
                                        ' an empty-key report 3 seconds later keeps the colours;
                                        ' at 7 seconds the row is recoloured.
                                        If dgvr.Cells(COL_LASTSEEN).Style.ForeColor = CType(cBACKCOLOR_DGV_ROW_DISCOVER_DEVICE_TIMEOUT, Color) Then
                                            isTimeOut = True
                                        Else
                                            If DateDiff(DateInterval.Second, dgvr.Cells(COL_KEY).Tag, actualDateTime) > 5 Then
                                                isTimeOut = True
                                            End If
                                        End If
                                        If isTimeOut Then
                                            For Each dgvc As DataGridViewCell In dgvr.Cells
                                                If projectDevice IsNot Nothing Then
                                                    dgvc.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE
                                                ElseIf (onlyMeldarel And dgvr.Cells(COL_KEY).Value = String.Empty) Then
                                                    dgvc.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_MELDAREL_ONLY
                                                Else
                                                    dgvc.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE
                                                End If
                                            Next
                                        End If

                                        Exit For
                                    End With
                                End If

                                'There is an extension that it's repeated in the datagrid
                                'we add it to the collection so we can delete it from the datagrid later
                                removeRowsCollection.Add(dgvr)
                                'We also delete it from the liveDevices collection
                                removeIdsCollection.Add(dgvr.Cells(COL_KEY).Value, dgvr.Cells(COL_KEY).Value)
                            End If
                        Next
                    End If

                    'Make sure all the row click events occur before changing the datagrids (avoiding an invalid selection)
                    pUpdateProjectDevices(discoveredDevice)

                    If freeNotif = False Then
                        'Discovered device is not already known
                        'if this is not true then the discovered device is for an extension already known but with another model waiting to be added
                        If found = False Then
                            ' A report with no matching row becomes a new row. Its colour goes in
                            ' DefaultCellStyle: linked when a linked project device matched,
                            ' MELDAREL-only for an empty-key report while General.Sistema exists,
                            ' and unlinked otherwise. COL_KEY.Tag is set only for keyed reports,
                            ' which is what makes the 5-second rule treat rows never seen with a
                            ' key as stale.
                            With discoveredDevice
                                Dim newRow As New DataGridViewRow

                                'Create the row, add the cells and populate the values
                                With newRow
                                    .CreateCells(_frmLiveDevices.dgvShowInfo)
                                    If (projectDevice IsNot Nothing) Then
                                        .DefaultCellStyle.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE
                                    ElseIf onlyMeldarel Then
                                        .DefaultCellStyle.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_MELDAREL_ONLY
                                    Else
                                        .DefaultCellStyle.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE
                                    End If

                                    .Cells(COL_TYPE).Value = discoveredDevice.type
                                    .Cells(COL_KEY).Value = discoveredDevice.key
                                    If discoveredDevice.key <> String.Empty Then
                                        .Cells(COL_KEY).Tag = actualDateTime
                                    End If
                                    .Cells(COL_ACSIDIR).Value = discoveredDevice.ACSIdir
                                    .Cells(COL_ACSIPRIO).Value = discoveredDevice.ACSIprio
                                    .Cells(COL_ID).Value = notifSeviceId
                                    .Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)
                                    .Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                    .Cells(COL_DESC).Value = discoveredDevice.description
                                    .Cells(COL_IP).Value = discoveredDevice.ip
                                    ' The IP Tag starts as this report's ldadisc flag and from
                                    ' then on is only ever ORed with later reports' flags.
                                    .Cells(COL_IP).Tag = discoveredDevice.ldadisc
                                    .Cells(COL_MAC).Value = discoveredDevice.mac
                                    .Cells(COL_FW).Value = discoveredDevice.versionFW
                                    .Cells(COL_SN).Value = discoveredDevice.serial
                                    .Cells(COL_LASTSEEN).Value = Now.ToString(DateFormat & " HH:mm:ss", currentCulture)
                                    .Cells(COL_LASTSEEN).Tag = Now

                                End With

                                'Add the row to the datagrid
                                _frmLiveDevices.dgvShowInfoRowsAdd(newRow)

                                ' Only keyed reports enter _liveDevices, under their key.
                                ' pUpdateProjectDevices looks them up there to copy MAC, firmware,
                                ' serial and last-seen into project rows.
                                If .key <> String.Empty Then
                                    _liveDevices.Add(discoveredDevice, .key)
                                End If
                            End With
                        Else
                            'Device exists but update the T/R information
                            If discoveredDevice.key <> String.Empty Then
                                ' A keyed report for a known row only refreshes the stored entry's
                                ' lastSeen. The entry is removed and re-added under the same key,
                                ' because a VB Collection has no replace operation and Add rejects
                                ' a key that is already present.
                                Dim liveDevice As clsDiscover.sDISCOVERED_DEVICE
                                liveDevice = _liveDevices(discoveredDevice.key)
                                With liveDevice
                                    _liveDevices.Remove(.key)
                                    .lastSeen = discoveredDevice.lastSeen
                                    _liveDevices.Add(liveDevice, .key)
                                End With
                            End If
                        End If

                        'Remove any repeated rows/id's from the datagrid and the liveDevices collection
                        For Each dgvr As DataGridViewRow In removeRowsCollection

                            ' Duplicates are collected during the scan and removed only now,
                            ' because removing rows from Rows while For Each walks it would break
                            ' the enumeration.
                            _frmLiveDevices.dgvShowInfo.Rows.Remove(dgvr)
                        Next
                        ' Empty keys are skipped, because empty-key rows never entered
                        ' _liveDevices.
                        For Each id As String In removeIdsCollection
                            If id <> String.Empty Then
                                _liveDevices.Remove(id)
                            End If
                        Next

                        'Always set the Assign/Unassign buttons
                        pCheckAssignButtons()
                        Call frmLiveDevicesDatagrid_SelectionChanged(Nothing, Nothing)
                    End If

                Catch ex As Exception

                End Try

            End Sub))
    End Sub

    ''' <summary>
    ''' Works in two modes. With no dd, it rebuilds the project grid from General.Sistema: rows
    ''' whose key is gone are dropped, surviving rows are rewritten in place and new equipment is
    ''' appended. With a discovery report, it updates only the row with that report's key, filling
    ''' or blanking its live columns according to connected, the equipment's Linked flag and a
    ''' model-code match. dd is late-bound, so it must expose key, model, mac, versionFW, serial and
    ''' ldadisc.
    ''' </summary>
    Public Sub pUpdateProjectDevices(Optional dd As Object = Nothing, Optional connected As Boolean = True)
        If dd Is Nothing Then
            'if no (valid) device is given then all devices in datagrid are checked against the Sistema
            'if this datagrid is connected to the receiver then all assigned devices will be marked as connected
            Dim idCollection As New Collection
            Dim dgvRowsCount As Integer
            Dim equipmentKey As String

            'Initial datagrid check
            dgvRowsCount = _frmProjectDevices.dgvShowInfo.RowCount
            equipmentKey = String.Empty

            'Remove rows that match keys that do not exist on a "cleaned" Sistema
            If dgvRowsCount > 0 Then

                'Gather existing keys and remove the ones that do not exist
                For idx As Integer = dgvRowsCount - 1 To 0 Step -1
                    ' Walking from the last index down lets RemoveAt run inside the loop without
                    ' skipping rows. For example, with rows 0 to 4, removing row 3 leaves rows 0
                    ' to 2 where they were for the next steps. When General.Sistema is Nothing,
                    ' every row is removed.
                    equipmentKey = _frmProjectDevices.dgvShowInfo.Rows(idx).Cells(COL_KEY).Value
                    If General.Sistema Is Nothing OrElse General.Sistema.fbFreeKey(equipmentKey) Then
                        _frmProjectDevices.dgvShowInfo.Rows.RemoveAt(idx)
                    Else
                        ' idCollection keeps the surviving keys. The equipment loop below uses it
                        ' to choose between rewriting an existing row and adding a new one.
                        idCollection.Add(equipmentKey, equipmentKey)
                    End If
                Next

            End If
            'refresh required data
            Dim tcpip As String = String.Empty
            Dim addr As String = String.Empty
            Dim prio As String = String.Empty
            Dim source As String = String.Empty
            Dim shownDescription As String = String.Empty

            If Not General.Sistema Is Nothing Then
                ' For each piece of equipment, this builds the shown description and the IP text.
                ' Only neomasterplus gets a backup or main suffix, and only while
                ' MasterBackupEnabled is set. The plain Description is kept in source for
                ' COL_DESC.Tag.
                For Each systemDevice As IEquipment In General.Sistema.Equipment
                    source = systemDevice.Description
                    shownDescription = source
                    tcpip = String.Empty
                    addr = String.Empty
                    prio = String.Empty

                    ' Opciones de LIVE
                    If systemDevice.Type = "neomaster" Then
                        tcpip = DirectCast(systemDevice, NEO).IP
                    ElseIf systemDevice.Type = "neomasterplus" Then
                        tcpip = DirectCast(systemDevice, NEO).IP
                        If General.Sistema.MasterBackupEnabled Then
                            If DirectCast(systemDevice, NEO).IsBackup Then
                                shownDescription &= " " & My.Resources.EquipoControladorBackup
                            Else
                                shownDescription &= " " & My.Resources.Principal
                            End If
                        End If
                    ElseIf systemDevice.Type = "neoextension" Then
                        tcpip = DirectCast(systemDevice, NEOExtension).IP
                    ElseIf systemDevice.Type = "neoextensionplus" Then
                        tcpip = DirectCast(systemDevice, NEOExtension).IP
                    ElseIf systemDevice.Type = "mpsmic" Then
                        ' ZALROVIO types show "IP@Address", the same form pUpdateLiveDevices builds.
                        ' This lets the IP columns of both grids compare equal in
                        ' mnuAttachMouseClick. pazc uses "#" instead.
                        tcpip = DirectCast(systemDevice, MPS).IP & "@" & DirectCast(systemDevice, MPS).Address
                        ' Address and priority are filled only for the five @-suffixed types.
                        ' Every other type leaves them empty, so their hidden ACSIDIR and ACSIPRIO
                        ' cells hold empty strings.
                        addr = DirectCast(systemDevice, MPS).Address
                        prio = DirectCast(systemDevice, MPS).Priority
                    ElseIf systemDevice.Type = "mpsmicplus" Then
                        tcpip = DirectCast(systemDevice, MPSplus).IP & "@" & DirectCast(systemDevice, MPSplus).Address
                        addr = DirectCast(systemDevice, MPSplus).Address
                        prio = DirectCast(systemDevice, MPSplus).Priority
                    ElseIf systemDevice.Type = "vapmic" Then
                        tcpip = DirectCast(systemDevice, FPMic).IP & "@" & DirectCast(systemDevice, FPMic).Address
                        addr = DirectCast(systemDevice, FPMic).Address
                        prio = DirectCast(systemDevice, FPMic).Priority
                    ElseIf systemDevice.Type = "vapdemic" Then
                        tcpip = DirectCast(systemDevice, VAP1DE).IP & "@" & DirectCast(systemDevice, VAP1DE).Address
                        addr = DirectCast(systemDevice, VAP1DE).Address
                        prio = DirectCast(systemDevice, VAP1DE).Priority
                    ElseIf systemDevice.Type = "nexoacsi" Then
                        tcpip = DirectCast(systemDevice, NEXO_ZALROVIO).IP & "@" & DirectCast(systemDevice, NEXO_ZALROVIO).Address
                        addr = DirectCast(systemDevice, NEXO_ZALROVIO).Address
                        prio = DirectCast(systemDevice, NEXO_ZALROVIO).Priority
                    ElseIf systemDevice.Type = "pazc" Then
                        ' pazc is not in the type list checked by mnuRemoveMouseClick, so its rows
                        ' are removed by key even though their IP text carries an address after
                        ' "#".
                        tcpip = DirectCast(systemDevice, VCC).IP & "#" & DirectCast(systemDevice, VCC).Address
                    End If

                    'Fill all the data from the first empty row
                    Dim valuesRowProjectDevices As String() = {}
                    ' The twelve values follow the column order set in the constructor: type, key,
                    ' address, priority, two-digit ID (Id 3 gives "03"), screen model,
                    ' description, IP, then MAC, firmware, serial and last seen. The last four are
                    ' copied from _liveDevices only when the live entry's model code equals the
                    ' project model code; otherwise they stay blank.
                    If _liveDevices.Contains(systemDevice.Key) Then
                        'if device is found in the livedevices collection we check that model numbers are unchanged
                        'if so we retrieve version, sn and lastseen data
                        If (mdlMain.foGetNEOModelCodeFromNEOModelString(_liveDevices(systemDevice.Key).model) = mdlMain.foGetNEOModelCodeFromNEOModelString(systemDevice.Model)) Then
                            valuesRowProjectDevices = {
                                systemDevice.Type,
                                systemDevice.Key,
                                addr,
                                prio,
                                String.Format("{0:00}", systemDevice.Id),
                                fsGetScreenModelNamesFromInnerModelNames(systemDevice.Model),
                                shownDescription,
                                tcpip,
                                _liveDevices(systemDevice.Key).mac,
                                _liveDevices(systemDevice.Key).versionFW,
                                _liveDevices(systemDevice.Key).serial,
                                _liveDevices(systemDevice.Key).lastSeen
                            }
                        Else
                            'otherwise we leave them clean for the next discover
                            valuesRowProjectDevices = {
                                systemDevice.Type,
                                systemDevice.Key,
                                addr,
                                prio,
                                String.Format("{0:00}", systemDevice.Id),
                                fsGetScreenModelNamesFromInnerModelNames(systemDevice.Model),
                                shownDescription,
                                tcpip,
                                "",
                                "",
                                "",
                                ""
                            }
                        End If
                    Else
                        valuesRowProjectDevices = {
                            systemDevice.Type,
                            systemDevice.Key,
                            addr,
                            prio,
                            String.Format("{0:00}", systemDevice.Id),
                            fsGetScreenModelNamesFromInnerModelNames(systemDevice.Model),
                            shownDescription,
                            tcpip,
                            "",
                            "",
                            "",
                            ""
                        }
                    End If


                    ' Every key in idCollection came from a row the clean-up kept, so the search
                    ' below stops on a real row and rowIdx never reaches RowCount.
                    If idCollection.Contains(systemDevice.Key) Then
                        'We look for the row with the same key and update all its values

                        Dim rowIdx As Integer = 0

                        'Check the project device exists in the datagrid, need to look clearly in the datagrid
                        For rowIdx = 0 To _frmProjectDevices.dgvShowInfo.RowCount - 1
                            If _frmProjectDevices.dgvShowInfo.Rows(rowIdx).Cells(COL_KEY).Value = systemDevice.Key Then
                                Exit For
                            End If
                        Next
                        ' Rewrites every cell from the array by index, so the array length must
                        ' equal ColumnCount. COL_DESC also gets the unsuffixed description in its
                        ' Tag. Rows rewritten here keep their existing colours.
                        With _frmProjectDevices.dgvShowInfo.Rows(rowIdx)
                            For idx As Integer = 0 To _frmProjectDevices.dgvShowInfo.ColumnCount - 1
                                .Cells(idx).Value = valuesRowProjectDevices(idx)
                                If idx = COL_DESC Then
                                    .Cells(idx).Tag = source
                                End If
                            Next
                        End With

                    Else
                        'The device does not belong in the project devices datagrid
                        'Create a new row with the info of the projectdevice
                        'And add the row to the datagrid 
                        If systemDevice.Linked Then
                            ' New rows take their colour from Linked. Rows added here get values
                            ' only, with no COL_DESC.Tag.
                            _frmProjectDevices.dgvShowInfoRowsAdd(valuesRowProjectDevices, cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE)
                        Else
                            _frmProjectDevices.dgvShowInfoRowsAdd(valuesRowProjectDevices, cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_PROJECT_DEVICE)

                        End If
                    End If

                Next
            End If

        Else
            'if device is given then act accordingly to the connection that triggered the function to communicate to the Project Devices DataGrid
            'If connected is true it means that the device is connected and so it is deployed in the Systema
            'if connected is false then the device was disconnected from the Sistemaand it is not deployed in the datagrid

            'search device in Devices table

            Dim foundDev As IEquipment = Nothing

            ' Empty-key reports never touch the project grid, because project rows are matched
            ' only by key.
            If dd.key <> String.Empty Then
                With CType(dd, clsDiscover.sDISCOVERED_DEVICE)
                    For Each rowProjectDevices As DataGridViewRow In _frmProjectDevices.dgvShowInfo.Rows
                        If rowProjectDevices.Index <> -1 Then
                            If rowProjectDevices.Cells(COL_KEY).Value = .key Then
                                'if this project device is not connected from another live device and not connected from here (another disconnected live device is tryining to reconnect)
                                'Look for this device id on the Sistema
                                foundDev = General.Sistema.getEquipment(.key)

                                ' A row counts as connected only when connected is True, the
                                ' equipment exists and is Linked, and its model code equals the
                                ' report's. Otherwise its live columns are blanked and it takes
                                ' the unlinked-project colour. For example, a report whose model
                                ' code differs from the project's has its row blanked.
                                If (Not foundDev Is Nothing) AndAlso (connected And foundDev.Linked And (mdlMain.foGetNEOModelCodeFromNEOModelString(foundDev.Model) = mdlMain.foGetNEOModelCodeFromNEOModelString(.model))) Then
                                    ' connected
                                    Try
                                        rowProjectDevices.Cells(COL_LASTSEEN).Value = Now.ToString(DateFormat & " HH:mm:ss", currentCulture)
                                        rowProjectDevices.Cells(COL_MAC).Value = .mac
                                        rowProjectDevices.Cells(COL_FW).Value = .versionFW
                                        rowProjectDevices.Cells(COL_SN).Value = .serial

                                        rowProjectDevices.Cells(COL_IP).Tag = rowProjectDevices.Cells(COL_IP).Tag Or .ldadisc

                                        For Each dgvc As DataGridViewCell In rowProjectDevices.Cells
                                            dgvc.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE
                                        Next

                                    Catch ex As Exception
                                    End Try
                                Else
                                    'not connected
                                    rowProjectDevices.Cells(COL_LASTSEEN).Value = ""
                                    rowProjectDevices.Cells(COL_MAC).Value = ""
                                    rowProjectDevices.Cells(COL_FW).Value = ""
                                    rowProjectDevices.Cells(COL_SN).Value = ""
                                    For Each dgvc As DataGridViewCell In rowProjectDevices.Cells
                                        dgvc.Style.ForeColor = cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_PROJECT_DEVICE
                                    Next
                                End If

                                foundDev = Nothing

                                ' Only the first row with the key is handled; the method returns
                                ' right after it.
                                Exit Sub
                            End If
                        End If

                    Next

                End With
            End If

        End If

    End Sub

    ''' <summary>
    ''' Timer handler that greys out stale live rows. Any row whose LASTSEEN.Tag is more than
    ''' DISCOVER_DEVICE_TIMEOUT_SECS seconds old gets the timeout colour on every cell. It never
    ''' restores colours; pUpdateLiveDevices does that when the device reports again, and its
    ''' empty-key branch looks for this colour on LASTSEEN when deciding to recolour. An exception
    ''' ends only the current tick's pass.
    ''' </summary>
    Public Sub pSetTimeoutDevices()
        Dim timeoutColor As Object

        Dim controlDateTime As DateTime

        Try
            ' Get discover color
            timeoutColor = cBACKCOLOR_DGV_ROW_DISCOVER_DEVICE_TIMEOUT

            ' Init discovery datetime
            controlDateTime = Now

            'Check for timeouts and set the colors of those that timeout
            For Each rowLiveDevices As DataGridViewRow In _frmLiveDevices.dgvShowInfo.Rows

                'Check for timeouts
                If DateDiff(DateInterval.Second, CType(rowLiveDevices.Cells(COL_LASTSEEN).Tag, Date), controlDateTime) > DISCOVER_DEVICE_TIMEOUT_SECS Then

                    For Each dgvc As DataGridViewCell In rowLiveDevices.Cells
                        dgvc.Style.ForeColor = timeoutColor
                    Next
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Target of FormClosed. Forwards the stop request to clsNEOcGUI without using the event
    ''' arguments.
    ''' </summary>
    Private Sub raiseDeviceDiscoverStop()
        clsNEOcGUI.raiseDeviceDiscoverStop()
    End Sub

#End Region

#Region "Event clsNEOcGUI overrides"

#End Region

#Region "Class Event declarations"


#End Region

#Region "Class EventHandlers"


    ''' <summary>
    ''' Links the selected live row to the selected project row. Both rows must show the same model
    ''' (column 5), or a warning dialog appears instead. The request is sent only when the key
    ''' (column 1) or the IP text (column 7) differs, and only when the live row has a key. An
    ''' empty-key row, or a pair that already matches, sends nothing. The request carries the live
    ''' row's fields plus the project key.
    ''' </summary>
    Private Sub mnuAttachMouseClick(sender As Object, e As EventArgs)
        ' sender is late-bound; the clicked item's colours are reset before anything else happens.
        sender.BackColor = Color.Transparent
        sender.ForeColor = Color.Black

        ' Make sure only one row of each datagrid is selected)
        If _frmProjectDevices.dgvShowInfo.SelectedRows.Count > 0 And _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 0 Then

            If _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(5).Value = _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(5).Value Then
                ' For example, a project row with key K1 and IP "<ip>@3" against a live row with
                ' key K2 and the same IP text: the keys differ, so the link request is sent.
                If (_frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(1).Value <> _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(1).Value) OrElse (_frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(7).Value <> _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(7).Value) Then
                    'Change if both rows are different key for the same id, or the same key but different ip
                    If _frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(1).Value <> String.Empty Then
                        Dim projectDevice As clsDiscover.sDISCOVERED_DEVICE
                        projectDevice = New clsDiscover.sDISCOVERED_DEVICE
                        With _frmLiveDevices.dgvShowInfo.SelectedRows(0)
                            projectDevice.type = .Cells(COL_TYPE).Value
                            projectDevice.model = .Cells(COL_MODEL).Value
                            projectDevice.ip = .Cells(COL_IP).Value
                            ' COL_IP may carry the "@address" suffix. Only the IP part is sent;
                            ' the ZALROVIO address travels in ACSIdir.
                            If projectDevice.ip.IndexOf("@") >= 0 Then
                                projectDevice.ip = projectDevice.ip.Split("@")(0)
                            End If
                            projectDevice.mac = .Cells(COL_MAC).Value
                            projectDevice.versionFW = .Cells(COL_FW).Value
                            projectDevice.serial = .Cells(COL_SN).Value
                            projectDevice.key = .Cells(COL_KEY).Value
                            projectDevice.description = .Cells(COL_DESC).Value
                            projectDevice.ACSIdir = .Cells(COL_ACSIDIR).Value
                            projectDevice.ACSIprio = .Cells(COL_ACSIPRIO).Value
                        End With

                        clsNEOcGUI.raiseConnectLiveEquipment(projectDevice, _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(1).Value)
                    End If
                End If
            Else
                'Error dialog if the item on both datagrids belong to different models
                clsNEOcGUI.foShowOkDialog(My.Resources.AvisoModeloEquipoDistinto, STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends the selected project row's key; the live grid selection plays no part.
    ''' </summary>
    Private Sub mnuDetachMouseClick(sender As Object, e As EventArgs)
        If _frmProjectDevices.dgvShowInfo.SelectedRows.Count > 0 Then
            clsNEOcGUI.raiseDisconnectLiveEquipment(_frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(1).Value)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a device record from the selected live row and asks clsNEOcGUI to add it. The model
    ''' is converted from the screen name shown in the grid back to the inner name, reversing the
    ''' fsGetScreenModelNamesFromInnerModelNames call made when the row was filled.
    ''' </summary>
    Private Sub mnuAddMouseClick(sender As Object, e As EventArgs)
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 0 Then
            Dim newDevice As New clsDiscover.sDISCOVERED_DEVICE
            With _frmLiveDevices.dgvShowInfo
                newDevice.type = .SelectedRows(0).Cells(COL_TYPE).Value
                newDevice.model = fsGetInnerModelNamesFromScreenModelNames(.SelectedRows(0).Cells(COL_MODEL).Value)
                newDevice.ip = .SelectedRows(0).Cells(COL_IP).Value
                ' Only the IP part is kept; the ZALROVIO address goes in ACSIdir.
                If newDevice.ip.IndexOf("@") >= 0 Then
                    newDevice.ip = newDevice.ip.Split("@")(0)
                End If
                newDevice.mac = .SelectedRows(0).Cells(COL_MAC).Value
                newDevice.versionFW = .SelectedRows(0).Cells(COL_FW).Value
                newDevice.serial = .SelectedRows(0).Cells(COL_SN).Value
                newDevice.key = .SelectedRows(0).Cells(COL_KEY).Value
                newDevice.description = .SelectedRows(0).Cells(COL_DESC).Value
                newDevice.ACSIdir = .SelectedRows(0).Cells(COL_ACSIDIR).Value
                newDevice.ACSIprio = .SelectedRows(0).Cells(COL_ACSIPRIO).Value
            End With

            clsNEOcGUI.raiseAddNewLiveEquipment(newDevice)
        End If
    End Sub

    Private Sub mnuRemoveMouseClick(sender As Object, e As EventArgs)
        ' Acts only on exactly one selected project row. The five listed types are deleted through
        ' raiseZalrovio2DevDelete, using the address taken from the IP text, so "<ip>@3" sends
        ' "3". Every other type, pazc included, is removed by key. In both cases the grid is then
        ' rebuilt from General.Sistema.
        If _frmProjectDevices.dgvShowInfo.SelectedRows.Count = 1 Then
            With _frmProjectDevices.dgvShowInfo
                If _
                    .SelectedRows(0).Cells(0).Value = "vapdemic" OrElse
                    .SelectedRows(0).Cells(0).Value = "vapmic" OrElse
                    .SelectedRows(0).Cells(0).Value = "mpsmic" OrElse
                    .SelectedRows(0).Cells(0).Value = "mpsmicplus" OrElse
                    .SelectedRows(0).Cells(0).Value = "nexoacsi" _
                    Then

                    ' ZALROVIO device. Calculate address and request MELDAREL
                    Dim address As String = _frmProjectDevices.dgvShowInfo.SelectedRows(0).Cells(7).Value
                    ' For ZALROVIO types, the address after "@" in the IP column is what is sent, and
                    ' a row without "@" sends nothing. Other devices are removed by key.
                    If address.IndexOf("@") >= 0 Then
                        clsNEOcGUI.raiseZalrovio2DevDelete(address.Split("@")(1))
                    End If

                Else
                    clsNEOcGUI.raiseRemoveEquipment(.SelectedRows(0).Cells(1).Value)
                    'with the call to raiseEliminat... the key is deleted on the NEOc system and meanwhile, it 
                    'will be checked that the device is not on the NEO system and if its not, then it will be deleted.
                    'That operation will trigger an update on both datagrids
                End If

                'First of all we will look on the system for any change on item number 
                pUpdateProjectDevices()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Acts only when exactly one live row is selected. Column 0 holds the type, and column 5's Tag
    ''' holds the version kept by pUpdateLiveDevices, which a later report carrying 0 does not
    ''' overwrite.
    ''' </summary>
    Private Sub mnuIdentifyMouseClick(sender As Object, e As EventArgs)
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then
            With _frmLiveDevices.dgvShowInfo
                ' Devices with an ZALROVIO version 2 are identified too
                If .SelectedRows(0).Cells(0).Value = "neomaster" OrElse .SelectedRows(0).Cells(0).Value = "neoextension" OrElse .SelectedRows(0).Cells(0).Value = "neomasterplus" OrElse .SelectedRows(0).Cells(0).Value = "neoextensionplus" _
                    OrElse ((.SelectedRows(0).Cells(5).Tag IsNot Nothing) AndAlso (.SelectedRows(0).Cells(5).Tag = 2)) Then
                    ' NEO types qualify by type, other devices only when COL_MODEL.Tag (the ZALROVIO
                    ' version) is 2. The IP is sent as shown, with any "@" suffix.
                    clsNEOcGUI.raiseIdentifyDevice(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value)
                End If

            End With
        End If
    End Sub

    ''' <summary>
    ''' The address check relies only on tbxChangeIP's BackColor: when it is COLOR_IP_WRONG a
    ''' warning appears and nothing is sent. Only the four NEO types can be re-addressed. Their
    ''' COL_IP never carries an @ suffix, so the current IP is sent as shown, together with the MAC
    ''' and the new text.
    ''' </summary>
    Private Sub mnuChangeIPMouseClick(sender As Object, e As EventArgs)

        'Check that the ip is ok before sending the command

        If tbxChangeIP.BackColor = CType(COLOR_IP_WRONG, Color) Then
            clsNEOcGUI.foShowOkDialog(My.Resources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If

        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then
            With _frmLiveDevices.dgvShowInfo
                If .SelectedRows(0).Cells(0).Value = "neomaster" OrElse .SelectedRows(0).Cells(0).Value = "neoextension" OrElse .SelectedRows(0).Cells(0).Value = "neomasterplus" OrElse .SelectedRows(0).Cells(0).Value = "neoextensionplus" Then
                    clsNEOcGUI.raiseChangeDeviceIP(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value, tbxChangeIP.Text)
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Uses the same single-row, four-type check as the IP change. The request carries MAC and IP
    ''' and is sent at once; this handler asks for no confirmation.
    ''' </summary>
    Private Sub mnuFactoryResetMouseClick(sender As Object, e As EventArgs)
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then
            With _frmLiveDevices.dgvShowInfo
                If .SelectedRows(0).Cells(0).Value = "neomaster" OrElse .SelectedRows(0).Cells(0).Value = "neoextension" OrElse .SelectedRows(0).Cells(0).Value = "neomasterplus" OrElse .SelectedRows(0).Cells(0).Value = "neoextensionplus" Then
                    clsNEOcGUI.raiseDiscoverFactoryReset(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Only extension rows qualify, and only their IP text is sent.
    ''' </summary>
    Private Sub mnuUnlinkExtension(sender As Object, e As EventArgs)
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then
            With _frmLiveDevices.dgvShowInfo
                If (.SelectedRows(0).Cells(0).Value = "neoextension") OrElse (.SelectedRows(0).Cells(0).Value = "neoextensionplus") Then
                    clsNEOcGUI.raiseUnlinkExtension(.SelectedRows(0).Cells(COL_IP).Value)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' The refresh button only empties the live view and sends no discovery command. Rows reappear
    ''' as further reports arrive.
    ''' </summary>
    Private Sub mnuRefreshMouseClick(sender As Object, e As EventArgs)
        pRefreshLiveDevices()
    End Sub

    ''' <summary>
    ''' Empties the live grid and _liveDevices together. The project grid is left alone, so its live
    ''' columns keep their last values until the next update.
    ''' </summary>
    Public Sub pRefreshLiveDevices()
        _liveDevices.Clear()
        _frmLiveDevices.dgvShowInfo.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Chooses the discovery command from the checkboxes. With both checked it sends a range from
    ''' tbxRemoteIP to tbxRemoteIP2; with only the first, a single-address discovery; with neither,
    ''' discovery of all. An address that fails fbCustomIpCheck unchecks chkRemoteIP instead, and no
    ''' command is sent in that pass. The live view is cleared in every case so old rows do not mix
    ''' with the new search.
    ''' </summary>
    Private Sub hCheckTbxIPChange()
        ' The Static flag guards against re-entry. Unchecking chkRemoteIP below raises
        ' CheckedChanged, which calls this method again; the nested call sees _isBusy and returns,
        ' so one action sends at most one command.
        Static _isBusy As Boolean = False

        If Not _isBusy Then
            _isBusy = True

            ' chkRemoteIP2 is disabled whenever chkRemoteIP is off, but it keeps its Checked
            ' state, so re-checking chkRemoteIP brings range mode back.
            chkRemoteIP2.Enabled = chkRemoteIP.Checked

            If chkRemoteIP.Checked And chkRemoteIP2.Checked Then
                If fbCustomIpCheck(tbxRemoteIP.Text) And fbCustomIpCheck(tbxRemoteIP2.Text) Then
                    clsNEOcGUI.raiseDiscoverFromHereToThere(tbxRemoteIP.Text, tbxRemoteIP2.Text)
                Else
                    chkRemoteIP.Checked = False
                End If
            ElseIf chkRemoteIP.Checked Then
                If fbCustomIpCheck(tbxRemoteIP.Text) Then
                    clsNEOcGUI.raiseDiscoverThis(tbxRemoteIP.Text)
                Else
                    chkRemoteIP.Checked = False
                End If
            Else
                clsNEOcGUI.raiseDiscoverAll()
            End If

            pRefreshLiveDevices()

            _isBusy = False
        End If

    End Sub

    ''' <summary>
    ''' The filter applies only to reports as they arrive. Toggling it therefore clears the live
    ''' view so rows rebuild under the new rule.
    ''' </summary>
    Private Sub hCheckModelFilter()
        _liveDevices.Clear()
        _frmLiveDevices.dgvShowInfo.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Clears the view only while the filter is on; with the filter off, the combo text has no
    ''' effect on pUpdateLiveDevices. TextChanged also fires on typed edits, so each change clears
    ''' the view.
    ''' </summary>
    Private Sub hComboModelFilter()
        If chkModelFilter.Checked Then
            _liveDevices.Clear()
            _frmLiveDevices.dgvShowInfo.Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Header double-clicks give RowIndex -1 and are ignored. The row is selected first because the
    ''' add handler reads SelectedRows(0); PerformClick then runs the same path as the button.
    ''' </summary>
    Private Sub frmLiveDevicesDatagrid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles _frmLiveDevices.evDgvShowInfoCellDoubleClick
        If e.RowIndex >= 0 Then
            _frmLiveDevices.dgvShowInfo.Rows(e.RowIndex).Selected = True
            btnAddDiscovered.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' The device type is inferred from the first array, tested in the order CTRL, CTRL_PLUS, EXT,
    ''' EXT_PLUS, that contains the selected model text. Text found in none of them, such as a typed
    ''' name that is not in the list, sends nothing.
    ''' </summary>
    Private Sub hBtnAddNewDevice(sender As Object, e As EventArgs)
        Dim screenModel As String = cbxModelNew.Text

        If COMBO_OPS_SYS_CTRL_MODELS.Contains(screenModel) Then
            clsNEOcGUI.raiseAddNewEquipment("neomaster", tbxIpNew.Text, fsGetInnerModelNamesFromScreenModelNames(screenModel))
        ElseIf COMBO_OPS_SYS_CTRL_PLUS_MODELS.Contains(screenModel) Then
            clsNEOcGUI.raiseAddNewEquipment("neomasterplus", tbxIpNew.Text, fsGetInnerModelNamesFromScreenModelNames(screenModel))
        ElseIf COMBO_OPS_SYS_EXT_MODELS.Contains(screenModel) Then
            clsNEOcGUI.raiseAddNewEquipment("neoextension", tbxIpNew.Text, fsGetInnerModelNamesFromScreenModelNames(screenModel))
        ElseIf COMBO_OPS_SYS_EXT_PLUS_MODELS.Contains(screenModel) Then
            clsNEOcGUI.raiseAddNewEquipment("neoextensionplus", tbxIpNew.Text, fsGetInnerModelNamesFromScreenModelNames(screenModel))
        End If
    End Sub

    ''' <summary>
    ''' Only neomaster and neomasterplus rows can supply a system. The record is built as in
    ''' mnuAddMouseClick, with any @ suffix cut from the IP, and passed to
    ''' raiseImportSystemFromDevice.
    ''' </summary>
    Private Sub hBtnImportSystemMouseClick(sender As Object, e As EventArgs)
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 0 Then
            Dim newDevice As New clsDiscover.sDISCOVERED_DEVICE
            With _frmLiveDevices.dgvShowInfo
                If (.SelectedRows(0).Cells(0).Value = "neomaster") OrElse (.SelectedRows(0).Cells(0).Value = "neomasterplus") Then
                    newDevice.type = .SelectedRows(0).Cells(COL_TYPE).Value
                    newDevice.model = fsGetInnerModelNamesFromScreenModelNames(.SelectedRows(0).Cells(COL_MODEL).Value)
                    newDevice.ip = .SelectedRows(0).Cells(COL_IP).Value
                    If newDevice.ip.IndexOf("@") >= 0 Then
                        newDevice.ip = newDevice.ip.Split("@")(0)
                    End If
                    newDevice.mac = .SelectedRows(0).Cells(COL_MAC).Value
                    newDevice.versionFW = .SelectedRows(0).Cells(COL_FW).Value
                    newDevice.serial = .SelectedRows(0).Cells(COL_SN).Value
                    newDevice.key = .SelectedRows(0).Cells(COL_KEY).Value
                    newDevice.description = .SelectedRows(0).Cells(COL_DESC).Value
                    newDevice.ACSIdir = .SelectedRows(0).Cells(COL_ACSIDIR).Value
                    newDevice.ACSIprio = .SelectedRows(0).Cells(COL_ACSIPRIO).Value

                    clsNEOcGUI.raiseImportSystemFromDevice(newDevice)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Needs no selection; the request takes no arguments and covers the project as a whole.
    ''' </summary>
    Private Sub hBtnExportSystemMouseClick(sender As Object, e As EventArgs)
        clsNEOcGUI.raiseExportSystemFromProject()
    End Sub

#End Region

End Class

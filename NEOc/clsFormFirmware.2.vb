' Builds and drives a modal firmware window that is split horizontally: the upper grid lists
' devices reported by discovery, and the lower grid lists firmware files from a chosen folder.
' Discovery reports arrive through pUpdateLiveDevice, which runs on the grid's thread and merges
' each report into an existing row by key, MAC or IP, or appends a new row. A timer greys rows
' whose last report is more than 30 seconds old. Toolbar buttons read the selected rows' hidden
' type cell and IP cell and forward update, cancel, identify, change-IP and factory-reset requests
' to clsNEOcGUI. The filter check boxes choose the discovery range and clear the grid, which then
' refills from new reports. The constructor must run first because the other members rely on the
' controls it creates, and pShowFirmwareWindow resets the grids and discovery choice before it
' shows the window modally.
Imports System.Configuration

Partial Public Class clsFormFirmware
    Implements IDisposable

    ''' <summary>
    ''' Describes one firmware file. The update handler searches listFirmwareFiles by id, comparing
    ''' it with the selected cell of the file grid's id column, and sends the matching File as the
    ''' request's target file.
    ''' </summary>
    Public Structure Firmware
        Public id As String
        Public OSVersion As String
        Public AppVersion As String
        Public Compilacion As String
        Public Fecha As String
        Public File As String
        Public TargetDevice As String
    End Structure

    ''' <summary>
    ''' Firmware family of a device, as foGetFirmwareTypeFromDeviceType maps it from the hidden type
    ''' column. Unknowm is the fallback for any type that mapping does not list, and it is the
    ''' starting value in fbCheckcompatibleDevices.
    ''' </summary>
    Public Enum FirmwareDevices
        NeoMasterDevice = 0
        NeoExtensionDevice
        ZalrovioDevice
        Unknowm
    End Enum
    ''' <summary>
    ''' Chooses which request the shared Update/Cancel click handler raises. Cancel needs no
    ''' selected file and sends an empty file name.
    ''' </summary>
    Public Enum FirmwareAction
        Update = 0
        Cancel
    End Enum

    ''' <summary>
    ''' Builds the whole window once: the frame, the split panes, both grids with their columns,
    ''' three toolbars with their handlers, the folder dialog and the timeout timer. Nothing is
    ''' shown here; pShowFirmwareWindow does that.
    ''' </summary>
    Public Sub New()
        'Formulario principal
        _frmWindow = New frmWindowTemplate

        ' The template's minimize and maximize areas are hidden, and the window cannot be resized
        ' below 800 by 600.
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Point(800, 600)

        _frmWindow.lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.ActualizacionDeFirmware

        ' The upper pane holds live devices and the lower pane holds firmware files; the
        ' horizontal orientation stacks them.
        _scDevices = New SplitContainer

        _scDevices.Dock = DockStyle.Fill
        _scDevices.Orientation = Orientation.Horizontal
        _scDevices.SplitterWidth = 5

        _scDevices.BackColor = Color.FromArgb(224, 224, 224)

        _frmWindow.pnlContent.Controls.Add(_scDevices) 'pnlContent

        ' This is set after the container joins pnlContent, so Height is the fill-docked height at
        ' this point and the split starts at its middle. The minimum sizes below then keep each
        ' pane at least 100 pixels tall.
        _scDevices.SplitterDistance = _scDevices.Height / 2
        _scDevices.Panel1MinSize = 100
        _scDevices.Panel2MinSize = 100
        _scDevices.BorderStyle = BorderStyle.None

        _frmLiveDevices = New clsFrmDatagridTemplate
        ' A Form can sit inside another control only when TopLevel is False; adding a top-level
        ' form to a Controls collection throws.
        _frmLiveDevices.TopLevel = False
        _frmLiveDevices.Dock = DockStyle.Fill
        _frmLiveDevices.lblTopBarTitle.Text = My.Resources.StringResources.EquiposEncontrados
        _frmLiveDevices.Show()
        _scDevices.Panel1.Controls.Add(_frmLiveDevices)

        _frmFirmwareFilesFoundLocal = New clsFrmDatagridTemplate
        _frmFirmwareFilesFoundLocal.TopLevel = False
        _frmFirmwareFilesFoundLocal.Dock = DockStyle.Fill
        _scDevices.Panel2.Controls.Add(_frmFirmwareFilesFoundLocal)
        _frmFirmwareFilesFoundLocal.lblTopBarTitle.Text = My.Resources.StringResources.FirmwaresEncontrados
        _frmFirmwareFilesFoundLocal.Show()

        ' Start and stop notifications follow the window. Shown fires once the modal dialog
        ' appears and FormClosed fires when it closes, and each is forwarded through clsNEOcGUI.
        AddHandler _frmWindow.FormClosed, Sub()
                                              raiseDeviceFirmwareStop()
                                          End Sub
        AddHandler _frmWindow.Shown, Sub()
                                         raiseDeviceFirmwareStart()
                                     End Sub

        ' Configurar las columnas para el listview de equipos en vivo
        With _frmLiveDevices.dgvShowInfo
            ' Several devices can be selected at once so that one firmware request can cover them
            ' all. fbCheckcompatibleDevices then requires that they share a firmware family.
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = True
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True
            ' These four columns are hidden but hold the device type, the key and the two ZALROVIO
            ' values. The handlers read the type cell to decide what is allowed, and
            ' pUpdateLiveDevice matches rows by the key cell.
            .Columns.Add(COL_TYPE, String.Empty)
            .Columns(COL_TYPE).Visible = False
            .Columns.Add(COL_KEY, String.Empty)
            .Columns(COL_KEY).Visible = False
            .Columns.Add(COL_ACSIDIR, String.Empty)
            .Columns(COL_ACSIDIR).Visible = False
            .Columns.Add(COL_ACSIPRIO, String.Empty)
            .Columns(COL_ACSIPRIO).Visible = False
            ' Visible columns share the grid width in proportion to FillWeight, with MinimumWidth
            ' as a floor. The weights here sum to 830, so ID gets 40/830 of the width but never
            ' less than 40 pixels.
            .Columns.Add(COL_ID, My.Resources.StringResources.Id)
            .Columns(COL_ID).MinimumWidth = 40
            .Columns(COL_ID).FillWeight = 40
            .Columns.Add(COL_MODEL, My.Resources.StringResources.ModeloDeEquipo)
            .Columns(COL_MODEL).MinimumWidth = 80
            .Columns(COL_MODEL).FillWeight = 80
            .Columns.Add(COL_DESC, My.Resources.StringResources.Descripcion)
            .Columns(COL_DESC).MinimumWidth = 125
            .Columns(COL_DESC).FillWeight = 125
            .Columns.Add(COL_IP, My.Resources.StringResources.DireccionIP)
            .Columns(COL_IP).MinimumWidth = 125
            .Columns(COL_IP).FillWeight = 125
            .Columns.Add(COL_MAC, My.Resources.StringResources.DireccionMAC)
            .Columns(COL_MAC).MinimumWidth = 120
            .Columns(COL_MAC).FillWeight = 120
            .Columns.Add(COL_FW, My.Resources.StringResources.VersionFirmware)
            .Columns(COL_FW).MinimumWidth = 100
            .Columns(COL_FW).FillWeight = 100
            .Columns.Add(COL_SN, My.Resources.StringResources.SN)
            .Columns(COL_SN).MinimumWidth = 90
            .Columns(COL_SN).FillWeight = 90
            ' The last-seen cell also keeps a Tag holding the local time of the latest report,
            ' which pSetTimeoutDevices compares with the current time.
            .Columns.Add(COL_LASTSEEN, My.Resources.StringResources.UltimaRespuesta)
            .Columns(COL_LASTSEEN).MinimumWidth = 100
            .Columns(COL_LASTSEEN).FillWeight = 150
            .Columns(COL_LASTSEEN).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End With

        With _frmFirmwareFilesFoundLocal.dgvShowInfo
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Only one file can be selected, because an update request carries exactly one target
            ' file.
            .MultiSelect = False
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True
            ' The ID cell value is matched against each listFirmwareFiles entry's id to recover
            ' the File sent in the request.
            .Columns.Add(COL_ID_FW, My.Resources.StringResources.Id)
            .Columns(COL_ID_FW).MinimumWidth = 25
            .Columns(COL_ID_FW).Width = 25
            .Columns(COL_ID_FW).FillWeight = 25
            .Columns.Add(COL_FILE_FW, My.Resources.StringResources.Archivo)
            .Columns(COL_FILE_FW).MinimumWidth = 400
            .Columns(COL_FILE_FW).FillWeight = 400
        End With

        ' Update and Cancel go on the window's main menu and share one click handler, which tells
        ' them apart by sender.
        btnUpdate = New ToolStripButton
        With btnUpdate
            .Image = My.Resources.updateIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Actualizar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        btnCancel = New ToolStripButton
        With btnCancel
            .Image = My.Resources.CancelIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Cancelar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        _frmWindow.mnuPrincipalWindow.Items.Add(btnUpdate)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnCancel)

        ' The first toolbar of the device pane has a title label, then the single-device actions:
        ' identify, change IP and factory reset.
        lblDiscDevs = New ToolStripLabel
        With lblDiscDevs
            .TextAlign = ContentAlignment.TopLeft
            .AutoSize = True
            .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)
            .Text = My.Resources.StringResources.EquiposEncontrados & ": "
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        End With

        btnIdentify = New ToolStripButton
        With btnIdentify
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.searchIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Identificar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            ' Starts disabled. The click handler still checks the selection count and device type
            ' itself before raising anything.
            .Enabled = False
        End With
        AddHandler btnIdentify.Click, AddressOf mnuIdentifyMouseClick

        btnChangeIP = New ToolStripButton
        With btnChangeIP
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.PreferencesIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.CambiarIP & ":"
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        AddHandler btnChangeIP.Click, AddressOf mnuChangeIPMouseClick
        tbxChangeIP = New ToolStripTextBox
        With tbxChangeIP
            ' 15 characters is the length of the longest dotted IPv4 address, 255.255.255.255.
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9)
            ' Reads DiscoverRemoteIp from the application's configuration file. If that key is
            ' absent, the Settings lookup returns Nothing and reading Value throws, so
            ' construction needs the key to exist; the same holds for tbxRemoteIP and for
            ' DiscoverRemoteIp2 below.
            .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("DiscoverRemoteIp").Value

            .AutoSize = False
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle
            ' mnuChangeIPMouseClick later compares this box's BackColor with COLOR_IP_WRONG, so
            ' the color decides whether the typed address may be sent.
            .BackColor = COLOR_TBX_DISABLED
            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center
        End With
        AddHandler tbxChangeIP.TextChanged, AddressOf tbxChangeIPTextChange

        btnFactoryReset = New ToolStripButton
        With btnFactoryReset
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.factoryIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.ResetDeFrabrica
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        AddHandler btnFactoryReset.Click, AddressOf mnuFactoryResetMouseClick

        ' The two separators set identify apart from change IP, and change IP apart from factory
        ' reset.
        _frmLiveDevices.tsToolBar.Items.AddRange(New ToolStripItem() {lblDiscDevs, btnIdentify, New ToolStripSeparator() _
                                            , btnChangeIP, tbxChangeIP, New ToolStripSeparator() _
                                            , btnFactoryReset})

        '2da linea
        lblNetSearch = New ToolStripLabel
        ' The second toolbar holds the discovery filters: a model filter, and one or two IP boxes
        ' that choose a single address or a range, followed by a refresh button.
        With lblNetSearch
            .AutoSize = True
            .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)

            .TextAlign = ContentAlignment.TopLeft
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
            .Text = My.Resources.StringResources.BuscarEquipos & ": "
        End With
        ' Checking this limits discovery to the address in tbxRemoteIP. hCheckTbxIPChange handles
        ' both IP check boxes and validates the text before it raises any request.
        chkRemoteIP = New ToolStripCheckBox
        With chkRemoteIP
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.FiltroPorIP & ":"
            .Font = CustomFont.GetInstance(9)
            .AutoSize = True
            .Checked = False

        End With
        AddHandler chkRemoteIP.CheckedChanged, AddressOf hCheckTbxIPChange

        tbxRemoteIP = New ToolStripTextBox
        With tbxRemoteIP
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9)
            .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("DiscoverRemoteIp").Value
            .AutoSize = False
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = COLOR_TBX_DISABLED
            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center
        End With
        AddHandler tbxRemoteIP.TextChanged, AddressOf hTbxRemoteIPTextChange

        ' The second box counts only while the first is checked. hCheckTbxIPChange enables it from
        ' chkRemoteIP and, when both are checked, asks for discovery from the first address to the
        ' second.
        chkRemoteIP2 = New ToolStripCheckBox
        With chkRemoteIP2
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.a_Hacia
            .Font = CustomFont.GetInstance(9)
            .AutoSize = True
            .Checked = False
            .Margin = New Padding(5, 0, 0, 0)
        End With
        AddHandler chkRemoteIP2.CheckedChanged, AddressOf hCheckTbxIPChange

        tbxRemoteIP2 = New ToolStripTextBox
        With tbxRemoteIP2
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9)
            .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("DiscoverRemoteIp2").Value
            .AutoSize = False
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = COLOR_TBX_DISABLED
            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center
        End With
        AddHandler tbxRemoteIP2.TextChanged, AddressOf hTbxRemoteIPTextChange

        ' Turning this on or off clears the grid, and while it is on pUpdateLiveDevice drops
        ' reports whose model code differs from the combo's.
        chkModelFilter = New ToolStripCheckBox
        With chkModelFilter
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.FiltroPorModelo & ":"
            .Font = CustomFont.GetInstance(9)
            .AutoSize = True
            .Checked = False
            .Margin = New Padding(3, 0, 3, 0)

        End With
        AddHandler chkModelFilter.CheckedChanged, AddressOf hCheckModelFilter

        ' Holds the controller models followed by the extension models. The first one is
        ' preselected, so the filter always has a model to compare when it is switched on.
        cbxModelFilter = New ToolStripComboBox
        With cbxModelFilter
            .Font = CustomFont.GetInstance(9)
            .ForeColor = Color.Black
            .FlatStyle = FlatStyle.Flat

            .AutoSize = False
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Width = 85
            .Items.AddRange(COMBO_OPS_SYS_CTRL_MODELS)
            .Items.AddRange(COMBO_OPS_SYS_EXT_MODELS)
            .SelectedIndex = 0

            .Margin = New Padding(3, 0, 3, 0)
            .AutoCompleteMode = AutoCompleteMode.Append
        End With
        ' Typing or choosing a model clears the grid only while the filter is checked, through
        ' hComboModelFilter.
        AddHandler cbxModelFilter.TextChanged, AddressOf hComboModelFilter
        AddHandler cbxModelFilter.Paint, AddressOf CustomMenuStripRenderer.hToolStripComboBoxPaint

        ' Unlike the single-device buttons, refresh is enabled from the start because it needs no
        ' selection.
        btnRefresh = New ToolStripButton
        With btnRefresh
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.RefreshIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.ActualizarInfo
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler btnRefresh.Click, AddressOf mnuRefreshMouseClick

        _frmLiveDevices.tsToolBar2.Items.AddRange(New ToolStripItem() {lblNetSearch, chkModelFilter, cbxModelFilter, New ToolStripSeparator(), _
                                                                       chkRemoteIP, tbxRemoteIP, chkRemoteIP2, tbxRemoteIP2, New ToolStripSeparator(), _
                                                                       btnRefresh})

        ' The template's title bar is hidden in the device pane and its two toolbars take its
        ' place. The file pane keeps its title bar and shows its toolbar for the Browse button.
        _frmLiveDevices.pnlTopBar.Hide()
        _frmLiveDevices.tsToolBar.Show()
        _frmLiveDevices.tsToolBar2.Show()
        _frmFirmwareFilesFoundLocal.tsToolBar.Show()

        ' Browse sits on the file pane's toolbar and opens the folder dialog created below.
        btnBrowse = New ToolStripButton
        With btnBrowse
            .Image = My.Resources.openIcon

            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Explorar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        _frmFirmwareFilesFoundLocal.tsToolBar.Items.Add(btnBrowse)

        AddHandler btnUpdate.Click, AddressOf mnuFirmwareUpdateCancelMouseClick
        AddHandler btnCancel.Click, AddressOf mnuFirmwareUpdateCancelMouseClick
        AddHandler btnBrowse.Click, AddressOf mnuBrowseFirmwareFilesMouseClick

        ' One dialog instance is kept and reset before each use, with _selectedFolder as its
        ' starting path.
        fbdSelectFolder = New FolderBrowserDialog

        ' Ticks every DISCOVER_TMR_DEVICE_TIMEOUT milliseconds to grey stale rows. As a Windows
        ' Forms timer, its Tick runs on the UI thread, so pSetTimeoutDevices can touch the grid
        ' directly.
        tmrTimeoutDevices = New Timer
        tmrTimeoutDevices.Interval = DISCOVER_TMR_DEVICE_TIMEOUT
        tmrTimeoutDevices.Start()
        AddHandler tmrTimeoutDevices.Tick, AddressOf pSetTimeoutDevices
    End Sub

#Region "IDisposable"

    ''' This procedure disposes the unmanaged resources
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True) ' Dispose of resources held by this instance.
        GC.SuppressFinalize(Me) ' Suppress finalization of this instance.
    End Sub
    ' Dispose(Boolean) does the actual work of releasing all managed and unmanaged class resources.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' check to see if Dispose() has already been called
        If Not _disposed Then
            ' Only the disposing path does any work or sets _disposed. A call with False releases
            ' nothing and leaves the flag unset, so a later Dispose() still runs the cleanup.
            If disposing Then
                ' The flag is set first, so a repeated Dispose() returns at the check above.
                _disposed = True

                If (btnBrowse IsNot Nothing) Then
                    btnBrowse.Dispose()
                End If

                If (btnUpdate IsNot Nothing) Then
                    btnUpdate.Dispose()
                End If

                If (btnCancel IsNot Nothing) Then
                    btnCancel.Dispose()
                End If

                If (btnIdentify IsNot Nothing) Then
                    btnIdentify.Dispose()
                End If

                If (btnChangeIP IsNot Nothing) Then
                    btnChangeIP.Dispose()
                End If

                If (btnFactoryReset IsNot Nothing) Then
                    btnFactoryReset.Dispose()
                End If

                If (btnRefresh IsNot Nothing) Then
                    btnRefresh.Dispose()
                End If

                If (chkModelFilter IsNot Nothing) Then
                    chkModelFilter.Dispose()
                End If

                If (chkRemoteIP IsNot Nothing) Then
                    chkRemoteIP.Dispose()
                End If

                If (chkRemoteIP2 IsNot Nothing) Then
                    chkRemoteIP2.Dispose()
                End If

                If (cbxModelFilter IsNot Nothing) Then
                    cbxModelFilter.Dispose()
                End If

                If (lblDiscDevs IsNot Nothing) Then
                    lblDiscDevs.Dispose()
                End If

                If (lblNetSearch IsNot Nothing) Then
                    lblNetSearch.Dispose()
                End If

                If (_frmLiveDevices IsNot Nothing) Then
                    _frmLiveDevices.Dispose()
                End If

                If (_frmFirmwareFilesFoundLocal IsNot Nothing) Then
                    _frmFirmwareFilesFoundLocal.Dispose()
                End If

                ' Stopping ends the periodic ticks that would otherwise keep calling
                ' pSetTimeoutDevices.
                If (tmrTimeoutDevices IsNot Nothing) Then
                    tmrTimeoutDevices.Stop()
                    tmrTimeoutDevices.Dispose()
                End If

                If (listFirmwareFiles IsNot Nothing) Then
                    listFirmwareFiles.Clear()
                    listFirmwareFiles = Nothing
                End If

                ' Close comes before Dispose so the window goes through its closing path, where
                ' the constructor's FormClosed handler forwards the stop notification.
                If (_frmWindow IsNot Nothing) Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If

            End If
        End If
    End Sub
#End Region

#Region "Public functions"

    ''' <summary>
    ''' True while the firmware window is on screen, which covers the time spent inside the modal
    ''' ShowDialog call in pShowFirmwareWindow.
    ''' </summary>
    Public Function fbVisible() As Boolean
        Return _frmWindow.Visible
    End Function

    ''' <summary>
    ''' Resets state before each showing. Both grids are emptied and refreshFirmwareSelectedFolder
    ''' is called, the same call the Browse handler makes after a folder is picked. The IP boxes and
    ''' the discovery choice are then re-evaluated, and ShowDialog blocks the caller until the
    ''' window closes.
    ''' </summary>
    Public Sub pShowFirmwareWindow()
        'Vaciar datagrids
        _frmLiveDevices.dgvShowInfoRowsClear()
        _frmFirmwareFilesFoundLocal.dgvShowInfoRowsClear()

        'Obtenemos el listado de ficheros de la carpeta seleccionada
        refreshFirmwareSelectedFolder()
        'Actualizar discover
        hTbxIPTextChange(tbxRemoteIP, New EventArgs)
        ' Each IP box's text handler is called by hand here, as its TextChanged event would call
        ' it, so whatever the handler derives from the text is current before discovery starts.
        hTbxIPTextChange(tbxRemoteIP2, New EventArgs)
        hTbxIPTextChange(tbxChangeIP, New EventArgs)
        ' Runs the same path as toggling an IP check box, so discovery restarts with whatever
        ' filters are checked. With none checked, it asks for discovery of all devices.
        hCheckTbxIPChange()

        ' The window is modal and owned by the main form. Its Shown handler sends the start
        ' notification once it appears, and this call returns only after the window closes.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    ''' <summary>
    ''' Borra todas las filas del datagrid de dispositivos vivos
    ''' </summary>
    Public Sub pClearLiveDevices()
        ' Any exception from clearing is swallowed, and a Nothing grid is skipped, so the caller
        ' never sees a failure here.
        Try
            If _frmLiveDevices IsNot Nothing Then
                _frmLiveDevices.dgvShowInfoRowsClear()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Merges one discovery report into the device grid. Invoke runs the body synchronously on the
    ''' grid's UI thread, so a discovery thread may call this and waits until the row is handled;
    ''' any exception inside the body is swallowed.
    ''' </summary>
    Public Sub pUpdateLiveDevice(ByVal discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)

        _frmLiveDevices.Invoke(New MethodInvoker(Sub()
                                                     Dim foundLiveDevice As Boolean = False

                                                     Dim idEq As IEquipment = Nothing

                                                     Dim id As String = ""

                                                     Dim statusText As String = String.Empty

                                                     Dim foreColor As Color = Color.Black

                                                     Dim rowsToDelete As New Collection

                                                     Dim hideDevice As Boolean = False

                                                     Try
                                                         ' With the model filter on, a report whose model
                                                         ' code differs from the combo's is dropped entirely:
                                                         ' no row is added, updated or removed for it.
                                                         If chkModelFilter.Checked Then
                                                             If foGetNEOModelCodeFromNEOModelString(discoveredDevice.model) <> foGetNEOModelCodeFromNEOModelString(cbxModelFilter.Text) Then
                                                                 hideDevice = True
                                                             End If
                                                         End If

                                                         If Not hideDevice Then
                                                             ' Chooses the text color by link state. With a
                                                             ' system loaded and a key, a linked equipment shows
                                                             ' its Id as two digits (Id 7 gives "07") and keeps
                                                             ' black text, while an unlinked or unknown key gets
                                                             ' the unlinked color. An empty key gets the errors
                                                             ' color whether or not a system is loaded, and
                                                             ' without a system any other key gets the unlinked
                                                             ' color. These constants are applied as text color.
                                                             If Not IsNothing(General.Sistema) Then
                                                                 If discoveredDevice.key <> String.Empty Then
                                                                     idEq = General.Sistema.getEquipment(discoveredDevice.key)
                                                                     If idEq IsNot Nothing Then
                                                                         If idEq.Linked Then
                                                                             id = String.Format("{0:00}", idEq.Id)
                                                                         Else
                                                                             foreColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE
                                                                         End If
                                                                     Else
                                                                         foreColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE
                                                                     End If
                                                                 Else
                                                                     foreColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_UPDATE_DEVICE_PARAMETERS_ERRORS
                                                                 End If
                                                             Else
                                                                 If discoveredDevice.key = String.Empty Then
                                                                     foreColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_UPDATE_DEVICE_PARAMETERS_ERRORS
                                                                 Else
                                                                     foreColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE
                                                                 End If
                                                             End If
                                                             ' Microphones, and directional ZALROVIO or unknown
                                                             ' units, get the direction appended, so the IP reads
                                                             ' as the address, "@" and the direction's text.
                                                             ' Units that share one address but differ in
                                                             ' direction then get distinct IP values, which
                                                             ' matters for the IP-only match below. The firmware,
                                                             ' identify, change-IP and reset requests later read
                                                             ' this suffixed value from COL_IP.
                                                             If discoveredDevice.type = "mpsmic" OrElse discoveredDevice.type = "mpsmicplus" OrElse discoveredDevice.type = "vapmic" OrElse discoveredDevice.type = "vapdemic" OrElse (discoveredDevice.type = "nexoacsi" AndAlso discoveredDevice.ACSIdir > eZALROVIO_Direction.cNotDirectional) OrElse (discoveredDevice.type = STR_SYS_UNKNOWN AndAlso discoveredDevice.ACSIdir > eZALROVIO_Direction.cNotDirectional) Then
                                                                 discoveredDevice.ip = discoveredDevice.ip & "@" & discoveredDevice.ACSIdir.ToString
                                                             End If

                                                             ' Rows are matched first by a non-empty key, then by
                                                             ' MAC, or by IP when both MACs are empty. The first
                                                             ' row that matches ends the loop. Rows found by MAC
                                                             ' or IP under a different key are queued and removed
                                                             ' after the loop, because the Rows collection cannot
                                                             ' change while For Each walks it.
                                                             For Each dgvRow As DataGridViewRow In _frmLiveDevices.dgvShowInfo.Rows
                                                                 ' The report's key must be non-empty, so two keyless
                                                                 ' entries never match in this branch.
                                                                 If dgvRow.Cells(COL_KEY).Value = discoveredDevice.key And discoveredDevice.key <> String.Empty Then
                                                                     foundLiveDevice = True
                                                                     'Actualizamos la informacion del ultimo dispositivo visto
                                                                     dgvRow.Cells(COL_LASTSEEN).Value = discoveredDevice.lastSeen
                                                                     dgvRow.Cells(COL_LASTSEEN).Tag = Now()
                                                                     dgvRow.Cells(COL_KEY).Value = discoveredDevice.key
                                                                     ' ID is overwritten even with an empty string, so a
                                                                     ' device that is no longer linked loses its shown
                                                                     ' number on its next report.
                                                                     dgvRow.Cells(COL_ID).Value = id
                                                                     dgvRow.Cells(COL_FW).Value = discoveredDevice.versionFW
                                                                     dgvRow.Cells(COL_SN).Value = discoveredDevice.serial

                                                                     ' The IP Tag holds the ldadisc flag ORed over all
                                                                     ' reports, and once it is True the shown IP stops
                                                                     ' changing. For example, a first report with False
                                                                     ' and IP a shows a; a second with True and IP b
                                                                     ' still shows b, because the Tag was False when
                                                                     ' tested; a third with IP c leaves b.
                                                                     If Not dgvRow.Cells(COL_IP).Tag Then
                                                                         dgvRow.Cells(COL_IP).Value = discoveredDevice.ip
                                                                     End If
                                                                     dgvRow.Cells(COL_IP).Tag = dgvRow.Cells(COL_IP).Tag Or discoveredDevice.ldadisc

                                                                     ' Repaints every cell with this report's color,
                                                                     ' which is how a row greyed by pSetTimeoutDevices
                                                                     ' gets its color back. The MAC/IP branch below does
                                                                     ' not repaint cells.
                                                                     For Each kk As DataGridViewCell In dgvRow.Cells
                                                                         kk.Style.ForeColor = foreColor
                                                                     Next
                                                                     ' COL_MODEL.Tag keeps the ZALROVIO version. A missing or
                                                                     ' zero version is replaced by any report, but a
                                                                     ' nonzero one is replaced only by another nonzero
                                                                     ' one, so a later report with version 0 never clears
                                                                     ' it. mnuIdentifyMouseClick relies on this Tag being
                                                                     ' 2.
                                                                     If dgvRow.Cells(COL_MODEL).Tag Is Nothing OrElse dgvRow.Cells(COL_MODEL).Tag = 0 _
                                                                     OrElse (dgvRow.Cells(COL_MODEL).Tag > 0 AndAlso discoveredDevice.ACSIversion > 0) Then
                                                                         dgvRow.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                     End If
                                                                     Exit For
                                                                 ElseIf (dgvRow.Cells(COL_MAC).Value <> String.Empty And discoveredDevice.mac <> String.Empty And dgvRow.Cells(COL_MAC).Value = discoveredDevice.mac) _
                                                                 Or (dgvRow.Cells(COL_MAC).Value = String.Empty And discoveredDevice.mac = String.Empty And dgvRow.Cells(COL_IP).Value = discoveredDevice.ip) Then
                                                                     ' A keyless report refreshes the row it matched by
                                                                     ' MAC or IP. A keyed report that reaches this point
                                                                     ' did not match the row's key, so the row is queued
                                                                     ' for removal and the search continues. If nothing
                                                                     ' else matches, a new row is added, so a keyless row
                                                                     ' with MAC m, or one with key A, is replaced once a
                                                                     ' report with key B and MAC m arrives.
                                                                     If discoveredDevice.key = String.Empty Then
                                                                         foundLiveDevice = True
                                                                         dgvRow.Cells(COL_LASTSEEN).Value = discoveredDevice.lastSeen
                                                                         dgvRow.Cells(COL_LASTSEEN).Tag = Now()
                                                                         If id <> String.Empty Then
                                                                             dgvRow.Cells(COL_ID).Value = id
                                                                         End If
                                                                         dgvRow.Cells(COL_FW).Value = discoveredDevice.versionFW
                                                                         dgvRow.Cells(COL_SN).Value = discoveredDevice.serial

                                                                         If Not dgvRow.Cells(COL_IP).Tag Then
                                                                             dgvRow.Cells(COL_IP).Value = discoveredDevice.ip
                                                                         End If
                                                                         dgvRow.Cells(COL_IP).Tag = dgvRow.Cells(COL_IP).Tag Or discoveredDevice.ldadisc
                                                                         ' Model name and description are refreshed only in
                                                                         ' this branch; a key match keeps the values the row
                                                                         ' was created with.
                                                                         dgvRow.Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)
                                                                         If dgvRow.Cells(COL_MODEL).Tag Is Nothing OrElse dgvRow.Cells(COL_MODEL).Tag = 0 _
                                                                         OrElse (dgvRow.Cells(COL_MODEL).Tag > 0 AndAlso discoveredDevice.ACSIversion > 0) Then
                                                                             dgvRow.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                         End If

                                                                         dgvRow.Cells(COL_DESC).Value = discoveredDevice.description
                                                                         Exit For
                                                                     Else
                                                                         rowsToDelete.Add(dgvRow)
                                                                     End If
                                                                 End If
                                                             Next

                                                             ' No row matched, so a new one is built with every
                                                             ' column. The hidden type, key, ZALROVIO direction
                                                             ' and priority are written only here. The color goes
                                                             ' on the row's default style, so per-cell colors
                                                             ' from the key branch or the timeout later override
                                                             ' it.
                                                             If Not foundLiveDevice Then
                                                                 Dim row = New DataGridViewRow
                                                                 row.CreateCells(_frmLiveDevices.dgvShowInfo)
                                                                 With row
                                                                     .DefaultCellStyle.ForeColor = foreColor
                                                                     .Cells(COL_TYPE).Value = discoveredDevice.type
                                                                     .Cells(COL_KEY).Value = discoveredDevice.key
                                                                     .Cells(COL_ACSIDIR).Value = discoveredDevice.ACSIdir
                                                                     .Cells(COL_ACSIPRIO).Value = discoveredDevice.ACSIprio
                                                                     .Cells(COL_ID).Value = id
                                                                     .Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)
                                                                     .Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                     .Cells(COL_DESC).Value = discoveredDevice.description
                                                                     .Cells(COL_IP).Value = discoveredDevice.ip
                                                                     .Cells(COL_IP).Tag = discoveredDevice.ldadisc
                                                                     .Cells(COL_MAC).Value = discoveredDevice.mac
                                                                     .Cells(COL_SN).Value = discoveredDevice.serial
                                                                     .Cells(COL_LASTSEEN).Value = discoveredDevice.lastSeen
                                                                     .Cells(COL_LASTSEEN).Tag = Now
                                                                     .Cells(COL_FW).Value = discoveredDevice.versionFW
                                                                 End With

                                                                 _frmLiveDevices.dgvShowInfoRowsAdd(row)
                                                             End If


                                                             'Clear rows to delete
                                                             For Each rowDelete As DataGridViewRow In rowsToDelete
                                                                 _frmLiveDevices.dgvShowInfo.Rows.Remove(rowDelete)
                                                             Next
                                                             rowsToDelete.Clear()
                                                         End If
                                                     Catch ex As Exception

                                                     End Try
                                                 End Sub))
    End Sub

    ''' <summary>
    ''' Función que verifica cuanto tiempo ha pasado sin tener noticias de un equipo local y se pone en gris pasados 30 segundos
    ''' </summary>
    Public Sub pSetTimeoutDevices()
        ' Runs on each timer tick. A row whose last-seen Tag is more than 30 seconds old has all
        ' its cells greyed: a report at 10:00:00 still shows normally at 10:00:30 and turns grey
        ' at the first tick from 10:00:31. Rows are never removed here, and any exception ends the
        ' pass silently.
        Try
            Dim timestamp As Date
            Dim colorGray As Color = Color.FromArgb(128, 128, 128)
            For Each dvgRow As DataGridViewRow In _frmLiveDevices.dgvShowInfo.Rows
                timestamp = dvgRow.Cells(COL_LASTSEEN).Tag
                If DateDiff(DateInterval.Second, timestamp, Now()) > 30 Then
                    For Each kk As DataGridViewCell In dvgRow.Cells
                        kk.Style.ForeColor = colorGray
                    Next
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "privateFuncitons"
    ''' <summary>
    ''' These two forwarders let the window's Shown and FormClosed lambdas reach the shared
    ''' clsNEOcGUI notifications.
    ''' </summary>
    Private Sub raiseDeviceFirmwareStop()
        NEOc.clsNEOcGUI.raiseDeviceFirmwareStop()
    End Sub

    Private Sub raiseDeviceFirmwareStart()
        NEOc.clsNEOcGUI.raiseDeviceFirmwareStart()
    End Sub
#End Region

#Region "Handlers"
    ''' <summary>
    ''' Lets the user pick the firmware folder, starting from the last choice under My Computer,
    ''' with no new-folder button. Only an OK result stores the path and reloads the file grid;
    ''' Cancel leaves both unchanged.
    ''' </summary>
    Private Sub mnuBrowseFirmwareFilesMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        With fbdSelectFolder
            .Reset()
            .Description = My.Resources.StringResources.SelectFolder
            .SelectedPath = _selectedFolder
            .ShowNewFolderButton = False
            .RootFolder = Environment.SpecialFolder.MyComputer
            If .ShowDialog() = DialogResult.OK Then
                _selectedFolder = .SelectedPath
                refreshFirmwareSelectedFolder()
            End If
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Shared handler of Update and Cancel. The checks run in order: a file is selected (skipped
    ''' for Cancel), at least one device is selected, and all devices share one firmware family.
    ''' Each failure shows its own warning and raises nothing.
    ''' </summary>
    Private Sub mnuFirmwareUpdateCancelMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim action As FirmwareAction
        If CType(sender, ToolStripButton).Equals(btnUpdate) Then
            action = FirmwareAction.Update
        ElseIf CType(sender, ToolStripButton).Equals(btnCancel) Then
            action = FirmwareAction.Cancel
        Else
            Exit Sub
        End If
        ' For Update exactly one file row is needed; Cancel passes whatever the state of the file
        ' grid.
        If _frmFirmwareFilesFoundLocal.dgvShowInfo.SelectedRows.Count = 1 Or action = FirmwareAction.Cancel Then
            If _frmLiveDevices.dgvShowInfo.SelectedRows.Count >= 1 Then
                If fbCheckcompatibleDevices() Then
                    Dim target As FirmwareDevices
                    Dim targetFile As String = String.Empty
                    Dim selectedRows() As String
                    ' Holds one entry per selected device with its IP cell, which may carry the
                    ' "@" direction suffix added in pUpdateLiveDevice.
                    ReDim selectedRows(_frmLiveDevices.dgvShowInfo.SelectedRows.Count - 1)
                    For i = 0 To selectedRows.Length - 1
                        selectedRows(i) = _frmLiveDevices.dgvShowInfo.SelectedRows(i).Cells(COL_IP).Value
                    Next
                    ' The family comes from the first selected row alone; fbCheckcompatibleDevices
                    ' has already required the other rows to match it.
                    target = foGetFirmwareTypeFromDeviceType(_frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_TYPE).Value)
                    ' Cancel is refused only for master units. Extension, ZALROVIO and unknown targets
                    ' go through.
                    If target = FirmwareDevices.NeoMasterDevice And action = FirmwareAction.Cancel Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFirmwareCancelarSoloZALROVIO, STR_APP_NAME, clsFrmDialog.Image.Warning)
                        Exit Sub
                    End If
                    If action = FirmwareAction.Update Then
                        ' Looks up the selected file's ID in listFirmwareFiles. If nothing
                        ' matches, targetFile stays empty and the request still goes out. For
                        ' example, Update with three microphones selected sends ZalrovioDevice,
                        ' three IPs and the matching File.
                        For Each file In listFirmwareFiles
                            If Object.Equals(_frmFirmwareFilesFoundLocal.dgvShowInfo.SelectedRows(0).Cells(COL_ID_FW).Value, file.id) Then
                                targetFile = file.File
                                Exit For
                            End If
                        Next
                    End If
                    ' Cancel always sends an empty file name, since the lookup above runs only for
                    ' Update.
                    clsNEOcGUI.raiseFirmwareActionRequest(target, action, selectedRows, targetFile)
                Else
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFirmwareDispositivosIncompatibles, STR_APP_NAME, clsFrmDialog.Image.Warning)
                End If
            Else
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFirmwareDebeSeleciconarDispositivo, STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If
        Else
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFirmwareDebeSeleccionarFichero, STR_APP_NAME, clsFrmDialog.Image.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Sends an identify request with the row's MAC and its IP cell, which may carry the direction
    ''' suffix.
    ''' </summary>
    Private Sub mnuIdentifyMouseClick(ByVal sender As Object, ByVal e As EventArgs)

        With _frmLiveDevices.dgvShowInfo
            If .SelectedRows.Count = 1 Then
                ' Identify needs a single row that is a master or extension unit, or whose ZALROVIO
                ' version Tag is 2. Other selections do nothing and show no message.
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" _
                    OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" _
                    OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" _
                    OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" _
                    OrElse (.SelectedRows(0).Cells(COL_MODEL).Tag IsNot Nothing AndAlso .SelectedRows(0).Cells(COL_MODEL).Tag = 2) Then
                    clsNEOcGUI.raiseIdentifyDevice(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the compatibility flag converted to the declared type, and the caller tests it only
    ''' as true or false. No selected row is incompatible and one row is compatible. Several rows
    ''' are compatible when each maps to row 0's family: "neomaster" with "neomasterplus" passes,
    ''' "neomaster" with "mpsmic" fails, and two unlisted types such as "nexoacsi" pass.
    ''' </summary>
    Private Function fbCheckcompatibleDevices() As FirmwareDevices
        Dim compatibility As Boolean = True
        Dim target As FirmwareDevices = FirmwareDevices.Unknowm
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 0 Then
            If _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 1 Then
                'Mirar específico del target
                target = foGetFirmwareTypeFromDeviceType(_frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_TYPE).Value)
                ' i runs from 2 to Count and reads index i - 1, so rows 1 to Count - 1 are
                ' compared with row 0, stopping at the first mismatch.
                For i = 2 To _frmLiveDevices.dgvShowInfo.SelectedRows.Count
                    If target <> foGetFirmwareTypeFromDeviceType(_frmLiveDevices.dgvShowInfo.SelectedRows(i - 1).Cells(COL_TYPE).Value) Then
                        compatibility = False
                        Exit For
                    End If
                Next
            End If
        Else
            compatibility = False
        End If
        Return compatibility
    End Function

    ''' <summary>
    ''' Type strings not listed, such as "nexoacsi", fall to Unknowm. Such rows therefore count as
    ''' one family for compatibility and are not refused by the Cancel check.
    ''' </summary>
    Private Function foGetFirmwareTypeFromDeviceType(ByVal devType As String) As FirmwareDevices
        Select Case devType
            Case "vapmic", "mpsmic", "mpsmicplus", "vapdemic"
                Return FirmwareDevices.ZalrovioDevice
            Case "neomaster", "neomasterplus"
                Return FirmwareDevices.NeoMasterDevice
            Case "neoextension", "neoextensionplus"
                Return FirmwareDevices.NeoExtensionDevice
            Case Else
                Return FirmwareDevices.Unknowm
        End Select
    End Function

    ''' <summary>
    ''' Refuses when the change-IP box shows the wrong-IP color. Otherwise, when exactly one master
    ''' or extension row is selected, it forwards that row's MAC, its current IP cell and the typed
    ''' address; other selections do nothing, without a message.
    ''' </summary>
    Private Sub mnuChangeIPMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        If tbxChangeIP.BackColor = CType(COLOR_IP_WRONG, Color) Then
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning)
        Else
            With _frmLiveDevices.dgvShowInfo
                If .SelectedRows.Count = 1 Then
                    If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" _
                        OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" _
                        OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" _
                        OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then
                        clsNEOcGUI.raiseChangeDeviceIP(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value, tbxChangeIP.Text)
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Uses the same selection rule as change IP: one master or extension row, with anything else
    ''' ignored without a message. It forwards the row's MAC and IP cell.
    ''' </summary>
    Private Sub mnuFactoryResetMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        With _frmLiveDevices.dgvShowInfo
            If .SelectedRows.Count = 1 Then
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" _
                    OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" _
                    OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" _
                    OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then
                    clsNEOcGUI.raiseDiscoverFactoryReset(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Picks the discovery range from the IP check boxes, then clears the grid so it refills from
    ''' the new range.
    ''' </summary>
    Private Sub hCheckTbxIPChange()
        'Evita que el handle se ejecute varias veces
        Static callback As Boolean = False
        ' The Static guard is kept per instance. Unchecking chkRemoteIP below raises
        ' CheckedChanged, which calls this sub again, and the nested call returns at once. Trace:
        ' box 1 is checked with invalid text, so it is unchecked, the nested call exits, and the
        ' outer call raises no discovery request and only clears the grid.
        If callback Then
            Exit Sub
        Else
            callback = True
        End If

        ' While chkRemoteIP is off, chkRemoteIP2 is disabled and ignored, even if it stays
        ' checked.
        chkRemoteIP2.Enabled = chkRemoteIP.Checked
        If chkRemoteIP.Checked And chkRemoteIP2.Checked Then
            'Dos direcciones IP
            If fbCustomIpCheck(tbxRemoteIP.Text) And fbCustomIpCheck(tbxRemoteIP2.Text) Then
                clsNEOcGUI.raiseDiscoverFromHereToThere(tbxRemoteIP.Text, tbxRemoteIP2.Text)
            Else
                chkRemoteIP.Checked = False
            End If
        ElseIf chkRemoteIP.Checked Then
            'Solo checkIP1. Checkeamos que sea correcta y arrancamos
            If fbCustomIpCheck(tbxRemoteIP.Text) Then
                clsNEOcGUI.raiseDiscoverThis(tbxRemoteIP.Text)
            Else
                chkRemoteIP.Checked = False
            End If
        Else
            'No queremos checkear nada
            clsNEOcGUI.raiseDiscoverAll()
        End If

        pRefreshLiveDevices()
        callback = False
    End Sub

    ''' <summary>
    ''' Toggling the model filter clears the grid, and rows return only as later reports pass the
    ''' filter in pUpdateLiveDevice.
    ''' </summary>
    Private Sub hCheckModelFilter()
        pRefreshLiveDevices()
    End Sub

    ''' <summary>
    ''' Changing the model matters only while the filter is on; otherwise the grid keeps its rows.
    ''' </summary>
    Private Sub hComboModelFilter()
        If chkModelFilter.Checked Then
            pRefreshLiveDevices()
        End If
    End Sub

    ''' <summary>
    ''' Like the filter handlers, the refresh button only clears the grid.
    ''' </summary>
    Private Sub mnuRefreshMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        pRefreshLiveDevices()
    End Sub
#End Region

    ''' <summary>
    ''' Only removes all device rows, including their last-seen timestamps. Nothing is requested, so
    ''' the grid stays empty until pUpdateLiveDevice receives further reports.
    ''' </summary>
    Public Sub pRefreshLiveDevices()
        _frmLiveDevices.dgvShowInfo.Rows.Clear()
    End Sub
End Class

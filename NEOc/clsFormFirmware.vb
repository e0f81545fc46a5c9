Imports System.Configuration

Public Class clsFormFirmware
    Implements IDisposable

    ''' <summary>
    ''' This class fills only id and File; the other fields stay Nothing.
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

    Enum FirmwareAction

        Update = 0

        Cancel = 1

    End Enum

    Enum FirmwareDevices
        NeoMasterDevice = 0
        NeoExtensionDevice = 1
        ZalrovioDevice = 2
        Unknowm = 3
    End Enum

    ''' <summary>
    ''' Column indexes of the live devices grid. The constructor adds the columns in this order and
    ''' cells are read by these numbers, so a change here needs the same change there. COL_TYPE to
    ''' COL_ACSIPRIO are hidden columns that carry data for the handlers.
    ''' </summary>
    Public Const COL_TYPE As Integer = 0
    Public Const COL_KEY As Integer = 1
    Public Const COL_ACSIDIR As Integer = 2
    Public Const COL_ACSIPRIO As Integer = 3
    Public Const COL_ID As Integer = 4
    Public Const COL_MODEL As Integer = 5
    Public Const COL_DESC As Integer = 6
    Public Const COL_IP As Integer = 7
    Public Const COL_MAC As Integer = 8
    Public Const COL_FW As Integer = 9
    Public Const COL_SN As Integer = 10
    Public Const COL_LASTSEEN As Integer = 11

    ''' <summary>
    ''' Column indexes of the firmware files grid; the id column holds the same string as
    ''' Firmware.id.
    ''' </summary>
    Public Const COL_ID_FW As Integer = 0
    Public Const COL_FILE_FW As Integer = 1

    ''' <summary>
    ''' Rebuilt on each folder refresh that finds files. Its ids match the first column of the files
    ''' grid.
    ''' </summary>
    Public listFirmwareFiles As List(Of Firmware) = Nothing
    ''' <summary>
    ''' WithEvents is needed for the Handles clause on the selection handler.
    ''' </summary>
    Public WithEvents _frmLiveDevices As clsFrmDatagridTemplate = Nothing
    Public _frmFirmwareFilesFoundLocal As clsFrmDatagridTemplate = Nothing

    Dim _disposed As Boolean = False

    Private _frmWindow As frmWindowTemplate = Nothing


    Private btnBrowse As ToolStripButton
    Private btnUpdate As ToolStripButton
    Private btnCancel As ToolStripButton

    Private lblDiscDevs As ToolStripLabel
    Private btnIdentify As ToolStripButton
    Private btnChangeIP As ToolStripButton
    Private tbxChangeIP As ToolStripTextBox
    Private btnFactoryReset As ToolStripButton
    Private lblNetSearch As ToolStripLabel
    Private chkRemoteIP As ToolStripCheckBox
    Private tbxRemoteIP As ToolStripTextBox
    Private chkRemoteIP2 As ToolStripCheckBox
    Private tbxRemoteIP2 As ToolStripTextBox
    Private chkModelFilter As ToolStripCheckBox
    Private cbxModelFilter As ToolStripComboBox
    Private btnRefresh As ToolStripButton
    Private fbdSelectFolder As FolderBrowserDialog
    Private tmrTimeoutDevices As Timer

    ''' <summary>
    ''' Reset to DEFAULT_APP_FILES_FULLPATH at each refresh if the folder is gone.
    ''' </summary>
    Private _selectedFolder As String = DEFAULT_APP_FILES_FULLPATH
    Private _scDevices As SplitContainer = Nothing
    Private _scFirmwareFiles As SplitContainer = Nothing

    ''' <summary>
    ''' Builds the window, both grids and the toolbars; nothing is shown here, since
    ''' pShowFirmwareWindow does that. DiscoverRemoteIp and DiscoverRemoteIp2 must exist in the exe
    ''' config, because .Value is read directly from the returned setting.
    ''' </summary>
    Public Sub New()

        '' Configuración de la pantalla
        _frmWindow = New frmWindowTemplate()

        '' Definición de comportamiento de las opciones de resize y minimizar
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()

        '' set de tamaño y título de ventana
        _frmWindow.MinimumSize = New Size(New Point(800, 600))

        _frmWindow.lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.ActualizacionDeFirmware

        '' split scontainers de las distintas vistas
        _scDevices = New SplitContainer()
        _scDevices.Dock = DockStyle.Fill
        _scDevices.Orientation = Orientation.Horizontal
        _scDevices.SplitterWidth = 5
        _scDevices.BackColor = Color.FromArgb(224, 224, 224)

        _frmWindow.pnlContent.Controls.Add(_scDevices)

        ' Set after the container joins the content panel. Height / 2 is a Double that is rounded
        ' when it is stored in the Integer distance.
        _scDevices.SplitterDistance = _scDevices.Height / 2
        _scDevices.Panel1MinSize = 100
        _scDevices.Panel2MinSize = 100
        _scDevices.BorderStyle = BorderStyle.None


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' live devices
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        _frmLiveDevices = New clsFrmDatagridTemplate()

        ' A Form must have TopLevel set to False before it can be placed in another control's
        ' Controls collection.
        _frmLiveDevices.TopLevel = False
        _frmLiveDevices.Dock = DockStyle.Fill

        _frmLiveDevices.lblTopBarTitle.Text = My.Resources.StringResources.EquiposEncontrados
        _frmLiveDevices.Show()

        _scDevices.Panel1.Controls.Add(_frmLiveDevices)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' firmware files found
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        _frmFirmwareFilesFoundLocal = New clsFrmDatagridTemplate()

        _frmFirmwareFilesFoundLocal.TopLevel = False
        _frmFirmwareFilesFoundLocal.Dock = DockStyle.Fill

        _scDevices.Panel2.Controls.Add(_frmFirmwareFilesFoundLocal)

        _frmFirmwareFilesFoundLocal.lblTopBarTitle.Text = My.Resources.StringResources.FirmwaresEncontrados
        _frmFirmwareFilesFoundLocal.Show()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' handles del formulario
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        AddHandler _frmWindow.FormClosed, Sub() raiseDeviceFirmwareStop()

        ' Shown and FormClosed bracket the firmware session: start is raised each time the window
        ' appears, and stop each time it closes.
        AddHandler _frmWindow.Shown, Sub() raiseDeviceFirmwareStart()


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' live devices list inicialization
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With _frmLiveDevices.dgvShowInfo

            '' seleccionable por filas
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            '' se permite seleccionar más de una fila
            .MultiSelect = True

            '' limpiamos la selección por si hubiera alguna seleccionada
            .ClearSelection()

            '' el ancho de las columnas se adapta para ocupar todo el espacio disponible del datagrid
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            '' evitamos que el usuario añada más filas
            .AllowUserToAddRows = False

            '' evitamos que el usuario cambie ningún valor
            .ReadOnly = True

            '' columna COL_TYPE
            .Columns.Add(COL_TYPE, String.Empty)
            .Columns.Item(COL_TYPE).Visible = False

            '' columna COL_KEY
            .Columns.Add(COL_KEY, String.Empty)
            .Columns.Item(COL_KEY).Visible = False

            '' columna COL_ZALROVIODir
            .Columns.Add(COL_ACSIDIR, String.Empty)
            .Columns.Item(COL_ACSIDIR).Visible = False

            '' columna COL_ZALROVIOPrio
            .Columns.Add(COL_ACSIPRIO, String.Empty)
            .Columns.Item(COL_ACSIPRIO).Visible = False

            '' columna idenfiticador
            .Columns.Add(COL_ID, My.Resources.StringResources.Id)
            .Columns.Item(COL_ID).MinimumWidth = 40
            .Columns.Item(COL_ID).FillWeight = 40


            '' columna Modelo
            .Columns.Add(COL_MODEL, My.Resources.StringResources.ModeloDeEquipo)
            .Columns.Item(COL_MODEL).MinimumWidth = 80
            .Columns.Item(COL_MODEL).FillWeight = 80

            '' columna descripción
            .Columns.Add(COL_DESC, My.Resources.StringResources.Descripcion)
            .Columns.Item(COL_DESC).MinimumWidth = 125
            .Columns.Item(COL_DESC).FillWeight = 125

            '' columna ip
            .Columns.Add(COL_IP, My.Resources.StringResources.DireccionIP)
            .Columns.Item(COL_IP).MinimumWidth = 125
            .Columns.Item(COL_IP).FillWeight = 125

            '' columna mac
            .Columns.Add(COL_MAC, My.Resources.StringResources.DireccionMAC)
            .Columns.Item(COL_MAC).MinimumWidth = 120
            .Columns.Item(COL_MAC).FillWeight = 120

            '' columna versión de firmware
            .Columns.Add(COL_FW, My.Resources.StringResources.VersionFirmware)
            .Columns.Item(COL_FW).MinimumWidth = 100
            .Columns.Item(COL_FW).FillWeight = 100

            '' columna número de serie
            .Columns.Add(COL_SN, My.Resources.StringResources.SN)
            .Columns.Item(COL_SN).MinimumWidth = 90
            .Columns.Item(COL_SN).FillWeight = 90

            '' columna última respuesta
            .Columns.Add(COL_LASTSEEN, My.Resources.StringResources.UltimaRespuesta)
            .Columns.Item(COL_LASTSEEN).MinimumWidth = 100
            .Columns.Item(COL_LASTSEEN).FillWeight = 150
            .Columns.Item(COL_LASTSEEN).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        End With

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' firmware files list inicialization
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With _frmFirmwareFilesFoundLocal.dgvShowInfo

            '' seleccionable por filas
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            '' no se permite seleccionar más de una fila
            .MultiSelect = False

            '' limpiamos la selección por si hubiera alguna seleccionada
            .ClearSelection()

            '' el ancho de las columnas se adapta para ocupar todo el espacio disponible del datagrid
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            '' evitamos que el usuario añada más filas
            .AllowUserToAddRows = False

            '' evitamos que el usuario cambie ningún valor
            .ReadOnly = True

            '' columna identificador
            .Columns.Add(COL_ID_FW, My.Resources.StringResources.Id)
            .Columns.Item(COL_ID_FW).MinimumWidth = 25
            .Columns.Item(COL_ID_FW).Width = 25
            .Columns.Item(COL_ID_FW).FillWeight = 25

            '' columna archivo
            .Columns.Add(COL_FILE_FW, My.Resources.StringResources.Archivo)
            .Columns.Item(COL_FILE_FW).MinimumWidth = 400
            .Columns.Item(COL_FILE_FW).FillWeight = 400

        End With

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' creación de las ToolStripButtons y set de menuStrip
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''
        '' botones para el menú de firmware
        ''
        btnUpdate = New ToolStripButton
        With btnUpdate
            '' imagen
            .Image = My.Resources.updateIcon
            .ImageAlign = ContentAlignment.MiddleLeft

            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT

            '' textos e iconos
            .Text = My.Resources.StringResources.Actualizar


            .Margin = New Padding(0, 0, 5, 0)

            .BackColor = Color.Transparent

        End With

        btnCancel = New ToolStripButton
        With btnCancel
            '' imagen
            .Image = My.Resources.CancelIcon
            .ImageAlign = ContentAlignment.MiddleLeft

            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT

            '' textos e iconos
            .Text = My.Resources.StringResources.Cancelar

            .Margin = New Padding(0, 0, 5, 0)

            .BackColor = Color.Transparent

        End With

        '' añadimos los botones al menu
        _frmWindow.mnuPrincipalWindow.Items.Add(btnUpdate)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnCancel)

        '' botones para el menu de live devices
        lblDiscDevs = New ToolStripLabel
        With lblDiscDevs
            .TextAlign = ContentAlignment.TopLeft
            .AutoSize = True
            .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)

            .Text = My.Resources.StringResources.EquiposEncontrados + ": "
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        End With


        btnIdentify = New ToolStripButton
        With btnIdentify
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.searchIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT

            '' textos e iconos
            .Text = My.Resources.StringResources.Identificar


            .Margin = New Padding(3, 0, 3, 0)

            .BackColor = Color.Transparent

            ' Starts disabled, as do Change IP and Factory reset. The selection handler enables
            ' them for a matching single row.
            .Enabled = False

            '' añadimos el click handler
            AddHandler .Click, AddressOf mnuIdentifyMouseClick

        End With

        btnChangeIP = New ToolStripButton
        With btnChangeIP
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.PreferencesIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT

            '' textos e iconos
            .Text = My.Resources.StringResources.CambiarIP + ":"

            .Margin = New Padding(3, 0, 3, 0)

            .BackColor = Color.Transparent

            .Enabled = False

            '' añadimos el click handler
            AddHandler .Click, AddressOf mnuChangeIPMouseClick

        End With

        tbxChangeIP = New ToolStripTextBox
        With tbxChangeIP
            ' Fifteen characters fit the longest dotted IPv4 text, 255.255.255.255.
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            ' The change-IP box starts with the same DiscoverRemoteIp value as the search box.
            .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings.Item("DiscoverRemoteIp").Value
            .AutoSize = False
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle

            .BackColor = COLOR_TBX_DISABLED

            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center

            AddHandler .TextChanged, AddressOf tbxChangeIPTextChange

        End With

        btnFactoryReset = New ToolStripButton
        With btnFactoryReset
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.factoryIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT

            '' textos e iconos
            .Text = My.Resources.StringResources.ResetDeFrabrica

            .Margin = New Padding(3, 0, 3, 0)

            .BackColor = Color.Transparent

            .Enabled = False

            .TextAlign = ContentAlignment.MiddleCenter
            '' añadimos el click handler
            AddHandler .Click, AddressOf mnuFactoryResetMouseClick

        End With

        _frmLiveDevices.tsToolBar.Items.AddRange(New ToolStripItem() {lblDiscDevs,
                                                                      btnIdentify,
                                                                      New ToolStripSeparator(),
                                                                      btnChangeIP,
                                                                      tbxChangeIP,
                                                                      New ToolStripSeparator(),
                                                                      btnFactoryReset
                                                                      })

        '' filtros y ¿modificadores? para la búsqueda

        lblNetSearch = New ToolStripLabel
        With lblNetSearch
            .AutoSize = True
            .Padding = New Padding(.Padding.Left, .Padding.Top, COL_SN, .Padding.Bottom)
            .TextAlign = ContentAlignment.TopLeft

            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
            .Text = My.Resources.StringResources.BuscarEquipos + ": "
        End With

        chkRemoteIP = New ToolStripCheckBox
        With chkRemoteIP
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.FiltroPorIP + ":"

            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .AutoSize = True
            .Checked = False

            ' Both range checkboxes share one handler, which re-runs discovery.
            AddHandler .CheckedChanged, Sub() hCheckTbxIPChange()


        End With


        tbxRemoteIP = New ToolStripTextBox
        With tbxRemoteIP
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings.Item("DiscoverRemoteIp").Value
            .AutoSize = False
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle

            .BackColor = COLOR_TBX_DISABLED

            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center

            AddHandler .TextChanged, AddressOf hTbxRemoteIPTextChange

        End With

        chkRemoteIP2 = New ToolStripCheckBox
        With chkRemoteIP2
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.a_Hacia

            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .AutoSize = True
            .Checked = False

            .Margin = New Padding(5, 0, 0, 0)

            AddHandler .CheckedChanged, Sub() hCheckTbxIPChange()

        End With

        tbxRemoteIP2 = New ToolStripTextBox
        With tbxRemoteIP2
            .MaxLength = 15
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .Text = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings.Item("DiscoverRemoteIp2").Value
            .AutoSize = False
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Width = 100
            .BorderStyle = BorderStyle.FixedSingle

            .BackColor = COLOR_TBX_DISABLED

            .Margin = New Padding(3, 0, 3, 0)
            .TextBoxTextAlign = HorizontalAlignment.Center

            AddHandler .TextChanged, AddressOf hTbxRemoteIPTextChange

        End With

        chkModelFilter = New ToolStripCheckBox
        With chkModelFilter
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.FiltroPorModelo + ":"

            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .AutoSize = True
            .Checked = False

            .Margin = New Padding(3, 0, 3, 0)

            AddHandler .CheckedChanged, Sub() hCheckModelFilter()

        End With


        cbxModelFilter = New ToolStripComboBox()
        With cbxModelFilter
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .ForeColor = Color.Black
            .FlatStyle = FlatStyle.Flat
            .AutoSize = False
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Width = 85

            .Items.AddRange(COMBO_OPS_SYS_CTRL_MODELS)
            .Items.AddRange(COMBO_OPS_SYS_EXT_MODELS)
            ' Needs at least one model in the two arrays. The TextChanged handler is attached
            ' after this line, so the initial selection does not refresh the grid.
            .SelectedIndex = 0

            .Margin = New Padding(3, 0, 3, 0)

            .AutoCompleteMode = AutoCompleteMode.Append

            AddHandler .TextChanged, Sub() hComboModelFilter()

            AddHandler .Paint, AddressOf CustomMenuStripRenderer.hToolStripComboBoxPaint

        End With


        btnRefresh = New ToolStripButton
        With btnRefresh
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.RefreshIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT

            '' textos e iconos
            .Text = My.Resources.StringResources.ActualizarInfo

            .Margin = New Padding(3, 0, 3, 0)

            .BackColor = Color.Transparent

            .Enabled = True

            '' añadimos el click handler
            AddHandler .Click, AddressOf mnuRefreshMouseClick

        End With

        _frmLiveDevices.tsToolBar2.Items.AddRange(New ToolStripItem() {lblNetSearch,
                                                                      chkModelFilter,
                                                                      cbxModelFilter,
                                                                      New ToolStripSeparator(),
                                                                      chkRemoteIP,
                                                                      tbxRemoteIP,
                                                                      chkRemoteIP2,
                                                                      tbxRemoteIP2,
                                                                      New ToolStripSeparator(),
                                                                      btnRefresh
                                                                      })

        _frmLiveDevices.pnlTopBar.Hide()
        _frmLiveDevices.tsToolBar.Show()
        _frmLiveDevices.tsToolBar2.Show()

        _frmFirmwareFilesFoundLocal.tsToolBar.Show()


        btnBrowse = New ToolStripButton
        With btnBrowse
            .Image = My.Resources.openIcon
            .ImageAlign = ContentAlignment.MiddleLeft

            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT

            '' textos e iconos
            .Text = My.Resources.StringResources.Explorar


            .Margin = New Padding(0, 0, 5, 0)

            .BackColor = Color.Transparent

        End With

        _frmFirmwareFilesFoundLocal.tsToolBar.Items.Add(btnBrowse)


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' se añade el manejador de click 
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        AddHandler btnUpdate.Click, AddressOf mnuFirmwareUpdateCancelMouseClick
        AddHandler btnCancel.Click, AddressOf mnuFirmwareUpdateCancelMouseClick
        AddHandler btnBrowse.Click, AddressOf mnuBrowseFirmwareFilesMouseClick

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' fbdSelectFolder is for browse firmware files
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        fbdSelectFolder = New FolderBrowserDialog()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' timer de timeout de los equipos
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        tmrTimeoutDevices = New Timer()
        ' Started at construction, so timeouts are checked even before the window is shown.
        ' Attaching the handler after Start is fine because the first Tick comes one interval
        ' later.
        tmrTimeoutDevices.Interval = DISCOVER_TMR_DEVICE_TIMEOUT
        tmrTimeoutDevices.Start()
        AddHandler tmrTimeoutDevices.Tick, AddressOf pSetTimeoutDevices

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Me.Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)

        If Not Me._disposed Then

            If disposing Then

                Me._disposed = True

                If Not btnBrowse Is Nothing Then btnBrowse.Dispose()
                If Not btnUpdate Is Nothing Then btnUpdate.Dispose()
                If Not btnCancel Is Nothing Then btnCancel.Dispose()

                If Not btnIdentify Is Nothing Then btnIdentify.Dispose()
                If Not btnChangeIP Is Nothing Then btnChangeIP.Dispose()
                If Not btnFactoryReset Is Nothing Then btnFactoryReset.Dispose()
                If Not btnRefresh Is Nothing Then btnRefresh.Dispose()

                If Not chkModelFilter Is Nothing Then chkModelFilter.Dispose()
                If Not chkRemoteIP Is Nothing Then chkRemoteIP.Dispose()
                If Not chkRemoteIP2 Is Nothing Then chkRemoteIP2.Dispose()

                If Not cbxModelFilter Is Nothing Then cbxModelFilter.Dispose()

                If Not lblDiscDevs Is Nothing Then lblDiscDevs.Dispose()
                If Not lblNetSearch Is Nothing Then lblNetSearch.Dispose()

                If Not _frmLiveDevices Is Nothing Then _frmLiveDevices.Dispose()

                If Not _frmFirmwareFilesFoundLocal Is Nothing Then _frmFirmwareFilesFoundLocal.Dispose()

                ' The timer is stopped before disposal so no Tick reaches a disposed grid.
                If Not tmrTimeoutDevices Is Nothing Then
                    tmrTimeoutDevices.Stop()
                    tmrTimeoutDevices.Dispose()
                End If

                If listFirmwareFiles IsNot Nothing Then
                    listFirmwareFiles.Clear()
                    listFirmwareFiles = Nothing
                End If
                ' Close comes before Dispose so a window that is still open goes through
                ' FormClosed and raises the firmware stop notification.
                If Not _frmWindow Is Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If

            End If

        End If

    End Sub

    Public Function fbVisible() As Boolean

        Return _frmWindow.Visible

    End Function

    ''' <summary>
    ''' Clears both grids, reloads the file list, colours the IP boxes and starts discovery from the
    ''' current filter state, then shows the window modally. ShowDialog returns only when the window
    ''' closes.
    ''' </summary>
    Public Sub pShowFirmwareWindow()

        '' por si hubiera datos de la sesión anterior
        _frmLiveDevices.dgvShowInfoRowsClear()
        _frmFirmwareFilesFoundLocal.dgvShowInfoRowsClear()

        '' se actualizan los ficheros que hubiera en la carpeta seleccionada
        refreshFirmwareSelectedFolder()

        '' when ready the ip adresses are checked to show a green color
        hTbxIPTextChange(tbxRemoteIP, New System.EventArgs)
        ' The TextChanged handlers were attached after the boxes received their configured text,
        ' so the first colours are set here.
        hTbxIPTextChange(tbxRemoteIP2, New System.EventArgs)
        hTbxIPTextChange(tbxChangeIP, New System.EventArgs)
        hCheckTbxIPChange()

        '' se muestra la ventana de forma modal
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)

    End Sub

    Public Sub pClearLiveDevices()

        Try

            '' parece que da algún problema cuando está oculto
            If Not _frmLiveDevices Is Nothing Then

                _frmLiveDevices.dgvShowInfoRowsClear()

            End If

        Catch ex As Exception
        End Try

    End Sub

    Public Sub pUpdateLiveDevice(ByVal discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)

        ' Invoke runs the body on the thread that owns the windows and waits for it to finish, so
        ' discovery reports may arrive from another thread.
        clsNEOcGUI.frmMain.Invoke(New MethodInvoker(Sub()
                                                     '' indica si la línea ya existía
                                                     Dim fbFirstRowFound As Boolean = False

                                                     Dim SelectedEquip As IEquipment = Nothing
                                                     ' Stays empty unless the key maps to linked
                                                     ' equipment, which gets its Id as two digits: 7
                                                     ' becomes "07".
                                                     Dim newId As String = ""
                                                     Dim newHw As String = String.Empty
                                                     ' Text colour for the row. It stays black only when
                                                     ' a loaded system maps the key to linked equipment.
                                                     Dim rowBackColor As Color = Color.Black
                                                     ' Rows found by MAC or IP that must give way to a
                                                     ' keyed row. They are removed only after the scan
                                                     ' over the grid.
                                                     Dim rowsToEliminateCollection As New Collection
                                                     Dim fwRowsDontMatch As Boolean = False


                                                     Try
                                                         '' se vefica que care el modelo seleccionado como filtro
                                                         If chkModelFilter.Checked Then
                                                             ' The filter compares model codes, not display
                                                             ' strings, for both the report and the combo text. A
                                                             ' non-matching report is ignored entirely, so rows
                                                             ' already listed stay until the grid is cleared.
                                                             If foGetNEOModelCodeFromNEOModelString(discoveredDevice.model) <> foGetNEOModelCodeFromNEOModelString(cbxModelFilter.Text) Then
                                                                 fwRowsDontMatch = True
                                                             End If
                                                         End If

                                                         '' si no corresponde con el seleccionado como filtro, lo descartamos
                                                         If Not fwRowsDontMatch Then

                                                             '' em primer lugar se comprueba si se está descubriendo con clave o sin ella
                                                             If Not General.Sistema Is Nothing Then
                                                                 '' se está dewscubriendo con clave, el equipo forma parte del sistema, por lo tanto

                                                                 '' se obtiene el equipo
                                                                 If discoveredDevice.key <> String.Empty Then

                                                                     SelectedEquip = General.Sistema.getEquipment(discoveredDevice.key)

                                                                     '' si el equipo se ha encontrado en el sistema
                                                                     If Not SelectedEquip Is Nothing Then

                                                                         '' si es el equipo maestro, ocultamos el identificador
                                                                         If SelectedEquip.Linked Then

                                                                             '' el equip se esta descubriendo con clave y existe
                                                                             '' fila
                                                                             newId = String.Format("{0:00}", SelectedEquip.Id)
                                                                         Else
                                                                             '' si no se está trabajando con un maestro no se lista
                                                                             rowBackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE

                                                                         End If
                                                                     Else

                                                                         '' si no existe el equipo asociado a la clave, se lista el devId
                                                                         rowBackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE

                                                                     End If
                                                                 Else

                                                                     ''  se está descubriendo con clave pero nosehan cargado los parámetros
                                                                     '' del equipo: error de datos
                                                                     rowBackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_UPDATE_DEVICE_PARAMETERS_ERRORS

                                                                 End If
                                                             Else
                                                                 '' se esta descubriendo sin clave por lo que se desconoce si está enalzado; si tiene no tiene clave suponemos que no está linkado
                                                                 If discoveredDevice.key = String.Empty Then
                                                                     '' en cualquier caso  no se pinta
                                                                     rowBackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_UPDATE_DEVICE_PARAMETERS_ERRORS
                                                                 Else

                                                                     '' si existe clave, el DevId es dicha clave y no hay más
                                                                     rowBackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE

                                                                 End If
                                                             End If

                                                             '' se cachean equipos conectados por ZALROVIO, de esta forma, ahora
                                                             '' se pueden añadir multiples equipos por línea física. Si estos tienen el
                                                             '' mismo código de equipo no saldrán diferenciados, salvo por sus versiones de FW.
                                                             If discoveredDevice.type = "mpsmic" OrElse
                                                                     discoveredDevice.type = "mpsmicplus" OrElse
                                                                     discoveredDevice.type = "vapmic" OrElse
                                                                     discoveredDevice.type = "vapdemic" OrElse
                                                                     ((discoveredDevice.type = "nexoacsi") AndAlso discoveredDevice.ACSIdir > 0) OrElse
                                                                     (discoveredDevice.type = STR_SYS_UNKNOWN AndAlso discoveredDevice.ACSIdir > 0) Then
                                                                 ' ZALROVIO-connected devices share the physical IP of
                                                                 ' their line, so the ZALROVIO address is appended to
                                                                 ' keep them apart. An ip "a.b.c.d" with ACSIdir 3
                                                                 ' becomes "a.b.c.d@3", and this suffixed text is
                                                                 ' what the IP column stores and what firmware
                                                                 ' requests receive.
                                                                 discoveredDevice.ip = discoveredDevice.ip + "@" + discoveredDevice.ACSIdir.ToString

                                                             End If


                                                             ' A row matches first by key, when the report's key
                                                             ' is not empty and equals the row's key. Otherwise
                                                             ' it matches by MAC when both MACs are non-empty, or
                                                             ' by IP when both MACs are empty. The first row that
                                                             ' gets updated ends the loop, so one report updates
                                                             ' at most one row.
                                                             For Each row As DataGridViewRow In _frmLiveDevices.dgvShowInfo.Rows

                                                                 '' usamos la clave del equipo cómo identificado único, en el caso de no disponer de clave buscaremos equipos por IP,se actualizará la clave del equipo encontrado.

                                                                 '' se buscan equipos con el mismo DevId
                                                                 If row.Cells(COL_KEY).Value = discoveredDevice.key And discoveredDevice.key <> String.Empty Then

                                                                     fbFirstRowFound = True

                                                                     '' se pasa el lastSeen guardado en la clase
                                                                     row.Cells(COL_LASTSEEN).Value = discoveredDevice.lastSeen

                                                                     '' se pasa el tag del último seen
                                                                     row.Cells(COL_LASTSEEN).Tag = Now

                                                                     '' se copia la key sobre el invLine
                                                                     row.Cells(COL_KEY).Value = discoveredDevice.key

                                                                     '' se pasa el id o el primary
                                                                     row.Cells(COL_ID).Value = newId

                                                                     '' la versión de FW se cachea sólo por línea
                                                                     row.Cells(COL_FW).Value = discoveredDevice.versionFW

                                                                     '' el número de serie se cachea sólo por línea
                                                                     row.Cells(COL_SN).Value = discoveredDevice.serial

                                                                     '' la ip comprobamos que está linkada por puerto UDP por línea física
                                                                     '' podemos sustituirla
                                                                     If Not row.Cells(COL_IP).Tag Then
                                                                         ' While the IP cell's Tag is True, the stored IP is
                                                                         ' kept and later reports cannot replace it. The Tag
                                                                         ' is OR-ed with ldadisc just below, so once True it
                                                                         ' stays True for the life of the row.
                                                                         row.Cells(COL_IP).Value = discoveredDevice.ip
                                                                     End If

                                                                     '' si la actualización es por MELDAREL y ya indica que el DH está activo  lo mantenemos
                                                                     row.Cells(COL_IP).Tag = row.Cells(COL_IP).Tag Or discoveredDevice.ldadisc

                                                                     For Each sCell As DataGridViewCell In row.Cells
                                                                         ' Per-cell styles take precedence over the row's
                                                                         ' DefaultCellStyle, so this also undoes the grey set
                                                                         ' by pSetTimeoutDevices. A keyless MAC or IP match
                                                                         ' also clears the grey, below.
                                                                         sCell.Style.ForeColor = rowBackColor
                                                                     Next

                                                                     '' si la versión es distinta y la nueva es mayor que 0 (No se ha descubierto vía ZALROVIO) la copiaremos
                                                                     '' este truco cachea el updateable
                                                                     If row.Cells(COL_MODEL).Tag Is Nothing OrElse
                                                                             row.Cells(COL_MODEL).Tag = 0 OrElse
                                                                             (row.Cells(COL_MODEL).Tag > 0 AndAlso discoveredDevice.ACSIversion > 0) Then
                                                                         ' The ZALROVIO version cached in the model cell's Tag is
                                                                         ' replaced when nothing or 0 is cached, or when both
                                                                         ' the old and new values are positive. A positive
                                                                         ' cached version is therefore never overwritten by
                                                                         ' 0. A Tag of 2 is what enables Identify for rows
                                                                         ' that are not Neo types.
                                                                         row.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                     End If

                                                                     ' This branch does not touch the model text,
                                                                     ' description, MAC, type or ZALROVIO columns. Those keep
                                                                     ' the values from the report that created the row.
                                                                     Exit For

                                                                 ElseIf ((row.Cells(COL_MAC).Value <> String.Empty) And (discoveredDevice.mac <> String.Empty) And row.Cells(COL_MAC).Value = discoveredDevice.mac) Or
                                                                         (row.Cells(COL_MAC).Value = String.Empty And discoveredDevice.mac = String.Empty And row.Cells(COL_IP).Value = discoveredDevice.ip) Then
                                                                     '' respetar un equipo ip acsidir acisprio, en caso de presentarse el mismo ya gestiton la actualización de fw
                                                                     If discoveredDevice.key = String.Empty Then

                                                                         ' Reached only for reports without a key, so the
                                                                         ' row's key stays as it was. This branch clears the
                                                                         ' per-cell colour so the row's cached colour shows.
                                                                         fbFirstRowFound = True

                                                                         For Each sCell As DataGridViewCell In row.Cells
                                                                             sCell.Style.ForeColor = Color.Empty
                                                                         Next

                                                                         '' se pasa el lastSeen guardado en la clase
                                                                         row.Cells(COL_LASTSEEN).Value = discoveredDevice.lastSeen

                                                                         '' se pasa el tag del último seen
                                                                         row.Cells(COL_LASTSEEN).Tag = Now

                                                                         '' se pasa el id o el primary
                                                                         If newId <> String.Empty Then row.Cells(COL_ID).Value = newId

                                                                         ' The ID is overwritten above only when a non-empty
                                                                         ' one was computed. Firmware and serial are always
                                                                         ' refreshed here.
                                                                         row.Cells(COL_FW).Value = discoveredDevice.versionFW

                                                                         '' el número de serie se cachea sólo por línea
                                                                         row.Cells(COL_SN).Value = discoveredDevice.serial

                                                                         '' la ip comprobamos que está linkada por puerto UDP por línea física
                                                                         '' podemos sustituirla
                                                                         If Not row.Cells(COL_IP).Tag Then
                                                                             row.Cells(COL_IP).Value = discoveredDevice.ip
                                                                         End If

                                                                         '' si la actualización es por MELDAREL y ya indica que el DH está activo  lo mantenemos
                                                                         row.Cells(COL_IP).Tag = row.Cells(COL_IP).Tag Or discoveredDevice.ldadisc

                                                                         '' se pasa el modelo y si se encuentita el modelo, la decripción
                                                                         row.Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)

                                                                         '' la versión de ZALROVIO se cachea por línea física y no se puede sobrescribir con 0
                                                                         If row.Cells(COL_MODEL).Tag Is Nothing OrElse row.Cells(COL_MODEL).Tag = 0 OrElse (row.Cells(COL_MODEL).Tag > 0 AndAlso discoveredDevice.ACSIversion > 0) Then
                                                                             ' Same rule as the key branch: a cached positive
                                                                             ' ZALROVIO version survives later reports that carry 0.
                                                                             row.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion
                                                                         End If

                                                                         '' la descripción se cachea sólo por línea
                                                                         row.Cells(COL_DESC).Value = discoveredDevice.description
                                                                         Exit For
                                                                     Else
                                                                         ' A row found by MAC or IP while the report carries
                                                                         ' a key is marked for removal. A new keyed row is
                                                                         ' then added below, unless a later row matches by
                                                                         ' key. Removal waits until the loop ends so the Rows
                                                                         ' collection is not changed while it is being
                                                                         ' enumerated.
                                                                         rowsToEliminateCollection.Add(row)
                                                                     End If


                                                                 End If
                                                             Next

                                                             '' si no se ha encontrado la línea, se añade una nueva
                                                             If Not fbFirstRowFound Then

                                                                 ' CreateCells builds one cell per grid column, so
                                                                 ' the COL_ indexes below are valid before the row
                                                                 ' joins the grid.
                                                                 Dim rowTemp As New DataGridViewRow()

                                                                 rowTemp.CreateCells(_frmLiveDevices.dgvShowInfo)

                                                                 With rowTemp

                                                                     '' se guarda la línea temp en una variable para realizar el llenado más cómodo
                                                                     Dim templine As DataGridViewRow = rowTemp

                                                                     ' se cachea el color de la linea para los distintos elementos que la vayan actualizando
                                                                     templine.DefaultCellStyle.ForeColor = rowBackColor

                                                                     '' se pasa el tipo de dispositivo
                                                                     templine.Cells(COL_TYPE).Value = discoveredDevice.type

                                                                     '' se copia la key sobre el invLine
                                                                     templine.Cells(COL_KEY).Value = discoveredDevice.key

                                                                     '' se copia la ACSIdir sobre el invLine
                                                                     templine.Cells(COL_ACSIDIR).Value = discoveredDevice.ACSIdir

                                                                     '' se copia la ACSIprio  sobre el invLine
                                                                     templine.Cells(COL_ACSIPRIO).Value = discoveredDevice.ACSIprio

                                                                     '' se pasa el id o el primary
                                                                     templine.Cells(COL_ID).Value = newId

                                                                     '' se pasa el modelo y si se encuentita el modelo, la decripción
                                                                     templine.Cells(COL_MODEL).Value = fsGetScreenModelNamesFromInnerModelNames(discoveredDevice.model)
                                                                     ' First ZALROVIO version seen for this row. Later
                                                                     ' reports follow the rule that 0 never overwrites a
                                                                     ' positive value.
                                                                     templine.Cells(COL_MODEL).Tag = discoveredDevice.ACSIversion

                                                                     '' la descripción se cachea sólo por línea
                                                                     templine.Cells(COL_DESC).Value = discoveredDevice.description

                                                                     '' se pasa la ip
                                                                     templine.Cells(COL_IP).Value = discoveredDevice.ip
                                                                     ' ldadisc seeds the IP lock flag. Later reports can
                                                                     ' only OR into it.
                                                                     templine.Cells(COL_IP).Tag = discoveredDevice.ldadisc

                                                                     '' se pasa la mac
                                                                     templine.Cells(COL_MAC).Value = discoveredDevice.mac

                                                                     '' se pasa el número de serie
                                                                     templine.Cells(COL_SN).Value = discoveredDevice.serial

                                                                     '' se pasa el lastSeen guardado en la clase
                                                                     templine.Cells(COL_LASTSEEN).Value = discoveredDevice.lastSeen

                                                                     '' se pasa el tag del último seen
                                                                     templine.Cells(COL_LASTSEEN).Tag = Now

                                                                     '' se pasa la versión del fw
                                                                     templine.Cells(COL_FW).Value = discoveredDevice.versionFW

                                                                     '' se añade la línea
                                                                     _frmLiveDevices.dgvShowInfoRowsAdd(rowTemp)

                                                                 End With
                                                             End If

                                                             '' se eliminan las filas sobrantes
                                                             For Each item As DataGridViewRow In rowsToEliminateCollection
                                                                 _frmLiveDevices.dgvShowInfo.Rows.Remove(item)
                                                             Next
                                                             rowsToEliminateCollection.Clear()

                                                         End If

                                                     Catch ex As Exception
                                                     End Try

                                                 End Sub))

    End Sub

    ''' <summary>
    ''' Greys rows that have not been updated for more than 30 seconds, measured from the time
    ''' stamped in the last-seen cell's Tag. It runs on the UI thread from the Windows Forms timer,
    ''' so no Invoke is needed. A matching update in pUpdateLiveDevice sets the colour back.
    ''' </summary>
    Public Sub pSetTimeoutDevices()

        Try

            Dim bkColEllapsed As Color = Color.FromArgb(128, 128, 128)

            '' pasados 30 segundos sin respuesta se marcan los elementos como caducados
            For Each row As DataGridViewRow In _frmLiveDevices.dgvShowInfo.Rows

                ' A gap of 31 seconds greys the row and a gap of 30 does not. With ticks every
                ' DISCOVER_TMR_DEVICE_TIMEOUT milliseconds, the change can lag by up to one
                ' interval.
                If DateDiff(DateInterval.Second, CDate(row.Cells(COL_LASTSEEN).Tag), Now) > 30 Then

                    '' se cambian de color cuando pasan X segundos sin ser vistos
                    For Each sCell As DataGridViewCell In row.Cells
                        sCell.Style.ForeColor = bkColEllapsed
                    Next

                End If

            Next

        Catch ex As Exception
        End Try


    End Sub

    '' proxy del cliente delegando con el frmFirmware como capa gráfica
    Private Sub raiseDeviceFirmwareStop()

        clsNEOcGUI.raiseDeviceFirmwareStop()

    End Sub

    '' proxy del cliente delegando con el frmFirmware como capa gráfica
    Private Sub raiseDeviceFirmwareStart()

        clsNEOcGUI.raiseDeviceFirmwareStart()

    End Sub

    ''' <summary>
    ''' Only OK changes the folder and refreshes the list; Cancel keeps the previous folder. Reset
    ''' clears the settings left from the last use before they are set again.
    ''' </summary>
    Private Sub mnuBrowseFirmwareFilesMouseClick(ByVal sender As Object, e As EventArgs)

        With fbdSelectFolder

            .Reset()

            '' si fuera necesario ampliar la configuración de la instancia del windows dependiente del sistema iría aquí según:
            '' https://books.google.es/books?id=uZl8eGKucWQC&pg=PA122&lpg=PA122&dq=vb.net+folderbrowserdialog+show+own+toolbar!!!&source=bl&ots=aByRgCJvJ0&sig=iHKx8by2ACXP_HGSqmJVl_7-CT8&hl=es&sa=X&ved=0ahUKEwiXsNXk6Y3WAhXJOhQKHQ24A-8Q6AEIUDAE#v=onepage&q=vb.net%20folderbrowserdialog%20show%20own%20toolbar!!!&f=false

            '' se añade una descripción explicativa
            .Description = My.Resources.StringResources.SelectFolder

            '' carpeta por defecto
            .SelectedPath = _selectedFolder

            '' no es posible crear carpetas
            .ShowNewFolderButton = False

            .RootFolder = Environment.SpecialFolder.MyComputer

            If .ShowDialog = DialogResult.OK Then

                _selectedFolder = .SelectedPath

                '' se actualizan los ficheros que hubiera en la carpeta seleccionada
                refreshFirmwareSelectedFolder()

            End If

            .Dispose()

        End With


    End Sub

    ''' <summary>
    ''' Update needs exactly one firmware file selected, while Cancel needs none. Both need at least
    ''' one device, and all devices must share one firmware type, which is then taken from the first
    ''' selected row. Cancel is refused for masters. Cancel always sends an empty target, and Update
    ''' sends an empty target if no file id matches.
    ''' </summary>
    Private Sub mnuFirmwareUpdateCancelMouseClick(ByVal sender As Object, e As EventArgs)

        '' qué se va a hacer, actualizar o cancelar
        Dim fwAction As FirmwareAction

        '' comprobamos que cabe el boton de acción realizada
        If CType(sender, ToolStripButton).Equals(btnUpdate) Then

            ''  actualizar
            fwAction = FirmwareAction.Update

        ElseIf CType(sender, ToolStripButton).Equals(btnCancel) Then

            ''  cancelar
            fwAction = FirmwareAction.Cancel

        Else

            '' fully wrong
            Exit Sub

        End If

        '' se hubiera seleccionado un dispositivo fijo
        If (_frmFirmwareFilesFoundLocal.dgvShowInfo.SelectedRows.Count = 1) Or (fwAction = FirmwareAction.Cancel) Then

            '' Si hubiera seleecionado un dispositivo parex ver que seleccionaramos generado una lista con los dispositivos compatibles
            If _frmLiveDevices.dgvShowInfo.SelectedRows.Count >= 1 Then

                '' se comprueba si los dispositivos seleccionados son de un mismo tipo, de ahí se obtendrá el tipo de fw que habrá que lanzarles
                If fbCheckcompatibleDevices() <> 0 Then

                    '' tipo de fw taget a usar
                    Dim fwTargetCode As FirmwareDevices

                    '' cesta de selección de firmware
                    Dim fwTarget As String = String.Empty

                    '' se obtienen las direcciones ip de los dispositivos seleccionados
                    Dim deviceIps() As String = {}
                    ' The upper bound is Count - 1, so three selected rows give indices 0 to 2.
                    ' IPs of ZALROVIO rows keep their "@dir" suffix.
                    ReDim deviceIps(_frmLiveDevices.dgvShowInfo.SelectedRows.Count - 1)
                    For i As Integer = 0 To deviceIps.Length - 1
                        deviceIps(i) = _frmLiveDevices.dgvShowInfo.SelectedRows(i).Cells(COL_IP).Value
                    Next

                    '' obtenemos el tipo de dispositivo de fw seleccionado
                    fwTargetCode = foGetFirmwareTypeFromDeviceType(_frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_TYPE).Value)

                    '' si el tipo de fw a enviar es de un master y se está tratando de cancelar
                    If fwTargetCode = FirmwareDevices.NeoMasterDevice And fwAction = FirmwareAction.Cancel Then
                        '' los nexoMasters no tienen ningún fw en espera que se pueda sobrescrbir
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFirmwareCancelarSoloZALROVIO, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        ' A master cancel stops here and no request is raised.
                        Exit Sub

                    Else
                        '' el destino, en el caso de un master, lo obtendrán de la línea del zalrovio
                        '' el caso del actualizar es el único diferente y necesita la ubicación del fichero
                        If fwAction = FirmwareAction.Update Then

                            ' listFirmwareFiles stays Nothing until a refresh finds files. A
                            ' selected file row means it has been filled.
                            For Each fwFile As Firmware In listFirmwareFiles

                                ' The grid shows the same id string that is stored in
                                ' listFirmwareFiles, so equal ids link the selected row to its
                                ' full path.
                                If Object.Equals(_frmFirmwareFilesFoundLocal.dgvShowInfo.SelectedRows(0).Cells(COL_ID_FW).Value, fwFile.id) Then

                                    fwTarget = fwFile.File

                                    Exit For
                                End If

                            Next

                        End If

                    End If

                    '' lanzamos el evento
                    clsNEOcGUI.raiseFirmwareActionRequest(fwTargetCode, fwAction, deviceIps, fwTarget)

                Else

                    '' se muestra un mensaje con el aviso
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFirmwareDispositivosIncompatibles, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                End If
            Else

                '' debe de seleccionar almeno un dispositivo

                '' se muestra un mensaje con el aviso
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFirmwareDebeSeleciconarDispositivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

            End If

        Else

            '' debe de seleccionar a un fichero de firmware

            '' se muestra un mensaje con el aviso
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFirmwareDebeSeleccionarFichero, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

        End If

    End Sub

    Private Sub mnuIdentifyMouseClick(ByVal sender As Object, e As EventArgs)

        '' si hay una fila seleccionada y es un nexoMaster
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            With _frmLiveDevices.dgvShowInfo

                ' These are the same conditions the selection handler uses to enable Identify, so
                ' keep both lists in step.
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" OrElse
                    ((.SelectedRows(0).Cells(COL_MODEL).Tag IsNot Nothing) AndAlso (.SelectedRows(0).Cells(COL_MODEL).Tag = 2)) Then

                    '' se identifica el equipo por su mac e ip
                    clsNEOcGUI.raiseIdentifyDevice(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value)

                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Returns True when every selected row maps to the same firmware type, which includes all rows
    ''' being Unknowm. A single row is always compatible, and an empty selection is not. The Boolean
    ''' is converted to FirmwareDevices, so True arrives as a nonzero value, which is what the
    ''' caller's &lt;&gt; 0 test relies on.
    ''' </summary>
    Private Function fbCheckcompatibleDevices() As FirmwareDevices

        Dim fbCompatible As Boolean = True

        Dim deviceKey As FirmwareDevices = FirmwareDevices.Unknowm

        '' obtener los datos de los dispositivos seleccionados y ver si se trata de más de uno y si son compatibles
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 0 Then


            If _frmLiveDevices.dgvShowInfo.SelectedRows.Count > 1 Then


                deviceKey = foGetFirmwareTypeFromDeviceType(_frmLiveDevices.dgvShowInfo.SelectedRows(0).Cells(COL_TYPE).Value)

                ' Compares rows 1 to Count - 1 against row 0. With Count 3, the loop checks
                ' indices 1 and 2.
                For i As Integer = 2 To _frmLiveDevices.dgvShowInfo.SelectedRows.Count

                    If deviceKey <> foGetFirmwareTypeFromDeviceType(_frmLiveDevices.dgvShowInfo.SelectedRows(i - 1).Cells(COL_TYPE).Value) Then

                        fbCompatible = False

                        Exit For

                    End If

                Next

            End If

        Else

            fbCompatible = False

        End If

        '' se devuelve si los dispositivos seleccionados son compatibles
        Return fbCompatible

    End Function

    ''' <summary>
    ''' Maps the COL_TYPE string to a firmware type. Names not listed here, including nexoacsi, give
    ''' Unknowm.
    ''' </summary>
    Private Function foGetFirmwareTypeFromDeviceType(ByVal devType As String) As FirmwareDevices
        Select Case devType
            Case "mpsmic", "mpsmicplus", "vapmic", "vapdemic"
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
    ''' Lists files ending in NFW or BIN, in any letter case, from the selected folder. It falls
    ''' back to DEFAULT_APP_FILES_FULLPATH when the folder no longer exists. A failure while
    ''' reading the folder is shown to the user.
    ''' </summary>
    Private Sub refreshFirmwareSelectedFolder()

        '' se comprueba si la carpeta existe por si se hubiera eliminado o similar
        '' sino se reinserta la ruta general de ficheros de la aplicación
        Try

        '' si la ruta no existiera se seleccionaría la ruta por defecto
        If Not IO.Directory.Exists(_selectedFolder) Then
            _selectedFolder = DEFAULT_APP_FILES_FULLPATH
        End If

        ' GetFiles returns full paths from the top level only; subfolders are not searched.
        Dim fwFiles = My.Computer.FileSystem.GetFiles(_selectedFolder)

        _frmFirmwareFilesFoundLocal.lblTopBarTitle.Text = My.Resources.StringResources.FirmwaresEncontrados + " " + _selectedFolder

        '' para cada caso se añade una fila al _frmFirmwareFilesFoundLocal.dgv y se muestran los errores que no hubiera
        _frmFirmwareFilesFoundLocal.dgvShowInfoRowsClear()

        ' With no files, listFirmwareFiles keeps its previous content. The grid is empty, though,
        ' so none of those ids can be selected.
        If fwFiles.Count > 0 Then

            '' se inice un estructura de firmware para guardar relación entre nombres de archivo en carpeta y line in dgv
            Dim fwFile As New Firmware

            '' contador de identificadores de los ficheros
            Dim fwCounterId = 1


            '' guardamos datos de la nomenclatura y datos de la misma en la estructura de Firmware
            listFirmwareFiles = New List(Of Firmware)

            For Each fileName As String In fwFiles

                If fileName.ToUpperInvariant.EndsWith("NFW") Or fileName.ToUpperInvariant.EndsWith("BIN") Then

                    ' Ids count only the matching files, as "0001", "0002" and so on, and restart
                    ' at 1 on each refresh.
                    fwFile.id = fwCounterId.ToString("0000")

                    fwFile.File = fileName

                    ' Firmware is a Structure, so Add stores a copy, and reusing fwFile for the
                    ' next file leaves earlier entries unchanged. The grid shows only the file
                    ' name, so ...\fw\a.nfw shows as a.nfw.
                    listFirmwareFiles.Add(fwFile)

                    '' añadimos fila al dgv
                    _frmFirmwareFilesFoundLocal.dgvShowInfoRowsAdd(New Object() {fwFile.id, IO.Path.GetFileName(fileName)})

                    fwCounterId += 1

                End If

            Next

        End If

        Catch ex As Exception
            clsNEOcGUI.foShowOkDialog(ex.Message, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        End Try

    End Sub

    ''' <summary>
    ''' The WithEvents declaration on _frmLiveDevices is what makes this Handles clause work.
    ''' Identify, Change IP and Factory reset are enabled for a single selected row only, and any
    ''' other count disables all three. On Error Resume Next lets the remaining lines run when one
    ''' fails.
    ''' </summary>
    Private Sub frmPaMicsListDatagrid_SelectionChanged(sender As Object, e As EventArgs) Handles _frmLiveDevices.evDgvShowInfoSelectionChanged

        On Error Resume Next  '' si volviera a fallar, error indeterminado

        '' cambiamos la texto del botón en función de si es uno o son varios
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            With _frmLiveDevices.dgvShowInfo

                '' si el dispositivo seleccionado es un severo, autorizamos a poder identificarlo.
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" OrElse
                    ((.SelectedRows(0).Cells(COL_MODEL).Tag IsNot Nothing) AndAlso (.SelectedRows(0).Cells(COL_MODEL).Tag = 2)) Then

                    btnIdentify.Enabled = True

                Else
                    btnIdentify.Enabled = False

                End If

                '' si el dispositivo seleccionado es un master o una extensión, se autoriza el reset de fábrica según permisos
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" Then

                    ' Factory reset is offered only for neomaster and neoextension with DEV_Conf,
                    ' although the click handler also accepts the plus types.
                    btnFactoryReset.Enabled = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)

                Else
                    btnFactoryReset.Enabled = False

                End If

                '' se comprueba el permiso de seguridad para el cambio de ip de dispositivo
                If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then

                    '' finalmente se comprueba que el dispositivo que se ha seleccionado es un master, extension, masterplus, extensionmasterplus
                    If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse
                        .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                        .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" OrElse
                        .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then

                        '' se revive el estado del textBox
                        tbxChangeIP.Enabled = True
                        ' Re-runs validation so the box colour and btnChangeIP follow the current
                        ' text once the box is enabled.
                        tbxChangeIPTextChange(tbxChangeIP, Nothing)

                    Else

                        '' sino se puede cambiar la ip a un dispositivshow, ya que no es master ni extensión.
                        tbxChangeIP.Enabled = False
                        tbxChangeIPTextChange(tbxChangeIP, Nothing)
                        ' Must come after the call above, which enables the button whenever the
                        ' text is a valid IP.
                        btnChangeIP.Enabled = False

                    End If

                Else

                    '' se muestra el TextBox con la IP Disable
                    tbxChangeIP.Enabled = False
                    ' Without DEV_Conf, the colour is set directly instead of through validation.
                    tbxChangeIP.BackColor = COLOR_TBX_DISABLED
                    btnChangeIP.Enabled = False

                End If

            End With

        Else
            btnIdentify.Enabled = False
            btnChangeIP.Enabled = False
            btnFactoryReset.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Colours a box by IP validity and greys it when it is disabled. For tbxChangeIP it also
    ''' enables btnChangeIP only for valid text. Unlike the search boxes, it never starts discovery.
    ''' It is late-bound through sender, so it accepts any control with Text, Enabled and BackColor.
    ''' </summary>
    Private Sub tbxChangeIPTextChange(ByVal sender As Object, e As EventArgs)

        On Error Resume Next

        '' se comprueba que el formato de la IP es correcto
        If fbCustomIpCheck(sender.Text) Then

            '' se cambia el color del fondo a
            '' se revive el estado
            If sender.enabled Then
                sender.BackColor = COLOR_IP_OK
            Else
                sender.BackColor = COLOR_TBX_DISABLED
            End If

            '' si es sobre el tbax se revive btnChangeIP
            If sender.Equals(tbxChangeIP) Then
                btnChangeIP.Enabled = True
            End If

        Else

            '' se revive el nuevo estado, renove bkg
            If sender.enabled Then
                sender.BackColor = COLOR_IP_WRONG
            Else
                sender.BackColor = COLOR_TBX_DISABLED
            End If

            '' si es sobre el tbax se bloquea al btnChangeIP
            If sender.Equals(tbxChangeIP) Then
                btnChangeIP.Enabled = False
            End If

        End If

    End Sub

    Private Sub mnuChangeIPMouseClick(ByVal sender As Object, e As EventArgs)

        ' Validity is read back from the colour set by tbxChangeIPTextChange, so both places must
        ' keep using the same COLOR_IP_WRONG value.
        If tbxChangeIP.BackColor <> CType(COLOR_IP_WRONG, Color) Then

            '' si hay una fila seleccionada y es un nexoMaster
            If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then

                With _frmLiveDevices.dgvShowInfo

                    ' Only the four Neo types accept a new IP. For any other row the click does
                    ' nothing.
                    If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                        .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" OrElse .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then

                        '' individualmente se cambia la ip
                        clsNEOcGUI.raiseChangeDeviceIP(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value, tbxChangeIP.Text)

                    End If

                End With

            End If

        Else

            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

        End If

    End Sub

    Private Sub mnuFactoryResetMouseClick(ByVal sender As Object, e As EventArgs)

        '' si hay una fila seleccionada
        If _frmLiveDevices.dgvShowInfo.SelectedRows.Count = 1 Then

            With _frmLiveDevices.dgvShowInfo

                ' Only the four Neo types are reset; any other selected row is ignored.
                If .SelectedRows(0).Cells(COL_TYPE).Value = "neomaster" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextension" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neomasterplus" OrElse
                    .SelectedRows(0).Cells(COL_TYPE).Value = "neoextensionplus" Then

                    '' se lanza el factory reset
                    clsNEOcGUI.raiseDiscoverFactoryReset(.SelectedRows(0).Cells(COL_MAC).Value, .SelectedRows(0).Cells(COL_IP).Value)

                End If

            End With

        End If


    End Sub


    ''' <summary>
    ''' Runs discovery from the checkbox state. It searches a range when both boxes are checked and
    ''' both IPs are valid, one address when only the first box is checked, and every device
    ''' otherwise. The grid is then cleared so it refills from the new reports.
    ''' </summary>
    Private Sub hCheckTbxIPChange()

        ' Unchecking chkRemoteIP below raises CheckedChanged, which calls back into this method.
        ' The Static flag makes that nested call return at once, so the path that unchecks an
        ' invalid IP raises no discovery request of its own.
        Static fbReentrance As Boolean = False

        If Not fbReentrance Then

            '' la activa o desactiva si el input de llaves extended está activado
            fbReentrance = True

            ' The range end box is usable only while chkRemoteIP is checked. Its own Checked state
            ' is kept while it is disabled.
            chkRemoteIP2.Enabled = chkRemoteIP.Checked

            If chkRemoteIP.Checked And chkRemoteIP2.Checked Then

                '' se descubre un intervalo en concreto
                If fbCustomIpCheck(tbxRemoteIP.Text) And fbCustomIpCheck(tbxRemoteIP2.Text) Then

                    clsNEOcGUI.raiseDiscoverFromHereToThere(tbxRemoteIP.Text, tbxRemoteIP2.Text)

                Else
                    chkRemoteIP.Checked = False
                End If

            ElseIf chkRemoteIP.Checked Then
                '' se descubre total o parcialmente
                If fbCustomIpCheck(tbxRemoteIP.Text) Then

                    clsNEOcGUI.raiseDiscoverThis(tbxRemoteIP.Text)

                Else
                    chkRemoteIP.Checked = False
                End If
            Else
                clsNEOcGUI.raiseDiscoverAll()
            End If

            pRefreshLiveDevices()

            fbReentrance = False

        End If

    End Sub

    Private Sub hTbxIPTextChange(ByVal sender As Object, e As EventArgs)

        On Error Resume Next

        '' se comprueba que el formato de la IP es correcto
        If fbCustomIpCheck(sender.Text) Then

            '' se cambia el color del fondo a
            sender.BackColor = COLOR_IP_OK

        Else

            '' se revive el nuevo estado, renove bkg
            sender.BackColor = COLOR_IP_WRONG

        End If
    End Sub
    '' se comprueban los rangos de búsqueda y se ejecuta la búsqueda si son correctos
    '' se lanza un evento de búsqueda
    Private Sub hTbxRemoteIPTextChange(ByVal sender As Object, e As EventArgs)

        ' Every edit recolours the box. Discovery is raised only for a complete, valid setup: a
        ' range when both IPs are valid and the end box is enabled and checked, or a single
        ' address when the start box itself changed. Each raised request also clears the grid.
        On Error Resume Next

        '' se comprueba que el formato de la IP es correcto
        If fbCustomIpCheck(sender.Text) Then

            '' se cambia el color del fondo a
            sender.BackColor = COLOR_IP_OK

        Else

            '' se revive el nuevo estado, renove bkg
            sender.BackColor = COLOR_IP_WRONG

        End If

        '' se comprueban las IP y se lanza el evento siempre que lo adecuado
        If chkRemoteIP.Checked AndAlso
                fbCustomIpCheck(tbxRemoteIP.Text) AndAlso
                chkRemoteIP2.Enabled AndAlso
                chkRemoteIP2.Checked AndAlso
                fbCustomIpCheck(tbxRemoteIP2.Text) Then

            '' se descubre un intervalo en concreto
            clsNEOcGUI.raiseDiscoverFromHereToThere(tbxRemoteIP.Text, tbxRemoteIP2.Text)
            pRefreshLiveDevices()

        ElseIf sender.Equals(tbxRemoteIP) AndAlso
                chkRemoteIP.Checked AndAlso
                fbCustomIpCheck(tbxRemoteIP.Text) Then

            '' se descubre total o parcialmente
            clsNEOcGUI.raiseDiscoverThis(tbxRemoteIP.Text)
            pRefreshLiveDevices()

        End If

    End Sub

    '' evento que verifica los filtros por modelo
    Private Sub hCheckModelFilter()

        '' no se elimina ninguna fila ya que se usa el evento de descubrimiento con lo que
        '' las filas filtradas ocultas serán eliminadas en el proceso de refresciado, para
        '' evitar problemas con la gestión de visibilidad en fucnión del estado del
        '' CheckBox
        pRefreshLiveDevices()

    End Sub

    '' evento que verifica los filtros por modelo
    Private Sub hComboModelFilter()

        ' While the filter is off, changing the combo text has no effect.
        If chkModelFilter.Checked Then

            '' se mantiene el filtro por checkbox y se actualiza de acuerdo
            '' a las modificaciones del combo
            pRefreshLiveDevices()

        End If

    End Sub

    Private Sub mnuRefreshMouseClick(ByVal sender As Object, e As EventArgs)

        '' punto manual para la activación de un refresco de live Devices
        pRefreshLiveDevices()

    End Sub

    ''' <summary>
    ''' punto de entrada para la actualización del dgv de live devices
    ''' vacía la lista para que se vuelva a llenar con los equipos descubiertos
    ''' </summary>
    Public Sub pRefreshLiveDevices()

        '' se resetea el dgv para forzar una nueva búsqueda total de los objetos
        _frmLiveDevices.dgvShowInfo.Rows.Clear()

    End Sub

End Class

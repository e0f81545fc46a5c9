' Shows one kind of item at a time (matrix routing, zones, audio sources, messages, input or
' output channels) in a shared main grid, plus a second grid for messages on the backup
' controller. The constructor builds both grids' columns and toolbars once and wires their cell
' events. pShowList then picks the item type and config/status mode, derives a set of Boolean
' flags, sets column visibility, read-only state and button visibility, and requests data. Rows
' arrive through pAddZoneListEntry and pAddMsgBackupListEntry, which insert or update by padded
' id; pDataRefreshed then drops rows whose ids were not reported and re-sorts. Edits are compared
' with the value saved when the edit began and forwarded as clsNEOcGUI raise calls, while the
' shared _needDataRefresh flag, set on each list request, blocks click-started edits until
' pDataRefreshed clears it.
Imports NEOc.Log
Imports System.ComponentModel
Partial Public Class clsFormZoneList
    Implements IDisposable

#Region "Declarations"

#Region "Current Item Type (list mode)"

    'EVTES

    'EVTES

#End Region

#Region "GUI Elements"

    'add zones

    'messages


    'messages backup


    'routing

#End Region

    ''' <summary>
    ''' Column indices of the main grid. The constructor adds columns in exactly this order, so each
    ''' value must equal the position of its Columns.Add call. For example, the disarm checkbox
    ''' column is the ninth add and lands at index 8, DIS. Inserting a column means renumbering
    ''' every later member and moving its add to the matching place.
    ''' </summary>
    Friend Enum COLS As Integer
        ID = 0
        VA = 1
        DEVICE = 2
        TYPE = 3
        NAME = 4
        DESC = 5
        ZONE = 6
        NUM_CHS = 7
        ''' <summary>
        ''' Holds a Boolean from pAddZoneListEntry's disarm argument, shown in a checkbox column
        ''' that pShowList makes visible only for zones in a VA config list.
        ''' </summary>
        DIS = 8
        STATUS = 9
        GAIN_ZONE = 10
        MUTE_ZONE = 11
        GAIN_OUTPUT = 12
        GAIN = 13
        MUTE = 14
        USE_GAIN_VA = 15
        GAIN_VA = 16
        LEVEL = 17
        ''' <summary>
        ''' For each row, the LSE, LOUD and EQ cells also carry a Tag that pAddZoneListEntry sets to
        ''' False for directed rows, whose type equals the Remota resource.
        ''' </summary>
        LSE = 18
        LOUD = 19
        EQ = 20
        ENABLE_AMP_CH_SUP = 21
        FLT_STATUS = 22
        IS_SPARE_CH = 23
        ''' <summary>
        ''' Spare-channel cells are a combo whose items are filled just before each edit by
        ''' pCellBeginEdit.
        ''' </summary>
        SPARE_CH = 24
        SPARE_ACTIVE = 25
        OVERRIDE = 26
        SOURCE = 27
        SIZE = 28
        DURATION = 29
        SRATE = 30
    End Enum

    ''' <summary>
    ''' Column indices of the backup-message grid, again equal to the order of the constructor's
    ''' adds. Only ID and VA share values with COLS. pDataRefreshed reads the id through COLS.ID on
    ''' either grid, which works because both ID members are 0.
    ''' </summary>
    Friend Enum COLS_MSGS As Integer
        ID = 0
        VA = 1
        NAME = 2
        DESC = 3
        SIZE = 4
        DURATION = 5
        SRATE = 6
    End Enum

    ''' <summary>
    ''' Kind of item the main grid lists. pShowList stores it in _itemType and derives one Boolean
    ''' per kind from it. pCellEndEdit and hDdbMuteClick pass it on to clsNEOcGUI alongside channel
    ''' edits, so the receiver can tell inputs from outputs.
    ''' </summary>
    Public Enum ItemTypeToShow As Integer
        Matrix = 0
        Zone = 1
        AudioSource = 2
        Message = 3
        ChIn = 4
        ChOut = 5
    End Enum

#End Region

#Region "Constructors/Destructors"

    ''' <summary>
    ''' Builds both grids and every toolbar item once; later calls to pShowList only toggle
    ''' visibility, read-only state, titles and limits. Every toolbar button is created disabled
    ''' except btnZonesAddZones, and the three dropdowns start invisible. The grids' event handlers
    ''' are attached at the end, after all columns exist.
    ''' </summary>
    Sub New()

        ' Backup-message grid: embedded as a child form (TopLevel False) that fills its host and
        ' stays hidden until pShowList shows it for a message list with master/backup enabled.
        frmAudioMsgBackup = New clsFrmDatagridTemplate
        frmAudioMsgBackup.TopLevel = False
        frmAudioMsgBackup.Dock = DockStyle.Fill
        frmAudioMsgBackup.Hide()
        frmAudioMsgBackup.lblTopBarTitle.Text = String.Empty
        frmAudioMsgBackup.pnlTopBar.Height = 25

        With frmAudioMsgBackup.dgvShowInfo

            ' With EditOnKeystroke, typing on a selected cell starts an edit. Clicks start edits
            ' only through the double-click and click handlers wired to the grids.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True

            ' Both grids start with single full-row selection; pShowList switches MultiSelect per
            ' item type, and columns share the grid width by FillWeight.
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'create columns
            ' 0: Id

            .Columns.Add(COLS_MSGS.ID, My.Resources.StringResources.Id)
            ' The ID column sizes to its content and cannot be resized. Sorting on it goes through
            ' pSortCompareMsgBkp, which orders numeric ids by value rather than by text.
            With .Columns(COLS_MSGS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .MinimumWidth = 45
                .Width = 45
                .FillWeight = 45
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
            End With


            'vas/pas 
            .Columns.Add(COLS_MSGS.VA, My.Resources.StringResources.VA)
            With .Columns(COLS_MSGS.VA)
                .MinimumWidth = 45
                .Width = 45
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'name
            .Columns.Add(COLS_MSGS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS_MSGS.NAME)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' Columns.Add(name, header) creates a text-box column, so the DirectCast is what
                ' exposes MaxInputLength. Names are capped at 32 characters here and descriptions
                ' at 64 below.
                DirectCast(frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 32

            End With

            'description
            .Columns.Add(COLS_MSGS.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS_MSGS.DESC)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
                DirectCast(frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64

            End With

            'size
            .Columns.Add(COLS_MSGS.SIZE, My.Resources.StringResources.Tamaño)
            With .Columns(COLS_MSGS.SIZE)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'duration
            .Columns.Add(COLS_MSGS.DURATION, My.Resources.StringResources.Duracion)
            With .Columns(COLS_MSGS.DURATION)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'srate
            .Columns.Add(COLS_MSGS.SRATE, My.Resources.StringResources.FrecuenciaMuestreo)
            With .Columns(COLS_MSGS.SRATE)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

        End With

        ' Backup toolbar: five message buttons that reuse the main toolbar's click handlers,
        ' hAddMessages, hBackupSelectedMessage, hDeleteSelectedMessage, hSetAsEVAC and
        ' hSetAsALERT. All start disabled.
        Dim tsToolBar = frmAudioMsgBackup.tsToolBar

        btnAddMessagesBackup = New ToolStripButton
        With btnAddMessagesBackup
            ' 
            ' btnAddMessagesBackup
            ' 
            .Image = My.Resources.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EnvioDeFicherosDeAudio & My.Resources.StringResources.PuntosSuspensivos
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hAddMessages


        End With

        tsToolBar.Items.Add(btnAddMessagesBackup)

        btnBackupSelectedMessageBackup = New ToolStripButton
        With btnBackupSelectedMessageBackup
            ' 
            ' btnBackupSelectedMessageBackup
            ' 
            .Image = My.Resources.Resources.downIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.Descargar & My.Resources.StringResources.PuntosSuspensivos
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hBackupSelectedMessage
        End With

        tsToolBar.Items.Add(btnBackupSelectedMessageBackup)

        btnDeleteSelectedMessageBackup = New ToolStripButton
        With btnDeleteSelectedMessageBackup
            ' 
            ' btnDeleteSelectedMessageBackup
            ' 
            .Image = My.Resources.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EliminarSeleccionado
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hDeleteSelectedMessage
        End With
        tsToolBar.Items.Add(btnDeleteSelectedMessageBackup)

        btnSetAsEVACBackup = New ToolStripButton
        With btnSetAsEVACBackup
            ' 
            ' btnSetAsEVACBackup
            ' 
            .Image = My.Resources.Resources.msgEVAC
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.fijarEVAC
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hSetAsEVAC


        End With

        tsToolBar.Items.Add(btnSetAsEVACBackup)

        btnSetAsALERTBackup = New ToolStripButton
        With btnSetAsALERTBackup
            ' 
            ' btnSetAsALERTBackup
            ' 
            .Image = My.Resources.Resources.msgALERT
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.fijarALERT
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hSetAsALERT


        End With

        tsToolBar.Items.Add(btnSetAsALERTBackup)

        'create object
        frmZoneListDatagrid = New clsFrmDatagridTemplate
        frmZoneListDatagrid.TopLevel = False
        frmZoneListDatagrid.Dock = DockStyle.Fill
        frmZoneListDatagrid.Hide()
        frmZoneListDatagrid.lblTopBarTitle.Text = String.Empty
        frmZoneListDatagrid.pnlTopBar.Height = 25

        With frmZoneListDatagrid.dgvShowInfo

            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'create columns
            ' 0: Id

            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .MinimumWidth = 45
                .Width = 45
                .FillWeight = 45
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
            End With


            'vas/pas 
            .Columns.Add(COLS.VA, My.Resources.StringResources.VA)
            With .Columns(COLS.VA)
                .MinimumWidth = 45
                .Width = 45
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'device
            .Columns.Add(COLS.DEVICE, My.Resources.StringResources.Dispositivo)
            With .Columns(COLS.DEVICE)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'type
            .Columns.Add(COLS.TYPE, My.Resources.StringResources.Tipo)
            With .Columns(COLS.TYPE)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'name
            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' pShowList later lowers both this limit and the description limit to 31 for
                ' message lists, and restores 32 and 64 for every other type.
                DirectCast(frmZoneListDatagrid.dgvShowInfo.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 32

            End With

            'description
            .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
                DirectCast(frmZoneListDatagrid.dgvShowInfo.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64

            End With

            'zone
            .Columns.Add(COLS.ZONE, My.Resources.StringResources.Zona)
            With .Columns(COLS.ZONE)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'NUM_CHS
            .Columns.Add(COLS.NUM_CHS, My.Resources.StringResources.SalidasDeAmplificacion)
            With .Columns(COLS.NUM_CHS)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'disarm
            Dim disarmColumn As New DataGridViewCheckBoxColumn()
            With disarmColumn
                .HeaderText = My.Resources.StringResources.Desarmada
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(disarmColumn)

            'status
            .Columns.Add(COLS.STATUS, My.Resources.StringResources.Estado)
            With .Columns(COLS.STATUS)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'gain zone
            .Columns.Add(COLS.GAIN_ZONE, My.Resources.StringResources.VolumenDeZona)
            With .Columns(COLS.GAIN_ZONE)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 85
                .FillWeight = 85
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'mute zone
            Dim muteZoneColumn As New DataGridViewCheckBoxColumn()
            With muteZoneColumn
                .HeaderText = My.Resources.StringResources.MuteDeZona
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(muteZoneColumn)

            'gain out
            Dim gainOutputColumn As New NumericUpDownColumn
            With gainOutputColumn
                .HeaderText = My.Resources.StringResources.VolumenDeSalida
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 85
                .FillWeight = 85
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New NumericUpDownCell(Decimal.MinValue, Decimal.MaxValue, 0, 1D, 0D, My.Resources.StringResources.DecibeliosAbr)
            End With
            .Columns.Add(gainOutputColumn)

            'gain
            Dim gainColumn As New NumericUpDownColumn
            With gainColumn
                .HeaderText = My.Resources.StringResources.Volumen
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 85
                .FillWeight = 85
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New NumericUpDownCell(Decimal.MinValue, Decimal.MaxValue, 0, 1D, 0D, My.Resources.StringResources.DecibeliosAbr)
            End With
            .Columns.Add(gainColumn)

            'mute
            Dim muteColumn As New DataGridViewCheckBoxColumn()
            With muteColumn
                .HeaderText = My.Resources.StringResources.Mute
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(muteColumn)

            'use VA gain
            Dim useGainVAColumn As New DataGridViewCheckBoxColumn()
            With useGainVAColumn
                .HeaderText = My.Resources.StringResources.UsarVolumenVA
                .MinimumWidth = 10
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(useGainVAColumn)

            'gain VA
            Dim gainVAColumn As New NumericUpDownColumn
            With gainVAColumn
                .HeaderText = My.Resources.StringResources.VolumenVA
                .MinimumWidth = 10
                .Width = 100
                ' The VA gain column starts read-only. pShowList resets this column's ReadOnly by
                ' mode, and pAddZoneListEntry sets it again per cell from the row's use-VA-gain
                ' flag.
                .ReadOnly = True
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New NumericUpDownCell(Decimal.MinValue, Decimal.MaxValue, 0, 1D, 0D, My.Resources.StringResources.DecibeliosAbr)
            End With
            .Columns.Add(gainVAColumn)

            'vu
            .Columns.Add(COLS.LEVEL, My.Resources.StringResources.Vumetro)
            With .Columns(COLS.LEVEL)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'lse
            Dim lseColumn As New DataGridViewCheckBoxColumn()
            With lseColumn
                .HeaderText = My.Resources.StringResources.LSE
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(lseColumn)

            'loud
            Dim loudColumn As New DataGridViewCheckBoxColumn()
            With loudColumn
                .HeaderText = My.Resources.StringResources.Loudness
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(loudColumn)

            'eq
            Dim eqColumn As New DataGridViewCheckBoxColumn()
            With eqColumn
                .HeaderText = My.Resources.StringResources.Eq
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(eqColumn)

            'ampsup
            Dim ampSupColumn As New DataGridViewCheckBoxColumn()
            With ampSupColumn
                .HeaderText = My.Resources.StringResources.SupervisionAmplificador
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(ampSupColumn)

            'flt
            .Columns.Add(COLS.FLT_STATUS, My.Resources.StringResources.Estado)
            ' The fault column reuses the Estado header text. pAddZoneListEntry fills it only in
            ' output-channel mode, and only in the Std_Neo work mode.
            With .Columns(COLS.FLT_STATUS)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 60
                .Width = 60
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'is spare ch
            Dim isSpareCh As New DataGridViewCheckBoxColumn()
            With isSpareCh
                .HeaderText = My.Resources.StringResources.EsReserva
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(isSpareCh)

            'spare channel
            .Columns.Add(COLS.SPARE_CH, My.Resources.StringResources.CanalReserva)
            With .Columns(COLS.SPARE_CH)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' Spare-channel and source cells start with an empty item list. pCellBeginEdit
                ' fills them from fsGetSpareChannels and fsGetSourcesArray right before each edit,
                ' so the choices reflect what is available at that moment.
                .CellTemplate = New clsCustomComboBoxDGVCell(New String() {}, 0)

            End With

            'spare active
            Dim spareActiveCol As New DataGridViewCheckBoxColumn()
            With spareActiveCol
                .HeaderText = My.Resources.StringResources.ReservaActivo
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            .Columns.Add(spareActiveCol)

            'override
            .Columns.Add(COLS.OVERRIDE, My.Resources.StringResources.Override)
            With .Columns(COLS.OVERRIDE)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'source
            .Columns.Add(COLS.SOURCE, My.Resources.StringResources.Fuente)
            With .Columns(COLS.SOURCE)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New clsCustomComboBoxDGVCell(New String() {}, 0)
            End With

            'size
            .Columns.Add(COLS.SIZE, My.Resources.StringResources.Tamaño)
            With .Columns(COLS.SIZE)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'duration
            .Columns.Add(COLS.DURATION, My.Resources.StringResources.Duracion)
            With .Columns(COLS.DURATION)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'srate
            .Columns.Add(COLS.SRATE, My.Resources.StringResources.FrecuenciaMuestreo)
            With .Columns(COLS.SRATE)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

        End With

        'dl tb
        tsToolBar = frmZoneListDatagrid.tsToolBar
        ' 
        ' btnZonesAddZones
        ' 
        btnZonesAddZones = New ToolStripButton
        ' The main toolbar's items are laid out left to right in the order they are added below.
        ' They are zone buttons, the routing and mute dropdowns, message buttons duplicating the
        ' backup toolbar's, the equaliser button and the VA volume dropdown.
        With btnZonesAddZones
            .Image = My.Resources.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.AñadirZonas & My.Resources.StringResources.PuntosSuspensivos
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(0, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            ' Zone, channel and override handlers are attached through lambdas. They therefore
            ' cannot be detached later with RemoveHandler and AddressOf.
            AddHandler .Click, Sub() hAddZones()
        End With
        tsToolBar.Items.Add(btnZonesAddZones)

        ' 
        ' btnZonesDeleteSelectedZones
        ' 
        btnZonesDeleteSelectedZones = New ToolStripButton
        With btnZonesDeleteSelectedZones
            .Image = My.Resources.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EliminarZonasSeleccionadas
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, Sub() hDeleteZones()
        End With
        tsToolBar.Items.Add(btnZonesDeleteSelectedZones)

        ' 
        ' tssZones1
        ' 
        tssZones1 = New ToolStripSeparator
        tssZones1.Margin = New Padding(5, 0, 1, 0)
        tsToolBar.Items.Add(tssZones1)

        ' 
        ' ddbSources
        ' 
        ddbSources = New ToolStripDropDownButton
        With ddbSources
            .Text = My.Resources.StringResources.Rutar & My.Resources.StringResources.PuntosSuspensivos
            .ShowDropDownArrow = False
            .Image = My.Resources.Resources.routingPASIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Visible = False
            .Margin = New Padding(5, 0, 1, 0)
            ' The routing dropdown has no fixed items. Each opening rebuilds them in
            ' hDdbSourcesOpen from the currently available sources, and a click routes every
            ' selected row to the clicked item's text.
            AddHandler .DropDownOpening, Sub() hDdbSourcesOpen()
            AddHandler .DropDownItemClicked, AddressOf hDdbSourcesClick
        End With

        tsToolBar.Items.Add(ddbSources)
        ' 
        ' ddbMute
        ' 
        ddbMute = New ToolStripDropDownButton
        With ddbMute
            .Text = My.Resources.StringResources.Mute & My.Resources.StringResources.PuntosSuspensivos
            .ShowDropDownArrow = False
            ' Two fixed items. hDdbMuteClick compares the clicked text against the _On resource:
            ' that item mutes, and the other unmutes.
            .DropDownItems.Add(My.Resources.StringResources._On)
            .DropDownItems.Add(My.Resources.StringResources.Off)
            .Image = My.Resources.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Visible = False
            .Margin = New Padding(5, 0, 1, 0)
            AddHandler .DropDownItemClicked, AddressOf hDdbMuteClick
        End With

        tsToolBar.Items.Add(ddbMute)


        ' 
        ' btnZonesEditChannels
        ' 
        btnZonesEditChannels = New ToolStripButton
        With btnZonesEditChannels
            .Image = My.Resources.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EditarCanalesDeZona & My.Resources.StringResources.PuntosSuspensivos
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, Sub() hEditZoneChannels()
        End With
        tsToolBar.Items.Add(btnZonesEditChannels)

        ' 
        ' btnZonesEditOverride
        ' 
        btnZonesEditOverride = New ToolStripButton
        With btnZonesEditOverride
            .Image = My.Resources.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EditarOverrideDeZona & My.Resources.StringResources.PuntosSuspensivos
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, Sub() hEditZoneOverride()
        End With
        tsToolBar.Items.Add(btnZonesEditOverride)
        ' 
        ' btnAddMessages
        ' 
        btnAddMessages = New ToolStripButton
        With btnAddMessages
            .Image = My.Resources.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EnvioDeFicherosDeAudio & My.Resources.StringResources.PuntosSuspensivos
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hAddMessages
        End With
        tsToolBar.Items.Add(btnAddMessages)

        ' 
        ' btnBackupSelectedMessage
        ' 
        btnBackupSelectedMessage = New ToolStripButton
        With btnBackupSelectedMessage
            .Image = My.Resources.Resources.downIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.Descargar & My.Resources.StringResources.PuntosSuspensivos
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hBackupSelectedMessage
        End With
        tsToolBar.Items.Add(btnBackupSelectedMessage)

        ' 
        ' btnDeleteSelectedMessage
        ' 
        btnDeleteSelectedMessage = New ToolStripButton
        With btnDeleteSelectedMessage
            .Image = My.Resources.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EliminarSeleccionado
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hDeleteSelectedMessage
        End With
        tsToolBar.Items.Add(btnDeleteSelectedMessage)

        btnSetAsEVAC = New ToolStripButton
        With btnSetAsEVAC
            ' 
            ' btnSetAsEVAC
            ' 
            .Image = My.Resources.Resources.msgEVAC
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.fijarEVAC
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hSetAsEVAC


        End With
        tsToolBar.Items.Add(btnSetAsEVAC)

        btnSetAsALERT = New ToolStripButton
        With btnSetAsALERT
            ' 
            ' btnSetAsALERT
            ' 
            .Image = My.Resources.Resources.msgALERT
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.fijarALERT
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, AddressOf hSetAsALERT


        End With
        tsToolBar.Items.Add(btnSetAsALERT)

        ' 
        ' btnEditChEQ
        ' 
        btnEditChEQ = New ToolStripButton
        With btnEditChEQ
            .Image = My.Resources.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EditarEcualizador & My.Resources.StringResources.PuntosSuspensivos
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Padding(5, 0, 1, 0)
            .AutoSize = True
            .Height = 22
            .Enabled = False
            AddHandler .Click, Sub() hEditChEqualizer()
        End With
        tsToolBar.Items.Add(btnEditChEQ)

#Region "sep2"
        ' 
        ' sep2
        ' 
        tssZones3 = New ToolStripSeparator
        tssZones3.Margin = New Padding(5, 0, 1, 0)
        tsToolBar.Items.Add(tssZones3)
#End Region

        ' 
        ' ddbVAvols
        ' 
        ddbVAvols = New ToolStripDropDownButton
        With ddbVAvols
            .Text = My.Resources.StringResources.VolumenesVA & My.Resources.StringResources.PuntosSuspensivos
            .ShowDropDownArrow = False
            .Image = My.Resources.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Visible = False
            .Margin = New Padding(5, 0, 1, 0)
            ' These three texts are the same resources hDdbVAvolsClick selects on, so the items
            ' and the handler stay in step through the resource names.
            .DropDownItems.Add(My.Resources.StringResources.VolumenesVAHabilitarTodos)
            .DropDownItems.Add(My.Resources.StringResources.VolumenesVADeshabilitarTodos)
            .DropDownItems.Add(My.Resources.StringResources.VolumenesVACopiarVolumenesPA)
            AddHandler .DropDownItemClicked, AddressOf hDdbVAvolsClick
        End With
        tsToolBar.Items.Add(ddbVAvols)

        ' Main grid events: double click starts edits, and begin/end edit bracket each change so
        ' pCellEndEdit can compare old and new values. The template's sort and selection events
        ' are routed here too. The backup grid gets a parallel set of handlers below, with its own
        ' saved old value.
        AddHandler frmZoneListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf Me.pEditCell
        AddHandler frmZoneListDatagrid.dgvShowInfo.CellEndEdit, AddressOf Me.pCellEndEdit
        AddHandler frmZoneListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf Me.pCellBeginEdit
        AddHandler frmZoneListDatagrid.evSortCompare, AddressOf Me.pSortCompare
        AddHandler frmZoneListDatagrid.evSelectionChanged, AddressOf Me.pSelectionChanged

        AddHandler frmAudioMsgBackup.dgvShowInfo.CellDoubleClick, AddressOf Me.pEditCellMsgBkp
        AddHandler frmAudioMsgBackup.dgvShowInfo.CellEndEdit, AddressOf Me.pCellEndEditMsgBkp
        AddHandler frmAudioMsgBackup.dgvShowInfo.CellBeginEdit, AddressOf Me.pCellBeginEditMsgBkp
        AddHandler frmAudioMsgBackup.evSortCompare, AddressOf Me.pSortCompareMsgBkp
        AddHandler frmAudioMsgBackup.evSelectionChanged, AddressOf Me.pSelectionChangedMsgbkp

        frmZoneListDatagrid.Hide()
        frmAudioMsgBackup.Hide()
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Guarded by _disposed, so repeat calls do nothing. The flag is set before the two embedded
    ''' forms are disposed, and a call with disposing False releases nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                'free resources
                _disposed = True
                Me.frmZoneListDatagrid.Dispose()
                Me.frmAudioMsgBackup.Dispose()

            End If
        End If
    End Sub

#End Region

#Region "Privates"
    ''' <summary>
    ''' Returns False when no zone editor has been opened yet through pOpenZoneEditor.
    ''' </summary>
    Public Function fbZoneEditorIsVisible() As Boolean
        If Not Me.frmZoneEditor Is Nothing Then
            Return Me.frmZoneEditor.fbEditorIsVisible()
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True from a call to pNeedDataRefresh or a list request until pDataRefreshed consumes
    ''' it.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean

        Return _needDataRefresh

    End Function

    ''' <summary>
    ''' Finishes a refresh for one grid. NEO_255 picks the main grid, NEO_BACKUP the backup grid,
    ''' and any other target returns at once. Work happens only while _needDataRefresh is set, and
    ''' idCol holds the ids the device reported; rows whose ids are missing from it are removed.
    ''' With resetNeedRefresh False the flag stays set, so a following call for the other grid still
    ''' does its work.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection, Optional target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.NEO_255, Optional resetNeedRefresh As Boolean = True)

        Dim frm As clsFrmDatagridTemplate
        Select Case target
            Case Sys.SYSCTRL_TARGET.NEO_255
                frm = Me.frmZoneListDatagrid
            Case Sys.SYSCTRL_TARGET.NEO_BACKUP
                frm = Me.frmAudioMsgBackup
            Case Else
                Exit Sub
        End Select

        With frm
            ' Layout stays suspended for the whole pass and is resumed even when no refresh was
            ' pending.
            .SuspendLayout()
            If Me._needDataRefresh Then
                If resetNeedRefresh Then
                    Me._needDataRefresh = False

                End If
                ' A missing or empty id collection clears the whole grid through pClearList rather
                ' than filtering it row by row.
                If Not idCol Is Nothing Then
                    If idCol.Count > 0 Then

                        Dim chkCell As Integer
                        Dim row As DataGridViewRow

                        If target = Sys.SYSCTRL_TARGET.NEO_255 Then
                            chkCell = COLS.ID
                        Else
                            chkCell = COLS_MSGS.ID
                        End If

                        ' Walks backwards so that removing a row does not shift the rows still to
                        ' be visited.
                        For i = .dgvShowInfo.RowCount - 1 To 0 Step -1
                            row = .dgvShowInfo.Rows(i)
                            ' Rows with no id in their first cell are left in place.
                            If Not row.Cells(chkCell).Value Is Nothing AndAlso Not row.Cells(chkCell).Value = String.Empty Then
                                Dim itemId As String = row.Cells(COLS.ID).Value.ToString()
                                ' A marker is stripped only when it follows other text, since
                                ' IndexOf must return more than 0. An id that begins with the
                                ' marker keeps it.
                                If itemId.IndexOf("EVAC") > 0 Then
                                    itemId = itemId.Replace("EVAC", "")
                                End If

                                If itemId.IndexOf("ALERT") > 0 Then
                                    itemId = itemId.Replace("ALERT", "")
                                End If

                                ' Collection.Contains checks keys, so idCol must be keyed by id
                                ' text. Numeric ids are normalised with CInt first: a row holding
                                ' "0007" is looked up under the key "7", and one holding "0120"
                                ' under "120".
                                If IsNumeric(itemId) Then
                                    If Not idCol.Contains(CInt(itemId).ToString) Then
                                        .dgvShowInfo.Rows.Remove(row)

                                    End If
                                Else
                                    If Not idCol.Contains(itemId) Then
                                        .dgvShowInfo.Rows.Remove(row)

                                    End If
                                End If

                            End If

                        Next

                    Else
                        Me.pClearList(target)

                    End If
                Else
                    Me.pClearList(target)

                End If

                ' After rows were removed, the grid is re-sorted and the matching selection
                ' handler is run with Nothing for sender and arguments.
                pDoSort(target)

                If target = Sys.SYSCTRL_TARGET.NEO_255 Then
                    pSelectionChanged(Nothing, Nothing)
                Else
                    pSelectionChangedMsgbkp(Nothing, Nothing)

                End If
            End If

            .ResumeLayout()

        End With

    End Sub

    ''' <summary>
    ''' Reapplies the grid's current sort, defaulting to the ID column ascending when none is set.
    ''' NEO_255 and BOTH go to the main grid, NEO_BACKUP to the backup grid. Nothing is sorted while
    ''' a cell of that grid is in edit mode, and any exception from Sort is swallowed.
    ''' </summary>
    Private Sub pDoSort(target As Sys.SYSCTRL_TARGET)
        'check sorting array
        If target = Sys.SYSCTRL_TARGET.NEO_255 OrElse target = Sys.SYSCTRL_TARGET.BOTH Then
            If Me.frmZoneListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
                Exit Sub

            End If
            ' The current column and order are read back from the grid into the same fields that
            ' pClearList writes.
            _sortingColumn = Me.frmZoneListDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = Me.frmZoneListDatagrid.dgvShowInfo.SortOrder

            If _sortingColumn Is Nothing Then
                'default sorting column
                _sortingColumn = Me.frmZoneListDatagrid.dgvShowInfo.Columns(COLS.ID)

            End If

            ' SortOrder.None means the grid has no sort yet; Ascending is used in its place.
            If _sortDirection = SortOrder.None Then
                'default sort direction
                _sortDirection = SortOrder.Ascending

            End If

            Dim direction As ListSortDirection
            ' The grid's SortOrder is mapped onto the ListSortDirection that Sort expects;
            ' anything but Descending maps to Ascending.
            If _sortDirection = SortOrder.Descending Then
                direction = ListSortDirection.Descending
            Else
                direction = ListSortDirection.Ascending

            End If

            Try
                ' Sort raises SortCompare for each comparison; pSortCompare is attached to the
                ' template's evSortCompare and handles the ID, size and gain columns.
                Me.frmZoneListDatagrid.dgvShowInfo.Sort(_sortingColumn, direction)
            Catch ex As Exception

            End Try

        ElseIf target = Sys.SYSCTRL_TARGET.NEO_BACKUP OrElse target = Sys.SYSCTRL_TARGET.BOTH Then
            If Me.frmAudioMsgBackup.dgvShowInfo.IsCurrentCellInEditMode Then
                Exit Sub

            End If

            _sortingColumnMsgBkp = Me.frmAudioMsgBackup.dgvShowInfo.SortedColumn
            _sortDirectionMsgBkp = Me.frmAudioMsgBackup.dgvShowInfo.SortOrder

            If _sortingColumnMsgBkp Is Nothing Then
                'default sorting column
                _sortingColumnMsgBkp = Me.frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.ID)

            End If

            If _sortDirectionMsgBkp = SortOrder.None Then
                'default sort direction
                _sortDirectionMsgBkp = SortOrder.Ascending

            End If

            Dim direction As ListSortDirection
            If _sortDirectionMsgBkp = SortOrder.Descending Then
                direction = ListSortDirection.Descending
            Else
                direction = ListSortDirection.Ascending

            End If

            Try
                Me.frmAudioMsgBackup.dgvShowInfo.Sort(_sortingColumnMsgBkp, direction)
            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Only sets the flag; the request itself is made by pRequestItemList.
    ''' </summary>
    Public Sub pNeedDataRefresh()
        Me._needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Marks the list as stale and raises the start-of-refresh notice with a wait text chosen for
    ''' the current item type. A type outside the enum still sets the flag but raises nothing.
    ''' </summary>
    Public Sub pRequestItemList()

        Me.pNeedDataRefresh()

        Select Case Me._itemType

            Case ItemTypeToShow.Zone
                pRaiseStartZonerefresh(My.Resources.StringResources.ActualizandoListaZonas)
            Case ItemTypeToShow.Matrix
                pRaiseStartZonerefresh(My.Resources.StringResources.ActualizandoMatriz)
            Case ItemTypeToShow.AudioSource
                pRaiseStartZonerefresh(My.Resources.StringResources.ActualizandoListaFuentesAudio)
            Case ItemTypeToShow.Message
                pRaiseStartZonerefresh(My.Resources.StringResources.ActualizandoListaPregrabados)
            Case ItemTypeToShow.ChIn
                pRaiseStartZonerefresh(My.Resources.StringResources.ActualizandoEntradasDeAudio)
            Case ItemTypeToShow.ChOut
                pRaiseStartZonerefresh(My.Resources.StringResources.ActualizandoSalidasDeAmplificacion)

            Case Else
        End Select


    End Sub

    ''' <summary>
    ''' Inserts or updates one main-grid row keyed by the formatted id. An existing row with the
    ''' same first-cell text is rewritten in place; otherwise a new row is built and appended at the
    ''' end. Cell values, per-cell locks and colours are recomputed on every call, so a caller can
    ''' resend a whole item to update it. Sorting is left to pDataRefreshed.
    ''' </summary>
    Public Sub pAddZoneListEntry(id As String,
                                 Optional type As String = "",
                                 Optional name As String = "",
                                 Optional description As String = "",
                                 Optional zone As String = "",
                                 Optional disarm As Boolean = False,
                                 Optional status As String = "",
                                 Optional spare_ch As String = "",
                                 Optional gainZone As String = "",
                                 Optional gainOutput As String = "",
                                 Optional gain As String = "",
                                 Optional useGainVA As Boolean = False,
                                 Optional gainVA As String = "",
                                 Optional mute As Boolean = False,
                                 Optional muteZone As Boolean = False,
                                 Optional level As String = "",
                                 Optional lse As Boolean = False,
                                 Optional loud As Boolean = False,
                                 Optional eq As Boolean = False,
                                 Optional ampSup As Boolean = False,
                                 Optional [override] As String = "",
                                 Optional source As String = "",
                                 Optional size As String = "",
                                 Optional duration As String = "",
                                 Optional isZALROVIO As Boolean = False,
                                 Optional isSpareCh As Boolean = False,
                                 Optional chime As String = "",
                                 Optional numChs As String = "",
                                 Optional device As String = "",
                                 Optional sRate As String = "",
                                 Optional isEM As Boolean = False,
                                 Optional isAL As Boolean = False, Optional flt As Boolean = False,
                                 Optional spareActive As Boolean = False, Optional disable As Boolean = False, Optional extOff As Boolean = False)

        Dim row As DataGridViewRow = Nothing
        Dim isNewROw As Boolean = True
        Dim idStr As String = String.Empty
        Dim isEditing As Boolean = Me.frmZoneListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
        Dim pDirected As Boolean = False
        Me.frmZoneListDatagrid.dgvShowInfo.SuspendLayout()

        ' Rows whose type equals the Remota resource count as directed. Their LSE, LOUD and EQ
        ' cells are tagged False and locked further down.
        If type = My.Resources.StringResources.Remota Then
            pDirected = True
        End If

        ''check empty parameters
        If name Is Nothing Then name = String.Empty
        ' Name, like description here, becomes empty text when Nothing is passed, so those cells
        ' never hold Nothing.
        If description Is Nothing Then description = String.Empty

        ''save current edition cell and position
        If isEditing And Not Me.frmZoneListDatagrid.dgvShowInfo.CurrentCell Is Nothing Then
            Dim curCol As Integer = Me.frmZoneListDatagrid.dgvShowInfo.CurrentCell.ColumnIndex
        End If

        ' Numeric ids are padded to four digits: "7" becomes "0007" and "12" becomes "0012".
        ' Non-numeric ids are kept as given. Every later lookup by id, such as in pUpdateItemLevel
        ' and pUpdateZonesStatus, must use this padded form.
        If Not id.GetType = GetType(String) Then
            idStr = String.Format("{0:00}", id)

        Else
            If IsNumeric(id) Then
                idStr = String.Format("{0:0000}", CInt(id))
            Else
                idStr = id

            End If
        End If

        ' Linear search on the first cell. Because a match is rewritten instead of duplicated, ids
        ' stay unique as long as rows come in through this method.
        For Each rw As DataGridViewRow In Me.frmZoneListDatagrid.dgvShowInfo.Rows
            If rw.Cells(0).Value = idStr Then
                row = rw
                isNewROw = False
                ' Either way the loop ends at the first matching row.
                If Not (isEditing And Not Me.frmZoneListDatagrid.dgvShowInfo.CurrentCell Is Nothing) OrElse Not row.Index = Me.frmZoneListDatagrid.dgvShowInfo.CurrentCell.RowIndex Then Exit For
                Exit For

            End If

        Next

        ' New rows get cells from the grid's column templates. Their three gain cells are then
        ' given _minGain and _maxGain, which pShowList requests for the current item type.
        ' Existing rows keep the limits they were created with.
        If isNewROw Then
            row = New DataGridViewRow
            row.CreateCells(Me.frmZoneListDatagrid.dgvShowInfo)
            DirectCast(row.Cells(COLS.GAIN), NumericUpDownCell).pSetParams(CInt(Me._minGain), CInt(Me._maxGain), 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
            DirectCast(row.Cells(COLS.GAIN_OUTPUT), NumericUpDownCell).pSetParams(CInt(Me._minGain), CInt(Me._maxGain), 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
            DirectCast(row.Cells(COLS.GAIN_VA), NumericUpDownCell).pSetParams(CInt(Me._minGain), CInt(Me._maxGain), 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)

        End If


        With row
            .Cells(COLS.ID).Value = idStr

            ' The VA column shows EVAC for isEM and ALERT for isAL; isEM wins when both are set,
            ' and the cell is empty otherwise.
            If isEM Then
                .Cells(COLS.VA).Value = "EVAC"

            ElseIf isAL Then
                .Cells(COLS.VA).Value = "ALERT"
            Else
                .Cells(COLS.VA).Value = String.Empty
            End If

            .Cells(COLS.DEVICE).Value = device
            .Cells(COLS.TYPE).Value = type
            .Cells(COLS.NAME).Value = name
            .Cells(COLS.DESC).Value = description
            .Cells(COLS.ZONE).Value = zone
            .Cells(COLS.NUM_CHS).Value = numChs
            .Cells(COLS.DIS).Value = disarm
            .Cells(COLS.STATUS).Value = status
            .Cells(COLS.GAIN_ZONE).Value = gainZone
            .Cells(COLS.MUTE_ZONE).Value = muteZone
            .Cells(COLS.GAIN_OUTPUT).Value = gainOutput
            .Cells(COLS.GAIN).Value = gain
            .Cells(COLS.USE_GAIN_VA).Value = useGainVA

            ' The VA gain value is shown only while VA gain is in use; otherwise the cell is
            ' blanked, though the use flag itself is stored either way.
            If useGainVA Then
                .Cells(COLS.GAIN_VA).Value = gainVA
            Else
                .Cells(COLS.GAIN_VA).Value = String.Empty
            End If

            ' Level is only initialised to empty text for a new row. Later values come from
            ' pUpdateItemLevel and survive resends of the same row.
            If .Cells(COLS.LEVEL).Value Is Nothing Then .Cells(COLS.LEVEL).Value = String.Empty

            .Cells(COLS.MUTE).Value = mute
            .Cells(COLS.LSE).Value = lse
            .Cells(COLS.LOUD).Value = loud
            .Cells(COLS.EQ).Value = eq
            .Cells(COLS.ENABLE_AMP_CH_SUP).Value = ampSup
            .Cells(COLS.OVERRIDE).Value = [override]
            .Cells(COLS.SOURCE).Value = source

            ' Output-channel cells are written only in output-channel mode. In other modes those
            ' cells keep whatever they held before.
            If _isChOut Then

                .Cells(COLS.IS_SPARE_CH).Value = isSpareCh


                ' The fault cell reads the FLT or Ok resource only in the Std_Neo work mode and is
                ' blank in any other mode.
                If General.Sistema.WorkMode = Sys.WorkingMode.Std_Neo Then
                    If flt Then
                        .Cells(COLS.FLT_STATUS).Value = My.Resources.StringResources.FLT
                    Else
                        .Cells(COLS.FLT_STATUS).Value = My.Resources.StringResources.Ok
                    End If

                Else
                    .Cells(COLS.FLT_STATUS).Value = String.Empty

                End If

                .Cells(COLS.SPARE_ACTIVE).Value = spareActive

                ' A row that is itself a spare channel has its SPARE_CH cell blanked here and
                ' locked below through extOff Or isSpareCh.
                If isSpareCh Then
                    .Cells(COLS.SPARE_CH).Value = ""
                Else
                    .Cells(COLS.SPARE_CH).Value = spare_ch
                End If

            End If
            ' Size is normalised to a single unit suffix: "120 KB" and "120" both end up as "120
            ' KB". An empty size becomes the unit alone after a space, which fiSizeValue reads
            ' back as blank when sorting.
            .Cells(COLS.SIZE).Value = size.Replace(My.Resources.StringResources.KB, String.Empty).Trim() & " " & My.Resources.StringResources.KB
            .Cells(COLS.DURATION).Value = duration
            .Cells(COLS.SRATE).Value = sRate

            ' The Tag records whether LSE, LOUD and EQ are allowed for the row: False for directed
            ' rows and True for all others.
            .Cells(COLS.LSE).Tag = Not pDirected

            .Cells(COLS.LOUD).Tag = Not pDirected
            .Cells(COLS.EQ).Tag = Not pDirected

            ' A disabled row is locked as a whole and greyed. None of the per-cell locks and
            ' status colours in the other branch are applied to it.
            If disable Then
                .ReadOnly = True
                .DefaultCellStyle.ForeColor = Color.Gray
            Else


                ' Unlocks a row that an earlier call had disabled.
                If .ReadOnly Then .ReadOnly = False

                If extOff Then
                    .DefaultCellStyle.ForeColor = Color.Gray
                Else
                    .DefaultCellStyle.ForeColor = Color.Black

                End If

                ' An empty zone gain locks that cell. A non-empty one leaves the cell's current
                ' state, so a cell locked by an earlier call stays locked.
                If gainZone = String.Empty Then
                    row.Cells(COLS.GAIN_ZONE).ReadOnly = True
                End If

                ' VA gain is editable only with VA gain in use, in a VA or input-channel list, in
                ' config mode. For a zone in a VA config list with useGainVA True this gives Not
                ' (True And True And True), which is False, so the cell unlocks; with useGainVA
                ' False it stays locked.
                .Cells(COLS.GAIN_VA).ReadOnly = Not (useGainVA And (Me._isVa Or Me._isChIn) And Me._isConfig)

                If _isChOut Then

                    If extOff Then
                        .Cells(COLS.ENABLE_AMP_CH_SUP).Style.ForeColor = Color.Gray
                    Else
                        .Cells(COLS.ENABLE_AMP_CH_SUP).Style.ForeColor = Color.Black
                    End If

                    .Cells(COLS.ENABLE_AMP_CH_SUP).ReadOnly = extOff
                    .Cells(COLS.IS_SPARE_CH).ReadOnly = extOff
                    ' SPARE_CH is locked when the device is off or when the row is a spare channel
                    ' itself.
                    .Cells(COLS.SPARE_CH).ReadOnly = extOff Or isSpareCh
                End If

                'loud/lse/eq
                If pDirected Then
                    .Cells(COLS.EQ).ReadOnly = True
                    .Cells(COLS.LOUD).ReadOnly = True
                    .Cells(COLS.LSE).ReadOnly = True

                Else
                    .Cells(COLS.EQ).ReadOnly = False
                    .Cells(COLS.LOUD).ReadOnly = False
                    .Cells(COLS.LSE).ReadOnly = False

                End If


                'readonly columns (ACSIs)
                If isZALROVIO Then
                    ' ZALROVIO rows lock gain, VA gain and mute. The other branch unlocks only gain
                    ' and mute; the VA cells keep the state set above.
                    .Cells(COLS.GAIN).ReadOnly = True
                    .Cells(COLS.USE_GAIN_VA).ReadOnly = True
                    .Cells(COLS.GAIN_VA).ReadOnly = True
                    .Cells(COLS.MUTE).ReadOnly = True

                Else
                    .Cells(COLS.GAIN).ReadOnly = False
                    .Cells(COLS.MUTE).ReadOnly = False

                End If

                ' Row colour follows status: Emergencia gives red, and Fallo or Desarmada give
                ' orange. Any other status gives black, with only the device cell red when extOff
                ' is set. Every branch here replaces the grey set for extOff above.
                If status = My.Resources.StringResources.Emergencia Then
                    'red
                    row.DefaultCellStyle.ForeColor = Color.Red

                ElseIf status = My.Resources.StringResources.Fallo Or status = My.Resources.StringResources.Desarmada Then
                    'yellow
                    row.DefaultCellStyle.ForeColor = Color.Orange

                Else
                    If extOff Then
                        row.DefaultCellStyle.ForeColor = Color.Black
                        row.Cells(COLS.DEVICE).Style.ForeColor = Color.Red

                    Else
                        row.DefaultCellStyle.ForeColor = Color.Black
                        row.Cells(COLS.DEVICE).Style.ForeColor = Color.Black

                    End If

                End If

                ' These extOff locks apply in every item type, not only in output-channel mode.
                If extOff Then
                    .Cells(COLS.ENABLE_AMP_CH_SUP).ReadOnly = True
                    .Cells(COLS.IS_SPARE_CH).ReadOnly = True
                    .Cells(COLS.SPARE_CH).ReadOnly = True
                End If

            End If
        End With

        ' In message lists the EVAC/ALERT colour replaces any status colour: OrangeRed for EVAC,
        ' Orange for ALERT, black otherwise.
        If Me._isMessage Then

            If isEM Then
                row.DefaultCellStyle.ForeColor = Color.OrangeRed

            ElseIf isAL Then
                row.DefaultCellStyle.ForeColor = Color.Orange

            Else
                row.DefaultCellStyle.ForeColor = Color.Black
            End If
        End If

        ' Only new rows are appended, through the template's dgvShowInfoRowsAdd; a matched row is
        ' already in the grid and was updated in place.
        If isNewROw Then Me.frmZoneListDatagrid.dgvShowInfoRowsAdd(row)

        Me.frmZoneListDatagrid.dgvShowInfo.ResumeLayout()

    End Sub
    ''' <summary>
    ''' Backup-grid counterpart of pAddZoneListEntry. It uses the same id padding, lookup and size
    ''' formatting, but writes fixed cell positions 0 to 6 that follow COLS_MSGS, and it sets no
    ''' per-cell locks.
    ''' </summary>
    Public Sub pAddMsgBackupListEntry(id As String, Optional name As String = "", Optional description As String = "", Optional size As String = "", Optional duration As String = "", Optional sRate As String = "", Optional isEM As Boolean = False, Optional isAL As Boolean = False)

        Dim row As DataGridViewRow = Nothing
        Dim isNewROw As Boolean = True
        Dim idStr As String = String.Empty
        Dim isEditing As Boolean = Me.frmAudioMsgBackup.dgvShowInfo.IsCurrentCellInEditMode
        Me.frmAudioMsgBackup.dgvShowInfo.SuspendLayout()

        ''check empty parameters
        If name Is Nothing Then name = String.Empty
        If description Is Nothing Then description = String.Empty

        ''save current edition cell and position
        If isEditing And Not Me.frmAudioMsgBackup.dgvShowInfo.CurrentCell Is Nothing Then
            Dim curCol As Integer = Me.frmAudioMsgBackup.dgvShowInfo.CurrentCell.ColumnIndex

        End If

        If Not id.GetType = GetType(String) Then
            idStr = String.Format("{0:00}", id)

        Else
            If IsNumeric(id) Then
                idStr = String.Format("{0:0000}", CInt(id))
            Else
                idStr = id

            End If
        End If

        For Each rw As DataGridViewRow In Me.frmAudioMsgBackup.dgvShowInfo.Rows
            If rw.Cells(0).Value = idStr Then
                row = rw
                isNewROw = False
                If Not (isEditing And Not Me.frmAudioMsgBackup.dgvShowInfo.CurrentCell Is Nothing) OrElse Not row.Index = Me.frmAudioMsgBackup.dgvShowInfo.CurrentCell.RowIndex Then Exit For
                Exit For

            End If

        Next

        If isNewROw Then
            row = New DataGridViewRow
            row.CreateCells(Me.frmAudioMsgBackup.dgvShowInfo)

        End If


        With row
            ' The numeric indices used here equal COLS_MSGS.ID through COLS_MSGS.SRATE, in order.
            .Cells(0).Value = idStr

            If isEM Then
                .Cells(1).Value = "EVAC"

            ElseIf isAL Then
                .Cells(1).Value = "ALERT"
            Else
                .Cells(1).Value = String.Empty
            End If

            .Cells(2).Value = name
            .Cells(3).Value = description
            .Cells(4).Value = size.Replace(My.Resources.StringResources.KB, String.Empty).Trim() & " " & My.Resources.StringResources.KB
            .Cells(5).Value = duration
            .Cells(6).Value = sRate


            If .ReadOnly Then .ReadOnly = False


        End With

        ' Colouring applies only while the main list is in message mode, the only mode in which
        ' pShowList shows the backup grid.
        If Me._isMessage Then

            If isEM Then
                row.DefaultCellStyle.ForeColor = Color.OrangeRed

            ElseIf isAL Then
                row.DefaultCellStyle.ForeColor = Color.Orange

            Else
                row.DefaultCellStyle.ForeColor = Color.Black
            End If
        End If

        If isNewROw Then Me.frmAudioMsgBackup.dgvShowInfoRowsAdd(row)

        Me.frmAudioMsgBackup.dgvShowInfo.ResumeLayout()

    End Sub
    ''' <summary>
    ''' Updates the level text of the first row whose first cell equals id exactly, so id must be in
    ''' the padded form pAddZoneListEntry stores. A non-empty level gets the DecibeliosAbr unit
    ''' appended after a space, and empty text clears the cell. An unchanged value is not
    ''' reassigned; unknown ids change nothing.
    ''' </summary>
    Public Sub pUpdateItemLevel(id As String, level As String)

        For Each row As DataGridViewRow In Me.frmZoneListDatagrid.dgvShowInfo.Rows
            If row.Cells(0).Value = id Then

                If level <> String.Empty Then level += " " & My.Resources.StringResources.DecibeliosAbr

                If row.Cells(COLS.LEVEL).Value = level Then Exit Sub

                row.Cells(COLS.LEVEL).Value = level
                Exit Sub

            End If
        Next


    End Sub
    ''' <summary>
    ''' Updates status text and row colour for one zone, and only in zone config mode. The colours
    ''' match pAddZoneListEntry's status rules, but the device cell's extOff colouring is not
    ''' touched.
    ''' </summary>
    Public Sub pUpdateZonesStatus(id As String, status As String)

        For Each row As DataGridViewRow In Me.frmZoneListDatagrid.dgvShowInfo.Rows
            If Me._isZoneConfig AndAlso row.Cells(COLS.ID).Value = id Then

                row.Cells(COLS.STATUS).Value = status

                If status = My.Resources.StringResources.Emergencia Then
                    'red
                    row.DefaultCellStyle.ForeColor = Color.Red

                ElseIf status = My.Resources.StringResources.Fallo Or status = My.Resources.StringResources.Desarmada Then
                    'yellow
                    row.DefaultCellStyle.ForeColor = Color.Orange

                Else
                    row.DefaultCellStyle.ForeColor = Color.Black

                End If

                Exit For

            End If
        Next

    End Sub
    ''' <summary>
    ''' Switches the main grid to an item type and mode. Changing type clears both grids first;
    ''' keeping it leaves rows to be refreshed in place. The per-type flags are then rebuilt from
    ''' scratch, one set per known type. Mode flags, button and column visibility, and column locks
    ''' are derived from them, and the call ends by requesting fresh data.
    ''' </summary>
    Public Sub pShowList(itemKey As String, isVA As Boolean, isConfig As Boolean, itemType As ItemTypeToShow)
        Dim b As Boolean
        Dim dgvShowInfo As clsDoubleBufferedDatagrid = Me.frmZoneListDatagrid.dgvShowInfo

        Me._showItemKey = itemKey

        ' Whether the selected tree node is the neo-backup controller decides below whether the
        ' main grid is locked and its toolbar disabled.
        Me._isNeoBackup = appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

        If Not Me._itemType = itemType Then
            Me.pClearList(Sys.SYSCTRL_TARGET.NEO_255)
            Me.pClearList(Sys.SYSCTRL_TARGET.NEO_BACKUP)
        End If

        Me._itemType = itemType

        'hide all zonelist buttons
        Me._isRouting = False
        Me._isZone = False
        Me._isAudioSource = False
        Me._isMessage = False
        Me._isChIn = False
        Me._isChOut = False
        clsNEOcGUI.frmMain.pHideMessageStorageValues()

        Me.frmZoneListDatagrid.pnlSpecialParameters.Hide()

        ' Message names and descriptions are limited to 31 characters; every other type restores
        ' 32 and 64.
        If Me._itemType = ItemTypeToShow.Message Then
            DirectCast(dgvShowInfo.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
            DirectCast(dgvShowInfo.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 31
        Else
            DirectCast(dgvShowInfo.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 32
            DirectCast(dgvShowInfo.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64
        End If

        Me.frmZoneListDatagrid.pnlBottomBarMain.Hide()
        pHideMessageStorageValues(Sys.SYSCTRL_TARGET.NEO_255)
        pHideMessageStorageValues(Sys.SYSCTRL_TARGET.NEO_BACKUP)

        Select Case Me._itemType
            ' For the matrix, the final assignment leaves MultiSelect True in every mode.
            Case ItemTypeToShow.Matrix

                Me._isRouting = True
                Me.frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Rutado

                If isConfig Then
                    If Me._isZone Then
                        dgvShowInfo.MultiSelect = False

                    Else
                        dgvShowInfo.MultiSelect = False

                    End If

                Else
                    dgvShowInfo.MultiSelect = True

                End If


                dgvShowInfo.MultiSelect = True


            Case ItemTypeToShow.Zone

                Me._isZone = True
                Me.frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Zonas
                dgvShowInfo.MultiSelect = True


            Case ItemTypeToShow.AudioSource

                Me._isAudioSource = True
                Me.frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.FuentesAudio
                dgvShowInfo.MultiSelect = False

            Case ItemTypeToShow.Message

                Me._isMessage = True
                Me.frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Mensajes
                dgvShowInfo.MultiSelect = True

                ' Only message lists show the bottom bar on both grids. The backup grid itself is
                ' shown at the end only when master/backup is enabled.
                Me.frmZoneListDatagrid.pnlBottomBarMain.Show()
                Me.frmAudioMsgBackup.lblTopBarTitle.Text = My.Resources.StringResources.Mensajes
                Me.frmAudioMsgBackup.dgvShowInfo.MultiSelect = True
                Me.frmAudioMsgBackup.pnlBottomBarMain.Show()

            Case ItemTypeToShow.ChIn

                Me._isChIn = True
                Me.frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.EntradasDeAudio
                dgvShowInfo.MultiSelect = True

            Case ItemTypeToShow.ChOut

                Me._isChOut = True
                Me.frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.SalidasDeAmplificacion
                dgvShowInfo.MultiSelect = True

        End Select

        ' Output channels relabel the gain and mute columns. Every other type restores the default
        ' headers, since the columns are shared between types.
        If Me._itemType = ItemTypeToShow.ChOut Then
            frmZoneListDatagrid.dgvShowInfo.Columns(COLS.GAIN).HeaderText = My.Resources.StringResources.VolumenTotal
            frmZoneListDatagrid.dgvShowInfo.Columns(COLS.MUTE).HeaderText = My.Resources.StringResources.MuteDeSalida
        Else
            frmZoneListDatagrid.dgvShowInfo.Columns(COLS.GAIN).HeaderText = My.Resources.StringResources.Volumen
            frmZoneListDatagrid.dgvShowInfo.Columns(COLS.MUTE).HeaderText = My.Resources.StringResources.Mute
        End If

        Me._isVa = isVA
        Me._isConfig = isConfig

        ' Each per-type flag splits into a status and a config flag. _isRoutingConfig is also True
        ' for zones in config mode, which shows the routing dropdown and unlocks the SOURCE column
        ' for zones.
        Me._isZoneStatus = Me._isZone And Not isConfig
        Me._isZoneConfig = Me._isZone And isConfig

        Me._isRoutingStatus = Me._isRouting And Not isConfig
        Me._isRoutingConfig = (Me._isZone Or Me._isRouting) And isConfig

        Me._isAudioSourceStatus = Me._isAudioSource And Not isConfig
        Me._isAudioSourceConfig = Me._isAudioSource And isConfig

        Me._isMessageStatus = Me._isMessage And Not Me._isConfig
        Me._isMessageConfig = Me._isMessage And Me._isConfig

        ' Zone editing buttons need zone config mode plus the DEV_Conf permission; the separator
        ' needs only zone config mode.
        btnZonesAddZones.Visible = Me._isZoneConfig AndAlso clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
        btnZonesDeleteSelectedZones.Visible = Me._isZoneConfig AndAlso clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
        btnZonesEditChannels.Visible = Me._isZoneConfig AndAlso clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
        btnZonesEditOverride.Visible = Me._isZoneConfig AndAlso clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
        tssZones1.Visible = Me._isZoneConfig

        ' VA volume tools need VAS_Conf together with either zone config in a VA list or any
        ' input-channel list. And binds tighter than Or, so the inner expression reads (zone
        ' config And VA) Or input channels.
        b = (Me._isZoneConfig And Me._isVa _
             Or Me._isChIn) And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)

        tssZones3.Visible = b
        ddbVAvols.Visible = b

        btnAddMessages.Visible = Me._isMessageConfig
        btnDeleteSelectedMessage.Visible = Me._isMessageConfig
        btnBackupSelectedMessage.Visible = Me._isMessageConfig
        btnSetAsEVAC.Visible = Me._isMessageConfig And Me._isVa
        btnSetAsALERT.Visible = Me._isMessageConfig And Me._isVa
        btnEditChEQ.Visible = Me._isChIn Or Me._isChOut
        ddbSources.Visible = Me._isRoutingConfig

        ' The mute dropdown is set for zone config and for channel lists in either mode, though
        ' the whole toolbar is hidden outside config mode just below.
        ddbMute.Visible = (Me._isZoneConfig Or Me._isChIn Or Me._isChOut)

        frmZoneListDatagrid.tsToolBar.Visible = Me._isConfig
        frmAudioMsgBackup.tsToolBar.Visible = Me._isConfig

        ' Titles gain a mode suffix and, for messages with master/backup enabled, the name of each
        ' grid's controller.
        If Me._isConfig Then
            Me.frmZoneListDatagrid.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.Configuracion
            Me.frmAudioMsgBackup.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.Configuracion
        Else
            Me.frmZoneListDatagrid.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.Estado
            Me.frmAudioMsgBackup.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.Estado
        End If


        If Me._isMessage AndAlso General.Sistema.MasterBackupEnabled Then
            Me.frmZoneListDatagrid.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.ControladorPrincipal
            Me.frmAudioMsgBackup.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.ControladorBackup

        End If

        'disable when working with neo-backup in case of configuration page
        dgvShowInfo.ReadOnly = (Not isConfig) Or (Not General.Sistema.SysStatus.SysCtrlActive And General.Sistema.WorkMode = Sys.WorkingMode.Std_Neo) Or Me._isNeoBackup
        ' The main grid is read-only outside config mode, while system control is inactive in
        ' Std_Neo mode, or on the neo-backup node. Its toolbar is enabled when system control is
        ' active off the backup node, and always for messages.
        Me.frmZoneListDatagrid.tsToolBar.Enabled = (General.Sistema.SysStatus.SysCtrlActive And Not Me._isNeoBackup) Or Me._isMessage

        ' The backup grid ignores system-control state and is editable in config mode. Among its
        ' columns only name can be edited, since description is editable for message config but
        ' hidden.
        Me.frmAudioMsgBackup.dgvShowInfo.ReadOnly = (Not isConfig)
        Me.frmAudioMsgBackup.tsToolBar.Enabled = True
        Me.frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.ID).ReadOnly = True
        Me.frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.VA).ReadOnly = True
        Me.frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.NAME).ReadOnly = Not Me._isMessageConfig
        Me.frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.DESC).ReadOnly = Not Me._isMessageConfig
        Me.frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.SIZE).ReadOnly = True
        Me.frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.SRATE).ReadOnly = True
        Me.frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.DURATION).ReadOnly = True
        Me.frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.DESC).Visible = False


        ' Per-column locks for the main grid. pAddZoneListEntry also sets ReadOnly on single cells
        ' and whole rows from each item's own data.
        With dgvShowInfo.Columns
            .Item(COLS.ID).ReadOnly = True
            .Item(COLS.VA).ReadOnly = True
            .Item(COLS.DEVICE).ReadOnly = True
            .Item(COLS.TYPE).ReadOnly = True
            ' Name and description are unlocked for message, zone and audio-source config lists
            ' and for channel lists in either mode. The grid-wide ReadOnly set above still locks
            ' every cell outside config mode.
            .Item(COLS.NAME).ReadOnly = Not (Me._isMessageConfig Or Me._isZoneConfig Or Me._isAudioSourceConfig Or Me._isChIn Or Me._isChOut)
            .Item(COLS.DESC).ReadOnly = Not (Me._isMessageConfig Or Me._isZoneConfig Or Me._isAudioSourceConfig Or Me._isChIn Or Me._isChOut)
            .Item(COLS.ZONE).ReadOnly = True
            .Item(COLS.NUM_CHS).ReadOnly = Not Me._isZoneConfig OrElse Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
            .Item(COLS.DIS).ReadOnly = Not Me._isZoneConfig
            .Item(COLS.STATUS).ReadOnly = True
            .Item(COLS.GAIN_ZONE).ReadOnly = True
            .Item(COLS.MUTE_ZONE).ReadOnly = True
            .Item(COLS.GAIN_OUTPUT).ReadOnly = False
            .Item(COLS.GAIN).ReadOnly = Not (Me._isZoneConfig Or Me._isChIn Or Me._isChOut)
            ' Same precedence as the toolbar rule: (zone config And VA list) Or (input channels
            ' And VAS_Conf).
            .Item(COLS.USE_GAIN_VA).ReadOnly = Not (Me._isZoneConfig And Me._isVa Or Me._isChIn And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf))
            .Item(COLS.GAIN_VA).ReadOnly = Not (Me._isZoneConfig And Me._isVa Or Me._isChIn And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf))
            .Item(COLS.MUTE).ReadOnly = Not (Me._isZoneConfig Or Me._isChIn Or Me._isChOut)
            .Item(COLS.LEVEL).ReadOnly = True
            .Item(COLS.LSE).ReadOnly = False
            .Item(COLS.LOUD).ReadOnly = False
            .Item(COLS.EQ).ReadOnly = False
            .Item(COLS.ENABLE_AMP_CH_SUP).ReadOnly = False
            .Item(COLS.FLT_STATUS).ReadOnly = True
            .Item(COLS.IS_SPARE_CH).ReadOnly = Not Me._isChOut
            .Item(COLS.SPARE_CH).ReadOnly = Not Me._isChOut
            .Item(COLS.SPARE_ACTIVE).ReadOnly = True
            .Item(COLS.OVERRIDE).ReadOnly = Not Me._isZoneConfig OrElse Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
            .Item(COLS.SOURCE).ReadOnly = Not Me._isRoutingConfig
            .Item(COLS.SIZE).ReadOnly = True
            .Item(COLS.SRATE).ReadOnly = True
            .Item(COLS.DURATION).ReadOnly = True

            ' Column visibility by type. For example, an output-channel list shows device, zone,
            ' zone gain and mute, output gain, gain, mute, level, loudness, eq, amp supervision,
            ' fault status and the three spare-channel columns. ID and NAME are never hidden here.
            .Item(COLS.VA).Visible = Me._isMessage ' or vas/pas
            .Item(COLS.DEVICE).Visible = Me._isChOut
            .Item(COLS.DESC).Visible = Me._isRouting Or Me._isZone
            .Item(COLS.ZONE).Visible = Me._isChOut
            .Item(COLS.NUM_CHS).Visible = Me._isZone
            .Item(COLS.TYPE).Visible = Me._isChIn Or Me._isAudioSource
            .Item(COLS.GAIN_ZONE).Visible = Me._isChOut
            .Item(COLS.MUTE_ZONE).Visible = Me._isChOut
            .Item(COLS.GAIN_OUTPUT).Visible = Me._isChOut
            .Item(COLS.GAIN).Visible = Me._isZone Or Me._isChOut Or Me._isChIn
            .Item(COLS.USE_GAIN_VA).Visible = Me._isZone Or Me._isChIn
            .Item(COLS.GAIN_VA).Visible = Me._isZone Or Me._isChIn
            .Item(COLS.SOURCE).Visible = Me._isRouting Or Me._isZone
            .Item(COLS.LEVEL).Visible = Me._isChIn Or Me._isChOut
            .Item(COLS.MUTE).Visible = Me._isZone Or Me._isChIn Or Me._isChOut
            .Item(COLS.STATUS).Visible = Me._isZone Or Me._isRouting
            .Item(COLS.SIZE).Visible = Me._isMessage
            .Item(COLS.DURATION).Visible = Me._isMessage
            .Item(COLS.SRATE).Visible = Me._isMessage
            ' Disarm is shown only for zones in a VA config list.
            .Item(COLS.DIS).Visible = Me._isVa And Me._isZoneConfig

            .Item(COLS.LSE).Visible = Me._isChIn
            .Item(COLS.LOUD).Visible = Me._isChOut
            .Item(COLS.EQ).Visible = Me._isChIn Or Me._isChOut
            .Item(COLS.ENABLE_AMP_CH_SUP).Visible = Me._isChOut
            .Item(COLS.FLT_STATUS).Visible = Me._isChOut
            .Item(COLS.IS_SPARE_CH).Visible = Me._isChOut
            .Item(COLS.SPARE_CH).Visible = Me._isChOut
            .Item(COLS.SPARE_ACTIVE).Visible = Me._isChOut
            .Item(COLS.OVERRIDE).Visible = Me._isZone

        End With


        'NEOProfiles
        'get min and max gain
        clsNEOcGUI.raiseRequestMinMaxGain(Me._itemType, Me._minGain, Me._maxGain)

        ' The gain-limit request above runs before the grid is shown and data is requested, so
        ' rows built afterwards use the new type's _minGain and _maxGain.
        Me.frmZoneListDatagrid.Show()
        ' The backup grid is shown only for message lists with master/backup enabled, and hidden
        ' in every other case.
        If (Me._isMessage AndAlso General.Sistema.MasterBackupEnabled) Then


            Me.frmAudioMsgBackup.Show()

        Else
            Me.frmAudioMsgBackup.Hide()
        End If

        ' Data is marked stale and requested, then both selection handlers run with Nothing
        ' arguments before any rows arrive.
        Me.pNeedDataRefresh()
        Me.pRequestItemList()
        Me.pSelectionChanged(Nothing, Nothing)

        Me.pSelectionChangedMsgbkp(Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Hides both grids and the message storage values, and raises the stop-of-refresh notice. Rows
    ''' and flags are kept.
    ''' </summary>
    Public Sub pHideList()

        clsNEOcGUI.frmMain.pHideMessageStorageValues()
        Me.frmZoneListDatagrid.Hide()
        Me.frmAudioMsgBackup.Hide()
        Me.pRaiseStopZoneRefresh()

    End Sub
    ''' <summary>
    ''' Empties the chosen grid or grids and snapshots their current sort column and order into the
    ''' fields pDoSort also uses. The default target clears both.
    ''' </summary>
    Public Sub pClearList(Optional target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.BOTH)

        If target = Sys.SYSCTRL_TARGET.NEO_255 OrElse target = Sys.SYSCTRL_TARGET.BOTH Then
            Me.frmZoneListDatagrid.dgvShowInfoRowsClear()
            _sortingColumn = Me.frmZoneListDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = Me.frmZoneListDatagrid.dgvShowInfo.SortOrder

        End If

        If target = Sys.SYSCTRL_TARGET.NEO_BACKUP OrElse target = Sys.SYSCTRL_TARGET.BOTH Then
            Me.frmAudioMsgBackup.dgvShowInfoRowsClear()
            _sortingColumnMsgBkp = Me.frmAudioMsgBackup.dgvShowInfo.SortedColumn
            _sortDirectionMsgBkp = Me.frmAudioMsgBackup.dgvShowInfo.SortOrder

        End If

    End Sub
    ''' <summary>
    ''' Reports only the main grid's visibility; the backup grid's is not considered.
    ''' </summary>
    Public Function fbIsVisible() As Boolean
        Return Me.frmZoneListDatagrid.Visible
    End Function
    ''' <summary>
    ''' Each call creates a new editor; the field keeps only the latest one, which
    ''' fbZoneEditorIsVisible and pCloseZoneEditor use.
    ''' </summary>
    Public Sub pOpenZoneEditor(id As String, type As String)
        Me.frmZoneEditor = New clsFormZoneEditor(id, type)
        Me.frmZoneEditor.pShow()
    End Sub
    Public Sub pCloseZoneEditor()
        Me.frmZoneEditor.pWindowClose()

    End Sub

    ''' <summary>
    ''' Same pattern for the equaliser editor, which also receives the list type so it can tell
    ''' input from output channels.
    ''' </summary>
    Public Sub pOpenEqEditor(id As String, type As clsFormZoneList.ItemTypeToShow)
        Me.frmEqEditor = New clsFormEqEditor(id, type)
        Me.frmEqEditor.pShow()
    End Sub
    Public Sub pCloseEqEditor()
        Me.frmEqEditor.pWindowClose()

    End Sub

    ''' <summary>
    ''' Stores the object in the Tag of the first row's ID cell, only while the main grid is
    ''' editable.
    ''' </summary>
    Public Sub pUpdateEditRowZone(zn As Object)

        If Not Me.frmZoneListDatagrid.dgvShowInfo.ReadOnly Then
            Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, 0).Tag = zn

        End If

    End Sub

    ''' <summary>
    ''' These accessors expose flags that pShowList sets on every switch of type or mode.
    ''' </summary>
    Public Function fbIsRouting() As Boolean
        Return Me._isRouting
    End Function
    Public Function fbIsVA() As Boolean
        Return Me._isVa
    End Function
    Public Function fsGetShowItemKey() As String
        Return Me._showItemKey
    End Function
    Public Function fbIsZoneList() As Boolean
        Return Me._isZone
    End Function
    Public Function fbIsAudioSourceList() As Boolean
        Return Me._isAudioSource
    End Function
    Public Function fbIsMessageList() As Boolean
        Return Me._isMessage
    End Function
    Public Function fbIsInputChannelsList() As Boolean
        Return Me._isChIn
    End Function
    Public Function fbIsOutputChannelsList() As Boolean
        Return Me._isChOut
    End Function

    Private Sub pShowRoutingConfigButtons(show As Boolean)
        ddbSources.Visible = show
    End Sub
    ''' <summary>
    ''' Applies the zone-config visibility rules from a single show argument instead of the mode
    ''' flags. The VA tools still need a VA list and VAS_Conf, while the buttons skip the DEV_Conf
    ''' check.
    ''' </summary>
    Private Sub pShowZoneConfigButtons(show As Boolean)
        btnZonesAddZones.Visible = show
        btnZonesDeleteSelectedZones.Visible = show
        btnZonesEditChannels.Visible = show
        btnZonesEditOverride.Visible = show
        tssZones1.Visible = show

        tssZones3.Visible = show And Me._isVa And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)

        ddbVAvols.Visible = show And Me._isVa And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)

        ddbMute.Visible = show

    End Sub

    ''' <summary>
    ''' EVAC and ALERT buttons need both show and a VA list.
    ''' </summary>
    Private Sub pShowMessageConfigButtons(show As Boolean, isVa As Boolean)
        btnAddMessages.Visible = show
        btnDeleteSelectedMessage.Visible = show
        btnSetAsALERT.Visible = show And isVa
        btnSetAsEVAC.Visible = show And isVa

        btnBackupSelectedMessage.Visible = show
        btnSetAsALERT.Visible = show And isVa
        btnSetAsEVAC.Visible = show And isVa

    End Sub

    ''' <summary>
    ''' VA volume tools follow show only in input-channel lists with VAS_Conf; otherwise they keep
    ''' their current state.
    ''' </summary>
    Private Sub pShowIOChanneltButtons(show As Boolean)
        btnEditChEQ.Visible = show
        ddbMute.Visible = show

        If Me._isChIn And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
            tssZones3.Visible = show
            ddbVAvols.Visible = show

        End If
    End Sub

    ''' <summary>
    ''' Sets _needDataRefresh before raising the start notice. This blocks click-started edits until
    ''' pDataRefreshed clears the flag.
    ''' </summary>
    Private Sub pRaiseStartZonerefresh(waitTxt As String)
        Me._needDataRefresh = True
        clsNEOcGUI.raiseStartZoneRefresh(waitTxt)

    End Sub
    Private Sub pRaiseStopZoneRefresh()
        clsNEOcGUI.raiseStopZoneRefresh()

    End Sub

    ''' <summary>
    ''' Turns the collection filled by raiseRequestAvailableAudioInputs into an array in the
    ''' collection's order. ReDim to Count - 1 gives a zero-length array when nothing is available:
    ''' Count 0 yields ReDim(-1).
    ''' </summary>
    Private Function fsGetSourcesArray() As String()

        Dim sourcesArray As String() = {}
        Dim availableSources As Collection = Nothing

        'get available audio sources
        clsNEOcGUI.raiseRequestAvailableAudioInputs(availableSources)

        ReDim sourcesArray(availableSources.Count - 1)
        Dim i As Integer = 0

        If availableSources.Count > 0 Then

            For Each str As String In availableSources
                sourcesArray(i) = str
                i += 1
            Next

        End If

        Return sourcesArray

    End Function
    ''' <summary>
    ''' Same conversion as fsGetSourcesArray, but it asks for the spare channels available to
    ''' channel ch under the shown item key.
    ''' </summary>
    Private Function fsGetSpareChannels(ch As String) As String()

        Dim spareChannelsArray As String() = {}
        Dim availableSpareChannels As Collection = Nothing

        'get available spare channels
        clsNEOcGUI.raiseRequestAvailableSpareChannels(ch, Me._showItemKey, availableSpareChannels)

        ReDim spareChannelsArray(availableSpareChannels.Count - 1)
        Dim i As Integer = 0
        If availableSpareChannels.Count > 0 Then

            For Each str As String In availableSpareChannels
                spareChannelsArray(i) = str
                i += 1
            Next

        End If

        Return spareChannelsArray

    End Function

#Region "Custom Delegates"
    ''' <summary>
    ''' A single click on a checkbox cell starts editing without selecting content. This happens
    ''' only for rows with an id and while no refresh is pending. Other cell types start editing on
    ''' double click in pEditCell instead.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmZoneListDatagrid.evDgvShowInfoCellClick
        Dim row As DataGridViewRow = Me.frmZoneListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim cellType As Type = row.Cells(e.ColumnIndex).GetType
        If cellType Is GetType(DataGridViewCheckBoxCell) AndAlso row.Cells(0).Value IsNot Nothing AndAlso Not Me._needDataRefresh Then
            Me.frmZoneListDatagrid.dgvShowInfo.BeginEdit(False)

        End If
    End Sub

    ''' <summary>
    ''' Double click starts editing non-checkbox cells with their content selected. Header double
    ''' clicks, with row index -1, are ignored, as are clicks while a refresh is pending.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex = -1 Then Exit Sub
        Dim row As DataGridViewRow = Me.frmZoneListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim cellType As Type = row.Cells(e.ColumnIndex).GetType
        If cellType IsNot GetType(DataGridViewCheckBoxCell) AndAlso Not Me._needDataRefresh Then
            Me.frmZoneListDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub
    ''' <summary>
    ''' Backup-grid version of pEditCell. It checks the same shared _needDataRefresh flag, so a
    ''' pending main-grid refresh also blocks backup edits.
    ''' </summary>
    Private Sub pEditCellMsgBkp(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex = -1 Then Exit Sub
        Dim row As DataGridViewRow = Me.frmAudioMsgBackup.dgvShowInfo.Rows(e.RowIndex)
        Dim cellType As Type = row.Cells(e.ColumnIndex).GetType
        If cellType IsNot GetType(DataGridViewCheckBoxCell) AndAlso Not Me._needDataRefresh Then
            Me.frmAudioMsgBackup.dgvShowInfo.BeginEdit(True)
        End If
    End Sub
    ''' <summary>
    ''' Prepares an edit. Combo cells get fresh item lists, and in zone config the channel-count and
    ''' override cells cancel the in-grid edit and open their editors by clicking the matching
    ''' toolbar button. The old value is saved in every case, cancelled edits included, for
    ''' pCellEndEdit to compare against.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)

        If Me._isRoutingConfig And e.ColumnIndex = COLS.SOURCE Then

            'sources
            DirectCast(Me.frmZoneListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items = Me.fsGetSourcesArray()

        ElseIf Me._isChOut And e.ColumnIndex = COLS.SPARE_CH Then
            ' The spare-channel list depends on the edited row's own id.
            DirectCast(Me.frmZoneListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items = Me.fsGetSpareChannels(Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex).Value)

        ElseIf Me._isZoneConfig And e.ColumnIndex = COLS.NUM_CHS Then
            'start channel edit mode
            btnZonesEditChannels.PerformClick()
            e.Cancel = True

        ElseIf Me._isZoneConfig And e.ColumnIndex = COLS.OVERRIDE Then
            btnZonesEditOverride.PerformClick()
            e.Cancel = True

        End If

        Me._oldCellVal = Me.frmZoneListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value

    End Sub

    ''' <summary>
    ''' Saves the value before editing for pCellEndEditMsgBkp, kept apart from the main grid's saved
    ''' value.
    ''' </summary>
    Private Sub pCellBeginEditMsgBkp(sender As Object, e As DataGridViewCellCancelEventArgs)

        Me._oldCellValMsgBkp = Me.frmAudioMsgBackup.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value

    End Sub
    ''' <summary>
    ''' Forwards a committed change to clsNEOcGUI. Nothing is sent when the value equals the one
    ''' saved in pCellBeginEdit. Branches are tested in order, and only the first match runs, so
    ''' each column and mode pair maps to exactly one raise call.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)

        Dim row As DataGridViewRow = Me.frmZoneListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim cellValue = row.Cells(e.ColumnIndex).Value

        If Not Me._oldCellVal = cellValue Then 'value changed
            ' A source cell left at Nothing is not sent; the old source is written back into the
            ' cell instead.
            If Me._isRoutingConfig And e.ColumnIndex = COLS.SOURCE Then

                'routing
                'target source
                If Not cellValue Is Nothing Then
                    clsNEOcGUI.raiseZoneEditRouting(row.Cells(COLS.ID).Value, row.Cells(COLS.SOURCE).Value)

                Else
                    'set old source
                    row.Cells(e.ColumnIndex).Value = Me._oldCellVal

                End If

            ElseIf (Me._isZoneConfig Or Me._isChIn Or Me._isChOut) And (e.ColumnIndex = COLS.NAME Or e.ColumnIndex = COLS.DESC) Then


                ' One branch serves zones and channels. Channel calls also pass _itemType, and any
                ' other type sends nothing.
                Select Case Me._itemType
                    Case ItemTypeToShow.Zone

                        clsNEOcGUI.raiseZoneEditNameDesc(row.Cells(COLS.ID).Value, row.Cells(COLS.NAME).Value, row.Cells(COLS.DESC).Value)

                    Case ItemTypeToShow.ChIn, ItemTypeToShow.ChOut

                        clsNEOcGUI.raiseChEditNameDesc(row.Cells(COLS.ID).Value, _itemType, row.Cells(COLS.NAME).Value, row.Cells(COLS.DESC).Value)

                    Case Else
                        Exit Sub

                End Select

            ElseIf Me._isZoneConfig And e.ColumnIndex = COLS.GAIN Then
                'gain input
                clsNEOcGUI.raiseZoneEditVolume(row.Cells(COLS.ID).Value, row.Cells(COLS.GAIN).Value)

            ElseIf Me._isZoneConfig And e.ColumnIndex = COLS.GAIN_VA Then
                'gaun va
                clsNEOcGUI.raiseZoneEditVolumeVA(row.Cells(COLS.ID).Value, row.Cells(COLS.USE_GAIN_VA).Value, row.Cells(COLS.GAIN_VA).Value)

            ElseIf Me._isZoneConfig And e.ColumnIndex = COLS.DIS Then
                'disarm
                clsNEOcGUI.raiseZoneEditDisarm(row.Cells(COLS.ID).Value, row.Cells(COLS.DIS).Value)

            ElseIf Me._isZoneConfig And e.ColumnIndex = COLS.MUTE Then
                'zone mute
                clsNEOcGUI.raiseZoneEditMute(row.Cells(COLS.ID).Value, row.Cells(COLS.MUTE).Value)

            ElseIf Me._isAudioSource And (e.ColumnIndex = COLS.NAME Or e.ColumnIndex = COLS.DESC) Then
                'name and desc
                clsNEOcGUI.raiseAudioSourceEditNameDesc(row.Cells(COLS.ID).Value, row.Cells(COLS.NAME).Value, row.Cells(COLS.DESC).Value)

            ElseIf Me._isAudioSource And e.ColumnIndex = COLS.GAIN Then
                'gain 
                clsNEOcGUI.raiseAudioSourceEditVolume(row.Cells(COLS.ID).Value, row.Cells(COLS.GAIN).Value)

            ElseIf Me._isAudioSource And e.ColumnIndex = COLS.MUTE Then
                'gain 
                clsNEOcGUI.raiseAudioSourceEditMute(row.Cells(COLS.ID).Value, row.Cells(COLS.MUTE).Value)

            ElseIf (Me._isChIn Or Me._isChOut) And e.ColumnIndex = COLS.GAIN Then
                'gain 
                clsNEOcGUI.raiseChEditVolume(row.Cells(COLS.ID).Value, Me._itemType, row.Cells(COLS.GAIN).Value)

            ElseIf Me._isChOut And e.ColumnIndex = COLS.GAIN_OUTPUT Then
                'gain output
                clsNEOcGUI.raiseChEditOutputVolume(row.Cells(COLS.ID).Value, row.Cells(COLS.GAIN_OUTPUT).Value)

            ElseIf Me._isChIn And e.ColumnIndex = COLS.GAIN_VA Then
                'gaun va
                clsNEOcGUI.raiseChEditVolumeVA(row.Cells(COLS.ID).Value, Me._itemType, row.Cells(COLS.USE_GAIN_VA).Value, row.Cells(COLS.GAIN_VA).Value)

            ElseIf (Me._isChIn Or Me._isChOut) And e.ColumnIndex = COLS.MUTE Then
                'ch mute
                clsNEOcGUI.raiseChEditMute(row.Cells(COLS.ID).Value, Me._itemType, row.Cells(COLS.MUTE).Value)

            ElseIf Me._isChIn And e.ColumnIndex = COLS.LSE Then
                'chin lse
                clsNEOcGUI.raiseChInEditLSE(row.Cells(COLS.ID).Value, row.Cells(COLS.LSE).Value)

            ElseIf Me._isChOut And e.ColumnIndex = COLS.LOUD Then
                'chout loudness
                clsNEOcGUI.raiseChOutEditLoudness(row.Cells(COLS.ID).Value, row.Cells(COLS.LOUD).Value)

            ElseIf (Me._isChIn Or Me._isChOut) And e.ColumnIndex = COLS.EQ Then
                'ch eq
                clsNEOcGUI.raiseChEditEq(row.Cells(COLS.ID).Value, Me._itemType, row.Cells(COLS.EQ).Value)

            ElseIf Me._isChOut And e.ColumnIndex = COLS.SPARE_CH Then
                'spare channel
                clsNEOcGUI.raiseChOutEditSpareChannel(row.Cells(COLS.ID).Value, row.Cells(COLS.SPARE_CH).Value, Me._showItemKey)

            ElseIf Me._isChOut And e.ColumnIndex = COLS.IS_SPARE_CH Then
                'set as spare channel
                If CBool(row.Cells(COLS.IS_SPARE_CH).Value) Then
                    ' Making a row a spare channel clears and locks its own SPARE_CH before the
                    ' change is sent. Unchecking leaves that cell locked until pAddZoneListEntry
                    ' rebuilds the row.
                    row.Cells(COLS.SPARE_CH).ReadOnly = True
                    row.Cells(COLS.SPARE_CH).Value = ""
                End If

                clsNEOcGUI.raiseChOutEditSetAsSpareChannel(row.Cells(COLS.ID).Value, row.Cells(COLS.IS_SPARE_CH).Value, Me._showItemKey)

            ElseIf Me._isMessage And (e.ColumnIndex = COLS.NAME Or e.ColumnIndex = COLS.DESC) Then
                'name and desc
                clsNEOcGUI.raiseAudioMsgSetInfo(Sys.SYSCTRL_TARGET.NEO_255, row.Cells(COLS.ID).Value, row.Cells(COLS.NAME).Value, row.Cells(COLS.DESC).Value)

            ElseIf Me._isZoneConfig And e.ColumnIndex = COLS.USE_GAIN_VA Then
                'gaun va
                clsNEOcGUI.raiseZoneEditVolumeVA(row.Cells(COLS.ID).Value, row.Cells(COLS.USE_GAIN_VA).Value, row.Cells(COLS.GAIN_VA).Value)

            ElseIf Me._isChIn And e.ColumnIndex = COLS.USE_GAIN_VA Then
                'gaun va
                clsNEOcGUI.raiseChEditVolumeVA(row.Cells(COLS.ID).Value, Me._itemType, row.Cells(COLS.USE_GAIN_VA).Value, row.Cells(COLS.GAIN_VA).Value)

            ElseIf Me._isChOut And e.ColumnIndex = COLS.ENABLE_AMP_CH_SUP Then
                'enable amp supervision
                clsNEOcGUI.raiseChOutEnableAmpChSup(Me._showItemKey, row.Cells(COLS.ID).Value, CBool(row.Cells(COLS.ENABLE_AMP_CH_SUP).Value))

            End If
        End If

    End Sub
    ''' <summary>
    ''' Backup-grid counterpart: only name and description changes in a message list are sent,
    ''' addressed to NEO_BACKUP.
    ''' </summary>
    Private Sub pCellEndEditMsgBkp(sender As Object, e As DataGridViewCellEventArgs)

        Dim row As DataGridViewRow = Me.frmAudioMsgBackup.dgvShowInfo.Rows(e.RowIndex)
        Dim cellValue = row.Cells(e.ColumnIndex).Value

        If Not Me._oldCellValMsgBkp = cellValue Then 'value changed

            If Me._isMessage And (e.ColumnIndex = COLS_MSGS.NAME Or e.ColumnIndex = COLS_MSGS.DESC) Then
                'name and desc
                clsNEOcGUI.raiseAudioMsgSetInfo(Sys.SYSCTRL_TARGET.NEO_BACKUP, row.Cells(COLS_MSGS.ID).Value, row.Cells(COLS_MSGS.NAME).Value, row.Cells(COLS_MSGS.DESC).Value)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Custom ordering for three main-grid columns; all other columns use the grid's default
    ''' comparison. Numeric ids compare by value. When both ids are text, the result depends only on
    ''' the first row's id, and when exactly one is text, the text id sorts first.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)

        If e.Column.Index = COLS.ID Then

            If IsNumeric(Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value) And IsNumeric(Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value) Then
                ' Ids like "0012" convert implicitly to 12, so "0009" sorts before "0012" by value
                ' rather than by text.
                Dim e1 As Integer = Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value
                Dim e2 As Integer = Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value

                If (e1 > e2) Then
                    e.SortResult = 1
                ElseIf (e2 > e1) Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If

                e.Handled = True

            ElseIf Not IsNumeric(Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value) And Not IsNumeric(Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value) Then

                ' Only the first row's id decides. Containing EVAC or EM gives -1, and ALERT or AL
                ' gives 1. Equal to the EMIC resource or to MSG plus "1" gives -1, MSG plus "2"
                ' gives 1, and anything else ties.
                If Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value.ToString.IndexOf("EVAC") >= 0 Or Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value.ToString.IndexOf("EM") >= 0 Then
                    e.SortResult = -1

                ElseIf Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value.ToString.IndexOf("ALERT") >= 0 Or Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value.ToString.IndexOf("AL") >= 0 Then
                    e.SortResult = 1

                ElseIf Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value = My.Resources.StringResources.EMIC Then
                    e.SortResult = -1

                ElseIf Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value = My.Resources.StringResources.MSG & "1" Then
                    e.SortResult = -1

                ElseIf Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value = My.Resources.StringResources.MSG & "2" Then
                    e.SortResult = 1

                Else
                    e.SortResult = 0

                End If

            ElseIf Not IsNumeric(Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value) Then
                e.SortResult = -1

            ElseIf Not IsNumeric(Me.frmZoneListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value) Then
                e.SortResult = 1

            End If
            e.Handled = True

        ElseIf e.Column.Index = COLS.SIZE Then
            ' Size cells go through fiSizeValue. "120 KB" against "80 KB" gives 120 > 80, so 1,
            ' and a blank size sorts after all others in ascending order.
            Dim e1 As Integer = fiSizeValue(e.CellValue1)
            Dim e2 As Integer = fiSizeValue(e.CellValue2)

            If (e1 > e2) Then
                e.SortResult = 1
            ElseIf (e2 > e1) Then
                e.SortResult = -1
            Else
                e.SortResult = 0

            End If
            e.Handled = True

        ElseIf e.Column.Index = COLS.GAIN Then

            Dim intVal1 As Integer
            Dim intVal2 As Integer

            ' Blank gains map to Integer.MaxValue so they sort last in ascending order. An empty
            ' cell against "-6" gives MaxValue > -6, result 1.
            If e.CellValue1 = Nothing Or e.CellValue1.ToString = String.Empty Then
                intVal1 = Integer.MaxValue
            Else
                intVal1 = CInt(e.CellValue1)
            End If

            If e.CellValue2 = Nothing Or e.CellValue2.ToString = String.Empty Then
                intVal2 = Integer.MaxValue
            Else
                intVal2 = CInt(e.CellValue2)
            End If

            If (intVal1 > intVal2) Then
                e.SortResult = 1
            ElseIf (intVal1 < intVal2) Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' Applies pSortCompare's id and size rules to the backup grid; it has no gain column.
    ''' </summary>
    Private Sub pSortCompareMsgBkp(sender As Object, e As DataGridViewSortCompareEventArgs)

        If e.Column.Index = COLS_MSGS.ID Then

            If IsNumeric(Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value) And IsNumeric(Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex2).Value) Then
                Dim e1 As Integer = Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value
                Dim e2 As Integer = Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex2).Value

                If (e1 > e2) Then
                    e.SortResult = 1
                ElseIf (e2 > e1) Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If

                e.Handled = True

            ElseIf Not IsNumeric(Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value) And Not IsNumeric(Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex2).Value) Then

                If Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value.ToString.IndexOf("EVAC") >= 0 Or Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value.ToString.IndexOf("EM") >= 0 Then
                    e.SortResult = -1

                ElseIf Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value.ToString.IndexOf("ALERT") >= 0 Or Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value.ToString.IndexOf("AL") >= 0 Then
                    e.SortResult = 1

                ElseIf Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value = My.Resources.StringResources.EMIC Then
                    e.SortResult = -1

                ElseIf Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value = My.Resources.StringResources.MSG & "1" Then
                    e.SortResult = -1

                ElseIf Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value = My.Resources.StringResources.MSG & "2" Then
                    e.SortResult = 1

                Else
                    e.SortResult = 0

                End If

            ElseIf Not IsNumeric(Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex1).Value) Then
                e.SortResult = -1

            ElseIf Not IsNumeric(Me.frmAudioMsgBackup.dgvShowInfo.Item(COLS_MSGS.ID, e.RowIndex2).Value) Then
                e.SortResult = 1

            End If
            e.Handled = True

        ElseIf e.Column.Index = COLS_MSGS.SIZE Then
            Dim e1 As Integer = fiSizeValue(e.CellValue1)
            Dim e2 As Integer = fiSizeValue(e.CellValue2)

            If (e1 > e2) Then
                e.SortResult = 1
            ElseIf (e2 > e1) Then
                e.SortResult = -1
            Else
                e.SortResult = 0

            End If
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Reads a size cell without its KB unit. A blank size is treated as Integer.MaxValue, as blank
    ''' gains are.
    ''' </summary>
    Private Function fiSizeValue(cellValue As Object) As Integer
        Dim s As String = DirectCast(cellValue, String).Replace(My.Resources.StringResources.KB, String.Empty).Trim()
        If s = String.Empty Then Return Integer.MaxValue
        Return CInt(s)
    End Function

#End Region

#Region "GUI Routines"

    ''' <summary>
    ''' Rebuilds the routing dropdown on every opening, so its items match the sources available at
    ''' that moment.
    ''' </summary>
    Private Sub hDdbSourcesOpen()
        Dim availableSources() As String = fsGetSourcesArray()
        ddbSources.DropDownItems.Clear()
        For j As Integer = 0 To availableSources.Length - 1
            ddbSources.DropDownItems.Add(availableSources(j))
        Next
    End Sub
    ''' <summary>
    ''' Sends one routing request for all selected rows: their ids from the first cell plus the
    ''' clicked item's text as the source. Nothing is sent when no row is selected.
    ''' </summary>
    Private Sub hDdbSourcesClick(sender As Object, e As ToolStripItemClickedEventArgs)
        Dim sources(-1) As String
        Dim dgv As clsDoubleBufferedDatagrid = Me.frmZoneListDatagrid.dgvShowInfo

        If dgv.SelectedRows.Count > 0 Then

            ReDim sources(dgv.SelectedRows.Count - 1)
            For i As Integer = 0 To sources.Length - 1
                sources(i) = dgv.SelectedRows(i).Cells(0).Value

            Next

            clsNEOcGUI.raiseMultiZoneEditRouting(sources, e.ClickedItem.Text)

        End If

    End Sub
    ''' <summary>
    ''' Mutes or unmutes every selected row in one request; a clicked text equal to the _On resource
    ''' means mute. Only zone, input and output lists send anything, and nothing happens without a
    ''' selection.
    ''' </summary>
    Private Sub hDdbMuteClick(sender As Object, e As ToolStripItemClickedEventArgs)
        Dim mute As Boolean = False
        Dim ids() As String
        Dim dgv As clsDoubleBufferedDatagrid = Me.frmZoneListDatagrid.dgvShowInfo

        If dgv.SelectedRows.Count < 1 Then Exit Sub
        If e.ClickedItem.Text = My.Resources.StringResources._On Then
            mute = True

        End If

        ReDim ids(dgv.SelectedRows.Count - 1)

        For i As Integer = 0 To dgv.SelectedRows.Count - 1

            ids(i) = dgv.SelectedRows(i).Cells(0).Value

        Next

        Select Case Me._itemType
            Case ItemTypeToShow.Zone
                'set msuic zones
                clsNEOcGUI.raiseZoneEditMultiMute(ids, mute)

            Case ItemTypeToShow.ChIn
                'set msuic chin
                clsNEOcGUI.raiseChEditMultiMute(ids, ItemTypeToShow.ChIn, mute)

            Case ItemTypeToShow.ChOut
                'set msuic chout
                clsNEOcGUI.raiseChEditMultiMute(ids, ItemTypeToShow.ChOut, mute)

        End Select
        dgv = Nothing
    End Sub
    ''' <summary>
    ''' On Error jumps to the end, so a failure in any of the three actions is dropped without a
    ''' message. The compared texts are the items added to the dropdown in the constructor.
    ''' </summary>
    Private Sub hDdbVAvolsClick(sender As Object, e As ToolStripItemClickedEventArgs)

        On Error GoTo errHandl

        Select Case e.ClickedItem.Text

            Case My.Resources.StringResources.VolumenesVACopiarVolumenesPA

                hCopyVolsPAtoVA()

            Case My.Resources.StringResources.VolumenesVAHabilitarTodos
                hEnableAllVAvols()

            Case My.Resources.StringResources.VolumenesVADeshabilitarTodos
                hDisableAllVAvols()

        End Select
        Exit Sub
errHandl:
    End Sub

    ''' <summary>
    ''' The equaliser opens only for channel lists with exactly one selected row, keyed by that
    ''' row's id text.
    ''' </summary>
    Private Sub hEditChEqualizer()
        If Me._isChIn Or Me._isChOut Then

            With Me.frmZoneListDatagrid.dgvShowInfo
                If .SelectedRows.Count = 1 Then
                    Me.pOpenEqEditor(CStr(.SelectedRows().Item(0).Cells(COLS.ID).Value), Me._itemType)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Slot indices into the two extra-info text arrays below.
    ''' </summary>
    Private Enum extraInfoItems
        msgStorage = 0
        msgUploadProgress = 1
    End Enum

    ''' <summary>
    ''' Both arrays are sized from the enum: two members give upper bound 1, so there is one text
    ''' per slot. The second array serves the backup grid.
    ''' </summary>
    Private _extraInfoTexts(System.Enum.GetValues(GetType(clsFormZoneList.extraInfoItems)).Length - 1) As String
    Private _extraInfoTextsBackup(System.Enum.GetValues(GetType(clsFormZoneList.extraInfoItems)).Length - 1) As String
    ''' <summary>
    ''' Builds the info label from upload progress and storage text. With progress "P" and storage
    ''' "S" it reads the ControladorPrincipal resource, " - ", "P - " and "S". With empty progress
    ''' it is the resource, " - " and "S". Without storage text only the progress shows, and a blank
    ''' result hides the label.
    ''' </summary>
    Private Sub pUpdateExtraInfo(target As Sys.SYSCTRL_TARGET)
        'hide extra info
        If target = Sys.SYSCTRL_TARGET.NEO_255 Then
            Me.frmZoneListDatagrid._lblExtraInfo.Text = Me._extraInfoTexts(extraInfoItems.msgUploadProgress)
            If Not Me._extraInfoTexts(extraInfoItems.msgStorage).Trim = String.Empty Then
                If Not Me.frmZoneListDatagrid._lblExtraInfo.Text.Trim = String.Empty Then Me.frmZoneListDatagrid._lblExtraInfo.Text &= " - "
                Me.frmZoneListDatagrid._lblExtraInfo.Text = My.Resources.StringResources.ControladorPrincipal & " - " & Me.frmZoneListDatagrid._lblExtraInfo.Text &
                     Me._extraInfoTexts(extraInfoItems.msgStorage)

            End If

            If Me.frmZoneListDatagrid._lblExtraInfo.Text.Trim = String.Empty Then
                Me.frmZoneListDatagrid._lblExtraInfo.Visible = False
            Else
                Me.frmZoneListDatagrid._lblExtraInfo.Visible = True

            End If
        ElseIf target = Sys.SYSCTRL_TARGET.NEO_BACKUP Then

            ' The backup label follows the same steps with the ControladorBackup prefix and its
            ' own text array.
            Me.frmAudioMsgBackup._lblExtraInfo.Text = Me._extraInfoTextsBackup(extraInfoItems.msgUploadProgress)

            If Not Me._extraInfoTextsBackup(extraInfoItems.msgStorage).Trim = String.Empty Then
                If Not Me.frmAudioMsgBackup._lblExtraInfo.Text.Trim = String.Empty Then Me.frmAudioMsgBackup._lblExtraInfo.Text &= " - "
                Me.frmAudioMsgBackup._lblExtraInfo.Text = My.Resources.StringResources.ControladorBackup & " - " & Me.frmAudioMsgBackup._lblExtraInfo.Text &
                     Me._extraInfoTextsBackup(extraInfoItems.msgStorage)

            End If

            If Me.frmAudioMsgBackup._lblExtraInfo.Text.Trim = String.Empty Then
                Me.frmAudioMsgBackup._lblExtraInfo.Visible = False
            Else
                Me.frmAudioMsgBackup._lblExtraInfo.Visible = True

            End If

        End If

    End Sub

#End Region

#End Region

End Class

' Builds and drives two embedded datagrid forms. The main grid serves every ItemTypeToShow kind
' (Matrix, Zone, AudioSource, Message, ChIn, ChOut), and a second grid lists messages held on the
' backup controller. pShowList picks the kind, sets the flags, headers, column visibility,
' read-only rules and toolbar buttons, then starts a reload. Rows arrive through pAddZoneListEntry
' or pAddMsgBackupListEntry, and pDataRefreshed closes the reload by pruning rows whose IDs were
' not reported, re-sorting and refreshing button states. Edits pass from CellBeginEdit, which
' stores the old value, to CellEndEdit, which forwards changed values to clsNEOcGUI raise calls.
' The shared _needDataRefresh flag blocks editing while a reload is pending.
Imports System.ComponentModel

''' <summary>
''' Implements IDisposable so that the two grid forms created in the constructor are disposed
''' together with this object.
''' </summary>
Public Class clsFormZoneList
    Implements IDisposable

    ''' <summary>
    ''' Untyped minimum column width in pixels, used by most columns of both grids. The ID and VA
    ''' columns use 45 instead, and USE_GAIN_VA and GAIN_VA use 10, so those two can shrink further
    ''' when the grid shares out its width.
    ''' </summary>
    Private cMIN_COL_WIDTH = 50

    ''' <summary>
    ''' Main grid form, used for every ItemTypeToShow. It is declared WithEvents so
    ''' DataGridView1_CellClick can bind to its evDgvShowInfoCellClick event with a Handles clause;
    ''' its other events are wired with AddHandler in the constructor.
    ''' </summary>
    Public WithEvents frmZoneListDatagrid As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Second grid form, for the messages held on the backup controller. pShowList shows it only
    ''' for Message lists when Sistema.MasterBackupEnabled is set, and its cells are reached through
    ''' COLS_MSGS rather than COLS.
    ''' </summary>
    Public WithEvents frmAudioMsgBackup As clsFrmDatagridTemplate = Nothing

    ''' <summary>
    ''' Slot indexes into _extraInfoTexts and _extraInfoTextsBackup; pUpdateExtraInfo joins the two
    ''' slots into the extra-info label of the matching grid.
    ''' </summary>
    Private Enum extraInfoItems
        msgStorage
        msgUploadProgress
    End Enum

    ''' <summary>
    ''' Holds the most recently opened editors. Each pOpenZoneEditor or pOpenEqEditor call replaces
    ''' the reference with a new form, and pCloseZoneEditor and pCloseEqEditor call into whatever is
    ''' stored, so they expect an editor to have been opened first.
    ''' </summary>
    Private frmZoneEditor As clsFormZoneEditor = Nothing
    Private frmEqEditor As clsFormEqEditor = Nothing

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Marks a pending list reload. pNeedDataRefresh, pRaiseStartZonerefresh and pShowList set it,
    ''' and pDataRefreshed clears it when resetNeedRefresh is True. While it is True, single and
    ''' double clicks do not start cell editing, and pDataRefreshed prunes rows only while it is
    ''' True.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    ''' <summary>
    ''' Value of the main-grid cell when editing began, stored by pCellBeginEdit. pCellEndEdit
    ''' compares it with the new value and sends nothing when they are equal. The MsgBkp pair below
    ''' plays the same role for the backup grid.
    ''' </summary>
    Private _oldCellVal = Nothing
    Private _currentCellVal = Nothing
    Private _oldCellValMsgBkp = Nothing
    Private _currentCellValMsgBkp = Nothing
    ''' <summary>
    ''' Sort column and direction remembered for each grid. pDoSort reads them back from the grid
    ''' before every sort and pClearList records them after clearing, so a column the user chose by
    ''' clicking a header stays in use across refreshes.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection
    Private _sortingColumnMsgBkp As DataGridViewColumn
    Private _sortDirectionMsgBkp
    ''' <summary>
    ''' True when appGUI reports that the current system tree node is a backup one. pShowList then
    ''' makes the main grid read-only and disables its toolbar, except for Message lists.
    ''' </summary>
    Private _isNeoBackup As Boolean = False

    Private ReadOnly ACTION_ADD As String = My.Resources.StringResources.Añadir
    Private ReadOnly ACTION_ADD_N As String = My.Resources.StringResources.AñadirN
    Private ReadOnly ACTION_DELETE As String = My.Resources.StringResources.Eliminar
    Private ReadOnly ACTION_DELETE_ALL As String = My.Resources.StringResources.EliminarTodas
    Private ReadOnly ACTION_CHANNELS As String = My.Resources.StringResources.Canales
    Private ReadOnly ACTION_OVERRIDE As String = My.Resources.StringResources.Override
    Private ReadOnly ACTION_EDIT_EQ As String = My.Resources.StringResources.EditarEq
    Private ReadOnly ACTION_CHIME_ON As String = My.Resources.StringResources.ChimeOn
    Private ReadOnly ACTION_CHIME_OFF As String = My.Resources.StringResources.ChimeOff
    Private ReadOnly ACTION_BACKUP As String = My.Resources.StringResources.Backup
    Private ReadOnly ACTION_EDIT As String = My.Resources.StringResources.Editar

    ''' <summary>
    ''' Kind of list shown in the main grid. It selects visible columns and buttons in pShowList,
    ''' and it is passed to several clsNEOcGUI raise calls so their handlers can tell input channels
    ''' from output channels.
    ''' </summary>
    Public Enum ItemTypeToShow
        Matrix
        Zone
        AudioSource
        Message
        ChIn
        ChOut
    End Enum

    ''' <summary>
    ''' Column indexes of the main grid. They must match the order in which the constructor adds the
    ''' columns, because cells are reached through this enum. Inserting or moving a column shifts
    ''' every index after it, and the enum would then point at the wrong cell.
    ''' </summary>
    Friend Enum COLS
            ''' <summary>
            ''' Members ID to NUM_CHS are the plain text columns 0 to 7. The checkbox, numeric and
            ''' combo columns further down are appended with Columns.Add(column), so each one's
            ''' index is only its position in the constructor.
            ''' </summary>
            ID = 0
            VA
            DEVICE
            TYPE
            [NAME]
            DESC
            ZONE
            NUM_CHS
            DIS
            [STATUS]
            GAIN_ZONE
            MUTE_ZONE
            GAIN_OUTPUT
            GAIN
            MUTE
            USE_GAIN_VA
            GAIN_VA
            LEVEL
            LSE
            LOUD
            EQ
            ENABLE_AMP_CH_SUP
            FLT_STATUS
            IS_SPARE_CH
            SPARE_CH
            SPARE_ACTIVE
            OVERRIDE
            SOURCE
            SIZE
            DURATION
            ''' <summary>
            ''' SRATE = 30 is the last member, so the main grid has 31 columns. Every index used on
            ''' dgvShowInfo must stay below 31.
            ''' </summary>
            SRATE
    End Enum

    ''' <summary>
    ''' Column indexes of the backup message grid, in the order its constructor adds its 7 columns
    ''' (0 to 6). ID and VA have the same values as COLS.ID and COLS.VA, and pDataRefreshed and
    ''' pShowList rely on that when they use one enum against the other grid.
    ''' </summary>
    Friend Enum COLS_MSGS
        ID = 0
        VA
        [NAME]
        DESC
        SIZE
        DURATION
        SRATE
    End Enum

    ''' <summary>
    ''' List-kind flags. pShowList clears the first six and sets the one matching the chosen
    ''' ItemTypeToShow, then derives the Status and Config combinations below from isConfig. Most
    ''' edit and toolbar handlers test these flags rather than _itemType.
    ''' </summary>
    Private _isRouting As Boolean = False
    Private _isZone As Boolean = False
    Private _isAudioSource As Boolean = False
    Private _isMessage As Boolean = False
    Private _isChIn As Boolean = False
    Private _isChOut As Boolean = False
    Private _isVa As Boolean = False
    Private _isConfig As Boolean = False
    Private _isZoneStatus As Boolean = False
    Private _isZoneConfig As Boolean = False
    Private _isRoutingStatus As Boolean = False
    Private _isRoutingConfig As Boolean = False
    Private _isAudioSourceStatus As Boolean = False
    Private _isAudioSourceConfig As Boolean = False
    Private _isMessageStatus As Boolean = False
    Private _isMessageConfig As Boolean = False

    ''' <summary>
    ''' Key of the system tree item whose list is shown. It is passed with spare-channel requests
    ''' and amplifier-supervision edits so the receiver knows which item they belong to.
    ''' </summary>
    Private _showItemKey As String = String.Empty
    Private _itemType As ItemTypeToShow = ItemTypeToShow.Matrix
    Private _audioMsgDir = DEFAULT_AUDIO_MSG_FULLPATH
    ''' <summary>
    ''' Gain range passed to clsNEOcGUI.raiseRequestMinMaxGain at the end of pShowList.
    ''' pAddZoneListEntry then applies it to the GAIN, GAIN_OUTPUT and GAIN_VA cells of each row it
    ''' creates.
    ''' </summary>
    Private _minGain, _maxGain As Integer

    ''' <summary>
    ''' Toolbar items created in the constructor. The Backup-suffixed buttons sit on the backup
    ''' grid's toolbar and share click handlers with their main-grid counterparts; those handlers
    ''' compare sender with these fields to pick the target controller.
    ''' </summary>
    Private btnZonesAddZones As System.Windows.Forms.ToolStripButton
    Private btnZonesDeleteSelectedZones As System.Windows.Forms.ToolStripButton
    Private btnZonesEditChannels As System.Windows.Forms.ToolStripButton
    Private btnZonesEditOverride As System.Windows.Forms.ToolStripButton
    Private tssZones1 As System.Windows.Forms.ToolStripSeparator
    Private tssZones3 As System.Windows.Forms.ToolStripSeparator
    Private ddbVAvols As System.Windows.Forms.ToolStripDropDownButton
    Private btnAddMessages As System.Windows.Forms.ToolStripButton
    Private btnDeleteSelectedMessage As System.Windows.Forms.ToolStripButton
    Private btnBackupSelectedMessage As System.Windows.Forms.ToolStripButton
    Private btnSetAsEVAC As System.Windows.Forms.ToolStripButton
    Private btnSetAsALERT As System.Windows.Forms.ToolStripButton
    Private btnAddMessagesBackup As System.Windows.Forms.ToolStripButton
    Private btnDeleteSelectedMessageBackup As System.Windows.Forms.ToolStripButton
    Private btnBackupSelectedMessageBackup As System.Windows.Forms.ToolStripButton
    Private btnSetAsEVACBackup As System.Windows.Forms.ToolStripButton
    Private btnSetAsALERTBackup As System.Windows.Forms.ToolStripButton
    Private btnEditChEQ As System.Windows.Forms.ToolStripButton
    Private ddbSources As System.Windows.Forms.ToolStripDropDownButton
    Private ddbMute As System.Windows.Forms.ToolStripDropDownButton

    ''' <summary>
    ''' One text per extraInfoItems member. The array bound is the member count minus one, so the
    ''' two members give indexes 0 and 1. Both slots hold Nothing until pShowMessageStorageValues,
    ''' pHideMessageStorageValues or pSetUploadAudioFilesProgress fills them.
    ''' </summary>
    Private _extraInfoTexts As String() =
        New String([Enum].GetValues(GetType(extraInfoItems)).Length - 1) {}

    ''' <summary>
    ''' The same two slots for the backup grid's label, kept apart so storage and upload texts for
    ''' the two controllers never overwrite each other.
    ''' </summary>
    Private _extraInfoTextsBackup As String() =
        New String([Enum].GetValues(GetType(extraInfoItems)).Length - 1) {}

    ''' <summary>
    ''' Builds the backup message grid first and the main grid second, each with its columns in enum
    ''' order and its toolbar buttons, and then wires the grid events. Both forms are left hidden;
    ''' pShowList decides which ones appear.
    ''' </summary>
    Public Sub New()

        ' Both grid forms are created right after the base constructor, so every later member can
        ' assume they exist.
        MyBase.New()

        ' Crear el Datagrid para datos de mensajes en el backup del controlador
        ' --------------------------------------------------------------------------
        frmAudioMsgBackup = New clsFrmDatagridTemplate
        '
        ' Propiedades del "pseudoformulario" frmAudioMsgBackup
        '
        frmAudioMsgBackup.TopLevel = False
        ' With TopLevel turned off the form can be hosted as a child control, and Fill makes it
        ' cover the whole area of the container it is placed in.
        frmAudioMsgBackup.Dock = DockStyle.Fill
        frmAudioMsgBackup.Hide()
        '
        ' Control lblTopBarTitle
        frmAudioMsgBackup.lblTopBarTitle.Text = String.Empty
        ' Fixed top-bar height. The title label inside it is rewritten by pShowList each time a
        ' list is shown.
        frmAudioMsgBackup.pnlTopBar.Height = 25
        '
        ' Formatear las columnas del datagrid
        With frmAudioMsgBackup.dgvShowInfo
            ' EditOnKeystroke starts editing when the user types, and double clicks start it
            ' through pEditCellMsgBkp.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            ' MultiSelect starts False and is switched to True by pShowList for Message lists,
            ' which is what lets the delete button act on several rows at once.
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            ' Fill mode shares the grid width among the visible columns by their FillWeight
            ' values, never going below each column's MinimumWidth.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Columnas invisibles (Orden)
            .Columns.Add(0, My.Resources.StringResources.Id)
            ' Columns.Add(name, header) receives the number as the column name. The code always
            ' reaches columns by index through COLS_MSGS, never by that name.
            With .Columns(0)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .MinimumWidth = 45
                .Width = 45
                .FillWeight = 45
                ' Automatic sort mode lets a header click sort the column. Comparisons for the ID
                ' and SIZE columns come from pSortCompareMsgBkp, which is wired to the form's
                ' evSortCompare event.
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
            End With

            ' Columnas (Canal VA)
            .Columns.Add(1, My.Resources.StringResources.VA)
            With .Columns(1)
                .MinimumWidth = 45
                .Width = 45
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columnas (Nombre del fichero)
            .Columns.Add(2, My.Resources.StringResources.Nombre)
            With .Columns(2)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' The backup grid keeps a 32-character name limit; pShowList changes only the main
            ' grid's limits, to 31, for Message lists.
            CType(.Columns(2), DataGridViewTextBoxColumn).MaxInputLength = 32

            ' Columnas (Descripcion)
            .Columns.Add(3, My.Resources.StringResources.Descripcion)
            With .Columns(3)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' A description limit is set here, although pShowList hides this column in the backup
            ' grid.
            CType(.Columns(3), DataGridViewTextBoxColumn).MaxInputLength = 64

            ' Columnas (Tamaño)
            .Columns.Add(4, My.Resources.StringResources.Tamaño)
            With .Columns(4)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columnas (Duración)
            .Columns.Add(5, My.Resources.StringResources.Duracion)
            With .Columns(5)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columnas (Frecuencia de muestreo)
            .Columns.Add(6, My.Resources.StringResources.FrecuenciaMuestreo)
            With .Columns(6)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
        End With

        '
        ' Botones de la barra de herramientas superior
        '
        With frmAudioMsgBackup.tsToolBar
            ' Añadir mensajes
            btnAddMessagesBackup = New ToolStripButton
            ' Each backup-toolbar button starts disabled. pSelectionChangedMsgbkp enables them
            ' according to how many rows are selected and whether the selected row is the EVAC or
            ' ALERT message.
            With btnAddMessagesBackup
                .Image = My.Resources.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.EnvioDeFicherosDeAudio & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                ' hAddMessages serves both toolbars and does not look at sender, so this button
                ' opens the same uploader as btnAddMessages.
                AddHandler .Click, AddressOf hAddMessages
            End With
            .Items.Add(btnAddMessagesBackup)

            ' Backup del mensaje seleccionado
            btnBackupSelectedMessageBackup = New ToolStripButton
            With btnBackupSelectedMessageBackup
                .Image = My.Resources.Resources.downIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.Descargar & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                ' hBackupSelectedMessage tells this button from btnBackupSelectedMessage by
                ' comparing sender, and then uses BACKUP_CONTROLLER as the target.
                AddHandler .Click, AddressOf hBackupSelectedMessage
            End With
            .Items.Add(btnBackupSelectedMessageBackup)

            ' Eliminar mensajes
            btnDeleteSelectedMessageBackup = New ToolStripButton
            With btnDeleteSelectedMessageBackup
                .Image = My.Resources.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.EliminarSeleccionado
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                ' hDeleteSelectedMessage also picks the grid from the sender; for this button it
                ' reads IDs from the backup grid through COLS_MSGS.
                AddHandler .Click, AddressOf hDeleteSelectedMessage
            End With
            .Items.Add(btnDeleteSelectedMessageBackup)

            ' Fijar mensaje de emergencia
            btnSetAsEVACBackup = New ToolStripButton
            With btnSetAsEVACBackup
                .Image = My.Resources.Resources.msgEVAC
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.fijarEVAC
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                ' The EVAC and ALERT buttons reuse the main-grid handlers too; the sender decides
                ' which grid's selected row is read.
                AddHandler .Click, AddressOf hSetAsEVAC
            End With
            .Items.Add(btnSetAsEVACBackup)

            ' Fijar mensaje de alerta técnica
            btnSetAsALERTBackup = New ToolStripButton
            With btnSetAsALERTBackup
                .Image = My.Resources.Resources.msgALERT
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.fijarALERT
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hSetAsALERT
            End With
            .Items.Add(btnSetAsALERTBackup)

        End With

        ' Crear el Datagrid para datos de rutado y zonas en el controlador principal
        ' --------------------------------------------------------------------------
        frmZoneListDatagrid = New clsFrmDatagridTemplate
        '
        ' Propiedades del formZoneList
        '
        frmZoneListDatagrid.TopLevel = False
        frmZoneListDatagrid.Dock = DockStyle.Fill
        ' Hidden at creation, like the backup grid, until pShowList shows it.
        frmZoneListDatagrid.Hide()
        '
        ' Control lblTopBarTitle
        frmZoneListDatagrid.lblTopBarTitle.Text = String.Empty
        frmZoneListDatagrid.pnlTopBar.Height = 25
        '
        ' Formatear las columnas del datagrid
        With frmZoneListDatagrid.dgvShowInfo
            ' The main grid uses the same base settings as the backup grid. pShowList later
            ' changes MultiSelect and ReadOnly for each list kind.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Columnas invisibles (Orden)
            .Columns.Add(0, My.Resources.StringResources.Id)
            ' ID column, index COLS.ID. It holds the zero-padded ID written by pAddZoneListEntry,
            ' which every lookup, sort and raise call uses to identify a row.
            With .Columns(0)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .MinimumWidth = 45
                .Width = 45
                .FillWeight = 45
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
            End With

            ' Columnas (Canal VA)
            .Columns.Add(1, My.Resources.StringResources.VA)
            With .Columns(1)
                .MinimumWidth = 45
                .Width = 45
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With


            ' Columnas (Dispositivo)
            .Columns.Add(2, My.Resources.StringResources.Dispositivo)
            With .Columns(2)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columnas (Tipo)
            .Columns.Add(3, My.Resources.StringResources.Tipo)
            With .Columns(3)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columnas (Nombre)
            .Columns.Add(4, My.Resources.StringResources.Nombre)
            With .Columns(4)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' Default limits for NAME (32) and DESC (64). pShowList switches both to 31 for
            ' Message lists and restores these values for every other kind.
            CType(.Columns(4), DataGridViewTextBoxColumn).MaxInputLength = 32

            ' Columnas (Descripcion)
            .Columns.Add(5, My.Resources.StringResources.Descripcion)
            With .Columns(5)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            CType(.Columns(5), DataGridViewTextBoxColumn).MaxInputLength = 64

            ' Columnas (Zona)
            .Columns.Add(6, My.Resources.StringResources.Zona)
            With .Columns(6)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columna nº de canales de salida rutados
            .Columns.Add(7, My.Resources.StringResources.SalidasDeAmplificacion)
            With .Columns(7)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Checkbox (Desarmada)
            Dim dgvDisCol As New DataGridViewCheckBoxColumn
            ' Typed columns are built first and then appended with Columns.Add(column). This one
            ' lands at index 8 only because the eight text columns 0 to 7 were added before it,
            ' matching COLS.DIS.
            With dgvDisCol
                .HeaderText = My.Resources.StringResources.Desarmada
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            ' Any new column inserted before this point moves every later index and must be
            ' mirrored in COLS.
            .Columns.Add(dgvDisCol)

            ' Columnas (Estado)
            .Columns.Add(9, My.Resources.StringResources.Estado)
            With .Columns(9)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columnas (Volumen)
            .Columns.Add(10, My.Resources.StringResources.VolumenDeZona)
            With .Columns(10)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 85
                .FillWeight = 85
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Checkbox (Mute)
            Dim dgvMuteZoneCol As New DataGridViewCheckBoxColumn
            With dgvMuteZoneCol
                .HeaderText = My.Resources.StringResources.MuteDeZona
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                With .DefaultCellStyle
                    .Alignment = DataGridViewContentAlignment.MiddleCenter
                End With
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(dgvMuteZoneCol)

            ' Columnas (Volumen de salida)
            Dim dgvGainOutputCol As New NumericUpDownColumn
            With dgvGainOutputCol
                .HeaderText = My.Resources.StringResources.VolumenDeSalida
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 85
                .FillWeight = 85
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' The template accepts the whole Decimal range. Each row created by
                ' pAddZoneListEntry narrows its GAIN_OUTPUT, GAIN and GAIN_VA cells to
                ' _minGain.._maxGain through pSetParams, keeping the other arguments as given
                ' here.
                .CellTemplate = New NumericUpDownCell(Decimal.MinValue, Decimal.MaxValue, 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
            End With
            .Columns.Add(dgvGainOutputCol)

            ' Columnas (Volumen)
            Dim dgvGainCol As New NumericUpDownColumn
            With dgvGainCol
                .HeaderText = My.Resources.StringResources.Volumen
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 85
                .FillWeight = 85
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New NumericUpDownCell(Decimal.MinValue, Decimal.MaxValue, 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
            End With
            .Columns.Add(dgvGainCol)

            ' Checkbox (Mute)
            Dim dgvMuteCol As New DataGridViewCheckBoxColumn
            With dgvMuteCol
                .HeaderText = My.Resources.StringResources.Mute
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                With .DefaultCellStyle
                    .Alignment = DataGridViewContentAlignment.MiddleCenter
                End With
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(dgvMuteCol)

            ' Checkbox (Usar gain VA)
            Dim dgvUseVAvolCol As New DataGridViewCheckBoxColumn
            With dgvUseVAvolCol
                .HeaderText = My.Resources.StringResources.UsarVolumenVA
                ' USE_GAIN_VA and GAIN_VA may shrink to 10 pixels, below the cMIN_COL_WIDTH of 50
                ' used by most other columns.
                .MinimumWidth = 10
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(dgvUseVAvolCol)

            ' Columnas (Volumen VA)
            Dim dgvGainVACol As New NumericUpDownColumn
            With dgvGainVACol
                .HeaderText = My.Resources.StringResources.VolumenVA
                .MinimumWidth = 10
                .Width = 100
                ' Starts read-only, but pShowList resets this column's ReadOnly for each list, and
                ' pAddZoneListEntry sets each cell's ReadOnly from the row's useGainVA flag.
                .ReadOnly = True
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New NumericUpDownCell(Decimal.MinValue, Decimal.MaxValue, 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
            End With
            .Columns.Add(dgvGainVACol)

            ' Columnas (Vumetro)
            .Columns.Add(17, My.Resources.StringResources.Vumetro)
            ' Column 17 is COLS.LEVEL. Its cells are written only by pUpdateItemLevel;
            ' pAddZoneListEntry merely sets them to an empty string on new rows.
            With .Columns(17)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Checkbox (LSE)
            Dim dgvLseCol As New DataGridViewCheckBoxColumn
            With dgvLseCol
                .HeaderText = My.Resources.StringResources.LSE
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(dgvLseCol)

            ' Checkbox (Loudness)
            Dim dgvLoudCol As New DataGridViewCheckBoxColumn
            With dgvLoudCol
                .HeaderText = My.Resources.StringResources.Loudness
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(dgvLoudCol)

            ' Checkbox (Eq)
            Dim dgvEqCol As New DataGridViewCheckBoxColumn
            With dgvEqCol
                .HeaderText = My.Resources.StringResources.Eq
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(dgvEqCol)

            ' Checkbox (Activar desactivar supervision de ampliadores) 21
            Dim dgvAmpSupCol As New DataGridViewCheckBoxColumn
            With dgvAmpSupCol
                .HeaderText = My.Resources.StringResources.SupervisionAmplificador
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(dgvAmpSupCol)

            ' Columnas (filtro) 22
            .Columns.Add(22, My.Resources.StringResources.Estado)
            ' Column 22 is COLS.FLT_STATUS. It shares its header text with column 9, and
            ' pAddZoneListEntry fills it only for ChOut lists.
            With .Columns(22)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 60
                .Width = 60
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Checkbox (Es canal de reserva) 23
            Dim dgvIsSpareChCol As New DataGridViewCheckBoxColumn
            With dgvIsSpareChCol
                .HeaderText = My.Resources.StringResources.EsReserva
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(dgvIsSpareChCol)

            ' Columnas (Canal reserva)
            .Columns.Add(24, My.Resources.StringResources.CanalReserva)
            ' Column 24 is COLS.SPARE_CH, a combo cell whose item list starts empty.
            ' pCellBeginEdit fills it from fsGetSpareChannels each time editing begins.
            With .Columns(24)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New clsCustomComboBoxDGVCell(New String() {}, 0)
            End With

            ' Checkbox (Activa)
            Dim dgvSecChannelActCol As New DataGridViewCheckBoxColumn
            With dgvSecChannelActCol
                .HeaderText = My.Resources.StringResources.ReservaActivo
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(dgvSecChannelActCol)

            ' Columnas (Override)
            .Columns.Add(26, My.Resources.StringResources.Override)
            With .Columns(26)
                .MinimumWidth = cMIN_COL_WIDTH
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columnas (Fuente)
            .Columns.Add(27, My.Resources.StringResources.Fuente)
            With .Columns(27)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' COLS.SOURCE combo. Its items also start empty and are loaded from
                ' fsGetSourcesArray in pCellBeginEdit when a routing config list begins editing
                ' the cell.
                .CellTemplate = New clsCustomComboBoxDGVCell(New String() {}, 0)
            End With

            ' Columnas (Tamaño)
            .Columns.Add(28, My.Resources.StringResources.Tamaño)
            With .Columns(28)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columnas (Duración)
            .Columns.Add(29, My.Resources.StringResources.Duracion)
            With .Columns(29)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Columnas (Frecuencia de muestreo)
            .Columns.Add(30, My.Resources.StringResources.FrecuenciaMuestreo)
            With .Columns(30)
                .MinimumWidth = cMIN_COL_WIDTH
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

        End With

        '
        ' Botones de la barra de herramientas superior
        '
        With frmZoneListDatagrid.tsToolBar
            ' Añadir N zonas a la vez
            btnZonesAddZones = New ToolStripButton
            ' Unlike the other zone buttons this one is not disabled at creation, and
            ' pSelectionChanged enables it for every selection count; hAddZones reads no selected
            ' row.
            With btnZonesAddZones
                .Image = My.Resources.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.AñadirZonas & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(0, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                ' The lambda drops sender and arguments because hAddZones takes none. The other
                ' zone buttons below are wired the same way.
                AddHandler .Click, Sub() hAddZones()
            End With
            .Items.Add(btnZonesAddZones)

            ' Eliminar zonas seleccionadas
            btnZonesDeleteSelectedZones = New ToolStripButton
            With btnZonesDeleteSelectedZones
                .Image = My.Resources.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.EliminarZonasSeleccionadas
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                ' Deleting needs at least one selected row, so the button starts disabled until
                ' pSelectionChanged sees a selection.
                .Enabled = False
                AddHandler .Click, Sub() hDeleteZones()
            End With
            .Items.Add(btnZonesDeleteSelectedZones)

            ' Separador
            tssZones1 = New ToolStripSeparator
            tssZones1.Margin = New Padding(5, 0, 1, 0)
            .Items.Add(tssZones1)

            ' Rutar
            ddbSources = New ToolStripDropDownButton
            ' Hidden until pShowList shows it for routing config lists, which include zone config
            ' lists.
            With ddbSources
                .Text = My.Resources.StringResources.Rutar & My.Resources.StringResources.PuntosSuspensivos
                .ShowDropDownArrow = False
                .Image = My.Resources.Resources.routingPASIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Visible = False
                .Margin = New Padding(5, 0, 1, 0)
                ' The item list is rebuilt on each opening, so it always reflects the sources
                ' available at that moment.
                AddHandler .DropDownOpening, Sub() hDdbSourcesOpen()
                ' A click sends the clicked text as the source for every selected row.
                AddHandler .DropDownItemClicked, AddressOf hDdbSourcesClick
            End With
            .Items.Add(ddbSources)

            ' Mute de los elementos seleccionados
            ddbMute = New ToolStripDropDownButton
            With ddbMute
                .Text = My.Resources.StringResources.Mute & My.Resources.StringResources.PuntosSuspensivos
                .ShowDropDownArrow = False
                ' Two fixed items. hDdbMuteClick treats the one whose text equals the _On resource
                ' as mute on, and any other text as mute off.
                .DropDownItems.Add(My.Resources.StringResources._On)
                .DropDownItems.Add(My.Resources.StringResources.Off)
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Visible = False
                .Margin = New Padding(5, 0, 1, 0)
                AddHandler .DropDownItemClicked, AddressOf hDdbMuteClick
            End With
            .Items.Add(ddbMute)

            ' Editar canales de la zona seleccionada
            btnZonesEditChannels = New ToolStripButton
            With btnZonesEditChannels
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.EditarCanalesDeZona & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                AddHandler .Click, Sub() hEditZoneChannels()
            End With
            .Items.Add(btnZonesEditChannels)

            ' Editar el override de zona seleccionada
            btnZonesEditOverride = New ToolStripButton
            With btnZonesEditOverride
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.EditarOverrideDeZona & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                AddHandler .Click, Sub() hEditZoneOverride()
            End With
            .Items.Add(btnZonesEditOverride)

            ' Añadir mensajes
            btnAddMessages = New ToolStripButton
            With btnAddMessages
                .Image = My.Resources.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.EnvioDeFicherosDeAudio & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hAddMessages
            End With
            .Items.Add(btnAddMessages)

            ' Backup del mensaje seleccionado
            btnBackupSelectedMessage = New ToolStripButton
            With btnBackupSelectedMessage
                .Image = My.Resources.Resources.downIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.Descargar & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hBackupSelectedMessage
            End With
            .Items.Add(btnBackupSelectedMessage)

            ' Eliminar mensajes
            btnDeleteSelectedMessage = New ToolStripButton
            With btnDeleteSelectedMessage
                .Image = My.Resources.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.EliminarSeleccionado
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hDeleteSelectedMessage
            End With
            .Items.Add(btnDeleteSelectedMessage)

            ' Fijar mensaje de emergencia
            btnSetAsEVAC = New ToolStripButton
            With btnSetAsEVAC
                .Image = My.Resources.Resources.msgEVAC
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.fijarEVAC
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hSetAsEVAC
            End With
            .Items.Add(btnSetAsEVAC)

            ' Fijar mensaje de alerta técnica
            btnSetAsALERT = New ToolStripButton
            With btnSetAsALERT
                .Image = My.Resources.Resources.msgALERT
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.fijarALERT
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hSetAsALERT
            End With
            .Items.Add(btnSetAsALERT)

            ' Editar Eq
            btnEditChEQ = New ToolStripButton
            With btnEditChEQ
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.EditarEcualizador & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(5, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                .Enabled = False
                AddHandler .Click, Sub() hEditChEqualizer()
            End With
            .Items.Add(btnEditChEQ)

            ' Separador
            tssZones3 = New ToolStripSeparator
            tssZones3.Margin = New Padding(5, 0, 1, 0)
            .Items.Add(tssZones3)

            'volúmenes de VA
            ddbVAvols = New ToolStripDropDownButton
            ' Hidden until pShowList decides, from the list kind and the VAS_Conf permission,
            ' whether VA volume operations apply.
            With ddbVAvols
                .Text = My.Resources.StringResources.VolumenesVA & My.Resources.StringResources.PuntosSuspensivos
                .ShowDropDownArrow = False
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Visible = False
                .Margin = New Padding(5, 0, 1, 0)
                ' Three fixed items. hDdbVAvolsClick dispatches them by comparing the clicked text
                ' with the same resource strings, so the item texts and those comparisons must
                ' stay in step.
                .DropDownItems.Add(My.Resources.StringResources.VolumenesVAHabilitarTodos)
                .DropDownItems.Add(My.Resources.StringResources.VolumenesVADeshabilitarTodos)
                .DropDownItems.Add(My.Resources.StringResources.VolumenesVACopiarVolumenesPA)
                AddHandler .DropDownItemClicked, AddressOf hDdbVAvolsClick
            End With
            .Items.Add(ddbVAvols)


        End With

        ' Edits follow a fixed order: CellBeginEdit stores the old value, the user edits, and
        ' CellEndEdit compares and sends the change.
        AddHandler frmZoneListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell  ' doble click para editar
        AddHandler frmZoneListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmZoneListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        ' evSortCompare and evSelectionChanged are events of the template form, not of the raw
        ' grid, so the form decides when they reach these handlers.
        AddHandler frmZoneListDatagrid.evSortCompare, AddressOf pSortCompare
        AddHandler frmZoneListDatagrid.evSelectionChanged, AddressOf pSelectionChanged

        ' The backup grid has its own handler set, each using its own old-value and sort fields,
        ' so edits in one grid never read state from the other.
        AddHandler frmAudioMsgBackup.dgvShowInfo.CellDoubleClick, AddressOf pEditCellMsgBkp
        AddHandler frmAudioMsgBackup.dgvShowInfo.CellEndEdit, AddressOf pCellEndEditMsgBkp
        AddHandler frmAudioMsgBackup.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEditMsgBkp
        AddHandler frmAudioMsgBackup.evSortCompare, AddressOf pSortCompareMsgBkp
        AddHandler frmAudioMsgBackup.evSelectionChanged, AddressOf pSelectionChangedMsgbkp

        ' Mantener ocultos los datagrid una vez que se han terminado de crear
        frmZoneListDatagrid.Hide()
        ' Hiding again after the handlers are attached keeps both forms invisible until pShowList
        ' runs.
        frmAudioMsgBackup.Hide()

    End Sub

    ''' <summary>
    ''' Standard disposal entry point. It disposes managed resources through Dispose(True) and then
    ''' tells the garbage collector that finalization is not needed for this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambiar este código. Ponga el código de limpieza en Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Disposes both grid forms once. _disposed is set before they are disposed, so a repeated call
    ''' finds it True and does nothing. A call with disposing False changes nothing, not even the
    ''' flag.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True
                frmZoneListDatagrid.Dispose()
                frmAudioMsgBackup.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when no zone editor has been opened yet; otherwise it reports the visibility
    ''' of the last editor opened.
    ''' </summary>
    Public Function fbZoneEditorIsVisible() As Boolean
        If Not frmZoneEditor Is Nothing Then
            Return frmZoneEditor.fbEditorIsVisible
        Else
            Return False
        End If

    End Function

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Closes a list reload for one grid: it removes rows whose ID is not among idCol's keys,
    ''' re-sorts, and refreshes button states. Only MAIN_CONTROLLER and BACKUP_CONTROLLER are
    ''' handled; any other target returns before layout is touched. With resetNeedRefresh False the
    ''' pending flag stays set, so a later call can still prune.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection, Optional ByVal target As Sys.SYSCTRL_TARGET =
                                  Sys.SYSCTRL_TARGET.MAIN_CONTROLLER, Optional ByVal resetNeedRefresh As Boolean = True)
        ' Indica que los datos de la lista ya han sido recibidos 
        ' y por tanto las entradas obsoletas  podrán ser 
        ' eliminadas si se detecta alguna

        Dim ds As clsFrmDatagridTemplate

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
            ds = frmZoneListDatagrid
        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
            ds = frmAudioMsgBackup
        Else
            Exit Sub
        End If

        ' Layout is suspended around the pruning, so many row removals cause a single relayout at
        ' the ResumeLayout below.
        ds.SuspendLayout()
        ' Nothing is pruned or re-sorted unless a reload is pending. After one call with
        ' resetNeedRefresh True, further calls change nothing until the flag is set again.
        If _needDataRefresh Then

            ' Resetear la marca de datos obsoletos 
            If resetNeedRefresh Then _needDataRefresh = False

            ' Verificar si quedan elementos que ya no están activos
            If Not idCol Is Nothing Then
                ' An empty collection, and likewise Nothing (handled further down), clears the
                ' whole target grid through pClearList instead of checking rows one by one.
                If idCol.Count > 0 Then
                    Dim dgvRow As DataGridViewRow
                    Dim iCol As Integer

                    ' Both enums put the ID at column 0, so either grid is read at the same index.
                    If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                        iCol = COLS.ID
                    Else
                        iCol = COLS_MSGS.ID
                    End If

                    ' The loop runs backwards because removing a row shifts every later row down
                    ' by one. Walking forwards, removing row 3 would move row 4 into slot 3, and
                    ' the loop would skip it.
                    For i As Integer = ds.dgvShowInfo.RowCount - 1 To 0 Step -1
                        dgvRow = ds.dgvShowInfo.Rows(i)

                        ' Rows without an ID are kept whatever idCol holds.
                        If dgvRow.Cells(iCol).Value IsNot Nothing AndAlso dgvRow.Cells(iCol).Value <> String.Empty Then

                            ' COLS.ID is used here for both grids; it has the same value, 0, as
                            ' COLS_MSGS.ID.
                            Dim id As String = dgvRow.Cells(COLS.ID).Value.ToString

                            ' Por cuestiones estéticas, si tiene el string EVAC en la ID -> lo quito 
                            If id.IndexOf("EVAC") > 0 Then
                                ' The marker is removed only when it appears after the first
                                ' character, so "12EVAC" becomes "12", while an ID that begins
                                ' with EVAC is looked up unchanged.
                                id = id.Replace("EVAC", "")
                            End If

                            ' Por cuestiones estéticas, si tiene el string ALERT en la ID -> lo quito 
                            If id.IndexOf("ALERT") > 0 Then
                                ' Same rule for the ALERT marker: "5ALERT" is looked up as "5".
                                id = id.Replace("ALERT", "")
                            End If

                            ' Convertir la ID en Integer -------------------------------------------------
                            ' Los elementos cuyo identificador ya no figura en la colección se eliminan
                            If IsNumeric(id) Then

                                ' CInt drops the zero padding that pAddZoneListEntry applies, so a
                                ' row showing "0007" is looked up as key "7". Numeric IDs in idCol
                                ' must therefore be keyed without padding.
                                If Not idCol.Contains(CInt(id).ToString) Then ds.dgvShowInfo.Rows.Remove(dgvRow)

                            Else

                                ' Non-numeric IDs are looked up exactly as shown, after the marker
                                ' removal above.
                                If Not idCol.Contains(id) Then ds.dgvShowInfo.Rows.Remove(dgvRow)

                            End If

                        End If

                    Next

                Else

                    ' An empty collection means no item is active, so every row of the target grid
                    ' goes.
                    pClearList(target)

                End If
            Else

                ' A missing collection is treated the same as an empty one.
                pClearList(target)

            End If

            ' Ordenar si el usuario no está seleccionando una celda
            pDoSort(target)

            ' Actualizar los controles disponibles
            If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then pSelectionChanged(Nothing, Nothing) _
                Else pSelectionChangedMsgbkp(Nothing, Nothing)

        End If
        ' Matches the SuspendLayout above, which every path past the target check reaches.
        ds.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Re-sorts one grid by the column and direction it was last sorted by, defaulting to ascending
    ''' ID. Example: a grid never sorted reports no SortedColumn and SortOrder None, so it is sorted
    ''' by COLS.ID ascending, which pSortCompare turns into numeric order.
    ''' </summary>
    Private Sub pDoSort(ByVal target As Sys.SYSCTRL_TARGET)

        ' The branches exclude each other, so a target of BOTH enters only this first one.
        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER OrElse target = Sys.SYSCTRL_TARGET.BOTH Then

            ' Ordenar el datagrid si el usuario no está seleccionando una celda
            If Not frmZoneListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
                ' Read back every time, so a sort the user chose by clicking a header survives
                ' refreshes.
                _sortingColumn = frmZoneListDatagrid.dgvShowInfo.SortedColumn
                _sortDirection = frmZoneListDatagrid.dgvShowInfo.SortOrder
                ' A grid not yet sorted by any column falls back to the ID column.
                If _sortingColumn Is Nothing Then _sortingColumn = frmZoneListDatagrid.dgvShowInfo.Columns(COLS.ID)
                ' With no direction recorded, the sort is ascending.
                If _sortDirection = SortOrder.None Then _sortDirection = SortOrder.Ascending
                Dim dir As ListSortDirection
                If _sortDirection = SortOrder.Descending Then
                    dir = ListSortDirection.Descending
                Else
                    dir = ListSortDirection.Ascending
                End If
                ' Any exception from Sort is ignored, and the rows stay in their current order.
                Try
                    frmZoneListDatagrid.dgvShowInfo.Sort(_sortingColumn, dir)
                Catch ex As Exception
                End Try
            End If

        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER OrElse target = Sys.SYSCTRL_TARGET.BOTH Then

            ' Ordenar el datagrid si el usuario no está seleccionando una celda
            If Not frmAudioMsgBackup.dgvShowInfo.IsCurrentCellInEditMode Then
                ' Backup-grid version of the same steps, using its own saved column and direction,
                ' with COLS_MSGS.ID as the default column.
                _sortingColumnMsgBkp = frmAudioMsgBackup.dgvShowInfo.SortedColumn
                _sortDirectionMsgBkp = frmAudioMsgBackup.dgvShowInfo.SortOrder
                If _sortingColumnMsgBkp Is Nothing Then _sortingColumnMsgBkp = frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.ID)
                If _sortDirectionMsgBkp = SortOrder.None Then _sortDirectionMsgBkp = SortOrder.Ascending
                Dim dir As ListSortDirection
                If _sortDirectionMsgBkp = SortOrder.Descending Then
                    dir = ListSortDirection.Descending
                Else
                    dir = ListSortDirection.Ascending
                End If
                Try
                    frmAudioMsgBackup.dgvShowInfo.Sort(_sortingColumnMsgBkp, dir)
                Catch ex As Exception
                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' Only raises the pending flag; pRequestItemList also announces the reload through clsNEOcGUI.
    ''' </summary>
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Marks the list as pending and raises the start-refresh event with a wait text chosen by the
    ''' current _itemType. Each ItemTypeToShow member has its own text.
    ''' </summary>
    Public Sub pRequestItemList()

        pNeedDataRefresh()

        Select Case _itemType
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
        End Select

    End Sub

    ''' <summary>
    ''' Adds or updates one row of the main grid. The ID is normalised first; an existing row with
    ''' the same ID is reused in place, and otherwise a new row is built from the grid's templates.
    ''' Every cell value is then written, and cell read-only states and colours are set from the
    ''' arguments and the list flags. Only new rows are appended at the end.
    ''' </summary>
    Public Sub pAddZoneListEntry(ByVal id As String, Optional ByVal type As String = "",
                                 Optional ByVal name As String = "", Optional ByVal description As String = "",
                                 Optional ByVal zone As String = "", Optional ByVal disarm As Boolean = False,
                                 Optional ByVal status As String = "", Optional ByVal spare_ch As String = "",
                                 Optional ByVal gainZone As String = "", Optional ByVal gainOutput As String = "",
                                 Optional ByVal gain As String = "", Optional ByVal useGainVA As Boolean = False,
                                 Optional ByVal gainVA As String = "", Optional ByVal mute As Boolean = False,
                                 Optional ByVal muteZone As Boolean = False, Optional ByVal level As String = "",
                                 Optional ByVal lse As Boolean = False, Optional ByVal loud As Boolean = False,
                                 Optional ByVal eq As Boolean = False, Optional ByVal ampSup As Boolean = False,
                                 Optional ByVal override As String = "", Optional ByVal source As String = "",
                                 Optional ByVal size As String = "", Optional ByVal duration As String = "",
                                 Optional ByVal isZALROVIO As Boolean = False, Optional ByVal isSpareCh As Boolean = False,
                                 Optional ByVal chime As String = "", Optional ByVal numChs As String = "",
                                 Optional ByVal device As String = "", Optional ByVal sRate As String = "",
                                 Optional ByVal isEM As Boolean = False, Optional ByVal isAL As Boolean = False,
                                 Optional ByVal flt As Boolean = False, Optional ByVal spareActive As Boolean = False,
                                 Optional ByVal disable As Boolean = False, Optional ByVal extOff As Boolean = False)

        ' Flags
        Dim dgvRow As DataGridViewRow = Nothing
        Dim addNewRow As Boolean = True
        Dim strID As String = String.Empty
        Dim isCellEditing As Boolean = frmZoneListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
        Dim editingColumn As Integer

        Dim isZoneChIn As Boolean = False

        frmZoneListDatagrid.dgvShowInfo.SuspendLayout()

        ' A type equal to the Remota resource marks the row so that its EQ, LOUD and LSE cells are
        ' locked and their Tags set False below.
        If type = My.Resources.StringResources.Remota Then isZoneChIn = True
        ' Nothing names and descriptions become empty strings, so the text cells never hold
        ' Nothing.
        If name Is Nothing Then name = String.Empty
        If description Is Nothing Then description = String.Empty

        If isCellEditing And frmZoneListDatagrid.dgvShowInfo.CurrentCell IsNot Nothing Then
            editingColumn = frmZoneListDatagrid.dgvShowInfo.CurrentCell.ColumnIndex
        End If

        ' Convertir el identificador en una cadena de dos (o más) dígitos
        If (id.GetType IsNot GetType(String)) Then
            strID = String.Format("{0:00}", id)
        Else
            If IsNumeric(id) Then
                ' Numeric IDs are zero-padded to at least four digits: "7" becomes "0007", and
                ' "12345" stays "12345". pUpdateItemLevel and pUpdateZonesStatus match the cell
                ' text exactly, so their callers must pass IDs in this padded form.
                strID = String.Format("{0:0000}", CInt(id))
            Else
                ' Non-numeric IDs are stored as given.
                strID = id
            End If
        End If

        ' Linear search for a row whose ID cell equals the normalised ID. The first match is
        ' reused, so the grid holds at most one row per ID as long as every row enters through
        ' this method.
        For Each r As DataGridViewRow In frmZoneListDatagrid.dgvShowInfo.Rows

            If r.Cells(COLS.ID).Value = strID Then
                dgvRow = r
                addNewRow = False
                If isCellEditing And frmZoneListDatagrid.dgvShowInfo.CurrentCell IsNot Nothing Then
                    If dgvRow.Index = frmZoneListDatagrid.dgvShowInfo.CurrentCell.RowIndex Then
                        Exit For
                    End If
                End If
                Exit For
            End If
        Next

        ' Crear la fila
        If addNewRow Then
            ' CreateCells builds one cell per column from the column templates, so the gain cells
            ' are NumericUpDownCell instances and the casts below succeed.
            dgvRow = New DataGridViewRow
            dgvRow.CreateCells(frmZoneListDatagrid.dgvShowInfo)

            ' Only new rows receive the current _minGain.._maxGain range; reused rows keep the
            ' range they were created with.
            CType(dgvRow.Cells(COLS.GAIN), NumericUpDownCell).pSetParams(_minGain, _maxGain, 0, 1, 0,
                                                                My.Resources.StringResources.DecibeliosAbr)

            CType(dgvRow.Cells(COLS.GAIN_OUTPUT), NumericUpDownCell).pSetParams(_minGain, _maxGain, 0, 1, 0,
                                                                My.Resources.StringResources.DecibeliosAbr)

            CType(dgvRow.Cells(COLS.GAIN_VA), NumericUpDownCell).pSetParams(_minGain, _maxGain, 0, 1, 0,
                                                                My.Resources.StringResources.DecibeliosAbr)
        End If

        With dgvRow

            ' The normalised ID is written back even on reused rows, so the cell always holds the
            ' padded form.
            .Cells(COLS.ID).Value = strID

            ' EVAC wins over ALERT when both flags are set. The VA text written here is what
            ' pSelectionChanged compares to disable buttons and what hDeleteSelectedMessage
            ' appends to each ID.
            If isEM Then
                .Cells(COLS.VA).Value = "EVAC"
            ElseIf isAL Then
                .Cells(COLS.VA).Value = "ALERT"
            Else
                .Cells(COLS.VA).Value = String.Empty
            End If
            .Cells(COLS.DEVICE).Value = device ' Dispositivo
            .Cells(COLS.TYPE).Value = type ' Tipo
            .Cells(COLS.NAME).Value = name ' Nombre
            .Cells(COLS.DESC).Value = description ' Descripcion
            .Cells(COLS.ZONE).Value = zone ' Zona
            .Cells(COLS.NUM_CHS).Value = numChs ' Canales de salida de amplificacion asociados
            .Cells(COLS.DIS).Value = disarm ' Salida de zona desarmada
            .Cells(COLS.STATUS).Value = status ' Estado de la zona
            .Cells(COLS.GAIN_ZONE).Value = gainZone  ' Volumen Zona
            .Cells(COLS.MUTE_ZONE).Value = muteZone ' Mute Zona
            .Cells(COLS.GAIN_OUTPUT).Value = gainOutput ' Volumen Salida
            .Cells(COLS.GAIN).Value = gain ' Volumen General -----------------------------
            .Cells(COLS.USE_GAIN_VA).Value = useGainVA ' Usar gain VA
            ' Without VA gain the cell is emptied, and the read-only rule further down locks it as
            ' well.
            If useGainVA Then
                .Cells(COLS.GAIN_VA).Value = gainVA ' Volumen VA override
            Else
                .Cells(COLS.GAIN_VA).Value = String.Empty ' Volumen VA override readonly
            End If
            ' Only an empty new cell is initialised; a level written by pUpdateItemLevel is not
            ' overwritten by a list refresh.
            If .Cells(COLS.LEVEL).Value Is Nothing Then .Cells(COLS.LEVEL).Value = String.Empty
            .Cells(COLS.MUTE).Value = mute ' Mute
            .Cells(COLS.LSE).Value = lse ' LSE
            .Cells(COLS.LOUD).Value = loud ' Loudness
            .Cells(COLS.EQ).Value = eq ' Ecualizador
            .Cells(COLS.ENABLE_AMP_CH_SUP).Value = ampSup ' Supervision de amplificadores
            .Cells(COLS.OVERRIDE).Value = override ' Override
            .Cells(COLS.SOURCE).Value = source ' Fuente

            ' Spare-channel and filter cells are written only for ChOut lists. For other kinds
            ' they keep their previous or default values, and their columns are hidden.
            If _isChOut Then
                .Cells(COLS.IS_SPARE_CH).Value = isSpareCh ' Salida de canal de reserva

                ' Celda de filtro
                If Sistema.WorkMode = Sys.WorkingMode.Online Then
                    ' The filter cell shows the FLT or Ok resource only in online work mode;
                    ' offline it is left empty.
                    If flt Then
                        .Cells(COLS.FLT_STATUS).Value = My.Resources.StringResources.FLT
                    Else
                        .Cells(COLS.FLT_STATUS).Value = My.Resources.StringResources.Ok
                    End If
                Else
                    .Cells(COLS.FLT_STATUS).Value = String.Empty
                End If

                ' Written on every ChOut call; the column itself is always read-only.
                .Cells(COLS.SPARE_ACTIVE).Value = spareActive ' Canal de reserva activo

                ' Canal de reserva
                If isSpareCh Then
                    ' A channel marked as spare has no spare of its own, so its SPARE_CH cell is
                    ' emptied and is also locked further down.
                    .Cells(COLS.SPARE_CH).Value = ""
                Else
                    .Cells(COLS.SPARE_CH).Value = spare_ch
                End If
            End If

            ' Any KB suffix is stripped and a single one appended, so "120" and "120 KB" both
            ' become "120 KB". An empty size gives only a space and the suffix; pSortCompare trims
            ' that back to empty and sorts it as Integer.MaxValue, after every sized row in
            ' ascending order.
            .Cells(COLS.SIZE).Value = size.Replace(My.Resources.StringResources.KB, String.Empty).Trim & " " & My.Resources.StringResources.KB ' Tamaño
            .Cells(COLS.DURATION).Value = duration ' Duracion
            .Cells(COLS.SRATE).Value = sRate ' Frecuencia de muestreo

            ' Activar o desactivar supervision EQ, Loud y LSE si se trata de una zona conectada por VRoute (isZoneChIn)
            .Cells(COLS.LSE).Tag = Not isZoneChIn ' LSE
            ' Each Tag holds whether the feature applies to the row: True for ordinary rows, False
            ' for Remota rows.
            .Cells(COLS.LOUD).Tag = Not isZoneChIn ' Loudness
            .Cells(COLS.EQ).Tag = Not isZoneChIn ' Eq

            ' Estilos de fila
            If disable Then
                ' A disabled row is read-only and grey as a whole, and the per-cell read-only and
                ' colour rules in the Else branch are skipped for it.
                .ReadOnly = True
                .DefaultCellStyle.ForeColor = Color.Gray
            Else

                ' Rows are reused across refreshes, so a row disabled by an earlier call must be
                ' made editable again here.
                If .ReadOnly Then .ReadOnly = False

                ' This colour is provisional; the status colouring further down assigns the row
                ' colour again.
                If extOff Then
                    .DefaultCellStyle.ForeColor = Color.Gray
                Else
                    .DefaultCellStyle.ForeColor = Color.Black
                End If

                ' Estilos de celda
                If gainZone = String.Empty Then
                    dgvRow.Cells(COLS.GAIN_ZONE).ReadOnly = True
                End If
                ' VA gain is editable only when the row uses it, the list is VA or ChIn, and
                ' configuration mode is on. Example: in a ChIn config list a row with useGainVA
                ' True gets an editable cell, and the same row with useGainVA False gets a
                ' read-only one.
                .Cells(COLS.GAIN_VA).ReadOnly = Not (useGainVA And (_isVa Or _isChIn) And _isConfig)
                ' On output channels an extOff row locks supervision, the spare flag and the spare
                ' choice, and a spare channel also locks its own spare choice.
                If _isChOut Then
                    .Cells(COLS.ENABLE_AMP_CH_SUP).Style.ForeColor = If(extOff, Color.Gray, Color.Black)
                    .Cells(COLS.ENABLE_AMP_CH_SUP).ReadOnly = extOff
                    .Cells(COLS.IS_SPARE_CH).ReadOnly = extOff
                    .Cells(COLS.SPARE_CH).ReadOnly = extOff Or isSpareCh
                End If

                ' Remota rows lock EQ, LOUD and LSE. Other rows unlock them again, because rows
                ' are reused across calls.
                If isZoneChIn Then
                    ' Supervision de salidas RW de VRoute
                    .Cells(COLS.EQ).ReadOnly = True
                    .Cells(COLS.LOUD).ReadOnly = True
                    .Cells(COLS.LSE).ReadOnly = True
                Else
                    .Cells(COLS.EQ).ReadOnly = False
                    .Cells(COLS.LOUD).ReadOnly = False
                    .Cells(COLS.LSE).ReadOnly = False
                End If

                ' Rows flagged isZALROVIO lock gain, VA use, VA gain and mute.
                If isZALROVIO Then
                    .Cells(COLS.GAIN).ReadOnly = True
                    .Cells(COLS.USE_GAIN_VA).ReadOnly = True
                    .Cells(COLS.GAIN_VA).ReadOnly = True
                    .Cells(COLS.MUTE).ReadOnly = True
                Else
                    .Cells(COLS.GAIN).ReadOnly = False
                    .Cells(COLS.MUTE).ReadOnly = False
                End If

                ' Color de la fila según el estado
                If status = My.Resources.StringResources.Emergencia Then
                    ' Status colouring: Emergencia shows red, and Fallo or Desarmada orange.
                    ' Otherwise an extOff row is black with only its DEVICE cell red, and any
                    ' other row is black with a black DEVICE cell. pUpdateZonesStatus applies the
                    ' same rule for these statuses.
                    dgvRow.DefaultCellStyle.ForeColor = Color.Red
                ElseIf status = My.Resources.StringResources.Fallo Or status = My.Resources.StringResources.Desarmada Then
                    dgvRow.DefaultCellStyle.ForeColor = Color.Orange
                ElseIf extOff Then
                    dgvRow.DefaultCellStyle.ForeColor = Color.Black
                    dgvRow.Cells(COLS.DEVICE).Style.ForeColor = Color.Red
                Else
                    dgvRow.DefaultCellStyle.ForeColor = Color.Black
                    dgvRow.Cells(COLS.DEVICE).Style.ForeColor = Color.Black
                End If

                ' Repeats the extOff locks outside the ChOut test, so these three cells are locked
                ' for any extOff row that is not disabled.
                If extOff Then
                    .Cells(COLS.ENABLE_AMP_CH_SUP).ReadOnly = True
                    .Cells(COLS.IS_SPARE_CH).ReadOnly = True
                    .Cells(COLS.SPARE_CH).ReadOnly = True
                End If

            End If

        End With

        ' Message lists colour rows by their EVAC or ALERT flag. This also runs after the disable
        ' branch, so for messages it replaces the grey of a disabled row.
        If _isMessage Then
            If isEM Then
                dgvRow.DefaultCellStyle.ForeColor = Color.OrangeRed
            ElseIf isAL Then
                dgvRow.DefaultCellStyle.ForeColor = Color.Orange
            Else
                dgvRow.DefaultCellStyle.ForeColor = Color.Black
            End If
        End If

        If addNewRow Then
            ' Only new rows are appended; reused rows were already changed in place.
            frmZoneListDatagrid.dgvShowInfoRowsAdd(dgvRow)
        End If

        frmZoneListDatagrid.dgvShowInfo.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Adds or updates one row of the backup message grid. It uses the same ID normalisation and
    ''' reuse-by-ID as pAddZoneListEntry, so "3" becomes "0003", but it has no gain cells and no
    ''' status colouring.
    ''' </summary>
    Public Sub pAddMsgBackupListEntry(ByVal id As String, Optional ByVal [name] As String = "",
                                      Optional ByVal description As String = "", Optional ByVal size As String = "",
                                      Optional ByVal duration As String = "", Optional ByVal sRate As String = "",
                                      Optional ByVal isEM As Boolean = False, Optional ByVal isAL As Boolean = False)

        ' Flags
        Dim dgvRow As DataGridViewRow = Nothing
        Dim addNewRow As Boolean = True
        Dim strID As String = String.Empty
        Dim isCellEditing As Boolean = frmAudioMsgBackup.dgvShowInfo.IsCurrentCellInEditMode
        Dim editingColumn As Integer

        frmAudioMsgBackup.dgvShowInfo.SuspendLayout()

        If [name] Is Nothing Then [name] = String.Empty
        If description Is Nothing Then description = String.Empty

        If isCellEditing And frmAudioMsgBackup.dgvShowInfo.CurrentCell IsNot Nothing Then
            editingColumn = frmAudioMsgBackup.dgvShowInfo.CurrentCell.ColumnIndex
        End If

        ' Convertir el identificador en una cadena de dos (o más) dígitos
        If (id.GetType IsNot GetType(String)) Then
            strID = String.Format("{0:00}", id)
        Else
            If IsNumeric(id) Then
                strID = String.Format("{0:0000}", CInt(id))
            Else
                strID = id
            End If
        End If

        For Each r As DataGridViewRow In frmAudioMsgBackup.dgvShowInfo.Rows

            If r.Cells(COLS_MSGS.ID).Value = strID Then
                dgvRow = r
                addNewRow = False
                If isCellEditing And frmAudioMsgBackup.dgvShowInfo.CurrentCell IsNot Nothing Then
                    If dgvRow.Index = frmAudioMsgBackup.dgvShowInfo.CurrentCell.RowIndex Then
                        Exit For
                    End If
                End If
                Exit For
            End If
        Next

        ' Crear la fila
        If addNewRow Then
            dgvRow = New DataGridViewRow
            dgvRow.CreateCells(frmAudioMsgBackup.dgvShowInfo)
        End If

        With dgvRow

            ' The padded ID is written back, so pDataRefreshed later strips the padding again when
            ' it looks the row up in idCol.
            .Cells(COLS_MSGS.ID).Value = strID
            If isEM Then
                .Cells(COLS_MSGS.VA).Value = "EVAC"
            ElseIf isAL Then
                .Cells(COLS_MSGS.VA).Value = "ALERT"
            Else
                .Cells(COLS_MSGS.VA).Value = String.Empty
            End If
            .Cells(COLS_MSGS.NAME).Value = [name] ' Nombre
            .Cells(COLS_MSGS.DESC).Value = description ' Descripcion
            ' Same KB normalisation as in the main grid, so pSortCompareMsgBkp can strip the
            ' suffix again and compare numbers.
            .Cells(COLS_MSGS.SIZE).Value = size.Replace(My.Resources.StringResources.KB, String.Empty).Trim & " " &
                                   My.Resources.StringResources.KB ' Tamaño
            .Cells(COLS_MSGS.DURATION).Value = duration ' Duracion
            .Cells(COLS_MSGS.SRATE).Value = sRate ' Frecuencia de muestreo

            ' Clears any read-only state the reused row may carry; the column read-only rules from
            ' pShowList still apply.
            If .ReadOnly Then .ReadOnly = False

        End With

        ' The colours depend on the main list kind, so they are applied only while a Message list
        ' is shown.
        If _isMessage Then
            If isEM Then
                dgvRow.DefaultCellStyle.ForeColor = Color.OrangeRed
            ElseIf isAL Then
                dgvRow.DefaultCellStyle.ForeColor = Color.Orange
            Else
                dgvRow.DefaultCellStyle.ForeColor = Color.Black
            End If
        End If

        If addNewRow Then
            ' New rows go through the template's add method, the same path as in the main grid.
            frmAudioMsgBackup.dgvShowInfoRowsAdd(dgvRow)
        End If

        frmAudioMsgBackup.dgvShowInfo.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Writes the live level of one row, matched by exact ID text such as "0007" as stored by
    ''' pAddZoneListEntry. A non-empty level gets the DecibeliosAbr suffix after a space, so "-12"
    ''' is shown with that suffix; an empty level clears the cell. The search stops at the first
    ''' match.
    ''' </summary>
    Public Sub pUpdateItemLevel(ByVal id As String, ByVal level As String)
        For Each r As DataGridViewRow In frmZoneListDatagrid.dgvShowInfo.Rows
            If r.Cells(COLS.ID).Value = id Then

                If Not level = String.Empty Then level = level & " " & My.Resources.StringResources.DecibeliosAbr

                ' The cell is assigned only when its text differs, so a repeated level does not
                ' rewrite it.
                If r.Cells(COLS.LEVEL).Value <> level Then
                    r.Cells(COLS.LEVEL).Value = level
                End If

                Exit Sub

            End If
        Next
    End Sub

    Public Sub pUpdateZonesStatus(ByVal id As String, ByVal status As String)
        For Each r As DataGridViewRow In frmZoneListDatagrid.dgvShowInfo.Rows
            ' Updates the status only while a zone config list is shown; otherwise the loop passes
            ' every row and changes nothing.
            If _isZoneConfig AndAlso r.Cells(COLS.ID).Value = id Then
                r.Cells(COLS.STATUS).Value = status

                ' Same colour rule as pAddZoneListEntry for these statuses, without its extOff
                ' case.
                If status = My.Resources.StringResources.Emergencia Then
                    r.DefaultCellStyle.ForeColor = Color.Red
                ElseIf status = My.Resources.StringResources.Fallo Or status = My.Resources.StringResources.Desarmada Then
                    r.DefaultCellStyle.ForeColor = Color.Orange
                Else
                    r.DefaultCellStyle.ForeColor = Color.Black
                End If
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Switches the main grid, and for Message lists the backup grid, to the given list kind. It
    ''' sets flags, headers, input limits, titles, toolbar visibility and the read-only state and
    ''' visibility of each column, requests the gain range, shows the forms and starts a reload.
    ''' pAddZoneListEntry depends on the flags and gain range set here, so this must run before rows
    ''' are sent.
    ''' </summary>
    Public Sub pShowList(ByVal itemKey As String, ByVal isVA As Boolean, ByVal isConfig As Boolean,
                         ByVal itemType As ItemTypeToShow)

        With frmZoneListDatagrid.dgvShowInfo

            _showItemKey = itemKey
            ' Read once per call; the result feeds the main grid's read-only rule and its
            ' toolbar's enabled state further down.
            _isNeoBackup = appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

            ' Switching to a different kind empties both grids so rows of the old kind do not
            ' linger. Showing the same kind again keeps the rows, and pDataRefreshed later removes
            ' those that are not reported.
            If _itemType <> itemType Then
                pClearList(Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
                pClearList(Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)
            End If

            _itemType = itemType

            ' All kind flags are cleared first, so only the one set in the Select Case below is
            ' True afterwards.
            _isRouting = False
            _isZone = False
            _isAudioSource = False
            _isMessage = False
            _isChIn = False
            _isChOut = False
            ' Storage values and the special-parameters panel are hidden on every switch; the
            ' Message case shows the bottom bars again.
            clsNEOcGUI.frmMain.pHideMessageStorageValues()
            frmZoneListDatagrid.pnlSpecialParameters.Hide()

            ' Message names and descriptions are limited to 31 characters; every other kind gets
            ' 32 and 64 back.
            If _itemType = ItemTypeToShow.Message Then
                CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
                CType(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 31
            Else
                CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 32
                CType(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64
            End If

            ' The bottom bar is hidden by default and shown again only for Message lists.
            frmZoneListDatagrid.pnlBottomBarMain.Hide()

            ' Ocultar valores del almacenamiento de mensajes por defecto
            pHideMessageStorageValues(Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
            ' Both storage slots are emptied, so storage figures reappear only when
            ' pShowMessageStorageValues is called again for the new list.
            pHideMessageStorageValues(Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER)


            Select Case _itemType
                Case ItemTypeToShow.Matrix
                    _isRouting = True
                    frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Rutado
                    ' Whatever branch runs here, the assignment after the If leaves MultiSelect
                    ' True for Matrix lists.
                    If isConfig Then
                        If _isZone Then
                            frmZoneListDatagrid.dgvShowInfo.MultiSelect = False
                        Else
                            frmZoneListDatagrid.dgvShowInfo.MultiSelect = False
                        End If
                    Else
                        frmZoneListDatagrid.dgvShowInfo.MultiSelect = True
                    End If
                    frmZoneListDatagrid.dgvShowInfo.MultiSelect = True
                Case ItemTypeToShow.Zone
                    _isZone = True
                    frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Zonas
                    frmZoneListDatagrid.dgvShowInfo.MultiSelect = True
                Case ItemTypeToShow.AudioSource
                    _isAudioSource = True
                    frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.FuentesAudio
                    frmZoneListDatagrid.dgvShowInfo.MultiSelect = False
                ' Message lists are the only kind that also sets up the backup grid's title,
                ' selection and bottom bar.
                Case ItemTypeToShow.Message
                    _isMessage = True

                    ' Controlador maestro
                    frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Mensajes
                    frmZoneListDatagrid.dgvShowInfo.MultiSelect = True
                    frmZoneListDatagrid.pnlBottomBarMain.Show()

                    ' Controlador backup
                    frmAudioMsgBackup.lblTopBarTitle.Text = My.Resources.StringResources.Mensajes
                    frmAudioMsgBackup.dgvShowInfo.MultiSelect = True
                    frmAudioMsgBackup.pnlBottomBarMain.Show()
                Case ItemTypeToShow.ChIn
                    _isChIn = True
                    frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.EntradasDeAudio
                    frmZoneListDatagrid.dgvShowInfo.MultiSelect = True
                Case ItemTypeToShow.ChOut
                    _isChOut = True
                    frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.SalidasDeAmplificacion
                    frmZoneListDatagrid.dgvShowInfo.MultiSelect = True
            End Select

            ' Cambiar un par de cabeceras
            If _itemType = ItemTypeToShow.ChOut Then
                ' Output-channel lists relabel the GAIN and MUTE columns; every other kind gets
                ' the plain Volumen and Mute headers back.
                frmZoneListDatagrid.dgvShowInfo.Columns(COLS.GAIN).HeaderText =
                 My.Resources.StringResources.VolumenTotal
                frmZoneListDatagrid.dgvShowInfo.Columns(COLS.MUTE).HeaderText =
                 My.Resources.StringResources.MuteDeSalida
            Else
                frmZoneListDatagrid.dgvShowInfo.Columns(COLS.GAIN).HeaderText =
                My.Resources.StringResources.Volumen
                frmZoneListDatagrid.dgvShowInfo.Columns(COLS.MUTE).HeaderText = My.Resources.StringResources.Mute
            End If

            ' The VA and config arguments are stored only after the kind flags, because the
            ' derived flags below combine both.
            _isVa = isVA
            _isConfig = isConfig
            ' Derived flags. Example: a Zone list with isConfig True gives _isZoneConfig True and
            ' also _isRoutingConfig True, which is why zone config lists get an editable SOURCE
            ' column and the routing drop-down.
            _isZoneStatus = _isZone And Not isConfig
            _isZoneConfig = _isZone And isConfig
            _isRoutingStatus = _isRouting And Not isConfig
            _isRoutingConfig = (_isZone Or _isRouting) And isConfig
            _isAudioSourceStatus = _isAudioSource And Not isConfig
            _isAudioSourceConfig = _isAudioSource And isConfig
            _isMessageStatus = _isMessage And Not _isConfig
            _isMessageConfig = _isMessage And _isConfig

            ' The zone editing buttons need both a zone config list and the DEV_Conf permission;
            ' the separator follows only the list kind.
            btnZonesAddZones.Visible = (_isZoneConfig) _
                                       AndAlso clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
            btnZonesDeleteSelectedZones.Visible = (_isZoneConfig) _
                                                  AndAlso clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
            btnZonesEditChannels.Visible = (_isZoneConfig) _
                                           AndAlso clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
            btnZonesEditOverride.Visible = (_isZoneConfig) _
                                           AndAlso clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
            tssZones1.Visible = (_isZoneConfig)

            ' And binds tighter than Or, so this reads ((zone config And VA) Or ChIn) And
            ' VAS_Conf. Example: a non-VA ChIn list shows the VA volume menu when the profile has
            ' VAS_Conf.
            Dim visible As Boolean = (_isZoneConfig And _isVa Or _isChIn) _
                                     And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
            tssZones3.Visible = visible
            ddbVAvols.Visible = visible

            ' The message buttons follow _isMessageConfig; the EVAC and ALERT buttons also need a
            ' VA system.
            btnAddMessages.Visible = _isMessageConfig
            btnDeleteSelectedMessage.Visible = _isMessageConfig
            btnBackupSelectedMessage.Visible = _isMessageConfig

            btnSetAsEVAC.Visible = _isMessageConfig And _isVa
            btnSetAsALERT.Visible = _isMessageConfig And _isVa

            btnEditChEQ.Visible = _isChIn Or _isChOut

            ' The routing drop-down follows _isRoutingConfig, so it appears on Matrix and Zone
            ' config lists.
            ddbSources.Visible = _isRoutingConfig
            ' The mute drop-down is offered on zone config lists and on input and output channel
            ' lists; hDdbMuteClick dispatches by _itemType.
            ddbMute.Visible = _isZoneConfig Or _isChIn Or _isChOut

            ' Mostrar barras de herramientas
            frmZoneListDatagrid.tsToolBar.Visible = _isConfig
            ' Toolbars appear only in configuration mode, so the Visible settings above take
            ' effect only then.
            frmAudioMsgBackup.tsToolBar.Visible = _isConfig

            ' Cambiar el título del datagrid
            If _isConfig Then
                ' Titles are built by appending to the base title set in the Select Case, e.g. the
                ' Zonas text followed by " - " and the Configuracion text.
                frmZoneListDatagrid.lblTopBarTitle.Text += " - " & My.Resources.StringResources.Configuracion
                frmAudioMsgBackup.lblTopBarTitle.Text += " - " & My.Resources.StringResources.Configuracion
            Else
                frmZoneListDatagrid.lblTopBarTitle.Text += " - " & My.Resources.StringResources.Estado
                frmAudioMsgBackup.lblTopBarTitle.Text += " - " & My.Resources.StringResources.Estado
            End If

            ' Especificar la cabecera de la lista de mensajes si el sistema dispone de backup
            If _isMessage AndAlso Sistema.MasterBackupEnabled Then

                ' On a master-backup system the two message grids are told apart by a controller
                ' suffix on each title.
                frmZoneListDatagrid.lblTopBarTitle.Text += " - " & My.Resources.StringResources.ControladorPrincipal
                frmAudioMsgBackup.lblTopBarTitle.Text += " - " & My.Resources.StringResources.ControladorBackup

            End If

            ' No es posible editar nada a menos que estemos en modo configuración
            .ReadOnly = Not isConfig Or
                        (Not Sistema.SysStatus.SysCtrlActive And Sistema.WorkMode = Sys.WorkingMode.Online) _
                        Or _isNeoBackup
            ' Just above, the main grid is made read-only outside config mode, when online with
            ' the system controller inactive, or on a backup node. The toolbar rule differs:
            ' Message lists keep it enabled in every case, while other kinds need an active
            ' controller on a non-backup node.
            frmZoneListDatagrid.tsToolBar.Enabled = (Sistema.SysStatus.SysCtrlActive And Not _isNeoBackup) Or _isMessage

            ' Configuración del datagrid de backup de mensajes
            frmAudioMsgBackup.dgvShowInfo.ReadOnly = Not isConfig
            ' The backup grid's toolbar is always enabled. Its only editable columns are NAME and
            ' DESC, and only in message config mode.
            frmAudioMsgBackup.tsToolBar.Enabled = True
            frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.ID).ReadOnly = True
            frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.VA).ReadOnly = True
            frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.NAME).ReadOnly = Not _isMessageConfig
            frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.DESC).ReadOnly = Not _isMessageConfig
            frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.SIZE).ReadOnly = True
            frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.SRATE).ReadOnly = True
            frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.DURATION).ReadOnly = True
            ' The description stays hidden in the backup grid, so only NAME edits reach
            ' pCellEndEditMsgBkp in practice.
            frmAudioMsgBackup.dgvShowInfo.Columns(COLS_MSGS.DESC).Visible = False ' El campo de descripcion se oculta


            ' Columnas de solo lectura
            .Columns(COLS.ID).ReadOnly = True
            ' ID, VA, DEVICE and TYPE are never editable; they are written only by
            ' pAddZoneListEntry.
            .Columns(COLS.VA).ReadOnly = True
            .Columns(COLS.DEVICE).ReadOnly = True
            .Columns(COLS.TYPE).ReadOnly = True

            ' NAME and DESC are editable for message, zone and audio-source config lists and for
            ' any channel list; pCellEndEdit sends the change through the matching raise call.
            .Columns(COLS.NAME).ReadOnly = Not (_isMessageConfig _
                                           Or _isZoneConfig _
                                           Or _isAudioSourceConfig _
                                           Or _isChIn _
                                           Or _isChOut)

            .Columns(COLS.DESC).ReadOnly = Not (_isMessageConfig _
                                           Or _isZoneConfig _
                                           Or _isAudioSourceConfig _
                                           Or _isChIn _
                                           Or _isChOut)

            .Columns(COLS.ZONE).ReadOnly = True

            ' NUM_CHS and OVERRIDE are left editable only so pCellBeginEdit can catch the edit,
            ' open the matching zone editor and cancel it. They need zone config and DEV_Conf.
            .Columns(COLS.NUM_CHS).ReadOnly = (Not _isZoneConfig OrElse
                                               Not clsNEOcGUI.currentProfile.fbGetPermission(
                                               clsUserProfile.appPermissions.DEV_Conf))

            .Columns(COLS.DIS).ReadOnly = Not _isZoneConfig

            .Columns(COLS.STATUS).ReadOnly = True

            .Columns(COLS.GAIN_ZONE).ReadOnly = True

            .Columns(COLS.MUTE_ZONE).ReadOnly = True

            .Columns(COLS.GAIN_OUTPUT).ReadOnly = False

            ' GAIN is editable for zone config lists and for any channel list.
            .Columns(COLS.GAIN).ReadOnly = Not (_isZoneConfig _
                                                Or _isChIn _
                                                Or _isChOut)

            ' The parentheses differ from the ddbVAvols rule: And binds first, giving (zone config
            ' And VA) Or (ChIn And VAS_Conf), so the permission gates only the ChIn case.
            ' Cell-level locks from pAddZoneListEntry still apply to each row.
            .Columns(COLS.USE_GAIN_VA).ReadOnly = Not (_isZoneConfig And _isVa Or _isChIn _
                                                       And clsNEOcGUI.currentProfile.fbGetPermission(
                                                       clsUserProfile.appPermissions.VAS_Conf))

            .Columns(COLS.GAIN_VA).ReadOnly = Not (_isZoneConfig And _isVa Or _isChIn _
                                                   And clsNEOcGUI.currentProfile.fbGetPermission(
                                                   clsUserProfile.appPermissions.VAS_Conf))

            .Columns(COLS.MUTE).ReadOnly = Not (_isZoneConfig Or
                                                _isChIn Or _isChOut)

            .Columns(COLS.LEVEL).ReadOnly = True

            ' LSE, LOUD, EQ and supervision are editable at column level; pAddZoneListEntry locks
            ' single cells for Remota rows, flagged rows and extOff rows.
            .Columns(COLS.LSE).ReadOnly = False


            .Columns(COLS.LOUD).ReadOnly = False

            .Columns(COLS.EQ).ReadOnly = False

            .Columns(COLS.ENABLE_AMP_CH_SUP).ReadOnly = False

            .Columns(COLS.FLT_STATUS).ReadOnly = True

            ' The spare flag and the spare choice are editable only on output-channel lists;
            ' SPARE_ACTIVE only shows state.
            .Columns(COLS.IS_SPARE_CH).ReadOnly = Not _isChOut

            .Columns(COLS.SPARE_CH).ReadOnly = Not _isChOut

            .Columns(COLS.SPARE_ACTIVE).ReadOnly = True

            .Columns(COLS.OVERRIDE).ReadOnly = (Not _isZoneConfig OrElse
                                                Not clsNEOcGUI.currentProfile.fbGetPermission(
                                                clsUserProfile.appPermissions.DEV_Conf))

            ' SOURCE is editable on Matrix and Zone config lists, matching the routing drop-down.
            .Columns(COLS.SOURCE).ReadOnly = (Not _isRoutingConfig)

            .Columns(COLS.SIZE).ReadOnly = True

            .Columns(COLS.SRATE).ReadOnly = True

            .Columns(COLS.DURATION).ReadOnly = True

            ' COLS_MSGS.VA equals COLS.VA (1), so this sets the VA column of the main grid.
            .Columns(COLS_MSGS.VA).Visible = (_isMessage)

            ' Each column is shown only for the list kinds whose rows fill it.
            .Columns(COLS.DEVICE).Visible = (_isChOut)

            .Columns(COLS.DESC).Visible = (_isRouting Or _isZone)

            .Columns(COLS.ZONE).Visible = (_isChOut)

            .Columns(COLS.NUM_CHS).Visible = (_isZone)

            .Columns(COLS.TYPE).Visible = (_isChIn Or _isAudioSource)

            .Columns(COLS.GAIN_ZONE).Visible = (_isChOut)

            .Columns(COLS.MUTE_ZONE).Visible = (_isChOut)

            .Columns(COLS.GAIN_OUTPUT).Visible = (_isChOut)

            .Columns(COLS.GAIN).Visible = (_isZone Or _isChOut Or _isChIn)

            .Columns(COLS.USE_GAIN_VA).Visible = (_isZone Or _isChIn)

            .Columns(COLS.GAIN_VA).Visible = (_isZone Or _isChIn)

            .Columns(COLS.SOURCE).Visible = (_isRouting Or _isZone)

            .Columns(COLS.LEVEL).Visible = (_isChIn Or _isChOut)

            .Columns(COLS.MUTE).Visible = (_isZone Or _isChIn Or _isChOut)

            .Columns(COLS.STATUS).Visible = (_isZone Or _isRouting)

            .Columns(COLS.SIZE).Visible = (_isMessage)

            .Columns(COLS.DURATION).Visible = (_isMessage)

            .Columns(COLS.SRATE).Visible = (_isMessage)

            ' The disarm column appears only for VA systems in zone config lists.
            .Columns(COLS.DIS).Visible = (_isVa And _isZoneConfig)

            .Columns(COLS.LSE).Visible = (_isChIn)

            .Columns(COLS.LOUD).Visible = (_isChOut)

            .Columns(COLS.EQ).Visible = (_isChIn Or _isChOut)

            .Columns(COLS.ENABLE_AMP_CH_SUP).Visible = (_isChOut)

            .Columns(COLS.FLT_STATUS).Visible = (_isChOut)

            .Columns(COLS.IS_SPARE_CH).Visible = (_isChOut)

            .Columns(COLS.SPARE_CH).Visible = (_isChOut)

            .Columns(COLS.SPARE_ACTIVE).Visible = (_isChOut)

            .Columns(COLS.OVERRIDE).Visible = (_isZone)

        End With

        ' Actualizar los rangos de ganancia en función del valor negociado
        clsNEOcGUI.raiseRequestMinMaxGain(_itemType, _minGain, _maxGain)

        ' Mostrar
        frmZoneListDatagrid.Show()
        ' The gain range was requested just before for the new kind. The backup grid appears only
        ' for Message lists on a master-backup system and is hidden otherwise.
        If _isMessage AndAlso Sistema.MasterBackupEnabled Then frmAudioMsgBackup.Show() _
            Else frmAudioMsgBackup.Hide()

        ' pRequestItemList sets the pending flag again itself. The request goes out after all
        ' column and flag settings are in place, so rows that arrive afterwards use them.
        pNeedDataRefresh()
        pRequestItemList()

        ' Passing Nothing runs the selection handlers directly, so button states match the new
        ' kind even before any row arrives.
        pSelectionChanged(Nothing, Nothing)
        pSelectionChangedMsgbkp(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Hides both grids and the main form's storage values, then raises clsNEOcGUI's stop-refresh
    ''' event.
    ''' </summary>
    Public Sub pHideList()
        clsNEOcGUI.frmMain.pHideMessageStorageValues()
        frmZoneListDatagrid.Hide()
        frmAudioMsgBackup.Hide()
        pRaiseStopZoneRefresh()
    End Sub

    ''' <summary>
    ''' Empties one grid or both (BOTH by default) through the template's clear method, then records
    ''' the sort column and direction that the grid reports after clearing.
    ''' </summary>
    Public Sub pClearList(Optional ByVal target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.BOTH)

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER OrElse target = Sys.SYSCTRL_TARGET.BOTH Then
            frmZoneListDatagrid.dgvShowInfoRowsClear()
            _sortingColumn = frmZoneListDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = frmZoneListDatagrid.dgvShowInfo.SortOrder
        End If
        If target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER OrElse target = Sys.SYSCTRL_TARGET.BOTH Then
            frmAudioMsgBackup.dgvShowInfoRowsClear()
            _sortingColumnMsgBkp = frmAudioMsgBackup.dgvShowInfo.SortedColumn
            _sortDirectionMsgBkp = frmAudioMsgBackup.dgvShowInfo.SortOrder
        End If

    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmZoneListDatagrid.Visible
    End Function

    ''' <summary>
    ''' Creates a new zone editor for the given ID and editor type on every call; hEditZoneChannels
    ''' and hEditZoneOverride pass the Canales or Override resource as the type.
    ''' </summary>
    Public Sub pOpenZoneEditor(ByVal id As String, ByVal type As String)
        frmZoneEditor = New clsFormZoneEditor(id, type)
        frmZoneEditor.pShow()
    End Sub

    Public Sub pCloseZoneEditor()
        frmZoneEditor.pWindowClose()
    End Sub

    ''' <summary>
    ''' Creates a new EQ editor on each call, with the list kind telling input channels from output
    ''' channels.
    ''' </summary>
    Public Sub pOpenEqEditor(ByVal id As String, ByVal type As ItemTypeToShow)
        frmEqEditor = New clsFormEqEditor(id, type)
        frmEqEditor.pShow()
    End Sub

    Public Sub pCloseEqEditor()
        frmEqEditor.pWindowClose()
    End Sub

    ''' <summary>
    ''' Stores an object in the Tag of the first row's ID cell while the grid is editable; at least
    ''' one row must exist when this runs.
    ''' </summary>
    Public Sub pUpdateEditRowZone(ByVal zn As Object)
        With frmZoneListDatagrid.dgvShowInfo
            If Not .ReadOnly Then .Item(COLS.ID, 0).Tag = zn
        End With
    End Sub

    Public Function fbIsRouting() As Boolean
        Return _isRouting
    End Function

    Public Function fbIsVA() As Boolean
        Return _isVa
    End Function

    Public Function fsGetShowItemKey() As String
        Return _showItemKey
    End Function

    Public Function fbIsZoneList() As Boolean
        Return _isZone
    End Function

    Public Function fbIsAudioSourceList() As Boolean
        Return _isAudioSource
    End Function

    Public Function fbIsMessageList() As Boolean
        Return _isMessage
    End Function

    Public Function fbIsInputChannelsList() As Boolean
        Return _isChIn
    End Function

    Public Function fbIsOutputChannelsList() As Boolean
        Return _isChOut
    End Function

    ''' <summary>
    ''' Toggles only the routing drop-down.
    ''' </summary>
    Private Sub pShowRoutingConfigButtons(ByVal show As Boolean)
        ddbSources.Visible = show
    End Sub

    ''' <summary>
    ''' Shows or hides the zone config buttons. The VA volume menu and its separator also need a VA
    ''' system and the VAS_Conf permission.
    ''' </summary>
    Private Sub pShowZoneConfigButtons(ByVal show As Boolean)
        btnZonesAddZones.Visible = show
        btnZonesDeleteSelectedZones.Visible = show
        btnZonesEditChannels.Visible = show
        btnZonesEditOverride.Visible = show
        tssZones1.Visible = show
        tssZones3.Visible = show And _isVa And
                            clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
        ddbVAvols.Visible = show And _isVa And
                            clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
        ddbMute.Visible = show
    End Sub

    ''' <summary>
    ''' The EVAC and ALERT buttons are shown only when isVa is True.
    ''' </summary>
    Private Sub pShowMessageConfigButtons(ByVal show As Boolean, ByVal isVa As Boolean)
        btnAddMessages.Visible = show
        btnDeleteSelectedMessage.Visible = show
        btnSetAsALERT.Visible = show And isVa
        btnSetAsEVAC.Visible = show And isVa
        btnBackupSelectedMessage.Visible = show

        btnSetAsALERT.Visible = show And isVa
        btnSetAsEVAC.Visible = show And isVa
    End Sub

    ''' <summary>
    ''' The VA volume menu is toggled as well, but only for input-channel lists with the VAS_Conf
    ''' permission; otherwise it keeps its current visibility.
    ''' </summary>
    Private Sub pShowIOChanneltButtons(ByVal show As Boolean)
        btnEditChEQ.Visible = show
        ddbMute.Visible = show
        ' Mostrar también el botón de volumenes de VA si sólo señalizamos canales de entrada
        If _isChIn And
        clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
            tssZones3.Visible = show
            ddbVAvols.Visible = show
        End If

    End Sub

    ' Métodos de interfaz de usuario
    Private Sub pRaiseStartZonerefresh(ByVal waitTxt As String)
        _needDataRefresh = True
        clsNEOcGUI.raiseStartZoneRefresh(waitTxt)
    End Sub

    Private Sub pRaiseStopZoneRefresh()
        clsNEOcGUI.raiseStopZoneRefresh()
    End Sub

    ''' <summary>
    ''' Builds the source list for the routing combo cells and drop-down. The collection is read
    ''' right after the raise call, so that call is expected to supply one. ReDim to Count - 1 gives
    ''' an empty array for zero sources; three sources give indexes 0 to 2, in collection order.
    ''' </summary>
    Private Function fsGetSourcesArray() As String()

        Dim aryStr As String() = New String(-1) {}
        Dim sources As Collection = Nothing

        ' Crear la lista de fuentes disponibles
        clsNEOcGUI.raiseRequestAvailableAudioInputs(sources)
        ReDim aryStr(sources.Count - 1)
        Dim i As Integer = 0
        If sources.Count > 0 Then
            For Each src As String In sources
                aryStr(i) = src
                i = i + 1
            Next
        End If

        Return aryStr

    End Function

    ''' <summary>
    ''' Same pattern for spare channels: it asks for the choices available to channel ch under the
    ''' current _showItemKey.
    ''' </summary>
    Private Function fsGetSpareChannels(ByVal ch As String) As String()

        Dim aryStr As String() = New String(-1) {}
        Dim spareChs As Collection = Nothing

        ' Crear la lista de canales de reserva disponibles
        clsNEOcGUI.raiseRequestAvailableSpareChannels(ch, _showItemKey, spareChs)
        ReDim aryStr(spareChs.Count - 1)
        Dim i As Integer = 0
        If spareChs.Count > 0 Then
            For Each src As String In spareChs
                aryStr(i) = src
                i = i + 1
            Next
        End If

        Return aryStr

    End Function

    ''' <summary>
    ''' Detecta el comienzo de la modificación de datos en el datagrid 
    ''' y realiza las comprobaciones necesarias para validar 
    ''' la operación antes de que ocurra 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmZoneListDatagrid.evDgvShowInfoCellClick
        ' Checkbox cells enter edit mode on a single click, so toggling them passes through
        ' CellBeginEdit and CellEndEdit and is sent like any other edit. Rows without an ID, and
        ' clicks while a reload is pending, are ignored.
        With frmZoneListDatagrid.dgvShowInfo.Rows(e.RowIndex)
            If .Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) _
               AndAlso Not .Cells(COLS.ID).Value Is Nothing AndAlso Not _needDataRefresh Then

                frmZoneListDatagrid.dgvShowInfo.BeginEdit(False)

            End If
        End With
    End Sub

    ''' <summary>
    ''' Determina si o no se puede editar la columna clickada.
    ''' Pone en modo edición el datagrid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pEditCell(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        ' Header clicks (row -1) and checkbox cells are excluded, the latter being handled on
        ' single click. BeginEdit(True) selects the whole cell content when the editor opens.
        If e.RowIndex <> -1 AndAlso frmZoneListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).GetType _
            IsNot GetType(DataGridViewCheckBoxCell) AndAlso Not _needDataRefresh Then

            frmZoneListDatagrid.dgvShowInfo.BeginEdit(True)

        End If

    End Sub

    ''' <summary>
    ''' Determina si o no se puede editar la columna clickada.
    ''' Pone en modo edición el datagrid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pEditCellMsgBkp(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        ' Backup-grid twin of pEditCell; it also uses the shared pending flag, so both grids lock
        ' during any reload.
        If e.RowIndex <> -1 AndAlso frmAudioMsgBackup.dgvShowInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).GetType _
            IsNot GetType(DataGridViewCheckBoxCell) AndAlso Not _needDataRefresh Then

            frmAudioMsgBackup.dgvShowInfo.BeginEdit(True)

        End If

    End Sub

    ''' <summary>
    ''' Runs before the editor opens. Combo cells get a fresh item list, NUM_CHS and OVERRIDE hand
    ''' over to the zone editor and cancel the inline edit, and in every case the current value is
    ''' saved for pCellEndEdit.
    ''' </summary>
    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)

        If _isRoutingConfig And e.ColumnIndex = COLS.SOURCE Then

            CType(frmZoneListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex),
                  clsCustomComboBoxDGVCell).Items =
        fsGetSourcesArray
        ElseIf _isChOut And e.ColumnIndex = COLS.SPARE_CH Then

            ' Spare choices are requested for this row's ID each time, so the list can differ from
            ' row to row.
            CType(frmZoneListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex),
                  clsCustomComboBoxDGVCell).Items =
                fsGetSpareChannels(frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex).Value)

        ElseIf _isZoneConfig And e.ColumnIndex = COLS.NUM_CHS Then

            ' PerformClick runs hEditZoneChannels, which opens the editor only when exactly one
            ' row is selected; cancelling keeps the cell text unchanged.
            btnZonesEditChannels.PerformClick()
            e.Cancel = True

        ElseIf _isZoneConfig And e.ColumnIndex = COLS.OVERRIDE Then

            ' Same hand-over for OVERRIDE through hEditZoneOverride.
            btnZonesEditOverride.PerformClick()
            e.Cancel = True

        End If

        ' Saved on every path, including the cancelled ones.
        _oldCellVal = frmZoneListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value

    End Sub

    ''' <summary>
    ''' Only the old value is needed for the backup grid, because its only editable cells hold text.
    ''' </summary>
    Private Sub pCellBeginEditMsgBkp(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        _oldCellValMsgBkp = frmAudioMsgBackup.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Sends one edited cell to clsNEOcGUI when its value changed. The ElseIf chain is checked in
    ''' order and the first match wins, so the branch depends on both the list flags and the column.
    ''' For example, an edit of GAIN on a ChIn list skips the zone and audio-source branches and
    ''' reaches raiseChEditVolume.
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        Dim dgvRow As DataGridViewRow = frmZoneListDatagrid.dgvShowInfo.Rows(e.RowIndex)

        Dim currentCellVal As Object = dgvRow.Cells(e.ColumnIndex).Value

        ' Late-bound comparison of the saved and new values; leaving a cell unchanged sends
        ' nothing.
        If _oldCellVal <> currentCellVal Then

            If _isRoutingConfig And e.ColumnIndex = COLS.SOURCE Then

                ' A combo that ends with no choice is rolled back to the previous source instead
                ' of being sent.
                If currentCellVal IsNot Nothing Then
                    clsNEOcGUI.raiseZoneEditRouting(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.SOURCE).Value)
                Else
                    dgvRow.Cells(e.ColumnIndex).Value = _oldCellVal
                End If

            ElseIf (_isZoneConfig Or _isChIn Or _isChOut) And (e.ColumnIndex = COLS.NAME Or
                                                e.ColumnIndex = COLS.DESC) Then

                ' Zones and channels use different raise calls; the channel call also carries
                ' _itemType so ChIn and ChOut are told apart.
                Select Case _itemType

                    Case ItemTypeToShow.Zone
                        clsNEOcGUI.raiseZoneEditNameDesc(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.NAME).Value,
                                                         dgvRow.Cells(COLS.DESC).Value)
                    Case ItemTypeToShow.ChIn, ItemTypeToShow.ChOut
                        clsNEOcGUI.raiseChEditNameDesc(dgvRow.Cells(COLS.ID).Value, _itemType,
                                                       dgvRow.Cells(COLS.NAME).Value, dgvRow.Cells(COLS.DESC).Value)
                End Select

            ElseIf _isZoneConfig And e.ColumnIndex = COLS.GAIN Then

                clsNEOcGUI.raiseZoneEditVolume(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.GAIN).Value)

            ElseIf _isZoneConfig And e.ColumnIndex = COLS.GAIN_VA Then

                ' The USE_GAIN_VA state goes with the VA gain, so the receiver gets both values
                ' together.
                clsNEOcGUI.raiseZoneEditVolumeVA(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.USE_GAIN_VA).Value,
                                                 dgvRow.Cells(COLS.GAIN_VA).Value)

            ElseIf _isZoneConfig And e.ColumnIndex = COLS.DIS Then

                clsNEOcGUI.raiseZoneEditDisarm(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.DIS).Value)

            ElseIf _isZoneConfig And e.ColumnIndex = COLS.MUTE Then

                clsNEOcGUI.raiseZoneEditMute(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.MUTE).Value)

            ElseIf _isAudioSource And (e.ColumnIndex = COLS.NAME Or
                                       e.ColumnIndex = COLS.DESC) Then

                clsNEOcGUI.raiseAudioSourceEditNameDesc(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.NAME).Value,
                                                        dgvRow.Cells(COLS.DESC).Value)

            ElseIf _isAudioSource And e.ColumnIndex = COLS.GAIN Then

                clsNEOcGUI.raiseAudioSourceEditVolume(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.GAIN).Value)

            ElseIf _isAudioSource And e.ColumnIndex = COLS.MUTE Then

                clsNEOcGUI.raiseAudioSourceEditMute(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.MUTE).Value)


            ElseIf (_isChIn Or _isChOut) And e.ColumnIndex = COLS.GAIN Then

                ' Channel gain edits share one call for both directions, told apart by _itemType.
                clsNEOcGUI.raiseChEditVolume(dgvRow.Cells(COLS.ID).Value, _itemType, dgvRow.Cells(COLS.GAIN).Value)


            ElseIf _isChOut And e.ColumnIndex = COLS.GAIN_OUTPUT Then

                clsNEOcGUI.raiseChEditOutputVolume(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.GAIN_OUTPUT).Value)

            ElseIf _isChIn And e.ColumnIndex = COLS.GAIN_VA Then

                clsNEOcGUI.raiseChEditVolumeVA(dgvRow.Cells(COLS.ID).Value, _itemType, dgvRow.Cells(COLS.USE_GAIN_VA).Value,
                                               dgvRow.Cells(COLS.GAIN_VA).Value)

            ElseIf (_isChIn Or _isChOut) And e.ColumnIndex = COLS.MUTE Then

                clsNEOcGUI.raiseChEditMute(dgvRow.Cells(COLS.ID).Value, _itemType, dgvRow.Cells(COLS.MUTE).Value)

            ElseIf _isChIn And e.ColumnIndex = COLS.LSE Then

                clsNEOcGUI.raiseChInEditLSE(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.LSE).Value)

            ElseIf _isChOut And e.ColumnIndex = COLS.LOUD Then

                clsNEOcGUI.raiseChOutEditLoudness(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.LOUD).Value)

            ElseIf (_isChIn Or _isChOut) And e.ColumnIndex = COLS.EQ Then

                clsNEOcGUI.raiseChEditEq(dgvRow.Cells(COLS.ID).Value, _itemType, dgvRow.Cells(COLS.EQ).Value)

            ElseIf _isChOut And e.ColumnIndex = COLS.SPARE_CH Then

                ' The item key goes with spare-channel changes, matching what fsGetSpareChannels
                ' sent when the choices were loaded.
                clsNEOcGUI.raiseChOutEditSpareChannel(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.SPARE_CH).Value,
                                                     _showItemKey)

            ElseIf _isChOut And e.ColumnIndex = COLS.IS_SPARE_CH Then

                ' Marking a channel as spare empties and locks its own spare choice before the
                ' change is sent; unmarking leaves that cell as it is until the next refresh
                ' rewrites it.
                If dgvRow.Cells(COLS.IS_SPARE_CH).Value Then
                    dgvRow.Cells(COLS.SPARE_CH).ReadOnly = True
                    dgvRow.Cells(COLS.SPARE_CH).Value = ""
                End If

                clsNEOcGUI.raiseChOutEditSetAsSpareChannel(dgvRow.Cells(COLS.ID).Value,
                                                           dgvRow.Cells(COLS.IS_SPARE_CH).Value, _showItemKey)
            ElseIf (_isMessage) And (e.ColumnIndex = COLS.NAME Or e.ColumnIndex = COLS.DESC) Then

                ' Message name and description edits in the main grid are sent with the
                ' MAIN_CONTROLLER target; the backup grid uses pCellEndEditMsgBkp.
                clsNEOcGUI.raiseAudioMsgSetInfo(Sys.SYSCTRL_TARGET.MAIN_CONTROLLER, dgvRow.Cells(COLS.ID).Value,
                                                dgvRow.Cells(COLS.NAME).Value, dgvRow.Cells(COLS.DESC).Value)

            ElseIf _isZoneConfig And e.ColumnIndex = COLS.USE_GAIN_VA Then

                ' Toggling USE_GAIN_VA sends the same call as a VA gain edit, with the current
                ' gain cell value.
                clsNEOcGUI.raiseZoneEditVolumeVA(dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.USE_GAIN_VA).Value,
                                                 dgvRow.Cells(COLS.GAIN_VA).Value)
            ElseIf _isChIn And e.ColumnIndex = COLS.USE_GAIN_VA Then

                clsNEOcGUI.raiseChEditVolumeVA(dgvRow.Cells(COLS.ID).Value, _itemType, dgvRow.Cells(COLS.USE_GAIN_VA).Value,
                                                 dgvRow.Cells(COLS.GAIN_VA).Value)
            ElseIf _isChOut And e.ColumnIndex = COLS.ENABLE_AMP_CH_SUP Then
                ' Supervision edits send the item key first, then the channel ID and the new
                ' checkbox value.
                clsNEOcGUI.raiseChOutEnableAmpChSup(_showItemKey, dgvRow.Cells(COLS.ID).Value, dgvRow.Cells(COLS.ENABLE_AMP_CH_SUP).Value)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Backup-grid end of edit: only NAME or DESC changes on Message lists are sent, with the
    ''' BACKUP_CONTROLLER target and the row's ID.
    ''' </summary>
    Private Sub pCellEndEditMsgBkp(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        Dim dgvRow As DataGridViewRow = frmAudioMsgBackup.dgvShowInfo.Rows(e.RowIndex)

        Dim currentCellVal As Object = dgvRow.Cells(e.ColumnIndex).Value

        ' Unchanged values are not sent, as in the main grid.
        If _oldCellValMsgBkp <> currentCellVal Then

            If (_isMessage) And (e.ColumnIndex = COLS_MSGS.NAME Or e.ColumnIndex = COLS_MSGS.DESC) Then

                'backup
                clsNEOcGUI.raiseAudioMsgSetInfo(Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER, dgvRow.Cells(COLS_MSGS.ID).Value,
                                                dgvRow.Cells(COLS_MSGS.NAME).Value, dgvRow.Cells(COLS_MSGS.DESC).Value)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Custom comparisons for the main grid's ID, SIZE and GAIN columns. Any other column returns
    ''' with Handled left False, so the grid's default comparison applies.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)

        ' Ordenar por ID si no hay problema
        If e.Column.Index = COLS.ID Then

            ' Two numeric IDs compare as integers, so padded text such as "0010" and "0009" orders
            ' 9 before 10.
            If IsNumeric(frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value) _
                And IsNumeric(frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value) Then

                Dim iVal1 As Integer
                Dim iVal2 As Integer

                iVal1 = CInt(frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value)
                iVal2 = CInt(frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value)

                If iVal1 > iVal2 Then
                    e.SortResult = 1
                ElseIf iVal2 > iVal1 Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If

                ' Stop the code from doing the rest of the handling, 
                ' because this code will finish the job.
                e.Handled = True
                Exit Sub

            ElseIf Not (IsNumeric(frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value)) _
                And Not (IsNumeric(frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value)) Then

                ' When neither ID is numeric, only the first row's ID is examined. Containing EVAC
                ' or EM puts it first and ALERT or AL last; the EMIC text, or the MSG text
                ' followed by 1, puts it first; MSG followed by 2 puts it last; anything else
                ' counts as equal. The EM test runs before AL, so an ID holding both substrings
                ' sorts first.
                If frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value.ToString.IndexOf("EVAC") >= 0 _
                Or frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value.ToString.IndexOf("EM") >= 0 Then
                    e.SortResult = -1
                ElseIf frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value.ToString.IndexOf("ALERT") >= 0 _
                    Or frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value.ToString.IndexOf("AL") >= 0 Then
                    e.SortResult = 1
                ElseIf frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value = My.Resources.StringResources.EMIC Then
                    e.SortResult = -1
                ElseIf frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value = My.Resources.StringResources.MSG & "1" Then
                    e.SortResult = -1
                ElseIf frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value = My.Resources.StringResources.MSG & "2" Then
                    e.SortResult = 1
                Else
                    e.SortResult = 0
                End If

                ' Stop the code from doing the rest of the handling, 
                ' because this code will finish the job.
                e.Handled = True
                Exit Sub

            ElseIf Not (IsNumeric(frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value)) Then
                ' A non-numeric ID sorts before a numeric one, whichever side it is on; an "EVAC"
                ' ID comes ahead of "0001" in ascending order.
                e.SortResult = -1
                ' Stop the code from doing the rest of the handling, 
                ' because this code will finish the job.
                e.Handled = True
                Exit Sub

            ElseIf Not (IsNumeric(frmZoneListDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value)) Then
                ' The mirror case: a numeric first row with a non-numeric second row returns 1.
                e.SortResult = 1
                ' Stop the code from doing the rest of the handling, 
                ' because this code will finish the job.
                e.Handled = True
                Exit Sub
            End If

        ElseIf e.Column.Index = COLS.SIZE Then

            ' Sizes are stored as text with a KB suffix; the suffix is stripped and the numbers
            ' compared. Example: "120 KB" against "45 KB" compares 120 with 45 and returns 1.
            Dim crStr1 = DirectCast(e.CellValue1, String)
            crStr1 = crStr1.Replace(My.Resources.StringResources.KB, String.Empty).Trim
            Dim crStr2 = DirectCast(e.CellValue2, String)
            crStr2 = crStr2.Replace(My.Resources.StringResources.KB, String.Empty).Trim

            Dim iVal1 As Integer
            Dim iVal2 As Integer

            ' An empty size counts as Integer.MaxValue, so it sorts after every real size in
            ' ascending order.
            If crStr1 = String.Empty Then iVal1 = Integer.MaxValue Else iVal1 = CInt(crStr1)
            If crStr2 = String.Empty Then iVal2 = Integer.MaxValue Else iVal2 = CInt(crStr2)

            If iVal1 > iVal2 Then
                e.SortResult = 1
            ElseIf iVal2 > iVal1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            ' Stop the code from doing the rest of the handling, 
            ' because this code will finish the job.
            e.Handled = True
            Exit Sub

        ElseIf e.Column.Index = COLS.GAIN Then

            ' GAIN cells are compared as integers, with an empty or missing value counted as
            ' Integer.MaxValue, so such rows come last in ascending order.
            Dim vuMeterVal1, vuMeterVal2 As Integer

            If e.CellValue1 = Nothing Or e.CellValue1.ToString = String.Empty _
            Then vuMeterVal1 = Integer.MaxValue Else vuMeterVal1 = CInt(e.CellValue1)
            If e.CellValue2 = Nothing Or e.CellValue2.ToString = String.Empty _
            Then vuMeterVal2 = Integer.MaxValue Else vuMeterVal2 = CInt(e.CellValue2)

            If vuMeterVal1 > vuMeterVal2 Then
                e.SortResult = 1
            ElseIf vuMeterVal1 < vuMeterVal2 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Backup-grid comparisons with the same ID and SIZE rules as pSortCompare. This grid has no
    ''' gain column, so every other column uses the default comparison.
    ''' </summary>
    Private Sub pSortCompareMsgBkp(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)

        ' Ordenar por ID si no hay problema
        If e.Column.Index = COLS_MSGS.ID Then

            If IsNumeric(frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value) _
                And IsNumeric(frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex2).Value) Then

                Dim iVal1 As Integer
                Dim iVal2 As Integer

                iVal1 = CInt(frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value)
                iVal2 = CInt(frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex2).Value)

                If iVal1 > iVal2 Then
                    e.SortResult = 1
                ElseIf iVal2 > iVal1 Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If

                ' Stop the code from doing the rest of the handling, 
                ' because this code will finish the job.
                e.Handled = True
                Exit Sub

            ElseIf Not (IsNumeric(frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value)) _
                And Not (IsNumeric(frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex2).Value)) Then

                ' As in the main grid, only the first row's ID decides the order when neither ID
                ' is numeric.
                If frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value.ToString.IndexOf("EVAC") >= 0 _
                Or frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value.ToString.IndexOf("EM") >= 0 Then
                    e.SortResult = -1
                ElseIf frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value.ToString.IndexOf("ALERT") >= 0 _
                    Or frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value.ToString.IndexOf("AL") >= 0 Then
                    e.SortResult = 1
                ElseIf frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value = My.Resources.StringResources.EMIC Then
                    e.SortResult = -1
                ElseIf frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value = My.Resources.StringResources.MSG & "1" Then
                    e.SortResult = -1
                ElseIf frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value = My.Resources.StringResources.MSG & "2" Then
                    e.SortResult = 1
                Else
                    e.SortResult = 0
                End If

                ' Stop the code from doing the rest of the handling, 
                ' because this code will finish the job.
                e.Handled = True
                Exit Sub

            ElseIf Not (IsNumeric(frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex1).Value)) Then
                e.SortResult = -1
                ' Stop the code from doing the rest of the handling, 
                ' because this code will finish the job.
                e.Handled = True
                Exit Sub

            ElseIf Not (IsNumeric(frmAudioMsgBackup.dgvShowInfo(COLS_MSGS.ID, e.RowIndex2).Value)) Then
                e.SortResult = 1
                ' Stop the code from doing the rest of the handling, 
                ' because this code will finish the job.
                e.Handled = True
                Exit Sub
            End If

        ElseIf e.Column.Index = COLS_MSGS.SIZE Then

            Dim crStr1 = DirectCast(e.CellValue1, String)
            crStr1 = crStr1.Replace(My.Resources.StringResources.KB, String.Empty).Trim
            Dim crStr2 = DirectCast(e.CellValue2, String)
            crStr2 = crStr2.Replace(My.Resources.StringResources.KB, String.Empty).Trim

            Dim iVal1 As Integer
            Dim iVal2 As Integer

            ' Empty sizes again count as Integer.MaxValue and sort last in ascending order.
            If crStr1 = String.Empty Then iVal1 = Integer.MaxValue Else iVal1 = CInt(crStr1)
            If crStr2 = String.Empty Then iVal2 = Integer.MaxValue Else iVal2 = CInt(crStr2)

            If iVal1 > iVal2 Then
                e.SortResult = 1
            ElseIf iVal2 > iVal1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            ' Stop the code from doing the rest of the handling, 
            ' because this code will finish the job.
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Enables toolbar buttons for the current kind from the number of selected rows.
    ''' </summary>
    Private Sub pSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' With On Error Resume Next, any failing statement is skipped and the next one runs, so
        ' one unreadable cell does not leave the remaining buttons unset.
        On Error Resume Next

        ' Routing needs at least one selected row; the drop-down then sends all of them.
        If _itemType = ItemTypeToShow.Matrix Then

            ' Rutado
            If frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count = 0 Then
                ddbSources.Enabled = False
            Else
                ddbSources.Enabled = True
            End If

        ElseIf _itemType = ItemTypeToShow.Zone Then

            ' Zonas
            If frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                ' Zones: one selected row enables everything; several rows disable the channel and
                ' override editors, which work on a single row; no selection leaves only the add
                ' button.
                btnZonesAddZones.Enabled = True
                btnZonesDeleteSelectedZones.Enabled = True
                btnZonesEditChannels.Enabled = True
                btnZonesEditOverride.Enabled = True
                ddbMute.Enabled = True
                ddbSources.Enabled = True
            ElseIf frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count > 1 Then
                btnZonesAddZones.Enabled = True
                btnZonesDeleteSelectedZones.Enabled = True
                btnZonesEditChannels.Enabled = False
                btnZonesEditOverride.Enabled = False
                ddbMute.Enabled = True
                ddbSources.Enabled = True
            Else
                btnZonesAddZones.Enabled = True
                btnZonesDeleteSelectedZones.Enabled = False
                btnZonesEditChannels.Enabled = False
                btnZonesEditOverride.Enabled = False
                ddbMute.Enabled = False
                ddbSources.Enabled = False
            End If

        ElseIf _itemType = ItemTypeToShow.Message Then

            ' Eliminar mensaje seleccionado
            Dim enableDeleteSelMsg As Boolean = True
            ' For messages, add is always enabled. With one row selected, a row that is EVAC or
            ' ALERT by ID or VA text cannot be set to the same role again or be deleted. Example:
            ' a row with VA "EVAC" disables set-as-EVAC and delete, but keeps set-as-ALERT and
            ' download enabled.
            btnAddMessages.Enabled = True
            If frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                btnDeleteSelectedMessage.Enabled = True
                If frmZoneListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value = "EVAC" _
                    Or frmZoneListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.VA).Value = "EVAC" Then
                    btnSetAsEVAC.Enabled = False
                    enableDeleteSelMsg = False
                Else
                    btnSetAsEVAC.Enabled = True
                End If
                If frmZoneListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value = "ALERT" _
                    Or frmZoneListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.VA).Value = "ALERT" Then
                    btnSetAsALERT.Enabled = False
                    enableDeleteSelMsg = False
                Else
                    btnSetAsALERT.Enabled = True
                End If
                btnBackupSelectedMessage.Enabled = True
                ' Delete ends up enabled only when neither the EVAC nor the ALERT test above
                ' matched.
                btnDeleteSelectedMessage.Enabled = enableDeleteSelMsg
            Else
                ' With no row selected delete is off, and with two or more it is on; set-as and
                ' download act on one row, so they are off.
                btnDeleteSelectedMessage.Enabled = (frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count > 1)
                btnSetAsEVAC.Enabled = False
                btnSetAsALERT.Enabled = False
                btnBackupSelectedMessage.Enabled = False
            End If

        ElseIf _itemType = ItemTypeToShow.ChIn Or _itemType = ItemTypeToShow.ChOut Then

            ' Canales de entrada
            If frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                ddbMute.Enabled = True
                If _isChIn Then
                    ' Input channels: the EQ editor is enabled for numeric IDs up to 8 and for any
                    ' non-numeric ID, so "0008" enables it and "0009" does not.
                    Dim ch As String = frmZoneListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value
                    If IsNumeric(ch) Then
                        If CInt(ch) <= 8 Then
                            btnEditChEQ.Enabled = True
                        Else
                            btnEditChEQ.Enabled = False
                        End If
                    Else
                        btnEditChEQ.Enabled = True
                    End If
                Else
                    ' Output channels follow the ReadOnly state of the row's IS_SPARE_CH cell,
                    ' which pAddZoneListEntry locks for extOff rows.
                    btnEditChEQ.Enabled = Not frmZoneListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.IS_SPARE_CH).ReadOnly
                End If
            ElseIf frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count > 1 Then
                ' Several rows allow a collective mute but no EQ editing, which works on one
                ' channel.
                ddbMute.Enabled = True
                btnEditChEQ.Enabled = False
            Else
                ddbMute.Enabled = False
                btnEditChEQ.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Backup-grid version of the Message branch, driving the Backup-suffixed buttons.
    ''' </summary>
    Private Sub pSelectionChangedMsgbkp(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        If _itemType = ItemTypeToShow.Message Then


            ' Eliminar mensaje seleccionado
            Dim enableDeleteSelMsg As Boolean = True
            ' The backup add button is enabled whenever a Message list is shown, independent of
            ' the selection.
            btnAddMessagesBackup.Enabled = True
            If frmAudioMsgBackup.dgvShowInfo.SelectedRows.Count = 1 Then
                btnDeleteSelectedMessageBackup.Enabled = True
                If frmAudioMsgBackup.dgvShowInfo.SelectedRows(0).Cells(COLS_MSGS.ID).Value = "EVAC" _
                    Or frmAudioMsgBackup.dgvShowInfo.SelectedRows(0).Cells(COLS_MSGS.VA).Value = "EVAC" Then
                    btnSetAsEVACBackup.Enabled = False
                    enableDeleteSelMsg = False
                Else
                    btnSetAsEVACBackup.Enabled = True
                End If
                If frmAudioMsgBackup.dgvShowInfo.SelectedRows(0).Cells(COLS_MSGS.ID).Value = "ALERT" _
                    Or frmAudioMsgBackup.dgvShowInfo.SelectedRows(0).Cells(COLS_MSGS.VA).Value = "ALERT" Then
                    btnSetAsALERTBackup.Enabled = False
                    enableDeleteSelMsg = False
                Else
                    btnSetAsALERTBackup.Enabled = True
                End If
                btnBackupSelectedMessageBackup.Enabled = True
                btnDeleteSelectedMessageBackup.Enabled = enableDeleteSelMsg
            Else
                btnDeleteSelectedMessageBackup.Enabled = (frmAudioMsgBackup.dgvShowInfo.SelectedRows.Count > 1)
                btnSetAsEVACBackup.Enabled = False
                btnSetAsALERTBackup.Enabled = False
                btnBackupSelectedMessageBackup.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' The list is rebuilt from scratch each time the drop-down opens.
    ''' </summary>
    Private Sub hDdbSourcesOpen()

        Dim str As String() = fsGetSourcesArray()
        ddbSources.DropDownItems.Clear()
        For i = 0 To str.Length - 1
            ddbSources.DropDownItems.Add(str(i))
        Next

    End Sub

    ''' <summary>
    ''' Sends the clicked item text as the source, together with the IDs of all selected rows;
    ''' nothing is sent when no row is selected.
    ''' </summary>
    Private Sub hDdbSourcesClick(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs)

        If frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count > 0 Then
            Dim IDs As String() = New String(-1) {}
            ReDim IDs(frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count - 1)
            For i = 0 To IDs.Length - 1
                IDs(i) = frmZoneListDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.ID).Value
            Next
            clsNEOcGUI.raiseMultiZoneEditRouting(IDs, e.ClickedItem.Text)
        End If

    End Sub

    ''' <summary>
    ''' Applies mute on or off to every selected row of a zone or channel list; for any other kind
    ''' nothing is sent.
    ''' </summary>
    Private Sub hDdbMuteClick(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs)

        If frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            Dim mute As Boolean = False
            ' Only the _On text means mute; the Off item, or any other text, gives False.
            If e.ClickedItem.Text = My.Resources.StringResources._On Then mute = True
            Dim IDs As String() = New String(frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count - 1) {}
            For i = 0 To frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count - 1
                IDs(i) = frmZoneListDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.ID).Value
            Next

            Select Case _itemType
                Case ItemTypeToShow.Zone
                    clsNEOcGUI.raiseZoneEditMultiMute(IDs, mute)
                Case ItemTypeToShow.ChIn
                    clsNEOcGUI.raiseChEditMultiMute(IDs, ItemTypeToShow.ChIn, mute)
                Case ItemTypeToShow.ChOut
                    clsNEOcGUI.raiseChEditMultiMute(IDs, ItemTypeToShow.ChOut, mute)
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Dispatches the three VA volume menu items by their text. On Error GoTo fin ends the handler
    ''' at the first failing statement.
    ''' </summary>
    Private Sub hDdbVAvolsClick(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs)

        On Error GoTo fin

        Dim op As String = e.ClickedItem.Text

        If op = My.Resources.StringResources.VolumenesVACopiarVolumenesPA Then
            hCopyVolsPAtoVA()
        ElseIf op = My.Resources.StringResources.VolumenesVAHabilitarTodos Then
            hEnableAllVAvols()
        ElseIf op = My.Resources.StringResources.VolumenesVADeshabilitarTodos Then
            hDisableAllVAvols()
        End If
fin:
    End Sub

    Private Sub hAddZones()

        On Error Resume Next

        ' Raises the add-zones request only while a zone config list is shown.
        If _isZoneConfig Then
            clsNEOcGUI.raiseAddNZones()
        End If

    End Sub

    Private Sub hDeleteZones()

        On Error Resume Next

        If (_isZoneConfig) Then
            With frmZoneListDatagrid.dgvShowInfo
                If .SelectedRows.Count >= 1 Then
                    ' Deletion needs a Yes in the confirmation dialog; the IDs of all selected
                    ' rows are then sent together.
                    If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.ConfirmacionBorrarZonas, STR_APP_NAME,
                    clsFrmDialog.Image.Question, "", False, False, "", False) = DialogResult.Yes Then
                        Dim IDs As String() = New String(-1) {}
                        For i As Integer = 0 To .SelectedRows.Count - 1
                            ' The array grows by one element per row and keeps the earlier IDs, so
                            ' three selected rows end at indexes 0 to 2.
                            ReDim Preserve IDs(i)
                            IDs(i) = CStr(.SelectedRows(i).Cells(COLS.ID).Value)
                        Next
                        clsNEOcGUI.raiseDeleteZones(IDs)
                    End If
                End If
            End With
        End If

    End Sub

    Private Sub hEditZoneChannels()

        On Error Resume Next

        If _isZoneConfig Then
            With frmZoneListDatagrid.dgvShowInfo
                ' Opens the zone editor with the Canales resource as editor type for the single
                ' selected zone; with zero or several rows nothing opens.
                If .SelectedRows.Count = 1 Then pOpenZoneEditor(.SelectedRows(0).Cells(COLS.ID).Value,
                        My.Resources.StringResources.Canales)
            End With
        End If

    End Sub

    Private Sub hEditZoneOverride()

        On Error Resume Next

        If _isZoneConfig Then
            With frmZoneListDatagrid.dgvShowInfo
                ' Same as hEditZoneChannels, with the Override resource as editor type.
                If .SelectedRows.Count = 1 Then pOpenZoneEditor(.SelectedRows(0).Cells(COLS.ID).Value,
                        My.Resources.StringResources.Override)
            End With
        End If

    End Sub

    Private Sub hSetDefaultZoneConfiguration()

        On Error Resume Next

        ' Raises the default zone configuration request only on zone config lists.
        If _isZoneConfig Then
            clsNEOcGUI.raiseSetDefaultZoneConfig()
        End If

    End Sub

    Private Sub hCopyVolsPAtoVA()

        On Error Resume Next

        ' These three VA volume operations are allowed for zone config lists and input-channel
        ' lists, the same kinds that can show ddbVAvols.
        If _isZoneConfig Or _isChIn Then
            clsNEOcGUI.raiseCopyVolsPAtoVA()
        End If

    End Sub

    Private Sub hEnableAllVAvols()

        On Error Resume Next

        If _isZoneConfig Or _isChIn Then
            clsNEOcGUI.raiseEnableAllVAvols()
        End If

    End Sub

    Private Sub hDisableAllVAvols()

        On Error Resume Next

        If _isZoneConfig Or _isChIn Then
            clsNEOcGUI.raiseDisableAllVAvols()
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected messages of one controller. The sender picks the grid and target, and
    ''' each ID is sent followed by a space and its VA text, e.g. "0003 EVAC", or "0003 " for a
    ''' plain message. Any other sender, or a missing grid, ends the handler.
    ''' </summary>
    Private Sub hDeleteSelectedMessage(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        Dim target As Sys.SYSCTRL_TARGET
        Dim dgv As clsDoubleBufferedDatagrid = Nothing
        Dim IDs As String() = New String(-1) {}

        If _isMessageConfig Then
            If sender.Equals(btnDeleteSelectedMessage) Then
                target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER
                If Not (frmZoneListDatagrid Is Nothing) Then dgv = frmZoneListDatagrid.dgvShowInfo
            ElseIf sender.Equals(btnDeleteSelectedMessageBackup) Then
                target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER
                If Not (frmAudioMsgBackup Is Nothing) Then dgv = frmAudioMsgBackup.dgvShowInfo
            Else
                Exit Sub
            End If
            ' Nothing is sent without a grid to read from.
            If dgv Is Nothing Then Exit Sub
            With dgv
                If .SelectedRows.Count >= 1 Then
                    For i As Integer = 0 To .SelectedRows.Count - 1
                        ReDim Preserve IDs(i)
                        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                            IDs(i) = .SelectedRows(i).Cells(COLS.ID).Value +
                                     " " + .SelectedRows(i).Cells(COLS.VA).Value
                        Else
                            IDs(i) = .SelectedRows(i).Cells(COLS_MSGS.ID).Value +
                                     " " + .SelectedRows(i).Cells(COLS_MSGS.VA).Value
                        End If
                    Next
                    ' All IDs go in one call, and only when at least one row was selected.
                    clsNEOcGUI.raiseAudioMsgDelete(target, IDs)
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Sets the single selected message as EVAC on the controller of the button that was clicked;
    ''' zero or several selected rows send nothing.
    ''' </summary>
    Private Sub hSetAsEVAC(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        Dim target As Sys.SYSCTRL_TARGET
        Dim dgv As clsDoubleBufferedDatagrid = Nothing

        If _isMessageConfig Then
            If sender.Equals(btnSetAsEVAC) Then
                target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER
                If Not (frmZoneListDatagrid Is Nothing) Then dgv = frmZoneListDatagrid.dgvShowInfo
            ElseIf sender.Equals(btnSetAsEVACBackup) Then
                target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER
                If Not (frmAudioMsgBackup Is Nothing) Then dgv = frmAudioMsgBackup.dgvShowInfo
            Else
                Exit Sub
            End If
            If dgv Is Nothing Then Exit Sub
            With dgv
                If .SelectedRows.Count = 1 Then
                    If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                        clsNEOcGUI.raiseAudioMsgSetAsEVAC(target, .SelectedRows(0).Cells(COLS.ID).Value)
                    Else
                        clsNEOcGUI.raiseAudioMsgSetAsEVAC(target, .SelectedRows(0).Cells(COLS_MSGS.ID).Value)
                    End If
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' ALERT counterpart of hSetAsEVAC, with the same sender and selection rules.
    ''' </summary>
    Private Sub hSetAsALERT(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        Dim target As Sys.SYSCTRL_TARGET
        Dim dgv As clsDoubleBufferedDatagrid = Nothing

        If _isMessageConfig Then
            If sender.Equals(btnSetAsALERT) Then
                target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER
                If Not (frmZoneListDatagrid Is Nothing) Then dgv = frmZoneListDatagrid.dgvShowInfo
            ElseIf sender.Equals(btnSetAsALERTBackup) Then
                target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER
                If Not (frmAudioMsgBackup Is Nothing) Then dgv = frmAudioMsgBackup.dgvShowInfo
            Else
                Exit Sub
            End If
            If dgv Is Nothing Then Exit Sub
            With dgv
                If .SelectedRows.Count = 1 Then
                    If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                        clsNEOcGUI.raiseAudioMsgSetAsALERT(target, .SelectedRows(0).Cells(COLS.ID).Value)
                    Else
                        clsNEOcGUI.raiseAudioMsgSetAsALERT(target, .SelectedRows(0).Cells(COLS_MSGS.ID).Value)
                    End If

                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Both add buttons open the same uploader; the sender is not used.
    ''' </summary>
    Private Sub hAddMessages(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        If _isMessageConfig Then
            clsNEOcGUI.raiseAudioMsgOpenUploader()
        End If

    End Sub

    ''' <summary>
    ''' Downloads the single selected message from the clicked button's controller, passing an empty
    ''' second argument, the message ID and its name.
    ''' </summary>
    Private Sub hBackupSelectedMessage(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        Dim target As Sys.SYSCTRL_TARGET
        Dim dgv As clsDoubleBufferedDatagrid = Nothing

        If _isMessageConfig Then
            If sender.Equals(btnBackupSelectedMessage) Then
                target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER
                If Not (frmZoneListDatagrid Is Nothing) Then dgv = frmZoneListDatagrid.dgvShowInfo
            ElseIf sender.Equals(btnBackupSelectedMessageBackup) Then
                target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER
                If Not (frmAudioMsgBackup Is Nothing) Then dgv = frmAudioMsgBackup.dgvShowInfo
            Else
                Exit Sub
            End If

            If dgv Is Nothing Then Exit Sub
            With dgv
                If .SelectedRows.Count = 1 Then
                    If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                        clsNEOcGUI.raiseAudioMsgDownload(target, "", .SelectedRows(0).Cells(COLS.ID).Value _
                                                         , .SelectedRows(0).Cells(COLS.NAME).Value)
                    Else
                        clsNEOcGUI.raiseAudioMsgDownload(target, "",
                                                         .SelectedRows(0).Cells(COLS_MSGS.ID).Value,
                                                         .SelectedRows(0).Cells(COLS_MSGS.NAME).Value)
                    End If
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Opens the EQ editor for the one selected channel, with _itemType telling input from output;
    ''' unlike most handlers it has no error trap.
    ''' </summary>
    Private Sub hEditChEqualizer()

        If _isChIn Or _isChOut Then
            With frmZoneListDatagrid.dgvShowInfo
                If .SelectedRows.Count = 1 Then pOpenEqEditor(.SelectedRows(0).Cells(COLS.ID).Value, _itemType)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Composes the extra-info label of one grid from its two slots: the upload progress first,
    ''' then, when storage text exists, a controller prefix and the storage text. With progress P
    ''' and storage S the label reads the ControladorPrincipal text, " - ", P, " - ", S; with no
    ''' progress it is the prefix, " - " and S; with no storage only P appears, without a prefix. An
    ''' empty result hides the label.
    ''' </summary>
    Private Sub pUpdateExtraInfo(ByVal target As Sys.SYSCTRL_TARGET)

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then

            frmZoneListDatagrid._lblExtraInfo.Text = _extraInfoTexts(extraInfoItems.msgUploadProgress)

            If _extraInfoTexts(extraInfoItems.msgStorage).Trim <> String.Empty Then
                ' The separator is added only when there is progress text to separate from the
                ' storage text.
                If frmZoneListDatagrid._lblExtraInfo.Text.Trim <> String.Empty Then _
                    frmZoneListDatagrid._lblExtraInfo.Text &= " - "
                frmZoneListDatagrid._lblExtraInfo.Text = My.Resources.StringResources.ControladorPrincipal & " - " & frmZoneListDatagrid._lblExtraInfo.Text &
                    _extraInfoTexts(extraInfoItems.msgStorage)
            End If

            ' The label is hidden when nothing but spaces is left.
            If frmZoneListDatagrid._lblExtraInfo.Text.Trim = String.Empty Then
                frmZoneListDatagrid._lblExtraInfo.Visible = False
            Else
                frmZoneListDatagrid._lblExtraInfo.Visible = True
            End If

        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then

            ' Same composition for the backup grid, with the ControladorBackup prefix and the
            ' backup slots.
            frmAudioMsgBackup._lblExtraInfo.Text = _extraInfoTextsBackup(extraInfoItems.msgUploadProgress)

            If _extraInfoTextsBackup(extraInfoItems.msgStorage).Trim <> String.Empty Then
                If frmAudioMsgBackup._lblExtraInfo.Text.Trim <> String.Empty _
                Then frmAudioMsgBackup._lblExtraInfo.Text &= " - "
                frmAudioMsgBackup._lblExtraInfo.Text = My.Resources.StringResources.ControladorBackup & " - " & frmAudioMsgBackup._lblExtraInfo.Text &
                _extraInfoTextsBackup(extraInfoItems.msgStorage)
            End If

            If frmAudioMsgBackup._lblExtraInfo.Text.Trim = String.Empty Then
                frmAudioMsgBackup._lblExtraInfo.Visible = False
            Else
                frmAudioMsgBackup._lblExtraInfo.Visible = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Formats total, used and free storage into the storage slot of one controller and redraws its
    ''' label; other targets do nothing.
    ''' </summary>
    Public Sub pShowMessageStorageValues(ByVal totalKB As Integer, ByVal usedKB As Integer,
                                         ByVal target As Sys.SYSCTRL_TARGET)

        On Error Resume Next

        ' Free space is total minus used, so 4096 and 1000 give 3096.
        Dim free As Integer = totalKB - usedKB

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then

            _extraInfoTexts(extraInfoItems.msgStorage) =
                My.Resources.StringResources.AlmacenamientoParaPregrabados & " - " & My.Resources.StringResources.Total & ": " &
                totalKB.ToString & " " & My.Resources.StringResources.KB & " - " &
                My.Resources.StringResources.Usado & ": " & usedKB.ToString & " " & My.Resources.StringResources.KB & " - " &
                My.Resources.StringResources.Libre & ": " & free.ToString & " " & My.Resources.StringResources.KB

            pUpdateExtraInfo(target)

        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then

            _extraInfoTextsBackup(extraInfoItems.msgStorage) =
                My.Resources.StringResources.AlmacenamientoParaPregrabados & " - " & My.Resources.StringResources.Total & ": " &
                totalKB.ToString & " " & My.Resources.StringResources.KB & " - " &
                My.Resources.StringResources.Usado & ": " & usedKB.ToString & " " & My.Resources.StringResources.KB & " - " &
                My.Resources.StringResources.Libre & ": " & free.ToString & " " & My.Resources.StringResources.KB

            pUpdateExtraInfo(target)

        End If

    End Sub

    ''' <summary>
    ''' Clears only the storage slot of one controller; any upload progress text stays on the label.
    ''' </summary>
    Public Sub pHideMessageStorageValues(ByVal target As Sys.SYSCTRL_TARGET)

        On Error Resume Next

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then

            _extraInfoTexts(extraInfoItems.msgStorage) = String.Empty
            pUpdateExtraInfo(target)

        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then

            _extraInfoTextsBackup(extraInfoItems.msgStorage) = String.Empty
            pUpdateExtraInfo(target)

        End If

    End Sub

    ''' <summary>
    ''' Sets the upload-progress slot of one controller and rebuilds its label right after. A value
    ''' such as "40" becomes the ProgresoEnvioFicherosAudio text, ": 40" and a percent sign; an
    ''' empty value clears the slot.
    ''' </summary>
    Public Sub pSetUploadAudioFilesProgress(ByVal prog As String, ByVal target As Sys.SYSCTRL_TARGET)

        On Error Resume Next

        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then

            If prog <> String.Empty Then
                _extraInfoTexts(extraInfoItems.msgUploadProgress) = My.Resources.StringResources.ProgresoEnvioFicherosAudio & ": " & prog & "%"
            Else
                _extraInfoTexts(extraInfoItems.msgUploadProgress) = String.Empty
            End If

            pUpdateExtraInfo(target)

        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then

            If prog <> String.Empty Then
                _extraInfoTextsBackup(extraInfoItems.msgUploadProgress) = My.Resources.StringResources.ProgresoEnvioFicherosAudio & ": " & prog & "%"
            Else
                _extraInfoTextsBackup(extraInfoItems.msgUploadProgress) = String.Empty
            End If

            pUpdateExtraInfo(target)

        End If

    End Sub

End Class

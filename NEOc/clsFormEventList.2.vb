Imports General.DataTypes

Partial Public Class clsFormEventList
    Implements IDisposable

    ' ********* Atributos generales *********
#Region "Atributos privados"

#End Region

    ' ********* Componentes *********
#Region "Componentes"


#End Region

    ' ********* Atributos optativos *********
#Region "Atributos privados"

#End Region

    ' ********* Atributos públicos *********
#Region "Atributos públicos"

    ''' <summary>
    ''' Column positions of the status list grid. The constructor adds the columns in exactly this
    ''' order, and the check box columns are added without a name, so each value must equal the
    ''' position its column lands at. Cells are read and written by these numbers throughout, so
    ''' reordering members without reordering the Add calls would make every cell access hit the
    ''' wrong column.
    ''' </summary>
    Private Enum COLS
        ID = 0
        UID = 1
        NAME = 2
        DESC = 3
        STATUS = 4
        ISVA = 5
        EVAC = 6
        CIN = 7
        COUT = 8
        ACTIONS = 9
        PRIO = 10
        STACK = 11
        TIMEOUT = 12
        OVERRIDE = 13
        INUSE = 14
        LAST = 15
    End Enum


    ''' <summary>
    ''' Column positions of the single-row edit grid. It has the same layout as COLS minus UID,
    ''' INUSE and LAST, so every member from NAME onwards is one lower than its COLS counterpart.
    ''' The two enums must never be mixed: COLS.CIN (7) in the edit grid would point at the COUT
    ''' column.
    ''' </summary>
    Private Enum COLS_EDIT
        ID = 0
        NAME = 1
        DESC = 2
        STATUS = 3
        ISVA = 4
        EVAC = 5
        CIN = 6
        COUT = 7
        ACTIONS = 8
        PRIO = 9
        STACK = 10
        TIMEOUT = 11
        OVERRIDE = 12

    End Enum


#End Region


    ' ********* Métodos generales *********
#Region "Constructor de clase"

#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Builds a split container with the edit grid in the upper panel and the status list grid in
    ''' the lower one. It wires both grids to the same cell handlers, creates both toolbars, and
    ''' leaves the whole panel hidden and the edit half collapsed until pShowList decides the mode.
    ''' </summary>
    Public Sub New()
        ' Construimos el panel principal
        frmEventsPanel = New SplitContainer
        ' Fill docking lets the splitter layout follow the host; the Resize handler recomputes the
        ' layout whenever that size changes.
        frmEventsPanel.Dock = DockStyle.Fill
        frmEventsPanel.Orientation = Orientation.Horizontal
        frmEventsPanel.IsSplitterFixed = True
        AddHandler frmEventsPanel.Resize,
            Sub() hFrmEventsPanelResize()

        'Creamos el datagrid del listado de eventos
        frmEventStatusListDatagrid = New clsFrmDatagridTemplate
        ' The template is a form, and a top-level form cannot be added to another control's
        ' Controls collection, so TopLevel must be cleared before it is placed into Panel2 below.
        frmEventStatusListDatagrid.TopLevel = False
        frmEventStatusListDatagrid.Dock = DockStyle.Fill
        ' An embedded form stays invisible until Show is called, even after it is parented.
        frmEventStatusListDatagrid.Show()
        frmEventStatusListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Eventos
        frmEventStatusListDatagrid.pnlTopBar.Height = 25

        With frmEventStatusListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            ' The list starts fully read-only, as in state mode; pRequestEventConfigList unlocks
            ' individual columns when configuration is requested.
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            ' Fill mode shares the spare width among columns whose own AutoSizeMode is Fill, in
            ' proportion to FillWeight; columns set to None keep the fixed Width given here.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' Columns.Add(name, header) creates a text box column at the next index. That index is
            ' 0 here, matching COLS.ID, and each following Add must keep that correspondence.
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' UID is only filled for entries flagged as Evac; pAddEventStateListEntry leaves it
            ' empty otherwise.
            .Columns.Add(COLS.UID, My.Resources.StringResources.Uid)
            With .Columns(COLS.UID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 350
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' The cast holds because Add(name, header) always creates a DataGridViewTextBoxColumn;
            ' the same 31 and 63 character limits are repeated on the edit grid so both entry
            ' paths accept the same lengths.
            CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31

            .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 350
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            CType(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63

            ' Check box columns are built as objects and added without a name, so only their
            ' position ties them to COLS.STATUS, ISVA, EVAC, STACK and INUSE.
            Dim colEnableEvent As New DataGridViewCheckBoxColumn
            With colEnableEvent
                .HeaderText = My.Resources.StringResources.Habilitado
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
            End With
            .Columns.Add(colEnableEvent)

            Dim colVA As New DataGridViewCheckBoxColumn
            With colVA
                .HeaderText = My.Resources.StringResources.VA
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 60
                .Width = 60
                .FillWeight = 60
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
            End With

            .Columns.Add(colVA)

            Dim colEvac As New DataGridViewCheckBoxColumn
            With colEvac
                .HeaderText = My.Resources.StringResources.Evac
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 60
                .Width = 60
                .FillWeight = 60
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
            End With

            .Columns.Add(colEvac)

            ' The one-letter headers are literal text, not resource strings.
            .Columns.Add(COLS.CIN, "I")
            With .Columns(COLS.CIN)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .FillWeight = 35
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .Columns.Add(COLS.COUT, "O")
            With .Columns(COLS.COUT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .FillWeight = 35
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            ' Actions text is not typed in; in configuration mode pCellBeginEdit cancels editing
            ' here and opens the actions editor instead.
            .Columns.Add(COLS.ACTIONS, My.Resources.StringResources.Acciones)
            With .Columns(COLS.ACTIONS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 150
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            ' The column is added as plain text, but rows created in pAddEventStateListEntry
            ' replace its cell with a NumericUpDownCell.
            .Columns.Add(COLS.PRIO, My.Resources.StringResources.Prioridad)
            With .Columns(COLS.PRIO)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 80
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            Dim colStackable As New DataGridViewCheckBoxColumn
            With colStackable
                .HeaderText = My.Resources.StringResources.Apilable
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
            End With
            .Columns.Add(colStackable)

            ' TIMEOUT and OVERRIDE likewise receive custom cells per row: a CalendarCell and a
            ' combo box cell.
            .Columns.Add(COLS.TIMEOUT, My.Resources.StringResources.Timeout)
            With .Columns(COLS.TIMEOUT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 80
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .Columns.Add(COLS.OVERRIDE, My.Resources.StringResources.Override)
            With .Columns(COLS.OVERRIDE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            Dim colEvInuse As New DataGridViewCheckBoxColumn
            With colEvInuse
                .HeaderText = My.Resources.StringResources.EnUso
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 55
                .Width = 55
                .FillWeight = 55
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
                ' INUSE is never user-editable here; pRequestEventConfigList sets it read-only
                ' again when the grid is unlocked.
                .ReadOnly = True
            End With
            .Columns.Add(colEvInuse)

            .Columns.Add(COLS.LAST, My.Resources.StringResources.UltimaEjecucion)
            With .Columns(COLS.LAST)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 150
                .FillWeight = 150
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

        End With

        ' Both grids share these four handlers, so each handler compares the sender against the
        ' two grids to decide which rules apply.
        AddHandler frmEventStatusListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf Me.pEditCell
        AddHandler frmEventStatusListDatagrid.dgvShowInfo.CellEndEdit, AddressOf Me.pCellEndEdit
        AddHandler frmEventStatusListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf Me.pCellBeginEdit
        AddHandler frmEventStatusListDatagrid.dgvShowInfo.CellValueChanged, AddressOf Me.pCellValueChanged
        ' Only the list grid gets the custom sort comparer and its numeric ID ordering; the edit
        ' grid has a single row and is never hooked to it.
        AddHandler frmEventStatusListDatagrid.evSortCompare, AddressOf Me.pSortCompare
        AddHandler frmEventStatusListDatagrid.evSelectionChanged, AddressOf Me.pSelectionChanged

        ' Edición / Show de Event List Elements
        btnEditSelectedEventConditions = New ToolStripButton
        With btnEditSelectedEventConditions
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EditarCondiciones & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            ' Selection-dependent buttons start disabled; pSelectionChanged enables them according
            ' to the number of selected rows, the VA mode and the user's permissions.
            .Enabled = False
        End With
        AddHandler btnEditSelectedEventConditions.Click, AddressOf Me.pEditSelectedEventConditionsMouseClick

        btnEditSelectedEventActions = New ToolStripButton
        With btnEditSelectedEventActions
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EditarAcciones & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        AddHandler btnEditSelectedEventActions.Click, AddressOf Me.pEditSelectedEventActionsMouseClick

        btnDeleteSelectedEvent = New ToolStripButton
        With btnDeleteSelectedEvent
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EliminarSeleccionado
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        AddHandler btnDeleteSelectedEvent.Click, AddressOf Me.pDeleteSelectedEventMouseClick

        ddbEnableEvents = New ToolStripDropDownButton
        With ddbEnableEvents
            ' The drop-down shows no arrow, so it looks like a plain button; its two items offer
            ' enable and disable for the selected events.
            .Text = My.Resources.StringResources.Habilitar & My.Resources.StringResources.PuntosSuspensivos
            .ShowDropDownArrow = False
            .DropDownItems.Add(My.Resources.StringResources.Si, My.Resources.applyIcon)
            .DropDownItems.Add(My.Resources.StringResources.No, My.Resources.CancelIcon)
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Enabled = False
            .Margin = New Padding(3, 0, 3, 0)
        End With
        AddHandler ddbEnableEvents.DropDownItemClicked, AddressOf Me.pEnableEventDropDownItemClick

        btnDuplicateSelectedEvent = New ToolStripButton
        With btnDuplicateSelectedEvent
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Duplicar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        AddHandler btnDuplicateSelectedEvent.Click, AddressOf Me.pDuplicateSelectedEventMouseClick

        ' Item order here is the on-screen order of the list toolbar.
        frmEventStatusListDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnEditSelectedEventConditions,
                                                                                btnEditSelectedEventActions,
                                                                                ddbEnableEvents,
                                                                                btnDeleteSelectedEvent,
                                                                                btnDuplicateSelectedEvent
                                                                                })
        frmEventStatusListDatagrid.tsToolBar.Show()


        'Creamos el datagrid de edición de evento
        frmEventEditDatagrid = New clsFrmDatagridTemplate
        frmEventEditDatagrid.TopLevel = False
        ' Top docking keeps the edit grid at its natural height inside Panel1 rather than
        ' stretching it.
        frmEventEditDatagrid.Dock = DockStyle.Top
        frmEventEditDatagrid.Show()
        frmEventEditDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NuevoEvento
        frmEventEditDatagrid.pnlTopBar.Height = 25

        With frmEventEditDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            ' The edit grid only ever holds the single entry row, so multi-selection is disabled.
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Columns.Add(COLS_EDIT.ID, My.Resources.StringResources.Id)
            With .Columns(COLS_EDIT.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' The ID column is hidden, but its cell Tag carries the event object supplied by
                ' pUpdateEditRowEvent; pAddEvent refuses to send a request while that Tag is
                ' Nothing.
                .Visible = False
            End With

            .Columns.Add(COLS_EDIT.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS_EDIT.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 350
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            CType(.Columns(COLS_EDIT.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31

            .Columns.Add(COLS_EDIT.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS_EDIT.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 350
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            CType(.Columns(COLS_EDIT.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63

            Dim colEnableEvent As New DataGridViewCheckBoxColumn
            With colEnableEvent
                .HeaderText = My.Resources.StringResources.Habilitado
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
            End With
            .Columns.Add(colEnableEvent)

            Dim colVA As New DataGridViewCheckBoxColumn
            With colVA
                .HeaderText = My.Resources.StringResources.VA
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 60
                .Width = 60
                .FillWeight = 60
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
            End With

            .Columns.Add(colVA)

            Dim colEvac As New DataGridViewCheckBoxColumn
            With colEvac
                .HeaderText = My.Resources.StringResources.Evac
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 60
                .Width = 60
                .FillWeight = 60
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
            End With

            .Columns.Add(colEvac)

            ' These edit-grid columns are not marked read-only, which lets a begin-edit fire on
            ' them; in configuration mode pCellBeginEdit turns that into opening the conditions or
            ' actions editor.
            .Columns.Add(COLS_EDIT.CIN, "I")
            With .Columns(COLS_EDIT.CIN)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .FillWeight = 35
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .Columns.Add(COLS_EDIT.COUT, "O")
            With .Columns(COLS_EDIT.COUT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .FillWeight = 35
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .Columns.Add(COLS_EDIT.ACTIONS, My.Resources.StringResources.Acciones)
            With .Columns(COLS_EDIT.ACTIONS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 150
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .Columns.Add(COLS_EDIT.PRIO, My.Resources.StringResources.Prioridad)
            With .Columns(COLS_EDIT.PRIO)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 80
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            Dim colStackable As New DataGridViewCheckBoxColumn
            With colStackable
                .HeaderText = My.Resources.StringResources.Apilable
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
            End With
            .Columns.Add(colStackable)

            .Columns.Add(COLS_EDIT.TIMEOUT, My.Resources.StringResources.Timeout)
            With .Columns(COLS_EDIT.TIMEOUT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 80
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .Columns.Add(COLS_EDIT.OVERRIDE, My.Resources.StringResources.Override)
            With .Columns(COLS_EDIT.OVERRIDE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            ' The entry row can only be created after every column exists, because CreateCells
            ' builds one cell per existing column.
            pAddRowAdd()
        End With

        ' The same handlers as the list grid, but without the sort comparer; pSelectionChanged
        ' keeps this grid's selection cleared.
        AddHandler frmEventEditDatagrid.dgvShowInfo.CellDoubleClick, AddressOf Me.pEditCell
        AddHandler frmEventEditDatagrid.dgvShowInfo.CellEndEdit, AddressOf Me.pCellEndEdit
        AddHandler frmEventEditDatagrid.dgvShowInfo.CellBeginEdit, AddressOf Me.pCellBeginEdit
        AddHandler frmEventEditDatagrid.dgvShowInfo.CellValueChanged, AddressOf Me.pCellValueChanged
        AddHandler frmEventEditDatagrid.evSelectionChanged, AddressOf Me.pSelectionChanged

        btnEditNewEventConditions = New ToolStripButton
        With btnEditNewEventConditions
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EditarCondiciones & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        ' The buttons for the new-event row reuse the handlers of the selected-event buttons;
        ' pCellBeginEdit clicks them when CIN, COUT or ACTIONS are edited in the entry row.
        AddHandler btnEditNewEventConditions.Click, AddressOf Me.pEditSelectedEventConditionsMouseClick

        btnEditNewEventActions = New ToolStripButton
        With btnEditNewEventActions
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EditarAcciones & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler btnEditNewEventActions.Click, AddressOf Me.pEditSelectedEventActionsMouseClick

        btnAddEvent = New ToolStripButton
        With btnAddEvent
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Añadir
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        ' Add and Replace share pAddEvent, which tells them apart by comparing the sender with
        ' each button.
        AddHandler btnAddEvent.Click, AddressOf Me.pAddEvent

        btnReplaceEvent = New ToolStripButton
        With btnReplaceEvent
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Reemplazar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            ' Replace starts hidden and disabled; pSelectionChanged enables it when exactly one
            ' permitted row is selected, but nothing in this class makes it visible.
            .Visible = False
        End With
        AddHandler btnReplaceEvent.Click, AddressOf Me.pAddEvent

        btnClear = New ToolStripButton
        With btnClear
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Reset
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler btnClear.Click,
            Sub()
                ' Reset only clears the entry row's values; it does not remove or recreate the
                ' row.
                pClearAddRow()
            End Sub

        frmEventEditDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnAddEvent,
                                                                           btnReplaceEvent,
                                                                           btnEditNewEventConditions,
                                                                           btnEditNewEventActions,
                                                                           btnClear})
        ' The edit toolbar is shown only in configuration mode by pShowList.
        frmEventEditDatagrid.tsToolBar.Hide()

        frmEventsPanel.Panel2.Controls.Add(frmEventStatusListDatagrid)

        frmEventsPanel.Panel1.Controls.Add(frmEventEditDatagrid)
        ' With Panel1 collapsed only the status list is visible; pShowList expands it in
        ' configuration mode.
        frmEventsPanel.Panel1Collapsed = True

        ' The panel stays hidden until pShowList is called.
        frmEventsPanel.Hide()

    End Sub

    ''' <summary>
    ''' Standard dispose pattern. The flag guards against a second call disposing the grids and
    ''' panel again. The editor is cast through Object so it is disposed only when it implements
    ''' IDisposable; a missing editor casts to Nothing and is skipped.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _disposed = True
                Me.frmEventStatusListDatagrid.Dispose()
                Me.frmEventEditDatagrid.Dispose()
                Me.frmEventsPanel.Dispose()
                Dim editor As IDisposable = TryCast(CObj(Me.frmEventEditor), IDisposable)
                If editor IsNot Nothing Then editor.Dispose()
            End If
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambiar este código. Coloque el código de limpieza en el método "Dispose(disposing As Boolean)"
        Dispose(disposing:=True)
        ' Suppresses finalization because all cleanup has already run in Dispose(True).
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The return type is undeclared, so it returns Object: the editor's own answer when one
    ''' exists, otherwise False.
    ''' </summary>
    Public Function fbEditorIsVisible()

        If Not Me.frmEventEditor Is Nothing Then
            Return Me.frmEventEditor.fbEditorIsVisible()
        End If

        Return False
    End Function
#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' True from the moment a list request is issued until pDataRefreshed consumes it.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Finishes a refresh. Rows whose ID is not in evIdCol are removed, then the list is sorted
    ''' again. The flag is cleared first, so only the first call after each request does any work. A
    ''' Nothing or empty collection clears the whole list.
    ''' </summary>
    Public Sub pDataRefreshed(evIdCol As Collection)
        frmEventsPanel.SuspendLayout()
        If _needDataRefresh Then
            ' Durante el refresco no permitimos ninguna petición más
            _needDataRefresh = False

            If evIdCol IsNot Nothing Then
                ' Collection.Contains looks up keys, not values, and the integer is converted to a
                ' key string. For a row "02", CInt gives 2 and the key tested is "2", so the
                ' collection must be keyed by the plain decimal ID text.
                If evIdCol.Count > 0 Then
                    ' Recorremos los elementos y borramos los que no tengamos en el listado
                    For idx As Integer = Me.frmEventStatusListDatagrid.dgvShowInfo.RowCount - 1 To 0 Step -1
                        With Me.frmEventStatusListDatagrid.dgvShowInfo.Rows(idx)
                            ' Saltamos las filas inválidas
                            If Not ((.Cells(COLS.ID).Value Is Nothing)) _
                                       AndAlso
                               Not (evIdCol.Contains(CInt(.Cells(COLS.ID).Value.ToString))) Then
                                ' Si el elemento no existe lo borramos
                                Me.frmEventStatusListDatagrid.dgvShowInfo.Rows.Remove(Me.frmEventStatusListDatagrid.dgvShowInfo.Rows(idx))
                            End If
                        End With
                    Next
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If

            ' Re-sorting restores the user's chosen order, which new rows from
            ' pAddEventStateListEntry do not follow by themselves.
            pDoSort()
        End If

        frmEventsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Re-applies the current sort column and direction, defaulting to column 0 ascending when the
    ''' grid has none. The resolved choice is kept in _sortingColumn and _sortDirection. It does
    ''' nothing while a cell is being edited so an open editor is not disturbed. A failing Sort is
    ''' silently ignored.
    ''' </summary>
    Private Sub pDoSort()
        If Not frmEventStatusListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            _sortingColumn = Me.frmEventStatusListDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = Me.frmEventStatusListDatagrid.dgvShowInfo.SortOrder

            If _sortingColumn Is Nothing Then
                _sortingColumn = Me.frmEventStatusListDatagrid.dgvShowInfo.Columns(0)
            End If

            If _sortDirection = SortOrder.None Then
                _sortDirection = SortOrder.Ascending
            End If

            ' Converts the grid's SortOrder into the ListSortDirection that Sort expects;
            ' Descending maps across, and anything else becomes Ascending.
            Dim sortDirection As ComponentModel.ListSortDirection
            If _sortDirection = SortOrder.Descending Then
                sortDirection = ComponentModel.ListSortDirection.Descending
            Else
                sortDirection = ComponentModel.ListSortDirection.Ascending
            End If

            Try
                Me.frmEventStatusListDatagrid.dgvShowInfo.Sort(_sortingColumn, sortDirection)
            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Marks the list as stale. When resetAddRow is set it also recreates the entry row if it is
    ''' missing and then resets its values, in that order, because pClearAddRow works on row 0 and
    ''' needs it to exist.
    ''' </summary>
    Public Sub pNeedDataRefresh(Optional resetAddRow As Boolean = False)
        If resetAddRow Then
            pAddRowAdd()
            pClearAddRow()
        End If
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' State mode: the whole grid becomes read-only before the refresh is requested, so no cell can
    ''' enter editing.
    ''' </summary>
    Public Sub pRequestEventStateList(isVA As Boolean)
        Me.frmEventStatusListDatagrid.dgvShowInfo.ReadOnly = True
        pNeedDataRefresh()
        pRaiseStartEventManagement(isVA)
    End Sub

    ''' <summary>
    ''' Configuration mode: the grid is unlocked and then re-locked per column. ID, UID, INUSE and
    ''' LAST stay read-only. ISVA and EVAC are editable only in VA mode. CIN, COUT and ACTIONS are
    ''' left editable so a begin-edit can be caught and redirected to the editors.
    ''' </summary>
    Public Sub pRequestEventConfigList(isVA As Boolean)
        With Me.frmEventStatusListDatagrid.dgvShowInfo
            .ReadOnly = False
            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.UID).ReadOnly = True
            .Columns(COLS.NAME).ReadOnly = False
            .Columns(COLS.DESC).ReadOnly = False
            .Columns(COLS.STATUS).ReadOnly = False

            .Columns(COLS.ISVA).ReadOnly = Not isVA
            .Columns(COLS.EVAC).ReadOnly = Not isVA

            .Columns(COLS.CIN).ReadOnly = False
            .Columns(COLS.COUT).ReadOnly = False
            .Columns(COLS.ACTIONS).ReadOnly = False
            .Columns(COLS.PRIO).ReadOnly = False
            .Columns(COLS.STACK).ReadOnly = False
            .Columns(COLS.TIMEOUT).ReadOnly = False
            .Columns(COLS.OVERRIDE).ReadOnly = False
            .Columns(COLS.INUSE).ReadOnly = True
            .Columns(COLS.LAST).ReadOnly = True
        End With

        pNeedDataRefresh()
        pRaiseStartEventManagement(isVA)
    End Sub

    ''' <summary>
    ''' Inserts or updates one list row keyed by the two-digit ID text, e.g. id 5 becomes "05". An
    ''' existing row is updated in place, which keeps its position and its custom cells; a missing
    ''' one is built, filled and appended. pDataRefreshed later removes rows that were not reported.
    ''' </summary>
    Public Sub pAddEventStateListEntry(id As Byte,
                                       uiid As Byte,
                                       name As String,
                                       description As String,
                                       status As Boolean,
                                       prio As Byte,
                                       stackable As Boolean,
                                       [override] As String,
                                       timeout As String,
                                       last As String,
                                       ev As Object,
                                       inuse As Boolean,
                                       isVa As Boolean,
                                       isEvac As Boolean,
                                       cIn As String,
                                       cOut As String,
                                       actions As String)
        Dim myRow As DataGridViewRow = Nothing
        Dim newRow As Boolean = True
        Dim cellId As String = id.ToString("00")
        frmEventsPanel.SuspendLayout()
        ' Linear search comparing the ID cell with the formatted text, so the "00" format here
        ' must match how IDs were written earlier.
        For Each _row As DataGridViewRow In Me.frmEventStatusListDatagrid.dgvShowInfo.Rows
            With _row
                If (.Cells(COLS.ID).Value = cellId) Then
                    myRow = _row
                    newRow = False
                    Exit For
                End If
            End With
        Next

        If newRow Then
            myRow = New DataGridViewRow

            ' CreateCells gives one cell per column from the column templates; the following lines
            ' replace some of them with specialised cells, and only for new rows.
            myRow.CreateCells(Me.frmEventStatusListDatagrid.dgvShowInfo)

            myRow.Cells(COLS.STATUS) = New DataGridViewCheckBoxCell
            CType(myRow.Cells(COLS.STATUS), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup

            myRow.Cells(COLS.ISVA) = New DataGridViewCheckBoxCell
            CType(myRow.Cells(COLS.ISVA), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup

            myRow.Cells(COLS.EVAC) = New DataGridViewCheckBoxCell
            CType(myRow.Cells(COLS.EVAC), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup

            myRow.Cells(COLS.STACK) = New DataGridViewCheckBoxCell
            CType(myRow.Cells(COLS.STACK), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup

            myRow.Cells(COLS.INUSE) = New DataGridViewCheckBoxCell
            CType(myRow.Cells(COLS.INUSE), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup

            ' The override cell is a combo box over COMBO_OPS_EVENT_OVERRIDE; the value assigned
            ' later is expected to be one of those options.
            myRow.Cells(COLS.OVERRIDE) = New clsCustomComboBoxDGVCell(COMBO_OPS_EVENT_OVERRIDE, 0)

            myRow.Cells(COLS.TIMEOUT) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeMS, True)
            myRow.Cells(COLS.PRIO) = New NumericUpDownCell(1, 99, 0, 1, 50, "")

        End If

        'id
        With myRow
            ' The ID Tag keeps the event object so later edits can send it back with
            ' raiseAddEvent.
            .Cells(COLS.ID).Value = cellId
            .Cells(COLS.ID).Tag = ev

            ' UID is shown only for Evac entries, otherwise it is left empty.
            If isEvac Then
                .Cells(COLS.UID).Value = uiid.ToString("00")
            Else
                .Cells(COLS.UID).Value = String.Empty
            End If

            'nombre
            .Cells(COLS.NAME).Value = name

            'descripcion
            .Cells(COLS.DESC).Value = description

            'is active
            .Cells(COLS.STATUS).Value = status

            'is Va
            .Cells(COLS.ISVA).Value = isVa

            'is Evac
            .Cells(COLS.EVAC).Value = isEvac

            'conditions input
            .Cells(COLS.CIN).Value = cIn

            'conditions output
            .Cells(COLS.COUT).Value = cOut

            'actions
            .Cells(COLS.ACTIONS).Value = actions

            'prioridad
            .Cells(COLS.PRIO).Value = prio.ToString

            'apilable
            .Cells(COLS.STACK).Value = stackable

            'override
            .Cells(COLS.OVERRIDE).Value = [override]

            'inuse
            myRow.Cells(COLS.INUSE).Value = inuse

            'timeout
            .Cells(COLS.TIMEOUT).Value = timeout

            'last execution
            .Cells(COLS.LAST).Value = last

            ' Disabled events are drawn in grey. pUpdateEventsStatus later overwrites this colour
            ' for every row.
            If status Then
                .DefaultCellStyle.ForeColor = Color.Black
            Else
                .DefaultCellStyle.ForeColor = Color.Gray
            End If
        End With

        ' The row is locked only when the panel is in non-VA mode and the entry is a VA event; in
        ' VA mode every row stays editable.
        If _isVA = False And _isVA <> isVa Then
            myRow.ReadOnly = True
        Else
            myRow.ReadOnly = False
        End If

        ' Only new rows are added, through the template's own add method; existing rows were
        ' changed in place above.
        If newRow Then
            frmEventStatusListDatagrid.dgvShowInfoRowsAdd(myRow)
        End If

        frmEventsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Colours each list row from two ID arrays: green when the ID is in exe, orange-red when it is
    ''' only in active, black otherwise. For example, ID 3 in both arrays ends up green because exe
    ''' is checked first. Nothing arrays count as empty, which turns every row black.
    ''' </summary>
    Public Sub pUpdateEventsStatus(active As Byte(),
                                   exe As Byte())
        Dim statLine As Byte

        If active Is Nothing Then
            active = {}
        End If

        If exe Is Nothing Then
            exe = {}
        End If

        Dim eventColor As Color

        frmEventsPanel.SuspendLayout()
        For Each _row As DataGridViewRow In Me.frmEventStatusListDatagrid.dgvShowInfo.Rows
            eventColor = Color.Black

            ' CByte turns the zero-padded text into a number, e.g. "03" becomes 3, so it can be
            ' matched against the byte arrays.
            statLine = CByte(_row.Cells(COLS.ID).Value)
            If exe.Contains(statLine) Then
                eventColor = Color.Green
            ElseIf active.Contains(statLine) Then
                eventColor = Color.OrangeRed
            End If

            _row.DefaultCellStyle.ForeColor = eventColor
        Next
        frmEventsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Sets the mode and shows the panel. A change of VA mode resets the entry row. Configuration
    ''' mode expands the edit half, shows both toolbars, and locks or forces the VA and Evac flags
    ''' of the entry row. The matching list request is then issued, which marks the data as needing
    ''' refresh.
    ''' </summary>
    Public Sub pShowList(isVa As Boolean, isConfig As Boolean)
        frmEventsPanel.SuspendLayout()
        If _isVA <> isVa Then
            _isVA = isVa
            pClearAddRow()
        End If

        Me._isConfig = isConfig

        ' Si estamos en modo configuración, componemos la pantalla
        If Me._isConfig Then
            frmEventsPanel.Panel1Collapsed = False
            frmEventEditDatagrid.tsToolBar.Show()
            frmEventStatusListDatagrid.tsToolBar.Show()
            ' In configuration mode the entry row may set VA and Evac only when the panel is in VA
            ' mode.
            frmEventEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ISVA).ReadOnly = Not Me._isVA
            frmEventEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.EVAC).ReadOnly = Not Me._isVA

            ' In non-VA mode both flags of the entry row are forced to False, so a new event
            ' cannot be created as VA from this screen.
            If Not Me._isVA Then
                ' Si obligamos a no VA
                frmEventEditDatagrid.dgvShowInfo(COLS_EDIT.ISVA, 0).Value = False
                frmEventEditDatagrid.dgvShowInfo(COLS_EDIT.EVAC, 0).Value = False
            End If
        Else
            frmEventsPanel.Panel1Collapsed = True
            frmEventEditDatagrid.tsToolBar.Hide()
            frmEventStatusListDatagrid.tsToolBar.Hide()
        End If

        If Me._isConfig Then
            pRequestEventConfigList(Me._isVA)
        Else
            pRequestEventStateList(Me._isVA)
        End If

        ' Clearing the selection leaves the row buttons in their disabled state until the user
        ' picks a row.
        frmEventStatusListDatagrid.dgvShowInfo.ClearSelection()
        Me.frmEventsPanel.Show()
        ' Resizing is called explicitly because showing the panel does not raise its Resize event
        ' when the size has not changed.
        Me.hFrmEventsPanelResize()

        ' The main form's event edit toolbar is enabled according to the system control status.
        clsNEOcGUI.frmMain.viewProps.tsEventEditMode.pEnableToolbar(General.Sistema.SysStatus.SysCtrlActive)

        frmEventsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Hides the panel and raises the stop of event management, the counterpart of the start raised
    ''' by the list requests.
    ''' </summary>
    Public Sub pHideList()
        Me.frmEventsPanel.Hide()
        pRaiseStopEventManagement()
    End Sub

    ''' <summary>
    ''' Removes every list row through the template, then records the grid's sort state; a cleared
    ''' grid may report no sort column, and pDoSort falls back to column 0 in that case.
    ''' </summary>
    Public Sub pClearList()
        frmEventStatusListDatagrid.dgvShowInfoRowsClear()

        Me._sortingColumn = Me.frmEventStatusListDatagrid.dgvShowInfo.SortedColumn
        Me._sortDirection = Me.frmEventStatusListDatagrid.dgvShowInfo.SortOrder

    End Sub

    ''' <summary>
    ''' Reports the list grid's visibility, not the outer panel's.
    ''' </summary>
    Public Function fbIsVisible() As Boolean

        Return Me.frmEventStatusListDatagrid.Visible

    End Function

    ''' <summary>
    ''' Opens a new editor only for the conditions and actions types; any other type string is
    ''' ignored. Each call replaces the reference to any previous editor, which Dispose would then
    ''' no longer reach.
    ''' </summary>
    Public Sub pOpenEventEditor(id As String, type As String, ev As Object, args As Object())
        Select Case type
            Case My.Resources.StringResources.Condiciones,
                 My.Resources.StringResources.Acciones
                Me.frmEventEditor = New clsFormEventEditor(id, type, ev, args, _isVA)

                Me.frmEventEditor.pShow()


        End Select
    End Sub

    ''' <summary>
    ''' Requires an editor to have been opened first; with no editor the call fails.
    ''' </summary>
    Public Sub pCloseEventEditor()
        Me.frmEventEditor.pWindowClose()
    End Sub

    ''' <summary>
    ''' Copies the result of the editor into the entry row, but only in configuration mode. Setting
    ''' the ID Tag is what allows pAddEvent to send the new event.
    ''' </summary>
    Public Sub pUpdateEditRowEvent(ev As Object, cIn As String, cOut As String, actions As String)
        If Me._isConfig Then
            Me.frmEventEditDatagrid.dgvShowInfo(COLS_EDIT.ID, 0).Tag = ev
            Me.frmEventEditDatagrid.dgvShowInfo(COLS_EDIT.CIN, 0).Value = cIn
            Me.frmEventEditDatagrid.dgvShowInfo(COLS_EDIT.COUT, 0).Value = cOut
            Me.frmEventEditDatagrid.dgvShowInfo(COLS_EDIT.ACTIONS, 0).Value = actions
        End If
    End Sub

    ''' <summary>
    ''' Answers for the list grid only; the edit grid's state is not considered.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        Return Me.frmEventStatusListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Re-runs pShowList with the current VA mode, so switching modes also issues a new list
    ''' request.
    ''' </summary>
    Public Sub pUpdateEditMode(isConfig As Boolean)
        pShowList(_isVA, isConfig)
    End Sub


#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' Writes a value only when the cell is not being edited, so a user's typing is not
    ''' overwritten, and only when it differs from the current value.
    ''' </summary>
    Private Sub pSetCellValue(c As DataGridViewCell, v As Object)
        If Not c.IsInEditMode Then
            If c.Value <> v Then
                c.Value = v
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the data as stale before raising the request, so pDataRefreshed accepts the reply that
    ''' follows.
    ''' </summary>
    Private Sub pRaiseStartEventManagement(isVA As Boolean)
        _needDataRefresh = True
        clsNEOcGUI.raiseStartEventManagement(isVA, My.Resources.StringResources.ActualizandoListaEventos)
    End Sub

    Private Sub pRaiseStopEventManagement()
        clsNEOcGUI.raiseStopEventManagement()
    End Sub

    ''' <summary>
    ''' Creates the entry row only when the edit grid is empty, so repeated calls never add a second
    ''' row. The row is frozen at index 0 with the add colour. Its ID Tag starts as Nothing, which
    ''' blocks pAddEvent until conditions have been supplied.
    ''' </summary>
    Private Sub pAddRowAdd()
        If Me.frmEventEditDatagrid.dgvShowInfo.Rows.Count = 0 Then
            Dim myRow = New DataGridViewRow

            myRow.CreateCells(Me.frmEventEditDatagrid.dgvShowInfo)
            myRow.Frozen = True

            'id
            myRow.Cells(COLS_EDIT.ID).Tag = Nothing

            'nombre
            myRow.Cells(COLS_EDIT.NAME).Value = Nothing

            'descripcion
            myRow.Cells(COLS_EDIT.DESC).Value = Nothing

            'is active
            myRow.Cells(COLS_EDIT.STATUS) = New DataGridViewCheckBoxCell
            CType(myRow.Cells(COLS_EDIT.STATUS), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            myRow.Cells(COLS_EDIT.STATUS).Value = False

            'is Va
            myRow.Cells(COLS_EDIT.ISVA) = New DataGridViewCheckBoxCell
            CType(myRow.Cells(COLS_EDIT.ISVA), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            ' In VA mode a new event starts flagged as VA.
            myRow.Cells(COLS_EDIT.ISVA).Value = Me._isVA

            'is Evac
            myRow.Cells(COLS_EDIT.EVAC) = New DataGridViewCheckBoxCell
            CType(myRow.Cells(COLS_EDIT.EVAC), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            myRow.Cells(COLS_EDIT.EVAC).Value = False


            'apilable
            myRow.Cells(COLS_EDIT.STACK) = New DataGridViewCheckBoxCell
            CType(myRow.Cells(COLS_EDIT.STACK), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            myRow.Cells(COLS_EDIT.STACK).Value = False

            'override
            myRow.Cells(COLS_EDIT.OVERRIDE) = New clsCustomComboBoxDGVCell(COMBO_OPS_EVENT_OVERRIDE, 1)
            'timeout
            myRow.Cells(COLS_EDIT.TIMEOUT) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeMS, True)
            myRow.Cells(COLS_EDIT.TIMEOUT).Value = "00:00"

            'prioridad
            myRow.Cells(COLS_EDIT.PRIO) = New NumericUpDownCell(1, 99, 0, 1, 1, "")
            ' The starting priority depends on the mode: 10 in VA mode, 50 otherwise. pClearAddRow
            ' uses the same rule.
            If Me._isVA Then
                myRow.Cells(COLS_EDIT.PRIO).Value = 10
            Else
                myRow.Cells(COLS_EDIT.PRIO).Value = 50
            End If

            myRow.DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)

            Me.frmEventEditDatagrid.dgvShowInfo.Rows.Insert(0, myRow)
            ' Records on the template that an entry row is present.
            Me.frmEventEditDatagrid.rowAddPresent = True
            Me.frmEventEditDatagrid.dgvShowInfo.ClearSelection()

        End If

    End Sub

    ''' <summary>
    ''' Resets the entry row (row 0) to its blank values. Unlike pAddRowAdd, it sets the VA flag to
    ''' False even in VA mode. Any exception, including a missing row 0, is swallowed and the row is
    ''' left as it was.
    ''' </summary>
    Private Sub pClearAddRow()
        Try
            With Me.frmEventEditDatagrid.dgvShowInfo.Rows(0)

                'id
                .Cells(COLS_EDIT.ID).Value = ""
                .Cells(COLS_EDIT.ID).Tag = Nothing

                'nombre
                .Cells(COLS_EDIT.NAME).Value = Nothing

                'descripcion
                .Cells(COLS_EDIT.DESC).Value = Nothing

                'is active
                .Cells(COLS_EDIT.STATUS).Value = False

                'is Va
                .Cells(COLS_EDIT.ISVA).Value = False

                'is Evac
                .Cells(COLS_EDIT.EVAC).Value = False

                'conditions input
                .Cells(COLS_EDIT.CIN).Value = ""

                'conditions output
                .Cells(COLS_EDIT.COUT).Value = ""

                'actions
                .Cells(COLS_EDIT.ACTIONS).Value = ""
                'apilable
                .Cells(COLS_EDIT.STACK).Value = False

                'override
                .Cells(COLS_EDIT.OVERRIDE).Value = COMBO_OPS_EVENT_OVERRIDE(0)

                'timeout
                .Cells(COLS_EDIT.TIMEOUT).Value = "00:00"

                'prioridad
                If Me._isVA Then
                    .Cells(COLS_EDIT.PRIO).Value = 10
                Else
                    .Cells(COLS_EDIT.PRIO).Value = 50
                End If

            End With
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sends the entry row as an add or replace request. EndEdit commits any open cell first so the
    ''' values read are the ones on screen. The action is "0" for a new event, or the selected row's
    ''' ID text such as "07" when replacing. Replace needs exactly one selected row. Any exception
    ''' is swallowed.
    ''' </summary>
    Private Sub pAddEvent(sender As Object, e As EventArgs)
        Try
            Me.frmEventEditDatagrid.dgvShowInfo.EndEdit()

            Dim action As String = String.Empty

            If CType(sender, ToolStripButton).Equals(Me.btnAddEvent) Then
                'Si es un nuevo evento
                action = "0"

            ElseIf CType(sender, ToolStripButton).Equals(Me.btnReplaceEvent) Then
                'Si es una modificación de evento
                If Me.frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                    action = CType(Me.frmEventStatusListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value, String)
                Else
                    Exit Sub
                End If
            Else
                'Si no es una opción reconocida, no continuamos
                Exit Sub
            End If

            With frmEventEditDatagrid.dgvShowInfo.Rows(0)
                ' Without an event object in the hidden ID Tag, no request is sent and a warning
                ' dialog appears instead.
                If Not (.Cells(COLS_EDIT.ID).Tag Is Nothing) Then
                    'Comprobamos los valores del control y lanzamos la petición
                    clsNEOcGUI.raiseAddEvent(action,
                                             CStr(.Cells(COLS_EDIT.NAME).Value),
                                             CType(.Cells(COLS_EDIT.DESC).Value, String),
                                             CBool(.Cells(COLS_EDIT.STATUS).Value),
                                             CStr(.Cells(COLS_EDIT.PRIO).Value),
                                             CStr(.Cells(COLS_EDIT.OVERRIDE).Value),
                                             CBool(.Cells(COLS_EDIT.STACK).Value),
                                             CStr(.Cells(COLS_EDIT.TIMEOUT).Value),
                                             CBool(.Cells(COLS_EDIT.ISVA).Value),
                                             CBool(.Cells(COLS_EDIT.EVAC).Value),
                                             .Cells(COLS_EDIT.ID).Tag)

                Else
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorEventosCondicionEntrada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                End If
            End With

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Flashes the entry row twice between the selected and add colours. Refresh forces each
    ''' repaint because Sleep blocks the UI thread and no paint messages are processed; the four
    ''' pauses freeze the interface for about 400 ms.
    ''' </summary>
    Private Sub pRowBlink()
        Try
            frmEventEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED, Color)
            frmEventEditDatagrid.dgvShowInfo.Refresh()
            Threading.Thread.Sleep(100)
            frmEventEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
            frmEventEditDatagrid.dgvShowInfo.Refresh()
            Threading.Thread.Sleep(100)
            frmEventEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED, Color)
            frmEventEditDatagrid.dgvShowInfo.Refresh()
            Threading.Thread.Sleep(100)
            frmEventEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
            frmEventEditDatagrid.dgvShowInfo.Refresh()
            Threading.Thread.Sleep(100)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Double-clicking a data cell enters editing with its text selected; header clicks (row -1)
    ''' are ignored. Read-only cells do not enter editing.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            ' Fila de entrada de eventos
            sender.BeginEdit(True)

        End If
    End Sub

    ''' <summary>
    ''' In configuration mode, trying to edit CIN or COUT clicks the conditions button, and trying
    ''' to edit ACTIONS clicks the actions button. The edit is cancelled, so these texts only change
    ''' through the editors. Either way the cell's current value is stored for pCellEndEdit to
    ''' compare against.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        If Me._isConfig Then
            If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmEventStatusListDatagrid.dgvShowInfo) Then
                If sender.currentcell.columnindex = COLS.CIN Then
                    btnEditSelectedEventConditions.PerformClick()
                    e.Cancel = True
                ElseIf sender.currentcell.columnindex = COLS.COUT Then
                    btnEditSelectedEventConditions.PerformClick()
                    e.Cancel = True
                ElseIf sender.currentcell.columnindex = COLS.ACTIONS Then
                    btnEditSelectedEventActions.PerformClick()
                    e.Cancel = True
                End If
            ElseIf CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmEventEditDatagrid.dgvShowInfo) Then
                If sender.currentcell.columnindex = COLS_EDIT.CIN Then
                    btnEditNewEventConditions.PerformClick()
                    e.Cancel = True
                ElseIf sender.currentcell.columnindex = COLS_EDIT.COUT Then
                    btnEditNewEventConditions.PerformClick()
                    e.Cancel = True
                ElseIf sender.currentcell.columnindex = COLS_EDIT.ACTIONS Then
                    btnEditNewEventActions.PerformClick()
                    e.Cancel = True
                End If
            End If
        End If

        ' Runs even when the edit was cancelled above.
        Me._oldCellVal = sender(e.ColumnIndex, e.RowIndex).Value

    End Sub

    ''' <summary>
    ''' Reacts only when the committed value differs from the one saved at begin-edit. In the entry
    ''' row it keeps the VA and Evac flags consistent and sends nothing. In an editable list grid it
    ''' sends one request describing the changed row.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Dim auxRow As DataGridViewRow = sender.Rows(e.RowIndex)

        If Me._oldCellVal <> sender(e.ColumnIndex, e.RowIndex).Value Then
            If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmEventEditDatagrid.dgvShowInfo) Then
                ' Unchecking VA also unchecks Evac, and checking Evac also checks VA, so an entry
                ' row never has Evac without VA.
                If e.ColumnIndex = COLS_EDIT.ISVA Then
                    If CBool(Me._oldCellVal) Then
                        sender(COLS_EDIT.EVAC, e.RowIndex).Value = False
                    End If
                ElseIf e.ColumnIndex = COLS_EDIT.EVAC Then
                    If Not Me._oldCellVal Then
                        sender(COLS_EDIT.ISVA, e.RowIndex).Value = True
                    End If
                End If

                ' Entry-row edits end here; they are sent only by pAddEvent.
                Exit Sub

            End If

            If Not sender.ReadOnly Then
                If e.RowIndex >= 0 Then
                    If sender(e.ColumnIndex, e.RowIndex).Value <> Me._oldCellVal Then
                        ' A change of the enabled flag sends only the ID and the flag as text
                        ' ("True" or "False"); every other column sends the whole row through
                        ' raiseAddEvent.
                        If e.ColumnIndex = COLS.STATUS Then
                            clsNEOcGUI.raiseEnableEvent(CStr(auxRow.Cells(COLS.ID).Value),
                                             CStr(auxRow.Cells(COLS.STATUS).Value))
                        ElseIf e.ColumnIndex = COLS.ISVA Then
                            ' A VA change always sends Evac as False, preserving the rule that
                            ' Evac needs VA.
                            clsNEOcGUI.raiseAddEvent(CStr(auxRow.Cells(COLS.ID).Value),
                                             CType(auxRow.Cells(COLS.NAME).Value, String),
                                             CType(auxRow.Cells(COLS.DESC).Value, String),
                                             CBool(auxRow.Cells(COLS.STATUS).Value),
                                             CStr(auxRow.Cells(COLS.PRIO).Value),
                                             CStr(auxRow.Cells(COLS.OVERRIDE).Value),
                                             CBool(auxRow.Cells(COLS.STACK).Value),
                                             CStr(auxRow.Cells(COLS.TIMEOUT).Value),
                                             CBool(auxRow.Cells(COLS.ISVA).Value),
                                             False,
                                             auxRow.Cells(COLS.ID).Tag)
                        ElseIf e.ColumnIndex = COLS.EVAC Then
                            ' Checking Evac sends both VA and Evac as True; unchecking it sends VA
                            ' as displayed and Evac as False.
                            If auxRow.Cells(COLS.EVAC).Value Then
                                clsNEOcGUI.raiseAddEvent(CStr(auxRow.Cells(COLS.ID).Value),
                                                 CType(auxRow.Cells(COLS.NAME).Value, String),
                                                 CType(auxRow.Cells(COLS.DESC).Value, String),
                                                 CBool(auxRow.Cells(COLS.STATUS).Value),
                                                 CStr(auxRow.Cells(COLS.PRIO).Value),
                                                 CStr(auxRow.Cells(COLS.OVERRIDE).Value),
                                                 CBool(auxRow.Cells(COLS.STACK).Value),
                                                 CStr(auxRow.Cells(COLS.TIMEOUT).Value),
                                                 True,
                                                 True,
                                                 auxRow.Cells(COLS.ID).Tag)
                            Else
                                clsNEOcGUI.raiseAddEvent(CStr(auxRow.Cells(COLS.ID).Value),
                                                 CType(auxRow.Cells(COLS.NAME).Value, String),
                                                 CType(auxRow.Cells(COLS.DESC).Value, String),
                                                 CBool(auxRow.Cells(COLS.STATUS).Value),
                                                 CStr(auxRow.Cells(COLS.PRIO).Value),
                                                 CStr(auxRow.Cells(COLS.OVERRIDE).Value),
                                                 CBool(auxRow.Cells(COLS.STACK).Value),
                                                 CStr(auxRow.Cells(COLS.TIMEOUT).Value),
                                                 CBool(auxRow.Cells(COLS.ISVA).Value),
                                                 False,
                                                 auxRow.Cells(COLS.ID).Tag)
                            End If

                        Else
                            clsNEOcGUI.raiseAddEvent(CStr(auxRow.Cells(COLS.ID).Value),
                                                 CType(auxRow.Cells(COLS.NAME).Value, String),
                                                 CType(auxRow.Cells(COLS.DESC).Value, String),
                                                 CBool(auxRow.Cells(COLS.STATUS).Value),
                                                 CStr(auxRow.Cells(COLS.PRIO).Value),
                                                 CStr(auxRow.Cells(COLS.OVERRIDE).Value),
                                                 CBool(auxRow.Cells(COLS.STACK).Value),
                                                 CStr(auxRow.Cells(COLS.TIMEOUT).Value),
                                                 CBool(auxRow.Cells(COLS.ISVA).Value),
                                                 CBool(auxRow.Cells(COLS.EVAC).Value),
                                                 auxRow.Cells(COLS.ID).Tag)

                        End If
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' The edit grid is marked handled without a result, so its row is never reordered. In the
    ''' list, the ID column compares numerically so width does not matter: "100" against "99" gives
    ''' 1, where text comparison would put "100" first. Other columns use the grid's default
    ''' comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmEventEditDatagrid.dgvShowInfo) Then
            e.Handled = True
        Else
            If e.Column.Index = COLS.ID Then
                Dim cellVal1 As Integer = sender(COLS.ID, e.RowIndex1).Value
                Dim cellVal2 As Integer = sender(COLS.ID, e.RowIndex2).Value

                If cellVal1 > cellVal2 Then
                    e.SortResult = 1
                ElseIf cellVal2 > cellVal1 Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If

                e.Handled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' The static flag stops re-entry, because EndEdit and ClearSelection can raise selection
    ''' changes themselves. Any selection in the edit grid is cleared at once. For the list, it
    ''' stores the single selected row index (or -1) and sets the row buttons. Exactly one row
    ''' enables everything when the mode's permission allows it. Several rows allow only delete and
    ''' enable/disable. None disables all.
    ''' </summary>
    Private Sub pSelectionChanged(sender As Object, e As EventArgs)
        Static re As Boolean = False
        If Not re Then
            re = True

            sender.EndEdit

            If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmEventEditDatagrid.dgvShowInfo) Then
                sender.ClearSelection

                re = False
                Exit Sub
            End If


            If sender.SelectedRows.Count = 1 Then
                Me._selectedRow = sender.SelectedRows(0).Index
            Else
                Me._selectedRow = -1
            End If

            ' Habilitamos los botones
            If sender.SelectedRows.Count = 1 Then
                ' A row whose VA cell holds a String rather than a Boolean gets every button
                ' disabled.
                If sender.SelectedRows(0).Cells(COLS.ISVA).Value.GetType() Is GetType(String) Then
                    btnDuplicateSelectedEvent.Enabled = False
                    btnDeleteSelectedEvent.Enabled = False
                    btnEditSelectedEventActions.Enabled = False
                    btnEditSelectedEventConditions.Enabled = False
                    ddbEnableEvents.Enabled = False
                    btnReplaceEvent.Enabled = False

                ElseIf (Not Me._isVA) And
                       (clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf)) And
                       Not sender.SelectedRows(0).Cells(COLS.ISVA).Value Then

                    btnDuplicateSelectedEvent.Enabled = True
                    btnDeleteSelectedEvent.Enabled = True
                    btnEditSelectedEventActions.Enabled = True
                    btnEditSelectedEventConditions.Enabled = True
                    ddbEnableEvents.Enabled = True
                    btnReplaceEvent.Enabled = True
                ElseIf Me._isVA And (clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)) Then
                    btnDuplicateSelectedEvent.Enabled = True
                    btnDeleteSelectedEvent.Enabled = True
                    btnEditSelectedEventActions.Enabled = True
                    btnEditSelectedEventConditions.Enabled = True
                    ddbEnableEvents.Enabled = True
                    btnReplaceEvent.Enabled = True

                Else
                    btnDuplicateSelectedEvent.Enabled = False
                    btnDeleteSelectedEvent.Enabled = False
                    btnEditSelectedEventActions.Enabled = False
                    btnEditSelectedEventConditions.Enabled = False
                    ddbEnableEvents.Enabled = False
                    btnReplaceEvent.Enabled = False

                End If

            ElseIf sender.SelectedRows.Count > 1 Then
                ' With several rows selected only actions that apply to all of them stay
                ' available.
                btnDuplicateSelectedEvent.Enabled = False
                btnDeleteSelectedEvent.Enabled = True
                btnEditSelectedEventActions.Enabled = False
                btnEditSelectedEventConditions.Enabled = False
                ddbEnableEvents.Enabled = True
                btnReplaceEvent.Enabled = False

            Else
                btnDuplicateSelectedEvent.Enabled = False
                btnDeleteSelectedEvent.Enabled = False
                btnEditSelectedEventActions.Enabled = False
                btnEditSelectedEventConditions.Enabled = False
                ddbEnableEvents.Enabled = False
                btnReplaceEvent.Enabled = False

            End If

            re = False
        End If


    End Sub

    ''' <summary>
    ''' A value change in the entry row can change its height through row auto-sizing, so the split
    ''' panel layout is recomputed.
    ''' </summary>
    Private Sub pCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmEventEditDatagrid.dgvShowInfo) Then
            Me.hFrmEventsPanelResize()
        End If
    End Sub
#End Region


End Class

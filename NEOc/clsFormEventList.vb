

''' <summary>
''' Builds and drives a two-part event panel: a SplitContainer whose lower half lists events and
''' whose upper half holds one frozen row for composing a new event. Callers fill the list through
''' pAddEventStateListEntry, prune and re-sort it through pDataRefreshed once fbNeedDataRefresh
''' reports true, and recolor rows through pUpdateEventsStatus. pShowList switches between a
''' read-only state view and a config view, where cell edits, toolbar buttons and the enable
''' drop-down become clsNEOcGUI raise calls instead of changing data here. Handlers share the VA and
''' config flags, the refresh flag, the selected row index and the value a cell held before editing.
''' Column positions come from the COLS and COLS_EDIT enums, so columns must be added in enum order.
''' </summary>
Public Class clsFormEventList : Implements IDisposable
    ''' <summary>
    ''' Column indexes of the event list grid. Each value must equal the position at which the
    ''' constructor adds that column, because cells are read and written as Cells(COLS.X) by integer
    ''' index. Adding, removing or reordering a column means changing this enum and every Add call
    ''' in the same way.
    ''' </summary>
    Private Enum COLS
        ID
        UID
        NAME
        DESC
        STATUS
        ISVA
        EVAC
        CIN
        COUT
        ACTIONS
        PRIO
        STACK
        TIMEOUT
        OVERRIDE
        INUSE
        LAST
    End Enum
    ''' <summary>
    ''' Column indexes of the single-row new-event grid. The order matches COLS, but there is no
    ''' UID, INUSE or LAST, so from NAME onward every value is one lower than its COLS counterpart.
    ''' A COLS value must never be used on this grid, nor a COLS_EDIT value on the list.
    ''' </summary>
    Private Enum COLS_EDIT
        ID
        NAME
        DESC
        STATUS
        ISVA
        EVAC
        CIN
        COUT
        ACTIONS
        PRIO
        STACK
        TIMEOUT
        OVERRIDE
    End Enum

    ''' <summary>
    ''' Container for both grids, with the new-event grid in Panel1 on top and the list in Panel2
    ''' below. The owner must add this control to a form; the class only shows, hides and resizes
    ''' it.
    ''' </summary>
    Public frmEventsPanel As System.Windows.Forms.SplitContainer
    Public WithEvents frmEventStatusListDatagrid As clsFrmDatagridTemplate = Nothing
    Public WithEvents frmEventEditDatagrid As clsFrmDatagridTemplate = Nothing

    ''' <summary>
    ''' Holds only the most recently opened editor. It is used by fbEditorIsVisible,
    ''' pCloseEventEditor and Dispose.
    ''' </summary>
    Private frmEventEditor As clsFormEventEditor = Nothing
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts true and is set again by pNeedDataRefresh and pRaiseStartEventManagement.
    ''' pDataRefreshed clears it after pruning and sorting. While it is true, a click on a checkbox
    ''' cell does not start editing.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    ''' <summary>
    ''' Index of the single selected list row, or -1 when zero or several rows are selected.
    ''' pSelectionChanged keeps it current, and pDuplicateSelectedEventMouseClick reads it again
    ''' before copying.
    ''' </summary>
    Private _selectedRow As Integer = 0
    ''' <summary>
    ''' True when the panel runs in VA mode. It controls which list rows are read-only, which
    ''' columns of the new row can be edited, the default priority of the new row (10 rather than
    ''' 50) and which permission the toolbar buttons check.
    ''' </summary>
    Private _isVA As Boolean = False
    Private _isConfig As Boolean = False
    ''' <summary>
    ''' Set in pCellBeginEdit and compared in pCellEndEdit to tell whether an edit changed the cell,
    ''' and in which direction a checkbox moved.
    ''' </summary>
    Private _oldCellVal As Object = Nothing

    Private _sortingColumn As DataGridViewColumn
    ''' <summary>
    ''' Typed as Object because it receives the grid's SortOrder and is then compared with SortOrder
    ''' values through late binding.
    ''' </summary>
    Private _sortDirection As Object

    Private ACTION_ADD As String = My.Resources.StringResources.Añadir
    Private ACTION_DELETE As String = My.Resources.StringResources.Eliminar
    Private ACTION_EDIT As String = My.Resources.StringResources.Editar
    Private ACTION_DUP As String = My.Resources.StringResources.Duplicar
    Private ACTION_CONDITIONS As String = My.Resources.StringResources.Condiciones
    Private ACTION_ACTIONS As String = My.Resources.StringResources.Acciones

    Friend btnDuplicateSelectedEvent As ToolStripButton
    Friend btnDeleteSelectedEvent As ToolStripButton
    Friend btnEditSelectedEventConditions As ToolStripButton
    Friend btnEditSelectedEventActions As ToolStripButton
    Friend ddbEnableEvents As ToolStripDropDownButton
    Friend btnEditNewEventConditions As ToolStripButton
    Friend btnEditNewEventActions As ToolStripButton
    Friend btnAddEvent As ToolStripButton
    Friend btnReplaceEvent As ToolStripButton
    Friend btnClear As ToolStripButton

    ''' <summary>
    ''' Constructor para crear el formulario
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' A horizontal split with a fixed splitter. The user cannot drag it; hFrmEventsPanelResize
        ' sets SplitterDistance so the top panel fits the new-event grid exactly.
        frmEventsPanel = New System.Windows.Forms.SplitContainer
        frmEventsPanel.Dock = DockStyle.Fill
        frmEventsPanel.Orientation = Orientation.Horizontal
        frmEventsPanel.IsSplitterFixed = True
        AddHandler frmEventsPanel.Resize, AddressOf hFrmEventsPanelResize

        'Lista de estados de Eventos
        frmEventStatusListDatagrid = New clsFrmDatagridTemplate
        ' The grid template is a form shown as a child control, so TopLevel must be False before
        ' it can be placed in the SplitContainer panel.
        With frmEventStatusListDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Show()
            .lblTopBarTitle.Text = My.Resources.StringResources.Eventos
            .pnlTopBar.Height = 25

            .dgvShowInfo.EditMode = DataGridViewEditMode.EditOnKeystroke
            .dgvShowInfo.ShowEditingIcon = True
            .dgvShowInfo.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .dgvShowInfo.AllowUserToAddRows = False
            ' Starts read-only. pRequestEventConfigList lifts this and sets read-only column by
            ' column; pRequestEventStateList sets it again.
            .dgvShowInfo.ReadOnly = True
            .dgvShowInfo.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .dgvShowInfo.MultiSelect = True
            .dgvShowInfo.AllowUserToResizeColumns = True

            .dgvShowInfo.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Columns.Add with a name and a header appends at the end, so this call and every
            ' later one must follow the COLS order. The enum value is only passed as the column
            ' name, and Columns(COLS.ID) then finds the column by integer position.
            .dgvShowInfo.Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            With .dgvShowInfo.Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .dgvShowInfo.Columns.Add(COLS.UID, My.Resources.StringResources.Uid)
            With .dgvShowInfo.Columns(COLS.UID)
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

            .dgvShowInfo.Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .dgvShowInfo.Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 350
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' Limits typing in the name cell to 31 characters. The NAME column of the
                ' new-event grid uses the same limit, so a name duplicated from the list still
                ' fits.
                CType(frmEventStatusListDatagrid.dgvShowInfo.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
            End With

            .dgvShowInfo.Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
            With .dgvShowInfo.Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 350
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                CType(frmEventStatusListDatagrid.dgvShowInfo.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63
            End With

            ' Checkbox columns are built as objects and appended with Columns.Add(column). They
            ' take positions STATUS, ISVA and EVAC only because they are added right after DESC,
            ' in enum order.
            Dim chk_STATUS As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            chk_STATUS.HeaderText = My.Resources.StringResources.Habilitado
            chk_STATUS.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chk_STATUS.MinimumWidth = 100
            chk_STATUS.Width = 100
            chk_STATUS.FillWeight = 100
            chk_STATUS.SortMode = DataGridViewColumnSortMode.Automatic
            chk_STATUS.Resizable = DataGridViewTriState.False
            chk_STATUS.CellTemplate = New DataGridViewCheckBoxCell

            .dgvShowInfo.Columns.Add(chk_STATUS)

            Dim chk_ISVA As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            chk_ISVA.HeaderText = My.Resources.StringResources.VA
            chk_ISVA.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chk_ISVA.MinimumWidth = 60
            chk_ISVA.Width = 60
            chk_ISVA.FillWeight = 60
            chk_ISVA.SortMode = DataGridViewColumnSortMode.Automatic
            chk_ISVA.Resizable = DataGridViewTriState.False
            chk_ISVA.CellTemplate = New DataGridViewCheckBoxCell

            .dgvShowInfo.Columns.Add(chk_ISVA)

            Dim chk_EVAC As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            chk_EVAC.HeaderText = My.Resources.StringResources.Evac
            chk_EVAC.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chk_EVAC.MinimumWidth = 60
            chk_EVAC.Width = 60
            chk_EVAC.FillWeight = 60
            chk_EVAC.SortMode = DataGridViewColumnSortMode.Automatic
            chk_EVAC.Resizable = DataGridViewTriState.False
            chk_EVAC.CellTemplate = New DataGridViewCheckBoxCell

            .dgvShowInfo.Columns.Add(chk_EVAC)

            ' CIN, COUT and ACTIONS are read-only here. In config mode pRequestEventConfigList
            ' makes them writable so that a double click reaches pCellBeginEdit, which opens the
            ' editor and cancels the inline edit.
            .dgvShowInfo.Columns.Add(COLS.CIN, "I")
            With .dgvShowInfo.Columns(COLS.CIN)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .FillWeight = 35
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .dgvShowInfo.Columns.Add(COLS.COUT, "O")
            With .dgvShowInfo.Columns(COLS.COUT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .FillWeight = 35
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .dgvShowInfo.Columns.Add(COLS.ACTIONS, My.Resources.StringResources.Acciones)
            With .dgvShowInfo.Columns(COLS.ACTIONS)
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

            .dgvShowInfo.Columns.Add(COLS.PRIO, My.Resources.StringResources.Prioridad)
            With .dgvShowInfo.Columns(COLS.PRIO)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 80
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            Dim chk_stack As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            chk_stack.HeaderText = My.Resources.StringResources.Apilable
            chk_stack.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chk_stack.MinimumWidth = 100
            chk_stack.Width = 100
            chk_stack.FillWeight = 100
            chk_stack.SortMode = DataGridViewColumnSortMode.Automatic
            chk_stack.Resizable = DataGridViewTriState.False
            chk_stack.CellTemplate = New DataGridViewCheckBoxCell

            .dgvShowInfo.Columns.Add(chk_stack)

            .dgvShowInfo.Columns.Add(COLS.TIMEOUT, My.Resources.StringResources.Timeout)
            With .dgvShowInfo.Columns(COLS.TIMEOUT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 80
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .dgvShowInfo.Columns.Add(COLS.OVERRIDE, My.Resources.StringResources.Override)
            With .dgvShowInfo.Columns(COLS.OVERRIDE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            ' The in-use column stays read-only in both modes; pRequestEventConfigList sets it
            ' read-only again.
            Dim chk_inuse As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            chk_inuse.HeaderText = My.Resources.StringResources.EnUso
            chk_inuse.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chk_inuse.MinimumWidth = 55
            chk_inuse.Width = 55
            chk_inuse.FillWeight = 55
            chk_inuse.SortMode = DataGridViewColumnSortMode.Automatic
            chk_inuse.Resizable = DataGridViewTriState.False
            chk_inuse.CellTemplate = New DataGridViewCheckBoxCell
            chk_inuse.ReadOnly = True

            .dgvShowInfo.Columns.Add(chk_inuse)

            .dgvShowInfo.Columns.Add(COLS.LAST, My.Resources.StringResources.UltimaEjecucion)
            With .dgvShowInfo.Columns(COLS.LAST)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 150
                .FillWeight = 150
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' The same four handlers serve both grids. Each one checks which grid raised the event
            ' before it picks COLS or COLS_EDIT.
            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
            AddHandler .dgvShowInfo.CellValueChanged, AddressOf pCellValueChanged

            ' Only the list grid is wired to evSortCompare. pSortCompare checks the sender anyway
            ' and hands the edit grid a neutral result.
            AddHandler .evSortCompare, AddressOf pSortCompare
            AddHandler .evSelectionChanged, AddressOf pSelectionChanged


            ' All five list toolbar buttons start disabled. pSelectionChanged enables them
            ' according to how many rows are selected, the VA mode and the current profile's
            ' permissions.
            btnEditSelectedEventConditions = New ToolStripButton
            With btnEditSelectedEventConditions
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.EditarCondiciones & My.Resources.StringResources.PuntosSuspensivos
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf pEditSelectedEventConditionsMouseClick
            End With

            btnEditSelectedEventActions = New ToolStripButton
            With btnEditSelectedEventActions
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.EditarAcciones & My.Resources.StringResources.PuntosSuspensivos
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf pEditSelectedEventActionsMouseClick
            End With

            btnDeleteSelectedEvent = New ToolStripButton
            With btnDeleteSelectedEvent
                .Image = My.Resources.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.EliminarSeleccionado
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf pDeleteSelectedEventMouseClick
            End With

            ' The drop-down offers two items whose text comes from the Si and No resources.
            ' pEnableEventDropDownItemClick tells them apart by comparing the clicked item's text
            ' with the same resources, so the texts must stay the same.
            ddbEnableEvents = New ToolStripDropDownButton
            With ddbEnableEvents
                .Text = My.Resources.StringResources.Habilitar & My.Resources.StringResources.PuntosSuspensivos
                .ShowDropDownArrow = False
                .DropDownItems.Add(My.Resources.StringResources.Si, My.Resources.Resources.applyIcon)
                .DropDownItems.Add(My.Resources.StringResources.No, My.Resources.Resources.CancelIcon)
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Enabled = False
                .Margin = New Padding(3, 0, 3, 0)
                AddHandler .DropDownItemClicked, AddressOf pEnableEventDropDownItemClick
            End With

            btnDuplicateSelectedEvent = New ToolStripButton
            With btnDuplicateSelectedEvent
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.Duplicar
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf pDuplicateSelectedEventMouseClick
            End With

            ' The order of this array is the order in which the buttons appear on the list
            ' toolbar.
            .tsToolBar.Items.AddRange({btnEditSelectedEventConditions, btnEditSelectedEventActions, _
                                       ddbEnableEvents, btnDeleteSelectedEvent, btnDuplicateSelectedEvent})
            .tsToolBar.Show()
        End With

        'Tabla para introducir la Fila nueva. 
        frmEventEditDatagrid = New clsFrmDatagridTemplate
        ' Under Mono the scroll bar shows only after the grid's first layout; the splitter is set again then.
        AddHandler frmEventEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).Single().VisibleChanged, AddressOf hFrmEventsPanelResize
        ' Docked to the top of Panel1. Its height is computed in hFrmEventsPanelResize instead of
        ' being filled by docking.
        With frmEventEditDatagrid
            .TopLevel = False
            .Dock = DockStyle.Top
            .Show()
            .lblTopBarTitle.Text = My.Resources.StringResources.NuevoEvento
            .pnlTopBar.Height = 25

            .dgvShowInfo.EditMode = DataGridViewEditMode.EditOnKeystroke
            .dgvShowInfo.ShowEditingIcon = True
            .dgvShowInfo.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .dgvShowInfo.AllowUserToAddRows = False
            .dgvShowInfo.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            ' A single row and no multi-selection. pSelectionChanged also clears any selection on
            ' this grid, so the row is edited cell by cell and never shown as selected.
            .dgvShowInfo.MultiSelect = False
            .dgvShowInfo.AllowUserToResizeColumns = True
            .dgvShowInfo.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

            .dgvShowInfo.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .dgvShowInfo.Columns.Add(COLS_EDIT.ID, My.Resources.StringResources.Id)
            With .dgvShowInfo.Columns(COLS_EDIT.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' The hidden ID column of the new row is used only for its Tag, which holds the
                ' object passed to pUpdateEditRowEvent or copied by duplication. pAddEvent refuses
                ' to raise an add while that Tag is Nothing.
                .Visible = False
            End With

            .dgvShowInfo.Columns.Add(COLS_EDIT.NAME, My.Resources.StringResources.Nombre)
            With .dgvShowInfo.Columns(COLS_EDIT.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 350
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                CType(frmEventEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
            End With

            .dgvShowInfo.Columns.Add(COLS_EDIT.DESC, My.Resources.StringResources.Descripcion)
            With .dgvShowInfo.Columns(COLS_EDIT.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 350
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                CType(frmEventEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63
            End With

            Dim chk_STATUS As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            chk_STATUS.HeaderText = My.Resources.StringResources.Habilitado
            chk_STATUS.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chk_STATUS.MinimumWidth = 100
            chk_STATUS.Width = 100
            chk_STATUS.FillWeight = 100
            chk_STATUS.SortMode = DataGridViewColumnSortMode.Automatic
            chk_STATUS.Resizable = DataGridViewTriState.False
            chk_STATUS.CellTemplate = New DataGridViewCheckBoxCell

            .dgvShowInfo.Columns.Add(chk_STATUS)

            Dim chk_ISVA As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            chk_ISVA.HeaderText = My.Resources.StringResources.VA
            chk_ISVA.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chk_ISVA.MinimumWidth = 60
            chk_ISVA.Width = 60
            chk_ISVA.FillWeight = 60
            chk_ISVA.SortMode = DataGridViewColumnSortMode.Automatic
            chk_ISVA.Resizable = DataGridViewTriState.False
            chk_ISVA.CellTemplate = New DataGridViewCheckBoxCell

            .dgvShowInfo.Columns.Add(chk_ISVA)

            Dim chk_EVAC As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            chk_EVAC.HeaderText = My.Resources.StringResources.Evac
            chk_EVAC.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chk_EVAC.MinimumWidth = 60
            chk_EVAC.Width = 60
            chk_EVAC.FillWeight = 60
            chk_EVAC.SortMode = DataGridViewColumnSortMode.Automatic
            chk_EVAC.Resizable = DataGridViewTriState.False
            chk_EVAC.CellTemplate = New DataGridViewCheckBoxCell

            .dgvShowInfo.Columns.Add(chk_EVAC)

            ' Unlike the list, CIN, COUT and ACTIONS are not made read-only here. In config mode
            ' pCellBeginEdit turns an edit of these cells into opening the editor.
            .dgvShowInfo.Columns.Add(COLS_EDIT.CIN, "I")
            With .dgvShowInfo.Columns(COLS_EDIT.CIN)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .FillWeight = 35
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .dgvShowInfo.Columns.Add(COLS_EDIT.COUT, "O")
            With .dgvShowInfo.Columns(COLS_EDIT.COUT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .FillWeight = 35
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .dgvShowInfo.Columns.Add(COLS_EDIT.ACTIONS, My.Resources.StringResources.Acciones)
            With .dgvShowInfo.Columns(COLS_EDIT.ACTIONS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 150
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .dgvShowInfo.Columns.Add(COLS_EDIT.PRIO, My.Resources.StringResources.Prioridad)
            With .dgvShowInfo.Columns(COLS_EDIT.PRIO)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 80
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            Dim chk_stack As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            chk_stack.HeaderText = My.Resources.StringResources.Apilable
            chk_stack.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chk_stack.MinimumWidth = 100
            chk_stack.Width = 100
            chk_stack.FillWeight = 100
            chk_stack.SortMode = DataGridViewColumnSortMode.Automatic
            chk_stack.Resizable = DataGridViewTriState.False
            chk_stack.CellTemplate = New DataGridViewCheckBoxCell

            .dgvShowInfo.Columns.Add(chk_stack)

            .dgvShowInfo.Columns.Add(COLS_EDIT.TIMEOUT, My.Resources.StringResources.Timeout)
            With .dgvShowInfo.Columns(COLS_EDIT.TIMEOUT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 80
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            .dgvShowInfo.Columns.Add(COLS_EDIT.OVERRIDE, My.Resources.StringResources.Override)
            With .dgvShowInfo.Columns(COLS_EDIT.OVERRIDE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            ' Called only after every column exists, because CreateCells builds one cell per
            ' column of the grid. Called earlier, the row would have too few cells for the
            ' COLS_EDIT indexes.
            pAddRowAdd()

            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
            AddHandler .dgvShowInfo.CellValueChanged, AddressOf pCellValueChanged

            AddHandler .evSelectionChanged, AddressOf pSelectionChanged

            ' The new-row buttons are always enabled. They share their click handlers with the
            ' list buttons, and the handler decides from the sender which grid and row to read.
            btnEditNewEventConditions = New ToolStripButton
            With btnEditNewEventConditions
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.EditarCondiciones & My.Resources.StringResources.PuntosSuspensivos
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = True
                AddHandler .Click, AddressOf pEditSelectedEventConditionsMouseClick
            End With

            btnEditNewEventActions = New ToolStripButton
            With btnEditNewEventActions
                .Image = My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.EditarAcciones & My.Resources.StringResources.PuntosSuspensivos
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = True
                AddHandler .Click, AddressOf pEditSelectedEventActionsMouseClick
            End With

            btnAddEvent = New ToolStripButton
            With btnAddEvent
                .Image = My.Resources.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.Añadir
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = True
                AddHandler .Click, AddressOf pAddEvent
            End With

            ' Replace reuses pAddEvent; the handler sends the selected list row's ID instead of 0.
            ' The button starts hidden, and pSelectionChanged only changes its Enabled state.
            btnReplaceEvent = New ToolStripButton
            With btnReplaceEvent
                .Image = My.Resources.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.Reemplazar
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                .Visible = False
                AddHandler .Click, AddressOf pAddEvent
            End With

            btnClear = New ToolStripButton
            With btnClear
                .Image = My.Resources.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.Reset
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = True
                ' A lambda, since pClearAddRow takes no sender or event arguments.
                AddHandler .Click, Sub() pClearAddRow()
            End With

            ' The new-row toolbar stays hidden until pShowList is called in config mode.
            .tsToolBar.Items.AddRange({btnAddEvent, btnReplaceEvent, _
            btnEditNewEventConditions, btnEditNewEventActions, btnClear})
            .tsToolBar.Hide()
        End With

        frmEventsPanel.Panel2.Controls.Add(frmEventStatusListDatagrid)
        frmEventsPanel.Panel1.Controls.Add(frmEventEditDatagrid)
        ' The new-event half starts collapsed and the whole panel hidden. pShowList opens both in
        ' config mode.
        frmEventsPanel.Panel1Collapsed = True

        frmEventsPanel.Hide()
    End Sub

    ''' <summary>
    ''' Standard dispose pattern. The finalizer is suppressed because Dispose(True) has already
    ''' released the child forms and the panel.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The _disposed flag makes a second call do nothing. Child controls are disposed only when
    ''' called with disposing True, that is, from Dispose().
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                ' Liberar otros recursos administrados
                Me._disposed = True
                ' Liberar objetos
                frmEventStatusListDatagrid.Dispose()
                frmEventEditDatagrid.Dispose()
                frmEventsPanel.Dispose()
                ' The editor exists only after pOpenEventEditor has run, so it is checked for
                ' Nothing.
                If frmEventEditor IsNot Nothing Then frmEventEditor.Dispose()
            End If
        End If
    End Sub

#Region "Interface"

    ''' <summary>
    ''' Devuelve si el editor de Eventos es visible
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fbEditorIsVisible()
        ' Returns False until an editor has been opened; after that it reports the latest editor's
        ' own visibility.
        If Not frmEventEditor Is Nothing Then
            Return frmEventEditor.fbEditorIsVisible()
        End If
        Return False
    End Function

    ''' <summary>
    ''' Callers poll this to decide whether to rebuild the list with pAddEventStateListEntry and
    ''' then call pDataRefreshed.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean

        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Quita de la lista los eventos que ya no existen y vuelve a ordenarla
    ''' </summary>
    ''' <param name="evIdCol"></param>
    ''' <remarks></remarks>
    Public Sub pDataRefreshed(ByVal evIdCol As Collection)
        ' Does something only on the first call after the flag was raised. Later calls skip the
        ' pruning and the sort until pNeedDataRefresh or pRaiseStartEventManagement sets the flag
        ' again.
        frmEventsPanel.SuspendLayout()
        If _needDataRefresh Then
            _needDataRefresh = False
            If Not evIdCol Is Nothing Then
                If evIdCol.Count > 0 Then
                    ' Walks the rows backwards so that removing a row does not move the rows still
                    ' to be checked. Going forwards would skip the row after each removed one.
                    For evRowIdx As Integer = (frmEventStatusListDatagrid.dgvShowInfo.RowCount - 1) To 0 Step -1
                        Dim evRow As DataGridViewRow = frmEventStatusListDatagrid.dgvShowInfo.Rows(evRowIdx)
                        If Not evRow.Cells.Item(0).Value Is Nothing Then
                            ' The zero-padded ID text is turned into a number before the
                            ' Collection lookup, so "07" is looked up as 7. The ID collection must
                            ' therefore hold the unpadded numbers as keys.
                            If Not evIdCol.Contains(CInt(evRow.Cells.Item(0).Value.ToString)) Then
                                frmEventStatusListDatagrid.dgvShowInfo.Rows.Remove(evRow)
                            End If
                        End If
                    Next
                Else
                    ' An empty or missing ID collection means there are no events, so the whole
                    ' list is cleared instead of checked row by row.
                    pClearList()
                End If
            Else
                pClearList()
            End If
            pDoSort()
        End If

        frmEventsPanel.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Ejecuta el sort en el listado de eventos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub pDoSort()
        ' Does nothing while a cell is being edited, so the row being edited does not move under
        ' the user. The next refresh sorts again.
        If Not frmEventStatusListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            _sortingColumn = frmEventStatusListDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = frmEventStatusListDatagrid.dgvShowInfo.SortOrder

            ' With no sorted column, the list is sorted by ID, and with no direction it is sorted
            ' ascending. The first refresh therefore orders events by ID, and a sort the user
            ' chose by clicking a header is kept on later refreshes.
            If Not _sortingColumn Is Nothing Then
            Else
                _sortingColumn = frmEventStatusListDatagrid.dgvShowInfo.Columns(COLS.ID)
            End If
            If _sortDirection = SortOrder.None Then
                _sortDirection = SortOrder.Ascending
            End If

            Dim _direction As New System.ComponentModel.ListSortDirection
            If _sortDirection = SortOrder.Descending Then
                _direction = System.ComponentModel.ListSortDirection.Descending
            Else
                _direction = System.ComponentModel.ListSortDirection.Ascending
            End If

            ' Any exception from the sort is swallowed, and the list stays in its current order.
            Try
                frmEventStatusListDatagrid.dgvShowInfo.Sort(_sortingColumn, _direction)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Notifica que es necesario refrescar los datos
    ''' </summary>
    ''' <param name="resetAddRow">Resetea la última fila si viene a true</param>
    ''' <remarks></remarks>
    Public Sub pNeedDataRefresh(Optional ByVal resetAddRow As Boolean = False)
        ' Resetting recreates the new row when it is missing and clears it to its defaults.
        If resetAddRow Then
            pAddRowAdd()
            pClearAddRow()
        End If
        ' Only raises the flag. The list is pruned and sorted later, when the caller calls
        ' pDataRefreshed.
        _needDataRefresh = True


    End Sub

    ''' <summary>
    ''' Activa la lista de estados de eventos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pRequestEventStateList(ByVal isVA As Boolean)
        ' The state view makes the whole list read-only regardless of the per-column settings left
        ' by the config view.
        frmEventStatusListDatagrid.dgvShowInfo.ReadOnly = True
        pNeedDataRefresh(False)
        pRaiseStartEventManagement(isVA)

    End Sub

    ''' <summary>
    ''' Activa la lista de config. de eventos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pRequestEventConfigList(ByVal isVA As Boolean)
        With frmEventStatusListDatagrid.dgvShowInfo
            ' The grid-level flag is lifted first and every column is then set, so columns left
            ' writable or read-only by an earlier call are all reset.
            .ReadOnly = False
            'Solo se puede cambiar VA y evacuación si es VA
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
        ' Both request methods raise the refresh flag and then ask clsNEOcGUI to start event
        ' management with the VA flag and a progress text. The list is refilled through
        ' pAddEventStateListEntry in response.
        pNeedDataRefresh(False)
        pRaiseStartEventManagement(isVA)

    End Sub

    ''' <summary>
    ''' Añade una linea a la tabla de eventos
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="uiid"></param>
    ''' <param name="name"></param>
    ''' <param name="status"></param>
    ''' <param name="prio"></param>
    ''' <param name="stackable"></param>
    ''' <param name="timeOut"></param>
    ''' <param name="last"></param>
    ''' <remarks></remarks>
    Public Sub pAddEventStateListEntry(ByVal id As Byte, ByVal uiid As Byte, ByVal name As String, _
                                       ByVal description As String, _
                                       ByVal status As Boolean, ByVal prio As Byte, _
                                       ByVal stackable As Boolean, _
                                       ByVal override As String, ByVal timeout As String, _
                                       ByVal last As String, _
                                       ByVal ev As Object, ByVal inuse As Boolean, ByVal isVa As Boolean, _
                                       ByVal isEvac As Boolean, _
                                       ByVal cIn As String, ByVal cOut As String, ByVal actions As String)

        ' Inserts a row or updates one in place. The key is the ID as two-digit text, so a refresh
        ' does not duplicate rows and does not lose the sort order or the cell types.
        Dim targetRow As DataGridViewRow = Nothing
        Dim needAdd As Boolean = True
        ' Formats the ID with at least two digits, for example 7 becomes "07" and 123 stays "123".
        ' The same text is matched against the cells and shown.
        Dim idStr As String = id.ToString("00")
        frmEventsPanel.SuspendLayout()

        For Each row As DataGridViewRow In frmEventStatusListDatagrid.dgvShowInfo.Rows
            ' The row lookup compares text with text. A row whose ID was written some other way,
            ' such as "7", would not match and would be added again.
            If row.Cells.Item(COLS.ID).Value = idStr Then
                targetRow = row
                needAdd = False
                Exit For
            End If
        Next

        ' Only new rows get the special cells: the checkboxes, the override combo, the time cell
        ' and the numeric priority cell.
        If needAdd Then
            targetRow = New DataGridViewRow
            targetRow.CreateCells(frmEventStatusListDatagrid.dgvShowInfo)
            targetRow.Cells(COLS.STATUS) = New DataGridViewCheckBoxCell
            CType(targetRow.Cells(COLS.STATUS), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            targetRow.Cells(COLS.ISVA) = New DataGridViewCheckBoxCell
            CType(targetRow.Cells(COLS.ISVA), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            targetRow.Cells(COLS.EVAC) = New DataGridViewCheckBoxCell
            CType(targetRow.Cells(COLS.EVAC), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            targetRow.Cells(COLS.STACK) = New DataGridViewCheckBoxCell
            CType(targetRow.Cells(COLS.STACK), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            targetRow.Cells(COLS.INUSE) = New DataGridViewCheckBoxCell
            CType(targetRow.Cells(COLS.INUSE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            ' Override is a combo cell built from mdlMain.COMBO_OPS_EVENT_OVERRIDE. Timeout is a
            ' minutes-and-seconds calendar cell, and priority is a numeric up-down cell limited to
            ' 1 to 99.
            Dim cellTe As clsCustomComboBoxDGVCell = New clsCustomComboBoxDGVCell(mdlMain.COMBO_OPS_EVENT_OVERRIDE, 0)
            targetRow.Cells(COLS.OVERRIDE) = cellTe
            Dim cell2 As CalendarCell = New CalendarCell(CalendarCell.CalendarCellFormat.TimeMS, True)
            targetRow.Cells(COLS.TIMEOUT) = cell2
            Dim cellN As NumericUpDownCell = New NumericUpDownCell(1, 99, 0, 1, 50, "")
            targetRow.Cells(COLS.PRIO) = cellN

        End If
        With targetRow
            .Cells(COLS.ID).Value = idStr
            ' The object passed in is stored in the ID cell's Tag. The edit, duplicate and add
            ' calls later pass it back to clsNEOcGUI without looking inside it.
            .Cells(COLS.ID).Tag = ev
            ' The UID is shown only for evacuation events; for other events the cell is empty. For
            ' example, an evac event with uiid 3 shows "03".
            If isEvac Then
                .Cells(COLS.UID).Value = uiid.ToString("00")
            Else
                .Cells(COLS.UID).Value = String.Empty
            End If
            .Cells(COLS.NAME).Value = name
            .Cells(COLS.DESC).Value = description
            .Cells(COLS.STATUS).Value = status
            .Cells(COLS.ISVA).Value = isVa
            .Cells(COLS.EVAC).Value = isEvac
            .Cells(COLS.CIN).Value = cIn
            .Cells(COLS.COUT).Value = cOut
            .Cells(COLS.ACTIONS).Value = actions
            .Cells(COLS.PRIO).Value = prio.ToString()
            CType(.Cells(COLS.STACK), DataGridViewCheckBoxCell).Value = stackable
            .Cells(COLS.OVERRIDE).Value = override
            .Cells(COLS.INUSE).Value = inuse
            .Cells(COLS.TIMEOUT).Value = timeout
            .Cells(COLS.LAST).Value = last

            ' Disabled events are drawn gray and enabled ones black. pUpdateEventsStatus later
            ' overwrites this color for every row.
            If status Then
                .DefaultCellStyle.ForeColor = Color.Black
            Else
                .DefaultCellStyle.ForeColor = Color.Gray
            End If
        End With
        ' Not binds looser than =, so this reads as not VA mode and a VA flag different from the
        ' mode. A row is therefore read-only only when the panel is in PA mode and the event is a
        ' VA event, for example _isVA False with isVa True. In VA mode every row stays writable.
        If (Not _isVA) And (Not _isVA = isVa) Then
            targetRow.ReadOnly = True
        Else
            targetRow.ReadOnly = False
        End If

        If needAdd Then
            ' Only new rows are appended. Updated rows are already in the grid, so their values
            ' change in place.
            frmEventStatusListDatagrid.dgvShowInfoRowsAdd(targetRow)
        End If

        frmEventsPanel.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Actualiza que eventos están activos
    ''' </summary>
    ''' <param name="active"></param>
    ''' <remarks></remarks>
    Public Sub pUpdateEventsStatus(ByVal active() As Byte, ByVal exe() As Byte)
        ' A missing array is treated as empty, so every row falls back to black.
        If active Is Nothing Then active = {}
        If exe Is Nothing Then exe = {}

        frmEventsPanel.SuspendLayout()
        Dim evId As Byte
        Dim pColor As Color
        For Each targetRow As DataGridViewRow In frmEventStatusListDatagrid.dgvShowInfo.Rows
            pColor = Color.Black
            evId = CByte(targetRow.Cells(COLS.ID).Value)
            ' Executing takes precedence over active: an ID found in both arrays turns green, one
            ' found only in active turns orange-red, and any other is black. For example, with
            ' active {3,5} and exe {5}, row 05 turns green, row 03 orange-red and row 07 black.
            If exe.Contains(evId) Then
                pColor = Color.Green
            ElseIf active.Contains(evId) Then
                pColor = Color.OrangeRed
            End If
            targetRow.DefaultCellStyle.ForeColor = pColor
        Next
        frmEventsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Muestra el panel para configurar eventos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pShowList(ByVal isVa As Boolean, ByVal isConfig As Boolean)
        frmEventsPanel.SuspendLayout()
        ' When the VA mode changes, the new row is reset so that its VA checkbox and its default
        ' priority (10 in VA mode, 50 otherwise) follow the new mode.
        If _isVA <> isVa Then
            _isVA = isVa
            pClearAddRow()
        End If
        _isConfig = isConfig
        If _isConfig Then
            frmEventsPanel.Panel1Collapsed = False

            frmEventEditDatagrid.tsToolBar.Show()
            frmEventStatusListDatagrid.tsToolBar.Show()
            ' In config mode the VA and evacuation checkboxes of the new row can be edited only in
            ' VA mode. Outside VA mode they are also set to False, so a new event cannot be a VA
            ' or evacuation event.
            frmEventEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ISVA).ReadOnly = Not _isVA
            frmEventEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.EVAC).ReadOnly = Not _isVA
            If Not _isVA Then 'Si no estoy en VA, la nueva fila no puede crear eventos VA ni evacuación
                frmEventEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ISVA, 0).Value = False
                frmEventEditDatagrid.dgvShowInfo.Item(COLS_EDIT.EVAC, 0).Value = False
            End If
        Else
            frmEventsPanel.Panel1Collapsed = True
            frmEventEditDatagrid.tsToolBar.Hide()
            frmEventStatusListDatagrid.tsToolBar.Hide()

        End If

        ' The request methods run after the panels and toolbars are set, and they set the list's
        ' read-only state for this mode.
        If _isConfig Then
            pRequestEventConfigList(_isVA)
        Else
            pRequestEventStateList(_isVA)
        End If

        ' Clearing the selection raises selection change, which disables the list buttons until
        ' the user picks a row.
        frmEventStatusListDatagrid.dgvShowInfo.ClearSelection()
        frmEventsPanel.Show()

        ' Called after Show so the splitter is placed with the grid's real header and row heights.
        hFrmEventsPanelResize()
        clsNEOcGUI.frmMain.viewProps.tsEventEditMode.pEnableToolbar(NEOc.General.Sistema.SysStatus.SysCtrlActive)

        frmEventsPanel.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Oculta la lista de eventos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pHideList()
        ' Hiding the panel also asks clsNEOcGUI to stop event management. The list rows are left
        ' in place.
        frmEventsPanel.Hide()
        pRaiseStopEventManagement()
    End Sub

    ''' <summary>
    ''' Limpia el listado de evento
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pClearList()
        ' After clearing, the grid's current sorted column and order are recorded in the shared
        ' sort fields, which pDoSort reads again on its next run.
        frmEventStatusListDatagrid.dgvShowInfoRowsClear()

        _sortingColumn = frmEventStatusListDatagrid.dgvShowInfo.SortedColumn

        _sortDirection = frmEventStatusListDatagrid.dgvShowInfo.SortOrder
    End Sub

    ''' <summary>
    ''' Devuelve si el Listado de Eventos es visible
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fbIsVisible() As Boolean
        ' Reports the list form's own Visible flag, not that of frmEventsPanel. pShowList and
        ' pHideList show and hide the panel instead.
        Return frmEventStatusListDatagrid.Visible
    End Function

    ''' <summary>
    ''' Mostrar la Form de Editar Condiciones
    ''' </summary>
    ''' <param name="id">El Id del Evento</param>
    ''' <param name="type">Condiciones o Acciones</param>
    ''' <remarks></remarks>
    Public Sub pOpenEventEditor(ByVal id As String, ByVal type As String, ev As Object, ByVal args As Object())
        ' Only the Condiciones and Acciones resource texts open an editor; any other type text
        ' does nothing. Each call creates a new editor with the current VA mode and keeps it in
        ' frmEventEditor.
        Select Case type
            Case My.Resources.StringResources.Condiciones, My.Resources.StringResources.Acciones
                frmEventEditor = New clsFormEventEditor(id, type, ev, args, _isVA)
                frmEventEditor.pShow()
        End Select
    End Sub

    ''' <summary>
    ''' Cierra la ventana del editor.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pCloseEventEditor()
        ' Expects an editor to have been opened with pOpenEventEditor, since frmEventEditor is
        ' used without a check for Nothing.
        frmEventEditor.pWindowClose()
    End Sub

    ''' <summary>
    ''' Actualiza la fila de edición de evento
    ''' </summary>
    ''' <param name="ev"></param>
    ''' <param name="cIn"></param>
    ''' <param name="cOut"></param>
    ''' <param name="actions"></param>
    ''' <remarks></remarks>
    Public Sub pUpdateEditRowEvent(ByVal ev As Object, ByVal cIn As String, ByVal cOut As String, ByVal actions As String)
        ' Applies only in config mode, when the new row is shown. Storing the object in the hidden
        ' ID cell's Tag is what later allows pAddEvent to raise the add.
        If _isConfig Then

            frmEventEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ID, 0).Tag = ev
            frmEventEditDatagrid.dgvShowInfo.Item(COLS_EDIT.CIN, 0).Value = cIn
            frmEventEditDatagrid.dgvShowInfo.Item(COLS_EDIT.COUT, 0).Value = cOut
            frmEventEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ACTIONS, 0).Value = actions

        End If
    End Sub

    ''' <summary>
    ''' Devuelve si la Lista de Eventos está en modo edición
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fbIsInEditMode() As Boolean
        ' Covers only the list grid. A cell being edited in the new row does not make this true.
        Return frmEventStatusListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Actualizar el Modo Edición
    ''' </summary>
    ''' <param name="isConfig"></param>
    ''' <remarks></remarks>
    Public Sub pUpdateEditMode(ByVal isConfig As Boolean)
        ' Keeps the current VA mode and reruns pShowList, which also raises a new refresh request.
        pShowList(_isVA, isConfig)
    End Sub

#End Region

#Region "Privates"

    ''' <summary>
    ''' Cambia el valor de la celda SOLO SI ha cambiado
    ''' </summary>
    ''' <param name="c"></param>
    ''' <param name="v"></param>
    ''' <remarks></remarks>
    Private Sub pSetCellValue(c As DataGridViewCell, v As Object)
        ' The value is written only when the cell is not being edited, so text being typed is not
        ' replaced, and only when it differs, so an identical value does not raise
        ' CellValueChanged again.
        If Not c.IsInEditMode Then 'IMPORTANTISIMO, NO cambiar el valor si la edición está activada
            If c.Value <> v Then
                c.Value = v
            End If
        End If

    End Sub

    ''' <summary>
    ''' Arranca la gestión de eventos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub pRaiseStartEventManagement(ByVal isVA As Boolean)
        ' Raises the refresh flag before the request, so that pDataRefreshed prunes and sorts when
        ' the list has been refilled.
        _needDataRefresh = True
        clsNEOcGUI.raiseStartEventManagement(isVA, My.Resources.StringResources.ActualizandoListaEventos)
    End Sub
    ''' <summary>
    ''' Para la gestión de eventos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub pRaiseStopEventManagement()
        clsNEOcGUI.raiseStopEventManagement()
    End Sub

    ''' <summary>
    ''' Añadir la fila para añadir una nueva
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub pAddRowAdd()
        ' Adds the row only when the grid is empty. If the row is already there this does nothing;
        ' pNeedDataRefresh(True) then clears it with pClearAddRow.
        If frmEventEditDatagrid.dgvShowInfo.Rows.Count = 0 Then
            ' The row is frozen and colored with the add-row back color. Its special cells match
            ' the list's: checkboxes, the override combo, a time cell that starts at "00:00" and a
            ' priority cell limited to 1 to 99.
            Dim targetRow As New DataGridViewRow
            targetRow.CreateCells(frmEventEditDatagrid.dgvShowInfo)
            targetRow.Frozen = True
            targetRow.Cells(COLS_EDIT.ID).Tag = Nothing
            targetRow.Cells(COLS_EDIT.NAME).Value = Nothing
            targetRow.Cells(COLS_EDIT.DESC).Value = Nothing
            targetRow.Cells(COLS_EDIT.STATUS) = New DataGridViewCheckBoxCell
            CType(targetRow.Cells(COLS_EDIT.STATUS), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            targetRow.Cells(COLS_EDIT.STATUS).Value = False
            targetRow.Cells(COLS_EDIT.ISVA) = New DataGridViewCheckBoxCell
            CType(targetRow.Cells(COLS_EDIT.ISVA), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            targetRow.Cells(COLS_EDIT.ISVA).Value = _isVA
            targetRow.Cells(COLS_EDIT.EVAC) = New DataGridViewCheckBoxCell
            CType(targetRow.Cells(COLS_EDIT.EVAC), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            targetRow.Cells(COLS_EDIT.EVAC).Value = False
            targetRow.Cells(COLS_EDIT.STACK) = New DataGridViewCheckBoxCell
            CType(targetRow.Cells(COLS_EDIT.STACK), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            targetRow.Cells(COLS_EDIT.STACK).Value = False
            targetRow.Cells(COLS_EDIT.OVERRIDE) = New clsCustomComboBoxDGVCell(mdlMain.COMBO_OPS_EVENT_OVERRIDE, 1)
            targetRow.Cells(COLS_EDIT.TIMEOUT) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeMS, True)
            targetRow.Cells(COLS_EDIT.TIMEOUT).Value = "00:00"
            targetRow.Cells(COLS_EDIT.PRIO) = New NumericUpDownCell(1, 99, 0, 1, 1, "")
            If _isVA Then
                targetRow.Cells(COLS_EDIT.PRIO).Value = 10
            Else
                targetRow.Cells(COLS_EDIT.PRIO).Value = 50
            End If
            targetRow.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
            frmEventEditDatagrid.dgvShowInfo.Rows.Insert(0, targetRow)
            ' Marks on the template that the grid now holds the add row.
            frmEventEditDatagrid.rowAddPresent = True
            frmEventEditDatagrid.dgvShowInfo.ClearSelection()
        End If
    End Sub

    Private Sub pClearAddRow()

        ' Resets every editable cell of the new row to its default, with priority 10 in VA mode
        ' and 50 otherwise. Clearing the ID Tag means pAddEvent again refuses to add until the
        ' editor supplies a new object. Any exception is swallowed, such as when there is no row
        ' yet.
        Try
            Dim targetRow As DataGridViewRow = frmEventEditDatagrid.dgvShowInfo.Rows(0)
            targetRow.Cells(COLS_EDIT.ID).Value = ""
            targetRow.Cells(COLS_EDIT.ID).Tag = Nothing
            targetRow.Cells(COLS_EDIT.NAME).Value = Nothing
            targetRow.Cells(COLS_EDIT.DESC).Value = Nothing
            targetRow.Cells(COLS_EDIT.STATUS).Value = False
            targetRow.Cells(COLS_EDIT.ISVA).Value = _isVA
            targetRow.Cells(COLS_EDIT.EVAC).Value = False
            targetRow.Cells(COLS_EDIT.CIN).Value = ""
            targetRow.Cells(COLS_EDIT.COUT).Value = ""
            targetRow.Cells(COLS_EDIT.ACTIONS).Value = ""
            targetRow.Cells(COLS_EDIT.STACK).Value = False
            ' Resets the override to the first entry of mdlMain.COMBO_OPS_EVENT_OVERRIDE.
            targetRow.Cells(COLS_EDIT.OVERRIDE).Value = mdlMain.COMBO_OPS_EVENT_OVERRIDE(0)
            targetRow.Cells(COLS_EDIT.TIMEOUT).Value = "00:00"
            If _isVA Then
                targetRow.Cells(COLS_EDIT.PRIO).Value = 10
            Else
                targetRow.Cells(COLS_EDIT.PRIO).Value = 50
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Handles cell clicks from both grids. For checkbox cells it starts editing at once, but only
    ''' in rows whose first cell holds a value and only while no refresh is pending.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles frmEventEditDatagrid.evDgvShowInfoCellClick, frmEventStatusListDatagrid.evDgvShowInfoCellClick

        On Error Resume Next
        Dim targetRow As DataGridViewRow = sender.Rows(e.RowIndex)
        ' Compares the exact cell type, so only plain checkbox cells are affected. The custom
        ' combo, calendar and numeric cells keep their normal click behavior.
        If targetRow.Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
            If targetRow.Cells(0).Value Is Nothing Then
                Return
            End If
            If Not _needDataRefresh Then
                sender.BeginEdit(False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Añadir un evento a la table de edición.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pAddEvent(ByVal sender As Object, ByVal e As EventArgs)
        ' Any pending edit in the new row is committed first, so values still being typed are
        ' included in the add.
        Try
            frmEventEditDatagrid.dgvShowInfo.EndEdit()
            Dim evId As String = String.Empty
            ' The button decides the target ID: Add sends "0", and Replace sends the ID of the one
            ' selected list row. With no row, or with several rows selected, Replace does nothing.
            If CType(sender, ToolStripButton).Equals(btnAddEvent) Then

                evId = "0"
            ElseIf CType(sender, ToolStripButton).Equals(btnReplaceEvent) Then
                If frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then

                    evId = CStr(frmEventStatusListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value)
                Else
                    Return
                End If
            Else
                Return
            End If
            Dim targetRow As DataGridViewRow = frmEventEditDatagrid.dgvShowInfo.Rows(0)
            ' The add is raised only when the hidden ID cell holds an object, which
            ' pUpdateEditRowEvent or duplication puts there. Otherwise a warning dialog is shown
            ' and nothing is sent.
            If Not targetRow.Cells(COLS_EDIT.ID).Tag Is Nothing Then
                ' Checkbox cells are converted with CBool and the priority, override and timeout
                ' cells with CStr, so the receiver gets text for the latter even though the
                ' priority cell holds a number.
                clsNEOcGUI.raiseAddEvent(evId, targetRow.Cells(COLS_EDIT.NAME).Value, targetRow.Cells(COLS_EDIT.DESC).Value, _
                                         CBool(targetRow.Cells(COLS_EDIT.STATUS).Value), CStr(targetRow.Cells(COLS_EDIT.PRIO).Value), _
                                         CStr(targetRow.Cells(COLS_EDIT.OVERRIDE).Value), CBool(targetRow.Cells(COLS_EDIT.STACK).Value), _
                                         CStr(targetRow.Cells(COLS_EDIT.TIMEOUT).Value), CBool(targetRow.Cells(COLS_EDIT.ISVA).Value), _
                                         CBool(targetRow.Cells(COLS_EDIT.EVAC).Value), targetRow.Cells(COLS_EDIT.ID).Tag)
            Else
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorEventosCondicionEntrada, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mostrar la Form de Editar Condiciones
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pEditSelectedEventConditionsMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        ' One handler serves the list button and the new-row button. The sender picks the grid and
        ' enum: the list needs exactly one selected row, and the new row always uses row 0.
        On Error Resume Next
        If CType(sender, ToolStripButton).Equals(btnEditSelectedEventConditions) Then
            If frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                Dim targetRow As DataGridViewRow = frmEventStatusListDatagrid.dgvShowInfo.SelectedRows(0)

                ' List rows are indexed by COLS and the new row below by COLS_EDIT, which has no
                ' UID column.
                clsNEOcGUI.raiseEventEditStart(My.Resources.StringResources.Condiciones, CStr(targetRow.Cells(COLS.ID).Value), CStr(targetRow.Cells(COLS.NAME).Value), CStr(targetRow.Cells(COLS.DESC).Value), CBool(targetRow.Cells(COLS.STATUS).Value), CBool(targetRow.Cells(COLS.ISVA).Value), CBool(targetRow.Cells(COLS.EVAC).Value), CStr(targetRow.Cells(COLS.PRIO).Value), CStr(targetRow.Cells(COLS.OVERRIDE).Value), CStr(targetRow.Cells(COLS.STACK).Value), CStr(targetRow.Cells(COLS.TIMEOUT).Value), targetRow.Cells(COLS.ID).Tag)
            End If
        ElseIf CType(sender, ToolStripButton).Equals(btnEditNewEventConditions) Then
            ' For the new row the ID sent is the hidden ID cell's text, which is empty after a
            ' reset. The stackable flag is sent as CStr of the checkbox value in both branches.
            Dim targetRow As DataGridViewRow = frmEventEditDatagrid.dgvShowInfo.Rows(0)
            clsNEOcGUI.raiseEventEditStart(My.Resources.StringResources.Condiciones, CStr(targetRow.Cells(COLS_EDIT.ID).Value), CStr(targetRow.Cells(COLS_EDIT.NAME).Value), CStr(targetRow.Cells(COLS_EDIT.DESC).Value), CBool(targetRow.Cells(COLS_EDIT.STATUS).Value), CBool(targetRow.Cells(COLS_EDIT.ISVA).Value), CBool(targetRow.Cells(COLS_EDIT.EVAC).Value), CStr(targetRow.Cells(COLS_EDIT.PRIO).Value), CStr(targetRow.Cells(COLS_EDIT.OVERRIDE).Value), CStr(targetRow.Cells(COLS_EDIT.STACK).Value), CStr(targetRow.Cells(COLS_EDIT.TIMEOUT).Value), targetRow.Cells(COLS_EDIT.ID).Tag)
        End If

    End Sub

    ''' <summary>
    ''' Mostrar la Form de Editar Acciones
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pEditSelectedEventActionsMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Mirrors the conditions handler with the Acciones type. With On Error Resume Next, a
        ' failed cast or cell read skips that statement instead of raising.
        On Error Resume Next
        If CType(sender, ToolStripButton).Equals(btnEditSelectedEventActions) Then
            If frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                Dim targetRow As DataGridViewRow = frmEventStatusListDatagrid.dgvShowInfo.SelectedRows(0)

                clsNEOcGUI.raiseEventEditStart(My.Resources.StringResources.Acciones, CStr(targetRow.Cells(COLS.ID).Value), CStr(targetRow.Cells(COLS.NAME).Value), CStr(targetRow.Cells(COLS.DESC).Value), CBool(targetRow.Cells(COLS.STATUS).Value), CBool(targetRow.Cells(COLS.ISVA).Value), CBool(targetRow.Cells(COLS.EVAC).Value), CStr(targetRow.Cells(COLS.PRIO).Value), CStr(targetRow.Cells(COLS.OVERRIDE).Value), CStr(targetRow.Cells(COLS.STACK).Value), CStr(targetRow.Cells(COLS.TIMEOUT).Value), targetRow.Cells(COLS.ID).Tag)
            End If
        ElseIf CType(sender, ToolStripButton).Equals(btnEditNewEventActions) Then
            Dim targetRow As DataGridViewRow = frmEventEditDatagrid.dgvShowInfo.Rows(0)

            clsNEOcGUI.raiseEventEditStart(My.Resources.StringResources.Acciones, CStr(targetRow.Cells(COLS_EDIT.ID).Value), CStr(targetRow.Cells(COLS_EDIT.NAME).Value), CStr(targetRow.Cells(COLS_EDIT.DESC).Value), CBool(targetRow.Cells(COLS_EDIT.STATUS).Value), CBool(targetRow.Cells(COLS_EDIT.ISVA).Value), CBool(targetRow.Cells(COLS_EDIT.EVAC).Value), CStr(targetRow.Cells(COLS_EDIT.PRIO).Value), CStr(targetRow.Cells(COLS_EDIT.OVERRIDE).Value), CStr(targetRow.Cells(COLS_EDIT.STACK).Value), CStr(targetRow.Cells(COLS_EDIT.TIMEOUT).Value), targetRow.Cells(COLS_EDIT.ID).Tag)


        End If
    End Sub

    ''' <summary>
    ''' Eliminar un evento del Listado de Eventos
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pDeleteSelectedEventMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        ' Collects the ID text of every selected row, then raises one delete request for all of
        ' them. Selection and current cell are cleared afterwards so the buttons are set again for
        ' an empty selection.
        If frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            Dim evIds(0 To (frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count - 1)) As String
            For idx As Integer = 0 To (frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count - 1)
                evIds(idx) = CStr(frmEventStatusListDatagrid.dgvShowInfo.SelectedRows(idx).Cells(COLS.ID).Value)
            Next
            clsNEOcGUI.raiseDeleteEvent(evIds)
            frmEventStatusListDatagrid.dgvShowInfo.ClearSelection()
            frmEventStatusListDatagrid.dgvShowInfo.CurrentCell = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Habilita un evento del Listado de Eventos
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pEnableSelectedEventMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        ' Same collection of selected IDs as delete, followed by a single enable request with
        ' True.
        If frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            Dim evIds(0 To (frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count - 1)) As String
            For idx As Integer = 0 To (frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count - 1)
                evIds(idx) = CStr(frmEventStatusListDatagrid.dgvShowInfo.SelectedRows(idx).Cells(COLS.ID).Value)
            Next
            clsNEOcGUI.raiseEnableEvents(evIds, True)
        End If
    End Sub

    ''' <summary>
    ''' Deshabilita un evento del Listado de Eventos
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pDisableSelectedEventMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        ' Same collection of selected IDs as delete, followed by a single enable request with
        ' False.
        If frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            Dim evIds(0 To (frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count - 1)) As String
            For idx As Integer = 0 To (frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count - 1)
                evIds(idx) = CStr(frmEventStatusListDatagrid.dgvShowInfo.SelectedRows(idx).Cells(COLS.ID).Value)
            Next
            clsNEOcGUI.raiseEnableEvents(evIds, False)
        End If
    End Sub

    ''' <summary>
    ''' Habilita o deshabilita un evento del Listado
    ''' </summary>
    ''' <param name="sender">El objeto que lo envia</param>
    ''' <param name="e">Parámetro</param>
    ''' <remarks></remarks>
    Private Sub pEnableEventDropDownItemClick(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs)
        On Error Resume Next
        ' Collects the selected IDs first, then maps the clicked item's text to True (Si) or False
        ' (No). An item whose text matches neither raises nothing.
        If frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            Dim evIds(0 To (frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count - 1)) As String
            For idx As Integer = 0 To (frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count - 1)
                evIds(idx) = CStr(frmEventStatusListDatagrid.dgvShowInfo.SelectedRows(idx).Cells(COLS.ID).Value)
            Next

            If e.ClickedItem.Text = My.Resources.StringResources.Si Then
                clsNEOcGUI.raiseEnableEvents(evIds, True)
            ElseIf e.ClickedItem.Text = My.Resources.StringResources.No Then

                clsNEOcGUI.raiseEnableEvents(evIds, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Duplicar un Evento del Listado del Eventos
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pDuplicateSelectedEventMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        ' Duplicating needs exactly one selected row. It copies that row's values and its ID Tag
        ' into the new row, so the new row can be added at once without opening the editor.
        If frmEventStatusListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            With frmEventStatusListDatagrid.dgvShowInfo
                ' Takes the index of the one selected row now, since sorting or a refresh may have
                ' moved it. The exactly-one check above keeps it from being -1.
                _selectedRow = .SelectedRows(0).Index
                Dim sourceName As String = CStr(.Rows(_selectedRow).Cells(COLS.NAME).Value)
                Dim maxLength As Integer = CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength


                ' Copying the Tag is what satisfies the check in pAddEvent. The ID value itself is
                ' not copied, so Add sends "0" and the copy is created as a new event.
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ID).Tag = .Rows(_selectedRow).Cells(COLS.ID).Tag
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.NAME).Value = sourceName
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DESC).Value = .Rows(_selectedRow).Cells(COLS.DESC).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ISVA).Value = .Rows(_selectedRow).Cells(COLS.ISVA).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.EVAC).Value = .Rows(_selectedRow).Cells(COLS.EVAC).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.CIN).Value = .Rows(_selectedRow).Cells(COLS.CIN).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.COUT).Value = .Rows(_selectedRow).Cells(COLS.COUT).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ACTIONS).Value = .Rows(_selectedRow).Cells(COLS.ACTIONS).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.STATUS).Value = .Rows(_selectedRow).Cells(COLS.STATUS).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.PRIO).Value = .Rows(_selectedRow).Cells(COLS.PRIO).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.OVERRIDE).Value = .Rows(_selectedRow).Cells(COLS.OVERRIDE).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.STACK).Value = .Rows(_selectedRow).Cells(COLS.STACK).Value
                frmEventEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.TIMEOUT).Value = .Rows(_selectedRow).Cells(COLS.TIMEOUT).Value
                ' The blink runs on a separate thread so that its sleeps do not block the UI
                ' thread; each color change goes back through Invoke.
                Dim myThread As New System.Threading.Thread(AddressOf pRowBlink)
                myThread.Start()
            End With
        End If


    End Sub

    ''' <summary>
    ''' Alternates the new row between the selected color and the add color, four changes 100 ms
    ''' apart (about 400 ms). It ends on the add color, the row's normal color. Any exception, such
    ''' as from a disposed grid, ends the blink quietly.
    ''' </summary>
    Private Sub pRowBlink()

        Try
            pSetAddRowBackColor(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED)
            System.Threading.Thread.Sleep(100)
            pSetAddRowBackColor(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD)
            System.Threading.Thread.Sleep(100)
            pSetAddRowBackColor(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED)
            System.Threading.Thread.Sleep(100)
            pSetAddRowBackColor(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD)
            System.Threading.Thread.Sleep(100)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Invoke runs the color change and the repaint on the grid's UI thread and waits for them to
    ''' finish, because this method is called from the blink thread.
    ''' </summary>
    Private Sub pSetAddRowBackColor(ByVal c As Color)
        frmEventEditDatagrid.dgvShowInfo.Invoke(New MethodInvoker(Sub()
                                                                      frmEventEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = c
                                                                      frmEventEditDatagrid.dgvShowInfo.Refresh()
                                                                  End Sub))
    End Sub

    ''' <summary>
    ''' Double-clicking a data cell starts editing with its content selected. A double click on the
    ''' header row (index -1) is ignored.
    ''' </summary>
    Private Sub pEditCell(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If Not e.RowIndex = -1 Then
            sender.BeginEdit(True)
        End If
    End Sub

    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        ' In config mode the CIN, COUT and ACTIONS cells are not edited inline. Both CIN and COUT
        ' open the conditions editor, ACTIONS opens the actions editor, through the buttons of the
        ' grid that raised the event, and the edit is cancelled.
        If _isConfig Then

            If CType(sender, clsDoubleBufferedDatagrid).Equals(frmEventStatusListDatagrid.dgvShowInfo) Then

                If sender.currentcell.columnindex = COLS.CIN Then
                    'Colums In, Out y Actions Open pop-up
                    btnEditSelectedEventConditions.PerformClick()
                    e.Cancel = True
                ElseIf sender.currentcell.columnindex = COLS.COUT Then
                    btnEditSelectedEventConditions.PerformClick()
                    e.Cancel = True
                ElseIf sender.currentcell.columnindex = COLS.ACTIONS Then
                    btnEditSelectedEventActions.PerformClick()
                    e.Cancel = True
                End If
            ElseIf CType(sender, clsDoubleBufferedDatagrid).Equals(frmEventEditDatagrid.dgvShowInfo) Then
                If sender.currentcell.columnindex = COLS_EDIT.CIN Then
                    'Colums In, Out y Actions Open pop-up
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
        'Guardar valor antiguo
        _oldCellVal = sender.Item(e.ColumnIndex, e.RowIndex).Value
    End Sub

    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim targetRow As DataGridViewRow = sender.Rows(e.RowIndex)
        ' Nothing happens when the value is unchanged, so simply entering and leaving a cell
        ' raises no request.
        If Not _oldCellVal = sender.Item(e.ColumnIndex, e.RowIndex).Value Then
            If CType(sender, clsDoubleBufferedDatagrid).Equals(frmEventEditDatagrid.dgvShowInfo) Then
                'IMPEDIR QUE ESTE VA Y LUEGO PODER HABILITAR EVACUACION
                'Es mas intuitivo que tener que darle un par de veces al DblCus
                If e.ColumnIndex = COLS_EDIT.ISVA Then
                    ' In the new row the two checkboxes are kept consistent. Unchecking VA (old
                    ' value True) also unchecks evacuation, and checking evacuation (old value
                    ' False) also checks VA, so an evacuation event is always a VA event.
                    If _oldCellVal Then
                        sender.Item(COLS_EDIT.EVAC, e.RowIndex).Value = False
                    End If

                ElseIf e.ColumnIndex = COLS_EDIT.EVAC Then
                    If Not _oldCellVal Then
                        sender.Item(COLS_EDIT.ISVA, e.RowIndex).Value = True
                    End If
                End If
            Else
                '>> Si estado cambió
                If Not sender.ReadOnly Then
                    ' In the list, each change becomes a request. The status column raises an
                    ' enable request with the new state as text, and any other column raises an
                    ' add with the row's own ID and Tag, sending the whole row.
                    If e.RowIndex >= 0 Then
                        'Ojo: sender.Item(e.ColumnIndex, e.RowIndex).Value <> _oldCellVal) => Necesario por el Dbl Click del disable si es uid>20
                        If Not sender.Item(e.ColumnIndex, e.RowIndex).Value = _oldCellVal Then
                            '** Si la columna es la de estado => llamar a deshabilitar evento
                            If e.ColumnIndex = COLS.STATUS Then
                                clsNEOcGUI.raiseEnableEvent(CStr(targetRow.Cells(0).Value), CStr(targetRow.Cells(COLS.STATUS).Value))
                                '** Si la columna es la de VA => llamar a añadir evento
                            ElseIf e.ColumnIndex = COLS.ISVA Then
                                ' Changing VA sends evacuation as False, so an event that leaves
                                ' VA also leaves evacuation.
                                clsNEOcGUI.raiseAddEvent(CStr(targetRow.Cells(COLS.ID).Value), targetRow.Cells(COLS.NAME).Value, targetRow.Cells(COLS.DESC).Value, CBool(targetRow.Cells(COLS.STATUS).Value), CStr(targetRow.Cells(COLS.PRIO).Value), CStr(targetRow.Cells(COLS.OVERRIDE).Value), CBool(targetRow.Cells(COLS.STACK).Value), CStr(targetRow.Cells(COLS.TIMEOUT).Value), CBool(targetRow.Cells(COLS.ISVA).Value), False, targetRow.Cells(COLS.ID).Tag)
                            ElseIf e.ColumnIndex = COLS.EVAC Then
                                ' Checking evacuation sends VA as True as well; unchecking it
                                ' sends the row's current VA value with evacuation False.
                                If CBool(targetRow.Cells.Item(COLS.EVAC).Value) Then
                                    clsNEOcGUI.raiseAddEvent(CStr(targetRow.Cells(COLS.ID).Value), targetRow.Cells(COLS.NAME).Value, targetRow.Cells(COLS.DESC).Value, CBool(targetRow.Cells(COLS.STATUS).Value), CStr(targetRow.Cells(COLS.PRIO).Value), CStr(targetRow.Cells(COLS.OVERRIDE).Value), CBool(targetRow.Cells(COLS.STACK).Value), CStr(targetRow.Cells(COLS.TIMEOUT).Value), True, True, targetRow.Cells(COLS.ID).Tag)
                                Else
                                    clsNEOcGUI.raiseAddEvent(CStr(targetRow.Cells(COLS.ID).Value), targetRow.Cells(COLS.NAME).Value, targetRow.Cells(COLS.DESC).Value, CBool(targetRow.Cells(COLS.STATUS).Value), CStr(targetRow.Cells(COLS.PRIO).Value), CStr(targetRow.Cells(COLS.OVERRIDE).Value), CBool(targetRow.Cells(COLS.STACK).Value), CStr(targetRow.Cells(COLS.TIMEOUT).Value), CBool(targetRow.Cells(COLS.ISVA).Value), False, targetRow.Cells(COLS.ID).Tag)
                                End If
                            Else
                                clsNEOcGUI.raiseAddEvent(CStr(targetRow.Cells(COLS.ID).Value), targetRow.Cells(COLS.NAME).Value, targetRow.Cells(COLS.DESC).Value, CBool(targetRow.Cells(COLS.STATUS).Value), CStr(targetRow.Cells(COLS.PRIO).Value), CStr(targetRow.Cells(COLS.OVERRIDE).Value), CBool(targetRow.Cells(COLS.STACK).Value), CStr(targetRow.Cells(COLS.TIMEOUT).Value), CBool(targetRow.Cells(COLS.ISVA).Value), CBool(targetRow.Cells(COLS.EVAC).Value), targetRow.Cells(COLS.ID).Tag)

                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "SortEventList"

    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        ' The edit grid is marked handled with the default result of 0, so its single row never
        ' moves.
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmEventEditDatagrid.dgvShowInfo) Then
            e.Handled = True
            Return
        End If
        ' IDs are compared as numbers, not as text. For example, "100" and "99" would sort "100"
        ' first as text but come out 99 then 100 here. Other columns are not marked handled and
        ' keep the grid's built-in comparison.
        If e.Column.Index = COLS.ID Then
            Dim idA As Integer = CInt(sender.Item(COLS.ID, e.RowIndex1).Value)
            Dim idB As Integer = CInt(sender.Item(COLS.ID, e.RowIndex2).Value)
            If idA > idB Then
                e.SortResult = +1
            ElseIf idB > idA Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True


        End If
    End Sub
#End Region

#Region "AddRow"

    Private Sub pSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' A static guard against reentry. EndEdit and ClearSelection can raise selection change
        ' again, and the guard makes those nested calls return at once. It must be reset on every
        ' exit path, as both returns below do.
        Static mx As Boolean = False
        If mx Then
            Return
        End If
        mx = True
        ' Any pending edit is committed first, so a change is sent through pCellEndEdit before the
        ' buttons change.
        sender.EndEdit()
        ' The new-event grid never keeps a selection, so selecting its row does not highlight it.
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmEventEditDatagrid.dgvShowInfo) Then
            sender.ClearSelection()
            mx = False

            Return
        End If
        If sender.SelectedRows.Count = 1 Then
            _selectedRow = sender.SelectedRows(0).Index
        Else
            _selectedRow = -1
        End If

        If sender.SelectedRows.Count = 1 Then
            ' When the VA cell of the selected row holds a String instead of a Boolean, all
            ' buttons are disabled.
            If sender.SelectedRows(0).Cells(COLS.ISVA).Value.GetType Is GetType(String) Then
                btnDuplicateSelectedEvent.Enabled = False
                btnDeleteSelectedEvent.Enabled = False
                btnEditSelectedEventActions.Enabled = False
                btnEditSelectedEventConditions.Enabled = False
                ddbEnableEvents.Enabled = False
                btnReplaceEvent.Enabled = False
            ElseIf ((Not _isVA) And (clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf)) And (Not sender.SelectedRows(0).Cells(COLS.ISVA).Value)) Then
                btnDuplicateSelectedEvent.Enabled = True
                btnDeleteSelectedEvent.Enabled = True
                btnEditSelectedEventActions.Enabled = True
                btnEditSelectedEventConditions.Enabled = True
                ddbEnableEvents.Enabled = True
                btnReplaceEvent.Enabled = True
            ElseIf (_isVA And (clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf))) Then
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
            ' Delete and enable need the permission of the current mode, as for one row. VA events
            ' selected in PA mode are left to the delete and enable handlers, which warn and skip them.
            Dim allowed As Boolean = clsNEOcGUI.currentProfile.fbGetPermission(If(_isVA, clsUserProfile.appPermissions.VAS_Conf, clsUserProfile.appPermissions.PAS_Conf))
            ' With several rows selected, only delete and the enable drop-down can be used;
            ' duplicate, edit and replace need a single row.
            btnDuplicateSelectedEvent.Enabled = False
            btnDeleteSelectedEvent.Enabled = allowed
            btnEditSelectedEventActions.Enabled = False
            btnEditSelectedEventConditions.Enabled = False
            ddbEnableEvents.Enabled = allowed
            btnReplaceEvent.Enabled = False

        Else
            ' With no selection every list button is disabled.
            btnDuplicateSelectedEvent.Enabled = False
            btnDeleteSelectedEvent.Enabled = False
            btnEditSelectedEventActions.Enabled = False
            btnEditSelectedEventConditions.Enabled = False
            ddbEnableEvents.Enabled = False
            btnReplaceEvent.Enabled = False

        End If
        mx = False
    End Sub


    ''' <summary>
    ''' Only edits in the new row resize the panel, since the row height follows its content and the
    ''' top panel must grow or shrink with it.
    ''' </summary>
    Private Sub pCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmEventEditDatagrid.dgvShowInfo) Then
            hFrmEventsPanelResize()
        End If
    End Sub

    Private Sub hFrmEventsPanelResize()
        On Error Resume Next
        frmEventsPanel.SuspendLayout()
        ' The top panel height is the sum of the title bar, the toolbar, the header and the new
        ' row. For example, with a title bar of 25, a toolbar of 25, a header of 23 and a row of
        ' 22, it is 95; a visible scroll bar of 17 makes it 112.
        frmEventEditDatagrid.Height = frmEventEditDatagrid.pnlTopBar.Height + frmEventEditDatagrid.tsToolBar.Height + frmEventEditDatagrid.dgvShowInfo.ColumnHeadersHeight + frmEventEditDatagrid.dgvShowInfo.Rows(0).Height
        If frmEventEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault.Visible Then
            frmEventEditDatagrid.Height += frmEventEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault.Height
        End If
        ' The splitter is set to that height so the list takes all remaining space below the new
        ' row. On Error Resume Next means any failure here leaves the previous distance.
        frmEventsPanel.SplitterDistance = frmEventEditDatagrid.Height
        frmEventsPanel.ResumeLayout()
    End Sub

#End Region

End Class

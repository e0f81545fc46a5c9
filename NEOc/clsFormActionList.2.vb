' Builds and drives the action-list panel: a horizontal split container whose lower pane holds a
' sortable grid of existing actions and whose upper pane holds a one-row grid for composing a new
' action. pRequestActionList sets the refresh flag and asks clsNEOcGUI to start event management;
' entries then arrive one by one through pAddActionListEntry, and pDataRefreshed prunes rows whose
' IDs the response lacks and re-sorts. Editing in either grid runs through pCellBeginEdit, which
' records the old value and sends argument edits to an inline time picker or to the external
' action editor. pCellEndEdit then reacts to type or subtype changes through pUpdateRowCellsArgs
' and pUpdateRowCellsReadOnly, or pushes changes back through clsNEOcGUI events. Each argument
' cell's Tag carries the action object, while its Value shows that action's text.
Imports NEOc.CalendarCell
Imports System.ComponentModel

Partial Public Class clsFormActionList
    Implements IDisposable

    ' Flag if action list in module UI need an update

#Region "Enums"
    ''' <summary>
    ''' Positions of the list grid's columns. The grid looks columns and cells up by index, so these
    ''' values must follow the order in which the constructor adds the columns, with ID first and
    ''' the three checkbox columns last at 6 to 8.
    ''' </summary>
    Private Enum COLS
        ''' <summary>
        ''' The ID cell holds the action identifier. pDataRefreshed turns it into an integer string
        ''' to look it up in the received collection, and pSortCompare orders it numerically.
        ''' </summary>
        ID = 0
        NAME = 1
        DESC = 2
        TYPE = 3
        SUBTYPE = 4
        ARGUMENT = 5
        INUSE = 6
        ''' <summary>
        ''' VA and PA hold the validForVA and validForPA flags. Outside VA mode, a row whose PA flag
        ''' is False is made read-only in pAddActionListEntry.
        ''' </summary>
        VA = 7
        PA = 8
    End Enum
    ''' <summary>
    ''' Positions of the edit grid's columns. This grid has no ID column, so every index is one
    ''' lower than its COLS counterpart; methods that serve both grids pick one map or the other
    ''' according to which grid raised the event.
    ''' </summary>
    Private Enum COLS_EDIT
        NAME = 0
        DESC = 1
        TYPE = 2
        SUBTYPE = 3
        ARGUMENT = 4
    End Enum
#End Region

#Region "Buttons"
    ''' <summary>
    ''' Toolbar buttons of the list grid. All three start disabled, and pUpdateRowCellsArgs enables
    ''' or disables the edit button depending on whether the chosen action type is edited outside
    ''' the grid.
    ''' </summary>
    Friend WithEvents btnDeleteSelectedAction As ToolStripButton
    Friend WithEvents btnEditSelectedAction As ToolStripButton
    Friend WithEvents btnDuplicateSelectedAction As ToolStripButton

    ''' <summary>
    ''' Toolbar buttons of the add row. The replace button starts hidden and disabled, and
    ''' pCellBeginEdit clicks the edit button in code to open the external editor for non-delay
    ''' arguments.
    ''' </summary>
    Friend WithEvents btnAddNewAction As ToolStripButton
    Friend WithEvents btnReplaceSelectedAction As ToolStripButton
    Friend WithEvents btnEditNewAction As ToolStripButton
    Friend WithEvents btnClear As ToolStripButton
#End Region

    ''' <summary>
    ''' Builds both grids once and wires their events. The whole panel starts hidden, with the add
    ''' row's pane collapsed and its toolbar hidden, so a caller has to reveal them before either
    ''' grid is seen.
    ''' </summary>
    Sub New()
        ' Create splitcontainer holding datagrids
        frmActionsPanel = New SplitContainer()
        ' Horizontal orientation stacks the panes: Panel1, the add row, sits on top and Panel2,
        ' the action list, sits below. A fixed splitter leaves the sizing to the resize handler.
        frmActionsPanel.Dock = DockStyle.Fill
        frmActionsPanel.Orientation = Orientation.Horizontal
        frmActionsPanel.IsSplitterFixed = True
        AddHandler frmActionsPanel.Resize,
            Sub()
                hFrmActionPanelResize()
            End Sub


        ' Create action list datagrid       
        frmActionListDatagrid = New clsFrmDatagridTemplate
        ' The grid templates are forms, so TopLevel must be False before they can be hosted as
        ' child controls inside the split container.
        frmActionListDatagrid.TopLevel = False
        frmActionListDatagrid.Dock = DockStyle.Fill
        frmActionListDatagrid.Show()
        frmActionListDatagrid.pnlTopBar.Height = 25
        frmActionListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Acciones

        With frmActionListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            ' The list starts fully read-only. pRequestActionList lifts this only in configuration
            ' mode, where name, description and argument become editable.
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' Columns     
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            ' Typed names are cut off at 31 characters and descriptions at 63; the edit grid below
            ' applies the same limits.
            DirectCast(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
            .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            DirectCast(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63
            .Columns.Add(COLS.TYPE, My.Resources.StringResources.Tipo)
            With .Columns(COLS.TYPE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 65
                .Width = 65
                .FillWeight = 65
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS.SUBTYPE, My.Resources.StringResources.Subtipo)
            With .Columns(COLS.SUBTYPE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 65
                .Width = 65
                .FillWeight = 65
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS.ARGUMENT, My.Resources.StringResources.Argumento)
            With .Columns(COLS.ARGUMENT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                ' With Fill sizing, free width is shared out by FillWeight. The argument column,
                ' at 300, takes twice the share of name or description at 150, and over four times
                ' that of type or subtype at 65.
                .FillWeight = 300
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            ' The three checkbox columns have fixed widths and no Fill mode, so resizing the panel
            ' only changes the text columns. All three are read-only because their values come
            ' from the action data.
            Dim inuseColumn As New DataGridViewCheckBoxColumn
            inuseColumn.HeaderText = My.Resources.StringResources.EnUso
            inuseColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            inuseColumn.MinimumWidth = 50
            inuseColumn.Width = 50
            inuseColumn.FillWeight = 50
            inuseColumn.SortMode = DataGridViewColumnSortMode.Automatic
            inuseColumn.Resizable = DataGridViewTriState.False
            inuseColumn.CellTemplate = New DataGridViewCheckBoxCell
            inuseColumn.ReadOnly = True
            .Columns.Add(inuseColumn)

            Dim vaColumn As New DataGridViewCheckBoxColumn
            vaColumn.HeaderText = My.Resources.StringResources.VA
            vaColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            vaColumn.MinimumWidth = 40
            vaColumn.Width = 40
            vaColumn.FillWeight = 40
            vaColumn.SortMode = DataGridViewColumnSortMode.Automatic
            vaColumn.Resizable = DataGridViewTriState.False
            vaColumn.CellTemplate = New DataGridViewCheckBoxCell
            vaColumn.ReadOnly = True
            vaColumn.Visible = True
            .Columns.Add(vaColumn)

            Dim paColumn As New DataGridViewCheckBoxColumn
            paColumn.HeaderText = My.Resources.StringResources.PA
            paColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            paColumn.MinimumWidth = 40
            paColumn.Width = 40
            paColumn.FillWeight = 40
            paColumn.SortMode = DataGridViewColumnSortMode.Automatic
            paColumn.Resizable = DataGridViewTriState.False
            paColumn.CellTemplate = New DataGridViewCheckBoxCell
            paColumn.ReadOnly = True
            .Columns.Add(paColumn)

        End With

        ' The double-click, begin-edit and end-edit handlers are shared with the edit grid.
        ' Sorting, selection and header double-click are handled only for this list.
        AddHandler frmActionListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmActionListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmActionListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmActionListDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare
        AddHandler frmActionListDatagrid.dgvShowInfo.SelectionChanged, AddressOf pSelectionChanged
        AddHandler frmActionListDatagrid.dgvShowInfo.ColumnHeaderMouseDoubleClick, AddressOf pSetDefaultColumnWidth

        ' Add buttons to action list
        btnEditSelectedAction = New ToolStripButton
        With btnEditSelectedAction
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            ' Button heights come from the shared clsNEOcGUI default, so the buttons on both
            ' toolbars match.
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EditarSeleccionada & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        AddHandler btnEditSelectedAction.Click, AddressOf pEditSelectedActionMouseClick

        btnDeleteSelectedAction = New ToolStripButton
        With btnDeleteSelectedAction
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EliminarSeleccionada
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        AddHandler btnDeleteSelectedAction.Click, AddressOf pDeleteSelectedActionMouseClick

        btnDuplicateSelectedAction = New ToolStripButton
        With btnDuplicateSelectedAction
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Duplicar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With

        AddHandler btnDuplicateSelectedAction.Click, AddressOf pDuplicateSelectedActionMouseClick

        ' All three buttons go on the list grid's own toolbar, which stays visible, unlike the add
        ' row's toolbar.
        frmActionListDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnEditSelectedAction, btnDeleteSelectedAction, btnDuplicateSelectedAction})

        ' Show toolbar
        frmActionListDatagrid.tsToolBar.Show()

        ' ---------------------------------------------------------------------

        ' Create action edit datagrid    
        frmActionEditDatagrid = New clsFrmDatagridTemplate
        ' The edit grid docks to the top of Panel1 and holds a single frozen add row, where a new
        ' action is composed before the Add button is used.
        frmActionEditDatagrid.TopLevel = False
        frmActionEditDatagrid.Dock = DockStyle.Top
        frmActionEditDatagrid.Show()
        frmActionEditDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NuevaAccion
        frmActionEditDatagrid.pnlTopBar.Height = 25

        With frmActionEditDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            ' Unlike the list, this grid is editable. Its subtype and argument columns still start
            ' read-only, and pUpdateRowCellsReadOnly unlocks them per action type.
            .ReadOnly = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' Columns   
            .Columns.Add(COLS_EDIT.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS_EDIT.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            DirectCast(.Columns(COLS_EDIT.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
            .Columns.Add(COLS_EDIT.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS_EDIT.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            DirectCast(.Columns(COLS_EDIT.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63
            .Columns.Add(COLS_EDIT.TYPE, My.Resources.StringResources.Tipo)
            With .Columns(COLS_EDIT.TYPE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 65
                .Width = 65
                .FillWeight = 65
                ' Type stays writable here because choosing a type is what drives the subtype and
                ' argument setup in pCellEndEdit.
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS_EDIT.SUBTYPE, My.Resources.StringResources.Subtipo)
            With .Columns(COLS_EDIT.SUBTYPE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 65
                .Width = 65
                .FillWeight = 65
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS_EDIT.ARGUMENT, My.Resources.StringResources.Argumento)
            With .Columns(COLS_EDIT.ARGUMENT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .FillWeight = 300
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
        End With

        ' Add row add 
        pAddRowAdd()

        ' pAddRowAdd runs before these handlers are attached, so filling the add row raises no
        ' edit events. From here on, every value change in the add row triggers a layout
        ' recompute.
        AddHandler frmActionEditDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmActionEditDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmActionEditDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmActionEditDatagrid.dgvShowInfo.CellValueChanged, AddressOf pCellValueChanged

        ' Add buttons to add row
        btnAddNewAction = New ToolStripButton
        ' Add starts enabled, while the add row's edit button waits for a type that uses the
        ' external editor.
        With btnAddNewAction
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Añadir
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler btnAddNewAction.Click, AddressOf pAddNewActionMouseClick

        btnReplaceSelectedAction = New ToolStripButton
        With btnReplaceSelectedAction
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Reemplazar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .Visible = False
        End With
        AddHandler btnReplaceSelectedAction.Click, AddressOf pReplaceSelectedActionMouseClick

        btnEditNewAction = New ToolStripButton
        With btnEditNewAction
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Editar & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        AddHandler btnEditNewAction.Click, AddressOf pEditNewActionMouseClick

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
        ' Reset clears the add row in place rather than removing it. This keeps the one-row layout
        ' that other methods index as row 0.
        AddHandler btnClear.Click, Sub() pClearAddRow()

        frmActionEditDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnAddNewAction, btnReplaceSelectedAction, btnEditNewAction, btnClear})
        ' Hide toolbar
        frmActionEditDatagrid.tsToolBar.Hide()

        ' Add datagrids to splitcontainer
        frmActionsPanel.Panel2.Controls.Add(frmActionListDatagrid)
        frmActionsPanel.Panel1.Controls.Add(frmActionEditDatagrid)
        ' The add row pane starts collapsed and the whole container hidden, so nothing shows until
        ' the panel is opened elsewhere.
        frmActionsPanel.Panel1Collapsed = True
        frmActionsPanel.Hide()
    End Sub

    ''' <summary>
    ''' Standard dispose pattern: the public call does the managed cleanup through the overload,
    ''' then suppresses finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' _disposed is set before the children are disposed, so a repeated Dispose call does
        ' nothing. The editor is disposed only if one was ever opened.
        If Not Me._disposed Then
            If disposing Then
                ' Libera los recursos administrados (objetos administrados)
                _disposed = True
                frmActionListDatagrid.Dispose()
                If frmActionEditor IsNot Nothing Then
                    frmActionEditor.Dispose()
                End If
            End If

            ' Libera los recursos no administrados (objetos no administrados) y anula los campos grandes
        End If
    End Sub

    ''' <summary>
    ''' Reports whether the external action editor is showing. When no editor has been created yet,
    ''' the answer is False.
    ''' </summary>
    Public Function fbEditorIsVisible()
        If frmActionEditor IsNot Nothing Then
            fbEditorIsVisible = frmActionEditor.fbEditorIsVisible()
        Else
            fbEditorIsVisible = False
        End If
    End Function

    ''' <summary>
    ''' Returns the flag set by pNeedDataRefresh and cleared by pDataRefreshed, so the caller can
    ''' tell that a list response is still to be applied.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        fbNeedDataRefresh = _needDataRefresh
    End Function

    ''' <summary>
    ''' Finishes a list refresh after the entries were added through pAddActionListEntry: rows whose
    ''' ID is not a key of acIdCol are dropped and the grid is sorted again. It acts only while the
    ''' refresh flag is set; a call without a preceding pNeedDataRefresh just suspends and resumes
    ''' layout.
    ''' </summary>
    Public Sub pDataRefreshed(acIdCol As Collection)
        ' Layout is suspended across the removals and the sort, so the panel lays out once at the
        ' end.
        frmActionsPanel.SuspendLayout()

        ' If there is any pending refresh it has been done previously
        If _needDataRefresh = True Then
            _needDataRefresh = False

            ' A Nothing or empty collection means no actions were returned, and both cases clear
            ' the whole list.
            If acIdCol IsNot Nothing Then
                If acIdCol.Count > 0 Then
                    ' The loop walks backwards so that removing a row does not shift rows not yet
                    ' visited. For example, with IDs 1, 2 and 3 and keys "1" and "3", the row with
                    ' ID 2 is removed and the other two stay.
                    For i As Integer = (frmActionListDatagrid.dgvShowInfo.RowCount - 1) To 0 Step -1
                        Dim row As DataGridViewRow = frmActionListDatagrid.dgvShowInfo.Rows(i)
                        ' Rows with an empty ID cell are always kept.
                        If row.Cells(COLS.ID).Value IsNot Nothing Then
                            ' Collection.Contains looks up keys, not item values. The cell value
                            ' goes through CInt first, so a stored "05" is looked up as "5".
                            If Not acIdCol.Contains(CInt(row.Cells(COLS.ID).Value).ToString()) Then
                                ' Remove grid entry
                                frmActionListDatagrid.dgvShowInfo.Rows.Remove(row)
                            End If
                        End If
                    Next

                Else
                    pClearList()
                End If
            Else
                ' No data received. Clear the list
                pClearList()
            End If

            ' Sort datagrid
            pDoSort()
        End If

        frmActionsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Re-applies the current sort after rows were added or removed, or sorts by ID ascending when
    ''' the grid has no sort yet.
    ''' </summary>
    Private Sub pDoSort()
        ' Sort datagrid
        If frmActionListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            Exit Sub
        End If

        ' The chosen column and direction are kept in fields that pClearList also writes.
        _sortingColumn = frmActionListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmActionListDatagrid.dgvShowInfo.SortOrder

        If _sortingColumn Is Nothing Then
            _sortingColumn = frmActionListDatagrid.dgvShowInfo.Columns(COLS.ID)
        End If

        ' SortOrder.None maps to ascending; only an explicit descending order survives the
        ' conversion to ListSortDirection.
        If _sortDirection = SortOrder.None Then
            _sortDirection = SortOrder.Ascending
        End If

        Dim newSortDirection As ListSortDirection
        If _sortDirection = SortOrder.Descending Then
            newSortDirection = ListSortDirection.Descending
        Else
            newSortDirection = ListSortDirection.Ascending
        End If

        ' Any exception from Sort is swallowed, so a failed sort leaves the rows in their current
        ' order.
        Try
            frmActionListDatagrid.dgvShowInfo.Sort(_sortingColumn, newSortDirection)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only marks that the next list response must be applied; pDataRefreshed consumes the flag.
    ''' </summary>
    Public Sub pNeedDataRefresh(Optional resetAddRow As Boolean = False)
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Asks for a fresh action list. It sets the grid's editability from _isConfig, arms the
    ''' refresh flag, then raises the start event with isVa. The flag is set before the request so
    ''' that the response's pDataRefreshed pass prunes stale rows.
    ''' </summary>
    Public Sub pRequestActionList(isVa As Boolean)
        ' Enable/ disable read only
        frmActionListDatagrid.dgvShowInfo.ReadOnly = Not _isConfig
        ' In configuration mode only the name, description and argument columns accept input. ID,
        ' type, subtype and the three flags stay locked even though the grid itself becomes
        ' writable.
        If _isConfig Then
            ' Enable or disable some columns
            frmActionListDatagrid.dgvShowInfo.Columns(COLS.ARGUMENT).ReadOnly = False
            frmActionListDatagrid.dgvShowInfo.Columns(COLS.DESC).ReadOnly = False
            frmActionListDatagrid.dgvShowInfo.Columns(COLS.ID).ReadOnly = True
            frmActionListDatagrid.dgvShowInfo.Columns(COLS.INUSE).ReadOnly = True
            frmActionListDatagrid.dgvShowInfo.Columns(COLS.NAME).ReadOnly = False
            frmActionListDatagrid.dgvShowInfo.Columns(COLS.PA).ReadOnly = True
            frmActionListDatagrid.dgvShowInfo.Columns(COLS.SUBTYPE).ReadOnly = True
            frmActionListDatagrid.dgvShowInfo.Columns(COLS.TYPE).ReadOnly = True
            frmActionListDatagrid.dgvShowInfo.Columns(COLS.VA).ReadOnly = True

        End If
        ' Force refresh on valid response
        pNeedDataRefresh()
        ' Request action list from manager
        clsNEOcGUI.raiseStartEventManagement(isVa, My.Resources.StringResources.ActualizandoListaAcciones)
    End Sub

    ''' <summary>
    ''' Adds one action to the list, or updates the row that already has the same ID. The action
    ''' object goes into the argument cell's Tag and the flags into the checkbox cells. It is called
    ''' once per entry during a refresh; pDataRefreshed afterwards removes stale rows and sorts.
    ''' </summary>
    Public Sub pAddActionListEntry(id As String,
                                   name As String,
                                   desc As String,
                                   type As String,
                                   subtype As String,
                                   argument As String,
                                   inuse As Boolean,
                                   obj As Object,
                                   validForVA As Boolean,
                                   validForPA As Boolean)

        ' Check if new entries were added and return an unique result
        Dim row As DataGridViewRow = Nothing
        Dim newEntry As Boolean = True
        ' posTofill stays 0 for a new entry, so new rows are inserted at the top. Their place in
        ' the order comes from the later sort in pDataRefreshed.
        Dim posTofill As Integer = 0

        frmActionsPanel.SuspendLayout()

        ' A linear scan over all rows finds an existing entry by comparing the loosely typed ID
        ' cell value. A matching ID updates that row instead of creating a duplicate.
        For Each aRow As DataGridViewRow In frmActionListDatagrid.dgvShowInfo.Rows
            If aRow.Cells(COLS.ID).Value = id Then
                posTofill = aRow.Index
                row = aRow
                newEntry = False
                Exit For
            End If
        Next

        ' New rows get popup-style checkbox cells for the three flag columns.
        If newEntry Then
            ' Add new entry
            row = New DataGridViewRow()
            row.CreateCells(frmActionListDatagrid.dgvShowInfo)
            row.Cells(COLS.INUSE) = New DataGridViewCheckBoxCell
            DirectCast(row.Cells(COLS.INUSE), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            row.Cells(COLS.VA) = New DataGridViewCheckBoxCell
            DirectCast(row.Cells(COLS.VA), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            row.Cells(COLS.PA) = New DataGridViewCheckBoxCell
            DirectCast(row.Cells(COLS.PA), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup

        End If

        With row
            ' Store action ID
            .Cells(COLS.ID).Value = id
            .Cells(COLS.NAME).Value = name
            .Cells(COLS.DESC).Value = desc
            .Cells(COLS.TYPE).Value = type
            .Cells(COLS.TYPE).ReadOnly = True
            .Cells(COLS.SUBTYPE).Value = subtype
            .Cells(COLS.SUBTYPE).ReadOnly = True
            .Cells(COLS.ARGUMENT).Value = argument
            .Cells(COLS.ARGUMENT).ReadOnly = True
            ' The Tag keeps the action object itself while Value shows its text. The edit handlers
            ' and the add-action event read the Tag, not the text.
            .Cells(COLS.ARGUMENT).Tag = obj
            .Cells(COLS.INUSE).Value = inuse
            .Cells(COLS.VA).Value = validForVA
            .Cells(COLS.PA).Value = validForPA

            ' Enable/disable the edit button of the text boxes.
            Select Case type
                Case My.Resources.StringResources.Comando

                Case My.Resources.StringResources.Retardo
                    .Cells(COLS.ARGUMENT).ReadOnly = False

                Case My.Resources.StringResources.IniciarEmergencia,
                     My.Resources.StringResources.DetenerEmergencia,
                     My.Resources.StringResources.AccionALERTzonal,
                     My.Resources.StringResources.AccionEVACzonal,
                     My.Resources.StringResources.AccionEMGzonal,
                     My.Resources.StringResources.EjecutarAcciones,
                     My.Resources.StringResources.GPIO,
                     My.Resources.StringResources.Override,
                     My.Resources.StringResources.Mensaje,
                     My.Resources.StringResources.Rutar,
                     My.Resources.StringResources.DeshacerCambios,
                     My.Resources.StringResources.NivelDeVolumen,
                     My.Resources.StringResources.CambioDeVolumen

                Case My.Resources.StringResources.Mute


            End Select

            ' Set read only on rows not valid for the PA when not in VA mode
            If _isVA = False And validForPA = False Then
                row.ReadOnly = True
            Else
                row.ReadOnly = False
            End If

        End With

        ' Add new Row
        ' Check if new entry was needed
        If newEntry Then
            ' Only new rows are inserted; an existing row was already changed in place through the
            ' shared reference.
            frmActionListDatagrid.dgvShowInfo.Rows.Insert(posTofill, row)
        End If

        ' Rows(posTofill) is the inserted row at index 0 for a new entry, or the found row
        ' otherwise. editRow False applies the list grid's rules, under which subtypes stay
        ' locked.
        pUpdateRowCellsReadOnly(frmActionListDatagrid.dgvShowInfo.Rows(posTofill), False)

        frmActionsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Hides the panel and tells clsNEOcGUI to stop event management, the counterpart of the start
    ''' event raised when the list is requested.
    ''' </summary>
    Public Sub pHideList()
        frmActionsPanel.Hide()

        clsNEOcGUI.raiseStopEventManagement()
    End Sub

    ''' <summary>
    ''' Empties the list grid and records its current sort column and direction in the shared
    ''' fields.
    ''' </summary>
    Public Sub pClearList()
        frmActionListDatagrid.dgvShowInfoRowsClear()

        _sortingColumn = frmActionListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmActionListDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        fbIsVisible = frmActionListDatagrid.Visible
    End Function

    ''' <summary>
    ''' Opens the external editor only for types whose arguments need it. Delay, start and stop of
    ''' emergency, and undo are not listed and open nothing, since they are edited inline or take no
    ''' argument. Each call creates a new editor and stores it in frmActionEditor, which Dispose and
    ''' pCloseActionEditor use.
    ''' </summary>
    Public Sub pOpenActionEditor(id As Byte,
                                 type As String,
                                 subtype As String,
                                 action,
                                 args() As Object)

        Select Case type
            Case My.Resources.StringResources.NivelDeVolumen,
                 My.Resources.StringResources.CambioDeVolumen,
                 My.Resources.StringResources.Mute,
                 My.Resources.StringResources.Comando,
                 My.Resources.StringResources.EjecutarAcciones,
                 My.Resources.StringResources.GPIO,
                 My.Resources.StringResources.Override,
                 My.Resources.StringResources.Mensaje,
                 My.Resources.StringResources.Rutar,
                 My.Resources.StringResources.AccionEVACzonal,
                 My.Resources.StringResources.AccionALERTzonal,
                 My.Resources.StringResources.AccionEMGzonal,
                 My.Resources.StringResources.AccionErrorExterno

                ' Show new action gui
                frmActionEditor = New clsActionEditor(id, type, subtype, action, args)
                frmActionEditor.pShow()

        End Select
    End Sub

    ''' <summary>
    ''' Closes the editor window through its own close handler; with no editor created, this does
    ''' nothing.
    ''' </summary>
    Public Sub pCloseActionEditor()
        If frmActionEditor IsNot Nothing Then
            frmActionEditor.hWindowClose()
        End If
    End Sub

    ''' <summary>
    ''' Takes the action produced for the add row: its text goes into the argument Value and the
    ''' action itself into the Tag, as in the list grid. The parameter is late bound, so the object
    ''' must expose an info member.
    ''' </summary>
    Public Sub pUpdateEditRowAction(action)
        ' Update new/edit row argument
        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Value = action.info
        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Tag = action
    End Sub

    ''' <summary>
    ''' True while a list cell is in edit mode, the same condition under which pDoSort skips
    ''' sorting.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        fbIsInEditMode = frmActionListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Re-applies the list through pShowList, keeping the current VA mode and switching only the
    ''' configuration flag.
    ''' </summary>
    Public Sub pUpdateEditMode(isConfig As Boolean)
        ' Update can edit property
        pShowList(_isVA, isConfig)
    End Sub

    ''' <summary>
    ''' Same request as pRequestActionList, but without touching the grid's read-only state.
    ''' </summary>
    Private Sub pRaiseStartActionManagement(isVa As Boolean)
        ' Force refresh on valid response
        _needDataRefresh = True
        ' Request action list from manager
        clsNEOcGUI.raiseStartEventManagement(isVa, My.Resources.StringResources.ActualizandoListaAcciones)
    End Sub

    ''' <summary>
    ''' Creates the single add row only when the edit grid is empty, so repeated calls never add a
    ''' second row; every other method addresses it as row 0. The row is frozen and painted in the
    ''' add-row colour, and its type cell becomes a combo.
    ''' </summary>
    Private Sub pAddRowAdd()
        ' Add date row if none present
        If frmActionEditDatagrid.dgvShowInfo.Rows.Count() = 0 Then
            ' Add new entry
            Dim row As DataGridViewRow = New DataGridViewRow()
            row.CreateCells(frmActionEditDatagrid.dgvShowInfo)
            row.Frozen = True
            row.Cells(COLS_EDIT.NAME).Value = Nothing
            row.Cells(COLS_EDIT.DESC).Value = Nothing
            If _isVA Then
                ' The type cell is replaced by a combo cell whose option list is chosen by _isVA
                ' at the time of the call.
                row.Cells(COLS_EDIT.TYPE) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_VA, 0)
            Else
                row.Cells(COLS_EDIT.TYPE) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_PA, 0)
            End If
            row.Cells(COLS_EDIT.SUBTYPE).Value = Nothing
            row.Cells(COLS_EDIT.SUBTYPE).ReadOnly = True
            row.Cells(COLS_EDIT.ARGUMENT).Value = Nothing
            row.Cells(COLS_EDIT.ARGUMENT).ReadOnly = True
            row.DefaultCellStyle.BackColor = DirectCast(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)

            frmActionEditDatagrid.dgvShowInfo.Rows.Add(row)
            ' Clearing the selection keeps the new row from showing as selected.
            frmActionEditDatagrid.dgvShowInfo.ClearSelection()

            ' Mark row present
            frmActionEditDatagrid.rowAddPresent = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the add row's cells for the given mode. It puts in a fresh type combo and a
    ''' read-only plain subtype cell that replaces any combo left by a previous type, and empties
    ''' name, description and argument, with no action in Tag. It expects the add row to exist at
    ''' index 0.
    ''' </summary>
    Private Sub pUpdateAddRow(isVa As Boolean)

        If isVa Then
            frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_VA, 0)
        Else
            frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_PA, 0)
        End If
        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.SUBTYPE, 0) = New DataGridViewTextBoxCell
        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.SUBTYPE, 0).ReadOnly = True
        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Value = ""
        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Tag = Nothing
        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.DESC, 0).Value = ""
        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.NAME, 0).Value = ""
    End Sub

    ''' <summary>
    ''' Resets the add row as the Reset button does. It then replays the type-change logic and the
    ''' read-only rules so that subtype and argument match the now empty type.
    ''' </summary>
    Private Sub pClearAddRow()
        ' Any exception, for instance when no add row is present, is swallowed, and the row is
        ' left as far as the reset got.
        Try
            ' force end edit
            frmActionEditDatagrid.dgvShowInfo.EndEdit()
            ' Clear add row
            With frmActionEditDatagrid.dgvShowInfo.Rows(0)
                .Cells(COLS_EDIT.NAME).Value = Nothing
                .Cells(COLS_EDIT.DESC).Value = Nothing
                If _isVA Then
                    ' The type combo is recreated so its selection starts over; its options follow
                    ' _isVA.
                    frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_VA, 0)
                Else
                    frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_PA, 0)
                End If
                .Cells(COLS_EDIT.TYPE).Value = Nothing
                .Cells(COLS_EDIT.SUBTYPE).Value = Nothing
                .Cells(COLS_EDIT.ARGUMENT).Value = Nothing
                .Cells(COLS_EDIT.ARGUMENT).Tag = Nothing

                ' Force argument update
                Dim arow As DataGridViewRow = frmActionEditDatagrid.dgvShowInfo.Rows(0)
                ' Passing the type column makes pUpdateRowCellsArgs take its type-changed path,
                ' which resets subtype, argument and Tag according to the cleared type.
                pUpdateRowCellsArgs(arow, COLS_EDIT.TYPE, True)

                ' Force cell update
                arow = frmActionEditDatagrid.dgvShowInfo.Rows(0)
                pUpdateRowCellsReadOnly(arow, True)

            End With

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sets up subtype and argument after a type or subtype change in either grid; col tells which.
    ''' A type change installs the subtype editor, clears the argument text, seeds Tag with an empty
    ''' action object and enables or disables the grid's edit button. A subtype change only reseeds
    ''' Tag. For the add row, types with no further arguments are applied at once through
    ''' raiseEditActionApply.
    ''' </summary>
    Private Sub pUpdateRowCellsArgs(ByRef row As DataGridViewRow, col As Integer, editRow As Boolean)
        Dim colType As Integer
        Dim colSType As Integer
        Dim colArg As Integer
        Dim actionId As String = String.Empty

        ' The add row has no ID column, so it uses cID_NEW_ACTION. List rows pass their own ID,
        ' which limits the immediate apply calls below to the add row.
        If editRow Then
            colType = COLS_EDIT.TYPE
            colSType = COLS_EDIT.SUBTYPE
            colArg = COLS_EDIT.ARGUMENT
            actionId = clsNEOcGUI.cID_NEW_ACTION
        Else
            colType = COLS.TYPE
            colSType = COLS.SUBTYPE
            colArg = COLS.ARGUMENT
            actionId = row.Cells(COLS.ID).Value
        End If

        ' Place action specific editor on the argument
        ' DEF COMANDOS 1.Operaciones, 2.No operaciones
        ' 1.Operaciones 1.Subytipo, 2.Comando
        ' Subytipo 1.UDP, 2.RS485
        ' Argumento data

        Select Case row.Cells(colType).Value
            ' Volume level, volume change and mute share the same setup: a subtype combo built
            ' from COMBO_OPS_SOURCE_ZONE with 1 as its second argument, and a Tag object of the
            ' kind that matches the type.
            Case My.Resources.StringResources.NivelDeVolumen
                If col = colType Then
                    row.Cells(colSType) = New clsCustomComboBoxDGVCell(COMBO_OPS_SOURCE_ZONE, 1)
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Volume
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If

                ElseIf col = colSType Then
                    ' A subtype change keeps the text cleared and starts a fresh action object,
                    ' dropping any arguments entered for the previous subtype.
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Volume
                End If

            Case My.Resources.StringResources.CambioDeVolumen
                If col = colType Then
                    row.Cells(colSType) = New clsCustomComboBoxDGVCell(COMBO_OPS_SOURCE_ZONE, 1)
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If

                ElseIf col = colSType Then
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr
                End If

            Case My.Resources.StringResources.Mute
                If col = colType Then
                    row.Cells(colSType) = New clsCustomComboBoxDGVCell(COMBO_OPS_SOURCE_ZONE, 1)
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Mute
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If

                ElseIf col = colSType Then
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Mute
                End If

            ' The command subtype combo uses different option lists in VA and PA mode. The
            ' argument starts as a UDP command object until a subtype is chosen.
            Case My.Resources.StringResources.Comando
                If col = colType Then
                    If _isVA Then
                        row.Cells(colSType) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTION_COMMAND_TYPE_VA, 1)
                    Else
                        row.Cells(colSType) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTION_COMMAND_TYPE_PA, 1)
                    End If
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Command_UDP
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If

                ElseIf col = colSType Then
                    row.Cells(colArg).Value = ""
                    ' Any subtype other than the UDP string, including an empty one, gets an RS485
                    ' command object.
                    If row.Cells(colSType).Value = My.Resources.StringResources.UDP Then
                        row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Command_UDP
                    Else
                        row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Command_RS485
                    End If
                End If
            ' A delay is edited inline: the argument cell becomes a time-only CalendarCell
            ' starting at 00:00:00, and the edit button is disabled. For the add row the delay is
            ' applied at once, with the time split on colons into three parts, "00", "00" and
            ' "00".
            Case My.Resources.StringResources.Retardo
                If col = colType Then
                    If col = colType Then
                        row.Cells(colSType).Value = ""
                        row.Cells(colArg) = New CalendarCell(CalendarCellFormat.TimeHMS, False)
                        row.Cells(colArg).Value = "00:00:00"
                        row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Delay
                        If editRow Then
                            btnEditNewAction.Enabled = False
                        Else
                            btnEditSelectedAction.Enabled = False
                        End If

                        If actionId = clsNEOcGUI.cID_NEW_ACTION Then
                            clsNEOcGUI.raiseEditActionApply(actionId, row.Cells(colType).Value, row.Cells(colSType).Value, row.Cells(colArg).Tag, DirectCast(row.Cells(colArg).Value, String).Split(":"))
                        End If

                    End If
                End If
            ' From here on the types take no subtype, so it is emptied, and each type seeds Tag
            ' with an action object. Every type except undo enables the edit button.
            Case My.Resources.StringResources.EjecutarAcciones

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Execute_Other_Actions
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.GPIO

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_GPIO
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.AccionErrorExterno

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Set_External_Fault
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.Override

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_GPIO
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.Mensaje

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Play_Msg
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.Rutar

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Route
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If
                End If

            ' Starting or stopping an emergency needs no argument, so for the add row the action
            ' is applied immediately with no argument array.
            Case My.Resources.StringResources.IniciarEmergencia

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Enter_EMG
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If

                    If actionId = clsNEOcGUI.cID_NEW_ACTION Then
                        clsNEOcGUI.raiseEditActionApply(actionId, row.Cells(colType).Value, row.Cells(colSType).Value, row.Cells(colArg).Tag, Nothing)
                    End If
                End If

            Case My.Resources.StringResources.DetenerEmergencia

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Exit_EMG
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If

                    If actionId = clsNEOcGUI.cID_NEW_ACTION Then
                        clsNEOcGUI.raiseEditActionApply(actionId, row.Cells(colType).Value, row.Cells(colSType).Value, row.Cells(colArg).Tag, Nothing)
                    End If
                End If

            ' Undo needs no arguments either; unlike the emergency types, it also disables the
            ' edit button.
            Case My.Resources.StringResources.DeshacerCambios

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Undo_Changes
                    If editRow Then
                        btnEditNewAction.Enabled = False
                    Else
                        btnEditSelectedAction.Enabled = False
                    End If

                    If actionId = clsNEOcGUI.cID_NEW_ACTION Then
                        clsNEOcGUI.raiseEditActionApply(actionId, row.Cells(colType).Value, row.Cells(colSType).Value, row.Cells(colArg).Tag, Nothing)
                    End If
                End If

            Case My.Resources.StringResources.AccionALERTzonal

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Alert_Zone
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.AccionEVACzonal

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Evac_Zone
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.AccionEMGzonal

                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Set_Zone_EMG
                    If editRow Then
                        btnEditNewAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = True
                    End If
                End If

            ' On a type change, an unrecognised type leaves subtype and argument empty, with no
            ' action in Tag.
            Case Else
                ' Reset argument and type     
                If col = colType Then
                    row.Cells(colSType).Value = ""
                    row.Cells(colArg).Value = ""
                    row.Cells(colArg).Tag = Nothing
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Sets which of subtype and argument the user may edit for the row's current type. In the edit
    ''' grid the column flags are set as well, because those columns start read-only and a read-only
    ''' column locks its cells whatever their own flag says.
    ''' </summary>
    Private Sub pUpdateRowCellsReadOnly(ByRef row As DataGridViewRow, editRow As Boolean)
        Dim colType As Integer
        Dim colSType As Integer
        Dim colArg As Integer

        If editRow Then
            colType = COLS_EDIT.TYPE
            colSType = COLS_EDIT.SUBTYPE
            colArg = COLS_EDIT.ARGUMENT
        Else
            colType = COLS.TYPE
            colSType = COLS.SUBTYPE
            colArg = COLS.ARGUMENT
        End If

        ' Place action specific editor on the argument
        Select Case row.Cells(colType).Value
            ' For volume, mute and command types, the subtype is editable only in the add row (Not
            ' editRow is True for the list), and the argument in both grids. For example, a list
            ' row of type NivelDeVolumen gets a locked subtype and an open argument.
            Case My.Resources.StringResources.NivelDeVolumen
                row.Cells(colSType).ReadOnly = Not editRow
                row.Cells(colArg).ReadOnly = False
                If editRow Then
                    row.DataGridView.Columns(colSType).ReadOnly = False
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If

            Case My.Resources.StringResources.CambioDeVolumen
                row.Cells(colSType).ReadOnly = Not editRow
                row.Cells(colArg).ReadOnly = False
                If editRow Then
                    row.DataGridView.Columns(colSType).ReadOnly = False
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If

            Case My.Resources.StringResources.Mute
                row.Cells(colSType).ReadOnly = Not editRow
                row.Cells(colArg).ReadOnly = False
                If editRow Then
                    row.DataGridView.Columns(colSType).ReadOnly = False
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If

            Case My.Resources.StringResources.Comando
                row.Cells(colSType).ReadOnly = Not editRow
                row.Cells(colArg).ReadOnly = False
                If editRow Then
                    row.DataGridView.Columns(colSType).ReadOnly = False
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If

            ' Delay: the subtype is locked and the argument stays open for the inline time editor.
            Case My.Resources.StringResources.Retardo
                row.Cells(colSType).ReadOnly = True
                row.Cells(colArg).ReadOnly = False
                If editRow Then
                    row.DataGridView.Columns(colSType).ReadOnly = True
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If

            ' Emergency start and stop and undo have no editable subtype or argument.
            Case My.Resources.StringResources.IniciarEmergencia,
                 My.Resources.StringResources.DetenerEmergencia,
                 My.Resources.StringResources.DeshacerCambios
                row.Cells(colSType).ReadOnly = True
                row.Cells(colArg).ReadOnly = True
                If editRow Then
                    row.DataGridView.Columns(colSType).ReadOnly = True
                    row.DataGridView.Columns(colArg).ReadOnly = True
                End If

            ' Types handled by the external editor keep the argument open so that a begin-edit on
            ' it can launch the editor; the subtype stays locked.
            Case My.Resources.StringResources.EjecutarAcciones,
                 My.Resources.StringResources.GPIO,
                 My.Resources.StringResources.Override,
                 My.Resources.StringResources.Mensaje,
                 My.Resources.StringResources.Rutar,
                 My.Resources.StringResources.AccionEMGzonal,
                 My.Resources.StringResources.AccionEVACzonal,
                 My.Resources.StringResources.AccionALERTzonal,
                 My.Resources.StringResources.AccionErrorExterno
                row.Cells(colSType).ReadOnly = True
                row.Cells(colArg).ReadOnly = False
                If editRow Then
                    row.DataGridView.Columns(colSType).ReadOnly = True
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If

            ' Any other type, or an empty one, locks both cells.
            Case Else
                row.Cells(colSType).ReadOnly = True
                row.Cells(colArg).ReadOnly = True
                If editRow Then
                    row.DataGridView.Columns(colSType).ReadOnly = True
                    row.DataGridView.Columns(colArg).ReadOnly = True
                End If

        End Select


        ' Only the edit grid is repainted at once, so its column flag changes show immediately.
        If editRow Then
            ' Refresh view
            row.DataGridView.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Flashes the add row twice between the selected and add-row colours, ending on the add-row
    ''' colour. Each step repaints explicitly and then sleeps 100 ms on the calling thread, about
    ''' 400 ms in all; no paint messages are processed during the sleeps. Errors such as a missing
    ''' row are ignored.
    ''' </summary>
    Private Sub pRowBlink()
        ' Blink method
        Try
            frmActionEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = DirectCast(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED, Color)
            frmActionEditDatagrid.dgvShowInfo.Refresh()
            System.Threading.Thread.Sleep(100)
            frmActionEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = DirectCast(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
            frmActionEditDatagrid.dgvShowInfo.Refresh()
            System.Threading.Thread.Sleep(100)
            frmActionEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = DirectCast(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED, Color)
            frmActionEditDatagrid.dgvShowInfo.Refresh()
            System.Threading.Thread.Sleep(100)
            frmActionEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = DirectCast(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
            frmActionEditDatagrid.dgvShowInfo.Refresh()
            System.Threading.Thread.Sleep(100)
        Catch ex As Exception

        End Try
    End Sub

#Region "Datagrid"
    ''' <summary>
    ''' Double-clicking a data cell starts editing with its content selected. Header clicks have row
    ''' index -1 and are ignored, and read-only cells do not enter edit mode.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            sender.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Custom ordering for the list grid. The edit grid is never reordered: each of its comparisons
    ''' is marked handled and keeps the default result 0.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        ' Sort based on id
        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmActionEditDatagrid.dgvShowInfo) Then
            ' Do not sort
            e.Handled = True
            Exit Sub
        End If

        ' A row with no ID compares as equal to any other row.
        If (sender(COLS.ID, e.RowIndex1).Value Is Nothing) Or (sender(COLS.ID, e.RowIndex2).Value Is Nothing) Then
            e.Handled = True
            Exit Sub
        End If

        ' IDs are compared as integers, so ascending order puts 9 before 10, where a text
        ' comparison would put "10" first. Columns other than ID fall through to the grid's
        ' default comparison.
        If e.Column.Index = COLS.ID Then
            Dim cell1Id As Integer = CInt(sender(COLS.ID, e.RowIndex1).Value)
            Dim cell2Id As Integer = CInt(sender(COLS.ID, e.RowIndex2).Value)

            If cell1Id > cell2Id Then
                e.SortResult = 1
            ElseIf cell2Id > cell1Id Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            ' Stop the sort with current sort values
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Applies an edit when a cell leaves edit mode in either grid, comparing the value with
    ''' _oldCellVal from pCellBeginEdit. A changed type or subtype reruns the argument setup and the
    ''' read-only rules, and a changed delay is rebuilt into its action object. In an editable list,
    ''' a changed name, description or delay is sent back through raiseAddAction, and an unchanged
    ''' delay cell gets its text back.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object,
                             e As DataGridViewCellEventArgs)
        Dim row As DataGridViewRow = sender.Rows(e.RowIndex)
        Dim editMode As Boolean
        Dim cId As Integer
        Dim cName As Integer
        Dim cDesc As Integer
        Dim [cType] As Integer
        Dim cSubtype As Integer
        Dim cArg As Integer

        ' The grid that raised the event selects the column map. cId is set only for the list,
        ' because the add row has no ID.
        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmActionEditDatagrid.dgvShowInfo) Then
            editMode = True
            cName = COLS_EDIT.NAME
            cDesc = COLS_EDIT.DESC
            [cType] = COLS_EDIT.TYPE
            cSubtype = COLS_EDIT.SUBTYPE
            cArg = COLS_EDIT.ARGUMENT
        Else
            editMode = False
            cId = COLS.ID
            cName = COLS.NAME
            cDesc = COLS.DESC
            [cType] = COLS.TYPE
            cSubtype = COLS.SUBTYPE
            cArg = COLS.ARGUMENT
        End If

        ' If new value is not the old one
        If _oldCellVal <> sender(e.ColumnIndex, e.RowIndex).Value Then

            ' Type and subtype changes recompute the argument setup first and the read-only rules
            ' second, because those rules read the type and cells just set.
            If ((e.ColumnIndex = [cType]) Or (e.ColumnIndex = cSubtype)) Then

                pUpdateRowCellsArgs(row, e.ColumnIndex, editMode)
                pUpdateRowCellsReadOnly(row, editMode)

            Else
                ' A delay typed in the add row is converted from its time text into hours, minutes
                ' and seconds, encoded with fBuildActionDelay, and decoded again with
                ' fDecodeAction so the cell shows the decoded text. For example, 01:30:05 gives
                ' hours 1, minutes 30 and seconds 5.
                If (e.ColumnIndex = cArg) And (sender([cType], e.RowIndex).Value = My.Resources.StringResources.Retardo) And (editMode = True) Then

                    ' HH:mm:ss with a null provider parses with the current culture and needs
                    ' two-digit fields, so 09:05:00 parses but 9:5:0 does not.
                    Dim newTime As DateTime = DateTime.ParseExact(sender(cArg, e.RowIndex).Value,
                                                  "HH:mm:ss",
                                                  Nothing)

                    ' A missing Tag gets a fresh delay object, so the cast below has something to
                    ' work on.
                    If sender(cArg, e.RowIndex).Tag Is Nothing Then
                        ' add the tag
                        sender(cArg, e.RowIndex).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Delay
                    End If

                    ' Build tag argument and action
                    Dim tmpAction As New MELDAREL.Device.NEO240EN.sT_ACTION
                    Dim tmpDelay As MELDAREL.Device.NEO240EN.sT_Action_Delay = DirectCast(sender(cArg, e.RowIndex).Tag, MELDAREL.Device.NEO240EN.sT_Action_Delay)

                    tmpDelay.hours = CUShort(newTime.Hour)
                    tmpDelay.minutes = CUShort(newTime.Minute)
                    tmpDelay.seconds = CUShort(newTime.Second)
                    ' fBuildActionDelay takes bytes, so each part goes through CByte; values from
                    ' a parsed time are at most 23, 59 and 59.
                    tmpDelay.action = MELDAREL.Device.NEO240EN.fBuildActionDelay(CByte(tmpDelay.hours), CByte(tmpDelay.minutes), CByte(tmpDelay.seconds))

                    tmpAction.action = tmpDelay.action
                    tmpDelay.info = MELDAREL.Device.NEO240EN.fDecodeAction(tmpAction).info

                    ' The updated delay is written back to Tag, and its decoded text replaces the
                    ' time string in the cell.
                    sender(cArg, e.RowIndex).Tag = tmpDelay
                    sender(cArg, e.RowIndex).Value = tmpDelay.info

                Else
                    ' Name, description and delay edits on list rows are the ones sent back. They
                    ' are sent only when the list grid itself is writable, that is, in
                    ' configuration mode.
                    If e.ColumnIndex = cName Or e.ColumnIndex = cDesc Or ((e.ColumnIndex = cArg) And (sender([cType], e.RowIndex).Value = My.Resources.StringResources.Retardo)) Then
                        Try
                            If (Not sender.ReadOnly) And (editMode = False) Then

                                ' A list delay is re-encoded the same way as in the add row before
                                ' it is sent.
                                If (e.ColumnIndex = cArg) And (sender([cType], e.RowIndex).Value = My.Resources.StringResources.Retardo) Then

                                    Dim aDate As DateTime = DateTime.ParseExact(sender(cArg, e.RowIndex).Value, "HH:mm:ss", Nothing)
                                    Dim newDelay As MELDAREL.Device.NEO240EN.sT_Action_Delay = sender(cArg, e.RowIndex).Tag
                                    newDelay.hours = CUShort(aDate.Hour)
                                    newDelay.minutes = CUShort(aDate.Minute)
                                    newDelay.seconds = CUShort(aDate.Second)
                                    newDelay.action = MELDAREL.Device.NEO240EN.fBuildActionDelay(CByte(newDelay.hours), CByte(newDelay.minutes), CByte(newDelay.seconds))
                                    Dim listAction As New MELDAREL.Device.NEO240EN.sT_ACTION
                                    listAction.action = newDelay.action
                                    newDelay.info = MELDAREL.Device.NEO240EN.fDecodeAction(listAction).info
                                    ' Update value
                                    sender(cArg, e.RowIndex).Tag = newDelay
                                End If

                                ' Refresh value
                                sender(cArg, e.RowIndex).Value = frmActionListDatagrid.dgvShowInfo(cArg, e.RowIndex).Tag.info

                                ' The whole row, with the action object from Tag as its argument,
                                ' is sent through raiseAddAction under the row's existing ID. Rows
                                ' without an action object are not sent.
                                If sender(cArg, e.RowIndex).Tag IsNot Nothing Then
                                    clsNEOcGUI.raiseAddAction(sender(cId, e.RowIndex).Value,
                                                              sender(cName, e.RowIndex).Value,
                                                              sender(cDesc, e.RowIndex).Value,
                                                              sender([cType], e.RowIndex).Value,
                                                              sender(cSubtype, e.RowIndex).Value,
                                                              sender(cArg, e.RowIndex).Tag)
                                End If
                            Else
                                If (editMode = True) And ((e.ColumnIndex = cArg) And (sender([cType], e.RowIndex).Value = My.Resources.StringResources.Retardo)) Then
                                    ' Force update
                                    clsNEOcGUI.raiseEditActionApply(clsNEOcGUI.cID_NEW_ACTION,
                                                                    sender([cType], 0).value,
                                                                    sender(cSubtype, 0).value,
                                                                    sender(cArg, 0).tag,
                                                                    DirectCast(sender(cArg, 0).value, String).Split(":"))
                                End If
                            End If

                        Catch ex As Exception
                            ' Previous value is not correct format do not raise add action
                        End Try
                    End If
                End If
            End If
        Else
            ' An unchanged delay cell still holds the HH:mm:ss string put there by pCellBeginEdit,
            ' so the decoded text from Tag is put back.
            If (e.ColumnIndex = cArg) And (sender([cType], e.RowIndex).Value = My.Resources.StringResources.Retardo) Then
                If sender(cArg, e.RowIndex).Tag.info IsNot Nothing Then
                    ' The informed field must be kept because it is mandatory.
                    sender(cArg, e.RowIndex).Value = sender(cArg, e.RowIndex).Tag.info
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs before a cell enters edit mode in either grid. On an argument cell, a delay swaps in a
    ''' time CalendarCell prefilled from its Tag, so hours 1, minutes 5 and seconds 0 become
    ''' 01:05:00. Any other type clicks the grid's edit button and cancels the inline edit. The
    ''' starting value is then saved for pCellEndEdit.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        ' Replace time cell argument on calender cell if delay

        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(Me.frmActionEditDatagrid.dgvShowInfo) Then

            If sender.currentcell.columnindex = COLS_EDIT.ARGUMENT Then
                If sender(COLS_EDIT.TYPE, e.RowIndex).Value = My.Resources.StringResources.Retardo Then
                    Dim tmp As Object = Nothing

                    tmp = sender(COLS_EDIT.ARGUMENT, e.RowIndex).Tag
                    ' Replacing the cell drops its Tag, so the action object is saved beforehand
                    ' and attached to the new cell afterwards.
                    sender(COLS_EDIT.ARGUMENT, e.RowIndex) = New CalendarCell(CalendarCellFormat.TimeHMS, False)
                    sender(COLS_EDIT.ARGUMENT, e.RowIndex).Value = String.Format("{0:00}", tmp.hours) & ":" & String.Format("{0:00}", tmp.minutes) & ":" & String.Format("{0:00}", tmp.seconds)
                    sender(COLS_EDIT.ARGUMENT, e.RowIndex).Tag = tmp
                Else
                    ' For non-delay arguments the inline edit is cancelled and the add row's edit
                    ' button is clicked instead, leaving the change to that button's Click
                    ' handler.
                    btnEditNewAction.PerformClick()
                    e.Cancel = True
                End If
            End If
        Else
            If sender.currentcell.columnindex = COLS.ARGUMENT Then
                If sender(COLS.TYPE, e.RowIndex).Value = My.Resources.StringResources.Retardo Then
                    Dim tmp As Object = Nothing

                    tmp = sender(COLS.ARGUMENT, e.RowIndex).Tag
                    sender(COLS.ARGUMENT, e.RowIndex) = New CalendarCell(CalendarCellFormat.TimeHMS, False)
                    sender(COLS.ARGUMENT, e.RowIndex).Value = String.Format("{0:00}", tmp.hours) & ":" & String.Format("{0:00}", tmp.minutes) & ":" & String.Format("{0:00}", tmp.seconds)
                    sender(COLS.ARGUMENT, e.RowIndex).Tag = tmp
                Else
                    ' The list's edit-selected button plays the same role for list rows.
                    btnEditSelectedAction.PerformClick()
                    e.Cancel = True
                End If
            End If
        End If
        ' Saved even for a cancelled edit. For a delay cell it is the HH:mm:ss string just
        ' written, which is what pCellEndEdit compares against.
        _oldCellVal = sender(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Double-clicking a list column header sets that column's width in pixels to its FillWeight,
    ''' for example 150 for name, 65 for type and 300 for argument.
    ''' </summary>
    Private Sub pSetDefaultColumnWidth(sender As Object, e As DataGridViewCellMouseEventArgs)
        ' Set default column with
        sender.Columns(e.ColumnIndex).Width = Me.frmActionListDatagrid.dgvShowInfo.Columns(e.ColumnIndex).FillWeight
    End Sub

    ''' <summary>
    ''' Keeps the add row unselectable and remembers the single selected list row in _selectedRow.
    ''' </summary>
    Private Sub pSelectionChanged(sender As Object, e As EventArgs)
        ' The static flag keeps its value between calls and blocks reentry, since selecting or
        ' clearing rows in code raises this event again.
        Static selectionChangedByCode As Boolean = False

        ' Check if call is not from the edit mode
        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(Me.frmActionEditDatagrid.dgvShowInfo) Then
            ' Selection in the edit grid is always cleared, so its single row never appears
            ' selected.
            sender.clearSelection()
            Exit Sub
        End If

        If selectionChangedByCode Then
            Exit Sub
        End If

        selectionChangedByCode = True

        ' Avoid selection on the add row while pAddRowAdd is executed and show colors
        Me.frmActionListDatagrid.dgvShowInfo.EndEdit()

        ' Only a single selected row is tracked; with none or several selected, _selectedRow keeps
        ' its last value.
        If Me.frmActionListDatagrid.dgvShowInfo.SelectedRows.Count() = 1 Then
            ' Save last selected row

            If Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Index >= 0 Then
                Me._selectedRow = Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Index
            Else
                ' A selected row without a valid index is deselected. The previous row is restored
                ' if it is still inside the grid and above row 0; otherwise the selection is
                ' cleared and _selectedRow falls back to 0.
                Me.frmActionListDatagrid.dgvShowInfo.Rows(0).Selected = False
                If (Me._selectedRow > 0) And (Me._selectedRow < Me.frmActionListDatagrid.dgvShowInfo.Rows.Count) Then
                    Me.frmActionListDatagrid.dgvShowInfo.Rows(Me._selectedRow).Selected = True
                Else
                    Me.frmActionListDatagrid.dgvShowInfo.ClearSelection()
                    Me._selectedRow = 0
                End If
            End If
        End If
        selectionChangedByCode = False

    End Sub

    ''' <summary>
    ''' Any value change in the add row reruns the panel resize handler, since auto-sized rows can
    ''' change height with their content.
    ''' </summary>
    Private Sub pCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(Me.frmActionEditDatagrid.dgvShowInfo) Then
            hFrmActionPanelResize()
        End If
    End Sub
#End Region

End Class

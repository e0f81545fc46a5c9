' Builds a condition screen from a horizontal SplitContainer: the bottom panel holds a sortable
' list grid of existing conditions and the top panel holds a one-row entry grid for a new
' condition. The constructor builds both grids, their columns and toolbar buttons, and wires
' shared grid events to handlers that tell the grids apart by comparing the sender. A refresh
' cycle runs in order: pRequestConditionList sets editability, sets _needDataRefresh and raises
' the start event through clsNEOcGUI. The caller then feeds rows through pAddConditionListEntry,
' which inserts or updates by Id, and pDataRefreshed prunes rows and re-sorts. Name and
' description edits in the list are reported back through clsNEOcGUI.raiseConditionExpression,
' while Argument edits are redirected to the edit buttons.
Option Explicit On
Option Infer Off
Imports System.Threading
Imports System.ComponentModel

Partial Public Class clsFormConditionList
    Implements System.IDisposable


    ''' <summary>
    ''' Column indexes of the list grid. They are only valid because the constructor adds the
    ''' columns in exactly this order: four text columns, then the four checkbox columns INUSE,
    ''' ACTIVE, VA and PA. Reordering either side breaks every Cells(COLS.x) access.
    ''' </summary>
    Private Enum COLS As Integer
        ID = 0
        NAME = 1
        DESC = 2
        ARGUMENT = 3
        INUSE = 4
        ACTIVE = 5
        VA = 6
        PA = 7
    End Enum

    ''' <summary>
    ''' Column indexes of the entry grid. It has no Id or flag columns, so these indexes differ from
    ''' COLS for the same field; for example, NAME is 0 here but 1 in the list grid.
    ''' </summary>
    Private Enum COLS_EDIT As Integer
        NAME = 0
        DESC = 1
        ARGUMENT = 2
    End Enum

#Region "Objects"

#End Region


#Region "Properties"
    ''' <summary>
    ''' Set by pNeedDataRefresh and pRaiseStartConditionManagement, and cleared by pDataRefreshed.
    ''' Pruning and sorting therefore run at most once per requested refresh.
    ''' </summary>
    Private _needDataRefresh As Boolean = False

    Private _isVA As Boolean = False
    ''' <summary>
    ''' Read by pRequestConditionList to decide whether the list grid is read-only as a whole or
    ''' editable per column.
    ''' </summary>
    Private _isConfig As Boolean = False

    Private ACTION_ADD As String = My.Resources.StringResources.Añadir
    Private ACTION_DELETE As String = My.Resources.StringResources.Eliminar
    Private ACTION_EDIT As String = My.Resources.StringResources.Editar
    Private ACTION_DUP As String = My.Resources.StringResources.Duplicar
#End Region


#Region "Constructors"

    Sub New()
        frmConditionEditDatagrid = Nothing
        frmConditionListDatagrid = Nothing
        frmConditionEditor = Nothing
        ' A horizontal orientation stacks Panel1 above Panel2, so the entry grid sits on top of
        ' the list. The fixed splitter leaves sizing to the Resize handler.
        frmConditionsPanel = New SplitContainer()
        frmConditionsPanel.Dock = DockStyle.Fill
        frmConditionsPanel.Orientation = Orientation.Horizontal
        frmConditionsPanel.IsSplitterFixed = True
        AddHandler frmConditionsPanel.Resize, AddressOf hFrmConditionPanelResize
        '-----------------------
        ' frmConditionListDatagrid
        '-----------------------
        frmConditionListDatagrid = New clsFrmDatagridTemplate()
        ' A Form must have TopLevel set to False before it can be hosted inside a panel's
        ' Controls, as is done at the end of this constructor.
        frmConditionListDatagrid.TopLevel = False
        frmConditionListDatagrid.Dock = DockStyle.Fill
        ' A non-top-level form stays invisible until Show is called, even after it is added to a
        ' container.
        frmConditionListDatagrid.Show()
        frmConditionListDatagrid.pnlTopBar.Height = 25
        frmConditionListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Condiciones
        'create table
        With frmConditionListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            ' The list starts fully read-only. pRequestConditionList clears this flag in
            ' configuration mode, and then each column's own ReadOnly decides which cells can be
            ' edited.
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            ' With Fill mode, only the columns whose AutoSizeMode is Fill (Name, Desc and
            ' Argument) share the width left after the fixed columns, in proportion to FillWeight
            ' 150:250:400. For example, 800 spare pixels give 150, 250 and 400.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' Each Add appends a column, so the order of these calls fixes the indexes that COLS
            ' assumes.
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
            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 3 * 50
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            ' Limits typed names to 31 characters. The cast succeeds because Columns.Add(name,
            ' header) creates a text box column.
            CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
            .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 200
                .FillWeight = 5 * 50
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            ' Descriptions are limited to 63 characters. The Argument column gets no limit because
            ' its edits are routed to the editor instead of being typed in the cell.
            CType(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63
            .Columns.Add(COLS.ARGUMENT, My.Resources.StringResources.Argumento)
            With .Columns(COLS.ARGUMENT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 300
                .FillWeight = 8 * 50
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            ' The four checkbox columns have AutoSizeMode None, so they keep fixed widths (75, 75,
            ' 40, 40) and take no part in the fill-weight split. They are read-only because their
            ' values come only from pAddConditionListEntry and pUpdateConditionsStatus.
            Dim newCol As New DataGridViewCheckBoxColumn()
            newCol.HeaderText = My.Resources.StringResources.EnUso
            newCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            newCol.MinimumWidth = 75
            newCol.Width = 75
            newCol.FillWeight = 75
            newCol.SortMode = DataGridViewColumnSortMode.Automatic
            newCol.Resizable = DataGridViewTriState.False
            newCol.CellTemplate = New DataGridViewCheckBoxCell()
            newCol.ReadOnly = True
            .Columns.Add(newCol)

            Dim newCol1 As New DataGridViewCheckBoxColumn()
            newCol1.HeaderText = My.Resources.StringResources.Activo
            newCol1.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            newCol1.MinimumWidth = 75
            newCol1.Width = 75
            newCol1.FillWeight = 75
            newCol1.SortMode = DataGridViewColumnSortMode.Automatic
            newCol1.Resizable = DataGridViewTriState.False
            newCol1.CellTemplate = New DataGridViewCheckBoxCell()
            newCol1.ReadOnly = True
            .Columns.Add(newCol1)

            Dim newColVa As New DataGridViewCheckBoxColumn()
            newColVa.HeaderText = My.Resources.StringResources.VA
            newColVa.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            newColVa.MinimumWidth = 40
            newColVa.Width = 40
            newColVa.FillWeight = 40
            newColVa.SortMode = DataGridViewColumnSortMode.Automatic
            newColVa.Resizable = DataGridViewTriState.False
            newColVa.CellTemplate = New DataGridViewCheckBoxCell()
            newColVa.ReadOnly = True
            .Columns.Add(newColVa)

            Dim newColPa As New DataGridViewCheckBoxColumn()
            newColPa.HeaderText = My.Resources.StringResources.PA
            newColPa.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            newColPa.MinimumWidth = 40
            newColPa.Width = 40
            newColPa.FillWeight = 40
            newColPa.SortMode = DataGridViewColumnSortMode.Automatic
            newColPa.Resizable = DataGridViewTriState.False
            newColPa.CellTemplate = New DataGridViewCheckBoxCell()
            newColPa.ReadOnly = True
            newColPa.Visible = True
            .Columns.Add(newColPa)
        End With

        ' - mouse events handling
        '----------------------
        '  4.3.1.3 Initialize Events Processing
        '----------------------------------
        AddHandler frmConditionListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        ' Custom comparison is needed only for the Id column; see pSortCompare.
        AddHandler frmConditionListDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare
        AddHandler frmConditionListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmConditionListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        ' Double-clicking a header resets that column's width to its FillWeight. For example, the
        ' Name column returns to 150 pixels and Id to 50.
        AddHandler frmConditionListDatagrid.dgvShowInfo.ColumnHeaderMouseDoubleClick, AddressOf pSetDefaultColumnWidth

        '----------------------------------
        '  4.3.1.4 FORM UP TOOLBAR FUNCTION BUTTONS
        '----------------------------------
        btnEditSelectedCondition = New ToolStripButton
        With btnEditSelectedCondition
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = CInt(clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT)
            .Text = My.Resources.StringResources.EditarSeleccionada & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            ' The list toolbar buttons start disabled. The SelectionChanged handler enables them
            ' according to how many rows are selected.
            .Enabled = False
        End With
        ' The same click handler is also attached to btnEditNewCondition, so one handler serves
        ' both grids' edit buttons.
        AddHandler btnEditSelectedCondition.Click, AddressOf pEditSelectedConditionMouseClick
        btnDeleteSelectedCondition = New ToolStripButton
        With btnDeleteSelectedCondition
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = CInt(clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT)
            .Text = My.Resources.StringResources.EliminarSeleccionada
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        AddHandler btnDeleteSelectedCondition.Click, AddressOf pDeleteSelectedConditionMouseClick
        btnDuplicateSelectedCondition = New ToolStripButton
        With btnDuplicateSelectedCondition
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = CInt(clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT)
            .Text = My.Resources.StringResources.Duplicar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        AddHandler btnDuplicateSelectedCondition.Click, AddressOf pDuplicateSelectedConditionMouseClick
        '----------------------------------
        '  4.3.1.4 Add functions to the toolbars function buttons from 4.3.1.4 to 4.3.1.4
        '----------------------------------
        frmConditionListDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnEditSelectedCondition, btnDeleteSelectedCondition, btnDuplicateSelectedCondition})
        ' The list toolbar is visible. The entry grid's toolbar is hidden further below.
        frmConditionListDatagrid.tsToolBar.Show()


        '-----------------------
        ' frmConditionEditDatagrid
        '-----------------------
        frmConditionEditDatagrid = New clsFrmDatagridTemplate()
        frmConditionEditDatagrid.TopLevel = False
        ' Docked to the top of Panel1, so the single entry row takes only the height it needs.
        frmConditionEditDatagrid.Dock = DockStyle.Top
        frmConditionEditDatagrid.Show()
        frmConditionEditDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NuevaCondicion
        frmConditionEditDatagrid.pnlTopBar.Height = 25
        'create table
        With frmConditionEditDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            ' Unlike the list grid, the entry grid is editable from the start, because its only
            ' row is where the user types a new condition.
            .ReadOnly = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Columns.Add(COLS_EDIT.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS_EDIT.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 3 * 50
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            CType(.Columns(COLS_EDIT.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
            .Columns.Add(COLS_EDIT.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS_EDIT.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 200
                .FillWeight = 5 * 50
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            CType(.Columns(COLS_EDIT.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63
            .Columns.Add(COLS_EDIT.ARGUMENT, My.Resources.StringResources.Argumento)
            With .Columns(COLS_EDIT.ARGUMENT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 300
                .FillWeight = 8 * 50
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
        End With
        ' Creates the single frozen entry row now that the columns exist. pAddRowAdd indexes cells
        ' by COLS_EDIT, so it must run after the three Columns.Add calls.
        pAddRowAdd()

        ' - mouse events handling
        '----------------------
        '  4.3.1.3 Initialize Events Processing
        '----------------------------------
        AddHandler frmConditionEditDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmConditionEditDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmConditionEditDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        ' Only the entry grid gets CellValueChanged. Typing into its wrapped cells can change the
        ' row height, so the panel layout is recalculated.
        AddHandler frmConditionEditDatagrid.dgvShowInfo.CellValueChanged, AddressOf pCellValueChanged

        '----------------------------------
        '  4.3.1.4 FORM UP TOOLBAR FUNCTION BUTTONS
        '----------------------------------
        btnEditNewCondition = New ToolStripButton
        With btnEditNewCondition
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = CInt(clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT)
            .Text = My.Resources.StringResources.Editar & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        ' Shares its handler with btnEditSelectedCondition. pCellBeginEdit clicks this button when
        ' an Argument cell of the entry grid is about to be edited.
        AddHandler btnEditNewCondition.Click, AddressOf pEditSelectedConditionMouseClick

        btnAddNewCondition = New ToolStripButton
        With btnAddNewCondition
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = CInt(clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT)
            .Text = My.Resources.StringResources.Añadir
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler btnAddNewCondition.Click, AddressOf pAddNewConditionMouseClick
        '----------------------------------
        btnReplaceSelectedCondition = New ToolStripButton
        With btnReplaceSelectedCondition
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = CInt(clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT)
            .Text = My.Resources.StringResources.Reemplazar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            ' Starts hidden and disabled. The selection handler later toggles only its Enabled
            ' state, together with the list buttons.
            .Visible = False
        End With
        AddHandler btnReplaceSelectedCondition.Click, AddressOf pReplaceSelectedConditionMouseClick
        '----------------------------------
        btnClear = New ToolStripButton
        With btnClear
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = CInt(clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT)
            .Text = My.Resources.StringResources.Reset
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler btnClear.Click, AddressOf pClearAddRow
        '----------------------------------
        '  4.3.1.4 Add functions to the toolbars function buttons from 4.3.1.4 to 4.3.1.4
        '----------------------------------

        frmConditionEditDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnAddNewCondition, btnReplaceSelectedCondition, btnEditNewCondition, btnClear})
        ' The entry toolbar is built and populated, but it is hidden here.
        frmConditionEditDatagrid.tsToolBar.Hide()


        ' Panel2 is the lower panel in horizontal orientation, so the list goes below the entry
        ' grid.
        frmConditionsPanel.Panel2.Controls.Add(frmConditionListDatagrid)
        frmConditionsPanel.Panel1.Controls.Add(frmConditionEditDatagrid)
        ' Collapsing Panel1 shows only the list at first. The whole container stays hidden until
        ' it is shown again.
        frmConditionsPanel.Panel1Collapsed = True
        frmConditionsPanel.Hide()
    End Sub
#Region "IDisposable Support"
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' _disposed is set only on the explicit disposing path, so a repeated Dispose call does
    ''' nothing. Only the list form is disposed here.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                _disposed = True
                frmConditionListDatagrid.Dispose()
            End If
        End If
    End Sub
#End Region

#End Region


#Region "functions"

    ''' <summary>
    ''' Returns False when no editor has been created, so callers need no null check.
    ''' </summary>
    Public Function fbConditionEditorIsVisible() As Boolean
        If frmConditionEditor IsNot Nothing Then
            Return frmConditionEditor.fbEditorIsVisible()
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reports whether the editor's trigger list is waiting for data. As with the method above,
    ''' False is returned when no editor exists.
    ''' </summary>
    Public Function fbConditionEditorNeeDataRefresh() As Boolean
        If frmConditionEditor IsNot Nothing Then
            Return frmConditionEditor.frmTriggerList.fbNeedDataRefresh()
        Else
            Return False
        End If
    End Function

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Completes a pending refresh. The method does nothing unless _needDataRefresh is set, and it
    ''' clears the flag first. coIdCol must be keyed by Id text, because Collection.Contains looks
    ''' up keys, not values. A Nothing or empty collection clears the list. The rows are then
    ''' re-sorted.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal coIdCol As Microsoft.VisualBasic.Collection)
        If _needDataRefresh = True Then
            _needDataRefresh = False

            If coIdCol IsNot Nothing Then
                If coIdCol.Count > 0 Then
                    ' Walks backwards so that removing a row does not shift the indexes of the
                    ' rows still to be visited.
                    For ciInd As Int32 = frmConditionListDatagrid.dgvShowInfo.RowCount - 1 To 0 Step -1
                        Dim crRow As DataGridViewRow = frmConditionListDatagrid.dgvShowInfo.Rows(ciInd)
                        ' The Id goes through CInt and then ToString, which normalises the cell
                        ' text. For example, a cell holding " 07" becomes "7" and matches the key
                        ' "7".
                        If coIdCol.Contains(CInt(crRow.Cells(0).Value).ToString) = False Then
                            frmConditionListDatagrid.dgvShowInfo.Rows.Remove(crRow)    'remove filtered items
                        End If
                    Next
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If

            pDoSort()
        End If
    End Sub

    ''' <summary>
    ''' Re-applies the user's current sort column and direction, defaulting to the Id column in
    ''' ascending order. The sort is skipped while a cell is being edited. Exceptions thrown by Sort
    ''' are swallowed, which leaves the row order unchanged.
    ''' </summary>
    Private Sub pDoSort()
        'ordina la lista in base alla colonna selezionata
        If frmConditionListDatagrid.dgvShowInfo.IsCurrentCellInEditMode = False Then
            _sortingColumn = frmConditionListDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = frmConditionListDatagrid.dgvShowInfo.SortOrder
            If _sortingColumn Is Nothing Then
                _sortingColumn = frmConditionListDatagrid.dgvShowInfo.Columns(0)
            End If
            If _sortDirection = SortOrder.None Then
                _sortDirection = SortOrder.Ascending
            End If
            Dim lsDir As ListSortDirection
            If _sortDirection = SortOrder.Descending Then
                lsDir = ListSortDirection.Descending
            Else
                lsDir = ListSortDirection.Ascending
            End If
            Try
                frmConditionListDatagrid.dgvShowInfo.Sort(_sortingColumn, lsDir)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Marks the list as needing data. With resetAddRow set, it also recreates the entry row, but
    ''' pAddRowAdd only adds a row when the entry grid is empty.
    ''' </summary>
    Public Sub pNeedDataRefresh(Optional ByVal resetAddRow As Boolean = False)
        If resetAddRow Then
            pAddRowAdd()
        End If
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Starts a refresh cycle. It sets editability, flags the refresh, then asks the parent through
    ''' clsNEOcGUI for the conditions, passing isVA along. Outside configuration mode the whole grid
    ''' is read-only, and the column flags below have no effect.
    ''' </summary>
    Public Sub pRequestConditionList(ByVal isVA As Boolean)
        'request list of conditions to parent
        frmConditionListDatagrid.dgvShowInfo.ReadOnly = (_isConfig = False)

        If _isConfig Then
            '  Editable fields
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.ACTIVE).ReadOnly = True
            ' Argument is left editable, but pCellBeginEdit cancels in-cell editing of it and
            ' opens the editor instead.
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.ARGUMENT).ReadOnly = False
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.DESC).ReadOnly = False
            ' Non Editable fields
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.ID).ReadOnly = True
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.INUSE).ReadOnly = True
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.NAME).ReadOnly = False
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.PA).ReadOnly = True
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.VA).ReadOnly = True
        End If

        pNeedDataRefresh()


        '   start of condition management
        pRaiseStartConditionManagement(isVA)

    End Sub

    ''' <summary>
    ''' Inserts or updates a list row keyed by Id. The search is linear and stops at the first row
    ''' with an equal Id, so a repeated Id overwrites that row instead of adding a duplicate. ACTIVE
    ''' is not set here and is left to pUpdateConditionsStatus.
    ''' </summary>
    Public Sub pAddConditionListEntry(ByVal id As String, ByVal name As String, ByVal desc As String, ByVal argument As String,
                                      ByVal inuse As Boolean, ByVal validForVA As Boolean, ByVal validForPA As Boolean)
        'Add a new row into the table Conditions list
        Dim crConditionRow As DataGridViewRow = Nothing
        Dim liNewRow As Boolean = True
        For Each crRow As DataGridViewRow In frmConditionListDatagrid.dgvShowInfo.Rows
            If crRow.Cells(COLS.ID).Value = id Then
                crConditionRow = crRow
                liNewRow = False
                Exit For
            End If
        Next
        If liNewRow Then
            ' CreateCells builds cells from the grid's column templates. The flag cells are then
            ' replaced with popup-style checkbox cells.
            crConditionRow = New DataGridViewRow
            crConditionRow.CreateCells(frmConditionListDatagrid.dgvShowInfo)
            'define entry field for the new row
            'entry for the flag columns of the new row is a checkbox
            crConditionRow.Cells(COLS.INUSE) = New DataGridViewCheckBoxCell()
            CType(crConditionRow.Cells(COLS.INUSE), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            crConditionRow.Cells(COLS.ACTIVE) = New DataGridViewCheckBoxCell()
            CType(crConditionRow.Cells(COLS.ACTIVE), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            crConditionRow.Cells(COLS.VA) = New DataGridViewCheckBoxCell()
            CType(crConditionRow.Cells(COLS.VA), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            crConditionRow.Cells(COLS.PA) = New DataGridViewCheckBoxCell()
            CType(crConditionRow.Cells(COLS.PA), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
        End If
        With crConditionRow
            'Id
            .Cells(COLS.ID).Value = id
            'Name
            .Cells(COLS.NAME).Value = name
            'Description
            .Cells(COLS.DESC).Value = desc
            'Argument
            .Cells(COLS.ARGUMENT).Value = argument
            'In Use
            .Cells(COLS.INUSE).Value = inuse
            'Va
            .Cells(COLS.VA).Value = validForVA
            'Pa
            .Cells(COLS.PA).Value = validForPA
        End With
        ' New rows are inserted at index 0, so they appear at the top until pDataRefreshed
        ' re-sorts the list.
        If liNewRow Then
            'insert row inside the table
            frmConditionListDatagrid.dgvShowInfo.Rows.Insert(0, crConditionRow)
        End If
    End Sub

    ''' <summary>
    ''' Marks each row active or inactive from a list of active Ids. Active rows get a checked
    ''' ACTIVE box and OrangeRed text; all other rows get an unchecked box and black text. A Nothing
    ''' array is treated as empty, which marks every row inactive. Ids must fit a Byte (0–255),
    ''' because CByte throws for values outside that range. For example, with active = {3, 9}, the
    ''' row with Id "9" turns OrangeRed and the row with Id "4" stays black.
    ''' </summary>
    Public Sub pUpdateConditionsStatus(active() As Byte)
        If active Is Nothing Then active = New Byte() {}

        Dim slActive As String
        Dim loClr As Color

        ' update table row color based of active condition
        For Each crRow As DataGridViewRow In frmConditionListDatagrid.dgvShowInfo.Rows
            loClr = Color.Black
            slActive = CByte(crRow.Cells(COLS.ID).Value)
            If active.Contains(CByte(slActive)) Then
                crRow.Cells(COLS.ACTIVE).Value = True
                loClr = Color.OrangeRed
            Else
                crRow.Cells(COLS.ACTIVE).Value = False
            End If
            crRow.DefaultCellStyle.ForeColor = loClr
        Next
    End Sub

    ''' <summary>
    ''' Hides the container and raises the stop event, the counterpart of the start event raised by
    ''' pRequestConditionList.
    ''' </summary>
    Public Sub pHideList()
        frmConditionsPanel.Hide()
        pRaiseStopConditionManagement()
    End Sub
    ''' <summary>
    ''' Clears the rows through the template's helper. It then records the grid's current sort
    ''' column and order, which pDoSort reads again on its next run.
    ''' </summary>
    Public Sub pClearList()
        'delete all items from table
        frmConditionListDatagrid.dgvShowInfoRowsClear()
        _sortingColumn = frmConditionListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmConditionListDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmConditionListDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return frmConditionListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function


    ''' <summary>
    ''' Re-shows the list with the new configuration flag, keeping the stored _isVA.
    ''' </summary>
    Public Sub pUpdateEditMode(ByVal isConfig As Boolean)
        pShowList(_isVA, isConfig)


    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Sets the refresh flag before raising the start event, so rows that arrive in reply are
    ''' pruned and sorted by pDataRefreshed. The resource text is passed along for display while the
    ''' list updates.
    ''' </summary>
    Private Sub pRaiseStartConditionManagement(ByVal isVa As Boolean)
        '   enable data refresh
        _needDataRefresh = True
        'request list of conditions to parent
        clsNEOcGUI.raiseStartEventManagement(isVa, My.Resources.StringResources.ActualizandoListaCondiciones)
    End Sub
    Private Sub pRaiseStopConditionManagement()
        clsNEOcGUI.raiseStopEventManagement()
    End Sub

    ''' <summary>
    ''' Builds the single entry row only when the entry grid is empty, so repeated calls never add a
    ''' second row. Freezing keeps it in place, and the distinct back color marks it as the add row.
    ''' The template's rowAddPresent flag records that the row exists.
    ''' </summary>
    Private Sub pAddRowAdd()
        If frmConditionEditDatagrid.dgvShowInfo.Rows.Count = 0 Then
            Dim crRowAdd As New DataGridViewRow
            crRowAdd.CreateCells(frmConditionEditDatagrid.dgvShowInfo)
            crRowAdd.Frozen = True
            crRowAdd.Cells(COLS_EDIT.ARGUMENT).Value = Nothing
            crRowAdd.Cells(COLS_EDIT.NAME).Value = Nothing
            crRowAdd.Cells(COLS_EDIT.DESC).Value = Nothing
            crRowAdd.DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
            frmConditionEditDatagrid.dgvShowInfo.Rows.Add(crRowAdd)
            frmConditionEditDatagrid.dgvShowInfo.ClearSelection()
            frmConditionEditDatagrid.rowAddPresent = True
        End If
    End Sub

    ''' <summary>
    ''' Blanks the three cells of row 0. This method is wired to btnClear.Click without the usual
    ''' event parameters, which VB allows through relaxed delegates. If the entry grid has no row,
    ''' the exception is swallowed.
    ''' </summary>
    Private Sub pClearAddRow()
        '   Clear the first row (the rowAdd) 
        Try
            With frmConditionEditDatagrid.dgvShowInfo.Rows(0)
                .Cells(COLS_EDIT.NAME).Value = Nothing
                .Cells(COLS_EDIT.DESC).Value = Nothing
                .Cells(COLS_EDIT.ARGUMENT).Value = Nothing
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Enables the buttons by selection count. With one row, all four buttons are enabled. With
    ''' several rows, only delete is enabled. With none, all four are disabled. If the sender is the
    ''' entry grid, its selection is cleared instead, so its single row never shows as selected.
    ''' </summary>
    Private Sub frmConditionListDatagrid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmConditionListDatagrid.evDgvShowInfoSelectionChanged
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmConditionEditDatagrid.dgvShowInfo) Then
            sender.ClearSelection()
        Else
            If frmConditionListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                btnDeleteSelectedCondition.Enabled = True
                btnEditSelectedCondition.Enabled = True
                btnDuplicateSelectedCondition.Enabled = True
                btnReplaceSelectedCondition.Enabled = True
            ElseIf frmConditionListDatagrid.dgvShowInfo.SelectedRows.Count > 1 Then
                btnDeleteSelectedCondition.Enabled = True
                btnEditSelectedCondition.Enabled = False
                btnDuplicateSelectedCondition.Enabled = False
                btnReplaceSelectedCondition.Enabled = False
            Else
                btnDeleteSelectedCondition.Enabled = False
                btnEditSelectedCondition.Enabled = False
                btnDuplicateSelectedCondition.Enabled = False
                btnReplaceSelectedCondition.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flashes the entry row twice between the selected and add-row colors. Each Refresh forces an
    ''' immediate repaint because the 100 ms sleeps block the UI thread, so the whole flash takes
    ''' about 400 ms. Exceptions are swallowed when row 0 is missing.
    ''' </summary>
    Private Sub pRowBlink()
        Try
            With frmConditionEditDatagrid.dgvShowInfo
                'popup row add for filter to user
                .Rows(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED, Color)
                .Refresh()
                Thread.Sleep(100)
                .Rows(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
                .Refresh()
                Thread.Sleep(100)
                .Rows(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED, Color)
                .Refresh()
                Thread.Sleep(100)
                .Rows(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
                .Refresh()
                Thread.Sleep(100)
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the list grid is wired to this handler. The width comes from FillWeight, so the VA
    ''' column resets to 40 pixels and Argument to 400.
    ''' </summary>
    Private Sub pSetDefaultColumnWidth(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)
        With frmConditionListDatagrid.dgvShowInfo
            .Columns(e.ColumnIndex).Width = CInt(.Columns(e.ColumnIndex).FillWeight)
        End With
    End Sub

    ''' <summary>
    ''' RowIndex is -1 for a header double-click, which must not start editing. BeginEdit(True)
    ''' selects the whole cell text.
    ''' </summary>
    Private Sub pEditCell(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            sender.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' For both grids, an edit that starts in the Argument column is cancelled and the matching
    ''' edit button is clicked instead, which routes argument changes through the editor. The column
    ''' is read from the current cell, not from e. Otherwise the cell's value before editing is
    ''' saved in _oldCellVal for pCellEndEdit to compare. The list branch does not return early, so
    ''' it also saves that value after cancelling.
    ''' </summary>
    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmConditionListDatagrid.dgvShowInfo) Then
            If sender.currentcell.columnindex = COLS.ARGUMENT Then
                btnEditSelectedCondition.PerformClick()
                e.Cancel = True
            End If
        ElseIf CType(sender, clsDoubleBufferedDatagrid).Equals(frmConditionEditDatagrid.dgvShowInfo) Then
            If sender.currentcell.columnindex = COLS_EDIT.ARGUMENT Then
                btnEditNewCondition.PerformClick()
                e.Cancel = True
                Return
            End If
        End If
        _oldCellVal = sender(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Reports a changed name or description only when the committed value differs from the value
    ''' saved in pCellBeginEdit. The report carries the row's Id, its Argument text converted by
    ''' fsConvertText2Cond, its name and its description. Edits in the entry grid raise nothing
    ''' here.
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmConditionListDatagrid.dgvShowInfo) Then
            If e.ColumnIndex = COLS.NAME Or e.ColumnIndex = COLS.DESC Then
                'a cella name or desc has been changed
                Dim crRow As DataGridViewRow = frmConditionListDatagrid.dgvShowInfo.Rows(e.RowIndex)
                If _oldCellVal <> crRow.Cells(e.ColumnIndex).Value Then
                    'alert the parent that a Condition has been Expressioned
                    clsNEOcGUI.raiseConditionExpression(CStr(crRow.Cells(COLS.ID).Value), clsFormConditionEditor.fsConvertText2Cond(CStr(crRow.Cells(COLS.ARGUMENT).Value)), CStr(crRow.Cells(COLS.NAME).Value), CStr(crRow.Cells(COLS.DESC).Value))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setting Handled on the entry grid without a SortResult leaves every comparison equal. For
    ''' the Id column, the text is compared as integers, so "9" sorts before "10", whereas string
    ''' order would put "10" first. Other list columns fall through to the default comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        'fa in modo che la lista venga ordinata in base alla colonna selezionata e correttamente in caso di colonna Id
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmConditionEditDatagrid.dgvShowInfo) Then
            e.Handled = True
        ElseIf e.Column.Index = 0 Then
            Dim intA As Integer = CInt(sender(COLS.ID, e.RowIndex1).Value)
            Dim intB As Integer = CInt(sender(COLS.ID, e.RowIndex2).Value)
            If intA > intB Then
                e.SortResult = 1
            ElseIf intB > intA Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Recalculates the panel layout after the entry row changes, because wrapped text can change
    ''' its height. Changes in the list grid are ignored here.
    ''' </summary>
    Private Sub pCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmConditionEditDatagrid.dgvShowInfo) Then
            hFrmConditionPanelResize()
        End If
    End Sub
#End Region


End Class

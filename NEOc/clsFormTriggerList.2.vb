' Builds and runs a trigger management panel: a horizontal SplitContainer with a one-row grid for
' composing a trigger in its upper panel and a grid listing existing triggers in its lower panel.
' The constructor creates both grids, their columns and toolbar buttons and wires grid events, and
' pShowList and pHideList show the panel and raise start and stop events. Outside code then fills
' rows through pAddTriggerListEntry and pUpdateTriggersStatus and finishes with pDataRefreshed,
' which acts only while the _needDataRefresh flag is set. Both grids share pUpdateRowCellsArgs and
' pUpdateRowCellsReadOnly, which reshape the argument cells from the text in a row's type cell.
' Edits leave the class through clsNEOcGUI.raiseAddTrigger.
Imports System.ComponentModel

Partial Public Class clsFormTriggerList
    Implements IDisposable

#Region "Declarations"

    ' Trigger panel

    ' Sub-panels of trigger panel

    Public Enum COLS As Integer
        ''' <summary>
        ''' Column indices of the list grid, numbered 0 to 11 in declaration order. The constructor
        ''' adds columns in exactly this order, so each value equals its column's index. Code
        ''' elsewhere relies on that, for example Columns.Item(9) in pRequestTriggerList, so
        ''' reordering members or Add calls breaks those lookups.
        ''' </summary>
        [ID]
        [CODE]
        [NAME]
        [DESC]
        [TYPE]
        [ARG1]
        [ARG2]
        [ARG3]
        [INUSE]
        [ACTIVE]
        ''' <summary>
        ''' VA and PA are the last two checkbox columns, indexes 10 and 11. pAddTriggerListEntry
        ''' fills them from its validForVA and validForPA arguments.
        ''' </summary>
        [VA]
        [PA]
    End Enum
    ''' <summary>
    ''' Column indices of the edit grid. There is no CODE column, so TYPE is 3 here but 4 in COLS,
    ''' and every argument column is one lower. The shared helpers pick the index set through their
    ''' editRow flag.
    ''' </summary>
    Private Enum COLS_EDIT As Integer
        [ID]
        [NAME]
        [DESC]
        [TYPE]
        [ARG1]
        [ARG2]
        [ARG3]
    End Enum

    ''' <summary>
    ''' These buttons are created and given Click handlers with AddHandler in the constructor.
    ''' WithEvents is not what connects them.
    ''' </summary>
    Friend WithEvents btnDuplicateSelectedTrigger As ToolStripButton
    Friend WithEvents btnDeleteSelectedTrigger As ToolStripButton
    Friend WithEvents btnAddTrigger As ToolStripButton
    ''' <summary>
    ''' Created disabled and hidden. The list grid's selection handler toggles Enabled, and its
    ''' clicks go to the same handler as btnAddTrigger, which tells the two apart by sender.
    ''' </summary>
    Friend WithEvents btnReplaceTrigger As ToolStripButton
    Friend WithEvents btnClear As ToolStripButton

#End Region

    ''' <summary>
    ''' Builds the whole panel in order: the split container, the list grid with its columns and
    ''' buttons, then the edit grid with its entry row and buttons. Both grids are then put into the
    ''' container. The panel starts hidden with the edit half collapsed, so only pShowList with
    ''' isConfig True reveals the composer.
    ''' </summary>
    Public Sub New()
        ' Triggers
        '----------------------------------------------------------------------------------------------------
        frmTriggersPanel = New SplitContainer
        frmTriggersPanel.Dock = DockStyle.Fill
        frmTriggersPanel.Orientation = Orientation.Horizontal
        ' The split position is fixed for the user, and the resize handler wired below sets the
        ' layout instead.
        frmTriggersPanel.IsSplitterFixed = True
        AddHandler frmTriggersPanel.Resize, AddressOf hFrmTriggerPanelResize

        ' Create list of time triggers
        '----------------------------------------------------------------------------------------------------
        frmTriggerListDatagrid = New clsFrmDatagridTemplate
        ' clsFrmDatagridTemplate is used as a Form. TopLevel must be False before it is added to
        ' the split panel's Controls, because WinForms rejects a top-level form as a child
        ' control.
        frmTriggerListDatagrid.TopLevel = False
        frmTriggerListDatagrid.Dock = DockStyle.Fill
        ' A child form stays invisible until shown, so Show is called before it is docked into the
        ' panel.
        frmTriggerListDatagrid.Show()
        ' Set title
        frmTriggerListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Disparadores
        frmTriggerListDatagrid.pnlTopBar.Height = 25

        ' Set edit mode
        With frmTriggerListDatagrid.dgvShowInfo
            ' The list grid starts fully read-only. pRequestTriggerList later clears the
            ' grid-level flag in config mode and decides column by column which cells stay locked.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' Each column's Name is its enum index as text and its header is a resource string.
            ' The With block that follows looks the column up by the integer index, which works
            ' only because the Adds follow the COLS order.
            .Columns.Add((CInt(COLS.ID)).ToString, My.Resources.StringResources.Id)
            With .Columns(CInt(COLS.ID))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add((CInt(COLS.CODE)).ToString, My.Resources.StringResources.Codigo)
            With .Columns(CInt(COLS.CODE))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 60
                .Width = 60
                .FillWeight = 60
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With
            ' NAME and the description and argument columns are marked writable, but they are
            ' editable only once the grid-level ReadOnly is cleared in config mode.
            .Columns.Add((CInt(COLS.NAME)).ToString, My.Resources.StringResources.Nombre)
            With .Columns(CInt(COLS.NAME))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            CType(.Columns(CInt(COLS.NAME)), DataGridViewTextBoxColumn).MaxInputLength = 31 ' 30 chars + NULL
            .Columns.Add((CInt(COLS.DESC)).ToString, My.Resources.StringResources.Descripcion)
            With .Columns(CInt(COLS.DESC))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 200
                .FillWeight = 250
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            CType(.Columns(CInt(COLS.DESC)), DataGridViewTextBoxColumn).MaxInputLength = 63 ' 60 chars + NULL
            ' The type column holds display text from pAddTriggerListEntry rather than a code.
            ' pUpdateRowCellsArgs and pUpdateRowCellsReadOnly select their behaviour by matching
            ' this text against resource strings.
            .Columns.Add((CInt(COLS.TYPE)).ToString, My.Resources.StringResources.Tipo)
            With .Columns(CInt(COLS.TYPE))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 125
                .Width = 125
                .FillWeight = 125
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' In this grid the argument headers stay as the generic resource text plus a digit,
            ' because only the edit grid's headers are rewritten per trigger type.
            .Columns.Add((CInt(COLS.ARG1)).ToString, My.Resources.StringResources.Argumento + "1")
            With .Columns(CInt(COLS.ARG1))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add((CInt(COLS.ARG2)).ToString, My.Resources.StringResources.Argumento + "2")
            With .Columns(CInt(COLS.ARG2))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add((CInt(COLS.ARG3)).ToString, My.Resources.StringResources.Argumento + "3")
            With .Columns(CInt(COLS.ARG3))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With

            ' In use
            Dim inUseCol As New DataGridViewCheckBoxColumn()
            With inUseCol
                .HeaderText = My.Resources.StringResources.EnUso
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
                ' Users cannot toggle these boxes. Their values come only from
                ' pAddTriggerListEntry for in use, VA and PA, and from pUpdateTriggersStatus for
                ' active.
                .ReadOnly = True
            End With
            .Columns.Add(inUseCol)

            ' Active
            Dim activeCol As New DataGridViewCheckBoxColumn()
            With activeCol
                .HeaderText = My.Resources.StringResources.Activo
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
                .ReadOnly = True
            End With
            .Columns.Add(activeCol)

            ' Operational modes
            Dim validForVACol As New DataGridViewCheckBoxColumn()
            With validForVACol
                .HeaderText = My.Resources.StringResources.VA
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 40
                .Width = 40
                .FillWeight = 40
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
                .ReadOnly = True
            End With
            .Columns.Add(validForVACol)
            Dim validForPACol As New DataGridViewCheckBoxColumn()
            With validForPACol
                .HeaderText = My.Resources.StringResources.PA
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 40
                .Width = 40
                .FillWeight = 40
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
                .ReadOnly = True
                .Visible = True
            End With
            .Columns.Add(validForPACol)
        End With

        ' The same double-click, begin-edit and end-edit handlers serve both grids. Each handler
        ' compares its sender with frmTriggerEditDatagrid.dgvShowInfo to tell them apart. The
        ' custom sort comparer is attached only through the list template's evSortCompare.
        AddHandler frmTriggerListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmTriggerListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmTriggerListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmTriggerListDatagrid.evSortCompare, AddressOf pSortCompare

        ' Add trigger toolbar buttons
        btnDeleteSelectedTrigger = New ToolStripButton
        With btnDeleteSelectedTrigger
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EliminarSeleccionado
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            ' Delete starts disabled and is enabled only when the selection handler sees at least
            ' one selected list row.
            .Enabled = False
        End With
        AddHandler btnDeleteSelectedTrigger.Click, AddressOf pDeleteSelectedTriggerMouseClick

        btnDuplicateSelectedTrigger = New ToolStripButton
        With btnDuplicateSelectedTrigger
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Duplicar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            ' Duplicate starts disabled and is enabled only when exactly one list row is selected.
            .Enabled = False
        End With
        AddHandler btnDuplicateSelectedTrigger.Click, AddressOf pDuplicateSelectedTriggerMouseClick

        ' The toolbar is shown here, but pShowList shows or hides it again on every call,
        ' depending on isConfig.
        frmTriggerListDatagrid.tsToolBar.Items.AddRange({btnDeleteSelectedTrigger, btnDuplicateSelectedTrigger})
        frmTriggerListDatagrid.tsToolBar.Show()

        ' Create list of time triggers for editing
        '----------------------------------------------------------------------------------------------------
        frmTriggerEditDatagrid = New clsFrmDatagridTemplate
        frmTriggerEditDatagrid.TopLevel = False
        ' The edit grid is docked to the top of the upper split panel rather than filling it. The
        ' panel's resize handler then arranges the remaining space.
        frmTriggerEditDatagrid.Dock = DockStyle.Top
        frmTriggerEditDatagrid.Show()
        ' Set title
        frmTriggerEditDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NuevoDisparador
        frmTriggerEditDatagrid.pnlTopBar.Height = 25

        ' Set edit mode
        With frmTriggerEditDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            ' Unlike the list grid, this grid is editable from the start. Its argument cells are
            ' still locked individually until a type is chosen.
            .ReadOnly = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Columns.Add((CInt(COLS_EDIT.ID)).ToString, My.Resources.StringResources.Id)
            With .Columns(CInt(COLS_EDIT.ID))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' The ID column exists only to keep the column layout aligned with COLS_EDIT. It
                ' is hidden, and pAddRowAdd and pClearAddRow clear its Tag and value.
                .Visible = False
            End With
            .Columns.Add((CInt(COLS_EDIT.NAME)).ToString, My.Resources.StringResources.Nombre)
            With .Columns(CInt(COLS_EDIT.NAME))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            CType(.Columns(CInt(COLS_EDIT.NAME)), DataGridViewTextBoxColumn).MaxInputLength = 31 ' 30 chars + NULL
            .Columns.Add((CInt(COLS_EDIT.DESC)).ToString, My.Resources.StringResources.Descripcion)
            With .Columns(CInt(COLS_EDIT.DESC))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 200
                .FillWeight = 250
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            CType(.Columns(CInt(COLS_EDIT.DESC)), DataGridViewTextBoxColumn).MaxInputLength = 63 ' 60 chars + NULL
            .Columns.Add((CInt(COLS_EDIT.TYPE)).ToString, My.Resources.StringResources.Tipo)
            With .Columns(CInt(COLS_EDIT.TYPE))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 125
                .Width = 125
                .FillWeight = 125
                ' TYPE is writable here because pAddRowAdd replaces the cell with a combo box from
                ' which the user picks the trigger type.
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add((CInt(COLS_EDIT.ARG1)).ToString, My.Resources.StringResources.Argumento + "1")
            With .Columns(CInt(COLS_EDIT.ARG1))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add((CInt(COLS_EDIT.ARG2)).ToString, My.Resources.StringResources.Argumento + "2")
            With .Columns(CInt(COLS_EDIT.ARG2))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add((CInt(COLS_EDIT.ARG3)).ToString, My.Resources.StringResources.Argumento + "3")
            With .Columns(CInt(COLS_EDIT.ARG3))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With

            ' Creates the single entry row. It must run after every column exists, because
            ' CreateCells copies the grid's current column templates. The current _isVA value
            ' decides which type list the combo gets.
            pAddRowAdd()
        End With

        AddHandler frmTriggerEditDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmTriggerEditDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmTriggerEditDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        ' Only the edit grid reports value changes, and only to re-run the panel resize handler.
        AddHandler frmTriggerEditDatagrid.dgvShowInfo.CellValueChanged, AddressOf pCellValueChanged
        ' Add trigger toolbar buttons
        btnAddTrigger = New ToolStripButton
        With btnAddTrigger
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Añadir
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler btnAddTrigger.Click, AddressOf pAddTriggerMouseClick

        btnReplaceTrigger = New ToolStripButton
        With btnReplaceTrigger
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
        ' Left clicking to add = replace the selected triggers in the list
        AddHandler btnReplaceTrigger.Click, AddressOf pAddTriggerMouseClick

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
        ' The reset button calls pClearAddRow, which takes no parameters. VB's relaxed delegate
        ' conversion lets AddHandler bind it to Click anyway.
        AddHandler btnClear.Click, AddressOf pClearAddRow
        frmTriggerEditDatagrid.tsToolBar.Items.AddRange({btnAddTrigger, btnReplaceTrigger, btnClear})
        frmTriggerEditDatagrid.tsToolBar.Hide()

        ' Add to the panel
        '----------------------------------------------------------------------------------------------------
        frmTriggersPanel.Panel2.Controls.Add(frmTriggerListDatagrid)
        frmTriggersPanel.Panel1.Controls.Add(frmTriggerEditDatagrid)
        frmTriggersPanel.Panel1Collapsed = True
        frmTriggersPanel.Hide()
    End Sub

    ' Dispose
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Standard dispose pattern: the real work is in the Boolean overload, and SuppressFinalize
        ' skips finalization once resources are released.
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ' Dispose
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' _disposed makes repeated calls do nothing. The flag is set and the two grid forms and
        ' the container are disposed only when disposing is True, so a call with False has no
        ' effect.
        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True
                frmTriggerListDatagrid.Dispose()
                frmTriggerEditDatagrid.Dispose()
                frmTriggersPanel.Dispose()
            End If
        End If
    End Sub

#Region "Modifying Triggers"

    ''' <summary>
    ''' Lets callers ask whether a refresh has been requested but not yet finished by
    ''' pDataRefreshed.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Finishes a refresh cycle. It acts only while _needDataRefresh is set and clears the flag
    ''' first. trIdCol is a VB Collection whose keys are trigger IDs as text; list rows whose ID is
    ''' not a key are removed. Nothing or an empty collection clears the whole list. The remaining
    ''' rows are then re-sorted with pDoSort. Example: rows with IDs 1, 2, 3 and keys "1" and "3"
    ''' leave rows 1 and 3.
    ''' </summary>
    Public Sub pDataRefreshed(trIdCol As Microsoft.VisualBasic.Collection)
        frmTriggersPanel.SuspendLayout()
        If _needDataRefresh Then
            _needDataRefresh = False
            ' Remove rows from list that were done
            If trIdCol Is Nothing Then
                pClearList()
            ElseIf trIdCol.Count > 0 Then
                ' Walks backwards so that removing a row never shifts a row that has not been
                ' visited yet.
                For c As Integer = frmTriggerListDatagrid.dgvShowInfo.RowCount - 1 To 0 Step -1
                    Dim row As DataGridViewRow = frmTriggerListDatagrid.dgvShowInfo.Rows.Item(c)
                    ' Contains on a Collection tests keys. The cell value goes through CInt and
                    ' back to text, so "007" in the cell is looked up as "7".
                    If Not trIdCol.Contains((CInt(row.Cells.Item(0).Value)).ToString) Then
                        frmTriggerListDatagrid.dgvShowInfo.Rows.Remove(row)
                    End If
                Next
            Else
                pClearList()
            End If
            ' Sort it
            pDoSort()
        End If
        frmTriggersPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Re-applies the grid's current sort after rows change. It returns at once while a cell is
    ''' being edited. With no sorted column it falls back to ID ascending. Sort raises SortCompare,
    ''' so pSortCompare supplies numeric ID ordering, and any exception from Sort is caught and
    ''' discarded.
    ''' </summary>
    Private Sub pDoSort()
        If frmTriggerListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then Exit Sub

        _sortingColumn = frmTriggerListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmTriggerListDatagrid.dgvShowInfo.SortOrder
        ' COLS.ID converts to index 0, so the fallback is the ID column.
        If _sortingColumn Is Nothing Then _sortingColumn = frmTriggerListDatagrid.dgvShowInfo.Columns.Item(COLS.ID)
        If _sortDirection = SortOrder.None Then _sortDirection = SortOrder.Ascending

        Dim direction As ListSortDirection
        ' The grid reports SortOrder but Sort takes ListSortDirection, so the value is mapped.
        ' Anything other than Descending, including the None already replaced above, sorts
        ' ascending.
        If _sortDirection = SortOrder.Descending Then
            direction = ListSortDirection.Descending
        Else
            direction = ListSortDirection.Ascending
        End If
        Try
            frmTriggerListDatagrid.dgvShowInfo.Sort(_sortingColumn, direction)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Marks that new data is expected, so the next pDataRefreshed prunes and re-sorts. With
    ''' resetAddRow it also calls pAddRowAdd, which adds the entry row only if the edit grid is
    ''' empty.
    ''' </summary>
    Public Sub pNeedDataRefresh(Optional resetAddRow As Boolean = False)
        If resetAddRow Then pAddRowAdd()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Sets the list grid's editability from _isConfig, so pShowList must set that field first. It
    ''' then flags a pending refresh and raises the start-management event that asks for the list.
    ''' </summary>
    Public Sub pRequestTriggerList(isVA As Boolean)
        frmTriggerListDatagrid.dgvShowInfo.ReadOnly = Not _isConfig
        If _isConfig Then
            ' The numbers are COLS indexes: 0 ID, 1 CODE, 2 NAME, 3 DESC, 4 TYPE, 5 to 7 ARG1 to
            ' ARG3, 8 INUSE, 9 ACTIVE, 10 VA, 11 PA. Only name, description and the three
            ' arguments become editable.
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(9).ReadOnly = True ' active
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(5).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(6).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(7).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(1).ReadOnly = True
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(3).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(0).ReadOnly = True
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(8).ReadOnly = True ' in use
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(2).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(11).ReadOnly = True ' pa
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(4).ReadOnly = True
            frmTriggerListDatagrid.dgvShowInfo.Columns.Item(10).ReadOnly = True ' va
        End If

        pNeedDataRefresh()
        pRaiseStartTriggerManagement(isVA)
    End Sub

    ''' <summary>
    ''' Reports whether a list cell is in edit mode, so callers can wait before pushing updates that
    ''' pDoSort would skip anyway.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        Return frmTriggerListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Inserts or updates one list row keyed by ID. An existing row is reused; otherwise a row is
    ''' built from the grid's templates. The type character becomes display text, and the argument
    ''' cells are rebuilt for that type before the arguments are written in order ARG1, ARG2, ARG3,
    ''' each followed by the update that prepares the next cell. Flags and read-only state come
    ''' last, all inside SuspendLayout and ResumeLayout.
    ''' </summary>
    Public Sub pAddTriggerListEntry(ByVal id As String, ByVal code As String, name As String, ByVal description As String, ByVal type As Char, ByVal arg_1 As Object, ByVal arg_2 As Object, ByVal arg_3 As Object,
                                    ByVal inuse As Boolean, validForVA As Boolean, validForPA As Boolean)
        Dim trRow As DataGridViewRow = Nothing
        Dim isNew As Boolean = True
        Dim rowIndex As Integer = 0
        Dim operationModeText As String = String.Empty

        frmTriggersPanel.SuspendLayout()
        '-------------------------------------------------
        ' Check if it's a new row into de list
        '-------------------------------------------------
        For Each row As DataGridViewRow In frmTriggerListDatagrid.dgvShowInfo.Rows
            ' The ID cell was filled from this same id parameter when the row was created, so a
            ' text match finds the earlier entry.
            If row.Cells.Item(0).Value = id Then
                ' We found the row with a previous entry
                trRow = row
                rowIndex = row.Index
                isNew = False
                Exit For
            End If
        Next

        If isNew Then
            ' New row
            trRow = New DataGridViewRow
            ' CreateCells sizes the row to the grid's twelve columns. The four checkbox cells are
            ' then replaced only to give them the Popup flat style.
            trRow.CreateCells(frmTriggerListDatagrid.dgvShowInfo)
            trRow.Cells.Item(8) = New DataGridViewCheckBoxCell
            CType(trRow.Cells.Item(8), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            trRow.Cells.Item(9) = New DataGridViewCheckBoxCell
            CType(trRow.Cells.Item(9), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            trRow.Cells.Item(10) = New DataGridViewCheckBoxCell
            CType(trRow.Cells.Item(10), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            trRow.Cells.Item(11) = New DataGridViewCheckBoxCell
            CType(trRow.Cells.Item(11), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
        End If

        trRow.Cells.Item(COLS.ID).Value = id
        trRow.Cells.Item(COLS.CODE).Value = code
        trRow.Cells.Item(COLS.NAME).Value = name
        trRow.Cells.Item(COLS.DESC).Value = description

        ' Several codes share one text: "U", "R" and "r" all show as Comando, and "E" and "V" both
        ' show as Evento. An unknown character gives an empty type, which pUpdateRowCellsArgs
        ' treats through Case Else by blanking the arguments.
        Select Case type
            Case "I"c : operationModeText = My.Resources.StringResources.NivelEntrada
            Case "C"c : operationModeText = My.Resources.StringResources.Condicion
            Case "U"c
                operationModeText = My.Resources.StringResources.Comando
            Case "R"c
                operationModeText = My.Resources.StringResources.Comando
            Case "r"c
                operationModeText = My.Resources.StringResources.Comando
            Case "D"c : operationModeText = My.Resources.StringResources.Fecha
            Case "E"c, "V"c : operationModeText = My.Resources.StringResources.Evento
            Case "G"c : operationModeText = My.Resources.StringResources.GPIOentrada
            Case "e"c : operationModeText = My.Resources.StringResources.ECIentrada
            Case "T"c : operationModeText = My.Resources.StringResources.Tiempo
            Case "A"c : operationModeText = My.Resources.StringResources.ZALROVIO
            Case "S"c : operationModeText = My.Resources.StringResources.EstadoDelSistema
            Case Else : operationModeText = String.Empty
        End Select
        ' After this text is set and locked, pUpdateRowCellsArgs is called for the TYPE column.
        ' That call replaces the argument cells with new editor cells, so it must come before any
        ' argument value is written; values written earlier would be lost with the old cell
        ' objects.
        trRow.Cells.Item(COLS.TYPE).Value = operationModeText
        trRow.Cells.Item(COLS.TYPE).ReadOnly = True
        '-------------------------------------------------
        ' Depending on the type, different arguments are needed
        '-------------------------------------------------
        pUpdateRowCellsArgs(trRow, COLS.TYPE, False)

        '-------------------------------------------------
        ' Depending on the type, different arguments are needed
        '-------------------------------------------------
        If operationModeText = My.Resources.StringResources.NivelEntrada Or operationModeText = My.Resources.StringResources.GPIOentrada Then
            ' Select entry
            Dim cel As clsCustomComboBoxDGVCell = trRow.Cells.Item(COLS.ARG1)
            ' For these two types ARG1 is now a combo cell, and arg_1 is used as an index into its
            ' items. For NivelEntrada index 0 is the Cualquiera entry and index n is source n-1,
            ' so arg_1 = 2 selects sources(1).
            cel.Value = cel.Items.Item(CInt(arg_1)) ' = entry, 0 = cualquiera
        Else
            ' Every other type stores ARG1 as text. The next pUpdateRowCellsArgs call, for ARG1,
            ' only has an effect for Fecha and Tiempo, where it rebuilds ARG2 and ARG3 to suit the
            ' chosen subtype before ARG2 is written.
            trRow.Cells.Item(COLS.ARG1).Value = arg_1.ToString
        End If
        ' Clean cells below
        pUpdateRowCellsArgs(trRow, COLS.ARG1, False)

        trRow.Cells.Item(COLS.ARG2).Value = arg_2.ToString
        ' The ARG2 update only matters for Comando: it sets ARG3's input limit for the chosen
        ' format and may rewrite ARG3, which is overwritten on the next line anyway.
        pUpdateRowCellsArgs(trRow, COLS.ARG2, False)
        trRow.Cells.Item(COLS.ARG3).Value = arg_3.ToString

        ' ACTIVE is not set here. It comes only from pUpdateTriggersStatus.
        trRow.Cells.Item(COLS.INUSE).Value = inuse
        trRow.Cells.Item(COLS.VA).Value = validForVA
        trRow.Cells.Item(COLS.PA).Value = validForPA

        ' ... and add the new row
        If isNew Then frmTriggerListDatagrid.dgvShowInfo.Rows.Insert(rowIndex, trRow)
        ' A new row is inserted at rowIndex, which stays 0, so new triggers appear at the top
        ' until the next sort. The read-only pass then targets index 0 for a new row or the
        ' existing row's own index. With editRow False it does not force a repaint.
        pUpdateRowCellsReadOnly(frmTriggerListDatagrid.dgvShowInfo.Rows.Item(rowIndex), False)
        frmTriggersPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Marks which listed triggers are currently active. active holds trigger codes. Each row whose
    ''' CODE exactly matches one gets its ACTIVE box checked and orange-red text, and every other
    ''' row with a code is unchecked and black. Rows with no code are left untouched. Example:
    ''' active = {"A1"} highlights only the row whose code is "A1".
    ''' </summary>
    Public Sub pUpdateTriggersStatus(active As String())
        ' Nothing is treated as an empty array, which clears the active mark from every coded row.
        If active Is Nothing Then active = {}
        frmTriggersPanel.SuspendLayout()
        Dim triggerCode As String
        Dim foreColor As Color
        For Each row As DataGridViewRow In frmTriggerListDatagrid.dgvShowInfo.Rows
            foreColor = Color.Black
            triggerCode = CStr(row.Cells.Item(COLS.CODE).Value)
            If triggerCode IsNot Nothing Then
                If active.Contains(triggerCode) Then
                    row.Cells(CInt(COLS.ACTIVE)).Value = True
                    foreColor = Color.OrangeRed
                Else
                    row.Cells(CInt(COLS.ACTIVE)).Value = False
                End If
                row.DefaultCellStyle.ForeColor = foreColor
            End If
        Next
        frmTriggersPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Shows the panel in VA or PA mode and in view or config mode. A mode change resets the entry
    ''' row and reloads its type list. Config mode expands the composer and shows both toolbars;
    ''' view mode hides them. pRequestTriggerList then flags a refresh and raises the start event,
    ''' and the panel is shown, resized and the main toolbar updated.
    ''' </summary>
    Public Sub pShowList(isVA As Boolean, Optional isConfig As Boolean = False)
        frmTriggersPanel.SuspendLayout()
        ' The entry row is rebuilt only when the VA flag actually changes, so re-showing in the
        ' same mode keeps what the user typed.
        If _isVA <> isVA Then
            _isVA = isVA
            pClearAddRow()
            pUpdateAddRow(_isVA)
        End If
        _isConfig = isConfig
        If _isConfig Then
            frmTriggersPanel.Panel1Collapsed = False
            frmTriggerEditDatagrid.tsToolBar.Show()
            frmTriggerListDatagrid.tsToolBar.Show()
        Else
            frmTriggersPanel.Panel1Collapsed = True
            frmTriggerEditDatagrid.tsToolBar.Hide()
            frmTriggerListDatagrid.tsToolBar.Hide()
        End If
        pRequestTriggerList(_isVA)
        frmTriggerListDatagrid.dgvShowInfo.ClearSelection()
        frmTriggersPanel.Show()
        hFrmTriggerPanelResize()
        clsNEOcGUI.frmMain.viewProps.tsEventEditMode.pEnableToolbar(General.Sistema.SysStatus.SysCtrlActive)
        frmTriggersPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Hides the panel and raises the stop-management event that pairs with the start event raised
    ''' by pShowList.
    ''' </summary>
    Public Sub pHideList()
        frmTriggersPanel.Hide()
        pRaiseStopTriggerManagement()
    End Sub

    ''' <summary>
    ''' Empties the list, then copies back whatever sort column and order the grid now reports, so
    ''' the next pDoSort falls back to its defaults if the grid reports none.
    ''' </summary>
    Public Sub pClearList()
        frmTriggerListDatagrid.dgvShowInfoRowsClear()
        ' Reset sort column, if any
        _sortingColumn = frmTriggerListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmTriggerListDatagrid.dgvShowInfo.SortOrder
    End Sub

    ''' <summary>
    ''' Reflects the list grid form's own Visible flag, not the split container's.
    ''' </summary>
    Public Function fbIsVisible() As Boolean
        Return frmTriggerListDatagrid.Visible
    End Function

    ''' <summary>
    ''' Switches between view and config mode by re-running pShowList with the current VA flag,
    ''' which also requests the list again.
    ''' </summary>
    Public Sub pUpdateEditMode(isConfig As Boolean)
        pShowList(_isVA, isConfig)
    End Sub

#End Region

#Region "Raising Events"

    ''' <summary>
    ''' Sets the refresh flag before raising the event, so the reply handled by pDataRefreshed is
    ''' treated as a refresh. The resource text is passed along as the status message.
    ''' </summary>
    Private Sub pRaiseStartTriggerManagement(isVa As Boolean)
        _needDataRefresh = True
        clsNEOcGUI.raiseStartEventManagement(isVa, My.Resources.StringResources.ActualizandoListaTriggers)
    End Sub

    Private Sub pRaiseStopTriggerManagement()
        clsNEOcGUI.raiseStopEventManagement()
    End Sub

#End Region

#Region "Edit Mode: Add Row Control"

    ''' <summary>
    ''' Creates the single frozen entry row, but only when the edit grid has no rows, so repeated
    ''' calls are harmless. The type cell becomes a combo of VA or PA trigger types, chosen by
    ''' _isVA. All three arguments start empty and locked until a type is picked, and the row gets
    ''' the add-row back colour.
    ''' </summary>
    Private Sub pAddRowAdd()
        If frmTriggerEditDatagrid.dgvShowInfo.Rows.Count = 0 Then
            ' New row
            Dim newRow As DataGridViewRow = New DataGridViewRow
            newRow.CreateCells(frmTriggerEditDatagrid.dgvShowInfo)
            newRow.Frozen = True
            newRow.Cells.Item(COLS_EDIT.ID).Tag = Nothing
            newRow.Cells.Item(COLS_EDIT.NAME).Value = Nothing
            newRow.Cells.Item(COLS_EDIT.DESC).Value = Nothing
            If _isVA Then
                newRow.Cells.Item(COLS_EDIT.TYPE) = New clsCustomComboBoxDGVCell(mdlMain.COMBO_OPS_TRIGGERS_VA, 0)
            Else
                newRow.Cells.Item(COLS_EDIT.TYPE) = New clsCustomComboBoxDGVCell(mdlMain.COMBO_OPS_TRIGGERS_PA, 0)
            End If
            newRow.Cells.Item(COLS_EDIT.ARG1).Value = Nothing
            newRow.Cells.Item(COLS_EDIT.ARG1).ReadOnly = True
            newRow.Cells.Item(COLS_EDIT.ARG2).Value = Nothing
            newRow.Cells.Item(COLS_EDIT.ARG2).ReadOnly = True
            newRow.Cells.Item(COLS_EDIT.ARG3).Value = Nothing
            newRow.Cells.Item(COLS_EDIT.ARG3).ReadOnly = True
            newRow.DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
            ' ... and add the new row
            frmTriggerEditDatagrid.dgvShowInfo.Rows.Add(newRow)
            ' Clearing the selection stops the new entry row from appearing selected. The
            ' template's rowAddPresent flag records that the row now exists.
            frmTriggerEditDatagrid.dgvShowInfo.ClearSelection()
            frmTriggerEditDatagrid.rowAddPresent = True
        End If
    End Sub

    ''' <summary>
    ''' Used when the VA or PA mode changes: row 0's type cell gets the other mode's type list. Type
    ''' and arguments are blanked and the argument cells locked. It assumes row 0 exists, which the
    ''' constructor guarantees through pAddRowAdd.
    ''' </summary>
    Private Sub pUpdateAddRow(isVa As Boolean)
        '1.- Add the operation mode with a combo box
        If isVa Then
            frmTriggerEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_VA, 0)
        Else
            frmTriggerEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_PA, 0)
        End If
        frmTriggerEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0).Value = ""
        frmTriggerEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARG1, 0).Value = ""
        frmTriggerEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARG2, 0).Value = ""
        frmTriggerEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARG3, 0).Value = ""

        ' Make Arguments Read only
        frmTriggerEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARG1, 0).ReadOnly = True
        frmTriggerEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARG2, 0).ReadOnly = True
        frmTriggerEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARG3, 0).ReadOnly = True
    End Sub

    ''' <summary>
    ''' Resets the entry row. CancelEdit comes first so that an open editor does not write its value
    ''' back over the cleared cells. After the helpers run on the blank type, the headers and column
    ''' read-only flags are reset explicitly, so the row ends with locked N/A arguments whatever the
    ''' helpers did. Any exception is caught and ignored.
    ''' </summary>
    Private Sub pClearAddRow()
        Try
            frmTriggerEditDatagrid.dgvShowInfo.CancelEdit()

            With frmTriggerEditDatagrid.dgvShowInfo.Rows.Item(0)
                .Cells.Item(COLS_EDIT.ID).Value = ""
                .Cells.Item(COLS_EDIT.ID).Tag = Nothing
                .Cells.Item(COLS_EDIT.NAME).Value = Nothing
                .Cells.Item(COLS_EDIT.DESC).Value = Nothing
                .Cells.Item(COLS_EDIT.TYPE).Value = Nothing
                .Cells.Item(COLS_EDIT.ARG1).Value = Nothing
                .Cells.Item(COLS_EDIT.ARG2).Value = Nothing
                .Cells.Item(COLS_EDIT.ARG3).Value = Nothing
            End With

            pUpdateRowCellsArgs(frmTriggerEditDatagrid.dgvShowInfo.Rows.Item(0), COLS_EDIT.TYPE, True)
            pUpdateRowCellsReadOnly(frmTriggerEditDatagrid.dgvShowInfo.Rows.Item(0), True)

            ' Clean headers
            frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.NA
            frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
            frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

            ' Make Arguments read only
            frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = True
            frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = True
            frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds argument cells after the cell in column col changes. A change in the type column
    ''' replaces all three argument editors with ones suited to the type and sets default values. A
    ''' change in ARG1 picks the Fecha or Tiempo subtype editors. A change in ARG2 re-checks a
    ''' Comando's ARG3. With editRow True it also rewrites the edit grid's argument headers and
    ''' column read-only flags.
    ''' </summary>
    Private Sub pUpdateRowCellsArgs(ByRef row As DataGridViewRow, col As Integer, editRow As Boolean)
        ' Type = col 4 in triggerListDatagrid (0,1,2...)
        '        col 3 in triggerEditDatagrid (0,1,2...)
        Dim argumentCOL0 As Integer
        Dim argumentCOL1 As Integer
        Dim argumentCOL2 As Integer
        Dim argumentCOL3 As Integer

        ' Chooses the index set: the edit grid gives type 3 and arguments 4 to 6, the list grid
        ' gives type 4 and arguments 5 to 7.
        If editRow Then
            argumentCOL0 = COLS_EDIT.TYPE
            argumentCOL1 = COLS_EDIT.ARG1
            argumentCOL2 = COLS_EDIT.ARG2
            argumentCOL3 = COLS_EDIT.ARG3
        Else
            argumentCOL0 = COLS.TYPE
            argumentCOL1 = COLS.ARG1
            argumentCOL2 = COLS.ARG2
            argumentCOL3 = COLS.ARG3
        End If

        ' Matching is done on the type cell's display text against resource strings. The type
        ' texts set in pAddTriggerListEntry and the combo options must use those same resources,
        ' or the row falls into Case Else.
        Select Case row.Cells.Item(argumentCOL0).Value
            Case My.Resources.StringResources.NivelEntrada
                If col = argumentCOL0 Then
                    ' 0 cualquiera 1...
                    Dim list(General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.zm.sources.Length) As String
                    list(0) = My.Resources.StringResources.Cualquiera
                    For c = 1 To list.Length - 1
                        With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.zm.sources(c - 1)
                            list(c) = .id.ToString & ":" & .name
                        End With
                    Next
                    row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(list, 1)
                    ' ARG2 becomes a numeric cell built with the constructor arguments shown and
                    ' the DecibeliosAbr resource text, starting at 0. ARG3 is blanked.
                    row.Cells.Item(argumentCOL2) = New NumericUpDownCell(-100, 0, 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
                    row.Cells.Item(argumentCOL2).Value = 0
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Entrada
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Nivel
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If

            Case My.Resources.StringResources.Condicion
                If col = argumentCOL0 Then
                    ' 0 cualquiera 1...
                    Dim list(-1) As String
                    If General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.events.cInstalled IsNot Nothing Then
                        For c = 0 To General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.events.cInstalled.Length - 1
                            With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.events.cInstalled(c)
                                ' ReDim Preserve with the old length as the new upper bound adds
                                ' exactly one slot. Example: length 2 becomes indexes 0 to 2, and
                                ' the new item goes to index 2.
                                ReDim Preserve list(list.Length)
                                list(list.Length - 1) = .id.ToString & ":" & .name
                            End With
                        Next
                    End If
                    row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(list, 1)
                    row.Cells.Item(argumentCOL2).Value = String.Empty
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Condicion
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If

            Case My.Resources.StringResources.Comando
                If col = argumentCOL0 Then
                    ' 1st args as combo, other 2 as textbox
                    If _isVA Then
                        ' The command-type list depends on the class-wide _isVA mode, not on the
                        ' row. ARG2 becomes the format combo and ARG3 a new text box.
                        row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_COMMAND_TYPE_VA, 1)
                    Else
                        row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_COMMAND_TYPE_PA, 1)
                    End If
                    row.Cells.Item(argumentCOL2) = New clsCustomComboBoxDGVCell(COMBO_OPS_COMMAND_FORMAT, 1)
                    row.Cells.Item(argumentCOL3) = New DataGridViewTextBoxCell
                    ' This checks the new format combo's initial value to choose ARG3's input
                    ' limit: 128 for HEX, otherwise 64.
                    If row.Cells.Item(argumentCOL2).Value = My.Resources.StringResources.HEX Then
                        CType(row.Cells.Item(argumentCOL3), DataGridViewTextBoxCell).MaxInputLength = 128 ' 2 chars x 64bytes + NULL
                    Else
                        CType(row.Cells.Item(argumentCOL3), DataGridViewTextBoxCell).MaxInputLength = 64     ' 64chars + NULL
                    End If
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Tipo
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Formato
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.Comando
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = False
                    End If

                ElseIf col = argumentCOL2 Then ' format
                    ' Check format
                    If row.Cells.Item(argumentCOL2).Value = My.Resources.StringResources.HEX Then
                        ' When the format changes to HEX, ARG3's limit rises to 128 and a value
                        ' that fails fbIsValidHEX is replaced by "00". For any other format the
                        ' limit is 64 and longer text is cut down. Example: a 70-character command
                        ' keeps its first 64 characters.
                        CType(row.Cells.Item(argumentCOL3), DataGridViewTextBoxCell).MaxInputLength = 128 ' 2 chars x 64bytes + NULL
                        If Not clsNEOcGUI.fbIsValidHEX(CStr(row.Cells.Item(argumentCOL3).Value)) Then row.Cells.Item(argumentCOL3).Value = "00"
                    Else
                        CType(row.Cells.Item(argumentCOL3), DataGridViewTextBoxCell).MaxInputLength = 64     ' 64chars + NULL
                        If row.Cells.Item(argumentCOL3).Value IsNot Nothing Then ' Is it a string? It's by default...
                            ' Length and Substring are late-bound calls on the cell's Object
                            ' value, so this relies on ARG3 holding a String.
                            If row.Cells.Item(argumentCOL3).Value.length > 64 Then row.Cells.Item(argumentCOL3).Value = row.Cells.Item(argumentCOL3).Value.Substring(0, 64)
                        End If
                    End If
                End If

            Case My.Resources.StringResources.Fecha
                If col = argumentCOL0 Then
                    ' 1st: arg1 as combo and arg2 as calendar
                    row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_DATE, 1)
                    ' ARG1 offers the date kinds. ARG2 is a calendar prefilled with the current
                    ' date in DateFormat for clsNEOcGUI.currentCulture, and ARG3 a blank
                    ' monthly-format calendar until a kind is chosen.
                    row.Cells.Item(argumentCOL2) = New CalendarCell(CalendarCell.CalendarCellFormat.Normal, True)
                    row.Cells.Item(argumentCOL2).Value = Now.ToString(DateFormat, clsNEOcGUI.currentCulture)
                    ' 2nd: args into the calendar
                    row.Cells.Item(argumentCOL3) = New CalendarCell(CalendarCell.CalendarCellFormat.Monthly, True)
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Tipo
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Fecha
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
                ' This separate check runs when ARG1 changes. It rebuilds ARG2, and for Periodo
                ' also ARG3, to match the chosen date kind, and updates headers and column locks
                ' in the edit grid. A value matching none of the five kinds leaves the cells as
                ' they are.
                If col = argumentCOL1 Then
                    Select Case row.Cells.Item(argumentCOL1).Value
                        Case My.Resources.StringResources.Unica
                            row.Cells.Item(argumentCOL2) = New CalendarCell(CalendarCell.CalendarCellFormat.Normal, True)
                            row.Cells.Item(argumentCOL2).Value = Now.ToString(DateFormat, clsNEOcGUI.currentCulture)
                            row.Cells.Item(argumentCOL3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Fecha
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                            End If

                        Case My.Resources.StringResources.Periodo
                            row.Cells.Item(argumentCOL2) = New CalendarCell(CalendarCell.CalendarCellFormat.Normal, True)
                            row.Cells.Item(argumentCOL2).Value = Now.ToString(DateFormat, clsNEOcGUI.currentCulture)
                            row.Cells.Item(argumentCOL3) = New CalendarCell(CalendarCell.CalendarCellFormat.Normal, True)
                            ' The end date is copied from the start cell's formatted text, so a
                            ' new period starts and ends on the same day.
                            row.Cells.Item(argumentCOL3).Value = row.Cells.Item(argumentCOL2).FormattedValue
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Inicio
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.Fin
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = False
                            End If

                        Case My.Resources.StringResources.Anual
                            row.Cells.Item(argumentCOL2) = New CalendarCell(CalendarCell.CalendarCellFormat.Yearly, True)
                            ' Anual keeps only the day and month: two-digit day followed by the
                            ' full month name in the current culture.
                            row.Cells.Item(argumentCOL2).Value = Now.ToString("dd MMMM", clsNEOcGUI.currentCulture)
                            row.Cells.Item(argumentCOL3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Dia & "/" & My.Resources.StringResources.Mes
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                            End If

                        Case My.Resources.StringResources.Mensual
                            row.Cells.Item(argumentCOL2) = New CalendarCell(CalendarCell.CalendarCellFormat.Monthly, True)
                            ' Mensual keeps only the two-digit day of the month. ARG3 is blanked
                            ' and locked.
                            row.Cells.Item(argumentCOL2).Value = Now.ToString("dd", clsNEOcGUI.currentCulture)
                            row.Cells.Item(argumentCOL3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Dia
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                            End If

                        Case My.Resources.StringResources.Semanal
                            ' Semanal switches ARG2 to a list-box cell of weekdays with the first
                            ' entry preselected.
                            row.Cells.Item(argumentCOL2) = New clsCustomListBoxDGVCell(COMBO_OPS_WEEKDAYS)
                            row.Cells.Item(argumentCOL2).Value = COMBO_OPS_WEEKDAYS(0)
                            row.Cells.Item(argumentCOL3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Dia
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                            End If

                    End Select
                End If

            Case My.Resources.StringResources.Evento
                ' ARG1 lists installed events as "id:name", built the same way as the condition
                ' list. With none installed it becomes an empty combo with a blank value, still
                ' writable at cell level. ARG2 becomes the event state combo, and ARG3 is blanked.
                If col = argumentCOL0 Then
                    ' 1st: arg1
                    Dim list(-1) As String
                    If General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.events.eInstalled IsNot Nothing Then
                        For c = 0 To General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.events.eInstalled.Length - 1
                            With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.events.eInstalled(c)
                                ReDim Preserve list(list.Length)
                                list(list.Length - 1) = .id.ToString & ":" & .name
                            End With
                        Next
                    End If
                    If list.Length > 0 Then
                        row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(list, 1)
                    Else
                        ' No events installed
                        row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(Nothing, 0)
                        row.Cells.Item(argumentCOL1).Value = String.Empty
                        row.Cells.Item(argumentCOL1).ReadOnly = False
                    End If
                    ' 2nd: state
                    row.Cells.Item(argumentCOL2) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_EVENT_ARG2, 1)
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Evento
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Estado
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If

            Case My.Resources.StringResources.GPIOentrada
                ' GPIO input uses a fixed combo for ARG1. ARG2 and ARG3 are blanked, and in the
                ' edit grid their columns are locked with N/A headers.
                If col = argumentCOL0 Then
                    ' 1st args as list of GPIOs 
                    row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_GPIO, 1)
                    row.Cells.Item(argumentCOL2).Value = String.Empty
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.GPIO
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If

            Case My.Resources.StringResources.ECIentrada
                ' ECI input replaces ARG1 with a numeric cell built with the arguments shown. The
                ' other two arguments are blanked and locked in the edit grid.
                If col = argumentCOL0 Then
                    ' 1st args as number of input
                    row.Cells.Item(argumentCOL1) = New NumericUpDownCell(1, 1024, 0, 1, 1, "")
                    row.Cells.Item(argumentCOL2).Value = String.Empty
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.ECIentrada
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
            Case My.Resources.StringResources.Tiempo
                ' 1st: The type
                If col = argumentCOL0 Then
                    ' arg1 as combo and arg2 as calendar
                    row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_TIME, 1)
                    ' Tiempo mirrors Fecha with time-only calendars. ARG2 starts at the current
                    ' time as "HH:mm:ss" and ARG3 is an empty time cell until a kind is chosen in
                    ' ARG1. These strings use the thread's culture, unlike the date branches.
                    row.Cells.Item(argumentCOL2) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                    row.Cells.Item(argumentCOL2).Value = Now.ToString("HH:mm:ss")
                    ' Depending on the date type...
                    row.Cells.Item(argumentCOL3) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Tipo
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Hora
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
                ' 2nd: Type selects the others
                If col = argumentCOL1 Then
                    ' On an ARG1 change, Unico leaves a single start time with ARG3 locked, and
                    ' Periodo opens ARG3 as the end time. Other values change nothing.
                    Select Case row.Cells.Item(argumentCOL1).Value
                        Case My.Resources.StringResources.Unico
                            row.Cells.Item(argumentCOL2) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                            row.Cells.Item(argumentCOL2).Value = Now.ToString("HH:mm:ss")
                            row.Cells.Item(argumentCOL3) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                            row.Cells.Item(argumentCOL3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Hora
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                            End If
                        Case My.Resources.StringResources.Periodo
                            row.Cells.Item(argumentCOL2) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                            row.Cells.Item(argumentCOL2).Value = Now.ToString("HH:mm:ss")
                            row.Cells.Item(argumentCOL3) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                            ' The default end time is one second after now, so a new period is
                            ' never empty. Example: a start of 10:00:00 gives an end of 10:00:01.
                            row.Cells.Item(argumentCOL3).Value = Now.AddSeconds(1).ToString("HH:mm:ss")
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Inicio
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.Fin
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = False
                            End If
                    End Select
                End If

            Case My.Resources.StringResources.ZALROVIO
                If col = argumentCOL0 Then
                    row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(COMBO_OPS_ZALROVIO_DEVICE_MODELS_PA, 1)
                    ' ARG2 and ARG3 become numeric cells whose second argument is
                    ' ZALROVIO_TOTAL_DIRS or ZALROVIO_TOTAL_BUTTONS. A value of 0 is displayed as
                    ' the Cualquiera text instead of the number.
                    row.Cells.Item(argumentCOL2) = New NumericUpDownCell(0, ZALROVIO_TOTAL_DIRS, 0, 1, 0, "(" & My.Resources.StringResources.Direccion & ")")
                    CType(row.Cells.Item(argumentCOL2), NumericUpDownCell).DisplayZeroAs = My.Resources.StringResources.Cualquiera
                    row.Cells.Item(argumentCOL3) = New NumericUpDownCell(0, ZALROVIO_TOTAL_BUTTONS, 0, 1, 0, "(" & My.Resources.StringResources.Boton & ")")
                    CType(row.Cells.Item(argumentCOL3), NumericUpDownCell).DisplayZeroAs = My.Resources.StringResources.Cualquiera
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.ModeloDeEquipo
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Direccion
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.Boton
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = False
                    End If
                End If

            Case My.Resources.StringResources.EstadoDelSistema
                If col = argumentCOL0 Then
                    ' ARG1 and ARG2 become fixed combos for status and action, and ARG3 is blanked
                    ' and locked in the edit grid.
                    row.Cells.Item(argumentCOL1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_SYS_STATUS_ARG1, 1)
                    row.Cells.Item(argumentCOL2) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_SYS_STATUS_ARG2, 1)
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Estado
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Accion
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If

            ' An empty or unrecognised type clears all three argument values but keeps whatever
            ' cell objects are already there. In the edit grid it also resets headers to N/A and
            ' locks the three argument columns.
            Case Else
                If col = argumentCOL0 Then
                    row.Cells.Item(argumentCOL1).Value = String.Empty
                    row.Cells.Item(argumentCOL2).Value = String.Empty
                    row.Cells.Item(argumentCOL3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG1).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG2).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns.Item(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Sets per-cell read-only flags for the argument cells from the row's type and, for Fecha and
    ''' Tiempo, the subtype in ARG1. It complements the column-level flags from pUpdateRowCellsArgs
    ''' and is the only locking applied to list rows. Here argumentCOL1 is the type column and
    ''' argumentCOL2 to COL4 are ARG1 to ARG3, one step off from the naming in pUpdateRowCellsArgs.
    ''' </summary>
    Private Sub pUpdateRowCellsReadOnly(ByRef row As DataGridViewRow, editRow As Boolean)
        ' Type = col 4 in trigger datagrid (0,1,2...)
        '        col 3 in trigger editdatagrid (0,1,2...)
        Dim argumentCOL1 As Integer
        Dim argumentCOL2 As Integer
        Dim argumentCOL3 As Integer
        Dim argumentCOL4 As Integer

        If editRow Then
            argumentCOL1 = COLS_EDIT.TYPE
            argumentCOL2 = COLS_EDIT.ARG1
            argumentCOL3 = COLS_EDIT.ARG2
            argumentCOL4 = COLS_EDIT.ARG3
        Else
            argumentCOL1 = COLS.TYPE
            argumentCOL2 = COLS.ARG1
            argumentCOL3 = COLS.ARG2
            argumentCOL4 = COLS.ARG3
        End If
        Select Case row.Cells.Item(argumentCOL1).Value
            Case My.Resources.StringResources.NivelEntrada
                row.Cells.Item(argumentCOL2).ReadOnly = False
                row.Cells.Item(argumentCOL3).ReadOnly = False
                row.Cells.Item(argumentCOL4).ReadOnly = True
            Case My.Resources.StringResources.Condicion
                row.Cells.Item(argumentCOL2).ReadOnly = False
                row.Cells.Item(argumentCOL3).ReadOnly = True
                row.Cells.Item(argumentCOL4).ReadOnly = True
            Case My.Resources.StringResources.Comando
                row.Cells.Item(argumentCOL2).ReadOnly = False
                row.Cells.Item(argumentCOL3).ReadOnly = False
                row.Cells.Item(argumentCOL4).ReadOnly = False
            Case My.Resources.StringResources.Fecha
                row.Cells.Item(argumentCOL2).ReadOnly = False
                ' The subtype text in ARG1 decides whether the end cell is editable; only Periodo
                ' unlocks it. An unmatched subtype leaves the ARG2 and ARG3 flags as they were.
                Select Case row.Cells.Item(argumentCOL2).Value
                    Case My.Resources.StringResources.Unica
                        row.Cells.Item(argumentCOL3).ReadOnly = False
                        row.Cells.Item(argumentCOL4).ReadOnly = True
                    Case My.Resources.StringResources.Periodo
                        row.Cells.Item(argumentCOL3).ReadOnly = False
                        row.Cells.Item(argumentCOL4).ReadOnly = False
                    Case My.Resources.StringResources.Anual
                        row.Cells.Item(argumentCOL3).ReadOnly = False
                        row.Cells.Item(argumentCOL4).ReadOnly = True
                    Case My.Resources.StringResources.Mensual
                        row.Cells.Item(argumentCOL3).ReadOnly = False
                        row.Cells.Item(argumentCOL4).ReadOnly = True
                    Case My.Resources.StringResources.Semanal
                        row.Cells.Item(argumentCOL3).ReadOnly = False
                        row.Cells.Item(argumentCOL4).ReadOnly = True
                End Select
            Case My.Resources.StringResources.Evento
                ' An Evento row's ARG1 stays editable only if it holds a combo cell, and any other
                ' cell type there is locked. ARG2, the state, is always editable.
                If row.Cells.Item(argumentCOL2).GetType = GetType(clsCustomComboBoxDGVCell) Then
                    row.Cells.Item(argumentCOL2).ReadOnly = False
                Else
                    row.Cells.Item(argumentCOL2).ReadOnly = True
                End If
                row.Cells.Item(argumentCOL3).ReadOnly = False
                row.Cells.Item(argumentCOL4).ReadOnly = True
            Case My.Resources.StringResources.GPIOentrada
                row.Cells.Item(argumentCOL2).ReadOnly = False
                row.Cells.Item(argumentCOL3).ReadOnly = True
                row.Cells.Item(argumentCOL4).ReadOnly = True
            Case My.Resources.StringResources.ECIentrada
                row.Cells.Item(argumentCOL2).ReadOnly = False
                row.Cells.Item(argumentCOL3).ReadOnly = True
                row.Cells.Item(argumentCOL4).ReadOnly = True
            Case My.Resources.StringResources.Tiempo
                row.Cells.Item(argumentCOL2).ReadOnly = False
                Select Case row.Cells.Item(argumentCOL2).Value
                    Case My.Resources.StringResources.Unico
                        row.Cells.Item(argumentCOL3).ReadOnly = False
                        row.Cells.Item(argumentCOL4).ReadOnly = True
                    Case My.Resources.StringResources.Periodo
                        row.Cells.Item(argumentCOL3).ReadOnly = False
                        row.Cells.Item(argumentCOL4).ReadOnly = False
                End Select
            Case My.Resources.StringResources.ZALROVIO
                row.Cells.Item(argumentCOL2).ReadOnly = False
                row.Cells.Item(argumentCOL3).ReadOnly = False
                row.Cells.Item(argumentCOL4).ReadOnly = False
            Case My.Resources.StringResources.EstadoDelSistema
                row.Cells.Item(argumentCOL2).ReadOnly = False
                row.Cells.Item(argumentCOL3).ReadOnly = False
                row.Cells.Item(argumentCOL4).ReadOnly = True
            Case Else
                row.Cells.Item(argumentCOL2).ReadOnly = True
                row.Cells.Item(argumentCOL3).ReadOnly = True
                row.Cells.Item(argumentCOL4).ReadOnly = True
        End Select
        ' Column 0, the ID, is locked in every case.
        row.Cells.Item(0).ReadOnly = True

        ' Don´t let refresh itself! Otherwise, we´ll have weird effects
        If (row.DataGridView IsNot Nothing) Then
            ' Rows not yet attached to a grid are skipped. Only the edit grid is repainted at
            ' once, so list rows filled in bulk by pAddTriggerListEntry do not each force a
            ' repaint.
            If CType(row.DataGridView, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
                row.DataGridView.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles selection changes from both templates. In the edit grid the selection is cleared at
    ''' once, so the entry row never looks selected. In the list, no selection disables every
    ''' action, one row enables delete, duplicate and replace, and two or more rows leave only
    ''' delete enabled.
    ''' </summary>
    Private Sub frmTriggerListDatagrid_SelectionChanged(sender As Object, e As EventArgs) Handles frmTriggerListDatagrid.evDgvShowInfoSelectionChanged, frmTriggerEditDatagrid.evDgvShowInfoSelectionChanged
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
            ' Clear selection
            sender.ClearSelection()
        Else
            If frmTriggerListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
                btnDeleteSelectedTrigger.Enabled = True
                If frmTriggerListDatagrid.dgvShowInfo.SelectedRows.Count > 1 Then
                    btnReplaceTrigger.Enabled = False
                    btnDuplicateSelectedTrigger.Enabled = False
                Else
                    btnReplaceTrigger.Enabled = True
                    btnDuplicateSelectedTrigger.Enabled = True
                End If
            Else
                btnDeleteSelectedTrigger.Enabled = False
                btnReplaceTrigger.Enabled = False
                btnDuplicateSelectedTrigger.Enabled = False
            End If
        End If

    End Sub

    Private Sub pAddTriggerMouseClick(sender As Object, e As System.EventArgs)
        Try
            ' EndEdit commits any open editor, so the values read below are the ones the user just
            ' typed rather than the previous cell contents.
            frmTriggerEditDatagrid.dgvShowInfo.EndEdit()

            ' Are we adding a new trigger or replacing?
            Dim id As String = String.Empty
            ' Adding sends ID "0". Replacing sends the selected list row's ID and only when
            ' exactly one row is selected. Any other sender or selection returns without doing
            ' anything.
            If CType(sender, ToolStripButton).Equals(btnAddTrigger) Then
                id = "0"
            ElseIf CType(sender, ToolStripButton).Equals(btnReplaceTrigger) AndAlso frmTriggerListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                id = CStr(frmTriggerListDatagrid.dgvShowInfo.SelectedRows(0).Cells(0).Value)
            Else
                Exit Sub
            End If

            With frmTriggerEditDatagrid.dgvShowInfo.Rows.Item(0)

                ' The only check here is that ARG1 is not Nothing. Otherwise name, description,
                ' type text and the raw argument objects are passed to raiseAddTrigger as they
                ' are. Any exception in the handler is caught and ignored.
                If .Cells.Item(COLS_EDIT.ARG1).Value Is Nothing Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFaltanParametros, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                Else
                    ' We have all data checked at this point
                    clsNEOcGUI.raiseAddTrigger(id, CStr(.Cells.Item(COLS_EDIT.NAME).Value), CStr(.Cells.Item(COLS_EDIT.DESC).Value), CStr(.Cells.Item(COLS_EDIT.TYPE).Value), .Cells.Item(COLS_EDIT.ARG1).Value,
                                            .Cells.Item(COLS_EDIT.ARG2).Value, .Cells.Item(COLS_EDIT.ARG3).Value)

                End If
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Flashes the entry row twice by switching its back colour between the selected and add
    ''' colours. Each step forces a repaint and sleeps 100 ms on the calling thread, so it blocks
    ''' that thread for about 400 ms.
    ''' </summary>
    Private Sub pRowBlink()
        Try
            frmTriggerEditDatagrid.dgvShowInfo.Rows.Item(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED, Color)
            frmTriggerEditDatagrid.dgvShowInfo.Refresh()
            Threading.Thread.Sleep(100)
            frmTriggerEditDatagrid.dgvShowInfo.Rows.Item(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
            frmTriggerEditDatagrid.dgvShowInfo.Refresh()
            Threading.Thread.Sleep(100)
            frmTriggerEditDatagrid.dgvShowInfo.Rows.Item(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED, Color)
            frmTriggerEditDatagrid.dgvShowInfo.Refresh()
            Threading.Thread.Sleep(100)
            frmTriggerEditDatagrid.dgvShowInfo.Rows.Item(0).DefaultCellStyle.BackColor = CType(clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD, Color)
            frmTriggerEditDatagrid.dgvShowInfo.Refresh()
            Threading.Thread.Sleep(100)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "DataGridView Events"

    Private Sub pEditCell(ByVal sender As Object, e As DataGridViewCellEventArgs)
        ' A double-click on a data cell opens its editor with the text selected. Header clicks
        ' report row -1 and are ignored. sender is late-bound, so this works for both grids.
        If e.RowIndex <> -1 Then sender.BeginEdit(True)
    End Sub

    ''' <summary>
    ''' The edit grid is marked handled and keeps the default result of 0, so every pair compares
    ''' equal. In the list, IDs compare as integers, so "9" sorts before "10". ARG2 compares its
    ''' text with Nothing treated as empty. Other columns are left to the grid's default comparison.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, e As DataGridViewSortCompareEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
            e.Handled = True
        Else
            If e.Column.Index = COLS.ID Then
                ' CInt turns the stored ID text into a number. A value that is not numeric makes
                ' CInt throw during sorting, and pDoSort catches that.
                Dim id1 As Integer = CInt(sender.Item(COLS.ID, e.RowIndex1).Value)
                Dim id2 As Integer = CInt(sender.Item(COLS.ID, e.RowIndex2).Value)
                If id1 > id2 Then
                    e.SortResult = 1
                ElseIf id2 > id1 Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If
                e.Handled = True
            ElseIf e.Column.Index = COLS.ARG2 Then
                ' The args2 can contain custom strings
                Dim sourceRow1 As String = String.Empty
                Dim sourceRow2 As String = String.Empty
                If sender.Item(COLS.ID, e.RowIndex1).Value IsNot Nothing Then sourceRow1 = sender.Item(COLS.ARG2, e.RowIndex1).Value.ToString
                If sender.Item(COLS.ID, e.RowIndex2).Value IsNot Nothing Then sourceRow2 = sender.Item(COLS.ARG2, e.RowIndex2).Value.ToString
                e.SortResult = String.Compare(sourceRow1, sourceRow2)
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when an edit is committed and does nothing unless the value differs from _oldCellVal,
    ''' which pCellBeginEdit saved. In either grid, a change to TYPE, ARG1 or ARG2 rebuilds the
    ''' dependent cells. In the list grid an invalid HEX command is reverted, and any other change
    ''' outside TYPE re-sends the whole row under its existing ID while the grid is editable.
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, e As DataGridViewCellEventArgs)
        Dim row As DataGridViewRow = sender.Rows(e.RowIndex)
        If _oldCellVal <> sender.Item(e.ColumnIndex, e.RowIndex).Value Then
            If CType(sender, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
                ' Complete the combo box first
                If e.ColumnIndex = COLS_EDIT.TYPE Or e.ColumnIndex = COLS_EDIT.ARG1 Or e.ColumnIndex = COLS_EDIT.ARG2 Then
                    pUpdateRowCellsArgs(row, e.ColumnIndex, True)
                    pUpdateRowCellsReadOnly(row, True)
                End If
            Else
                If e.ColumnIndex = COLS.TYPE Or e.ColumnIndex = COLS.ARG1 Or e.ColumnIndex = COLS.ARG2 Then
                    pUpdateRowCellsArgs(row, e.ColumnIndex, False)
                    pUpdateRowCellsReadOnly(row, False)
                End If

                ' Check val is a proper message with known number of bytes
                If frmTriggerListDatagrid.dgvShowInfo.Item(COLS.TYPE, e.RowIndex).Value = My.Resources.StringResources.Comando And
                   e.ColumnIndex = COLS.ARG3 Then
                    ' For a Comando row in HEX format, ARG3 must pass fbIsValidHEX. Otherwise the
                    ' previous value is restored and the method returns before anything is sent.
                    If (frmTriggerListDatagrid.dgvShowInfo.Item(COLS.ARG2, e.RowIndex).Value = My.Resources.StringResources.HEX) Then ' WRITE HEX
                        If Not clsNEOcGUI.fbIsValidHEX(CStr(frmTriggerListDatagrid.dgvShowInfo.Item(COLS.ARG3, e.RowIndex).Value)) Then
                            ' Revert to old value
                            frmTriggerListDatagrid.dgvShowInfo.Item(COLS.ARG3, e.RowIndex).Value = _oldCellVal
                            Exit Sub
                        End If
                    End If
                End If
                ' Check that readonly and edit = on
                If Not frmTriggerListDatagrid.dgvShowInfo.ReadOnly Then
                    ' The current value is compared with the saved one again, after the rebuild
                    ' above, before the row is sent. TYPE edits are never sent from here.
                    If e.ColumnIndex <> COLS.TYPE AndAlso frmTriggerListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value <> _oldCellVal Then
                        ' Modify in server
                        clsNEOcGUI.raiseAddTrigger(
                            CStr(row.Cells.Item(COLS.ID).Value),
                            CStr(row.Cells.Item(COLS.NAME).Value),
                            CStr(row.Cells.Item(COLS.DESC).Value),
                            CStr(row.Cells.Item(COLS.TYPE).Value),
                            row.Cells.Item(COLS.ARG1).Value,
                                row.Cells.Item(COLS.ARG2).Value,
                                row.Cells.Item(COLS.ARG3).Value)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the cell's value at the start of editing so pCellEndEdit can tell whether it changed.
    ''' When the type cell is about to be edited, the argument cells are rebuilt for the current
    ''' type first. config is True when the sender is the edit grid.
    ''' </summary>
    Private Sub pCellBeginEdit(ByVal sender As Object, e As DataGridViewCellCancelEventArgs)
        Dim config As Boolean = sender.Equals(frmTriggerEditDatagrid.dgvShowInfo)
        _oldCellVal = sender.Item(e.ColumnIndex, e.RowIndex).Value

        If (config AndAlso e.ColumnIndex = COLS_EDIT.TYPE) OrElse (Not config AndAlso e.ColumnIndex = COLS.TYPE) Then
            If config Then
                pUpdateRowCellsArgs(sender.rows(e.RowIndex), COLS_EDIT.TYPE, config)
            Else
                pUpdateRowCellsArgs(sender.rows(e.RowIndex), COLS.TYPE, config)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Value changes in the edit grid re-run the panel resize handler, so the layout follows
    ''' changes to the entry row's content.
    ''' </summary>
    Private Sub pCellValueChanged(ByVal sender As Object, e As DataGridViewCellEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
            hFrmTriggerPanelResize()
        End If
    End Sub

#End Region
End Class

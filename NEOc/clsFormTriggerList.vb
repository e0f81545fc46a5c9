' Builds and drives a two-pane trigger view: a split container whose lower pane lists triggers in
' one grid and whose upper pane holds a one-row grid for composing a new trigger. Rows come in one
' at a time through pAddTriggerListEntry and are later pruned against a collection of IDs in
' pDataRefreshed, which acts only after _needDataRefresh has been set by a list request. The type
' text in a row decides, through pUpdateRowCellsArgs and pUpdateRowCellsReadOnly, which editor
' cell each of the three argument columns holds and whether it can be edited. Both methods serve
' both grids by switching between the COLS and COLS_EDIT indexes. Begin-edit and end-edit handlers
' share _oldCellVal to detect real changes, and add, replace, delete and in-place edits are passed
' to clsNEOcGUI raise methods instead of being applied to the grid here.
Imports System.Windows.Forms.DataGridView
Imports System.ComponentModel

''' <summary>
''' Implements IDisposable so the owner can release the two hosted template forms and the split
''' container together.
''' </summary>
Public Class clsFormTriggerList : Implements IDisposable
    ''' <summary>
    ''' Outer container: Panel2 holds the list form and Panel1 holds the add-row form.
    ''' hFrmTriggerPanelResize keeps its SplitterDistance equal to the add-row form's computed
    ''' height.
    ''' </summary>
    Public frmTriggersPanel As SplitContainer
    ''' <summary>
    ''' Declared WithEvents so frmTriggerListDatagrid_SelectionChanged can bind to the template's
    ''' evDgvShowInfoSelectionChanged with a Handles clause.
    ''' </summary>
    Public WithEvents frmTriggerListDatagrid As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Holds a single row at index 0, created by pAddRowAdd. Many methods index Rows(0) directly,
    ''' so that row must exist before they run.
    ''' </summary>
    Public WithEvents frmTriggerEditDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Set by pNeedDataRefresh and pRaiseStartTriggerManagement, then read and cleared by
    ''' pDataRefreshed. While it is False, pDataRefreshed only suspends and resumes layout.
    ''' </summary>
    Private _needDataRefresh As Boolean = False
    ''' <summary>
    ''' Value captured in pCellBeginEdit and compared in pCellEndEdit to decide whether an edit
    ''' changed anything. It is also written back when a HEX command string fails validation. Both
    ''' grids share it, so it only means something between one begin/end pair.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    ''' <summary>
    ''' Chooses which option lists the add-row type combo and the command-type combo use. When
    ''' pShowList changes it, the add row is cleared and rebuilt.
    ''' </summary>
    Private _isVA As Boolean = False
    ''' <summary>
    ''' Set by pShowList. When True, the add pane and both toolbars are shown and
    ''' pRequestTriggerList makes the list grid editable.
    ''' </summary>
    Private _isConfig As Boolean = False

    ''' <summary>
    ''' Snapshot of the list grid's sort state, taken in pDoSort and pClearList. pDoSort falls back
    ''' to the ID column when the grid has no sorted column.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    ''' <summary>
    ''' Typed Object but holds a SortOrder value; the comparisons in pDoSort rely on late-bound
    ''' conversion of it.
    ''' </summary>
    Private _sortDirection As Object

    Friend btnDuplicateSelectedTrigger As System.Windows.Forms.ToolStripButton
    Friend btnDeleteSelectedTrigger As System.Windows.Forms.ToolStripButton
    Friend btnAddTrigger As System.Windows.Forms.ToolStripButton
    Friend btnReplaceTrigger As System.Windows.Forms.ToolStripButton
    Friend btnClear As System.Windows.Forms.ToolStripButton

    Private ACTION_ADD As String = My.Resources.StringResources.Añadir
    Private ACTION_DELETE As String = My.Resources.StringResources.Eliminar

    ''' <summary>
    ''' Builds both grids with their columns and toolbar buttons and wires the handlers. It leaves
    ''' the container hidden with the add pane collapsed; pShowList is what reveals it.
    ''' </summary>
    Public Sub New()

        frmTriggersPanel = New SplitContainer With {
            .Dock = DockStyle.Fill,
            .Orientation = Orientation.Horizontal,
            .IsSplitterFixed = True
        }
        ' Any resize of the container recomputes the splitter so the add pane keeps exactly its
        ' content height.
        AddHandler frmTriggersPanel.Resize, AddressOf hFrmTriggerPanelResize
        'datagrid de lista de triggers =============================================================================================================
        frmTriggerListDatagrid = New clsFrmDatagridTemplate With {
               .TopLevel = False,
               .Dock = DockStyle.Fill
           }
        ' A form with TopLevel False can be hosted as a child control. Show makes it visible once
        ' it is placed in the container at the end of New.
        frmTriggerListDatagrid.Show()
        frmTriggerListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Disparadores
        ' The same 25-pixel bar height is part of the sum that hFrmTriggerPanelResize computes for
        ' the add pane.
        frmTriggerListDatagrid.pnlTopBar.Height = 25

        ' The whole list grid starts ReadOnly. The per-column ReadOnly values set below only
        ' matter once pRequestTriggerList clears the grid-level flag in config mode.
        With frmTriggerListDatagrid.dgvShowInfo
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

            'Identifier number
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            ' Columns are added in exactly the order of the COLS enum, so the enum values double
            ' as column indexes. Adding or reordering a column here requires the enum to match.
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                ' With AutoSizeMode None the column keeps its fixed 35-pixel width. FillWeight
                ' only comes into play if the mode is later switched to Fill.
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'code
            .Columns.Add(COLS.CODE, My.Resources.StringResources.Codigo)
            With .Columns(COLS.CODE)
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

            'name
            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            ' MaxInputLength limits what can be typed into the name column's text editor. Values
            ' assigned from code, such as those from pAddTriggerListEntry, are not cut to 31
            ' characters by it.
            CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31

            'description
            .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 200
                .FillWeight = 250
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            ' The description editor accepts at most 63 typed characters, matching the add-row
            ' description column.
            CType(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63

            'type
            .Columns.Add(COLS.TYPE, My.Resources.StringResources.Tipo)
            With .Columns(COLS.TYPE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 125
                .Width = 125
                .FillWeight = 125
                ' The type of a listed trigger cannot be typed over. pAddTriggerListEntry also
                ' locks each type cell individually.
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'Argumento 1
            .Columns.Add(COLS.ARG1, My.Resources.StringResources.Argumento & "1")
            With .Columns(COLS.ARG1)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'Argumento 2
            .Columns.Add(COLS.ARG2, My.Resources.StringResources.Argumento & "2")
            With .Columns(COLS.ARG2)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'Argumento 3
            .Columns.Add(COLS.ARG3, My.Resources.StringResources.Argumento & "3")
            With .Columns(COLS.ARG3)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                ' Unlike ARG1 and ARG2, the third argument column cannot be resized by the user,
                ' but it wraps long text such as command strings.
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With


            'Trigger in use check box
            Dim chkCol_INUSE As New DataGridViewCheckBoxColumn
            ' The four checkbox columns are built as column objects instead of through
            ' Columns.Add(name, header), so they have no Name. They are reached only by index
            ' through COLS.INUSE, ACTIVE, VA and PA.
            With chkCol_INUSE
                .HeaderText = My.Resources.StringResources.EnUso
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
                ' Read-only display: its value comes from the inuse argument of
                ' pAddTriggerListEntry.
                .ReadOnly = True
            End With
            .Columns.Add(chkCol_INUSE)

            'Trigger Active check box
            Dim chkCol_ACTIVE As New DataGridViewCheckBoxColumn
            With chkCol_ACTIVE
                .HeaderText = My.Resources.StringResources.Activo
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Resizable = DataGridViewTriState.False
                .CellTemplate = New DataGridViewCheckBoxCell
                ' pUpdateTriggersStatus writes this column from the list of active codes; the user
                ' cannot toggle it.
                .ReadOnly = True
            End With
            .Columns.Add(chkCol_ACTIVE)


            ' Filled from the validForVA argument of pAddTriggerListEntry and read-only in every
            ' mode.
            Dim chk_VA As New DataGridViewCheckBoxColumn
            With chk_VA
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
            .Columns.Add(chk_VA)

            ' Filled from the validForPA argument of pAddTriggerListEntry. Its settings mirror the
            ' column just above.
            Dim chk_PA As New DataGridViewCheckBoxColumn
            With chk_PA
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
            .Columns.Add(chk_PA)


            ' A double-click on a cell starts editing through pEditCell, because EditOnKeystroke
            ' alone only starts an edit when a key is typed.
            AddHandler .CellDoubleClick, AddressOf pEditCell
            ' The begin and end handlers work as a pair: begin stores _oldCellVal, and end
            ' compares against it before anything is re-dispatched or sent.
            AddHandler .CellEndEdit, AddressOf pCellEndEdit
            AddHandler .CellBeginEdit, AddressOf pCellBeginEdit
            ' The template form raises evSortCompare. Only the list template is subscribed here,
            ' yet pSortCompare still checks whether the sender is the edit grid.
            AddHandler frmTriggerListDatagrid.evSortCompare, AddressOf pSortCompare
        End With

        ' Delete and Duplicate start disabled. frmTriggerListDatagrid_SelectionChanged enables
        ' them according to how many list rows are selected.
        btnDeleteSelectedTrigger = New System.Windows.Forms.ToolStripButton()
        With btnDeleteSelectedTrigger
            .Image = My.Resources.Resources.deleteIcon
            .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EliminarSeleccionado
            .Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
            .BackColor = System.Drawing.Color.Transparent
            .Enabled = False
            AddHandler .Click, AddressOf pDeleteSelectedTriggerMouseClick
        End With

        btnDuplicateSelectedTrigger = New System.Windows.Forms.ToolStripButton()
        With btnDuplicateSelectedTrigger
            .Image = My.Resources.Resources.editIcon
            .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Duplicar
            .Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
            .BackColor = System.Drawing.Color.Transparent
            .Enabled = False
            AddHandler .Click, AddressOf pDuplicateSelectedTriggerMouseClick
        End With

        ' The list toolbar is shown here, but pShowList shows or hides it again on each call
        ' according to config mode.
        frmTriggerListDatagrid.tsToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {btnDeleteSelectedTrigger, btnDuplicateSelectedTrigger})
        frmTriggerListDatagrid.tsToolBar.Show()
        'datagrid de edicion de trigger ============================================================================================================
        frmTriggerEditDatagrid = New clsFrmDatagridTemplate With {
            .TopLevel = False,
            .Dock = DockStyle.Top
        }
        ' Under Mono the scroll bar shows only after the grid's first layout; the splitter is set again then.
        AddHandler frmTriggerEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).Single().VisibleChanged, AddressOf hFrmTriggerPanelResize
        ' Shown now so the add-row form is ready when it is placed into Panel1 below.
        frmTriggerEditDatagrid.Show()
        frmTriggerEditDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NuevoDisparador
        frmTriggerEditDatagrid.pnlTopBar.Height = 25
        ' The edit grid is editable at grid level, so editability is decided per column and per
        ' cell by pUpdateRowCellsArgs and pUpdateRowCellsReadOnly.
        With frmTriggerEditDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ReadOnly = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'Identifier number
            .Columns.Add(COLS_EDIT.ID, My.Resources.StringResources.Id)
            With .Columns(COLS_EDIT.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' Hidden in the add row. Only the Tag of this cell is used, when Duplicate copies
                ' the selected list row's ID-cell Tag into it.
                .Visible = False
            End With

            'name
            .Columns.Add(COLS_EDIT.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS_EDIT.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            ' Same 31-character typing limit as the list name column, so a duplicated name fits
            ' both grids.
            CType(.Columns(COLS_EDIT.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31

            'description
            .Columns.Add(COLS_EDIT.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS_EDIT.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 200
                .FillWeight = 250
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            CType(.Columns(COLS_EDIT.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63

            'type
            .Columns.Add(COLS_EDIT.TYPE, My.Resources.StringResources.Tipo)
            With .Columns(COLS_EDIT.TYPE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 125
                .Width = 125
                .FillWeight = 125
                ' Unlike in the list, type is editable here: this is where the user picks the
                ' trigger kind from the combo cell that pAddRowAdd installs.
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'Argumento 1
            .Columns.Add(COLS_EDIT.ARG1, My.Resources.StringResources.Argumento & "1")
            With .Columns(COLS_EDIT.ARG1)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'Argumento 2
            .Columns.Add(COLS_EDIT.ARG2, My.Resources.StringResources.Argumento & "2")
            With .Columns(COLS_EDIT.ARG2)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'Argumento 3
            .Columns.Add(COLS_EDIT.ARG3, My.Resources.StringResources.Argumento & "3")
            With .Columns(COLS_EDIT.ARG3)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = False
                ' Matches the list's third argument column: fixed width, with wrapping for long
                ' command text.
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With

            ' Must run after every column exists, because CreateCells builds one cell per column.
            ' At this point _isVA is still False, so the type combo gets the PA option list. The
            ' row is added before the handlers below are attached, so this setup does not go
            ' through pCellValueChanged.
            pAddRowAdd()

            AddHandler .CellDoubleClick, AddressOf pEditCell
            AddHandler .CellEndEdit, AddressOf pCellEndEdit
            AddHandler .CellBeginEdit, AddressOf pCellBeginEdit
            ' Only the edit grid reports value changes. A changed value can change row 0's height
            ' through wrapping, so the pane height is recomputed.
            AddHandler .CellValueChanged, AddressOf pCellValueChanged
        End With


        ' Add sends the row with trigger ID "0" through pAddTriggerMouseClick.
        btnAddTrigger = New System.Windows.Forms.ToolStripButton()
        With btnAddTrigger
            .Image = My.Resources.Resources.addIcon
            .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Añadir
            .Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
            .BackColor = System.Drawing.Color.Transparent
            .Enabled = True
            AddHandler .Click, AddressOf pAddTriggerMouseClick
        End With

        ' Replace shares pAddTriggerMouseClick with Add; the handler tells them apart by comparing
        ' sender. It starts hidden, and only its Enabled state follows the list selection.
        btnReplaceTrigger = New System.Windows.Forms.ToolStripButton()
        With btnReplaceTrigger
            .Image = My.Resources.Resources.addIcon
            .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Reemplazar
            .Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
            .BackColor = System.Drawing.Color.Transparent
            .Enabled = False
            .Visible = False
            ' Same handler as Add; the sender check inside it makes Replace use the selected list
            ' row's ID instead of "0".
            AddHandler .Click, AddressOf pAddTriggerMouseClick
        End With

        btnClear = New System.Windows.Forms.ToolStripButton()
        With btnClear
            .Image = My.Resources.Resources.deleteIcon
            .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Reset
            .Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
            .BackColor = System.Drawing.Color.Transparent
            .Enabled = True
            ' The lambda discards the Click arguments because pClearAddRow takes none.
            AddHandler .Click, Sub() pClearAddRow()
        End With

        frmTriggerEditDatagrid.tsToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {btnAddTrigger, btnReplaceTrigger, btnClear})
        ' The add-pane toolbar stays hidden until pShowList is called with config mode on.
        frmTriggerEditDatagrid.tsToolBar.Hide()
        'añado a la tabla global de mostrar info =======================================================================================================
        frmTriggersPanel.Panel2.Controls.Add(frmTriggerListDatagrid)
        ' The add form goes in the top Panel1 and the list form in Panel2, so the splitter
        ' distance equals the add pane's height.
        frmTriggersPanel.Panel1.Controls.Add(frmTriggerEditDatagrid)
        ' With Panel1 collapsed, the list fills the container until config mode uncollapses it.
        frmTriggersPanel.Panel1Collapsed = True
        frmTriggersPanel.Hide()
    End Sub
    ''' <summary>
    ''' Standard dispose pattern: managed cleanup happens in the overload, and finalization is
    ''' suppressed because there is nothing left for a finalizer to do.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' _disposed stops a second call from disposing the forms again. The two hosted forms are
    ''' disposed before the split container that holds them.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmTriggerListDatagrid.Dispose()
                frmTriggerEditDatagrid.Dispose()
                frmTriggersPanel.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the caller check whether a list request is pending before it pushes entries and calls
    ''' pDataRefreshed.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        fbNeedDataRefresh = _needDataRefresh
    End Function
    ''' <summary>
    ''' Called after the entries of a fresh list have gone through pAddTriggerListEntry. It removes
    ''' list rows whose ID is not a key of trIdCol and then re-sorts. A Nothing or empty collection
    ''' clears the whole list. Without a pending refresh it only suspends and resumes layout.
    ''' </summary>
    Public Sub pDataRefreshed(trIdCol As Collection)
        Dim dgvRow As DataGridViewRow
        Dim rI As Integer
        frmTriggersPanel.SuspendLayout()
        If _needDataRefresh Then
            ' The flag is cleared first, so a repeated call for the same request does not prune or
            ' sort again.
            _needDataRefresh = False

            'actualizo con la lista dada
            If Not trIdCol Is Nothing Then
                If trIdCol.Count > 0 Then
                    With frmTriggerListDatagrid.dgvShowInfo
                        'elimino registros que no existen
                        For rI = .RowCount - 1 To 0 Step -1
                            dgvRow = .Rows(rI)
                            ' Collection.Contains looks up keys, so trIdCol must be keyed by each
                            ' ID's string form. CInt followed by ToString normalises the cell
                            ' value, so a stored "007" is looked up as "7".
                            If Not trIdCol.Contains(CInt(dgvRow.Cells(COLS.ID).Value).ToString) Then
                                .Rows.Remove(dgvRow)
                            End If
                        Next
                    End With
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If
            ' New rows from pAddTriggerListEntry go in at the top, so the sort is reapplied to put
            ' every row back in order.
            pDoSort()
        End If
        frmTriggersPanel.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Reapplies the list grid's current sort column and direction, defaulting to ascending by ID.
    ''' It does nothing while a list cell is in edit mode.
    ''' </summary>
    Private Sub pDoSort()
        If Not frmTriggerListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            'actualizo el orden
            _sortingColumn = frmTriggerListDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = frmTriggerListDatagrid.dgvShowInfo.SortOrder
            If _sortingColumn Is Nothing Then
                _sortingColumn = frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.ID)
            End If
            ' SortOrder.None means the user never sorted, so ascending is used.
            If _sortDirection = SortOrder.None Then
                _sortDirection = SortOrder.Ascending
            End If
            Dim listDirection As ListSortDirection
            If _sortDirection = SortOrder.Descending Then
                listDirection = ListSortDirection.Descending
            Else
                listDirection = ListSortDirection.Ascending
            End If
            ' Any exception from Sort is ignored and the current row order stays as it is.
            Try
                ' On an unbound grid, Sort raises SortCompare, so sorting by ID goes through
                ' pSortCompare's numeric comparison. For example, "9" comes before "10" instead of
                ' after it.
                frmTriggerListDatagrid.dgvShowInfo.Sort(_sortingColumn, listDirection)
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Marks the next pDataRefreshed call as meaningful. resetAddRow calls pAddRowAdd, which only
    ''' builds a row if the edit grid is empty.
    ''' </summary>
    Public Sub pNeedDataRefresh(Optional resetAddRow As Boolean = False)
        If resetAddRow Then pAddRowAdd()
        _needDataRefresh = True
    End Sub
    ''' <summary>
    ''' Sets list-grid editability for the current mode, marks a refresh as pending, and raises the
    ''' start of trigger management through clsNEOcGUI.
    ''' </summary>
    Public Sub pRequestTriggerList(isVA As Boolean)

        ' Outside config mode the grid-level ReadOnly overrides every column flag, so the column
        ' settings below are skipped.
        frmTriggerListDatagrid.dgvShowInfo.ReadOnly = Not _isConfig
        If _isConfig Then
            ' In config mode the grid becomes editable, so each column's editability is set
            ' explicitly. Only name, description and the three arguments stay editable. ID,
            ' code, type and the four checkboxes stay read-only.
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.ACTIVE).ReadOnly = True
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.ARG1).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.ARG2).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.ARG3).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.CODE).ReadOnly = True
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.DESC).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.ID).ReadOnly = True
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.INUSE).ReadOnly = True
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.NAME).ReadOnly = False
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.PA).ReadOnly = True
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.TYPE).ReadOnly = True
            frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.VA).ReadOnly = True
        End If
        ' Both this call and pRaiseStartTriggerManagement set _needDataRefresh; either one alone
        ' arms pDataRefreshed.
        pNeedDataRefresh()
        pRaiseStartTriggerManagement(isVA)
    End Sub
    ''' <summary>
    ''' Reports whether a list-grid cell is currently being edited, which is the same condition
    ''' pDoSort checks before sorting.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        fbIsInEditMode = frmTriggerListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function
    ''' <summary>
    ''' Inserts or updates one list row keyed by the ID cell. An existing row is updated in place;
    ''' otherwise a new row is built and inserted at index 0. The type character is first turned
    ''' into localized text, and that text then decides which editors the argument cells get before
    ''' the argument values are written.
    ''' </summary>
    Public Sub pAddTriggerListEntry(id As String, code As String, name As String, description As String, type As Char, arg_1 As Object, arg_2 As Object, arg_3 As Object, inuse As Boolean, validForVA As Boolean, validForPA As Boolean)
        Dim r As DataGridViewRow = Nothing
        Dim newRow As Boolean = True
        Dim rI As Integer = 0
        Dim typeText As String

        frmTriggersPanel.SuspendLayout()

        'busco registro con ese ID=====
        For Each r In frmTriggerListDatagrid.dgvShowInfo.Rows
            ' The cell holds an Object, so this is a late-bound comparison against the id string;
            ' a stored "12" matches id "12".
            If r.Cells(COLS.ID).Value = id Then
                newRow = False
                rI = r.Index
                Exit For
            End If
        Next
        ' For a new row rI stays 0, so it is inserted at the top and pDoSort later moves it into
        ' place.
        If newRow Then
            'si no existe creo una row y seteo valores
            r = New DataGridViewRow
            ' CreateCells builds cells from the grid's column templates. The four checkbox cells
            ' are then replaced so each one gets CHECKBOX_CELL_FLATSTYLE.
            r.CreateCells(frmTriggerListDatagrid.dgvShowInfo)

            'config checkbox
            r.Cells(COLS.INUSE) = New DataGridViewCheckBoxCell
            CType(r.Cells(COLS.INUSE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE

            'activo checkbox
            r.Cells(COLS.ACTIVE) = New DataGridViewCheckBoxCell
            CType(r.Cells(COLS.ACTIVE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE

            'VA checkbox
            r.Cells(COLS.VA) = New DataGridViewCheckBoxCell
            CType(r.Cells(COLS.VA), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE

            'PA checkbox
            r.Cells(COLS.PA) = New DataGridViewCheckBoxCell
            CType(r.Cells(COLS.PA), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
        End If
        'id
        r.Cells(COLS.ID).Value = id
        'codigo
        r.Cells(COLS.CODE).Value = code
        'nombre
        r.Cells(COLS.NAME).Value = name
        'description
        r.Cells(COLS.DESC).Value = description
        'type
        typeText = String.Empty
        ' Char comparisons are case sensitive: "e" maps to ECI input while "E" maps to event. "U",
        ' "R" and "r" all map to command, and "V" also maps to event. Any other character leaves
        ' typeText empty and takes the Case Else branches of the argument methods.
        Select Case type
            Case "I"
                typeText = My.Resources.StringResources.NivelEntrada
            Case "C"
                typeText = My.Resources.StringResources.Condicion
            Case "U"
                'primer comando individual. lo dejo para retrocompatibilidad
                typeText = My.Resources.StringResources.Comando
            Case "R"
                'primer comando individual. lo dejo para retrocompatibilidad
                typeText = My.Resources.StringResources.Comando
            Case "r"
                'primer comando individual. lo dejo para retrocompatibilidad
                typeText = My.Resources.StringResources.Comando
            Case "D"
                typeText = My.Resources.StringResources.Fecha
            Case "E", "V"  'uso V por compatibilidad hacia atras
                typeText = My.Resources.StringResources.Evento
            Case "G"
                typeText = My.Resources.StringResources.GPIOentrada
            Case "e"
                typeText = My.Resources.StringResources.ECIentrada
            Case "T"
                typeText = My.Resources.StringResources.Tiempo
            Case "A"
                typeText = My.Resources.StringResources.ZALROVIO
            Case "S"
                typeText = My.Resources.StringResources.EstadoDelSistema
        End Select
        ' The type cell is locked per cell as well as per column, so it stays read-only even if
        ' column flags change.
        r.Cells(COLS.TYPE).Value = typeText
        r.Cells(COLS.TYPE).ReadOnly = True

        'arg_1
        pUpdateRowCellsArgs(r, COLS.TYPE, False)
        ' The call just above replaced the argument cells with this type's editors and defaults,
        ' so stored values are written only afterwards. For input level and GPIO input, ARG1 is a
        ' combo and arg_1 is used as an index into its Items. For input level, arg_1 = 2 shows the
        ' second source, because entry 0 is the 'any' choice.
        If typeText = My.Resources.StringResources.NivelEntrada Or _
            typeText = My.Resources.StringResources.GPIOentrada Then
            'comboBox
            With CType(r.Cells(COLS.ARG1), clsCustomComboBoxDGVCell)
                ' .Items is indexed by arg_1 as it stands, so the caller must pass a numeric
                ' position rather than the text.
                .Value = .Items(arg_1)
            End With
        Else
            ' Other types store arg_1 as text in whatever cell the type installed.
            r.Cells(COLS.ARG1).Value = arg_1.ToString
        End If
        'arg_2
        pUpdateRowCellsArgs(r, COLS.ARG1, False)
        ' The ARG1 call above only changes cells for date and time types, where the ARG1 subtype
        ' picks the ARG2 and ARG3 editors, such as a yearly calendar. For other types it leaves
        ' the row as it is.
        r.Cells(COLS.ARG2).Value = arg_2.ToString

        ' This pass only matters for the command type: it sets ARG3's typing limit to 128 for HEX
        ' or 64 otherwise before arg_3 is written.
        pUpdateRowCellsArgs(r, COLS.ARG2, False)
        'arg_3
        r.Cells(COLS.ARG3).Value = arg_3.ToString

        'inUse
        r.Cells(COLS.INUSE).Value = inuse

        r.Cells(COLS.VA).Value = validForVA
        r.Cells(COLS.PA).Value = validForPA

        ' Only a new row needs inserting; an existing row was changed in place.
        If newRow Then frmTriggerListDatagrid.dgvShowInfo.Rows.Insert(rI, r)

        ' Rows(rI) is either the row just inserted at 0 or the existing row that was found.
        ' Editability is set last so it reflects the final type and subtype values.
        pUpdateRowCellsReadOnly(frmTriggerListDatagrid.dgvShowInfo.Rows(rI), False)

        frmTriggersPanel.ResumeLayout()
    End Sub
    ''' <summary>
    ''' active holds the codes (the COLS.CODE text) of triggers that are currently active. Matching
    ''' rows get ACTIVE ticked and OrangeRed text; the others are unticked and black. A Nothing
    ''' array is replaced with an empty one, which marks every coded row inactive.
    ''' </summary>
    Public Sub pUpdateTriggersStatus(active() As String)
        Dim r As DataGridViewRow
        Dim trI As String
        Dim backColor As Color

        If active Is Nothing Then ReDim active(-1)

        frmTriggersPanel.SuspendLayout()

        For Each r In frmTriggerListDatagrid.dgvShowInfo.Rows
            ' Despite its name, this value is applied to the rows' ForeColor.
            backColor = Color.Black
            trI = CStr(r.Cells(COLS.CODE).Value)
            ' Rows with no code are skipped entirely, keeping their previous ACTIVE value and
            ' colour.
            If Not trI Is Nothing Then
                ' Enumerable.Contains on the array needs an exact, case-sensitive string match
                ' with the code cell.
                If active.Contains(trI) Then
                    'siempre habra alguno en proceso porque estamos enviando ahora un trigger
                    r.Cells(COLS.ACTIVE).Value = True
                    backColor = Color.OrangeRed
                Else
                    r.Cells(COLS.ACTIVE).Value = False
                End If
                ' The colour is applied to the row's default style, so it covers every cell of the
                ' row.
                r.DefaultCellStyle.ForeColor = backColor
            End If
        Next
        frmTriggersPanel.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Entry point for showing the view. It rebuilds the add row if the VA flag changed, applies
    ''' config-mode visibility, requests the list, shows the container, resizes the panes and
    ''' updates the event edit-mode toolbar.
    ''' </summary>
    Public Sub pShowList(isVA As Boolean, Optional isConfig As Boolean = False)

        frmTriggersPanel.SuspendLayout()
        ' Only a change of flag rebuilds the add row. The first call with isVA False keeps the row
        ' built in New, which already uses the PA list.
        If _isVA <> isVA Then
            _isVA = isVA
            ' The clear comes first so values, headers and locks are reset before pUpdateAddRow
            ' swaps in the type combo for the new flag.
            pClearAddRow()
            pUpdateAddRow(_isVA)
        End If
        _isConfig = isConfig
        If _isConfig Then
            ' Config mode uncollapses the add pane and shows both toolbars; otherwise only the
            ' read-only list is visible.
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
        ' The resize runs after Show, so the heights it sums come from the visible layout.
        hFrmTriggerPanelResize()
        ' Enables the event edit-mode toolbar according to whether system control is active.
        clsNEOcGUI.frmMain.viewProps.tsEventEditMode.pEnableToolbar(General.Sistema.SysStatus.SysCtrlActive)
        frmTriggersPanel.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Hides the view and raises the matching stop of trigger management.
    ''' </summary>
    Public Sub pHideList()
        frmTriggersPanel.Hide()
        pRaiseStopTriggerManagement()
    End Sub
    ''' <summary>
    ''' Clears the list rows through the template and records the grid's sort state as it is after
    ''' clearing.
    ''' </summary>
    Public Sub pClearList()
        frmTriggerListDatagrid.dgvShowInfoRowsClear()
        _sortingColumn = frmTriggerListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmTriggerListDatagrid.dgvShowInfo.SortOrder
    End Sub
    ''' <summary>
    ''' Reads the list form's Visible property.
    ''' </summary>
    Public Function fbIsVisible() As Boolean
        fbIsVisible = frmTriggerListDatagrid.Visible
    End Function
    ''' <summary>
    ''' Reruns pShowList with the current VA flag, which also requests the list again.
    ''' </summary>
    Public Sub pUpdateEditMode(isConfig As Boolean)
        pShowList(_isVA, isConfig)
    End Sub
    '=========================================================== TRIGGER EDIT======================================================================= 
    Private Sub pRaiseStartTriggerManagement(isVa As Boolean)
        ' Marks a refresh as pending and passes isVa and a localized status text to
        ' clsNEOcGUI.raiseStartEventManagement.
        _needDataRefresh = True
        clsNEOcGUI.raiseStartEventManagement(isVa, My.Resources.StringResources.ActualizandoListaTriggers)
    End Sub
    Private Sub pRaiseStopTriggerManagement()
        ' Counterpart of the start call; pHideList is its caller in this class.
        clsNEOcGUI.raiseStopEventManagement()
    End Sub
    ''' <summary>
    ''' Builds the single add row, but only when the edit grid is empty, so repeat calls add
    ''' nothing. The type cell is a combo with the VA or PA option list, and the argument cells stay
    ''' locked until a type is chosen. The template's rowAddPresent flag is set afterwards.
    ''' </summary>
    Private Sub pAddRowAdd()
        If frmTriggerEditDatagrid.dgvShowInfo.Rows.Count = 0 Then
            Dim row As New DataGridViewRow

            row.CreateCells(frmTriggerEditDatagrid.dgvShowInfo)
            ' A frozen row stays in place when the grid scrolls vertically.
            row.Frozen = True

            ' The ID cell's Tag starts as Nothing; Duplicate later fills it from the selected list
            ' row.
            row.Cells(COLS_EDIT.ID).Tag = Nothing
            row.Cells(COLS_EDIT.NAME).Value = Nothing
            row.Cells(COLS_EDIT.DESC).Value = Nothing
            If _isVA Then
                row.Cells(COLS_EDIT.TYPE) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_VA, 0)
            Else
                row.Cells(COLS_EDIT.TYPE) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_PA, 0)
            End If
            row.Cells(COLS_EDIT.ARG1).Value = Nothing
            row.Cells(COLS_EDIT.ARG1).ReadOnly = True
            row.Cells(COLS_EDIT.ARG2).Value = Nothing
            row.Cells(COLS_EDIT.ARG2).ReadOnly = True
            row.Cells(COLS_EDIT.ARG3).Value = Nothing
            row.Cells(COLS_EDIT.ARG3).ReadOnly = True
            ' Distinct background colour for the add row; pRowBlink alternates with it and ends on
            ' it.
            row.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
            frmTriggerEditDatagrid.dgvShowInfo.Rows.Add(row)

            frmTriggerEditDatagrid.dgvShowInfo.ClearSelection()
            frmTriggerEditDatagrid.rowAddPresent = True
        End If
    End Sub
    ''' <summary>
    ''' Replaces row 0's type combo with the list for isVa, blanks the type and argument values, and
    ''' locks the argument cells. Row 0 must already exist.
    ''' </summary>
    Private Sub pUpdateAddRow(isVa As Boolean)
        If isVa Then
            frmTriggerEditDatagrid.dgvShowInfo(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_VA, 0)
        Else
            frmTriggerEditDatagrid.dgvShowInfo(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_PA, 0)
        End If
        frmTriggerEditDatagrid.dgvShowInfo(COLS_EDIT.TYPE, 0).Value = ""
        frmTriggerEditDatagrid.dgvShowInfo(COLS_EDIT.ARG1, 0).Value = ""
        frmTriggerEditDatagrid.dgvShowInfo(COLS_EDIT.ARG2, 0).Value = ""
        frmTriggerEditDatagrid.dgvShowInfo(COLS_EDIT.ARG3, 0).Value = ""

        'config readonly
        frmTriggerEditDatagrid.dgvShowInfo(COLS_EDIT.ARG1, 0).ReadOnly = True
        frmTriggerEditDatagrid.dgvShowInfo(COLS_EDIT.ARG2, 0).ReadOnly = True
        frmTriggerEditDatagrid.dgvShowInfo(COLS_EDIT.ARG3, 0).ReadOnly = True
    End Sub
    ''' <summary>
    ''' Resets the add row to its empty state. CancelEdit runs first so an active editor is
    ''' discarded instead of committing over the cleared cells. The type dispatch is rerun for the
    ''' cleared type, then headers are reset to NA and the argument columns locked. Any exception is
    ''' swallowed, for example when row 0 is missing.
    ''' </summary>
    Private Sub pClearAddRow()
        Try

            Dim r As DataGridViewRow

            frmTriggerEditDatagrid.dgvShowInfo.CancelEdit()
            r = frmTriggerEditDatagrid.dgvShowInfo.Rows(0)

            ' The ID cell's Value and Tag are both cleared, so nothing copied by Duplicate
            ' survives a reset.
            r.Cells(COLS_EDIT.ID).Value = ""
            r.Cells(COLS_EDIT.ID).Tag = Nothing
            r.Cells(COLS_EDIT.NAME).Value = Nothing
            r.Cells(COLS_EDIT.DESC).Value = Nothing
            r.Cells(COLS_EDIT.TYPE).Value = Nothing
            r.Cells(COLS_EDIT.ARG1).Value = Nothing
            r.Cells(COLS_EDIT.ARG2).Value = Nothing
            r.Cells(COLS_EDIT.ARG3).Value = Nothing

            ' Rerunning the dispatch with the cleared type makes the argument cells follow the
            ' empty type, and the read-only pass then locks them.
            pUpdateRowCellsArgs(frmTriggerEditDatagrid.dgvShowInfo.Rows(0), COLS_EDIT.TYPE, True)
            pUpdateRowCellsReadOnly(frmTriggerEditDatagrid.dgvShowInfo.Rows(0), True)

            ' Headers and column locks are reset explicitly here as well, whatever the dispatch
            ' above did.
            frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.NA
            frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
            frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

            frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = True
            frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = True
            frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Main type dispatch. col tells which cell just changed: a TYPE change rebuilds all three
    ''' argument editors with default values, an ARG1 change only matters for date and time
    ''' subtypes, and an ARG2 change only for the command format. For the add row it also relabels
    ''' the argument column headers and sets column-level ReadOnly. List rows keep their headers,
    ''' since rows of different types share them.
    ''' </summary>
    Private Sub pUpdateRowCellsArgs(ByRef row As DataGridViewRow, col As Integer, editRow As Boolean)
        'hay 2 cambios del tipo de entrada:
        '   1. una nueva entrada la define el usuario y siempre es editRow
        '   2. al cambiar un trigger de lista de trigger
        Dim col_type As Integer
        Dim col_arg1 As Integer
        Dim col_arg2 As Integer
        Dim col_arg3 As Integer

        ' The two grids have different column layouts, so every index used below is taken from the
        ' set that editRow selects.
        If editRow Then
            col_type = COLS_EDIT.TYPE
            col_arg1 = COLS_EDIT.ARG1
            col_arg2 = COLS_EDIT.ARG2
            col_arg3 = COLS_EDIT.ARG3
        Else
            col_type = COLS.TYPE
            col_arg1 = COLS.ARG1
            col_arg2 = COLS.ARG2
            col_arg3 = COLS.ARG3
        End If

        ' The type is recognized by its displayed localized text, which is why
        ' pAddTriggerListEntry converts the type character to text first.
        Select Case row.Cells(col_type).Value
            Case My.Resources.StringResources.NivelEntrada
                If col = col_type Then
                    Dim nSources As Integer

                    Dim values() As String
                    'nivel  + GPIO

                    'valores source id
                    nSources = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.NeoConfig.zm.sources.Length
                    ' ReDim values(nSources) gives nSources + 1 slots: slot 0 holds 'any', then
                    ' one "id:name" entry per source. With two sources whose ids are 4 and 9, the
                    ' options are the 'any' text, "4:…" and "9:…".
                    ReDim values(nSources)
                    values(0) = My.Resources.StringResources.Cualquiera
                    For i As Integer = 1 To values.Length - 1
                        With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.NeoConfig.zm.sources(i - 1)
                            values(i) = .id.ToString & ":" & .name
                        End With
                    Next
                    ' The ARG1 combo lists the sources read from the main controller's
                    ' configuration at the moment the type is chosen.
                    row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(values, 1)

                    ' ARG2 becomes a numeric editor labelled with the decibel abbreviation and
                    ' preset to 0; ARG3 is blanked and left unused.
                    row.Cells(col_arg2) = New NumericUpDownCell(-100, 0, 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
                    row.Cells(col_arg2).Value = 0
                    row.Cells(col_arg3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Entrada
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Nivel
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
            Case My.Resources.StringResources.Condicion
                If col = col_type Then
                    Dim nCond As Integer

                    Dim values() As String
                    'condicion
                    values = {}
                    If Not General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.NeoConfig.events.cInstalled Is Nothing Then
                        nCond = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.NeoConfig.events.cInstalled.Length
                        For i As Integer = 0 To nCond - 1
                            With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.NeoConfig.events.cInstalled(i)
                                ' ReDim Preserve to the current length adds exactly one slot. A
                                ' length of 2 becomes 3, and the new entry goes in the last slot.
                                ReDim Preserve values(values.Length)
                                values(values.Length - 1) = .id.ToString & ":" & .name
                            End With
                        Next
                    End If
                    row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(values, 1)

                    row.Cells(col_arg2).Value = String.Empty
                    row.Cells(col_arg3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Condicion
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True

                    End If
                End If
            Case My.Resources.StringResources.Comando
                If col = col_type Then
                    'Comando
                    If _isVA Then
                        ' The command-type options depend on _isVA, not on which grid is being
                        ' edited.
                        row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_COMMAND_TYPE_VA, 1)
                    Else
                        row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_COMMAND_TYPE_PA, 1)
                    End If
                    row.Cells(col_arg2) = New clsCustomComboBoxDGVCell(COMBO_OPS_COMMAND_FORMAT, 1)
                    ' ARG3 becomes a plain text box. Its typing limit comes from whatever value
                    ' the newly created format combo starts with.
                    row.Cells(col_arg3) = New DataGridViewTextBoxCell
                    If row.Cells(col_arg2).Value = My.Resources.StringResources.HEX Then
                        CType(row.Cells(col_arg3), DataGridViewTextBoxCell).MaxInputLength = 128
                    Else
                        CType(row.Cells(col_arg3), DataGridViewTextBoxCell).MaxInputLength = 64
                    End If
                    row.Cells(col_arg3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Tipo
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Formato
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.Comando

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = False
                    End If
                ElseIf col = col_arg2 Then
                    ' Format change: HEX allows 128 typed characters and replaces ARG3 with "00"
                    ' if it is not valid hex. Any other format allows 64, and longer existing text
                    ' is cut; an 80-character string keeps its first 64.
                    If row.Cells(col_arg2).Value = My.Resources.StringResources.HEX Then
                        CType(row.Cells(col_arg3), DataGridViewTextBoxCell).MaxInputLength = 128
                        If Not clsNEOcGUI.fbIsValidHEX(CStr(row.Cells(col_arg3).Value)) Then
                            row.Cells(col_arg3).Value = "00"
                        End If
                    Else
                        CType(row.Cells(col_arg3), DataGridViewTextBoxCell).MaxInputLength = 64
                        If Not row.Cells(col_arg3).Value Is Nothing Then
                            ' Value is an Object, so .length and Substring are late-bound calls on
                            ' the string it holds.
                            If row.Cells(col_arg3).Value.length > 64 Then
                                row.Cells(col_arg3).Value = row.Cells(col_arg3).Value.Substring(0, 64)
                            End If
                        End If
                    End If
                End If
            Case My.Resources.StringResources.Fecha
                If col = col_type Then
                    ' una fecha tiene primero el tipo unica, cíclica o periodo
                    ' si es unica muestra si es diaria, semanal o mensual
                    'si es cíclica muestra mm/dd, dd o nombre d+ia
                    'si es periodo muestra dos calendarios
                    row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_DATE, 1)
                    ' ARG2 starts as a normal calendar showing today, formatted with DateFormat in
                    ' the current culture. ARG3 becomes a monthly calendar left empty and locked.
                    row.Cells(col_arg2) = New CalendarCell(CalendarCell.CalendarCellFormat.Normal, True)
                    row.Cells(col_arg2).Value = Now.ToString(DateFormat, clsNEOcGUI.currentCulture)
                    row.Cells(col_arg3) = New CalendarCell(CalendarCell.CalendarCellFormat.Monthly, True)
                    row.Cells(col_arg3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Tipo
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Fecha
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
                ' Subtype change: each date subtype installs its own ARG2 editor seeded from the
                ' current date. Only Periodo gives ARG3 an editable end date.
                If col = col_arg1 Then
                    Select Case row.Cells(col_arg1).Value
                        Case My.Resources.StringResources.Unica
                            row.Cells(col_arg2) = New CalendarCell(CalendarCell.CalendarCellFormat.Normal, True)
                            row.Cells(col_arg2).Value = Now.ToString(DateFormat, clsNEOcGUI.currentCulture)
                            row.Cells(col_arg3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Fecha
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                            End If
                        Case My.Resources.StringResources.Periodo
                            row.Cells(col_arg2) = New CalendarCell(CalendarCell.CalendarCellFormat.Normal, True)
                            row.Cells(col_arg2).Value = Now.ToString(DateFormat, clsNEOcGUI.currentCulture)
                            row.Cells(col_arg3) = New CalendarCell(CalendarCell.CalendarCellFormat.Normal, True)
                            ' The end date starts equal to the start date's formatted text, so a
                            ' new period begins and ends on the same day.
                            row.Cells(col_arg3).Value = row.Cells(col_arg2).FormattedValue
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Inicio
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.Fin

                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = False
                            End If
                        Case My.Resources.StringResources.Anual
                            row.Cells(col_arg2) = New CalendarCell(CalendarCell.CalendarCellFormat.Yearly, True)
                            ' The yearly value is the day number followed by the full month name
                            ' in the current culture.
                            row.Cells(col_arg2).Value = Now.ToString("dd MMMM", clsNEOcGUI.currentCulture)
                            row.Cells(col_arg3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Dia & "/" & My.Resources.StringResources.Mes
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                            End If
                        Case My.Resources.StringResources.Mensual
                            row.Cells(col_arg2) = New CalendarCell(CalendarCell.CalendarCellFormat.Monthly, True)
                            ' The monthly value is just the two-digit day of the month.
                            row.Cells(col_arg2).Value = Now.ToString("dd", clsNEOcGUI.currentCulture)
                            row.Cells(col_arg3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Dia
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                            End If
                        Case My.Resources.StringResources.Semanal
                            ' Weekly uses a list-box cell over COMBO_OPS_WEEKDAYS, preselected to
                            ' its first entry.
                            row.Cells(col_arg2) = New clsCustomListBoxDGVCell(COMBO_OPS_WEEKDAYS)
                            row.Cells(col_arg2).Value = COMBO_OPS_WEEKDAYS(0)
                            row.Cells(col_arg3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Dia
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                            End If
                    End Select
                End If
            Case My.Resources.StringResources.Evento
                If col = col_type Then
                    'Evento
                    Dim eventos() As String = {}
                    Dim nevent As Integer

                    ' The event options are read from the main controller's installed events. A
                    ' Nothing array leaves the list empty.
                    If Not General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.NeoConfig.events.eInstalled Is Nothing Then
                        nevent = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.NeoConfig.events.eInstalled.Length
                        For i As Integer = 0 To nevent - 1
                            With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.NeoConfig.events.eInstalled(i)
                                ReDim Preserve eventos(eventos.Length)
                                eventos(eventos.Length - 1) = .id.ToString & ":" & .name
                            End With
                        Next
                    End If
                    ' With no installed events, ARG1 still gets a combo cell, but with no options
                    ' and an empty value.
                    If eventos.Length > 0 Then
                        row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(eventos, 1)
                    Else
                        row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(Nothing, 0)
                        row.Cells(col_arg1).Value = String.Empty
                        row.Cells(col_arg1).ReadOnly = False
                    End If

                    ' ARG2 becomes a combo of event-state options; ARG3 is unused.
                    row.Cells(col_arg2) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_EVENT_ARG2, 1)
                    row.Cells(col_arg3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Evento
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Estado
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
            Case My.Resources.StringResources.GPIOentrada
                If col = col_type Then
                    'GPIO in
                    row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_GPIO, 1)
                    row.Cells(col_arg2).Value = String.Empty
                    row.Cells(col_arg3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.GPIO
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
            Case My.Resources.StringResources.ECIentrada
                If col = col_type Then
                    'ECI in
                    row.Cells(col_arg1) = New NumericUpDownCell(1, 1024, 0, 1, 1, "")
                    row.Cells(col_arg2).Value = String.Empty
                    row.Cells(col_arg3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.ECIentrada
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
            Case My.Resources.StringResources.Tiempo
                If col = col_type Then
                    'time
                    ' el tiempo tiene 2 formatos horario y periodico, si es horario solo muestra hora/minuto
                    ' si es periodico muestra por minuto u hora/minuto
                    row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGERS_TIME, 1)
                    ' ARG2 starts as an hours-minutes-seconds editor set to the current time. ARG3
                    ' gets the same editor but stays empty and locked until Periodo is chosen.
                    row.Cells(col_arg2) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                    row.Cells(col_arg2).Value = Now.ToString("HH:mm:ss")
                    row.Cells(col_arg3) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                    row.Cells(col_arg3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Tipo
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Hora
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
                ' Subtype change for time: Unico uses one time value, while Periodo unlocks ARG3
                ' as an end time.
                If col = col_arg1 Then
                    Select Case row.Cells(col_arg1).Value
                        Case My.Resources.StringResources.Unico
                            row.Cells(col_arg2) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                            row.Cells(col_arg2).Value = Now.ToString("HH:mm:ss")
                            row.Cells(col_arg3) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                            row.Cells(col_arg3).Value = String.Empty
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Hora
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                            End If
                        Case My.Resources.StringResources.Periodo
                            row.Cells(col_arg2) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                            row.Cells(col_arg2).Value = Now.ToString("HH:mm:ss")
                            row.Cells(col_arg3) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, True)
                            ' The end time starts one second after the start, so a start of
                            ' 10:15:59 gives an end of 10:16:00.
                            row.Cells(col_arg3).Value = Now.AddSeconds(1).ToString("HH:mm:ss")
                            If editRow Then
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Inicio
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.Fin

                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                                frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = False
                            End If
                    End Select
                End If
            Case My.Resources.StringResources.ZALROVIO
                If col = col_type Then
                    row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(COMBO_OPS_ZALROVIO_DEVICE_MODELS_PA, 1)
                    ' Both numeric editors show their zero value as the localized 'any' text
                    ' through DisplayZeroAs.
                    row.Cells(col_arg2) = New NumericUpDownCell(0, ZALROVIO_TOTAL_DIRS, 0, 1, 0, "(" & My.Resources.StringResources.Direccion & ")")
                    CType(row.Cells(col_arg2), NumericUpDownCell).DisplayZeroAs = My.Resources.StringResources.Cualquiera
                    row.Cells(col_arg3) = New NumericUpDownCell(0, ZALROVIO_TOTAL_BUTTONS, 0, 1, 0, "(" & My.Resources.StringResources.Boton & ")")
                    CType(row.Cells(col_arg3), NumericUpDownCell).DisplayZeroAs = My.Resources.StringResources.Cualquiera
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.ModeloDeEquipo
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Direccion
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.Boton

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = False
                    End If
                End If
            Case My.Resources.StringResources.EstadoDelSistema
                If col = col_type Then
                    ' ARG1 and ARG2 become combos of status and action options; ARG3 is unused.
                    row.Cells(col_arg1) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_SYS_STATUS_ARG1, 1)
                    row.Cells(col_arg2) = New clsCustomComboBoxDGVCell(COMBO_OPS_TRIGGER_SYS_STATUS_ARG2, 1)
                    row.Cells(col_arg3).Value = String.Empty
                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.Estado
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.Accion
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = False
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
            ' Unknown or empty type: the values are blanked but the existing cells are not
            ' replaced, so earlier editor cell types stay. Only the add row also gets NA headers
            ' and locked columns.
            Case Else
                If col = col_type Then
                    row.Cells(col_arg1).Value = String.Empty
                    row.Cells(col_arg2).Value = String.Empty
                    row.Cells(col_arg3).Value = String.Empty

                    If editRow Then
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).HeaderText = My.Resources.StringResources.NA
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).HeaderText = My.Resources.StringResources.NA

                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG1).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG2).ReadOnly = True
                        frmTriggerEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.ARG3).ReadOnly = True
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Per-cell counterpart of pUpdateRowCellsArgs: it decides from the type, and the subtype for
    ''' date and time, which argument cells are editable. It never replaces cells or values, so it
    ''' can run after values have been written. It also locks cell 0 and repaints the add grid.
    ''' </summary>
    Private Sub pUpdateRowCellsReadOnly(ByRef row As DataGridViewRow, editRow As Boolean)
        'hay 2 cambios del tipo de entrada:
        '   1. una nueva entrada la define el usuario y siempre es editRow
        '   2. al cambiar un trigger de lista de trigger
        Dim col_type As Integer
        Dim col_arg1 As Integer
        Dim col_arg2 As Integer
        Dim col_arg3 As Integer


        If editRow Then
            col_type = COLS_EDIT.TYPE
            col_arg1 = COLS_EDIT.ARG1
            col_arg2 = COLS_EDIT.ARG2
            col_arg3 = COLS_EDIT.ARG3
        Else
            col_type = COLS.TYPE
            col_arg1 = COLS.ARG1
            col_arg2 = COLS.ARG2
            col_arg3 = COLS.ARG3
        End If

        Select Case row.Cells(col_type).Value
            Case My.Resources.StringResources.NivelEntrada
                row.Cells(col_arg1).ReadOnly = False
                row.Cells(col_arg2).ReadOnly = False
                row.Cells(col_arg3).ReadOnly = True
            Case My.Resources.StringResources.Condicion
                row.Cells(col_arg1).ReadOnly = False
                row.Cells(col_arg2).ReadOnly = True
                row.Cells(col_arg3).ReadOnly = True
            Case My.Resources.StringResources.Comando
                'Comando
                row.Cells(col_arg1).ReadOnly = False
                row.Cells(col_arg2).ReadOnly = False
                row.Cells(col_arg3).ReadOnly = False
            Case My.Resources.StringResources.Fecha
                row.Cells(col_arg1).ReadOnly = False
                ' Among date subtypes only Periodo unlocks ARG3. An unrecognised subtype leaves
                ' the ARG2 and ARG3 flags as they were.
                Select Case row.Cells(col_arg1).Value
                    Case My.Resources.StringResources.Unica
                        row.Cells(col_arg2).ReadOnly = False
                        row.Cells(col_arg3).ReadOnly = True
                    Case My.Resources.StringResources.Periodo
                        row.Cells(col_arg2).ReadOnly = False
                        row.Cells(col_arg3).ReadOnly = False
                    Case My.Resources.StringResources.Anual
                        row.Cells(col_arg2).ReadOnly = False
                        row.Cells(col_arg3).ReadOnly = True
                    Case My.Resources.StringResources.Mensual
                        row.Cells(col_arg2).ReadOnly = False
                        row.Cells(col_arg3).ReadOnly = True
                    Case My.Resources.StringResources.Semanal
                        row.Cells(col_arg2).ReadOnly = False
                        row.Cells(col_arg3).ReadOnly = True
                End Select
            Case My.Resources.StringResources.Evento
                'evento
                If row.Cells(col_arg1).GetType Is GetType(clsCustomComboBoxDGVCell) Then
                    row.Cells(col_arg1).ReadOnly = False
                Else
                    row.Cells(col_arg1).ReadOnly = True
                End If
                row.Cells(col_arg2).ReadOnly = False
                row.Cells(col_arg3).ReadOnly = True
            Case My.Resources.StringResources.GPIOentrada
                'GPIO in
                row.Cells(col_arg1).ReadOnly = False
                row.Cells(col_arg2).ReadOnly = True
                row.Cells(col_arg3).ReadOnly = True
            Case My.Resources.StringResources.ECIentrada
                'ECI in
                row.Cells(col_arg1).ReadOnly = False
                row.Cells(col_arg2).ReadOnly = True
                row.Cells(col_arg3).ReadOnly = True
            Case My.Resources.StringResources.Tiempo
                'time
                row.Cells(col_arg1).ReadOnly = False
                ' Among time subtypes only Periodo unlocks ARG3; any other value leaves both flags
                ' unchanged.
                Select Case row.Cells(col_arg1).Value
                    Case My.Resources.StringResources.Unico
                        row.Cells(col_arg2).ReadOnly = False
                        row.Cells(col_arg3).ReadOnly = True
                    Case My.Resources.StringResources.Periodo
                        row.Cells(col_arg2).ReadOnly = False
                        row.Cells(col_arg3).ReadOnly = False
                End Select
            Case My.Resources.StringResources.ZALROVIO
                row.Cells(col_arg1).ReadOnly = False
                row.Cells(col_arg2).ReadOnly = False
                row.Cells(col_arg3).ReadOnly = False
            Case My.Resources.StringResources.EstadoDelSistema
                row.Cells(col_arg1).ReadOnly = False
                row.Cells(col_arg2).ReadOnly = False
                row.Cells(col_arg3).ReadOnly = True
            Case Else
                row.Cells(col_arg1).ReadOnly = True
                row.Cells(col_arg2).ReadOnly = True
                row.Cells(col_arg3).ReadOnly = True
        End Select

        ' Index 0 is the ID column in both COLS and COLS_EDIT, so this locks the ID cell of either
        ' grid.
        row.Cells(0).ReadOnly = True

        ' A row not yet attached to a grid has no DataGridView. Only the add grid is repainted, so
        ' its new editors and lock states show at once.
        If Not row.DataGridView Is Nothing Then
            If CType(row.DataGridView, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
                row.DataGridView.Refresh()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Handles selection changes from both templates. In the edit grid every selection is cleared,
    ''' so the add row never shows as selected. In the list, no selection disables all three row
    ''' buttons, exactly one enables them all, and more than one leaves only Delete enabled.
    ''' </summary>
    Private Sub frmTriggerListDatagrid_SelectionChanged(sender As Object, e As EventArgs) Handles frmTriggerListDatagrid.evDgvShowInfoSelectionChanged, frmTriggerEditDatagrid.evDgvShowInfoSelectionChanged
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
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
    ''' <summary>
    ''' Sends the add row to clsNEOcGUI. EndEdit runs first so the value being typed is committed
    ''' into the cell before it is read. Add uses ID "0"; Replace uses the single selected list
    ''' row's ID. Any other sender or selection state returns without sending. Exceptions are
    ''' swallowed.
    ''' </summary>
    Private Sub pAddTriggerMouseClick(sender As Object, e As System.EventArgs)
        Try
            frmTriggerEditDatagrid.dgvShowInfo.EndEdit()
            Dim triggerID As String = String.Empty
            Dim row As DataGridViewRow
            If CType(sender, ToolStripButton).Equals(btnAddTrigger) Then
                'es nuevo
                triggerID = "0"
            ElseIf CType(sender, ToolStripButton).Equals(btnReplaceTrigger) AndAlso frmTriggerListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                triggerID = CStr(frmTriggerListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value)
            Else
                Exit Sub
            End If
            row = frmTriggerEditDatagrid.dgvShowInfo.Rows(0)

            ' Only ARG1 is checked. A missing ARG1 shows a warning dialog and nothing is sent; the
            ' other fields are passed as they are.
            If row.Cells(COLS_EDIT.ARG1).Value Is Nothing Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFaltanParametros, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            Else
                ' The type is passed as its displayed text, the same text pUpdateRowCellsArgs
                ' dispatches on.
                clsNEOcGUI.raiseAddTrigger(triggerID, _
                                CStr(row.Cells(COLS_EDIT.NAME).Value), _
                                CStr(row.Cells(COLS_EDIT.DESC).Value), _
                                row.Cells(COLS_EDIT.TYPE).Value, _
                                row.Cells(COLS_EDIT.ARG1).Value, _
                                row.Cells(COLS_EDIT.ARG2).Value, _
                                row.Cells(COLS_EDIT.ARG3).Value)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Passes the CODE values of every selected list row to clsNEOcGUI.raiseDeleteTrigger; the rows
    ''' themselves are not removed here. Clearing the selection afterwards disables the row buttons
    ''' through the selection handler. On Error Resume Next lets the remaining steps run if one
    ''' fails.
    ''' </summary>
    Private Sub pDeleteSelectedTriggerMouseClick(sender As Object, e As System.EventArgs)
        On Error Resume Next
        If frmTriggerListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            Dim ids() As String
            ReDim ids(frmTriggerListDatagrid.dgvShowInfo.SelectedRows.Count - 1)
            For i As Integer = 0 To frmTriggerListDatagrid.dgvShowInfo.SelectedRows.Count - 1
                ' CODE, not ID, is what is sent; it is the same key pUpdateTriggersStatus matches
                ' against.
                ids(i) = frmTriggerListDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.CODE).Value
            Next
            clsNEOcGUI.raiseDeleteTrigger(ids)
            frmTriggerListDatagrid.dgvShowInfo.ClearSelection()
            frmTriggerListDatagrid.dgvShowInfo.CurrentCell = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Copies the single selected list row into the add row. The type is set first and the dispatch
    ''' rebuilds the argument editors, and only then are the argument values copied, so the editors'
    ''' defaults do not overwrite them. A worker thread then blinks the add row.
    ''' </summary>
    Private Sub pDuplicateSelectedTriggerMouseClick(sender As Object, e As System.EventArgs)
        On Error Resume Next
        If frmTriggerListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            With frmTriggerListDatagrid.dgvShowInfo
                With .SelectedRows(0)
                    Dim name As String = CStr(.Cells(COLS.NAME).Value)
                    Dim nameMaxLenght As Integer = CType(frmTriggerListDatagrid.dgvShowInfo.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength
                    Dim t As New Threading.Thread(AddressOf pRowBlink)
                    ' Only the ID cell's Tag is copied, not its Value, so a later Add still sends
                    ' ID "0".
                    frmTriggerEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ID).Tag = .Cells(COLS.ID).Tag
                    frmTriggerEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.NAME).Value = name
                    frmTriggerEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DESC).Value = .Cells(COLS.DESC).Value
                    frmTriggerEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.TYPE).Value = .Cells(COLS.TYPE).Value
                    pUpdateRowCellsArgs(frmTriggerEditDatagrid.dgvShowInfo.Rows(0), COLS_EDIT.TYPE, True)
                    pUpdateRowCellsReadOnly(frmTriggerEditDatagrid.dgvShowInfo.Rows(0), True)
                    frmTriggerEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ARG1).Value = .Cells(COLS.ARG1).Value
                    frmTriggerEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ARG2).Value = .Cells(COLS.ARG2).Value
                    frmTriggerEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ARG3).Value = .Cells(COLS.ARG3).Value
                    ' The blink starts only after all values are copied, so the flash marks the
                    ' filled row.
                    t.Start()
                End With
            End With
        End If
    End Sub
    ''' <summary>
    ''' Runs on a worker thread. Each colour change is marshalled to the UI thread with Invoke,
    ''' which waits until it is applied. The row flashes twice with 100 ms pauses and ends on the
    ''' add-row colour. Exceptions are swallowed, for example when the grid is disposed while
    ''' blinking.
    ''' </summary>
    Private Sub pRowBlink()
        Try
            With frmTriggerEditDatagrid.dgvShowInfo
                .Invoke(New Action(Of Color)(AddressOf pSetAddRowBackColor), clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED)
                Threading.Thread.Sleep(100)
                .Invoke(New Action(Of Color)(AddressOf pSetAddRowBackColor), clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD)
                Threading.Thread.Sleep(100)
                .Invoke(New Action(Of Color)(AddressOf pSetAddRowBackColor), clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED)
                Threading.Thread.Sleep(100)
                .Invoke(New Action(Of Color)(AddressOf pSetAddRowBackColor), clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD)
                Threading.Thread.Sleep(100)
            End With
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the UI thread through Invoke. Refresh repaints immediately, so each colour is
    ''' visible during the worker's sleep.
    ''' </summary>
    Private Sub pSetAddRowBackColor(c As Color)
        With frmTriggerEditDatagrid.dgvShowInfo
            .Rows(0).DefaultCellStyle.BackColor = c
            .Refresh()
        End With
    End Sub
    ''' <summary>
    ''' A header double-click has RowIndex -1 and is ignored. BeginEdit(True) selects the cell's
    ''' whole content. sender is Object, so the call is late-bound.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            sender.BeginEdit(True)
        End If
    End Sub
    ''' <summary>
    ''' Custom ordering for the list grid. The edit grid is marked handled with no result, so its
    ''' rows compare as equal. ID compares numerically and ARG2 as text; any other column is left to
    ''' the grid's default comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
            e.Handled = True
        Else
            If e.Column.Index = COLS.ID Then
                ' IDs are converted with CInt, so "9" sorts before "10" instead of after it as it
                ' would as text.
                Dim val1 As Integer = CInt(sender(COLS.ID, e.RowIndex1).Value)
                Dim val2 As Integer = CInt(sender(COLS.ID, e.RowIndex2).Value)
                If val1 > val2 Then
                    e.SortResult = 1
                ElseIf val2 > val1 Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If
                e.Handled = True
            ElseIf e.Column.Index = COLS.ARG2 Then
                Dim val1 As String = String.Empty
                Dim val2 As String = String.Empty
                If sender(COLS.ID, e.RowIndex1).Value IsNot Nothing Then val1 = sender(COLS.ARG2, e.RowIndex1).Value.ToString
                If sender(COLS.ID, e.RowIndex2).Value IsNot Nothing Then val2 = sender(COLS.ARG2, e.RowIndex2).Value.ToString
                ' String.Compare is culture-sensitive, and a missing value is compared as an empty
                ' string.
                e.SortResult = String.Compare(val1, val2)
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shared end-of-edit handler for both grids; nothing happens unless the value differs from
    ''' _oldCellVal. Edit-grid changes to type, ARG1 or ARG2 re-dispatch the editors. List edits do
    ''' the same, then revert an invalid HEX command string, and in config mode send any changed
    ''' non-type cell at once with the row's own ID.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        'funcion llamada en evento de terminacion de edicion
        Dim row As DataGridViewRow = sender.Rows(e.RowIndex)
        ' Both operands are Objects, so this is a late-bound comparison.
        If _oldCellVal <> sender(e.ColumnIndex, e.RowIndex).Value Then
            If CType(sender, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
                'edicion de alerta en tiempo de diseño
                If e.ColumnIndex = COLS_EDIT.TYPE _
                Or e.ColumnIndex = COLS_EDIT.ARG1 _
                Or e.ColumnIndex = COLS_EDIT.ARG2 Then
                    ' si cambio el tipo update all lo que sigue
                    pUpdateRowCellsArgs(row, e.ColumnIndex, True)
                    pUpdateRowCellsReadOnly(row, True)
                End If
            Else
                'edicion desde la lista
                If e.ColumnIndex = COLS.TYPE _
                Or e.ColumnIndex = COLS.ARG1 _
                Or e.ColumnIndex = COLS.ARG2 Then
                    ' si cambio el tipo update all lo que sigue
                    pUpdateRowCellsArgs(row, e.ColumnIndex, False)
                    pUpdateRowCellsReadOnly(row, False)
                End If
                ' And does not short-circuit, so both sides of it are evaluated even when the
                ' edited column is not ARG3.
                If frmTriggerListDatagrid.dgvShowInfo.Item(COLS.TYPE, e.RowIndex).Value = My.Resources.StringResources.Comando And _
                    e.ColumnIndex = COLS.ARG3 AndAlso _
                    frmTriggerListDatagrid.dgvShowInfo.Item(COLS.ARG2, e.RowIndex).Value = My.Resources.StringResources.HEX Then
                    'chequear string argumento 3 is hex
                    If Not clsNEOcGUI.fbIsValidHEX(CStr(frmTriggerListDatagrid.dgvShowInfo.Item(COLS.ARG3, e.RowIndex).Value)) Then
                        ' The old value is restored and the handler exits, so invalid hex text
                        ' never reaches raiseAddTrigger.
                        frmTriggerListDatagrid.dgvShowInfo.Item(COLS.ARG3, e.RowIndex).Value = _oldCellVal
                        Exit Sub
                    End If
                End If
                ' The list grid is writable only in config mode, so outside it nothing is sent.
                If Not frmTriggerListDatagrid.dgvShowInfo.ReadOnly Then
                    If e.ColumnIndex <> COLS.TYPE AndAlso _
                   frmTriggerListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value <> _oldCellVal Then
                        'behaviour para evitar doble evento para el trigger list datagrid
                        'hay 3 tipos de evento
                        'evento al cambiar el trigger que estoy modificando
                        'evento al cambiar algo desde Get TriggerList
                        'evento al cambiar un trigger comandod desde Get TriggerList
                        clsNEOcGUI.raiseAddTrigger(row.Cells(COLS.ID).Value, _
                                    row.Cells(COLS.NAME).Value, _
                                    row.Cells(COLS.DESC).Value, _
                                    row.Cells(COLS.TYPE).Value, _
                                    row.Cells(COLS.ARG1).Value, _
                                    row.Cells(COLS.ARG2).Value, _
                                    row.Cells(COLS.ARG3).Value)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores the value before editing. When a type cell starts editing, the type dispatch is rerun
    ''' for the current type so the row's editors match it before the user picks a new one.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        Dim isAddRow As Boolean = sender.Equals(frmTriggerEditDatagrid.dgvShowInfo)
        _oldCellVal = sender(e.ColumnIndex, e.RowIndex).Value
        ' The two enums are different types, so both are converted with CInt to give If() a common
        ' Integer result.
        If e.ColumnIndex = If(isAddRow, CInt(COLS_EDIT.TYPE), CInt(COLS.TYPE)) Then
            If isAddRow Then
                pUpdateRowCellsArgs(sender.rows(e.RowIndex), COLS_EDIT.TYPE, isAddRow)
            Else
                pUpdateRowCellsArgs(sender.rows(e.rowIndex), COLS.TYPE, isAddRow)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only edit-grid value changes resize the add pane, since they can change row 0's height.
    ''' </summary>
    Private Sub pCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmTriggerEditDatagrid.dgvShowInfo) Then
            hFrmTriggerPanelResize()
        End If
    End Sub
    ''' <summary>
    ''' Sets the add pane to exactly its contents: top bar + toolbar + column header + row 0, plus
    ''' the horizontal scroll bar's height when it is visible. With 25 + 25 + 23 + 22 that is 95, or
    ''' 112 with a 17-pixel bar. The splitter is then moved to that height.
    ''' </summary>
    Private Sub hFrmTriggerPanelResize()
        ' Each following statement still runs if one fails, such as when row 0 is missing or no
        ' scroll bar is found.
        On Error Resume Next
        frmTriggersPanel.SuspendLayout()

        'len add row
        frmTriggerEditDatagrid.Height = frmTriggerEditDatagrid.pnlTopBar.Height _
            + frmTriggerEditDatagrid.tsToolBar.Height _
            + frmTriggerEditDatagrid.dgvShowInfo.ColumnHeadersHeight _
            + frmTriggerEditDatagrid.dgvShowInfo.Rows(0).Height
        ' SingleOrDefault returns Nothing if there is no HScrollBar child; the resume-next
        ' handling then moves on to the next statement.
        If frmTriggerEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault().Visible Then
            frmTriggerEditDatagrid.Height += frmTriggerEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault().Height
        End If
        ' Panel1 holds the add form, so a splitter distance equal to its height shows the whole
        ' add row with no gap.
        frmTriggersPanel.SplitterDistance = frmTriggerEditDatagrid.Height
        frmTriggersPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Must follow the order in which the list grid's columns are added in New.
    ''' </summary>
    Public Enum COLS As Integer
        ''' <summary>
        ''' ID is 0 in both enums; pUpdateRowCellsReadOnly relies on that when it locks
        ''' row.Cells(0).
        ''' </summary>
        ID = 0
        CODE = 1
        NAME = 2
        DESC = 3
        TYPE = 4
        ARG1 = 5
        ARG2 = 6
        ARG3 = 7
        ''' <summary>
        ''' INUSE through PA are the four checkbox columns added as column objects, in this same
        ''' order.
        ''' </summary>
        INUSE = 8
        ACTIVE = 9
        VA = 10
        PA = 11
    End Enum

    ''' <summary>
    ''' The edit grid has no CODE column and no checkbox columns, so every index after ID is one
    ''' lower than in COLS. For example, TYPE is 3 here and 4 in COLS, and pUpdateRowCellsArgs picks
    ''' the right set through editRow.
    ''' </summary>
    Private Enum COLS_EDIT As Integer
        ''' <summary>
        ''' The hidden ID column; only its Tag is used, when a trigger is duplicated.
        ''' </summary>
        ID = 0
        NAME = 1
        DESC = 2
        TYPE = 3
        ARG1 = 4
        ARG2 = 5
        ARG3 = 6
    End Enum

End Class

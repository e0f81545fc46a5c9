' Manages a two-part condition screen inside a horizontal SplitContainer: the lower panel lists
' conditions in a grid, and the upper panel holds a one-row grid used to compose a new condition
' or to stage values for a replacement. pShowList sets the VA/PA mode and the config mode, marks
' the data as needing a refresh and raises the start of condition management;
' pAddConditionListEntry and pUpdateConditionsStatus fill the list, and pDataRefreshed prunes rows
' whose IDs are missing and re-sorts. Toolbar buttons and cell edits turn grid contents into add,
' replace, delete and rename requests through the raise calls, with argument text converted by
' clsFormConditionEditor. Editing an argument cell opens a clsFormConditionEditor window instead
' of inline editing. The splitter is recomputed whenever the panel or the add row changes size, so
' the upper panel fits exactly one row.
Imports NEOc.My.Resources
Imports NEOc.clsNEOcGUI
Public Class clsFormConditionList
    Implements IDisposable

    'COLS EDIT
    Private Enum COLS_EDIT
        ''' <summary>
        ''' Column indexes of the one-row edit grid; the constructor adds the columns in this order,
        ''' so each value must equal its column's position.
        ''' </summary>
        NAME = 0
        DESC = 1
        ARGUMENT = 2
    End Enum
    'COLS
    Private Enum COLS
        ''' <summary>
        ''' Column indexes of the list grid; every cell access uses these values as positions, so
        ''' the constructor must add the columns in exactly this order.
        ''' </summary>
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
    ''' Upper-panel grid holding the single add row (always row 0) used for new, duplicated or
    ''' replacement conditions.
    ''' </summary>
    Public WithEvents frmConditionEditDatagrid As clsFrmDatagridTemplate
    Public WithEvents frmConditionListDatagrid As clsFrmDatagridTemplate
    ''' <summary>
    ''' Created anew each time an edit button is clicked; stays Nothing until the first edit, which
    ''' the fb query methods check for.
    ''' </summary>
    Public WithEvents frmConditionEditor As clsFormConditionEditor

    Public frmConditionsPanel As SplitContainer
    ''' <summary>
    ''' Set only by Dispose(True), so a later call disposes nothing twice.
    ''' </summary>
    Private _disposed As Boolean = False   'to detect redundant calls
    ''' <summary>
    ''' Raised by pNeedDataRefresh and pRaiseStartConditionManagement, and cleared only by
    ''' pDataRefreshed, which does its pruning only while the flag is set.
    ''' </summary>
    Private _needDataRefresh As Boolean
    ''' <summary>
    ''' Cell value captured in pCellBeginEdit and compared in pCellEndEdit to decide whether an edit
    ''' actually changed anything.
    ''' </summary>
    Private _oldCellVal As Object

    ''' <summary>
    ''' Current mode, passed to each editor window and to the start of condition management;
    ''' changing it through pShowList clears the add row.
    ''' </summary>
    Private _isVA As Boolean

    ''' <summary>
    ''' When True the list is editable and both toolbars and the add panel are shown; set on every
    ''' pShowList call.
    ''' </summary>
    Private _isConfig As Boolean
    ''' <summary>
    ''' Sort column and direction remembered by pDoSort and pClearList.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object

    Private ACTION_ADD As String = StringResources.Añadir
    Private ACTION_DELETE As String = StringResources.Eliminar
    Private ACTION_EDIT As String = StringResources.Editar
    Private ACTION_DUP As String = StringResources.Duplicar

    ''' <summary>
    ''' Builds both grids, their columns and toolbars, and wires their events; the result stays
    ''' hidden, with the add panel collapsed, until pShowList is called.
    ''' </summary>
    Public Sub New()
        frmConditionsPanel = New SplitContainer
        frmConditionsPanel.Dock = DockStyle.Fill
        frmConditionsPanel.Orientation = Orientation.Horizontal
        frmConditionsPanel.IsSplitterFixed = True
        ' Any resize of the container recomputes the splitter so the add panel keeps fitting its
        ' single row.
        AddHandler frmConditionsPanel.Resize, AddressOf hFrmConditionPanelResize

        frmConditionListDatagrid = New clsFrmDatagridTemplate
        frmConditionListDatagrid.TopLevel = False
        frmConditionListDatagrid.Dock = DockStyle.Fill
        frmConditionListDatagrid.Show()
        frmConditionListDatagrid.pnlTopBar.Height = 25
        frmConditionListDatagrid.lblTopBarTitle.Text = StringResources.Condiciones

        ' The list grid is read-only by default and selects whole rows, with several allowed at
        ' once; pRequestConditionList decides which columns become editable in config mode.
        With frmConditionListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False  ' usamos nuestra "propia" fila
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Anyadimos las columnas
            .Columns.Add(COLS.ID, StringResources.Id)
            ' ID column is narrow and fixed; sorting on it goes through pSortCompare so IDs
            ' compare as numbers.
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.NAME, StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                ' Names are capped at 31 characters; the edit grid uses the same cap, so a name
                ' copied by duplication always fits.
                CType(frmConditionListDatagrid.dgvShowInfo.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
            End With

            .Columns.Add(COLS.DESC, StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 200
                .FillWeight = 250
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                ' Descriptions are capped at 63 characters, the same cap as in the edit grid.
                CType(frmConditionListDatagrid.dgvShowInfo.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63
            End With

            .Columns.Add(COLS.ARGUMENT, StringResources.Argumento)
            With .Columns(COLS.ARGUMENT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 300
                .FillWeight = 400
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With

            ' The four check-box columns are always read-only: their values are set only by code,
            ' from the data received or from pUpdateConditionsStatus.
            Dim chkEnUso As New DataGridViewCheckBoxColumn
            chkEnUso.HeaderText = StringResources.EnUso
            chkEnUso.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chkEnUso.MinimumWidth = 75
            chkEnUso.Width = 75
            chkEnUso.FillWeight = 75
            chkEnUso.SortMode = DataGridViewColumnSortMode.Automatic
            chkEnUso.Resizable = DataGridViewTriState.False
            chkEnUso.CellTemplate = New DataGridViewCheckBoxCell()
            chkEnUso.ReadOnly = True
            .Columns.Add(chkEnUso)

            Dim chkActivo As New DataGridViewCheckBoxColumn
            chkActivo.HeaderText = StringResources.Activo
            chkActivo.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chkActivo.MinimumWidth = 75
            chkActivo.Width = 75
            chkActivo.FillWeight = 75
            chkActivo.SortMode = DataGridViewColumnSortMode.Automatic
            chkActivo.Resizable = DataGridViewTriState.False
            chkActivo.CellTemplate = New DataGridViewCheckBoxCell()
            chkActivo.ReadOnly = True
            .Columns.Add(chkActivo)

            'Saber si la condición se usa para VA
            Dim chkVA As New DataGridViewCheckBoxColumn
            chkVA.HeaderText = StringResources.VA
            chkVA.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chkVA.MinimumWidth = 40
            chkVA.Width = 40
            chkVA.FillWeight = 40
            chkVA.SortMode = DataGridViewColumnSortMode.Automatic
            chkVA.Resizable = DataGridViewTriState.False
            chkVA.CellTemplate = New DataGridViewCheckBoxCell()
            chkVA.ReadOnly = True
            .Columns.Add(chkVA)

            'Saber si la condición se usa para PA
            Dim chkPA As New DataGridViewCheckBoxColumn
            chkPA.HeaderText = StringResources.PA
            chkPA.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            chkPA.MinimumWidth = 40
            chkPA.Width = 40
            chkPA.FillWeight = 40
            chkPA.SortMode = DataGridViewColumnSortMode.Automatic
            chkPA.Resizable = DataGridViewTriState.False
            chkPA.CellTemplate = New DataGridViewCheckBoxCell()
            chkPA.ReadOnly = True
            chkPA.Visible = True
            .Columns.Add(chkPA)
        End With

        ' Double-clicks start editing, begin-edit redirects argument cells to the editor window,
        ' end-edit sends renamed names or descriptions, and header double-clicks reset a column's
        ' width.
        AddHandler frmConditionListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmConditionListDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare
        AddHandler frmConditionListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmConditionListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmConditionListDatagrid.dgvShowInfo.ColumnHeaderMouseDoubleClick, AddressOf pSetDefaultColumnWidth

        ' The selection-dependent buttons start disabled; the selection-changed handler enables
        ' them according to how many rows are selected.
        btnEditSelectedCondition = New ToolStripButton()
        With btnEditSelectedCondition
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = StringResources.EditarSeleccionada & StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler .Click, AddressOf pEditSelectedConditionMouseClick
        End With

        btnDeleteSelectedCondition = New ToolStripButton()
        With btnDeleteSelectedCondition
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = StringResources.EliminarSeleccionada
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler .Click, AddressOf pDeleteSelectedConditionMouseClick
        End With

        btnDuplicateSelectedCondition = New ToolStripButton()
        With btnDuplicateSelectedCondition
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = StringResources.Duplicar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler .Click, AddressOf pDuplicateSelectedConditionMouseClick
        End With

        ' The list toolbar is made visible here but pShowList hides it again unless config mode is
        ' on.
        frmConditionListDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnEditSelectedCondition, btnDeleteSelectedCondition, btnDuplicateSelectedCondition})
        frmConditionListDatagrid.tsToolBar.Show()


        'Anyadimos el datagrid para editar una condicion
        frmConditionEditDatagrid = New clsFrmDatagridTemplate
        ' Under Mono the scroll bar shows only after the grid's first layout; the splitter is set again then.
        AddHandler frmConditionEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).Single().VisibleChanged, AddressOf hFrmConditionPanelResize
        ' Embedded as a child control rather than a window, docked at the top of the upper panel.
        frmConditionEditDatagrid.TopLevel = False
        frmConditionEditDatagrid.Dock = DockStyle.Top
        frmConditionEditDatagrid.Show()
        frmConditionEditDatagrid.lblTopBarTitle.Text = StringResources.NuevaCondicion
        frmConditionEditDatagrid.pnlTopBar.Height = 25


        ' The edit grid, unlike the list, is writable; its three text columns mirror NAME, DESC
        ' and ARGUMENT of the list with the same widths and length caps.
        With frmConditionEditDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False  ' usamos nuestra "propia" fila
            .ReadOnly = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .Columns.Add(COLS_EDIT.NAME, StringResources.Nombre)
            With .Columns(COLS_EDIT.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 100
                .FillWeight = 150
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                CType(frmConditionEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31
            End With

            .Columns.Add(COLS_EDIT.DESC, StringResources.Descripcion)
            With .Columns(COLS_EDIT.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 200
                .FillWeight = 250
                .ReadOnly = False
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                CType(frmConditionEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63
            End With

            .Columns.Add(COLS_EDIT.ARGUMENT, StringResources.Argumento)
            With .Columns(COLS_EDIT.ARGUMENT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 80
                .Width = 300
                .FillWeight = 400
                .ReadOnly = False
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With

        End With


        ' Creates the single add row; every handler below assumes row 0 exists.
        pAddRowAdd()

        AddHandler frmConditionEditDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmConditionEditDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmConditionEditDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        ' Value changes in the add row can change its wrapped height, so they also trigger a
        ' splitter recompute.
        AddHandler frmConditionEditDatagrid.dgvShowInfo.CellValueChanged, AddressOf pCellValueChanged

        ' The same click handler serves this button and btnEditSelectedCondition; it tells them
        ' apart by sender.
        btnEditNewCondition = New ToolStripButton()
        With btnEditNewCondition
            .Image = My.Resources.editIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = StringResources.Editar & StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
            AddHandler .Click, AddressOf pEditSelectedConditionMouseClick
        End With

        btnAddNewCondition = New ToolStripButton()
        With btnAddNewCondition
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = StringResources.Añadir
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
            AddHandler .Click, AddressOf pAddNewConditionMouseClick
        End With

        ' The replace button starts hidden and disabled; the selection handler only toggles its
        ' Enabled state, and it acts only with exactly one list row selected.
        btnReplaceSelectedCondition = New ToolStripButton()
        With btnReplaceSelectedCondition
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = StringResources.Reemplazar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .Visible = False
            AddHandler .Click, AddressOf pReplaceSelectedConditionMouseClick
        End With

        btnClear = New ToolStripButton()
        With btnClear
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = StringResources.Reset
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
            AddHandler .Click, AddressOf pClearAddRow
        End With

        frmConditionEditDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnAddNewCondition, btnReplaceSelectedCondition, btnEditNewCondition, btnClear})
        ' The edit toolbar stays hidden until pShowList runs in config mode.
        frmConditionEditDatagrid.tsToolBar.Hide()

        ' Panel2 holds the list and Panel1 the add row; collapsing Panel1 hides the add row
        ' outside config mode.
        frmConditionsPanel.Panel2.Controls.Add(frmConditionListDatagrid)
        frmConditionsPanel.Panel1.Controls.Add(frmConditionEditDatagrid)

        'Colocamos en la primera posicion al panel 1, que va a tener nuestra fila para añadir
        frmConditionsPanel.Panel1Collapsed = True

        frmConditionsPanel.Hide()
    End Sub

    ''' <summary>
    ''' Edit-grid toolbar buttons; assigned in the constructor.
    ''' </summary>
    Friend btnEditNewCondition As ToolStripButton
    Friend btnAddNewCondition As ToolStripButton
    Friend btnReplaceSelectedCondition As ToolStripButton
    Friend btnClear As ToolStripButton

    ''' <summary>
    ''' List toolbar buttons whose Enabled state follows the number of selected rows.
    ''' </summary>
    Friend btnDeleteSelectedCondition As ToolStripButton
    Friend btnEditSelectedCondition As ToolStripButton

    Friend btnDuplicateSelectedCondition As ToolStripButton

#Region "IDisposable Support"
    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambie este código. Coloque el código de limpieza en el método Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only a Dispose(True) call disposes anything, and only the list grid is disposed here.
        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True
                Me.frmConditionListDatagrid.Dispose()
            End If
        End If
    End Sub
#End Region

#Region "Metodos Públicos"
    ''' <summary>
    ''' False while no editor window has been created; otherwise reports whether that editor is
    ''' still shown.
    ''' </summary>
    Public Function fbConditionEditorIsVisible() As Boolean
        If Not Me.frmConditionEditor Is Nothing Then
            Return frmConditionEditor.fbEditorIsVisible()
        End If

        Return False
    End Function

    ''' <summary>
    ''' Delegates to the editor's trigger list refresh flag, and is False while no editor has been
    ''' created.
    ''' </summary>
    Public Function fbConditionEditorNeeDataRefresh() As Boolean
        If Not Me.frmConditionEditor Is Nothing Then
            Return frmConditionEditor.frmTriggerList.fbNeedDataRefresh()
        End If

        Return False
    End Function

    Public Sub pUpdateNewConditionExpression(ByVal expr As String)
        ' Errors are ignored, for example a conversion failure, leaving the add row unchanged.
        On Error Resume Next
        ' Stores the expression in display form; pAddNewConditionMouseClick and
        ' pReplaceSelectedConditionMouseClick convert it back with fsConvertText2Cond before
        ' sending it.
        Me.frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ARGUMENT).Value = clsFormConditionEditor.fsConvertCond2Text(expr)
    End Sub

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Rows added with pAddConditionListEntry stay only if their ID is a key in coIdCol; Nothing or
    ''' an empty collection clears the whole list. Runs only once per refresh request, since it
    ''' clears _needDataRefresh, and always ends by re-sorting.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal coIdCol As Collection)
        Dim i As Integer
        If Me._needDataRefresh Then
            Me._needDataRefresh = False
            If Not coIdCol Is Nothing Then
                If coIdCol.Count > 0 Then
                    Dim oDgvRow As DataGridViewRow
                    ' Walks backwards so that removing a row does not shift the index of rows
                    ' still to be visited.
                    For i = Me.frmConditionListDatagrid.dgvShowInfo.RowCount - 1 To 0 Step -1
                        oDgvRow = frmConditionListDatagrid.dgvShowInfo.Rows(i)
                        ' The ID is normalised through CInt before the key lookup, so a cell
                        ' holding "007" matches the key "7".
                        If Not coIdCol.Contains(CInt(oDgvRow.Cells(COLS.ID).Value).ToString) Then
                            frmConditionListDatagrid.dgvShowInfo.Rows.Remove(oDgvRow)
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
    ''' Does nothing while a cell is being edited, so a refresh cannot disturb the user's typing.
    ''' </summary>
    Private Sub pDoSort()
        If Not Me.frmConditionListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            Me._sortingColumn = Me.frmConditionListDatagrid.dgvShowInfo.SortedColumn
            Me._sortDirection = Me.frmConditionListDatagrid.dgvShowInfo.SortOrder
            ' Without a user-chosen sort the list falls back to ID ascending; for example, a fresh
            ' list is sorted by ID, smallest first.
            If Me._sortingColumn Is Nothing Then
                Me._sortingColumn = frmConditionListDatagrid.dgvShowInfo.Columns(COLS.ID)
            End If

            If Me._sortDirection = Windows.Forms.SortOrder.None Then
                Me._sortDirection = Windows.Forms.SortOrder.Ascending
            End If

            Dim lDir As System.ComponentModel.ListSortDirection
            If Me._sortDirection = Windows.Forms.SortOrder.Descending Then
                lDir = System.ComponentModel.ListSortDirection.Descending
            Else : lDir = System.ComponentModel.ListSortDirection.Ascending
            End If
            ' Sort failures are ignored and leave the current row order in place.
            Try
                frmConditionListDatagrid.dgvShowInfo.Sort(Me._sortingColumn, lDir)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' With resetAddRow True it also recreates the add row, but pAddRowAdd only adds one when the
    ''' edit grid is empty.
    ''' </summary>
    Public Sub pNeedDataRefresh(Optional ByVal resetAddRow As Boolean = False)
        If resetAddRow Then
            pAddRowAdd()
        End If
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Config mode makes the grid editable, with only NAME, DESC and ARGUMENT writable; argument
    ''' edits are then redirected to the editor window by pCellBeginEdit.
    ''' </summary>
    Public Sub pRequestConditionList(ByVal isVA As Boolean)

        frmConditionListDatagrid.dgvShowInfo.ReadOnly = Not _isConfig
        If (_isConfig) Then
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.ACTIVE).ReadOnly = True
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.ARGUMENT).ReadOnly = False
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.DESC).ReadOnly = False
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.ID).ReadOnly = True
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.INUSE).ReadOnly = True
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.NAME).ReadOnly = False
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.PA).ReadOnly = True
            frmConditionListDatagrid.dgvShowInfo.Columns(COLS.VA).ReadOnly = True

        End If

        ' Sets the refresh flag before raising the start event, so data arriving afterwards is
        ' pruned by pDataRefreshed.
        pNeedDataRefresh()

        pRaiseStartConditionManagement(isVA)
    End Sub

    ''' <summary>
    ''' Updates the row whose ID matches id in place, or inserts a new row at the top when none
    ''' matches; bFound is True exactly when no match was found. The ACTIVE cell is not touched
    ''' here; pUpdateConditionsStatus sets it.
    ''' </summary>
    Public Sub pAddConditionListEntry(ByVal id As String, ByVal name As String, ByVal desc As String, ByVal argument As String, ByVal inuse As Boolean, ByVal validForVA As Boolean, ByVal validForPA As Boolean)
        Dim oDgvRow As DataGridViewRow = Nothing, bFound As Boolean = True
        For Each oDgvRow In Me.frmConditionListDatagrid.dgvShowInfo.Rows
            If oDgvRow.Cells(COLS.ID).Value = id Then
                bFound = False
                Exit For
            End If
        Next

        If bFound Then
            oDgvRow = New DataGridViewRow
            ' New rows get fresh check-box cells so each can carry the shared flat style.
            oDgvRow.CreateCells(Me.frmConditionListDatagrid.dgvShowInfo)
            oDgvRow.Cells(COLS.INUSE) = New DataGridViewCheckBoxCell
            CType(oDgvRow.Cells(COLS.INUSE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            oDgvRow.Cells(COLS.ACTIVE) = New DataGridViewCheckBoxCell
            CType(oDgvRow.Cells(COLS.ACTIVE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            oDgvRow.Cells(COLS.VA) = New DataGridViewCheckBoxCell
            CType(oDgvRow.Cells(COLS.VA), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            oDgvRow.Cells(COLS.PA) = New DataGridViewCheckBoxCell
            CType(oDgvRow.Cells(COLS.PA), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
        End If

        With oDgvRow

            .Cells(COLS.ID).Value = id

            .Cells(COLS.NAME).Value = name

            .Cells(COLS.DESC).Value = desc

            .Cells(COLS.ARGUMENT).Value = argument

            .Cells(COLS.INUSE).Value = inuse

            .Cells(COLS.VA).Value = validForVA

            .Cells(COLS.PA).Value = validForPA

        End With

        If bFound Then
            Me.frmConditionListDatagrid.dgvShowInfo.Rows.Insert(0, oDgvRow)
        End If
    End Sub

    Public Sub pUpdateConditionsStatus(ByVal active() As Byte)
        Dim sId As String
        Dim oColor As Color

        ' A Nothing array is treated as empty, so every row becomes inactive.
        If active Is Nothing Then
            active = {}
        End If
        ' Rows whose ID is found in active are ticked as active and drawn OrangeRed; every other
        ' row is unticked and drawn black.
        For Each oDgvRow As DataGridViewRow In Me.frmConditionListDatagrid.dgvShowInfo.Rows
            oColor = Color.Black
            sId = CByte(oDgvRow.Cells(COLS.ID).Value)
            If active.Contains(sId) Then
                oDgvRow.Cells(COLS.ACTIVE).Value = True
                oColor = Color.OrangeRed
            Else
                oDgvRow.Cells(COLS.ACTIVE).Value = False
            End If

            oDgvRow.DefaultCellStyle.ForeColor = oColor
        Next
    End Sub

    ''' <summary>
    ''' Errors in any step are ignored so the remaining steps still run. Switching between VA and PA
    ''' clears the add row, config mode decides whether the add panel and toolbars are visible, and
    ''' the list request marks the data as needing a refresh.
    ''' </summary>
    Public Sub pShowList(ByVal isVa As Boolean, Optional ByVal isConfig As Boolean = False)
        On Error Resume Next
        frmConditionsPanel.SuspendLayout()
        If Me._isVA <> isVa Then
            Me._isVA = isVa
            Me.pClearAddRow()
        End If

        Me._isConfig = isConfig

        If (Me._isConfig) Then
            frmConditionsPanel.Panel1Collapsed = False
            Me.frmConditionEditDatagrid.tsToolBar.Show()
            Me.frmConditionListDatagrid.tsToolBar.Show()
        Else
            frmConditionsPanel.Panel1Collapsed = True
            Me.frmConditionEditDatagrid.tsToolBar.Hide()
            Me.frmConditionListDatagrid.tsToolBar.Hide()
        End If

        Me.pRequestConditionList(Me._isVA)

        ' Starts with nothing selected, so the selection-dependent buttons stay disabled until the
        ' user picks a row.
        Me.frmConditionListDatagrid.dgvShowInfo.ClearSelection()
        frmConditionsPanel.Show()
        Me.hFrmConditionPanelResize()
        ' Passes the current system-control status to the main window's event edit-mode toolbar.
        clsNEOcGUI.frmMain.viewProps.tsEventEditMode.pEnableToolbar(General.Sistema.SysStatus.SysCtrlActive)
        frmConditionsPanel.ResumeLayout()
    End Sub

    Public Sub pHideList()
        frmConditionsPanel.Hide()
        Me.pRaiseStopConditionManagement()

    End Sub

    ''' <summary>
    ''' Empties the grid through the template's own clear method and then records its current sort
    ''' column and direction.
    ''' </summary>
    Public Sub pClearList()
        frmConditionListDatagrid.dgvShowInfoRowsClear()
        Me._sortingColumn = Me.frmConditionListDatagrid.dgvShowInfo.SortedColumn
        Me._sortDirection = Me.frmConditionListDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmConditionListDatagrid.Visible()
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return frmConditionListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Keeps the current VA/PA mode and reruns pShowList with the new config flag.
    ''' </summary>
    Public Sub pUpdateEditMode(ByVal isConfig As Boolean)
        pShowList(_isVA, isConfig)
    End Sub

    ' ---------------------------------------------------------------
    ' Procedimiento:pRaiseStartConditionManagement
    ' ---------------------------------------------------------------
    Private Sub pRaiseStartConditionManagement(ByVal isVa As Boolean)
        ' Marks the data as stale and raises the start of event management for the given mode,
        ' with the condition-list progress text.
        Me._needDataRefresh = True
        Call raiseStartEventManagement(isVa, My.Resources.StringResources.ActualizandoListaCondiciones)
    End Sub

    ' ---------------------------------------------------------------
    ' Procedimiento:pRaiseStopConditionManagement
    ' ---------------------------------------------------------------
    Private Sub pRaiseStopConditionManagement()
        raiseStopEventManagement()
    End Sub

#End Region
#Region "Métodos Privados"

#Region "Anyadir fila"
    ''' <summary>
    ''' Adds the frozen, coloured add row only when the edit grid is empty, so repeated calls never
    ''' create a second row.
    ''' </summary>
    Private Sub pAddRowAdd()
        If Me.frmConditionEditDatagrid.dgvShowInfo.Rows.Count = 0 Then
            Dim oDgvRow As New DataGridViewRow
            oDgvRow.CreateCells(Me.frmConditionEditDatagrid.dgvShowInfo)
            oDgvRow.Frozen = True
            oDgvRow.Cells(COLS_EDIT.ARGUMENT).Value = Nothing
            oDgvRow.Cells(COLS_EDIT.NAME).Value = Nothing
            oDgvRow.Cells(COLS_EDIT.DESC).Value = Nothing
            oDgvRow.DefaultCellStyle.BackColor = cBACKCOLOR_DGV_ROW_ADD
            frmConditionEditDatagrid.dgvShowInfo.Rows.Add(oDgvRow)
            Me.frmConditionEditDatagrid.dgvShowInfo.ClearSelection()
            frmConditionEditDatagrid.rowAddPresent = True
        End If

    End Sub

    ''' <summary>
    ''' Blanks the add row's three cells; errors such as a missing row are ignored. Called from
    ''' pShowList when the VA/PA mode changes.
    ''' </summary>
    Private Sub pClearAddRow()
        Try
            With Me.frmConditionEditDatagrid.dgvShowInfo.Rows(0)
                .Cells(COLS_EDIT.NAME).Value = Nothing
                .Cells(COLS_EDIT.DESC).Value = Nothing
                .Cells(COLS_EDIT.ARGUMENT).Value = Nothing
            End With
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Eventos"

    ''' <summary>
    ''' One selected row enables every button, several rows enable only delete, and none disables
    ''' them all.
    ''' </summary>
    Private Sub frmConditionListDatagrid_SelectionChanged(sender As Object, e As System.EventArgs) Handles frmConditionListDatagrid.evDgvShowInfoSelectionChanged
        ' No se selecciona el de añadir
        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmConditionEditDatagrid.dgvShowInfo) Then
            sender.ClearSelection()
            Exit Sub
        End If

        If (Me.frmConditionListDatagrid.dgvShowInfo.SelectedRows.Count = 1) Then
            Me.btnDeleteSelectedCondition.Enabled = True
            Me.btnEditSelectedCondition.Enabled = True
            Me.btnDuplicateSelectedCondition.Enabled = True
            Me.btnReplaceSelectedCondition.Enabled = True
        ElseIf (Me.frmConditionListDatagrid.dgvShowInfo.SelectedRows.Count > 1) Then
            Me.btnDeleteSelectedCondition.Enabled = True
            Me.btnEditSelectedCondition.Enabled = False
            Me.btnDuplicateSelectedCondition.Enabled = False
            Me.btnReplaceSelectedCondition.Enabled = False
        Else
            Me.btnDeleteSelectedCondition.Enabled = False
            Me.btnEditSelectedCondition.Enabled = False
            Me.btnDuplicateSelectedCondition.Enabled = False
            Me.btnReplaceSelectedCondition.Enabled = False
        End If
    End Sub

    Private Sub pAddNewConditionMouseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim sCond As String
        ' Commits any pending cell edit first so the value typed last is the one read.
        Me.frmConditionEditDatagrid.dgvShowInfo.EndEdit()
        ' The displayed argument text is turned back into a condition expression before being sent
        ' with the name and description from the add row.
        sCond = clsFormConditionEditor.fsConvertText2Cond(CStr(frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ARGUMENT).Value))
        Call raiseAddCondition(sCond, frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.NAME).Value, frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DESC).Value)
    End Sub

    Private Sub pReplaceSelectedConditionMouseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        ' Sends the selected row's ID together with the add row's name, description and converted
        ' argument, so the selected condition takes those values.
        If Me.frmConditionListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            Dim sCond As String
            sCond = clsFormConditionEditor.fsConvertText2Cond(CStr(frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ARGUMENT).Value))
            Call raiseConditionExpression(frmConditionListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value, sCond, frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.NAME).Value, frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DESC).Value)
        End If
    End Sub

    ''' <summary>
    ''' Handler for the Reset button; blanks the add row's cells and ignores errors.
    ''' </summary>
    Private Sub pClearAddRow(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        With Me.frmConditionEditDatagrid
            With .dgvShowInfo.Rows(0)
                .Cells(COLS_EDIT.NAME).Value = Nothing
                .Cells(COLS_EDIT.DESC).Value = Nothing
                .Cells(COLS_EDIT.ARGUMENT).Value = Nothing
            End With
        End With
    End Sub

    Private Sub pEditSelectedConditionMouseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        ' The sender decides the source: the add row opens the editor with ID "0", while the list
        ' button opens it on the single selected row's ID and values.
        If DirectCast(sender, ToolStripButton).Equals(btnEditNewCondition) Then
            Me.frmConditionEditor = New clsFormConditionEditor
            With Me.frmConditionEditDatagrid.dgvShowInfo.Rows(0)
                Call Me.frmConditionEditor.pShowWindow("0", .Cells(COLS_EDIT.ARGUMENT).Value, .Cells(COLS_EDIT.NAME).Value, .Cells(COLS_EDIT.DESC).Value, Me._isVA)
            End With
        ElseIf DirectCast(sender, ToolStripButton).Equals(btnEditSelectedCondition) Then
            If Me.frmConditionListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                Me.frmConditionEditor = New clsFormConditionEditor
                With Me.frmConditionListDatagrid.dgvShowInfo.SelectedRows(0)
                    Call Me.frmConditionEditor.pShowWindow(.Cells(COLS.ID).Value, .Cells(COLS.ARGUMENT).Value, .Cells(COLS.NAME).Value, .Cells(COLS.DESC).Value, Me._isVA)
                End With
            End If
        End If
    End Sub

    Private Sub pDeleteSelectedConditionMouseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        ' Collects the IDs of every selected row and sends them in one request; clearing the
        ' selection and current cell afterwards disables the selection-dependent buttons.
        If Me.frmConditionListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            Dim aIds(Me.frmConditionListDatagrid.dgvShowInfo.SelectedRows.Count - 1) As String
            For nCont As Integer = 0 To Me.frmConditionListDatagrid.dgvShowInfo.SelectedRows.Count - 1
                aIds(nCont) = Me.frmConditionListDatagrid.dgvShowInfo.SelectedRows(nCont).Cells(COLS.ID).Value
            Next
            Call raiseDeleteCondition(aIds)
            Me.frmConditionListDatagrid.dgvShowInfo.ClearSelection()
            Me.frmConditionListDatagrid.dgvShowInfo.CurrentCell = Nothing
        End If
    End Sub

    Private Sub pDuplicateSelectedConditionMouseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        With frmConditionListDatagrid.dgvShowInfo
            ' Copies name, description and argument of the single selected row into the add row,
            ' ready to be added as a new condition.
            If .SelectedRows.Count = 1 Then
                Dim sCondName As String = .SelectedRows(0).Cells(COLS.NAME).Value
                Dim nMaxInputLength As Integer = CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength

                frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.NAME).Value = sCondName
                frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DESC).Value = .SelectedRows(0).Cells(COLS.DESC).Value
                frmConditionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ARGUMENT).Value = .SelectedRows(0).Cells(COLS.ARGUMENT).Value

                'Anyadimos un thread para que la linea del nuevo cambie de color 2 veces y enseñarle que es un duplicado
                Dim t As New Threading.Thread(AddressOf pRowBlink)
                t.Start()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Must run on the grid's thread; pRowBlink reaches it through Invoke. Refresh repaints at once
    ''' so each colour change is visible.
    ''' </summary>
    Private Sub pSetAddRowBackColor(ByVal oColor As Color)
        frmConditionEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = oColor
        frmConditionEditDatagrid.dgvShowInfo.Refresh()
    End Sub

    ''' <summary>
    ''' Alternates the add row between the selected and add colours with 100 ms pauses, ending on
    ''' the add colour; any exception, for example when the grid is gone, is ignored.
    ''' </summary>
    Private Sub pRowBlink()
        Try
            'Puede saltar una excepcio, lo dejo en blanco para que pase silenciosamente
            frmConditionEditDatagrid.dgvShowInfo.Invoke(New Action(Of Color)(AddressOf pSetAddRowBackColor), cBACKCOLOR_DGV_ROW_SELECTED)
            Threading.Thread.Sleep(100)
            frmConditionEditDatagrid.dgvShowInfo.Invoke(New Action(Of Color)(AddressOf pSetAddRowBackColor), cBACKCOLOR_DGV_ROW_ADD)
            Threading.Thread.Sleep(100)
            frmConditionEditDatagrid.dgvShowInfo.Invoke(New Action(Of Color)(AddressOf pSetAddRowBackColor), cBACKCOLOR_DGV_ROW_SELECTED)
            Threading.Thread.Sleep(100)
            frmConditionEditDatagrid.dgvShowInfo.Invoke(New Action(Of Color)(AddressOf pSetAddRowBackColor), cBACKCOLOR_DGV_ROW_ADD)
            Threading.Thread.Sleep(100)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Double-clicking a header sets that column's width to its FillWeight value; for example the
    ''' Name column becomes 150 pixels wide rather than its initial 100.
    ''' </summary>
    Private Sub pSetDefaultColumnWidth(sender As Object, e As DataGridViewCellMouseEventArgs)
        Dim dgvDefault As DataGridView = frmConditionListDatagrid.dgvShowInfo
        dgvDefault.Columns(e.ColumnIndex).Width = dgvDefault.Columns(e.ColumnIndex).FillWeight

    End Sub

    Private Sub pEditCell(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' Row index -1 is the header row, which is never edited; BeginEdit(True) selects the whole
        ' cell text.
        If e.RowIndex <> -1 Then
            sender.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Argument cells are never edited inline: the matching edit button opens the editor window and
    ''' the inline edit is cancelled. Other cells record their old value for pCellEndEdit.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmConditionListDatagrid.dgvShowInfo) Then
            If sender.currentcell.columnindex = COLS.ARGUMENT Then
                Me.btnEditSelectedCondition.PerformClick()
                e.Cancel = True
            End If
        ElseIf DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmConditionEditDatagrid.dgvShowInfo) Then
            If sender.CurrentCell.ColumnIndex = COLS_EDIT.ARGUMENT Then
                Me.btnEditNewCondition.PerformClick()
                e.Cancel = True
                Exit Sub
            End If
        End If

        Me._oldCellVal = sender(e.ColumnIndex, e.RowIndex).Value
    End Sub

    Private Sub pCellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmConditionListDatagrid.dgvShowInfo) Then
            ' Only name and description edits on the list grid are sent; the request carries the
            ' unchanged argument converted back to a condition expression.
            If (e.ColumnIndex = COLS.NAME Or e.ColumnIndex = COLS.DESC) Then
                Dim oDgvRow As DataGridViewRow = frmConditionListDatagrid.dgvShowInfo.Rows(e.RowIndex)
                ' Compares against the value captured in pCellBeginEdit, so leaving a cell without
                ' changing it sends nothing.
                If Me._oldCellVal <> oDgvRow.Cells(e.ColumnIndex).Value Then
                    raiseConditionExpression(oDgvRow.Cells(COLS.ID).Value, clsFormConditionEditor.fsConvertText2Cond(oDgvRow.Cells(COLS.ARGUMENT).Value), oDgvRow.Cells(COLS.NAME).Value, oDgvRow.Cells(COLS.DESC).Value)
                End If
            End If
        End If
    End Sub

    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmConditionEditDatagrid.dgvShowInfo) Then
            e.Handled = True
        Else
            ' ID cells are compared as integers so that, for example, ID 9 sorts before ID 10
            ' (SortResult -1), unlike text order; other columns use the grid's default comparison.
            If (e.Column.Index = COLS.ID) Then
                Dim id1 As Integer = sender(COLS.ID, e.RowIndex1).Value
                Dim id2 As Integer = sender(COLS.ID, e.RowIndex2).Value
                If (id1 > id2) Then
                    e.SortResult = 1
                ElseIf (id2 > id1) Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub pCellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmConditionEditDatagrid.dgvShowInfo) Then
            hFrmConditionPanelResize()
        End If

    End Sub

    ''' <summary>
    ''' Sizes the edit form to top bar plus toolbar plus column header plus the add row, adding the
    ''' horizontal scroll bar's height when it is visible, then moves the splitter to that height.
    ''' For example, a 25-pixel top bar, 25-pixel toolbar, 23-pixel header and 22-pixel row give 95
    ''' pixels. Errors are ignored.
    ''' </summary>
    Private Sub hFrmConditionPanelResize()
        On Error Resume Next
        frmConditionEditDatagrid.Height = frmConditionEditDatagrid.pnlTopBar.Height + frmConditionEditDatagrid.tsToolBar.Height + 75

        frmConditionsPanel.SuspendLayout()
        frmConditionEditDatagrid.Height = frmConditionEditDatagrid.pnlTopBar.Height + frmConditionEditDatagrid.tsToolBar.Height + frmConditionEditDatagrid.dgvShowInfo.ColumnHeadersHeight + frmConditionEditDatagrid.dgvShowInfo.Rows(0).Height
        If (Enumerable.OfType(Of HScrollBar)(frmConditionEditDatagrid.dgvShowInfo.Controls).SingleOrDefault().Visible) Then
            frmConditionEditDatagrid.Height += Enumerable.OfType(Of HScrollBar)(frmConditionEditDatagrid.dgvShowInfo.Controls).SingleOrDefault().Height
        End If
        frmConditionsPanel.SplitterDistance = frmConditionEditDatagrid.Height
        frmConditionsPanel.ResumeLayout()
    End Sub

#End Region



#End Region

End Class

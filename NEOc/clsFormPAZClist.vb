' Shows a grid of PAZC devices (hidden id, address, zone id, description) inside an embedded
' clsFrmDatagridTemplate, with a toolbar for adding a device by address and zone and for removing
' the selected one. The owner calls pShowList, which marks data as stale and raises a
' start-refresh notice. It then feeds rows through pAddPAZCListEntry and calls pDataRefreshed with
' the ids still present, which prunes the other rows and re-sorts. Zone or description edits, adds
' and removals are not applied here: they are reported through clsNEOcGUI raise calls, and the new
' data comes back through the same add/refresh path. Sort column and direction persist in two
' fields, defaulting to address ascending.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Public Class clsFormPAZClist
    Implements IDisposable

    ''' <summary>
    ''' These values double as column positions. Columns are added in this order in New and later
    ''' looked up by these integers, so a new column must keep enum value and add order in step.
    ''' </summary>
    Private Enum COLS As Integer
        ID = 0
        ADDR = 1
        ZONE_ID = 2
        DESC = 3
    End Enum
    Private _disposed As Boolean
    ''' <summary>
    ''' Set by pNeedDataRefresh, pShowList and pRaiseStartRefresh; cleared by the first
    ''' pDataRefreshed call, so pruning and re-sorting run once per refresh request.
    ''' </summary>
    Private _needDataRefresh As Boolean
    Private _selectedRow As Integer
    ''' <summary>
    ''' Cell value captured in pCellBeginEdit, compared in pCellEndEdit to decide whether an edit
    ''' changed anything.
    ''' </summary>
    Private _oldCellVal As Object
    Private _sortingColumn As DataGridViewColumn
    ''' <summary>
    ''' Holds a SortOrder value; pDoSort reads it back and maps it to a ListSortDirection.
    ''' </summary>
    Private _sortDirection As Object
    Private ACTION_ADD As String
    Private ACTION_DELETE As String
    ''' <summary>
    ''' Device key given to pShowList, handed back by fsWhichDev.
    ''' </summary>
    Private _showDevKey As String
    ''' <summary>
    ''' True only when pShowList was asked for config mode and the system control status is active.
    ''' </summary>
    Private _isConfig As Boolean
    Private btnAdd As ToolStripButton
    Private lblAddr As ToolStripLabel
    Private tschAddr As ToolStripControlHost
    Private nudAddr As NumericUpDown
    Private lblZone As ToolStripLabel
    Private tschZone As ToolStripControlHost
    Private nudZone As NumericUpDown
    Private sepAdd As ToolStripSeparator
    Private btnRemoveSelected As ToolStripButton

    Public WithEvents frmListDatagrid As clsFrmDatagridTemplate

    Public Sub New()
        ' Starts stale, so the first pDataRefreshed call after construction prunes and sorts.
        _needDataRefresh = True
        _selectedRow = 0
        _oldCellVal = Nothing
        'init needed vars
        ACTION_ADD = My.Resources.StringResources.Añadir
        ACTION_DELETE = My.Resources.StringResources.Eliminar
        _showDevKey = String.Empty
        _isConfig = False
        ' create sysctrl  group datagrid window template
        frmListDatagrid = Nothing
        frmListDatagrid = New clsFrmDatagridTemplate
        With frmListDatagrid
            ' A non-top-level form can be placed inside another container as a child control and
            ' fill it.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()
            ' configure top bar
            .lblTopBarTitle.Text = String.Empty
            .pnlTopBar.Height = 25
        End With
        ' configure datagridview object
        With frmListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Rows come only from pAddPAZCListEntry (and pAddRowAdd), never from the grid's own
            ' new-row line.
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            ' At most one row can be selected, which pSelectionChanged and hDeletePAZC rely on
            ' when they test for exactly one selected row.
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            'columns
            Dim col As DataGridViewColumn
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            col = .Columns(COLS.ID)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.MinimumWidth = 50
            col.FillWeight = 50
            col.SortMode = DataGridViewColumnSortMode.Automatic
            ' Hidden, but it still holds each row's id for matching in pAddPAZCListEntry and
            ' pruning in pDataRefreshed, and its Tag holds the key used for removal.
            col.Visible = False
            ' column dir
            .Columns.Add(COLS.ADDR, My.Resources.StringResources.Direccion)
            col = .Columns(COLS.ADDR)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.MinimumWidth = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic
            'column zona
            .Columns.Add(COLS.ZONE_ID, My.Resources.StringResources.IdZona)
            col = .Columns(COLS.ZONE_ID)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.MinimumWidth = 150
            col.FillWeight = 150
            col.SortMode = DataGridViewColumnSortMode.Automatic
            'column descripcion
            .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
            col = .Columns(COLS.DESC)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            col.MinimumWidth = 200
            col.FillWeight = 300
            col.SortMode = DataGridViewColumnSortMode.Automatic
            ' The cast holds because Columns.Add with a name and header text creates a text box
            ' column. It caps typed descriptions at 64 characters.
            DirectCast(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64
            ' default sorting
            _sortingColumn = .Columns(COLS.ADDR)
            _sortDirection = SortOrder.Ascending
        End With 'dgv
        ' toolbar
        With frmListDatagrid.tsToolBar
            'add item
            btnAdd = New ToolStripButton
            With btnAdd
                .Image = My.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.AñadirPAZC
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(0, 0, 1, 0)
                .AutoSize = False
                .Height = 22
                .AutoSize = True
                AddHandler .Click, AddressOf hAdd
            End With
            lblAddr = New ToolStripLabel
            With lblAddr
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .Text = My.Resources.StringResources.Direccion & ":"
                .TextAlign = ContentAlignment.MiddleCenter
                .Padding = New Padding(0, 4, 8, 0)
            End With
            nudAddr = New clsNumericUpDown
            With nudAddr
                .Width = 35
                ' Addresses offered for a new device run from 0 to 7.
                .Maximum = 7
                .Minimum = 0
            End With
            tschAddr = New ToolStripControlHost(nudAddr)
            tschAddr.AutoSize = False
            lblZone = New ToolStripLabel
            With lblZone
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .Text = My.Resources.StringResources.Zona & ":"
                .TextAlign = ContentAlignment.MiddleCenter
                .Padding = New Padding(0, 4, 8, 0)
            End With
            nudZone = New clsNumericUpDown
            With nudZone
                .Width = 35
                ' Fixed at 1 until the control gets focus, when hNudZoneGotFocus sets the maximum
                ' to the current number of zones.
                .Maximum = 1
                .Minimum = 1
            End With
            AddHandler nudZone.GotFocus, AddressOf hNudZoneGotFocus
            tschZone = New ToolStripControlHost(nudZone)
            tschZone.AutoSize = False
            sepAdd = New ToolStripSeparator
            sepAdd.Margin = New Padding(10, 0, 10, 0)
            btnRemoveSelected = New ToolStripButton
            With btnRemoveSelected
                .Image = My.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.EliminarSeleccionado
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(1, 0, 5, 0)
                .AutoSize = False
                .Width = 200
                .Height = 22
                ' Stays disabled until pSelectionChanged sees exactly one selected row.
                .Enabled = False
                AddHandler .Click, AddressOf hDeletePAZC
            End With
            'add btns to toolbar
            .Items.AddRange(New ToolStripItem() {btnAdd, lblAddr, tschAddr, lblZone,
                                               tschZone, sepAdd, btnRemoveSelected})
        End With

        ' asociate event handlers
        AddHandler frmListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmListDatagrid.evSortCompare, AddressOf pSortCompare
        AddHandler frmListDatagrid.evSelectionChanged, AddressOf pSelectionChanged
        ' The embedded form stays hidden until pShowList.
        frmListDatagrid.Hide()
    End Sub
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:Dispose
    ' ------------------------------------------------------------------------
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Guarded so repeated calls do nothing. Only the three grid handlers are detached before
        ' the template form is disposed.
        If Not _disposed Then
            If disposing AndAlso frmListDatagrid IsNot Nothing Then
                RemoveHandler frmListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
                RemoveHandler frmListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
                RemoveHandler frmListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
                frmListDatagrid.Dispose()
            End If
        End If
        _disposed = True
    End Sub
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:Dispose
    ' ------------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:fbNeedDataRefresh
    ' ------------------------------------------------------------------------
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:pDataRefreshed
    ' ------------------------------------------------------------------------
    Public Sub pDataRefreshed(idCol As Collection)
        ' Runs only while a refresh is pending, so repeated calls after the first are ignored
        ' until another refresh is requested.
        If (_needDataRefresh = True) Then
            _needDataRefresh = False
            If (idCol IsNot Nothing) Then
                'remove inexistent items
                If idCol.Count > 0 Then
                    ' Walks from the last row down, so removing a row never shifts the indexes
                    ' still to be visited.
                    For rRowIdx As Integer = (frmListDatagrid.dgvShowInfo.Rows.Count - 1) To 0 Step -1
                        ' Collection.Contains looks up keys, so the caller must key the collection
                        ' by id text. CInt then ToString turns a stored value such as "05" into
                        ' "5" before the lookup.
                        If (Not idCol.Contains(CInt(frmListDatagrid.dgvShowInfo.Rows(rRowIdx).Cells(COLS.ID).Value).ToString)) Then
                            frmListDatagrid.dgvShowInfo.Rows.Remove(frmListDatagrid.dgvShowInfo.Rows(rRowIdx))
                        End If
                    Next
                Else
                    ' An empty collection means no device remains; a missing collection is treated
                    ' the same way.
                    pClearList()
                End If
            Else
                pClearList()
            End If
            ' Re-sorts after pruning, because rows added by pAddPAZCListEntry are appended at the
            ' end.
            pDoSort()
        End If
    End Sub
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:pDoSort
    ' ------------------------------------------------------------------------
    Private Sub pDoSort()
        ' Sorting while a cell is being edited would move the row under the editor, so the sort is
        ' skipped until editing ends.
        If Not frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            ' Takes whatever the user last clicked, so a zone column sorted descending stays that
            ' way. An unsorted grid (no column, order None) falls back to address ascending.
            _sortingColumn = frmListDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = frmListDatagrid.dgvShowInfo.SortOrder
            If (_sortingColumn Is Nothing) Then
                _sortingColumn = frmListDatagrid.dgvShowInfo.Columns(COLS.ADDR)
            End If
            If (_sortDirection = SortOrder.None) Then
                _sortDirection = SortOrder.Ascending
            End If
            Dim tListSortDir As ListSortDirection
            If (_sortDirection = SortOrder.Descending) Then
                tListSortDir = ListSortDirection.Descending
            Else
                tListSortDir = ListSortDirection.Ascending
            End If
            ' An exception from Sort is caught and ignored, leaving the rows in their current
            ' order.
            Try
                frmListDatagrid.dgvShowInfo.Sort(_sortingColumn, tListSortDir)
            Catch ex As Exception

            End Try
        End If
    End Sub
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:pNeedDataRefresh
    ' ------------------------------------------------------------------------
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:pAddPAZCListEntry
    ' ------------------------------------------------------------------------
    Public Sub pAddPAZCListEntry(key As String, id As String, addr As String, zoneId As String, desc As String)
        ' Adds a row, or updates the existing row with the same id in place, so calling it again
        ' with fresh data never duplicates a device.
        Dim tRow As DataGridViewRow = Nothing
        Dim tAddRow As Boolean = True
        For Each row As DataGridViewRow In frmListDatagrid.dgvShowInfo.Rows
            ' Compares the stored cell value with the id text; the first match wins.
            If (row.Cells(COLS.ID).Value = id) Then
                tRow = row
                tAddRow = False
                Exit For
            End If
        Next
        If (tAddRow) Then
            tRow = New DataGridViewRow
            tRow.CreateCells(frmListDatagrid.dgvShowInfo)
            ' Only new rows get a combo box zone cell. Existing rows keep theirs, and pEditCell
            ' and pCellBeginEdit cast to that type.
            tRow.Cells(COLS.ZONE_ID) = New clsCustomComboBoxDGVCell
        End If
        With tRow
            ' The key kept in the Tag is what hDeletePAZC passes on when removing the device.
            .Cells(COLS.ID).Tag = key
            .Cells(COLS.ID).Value = id
            .Cells(COLS.ADDR).Value = addr
            ' The address identifies the device and cannot be edited in the grid.
            .Cells(COLS.ADDR).ReadOnly = True
            .Cells(COLS.ZONE_ID).Value = zoneId
            .Cells(COLS.DESC).Value = desc
        End With
        If (tAddRow) Then
            frmListDatagrid.dgvShowInfo.Rows.Add(tRow)
        End If

    End Sub
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:pShowList
    ' ------------------------------------------------------------------------
    Public Sub pShowList(showDevKey As String, isConfig As Boolean)
        With frmListDatagrid.dgvShowInfo
            _showDevKey = showDevKey
            ' Editing is allowed only when the caller requests config mode and the system control
            ' status is active. Grid read-only state and toolbar enabling follow this combined
            ' flag.
            _isConfig = isConfig AndAlso General.Sistema.SysStatus.SysCtrlActive
            frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ControladoresZonasPA
            .ReadOnly = Not _isConfig
            frmListDatagrid.tsToolBar.Enabled = _isConfig
            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.ADDR).ReadOnly = True
            ' Per-column read-only state and toolbar visibility follow the isConfig argument.
            .Columns(COLS.ZONE_ID).ReadOnly = Not isConfig
            .Columns(COLS.DESC).ReadOnly = Not isConfig
            If (isConfig) Then
                frmListDatagrid.tsToolBar.Show()
            Else
                frmListDatagrid.tsToolBar.Hide()
            End If
            frmListDatagrid.Show()
            ' Marks data stale before raising the start-refresh notice, so the data that follows
            ' is pruned by pDataRefreshed.
            pNeedDataRefresh()
            .ClearSelection()
            ' pRaiseStartRefresh sets the stale flag again before calling clsNEOcGUI.
            pRaiseStartRefresh("")
        End With
    End Sub
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:pHideList
    ' ------------------------------------------------------------------------
    Public Sub pHideList()
        frmListDatagrid.Hide()
        ' Stops the outside refresh that pShowList started.
        pRaiseStopRefresh()
    End Sub
    ' ------------------------------------------------------------------------
    ' clsFormPAZClist:pClearList
    ' ------------------------------------------------------------------------
    Public Sub pClearList()
        ' Removes every row through the template's own clear routine.
        frmListDatagrid.dgvShowInfoRowsClear()
        ' clear sorting
        _sortingColumn = frmListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmListDatagrid.dgvShowInfo.SortOrder
    End Sub
    Public Function fbIsVisible() As Boolean
        Return frmListDatagrid.Visible
    End Function
    Public Function fbIsInEditMode() As Boolean
        Return frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function
    Public Function fsWhichDev() As String
        Return _showDevKey
    End Function

    Private Sub pRaiseStartRefresh(waitTxt As String)
        _needDataRefresh = True
        clsNEOcGUI.raisePAZCDevsStartRefresh(waitTxt)
    End Sub
    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raisePAZCDevsStopRefresh()
    End Sub
    ''' <summary>
    ''' Builds a frozen, highlighted row with combo box address and zone cells for entering a new
    ''' device. It is appended to the grid and flagged on the template through rowAddPresent.
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim tRow As New DataGridViewRow
        ' A frozen row stays in view when the grid scrolls.
        tRow.Frozen = True
        tRow.CreateCells(frmListDatagrid.dgvShowInfo)
        ' cols
        tRow.Cells(COLS.ID).Value = String.Empty
        tRow.Cells(COLS.ID).ReadOnly = True
        'address -> combobox
        tRow.Cells(COLS.ADDR) = New clsCustomComboBoxDGVCell
        tRow.Cells(COLS.ADDR).Value = String.Empty
        tRow.Cells(COLS.ADDR).ReadOnly = False
        'zone id -> combobox
        tRow.Cells(COLS.ZONE_ID) = New clsCustomComboBoxDGVCell
        tRow.Cells(COLS.ZONE_ID).Value = String.Empty
        tRow.Cells(COLS.ZONE_ID).ReadOnly = False
        'description -> textbox
        tRow.Cells(COLS.DESC).Value = String.Empty
        tRow.Cells(COLS.DESC).ReadOnly = True

        tRow.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD

        frmListDatagrid.dgvShowInfo.Rows.Add(tRow)

        frmListDatagrid.rowAddPresent = True
    End Sub

    ''' <summary>
    ''' Double-clicking a data row (header clicks give row -1) starts editing. For the zone column,
    ''' the combo box choices are loaded first.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            'get items for combo box
            If e.ColumnIndex = COLS.ZONE_ID Then
                Dim items() As String = {}
                ' The array is handed to clsNEOcGUI.raisePAZCrequestZones, and whatever it holds
                ' afterwards becomes the combo box items.
                clsNEOcGUI.raisePAZCrequestZones(items)
                DirectCast(frmListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items = items
            End If
            ' True selects the whole cell content when the editor opens.
            frmListDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' The zone choices are reloaded for every edit, including edits started by keystroke, so the
    ''' list reflects the zones current at that moment.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        'get items for combo box
        If e.ColumnIndex = COLS.ZONE_ID Then
            Dim items() As String = {}
            clsNEOcGUI.raisePAZCrequestZones(items)
            DirectCast(frmListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items = items
        End If
        'get cell value before edit
        _oldCellVal = frmListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Reports an edit only when the value changed and the column is zone or description. The full
    ''' row (address, zone, description) is sent, with False as the last argument; hAdd passes True
    ''' there.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Dim row As DataGridViewRow = frmListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim newVal As Object = row.Cells(e.ColumnIndex).Value
        If (_oldCellVal <> newVal) Then
            If ((e.ColumnIndex = COLS.ZONE_ID) Or (e.ColumnIndex = COLS.DESC)) Then
                clsNEOcGUI.raisePAZCconfig(row.Cells(COLS.ADDR).Value, row.Cells(COLS.ZONE_ID).Value, row.Cells(COLS.DESC).Value, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Orders the id and address columns by number instead of text. For "2" against "10", text
    ''' order would put "10" first, but CInt gives 2 &lt; 10 and a result of -1.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        If (e.Column.Index = COLS.ID) Or (e.Column.Index = COLS.ADDR) Then
            Dim tValA As Integer = CInt(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value)
            Dim tValB As Integer = CInt(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value)

            If (tValA > tValB) Then
                e.SortResult = 1
            ElseIf (tValB > tValA) Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            ' Marking the event handled makes the grid use this result; other columns are not
            ' handled and keep the grid's default comparison.
            e.Handled = True
        End If
    End Sub

    Private Sub pSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Any error here moves on to the next statement.
        On Error Resume Next
        ' With MultiSelect off, the count is 0 or 1, so the button is on exactly when a row is
        ' selected.
        If frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            btnRemoveSelected.Enabled = True
        Else
            btnRemoveSelected.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the zone upper limit each time the selector gets focus. For example, four zones
    ''' returned gives a range of 1 to 4.
    ''' </summary>
    Private Sub hNudZoneGotFocus()
        Dim items() As String = {}
        clsNEOcGUI.raisePAZCrequestZones(items)
        If nudZone.Maximum <> items.Length Then _
            nudZone.Maximum = items.Length
    End Sub
    Private Sub hAdd()
        On Error Resume Next
        ' Sends the chosen address and zone with an empty description. True marks this as an add;
        ' the new row arrives later through pAddPAZCListEntry.
        clsNEOcGUI.raisePAZCconfig(nudAddr.Value, nudZone.Value, String.Empty, True)
    End Sub
    Private Sub hDeletePAZC()
        On Error Resume Next
        With frmListDatagrid.dgvShowInfo
            ' Passes the key from the hidden id cell's Tag, set in pAddPAZCListEntry, not the
            ' visible id.
            If .SelectedRows.Count = 1 Then _
                clsNEOcGUI.raiseRemoveEquipment(.SelectedRows(0).Cells(COLS.ID).Tag)
        End With
    End Sub
End Class

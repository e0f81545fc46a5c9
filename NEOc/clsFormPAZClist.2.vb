' Shows the access-point zone controller list inside an embedded datagrid template form: the
' constructor builds the grid columns and a toolbar with address and zone pickers, and the other
' methods keep the rows in step with data supplied from outside. pShowList records the device key,
' sets the refresh flag and raises a start-refresh event through clsNEOcGUI. The caller then feeds
' rows through pAddPAZCListEntry and finishes with pDataRefreshed, which drops rows no longer
' reported and re-sorts. Zone and description edits go back through raisePAZCconfig only when a
' cell value actually changed, and zone choices are fetched again each time editing starts.
Imports System.ComponentModel

Partial Public Class clsFormPAZClist
    Implements IDisposable

    ''' <summary>
    ''' Starts True and is set again by pNeedDataRefresh and pRaiseStartRefresh; pDataRefreshed only
    ''' prunes and sorts while it is set, then clears it, so each refresh cycle prunes once.
    ''' </summary>
    Private _needDataRefresh As Boolean = True ' hay que refrescar la visualización?
    Private _selectedRow As Integer = 0
    Private ReadOnly ACTION_ADD As String = My.Resources.StringResources.Añadir
    Private ReadOnly ACTION_DELETE As String = My.Resources.StringResources.Eliminar
    ''' <summary>
    ''' Device key passed to pShowList and handed back by fsWhichDev.
    ''' </summary>
    Private _showDevKey As String = String.Empty
    ''' <summary>
    ''' True only when pShowList was asked for configuration mode and the system control is active
    ''' at that moment.
    ''' </summary>
    Private _isConfig As Boolean = False
    Public Sub New()
        Call MyBase.New()

        ' The template is a form hosted as a child control (TopLevel False, docked to fill), so it
        ' stays hidden until pShowList calls Show.
        frmListDatagrid = Nothing
        frmListDatagrid = New clsFrmDatagridTemplate()
        frmListDatagrid.TopLevel = False
        frmListDatagrid.Dock = DockStyle.Fill

        frmListDatagrid.Hide()

        frmListDatagrid.lblTopBarTitle.Text = String.Empty
        frmListDatagrid.pnlTopBar.Height = 25

        With frmListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders

            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Columns must be added in COLS order, because every later access uses the COLS value
            ' as the column's position index.
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = False
            End With

            .Columns.Add(CInt(COLS.ADDR), My.Resources.StringResources.Direccion)
            With .Columns(COLS.ADDR)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CInt(COLS.ZONE_ID), My.Resources.StringResources.IdZona)
            With .Columns(COLS.ZONE_ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CInt(COLS.DESC), My.Resources.StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 200
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' The description cell's editor accepts at most 64 characters.
            CType(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64

            ' Column 1 is the address column, so the initial sort key is address ascending, the
            ' same fallback pDoSort uses.
            _sortingColumn = .Columns(1)
            _sortDirection = SortOrder.Ascending
        End With

        Dim tb As ToolStrip = frmListDatagrid.tsToolBar
        btnAdd = New ToolStripButton()
        With btnAdd
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.AñadirPAZC '"Añadir punto de acceso"
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Windows.Forms.Padding(0, 0, 1, 0)
            .AutoSize = False
            .Height = 22
            .AutoSize = True
            AddHandler .Click, AddressOf hAdd
        End With

        lblAddr = New ToolStripLabel()
        With lblAddr
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .Text = $"{My.Resources.StringResources.Direccion}:"
            .TextAlign = ContentAlignment.MiddleCenter
            .Padding = New Windows.Forms.Padding(0, 4, 8, 0)
        End With

        ' The address picker allows 0 to 7, eight possible addresses.
        nudAddr = New NumericUpDown()
        With nudAddr
            .Width = 35
            .Maximum = 7
            .Minimum = 0
        End With
        tschAddr = New ToolStripControlHost(nudAddr)
        tschAddr.AutoSize = False


        lblZone = New ToolStripLabel()
        With lblZone
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .Text = $"{My.Resources.StringResources.Zona}:"
            .TextAlign = ContentAlignment.MiddleCenter
            .Padding = New Windows.Forms.Padding(0, 4, 8, 0)
        End With

        ' The zone picker starts fixed at 1; hNudZoneGotFocus raises its maximum to the current
        ' zone count whenever it gets focus.
        nudZone = New NumericUpDown()
        With nudZone
            .Width = 35
            .Maximum = 1
            .Minimum = 1
            AddHandler .GotFocus, AddressOf hNudZoneGotFocus
        End With
        tschZone = New ToolStripControlHost(nudZone)
        tschZone.AutoSize = False


        sepAdd = New ToolStripSeparator()
        sepAdd.Margin = New Windows.Forms.Padding(10, 0, 10, 0)
        btnRemoveSelected = New ToolStripButton()
        With btnRemoveSelected
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Text = My.Resources.StringResources.EliminarSeleccionado
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .Margin = New Windows.Forms.Padding(1, 0, 5, 0)
            .AutoSize = False
            .Width = 200
            .Height = 22
            ' Starts disabled so nothing can be deleted before a row is picked.
            .Enabled = False
            AddHandler .Click, AddressOf hDeletePAZC
        End With

        ' Toolbar items appear left to right in this order: add button, address label and picker,
        ' zone label and picker, separator, delete button.
        tb.Items.AddRange({btnAdd, lblAddr, tschAddr, lblZone, tschZone, sepAdd, btnRemoveSelected})

        ' Elección de zona/PAZC
        AddHandler frmListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit

        ' Sorting and selection changes arrive through the template's own events rather than
        ' directly from the grid.
        AddHandler frmListDatagrid.evSortCompare, AddressOf pSortCompare
        AddHandler frmListDatagrid.evSelectionChanged, AddressOf pSelectionChanged

        frmListDatagrid.Hide()
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            ' Detaches the three grid handlers added in the constructor before disposing the
            ' template that owns the grid.
            If disposing AndAlso frmListDatagrid IsNot Nothing Then
                RemoveHandler frmListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
                RemoveHandler frmListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
                RemoveHandler frmListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
                frmListDatagrid.Dispose()
            End If
        End If
        _disposed = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Enum COLS
        ID = 0
        ADDR = 1
        ZONE_ID = 2
        DESC = 3
    End Enum

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Keeps only rows whose integer ID, as text, is a key of idCol; a null or empty collection
    ''' clears the whole list. Example: rows with IDs 3, 5 and 9 and keys "3" and "9" leave rows 3
    ''' and 9. Does nothing unless a refresh was requested.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False

            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    With frmListDatagrid.dgvShowInfo
                        ' Walks backwards so removing a row never shifts the index of a row not
                        ' yet checked.
                        For idx As Integer = .Rows.Count - 1 To 0 Step -1
                            ' si no está en el listado
                            If Not idCol.Contains(CInt(.Rows(idx).Cells(COLS.ID).Value).ToString) Then
                                .Rows.Remove(.Rows(idx))
                            End If
                        Next
                    End With
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If

            ' Rows added through pAddPAZCListEntry are appended unsorted, so the order is restored
            ' here, once per cycle.
            pDoSort()
        End If

    End Sub

    ''' <summary>
    ''' Re-applies the grid's current sort, falling back to the address column ascending when
    ''' nothing is sorted yet.
    ''' </summary>
    Private Sub pDoSort()
        ' Skipped while a cell is in edit mode, so the edited row is not moved away under the
        ' user.
        If Not frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then

            _sortingColumn = frmListDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = frmListDatagrid.dgvShowInfo.SortOrder
            If _sortingColumn Is Nothing Then _sortingColumn = frmListDatagrid.dgvShowInfo.Columns(COLS.ADDR)
            If _sortDirection = SortOrder.None Then _sortDirection = SortOrder.Ascending
            Dim sorderDir As ListSortDirection
            If _sortDirection = SortOrder.Descending Then
                sorderDir = ListSortDirection.Descending
            Else
                sorderDir = ListSortDirection.Ascending
            End If

            ' Any exception from Sort is caught and ignored, leaving the rows in their current
            ' order.
            Try
                frmListDatagrid.dgvShowInfo.Sort(_sortingColumn, sorderDir)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Updates the row whose ID cell equals id, or builds a new row when none matches; the match
    ''' compares the cell value with the string id.
    ''' </summary>
    Public Sub pAddPAZCListEntry(key As String, id As String, addr As String, zoneId As String, desc As String)
        Dim row As DataGridViewRow = Nothing
        Dim add As Boolean = True
        For Each r As DataGridViewRow In frmListDatagrid.dgvShowInfo.Rows
            If r.Cells(COLS.ID).Value = id Then
                row = r
                add = False
                Exit For
            End If
        Next
        If add Then
            row = New DataGridViewRow()
            row.CreateCells(frmListDatagrid.dgvShowInfo)
            ' New rows get a combo cell in the zone column; pEditCell and pCellBeginEdit cast that
            ' cell to clsCustomComboBoxDGVCell and depend on it.
            row.Cells(COLS.ZONE_ID) = New clsCustomComboBoxDGVCell()
        End If
        With row
            ' The device key is kept in the ID cell's Tag, not shown in the grid.
            .Cells(COLS.ID).Tag = key
            .Cells(COLS.ID).Value = id

            .Cells(COLS.ADDR).Value = addr
            .Cells(COLS.ADDR).ReadOnly = True
            .Cells(COLS.ZONE_ID).Value = zoneId

            .Cells(COLS.DESC).Value = desc
        End With
        If add Then
            ' Existing rows were edited in place above; only a new row needs adding.
            frmListDatagrid.dgvShowInfo.Rows.Add(row)
        End If
    End Sub

    ''' <summary>
    ''' Grid editing and toolbar enabling follow _isConfig, which also needs the system control
    ''' active, while toolbar visibility and the zone and description column flags follow the
    ''' isConfig argument alone; a read-only grid still blocks every cell.
    ''' </summary>
    Public Sub pShowList(showDevKey As String, isConfig As Boolean)
        With frmListDatagrid.dgvShowInfo
            _showDevKey = showDevKey
            _isConfig = isConfig AndAlso General.Sistema.SysStatus.SysCtrlActive

            frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ControladoresZonasPA '" Indique la zona a la que pertenece el Punto de Acceso que ha instalado, y una breve descripción de su localización (puede entrar en modo edición con un doble click)"
            .ReadOnly = Not _isConfig
            frmListDatagrid.tsToolBar.Enabled = _isConfig

            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.ADDR).ReadOnly = True
            .Columns(COLS.ZONE_ID).ReadOnly = Not isConfig
            .Columns(COLS.DESC).ReadOnly = Not isConfig
            If isConfig Then frmListDatagrid.tsToolBar.Show() Else frmListDatagrid.tsToolBar.Hide()

            frmListDatagrid.Show()

            ' Marks the list for refresh and asks listeners to start refreshing with an empty wait
            ' text; the rows arrive later through pAddPAZCListEntry and pDataRefreshed.
            Call pNeedDataRefresh()
            Call frmListDatagrid.dgvShowInfo.ClearSelection()
            Call pRaiseStartRefresh("")
        End With
    End Sub

    Public Sub pHideList()

        frmListDatagrid.Hide()

        pRaiseStopRefresh()

    End Sub

    ''' <summary>
    ''' After clearing the rows, the sort state is read back from the grid so the next pDoSort keeps
    ''' the user's chosen column and direction.
    ''' </summary>
    Public Sub pClearList()
        Call frmListDatagrid.dgvShowInfoRowsClear()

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
        ' Set before raising, so the pDataRefreshed call that ends this refresh is not ignored.
        _needDataRefresh = True
        clsNEOcGUI.raisePAZCDevsStartRefresh(waitTxt)
    End Sub

    Private Sub pRaiseStopRefresh()

        clsNEOcGUI.raisePAZCDevsStopRefresh()

    End Sub

    ''' <summary>
    ''' Builds a frozen, specially coloured row whose address and zone combo cells are editable,
    ''' while ID and description stay read-only; the template is told through rowAddPresent that
    ''' this row exists.
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim row As New DataGridViewRow With {.Frozen = True}
        row.CreateCells(frmListDatagrid.dgvShowInfo)

        row.Cells(COLS.ID).Value = String.Empty
        row.Cells(COLS.ID).ReadOnly = True

        row.Cells(COLS.ADDR) = New clsCustomComboBoxDGVCell()
        row.Cells(COLS.ADDR).Value = String.Empty
        row.Cells(COLS.ADDR).ReadOnly = False

        row.Cells(COLS.ZONE_ID) = New clsCustomComboBoxDGVCell()
        row.Cells(COLS.ZONE_ID).Value = String.Empty
        row.Cells(COLS.ZONE_ID).ReadOnly = False

        row.Cells(COLS.DESC).Value = String.Empty
        row.Cells(COLS.DESC).ReadOnly = True

        row.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
        frmListDatagrid.dgvShowInfo.Rows.Add(row)

        frmListDatagrid.rowAddPresent = True

    End Sub

    ''' <summary>
    ''' Double-clicking a data cell (header row index is -1) starts editing; for the zone column the
    ''' combo list is filled first.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            If e.ColumnIndex = COLS.ZONE_ID Then
                ' ss starts empty; whatever raisePAZCrequestZones leaves in it becomes the combo's
                ' item list.
                Dim ss() As String = {}
                clsNEOcGUI.raisePAZCrequestZones(ss)
                CType(frmListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items = ss
            End If
            ' BeginEdit(True) also selects all of the cell's text.
            frmListDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        If e.ColumnIndex = COLS.ZONE_ID Then
            Dim ss() As String = {}
            clsNEOcGUI.raisePAZCrequestZones(ss)
            CType(frmListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex), clsCustomComboBoxDGVCell).Items = ss
        End If
        ' Kept so pCellEndEdit can tell whether the edit changed anything.
        _oldCellVal = frmListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Only a changed zone or description sends the row's address, zone and description through
    ''' raisePAZCconfig; edits that leave the value unchanged send nothing.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Dim r As DataGridViewRow = frmListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim newCellVal As Object = r.Cells(e.ColumnIndex).Value
        If _oldCellVal <> newCellVal Then

            If e.ColumnIndex = COLS.ZONE_ID Or e.ColumnIndex = COLS.DESC Then
                Call clsNEOcGUI.raisePAZCconfig(r.Cells(COLS.ADDR).Value, r.Cells(COLS.ZONE_ID).Value, r.Cells(COLS.DESC).Value, False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' ID and address cells are compared as integers, so "10" sorts after "9" instead of before it;
    ''' other columns are left unhandled and use the grid's default comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)

        If e.Column.Index = COLS.ID Or e.Column.Index = COLS.ADDR Then
            Dim idx1 As Integer = frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value
            Dim idx2 As Integer = frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value
            If idx1 > idx2 Then
                e.SortResult = 1
            ElseIf idx2 > idx1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Lets the zone picker reach zone n when n zones exist: with 4 zones the range becomes 1 to 4.
    ''' </summary>
    Private Sub hNudZoneGotFocus()
        Dim zones() As String = {}
        clsNEOcGUI.raisePAZCrequestZones(zones)
        If nudZone.Maximum <> zones.Length Then
            nudZone.Maximum = zones.Length
        End If
    End Sub

End Class

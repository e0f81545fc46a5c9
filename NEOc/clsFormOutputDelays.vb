''' <summary>
''' Hosts an embedded datagrid form that lists output delay entries (ID, name, delay in ms, 24 ms
''' blocks) for one device and opens an editor for them. Outside code shows the list for a device
''' with pShowList, which raises a start-refresh event, feeds rows through pAddListEntry and then
''' calls pDataRefreshed with the current IDs to prune rows that no longer exist. The
''' _needDataRefresh flag links these calls: pShowList and pNeedDataRefresh set it, and
''' pDataRefreshed clears it so pruning runs once per cycle. The toolbar button copies the first
''' four rows into arrays and hands them to a new editor.
''' </summary>
Public Class clsFormOutputDelays : Implements IDisposable
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing
    Private frmOutputDelaysEditor As clsFormOutputDelaysEditor = Nothing

    'Class operation
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Stays True until pDataRefreshed consumes it; while False, pDataRefreshed does nothing.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    Private _oldCellVal As Object = Nothing

    ''' <summary>
    ''' Starts as the ID column, ascending, and is re-captured from the grid whenever pClearList
    ''' empties it.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn     'reminder of last sorted column
    Private _sortDirection As Object                'reminder of last sorted direction

    ' What are we showing inside the table
    Private _showDeviceKey As String = String.Empty
    Private _showDeviceModel As String = String.Empty
    Private _showDeviceIP As String = String.Empty

    'Button reference for enabling/disabling
    Private btnEditOutputDelays As ToolStripButton

    'Data handed to the editor
    Private _ids(3) As String
    ''' <summary>
    ''' Like _ids, these arrays hold indices 0 to 3, so four entries are taken from the first four
    ''' grid rows.
    ''' </summary>
    Private _names(3) As String
    ''' <summary>
    ''' CByte limits each delay to 0 to 255, so a larger cell value fails the copy and the editor
    ''' does not open.
    ''' </summary>
    Private _delays(3) As Byte

    Public Sub New()
        MyBase.New

        'Class operation
        frmDatagrid = New clsFrmDatagridTemplate
        ' Not top-level, so the form can be placed inside a parent container and fill it.
        frmDatagrid.TopLevel = False
        frmDatagrid.Dock = DockStyle.Fill
        frmDatagrid.Hide()

        ' Set datagrid title
        frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.SalidaRetardos

        'Reduce topbar height
        frmDatagrid.pnlTopBar.Height = 25

        'Set up datagrid
        With frmDatagrid.dgvShowInfo
            ' Every column below is read-only, so cells are not edited in place; changes go
            ' through the editor.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'Setup grid columns
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .Width = 45
                .FillWeight = 45
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With
            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With
            .Columns.Add(COLS.DELAY_MS, My.Resources.StringResources.SalidaRetardoMs)
            With .Columns(COLS.DELAY_MS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With
            .Columns.Add(COLS.BLOCKS_24MS, My.Resources.StringResources.SalidaRetardoBloques24ms)
            With .Columns(COLS.BLOCKS_24MS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With
            ' An empty, unsortable column that takes the leftover width so the fixed columns keep
            ' their size.
            .Columns.Add(COLS.FILL, "")
            With .Columns(COLS.FILL)
                .ReadOnly = True
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            'Make first column interchangeable for sorting
            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = SortOrder.Ascending
        End With

        'Insert tool button
        With frmDatagrid.tsToolBar
            'Add editor opening icon
            btnEditOutputDelays = New ToolStripButton
            With btnEditOutputDelays
                .Image = My.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.SalidaRetardosEditar & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New System.Windows.Forms.Padding(0, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                AddHandler .Click, AddressOf hEditOutputDelays
            End With
            .Items.Add(btnEditOutputDelays)
        End With

        'Show toolbar
        frmDatagrid.tsToolBar.Visible = True

        'Create actual sort method handler
        AddHandler frmDatagrid.evSortCompare, AddressOf pSortCompare

        'Hide datagrid
        frmDatagrid.Hide()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean).
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                ' Set before disposing so a second Dispose call does not dispose frmDatagrid
                ' again.
                _disposed = True
                frmDatagrid.Dispose()
            End If
        End If
    End Sub

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Clears the flag first, then walks rows from the end so removals do not shift rows not yet
    ''' visited. A row stays only if its ID, converted to integer and back to text, is a key in
    ''' idCol. For example, rows 1, 2 and 3 with keys "1" and "3" leave rows 1 and 3. A null or
    ''' empty collection empties the grid.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False

            'Clear rows that don't currently exist in the database
            If IsNothing(idCol) = False Then
                If idCol.Count > 0 Then
                    For iIndex = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        If frmDatagrid.dgvShowInfo.Rows(iIndex).Index >= 0 Then
                            If Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(iIndex).Cells(COLS.ID).Value).ToString) Then
                                frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(iIndex))
                            End If
                        End If
                    Next
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If
        End If
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Upsert keyed on the ID cell: a matching row is overwritten in place, and otherwise a new row
    ''' is built and appended, so repeated refreshes do not duplicate entries.
    ''' </summary>
    Public Sub pAddListEntry(id As String, name As String, delay As String, blocks As String)
        Dim existingRow As DataGridViewRow = Nothing
        Dim bIsNewRow As Boolean = True

        For Each r As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If r.Cells(COLS.ID).Value = id Then
                existingRow = r
                bIsNewRow = False
                Exit For
            End If
        Next

        If bIsNewRow Then
            existingRow = New DataGridViewRow
            ' Gives the detached row one cell per grid column before values are assigned by index.
            existingRow.CreateCells(frmDatagrid.dgvShowInfo)
        End If

        'Input the update
        With existingRow
            .Cells(COLS.ID).Value = id
            .Cells(COLS.NAME).Value = name
            .Cells(COLS.DELAY_MS).Value = delay
            .Cells(COLS.BLOCKS_24MS).Value = blocks
            .Cells(COLS.FILL).Value = String.Empty
        End With

        If bIsNewRow Then
            frmDatagrid.dgvShowInfo.Rows.Add(existingRow)
        End If
    End Sub

    Public Sub pShowList(showDeviceKey As String, showDeviceModel As String, showDeviceIP As String)
        With frmDatagrid.dgvShowInfo
            _showDeviceKey = showDeviceKey
            _showDeviceModel = showDeviceModel
            _showDeviceIP = showDeviceIP

            ' The toolbar, and with it the edit button, follows the system control state read at
            ' the moment the list is shown.
            frmDatagrid.tsToolBar.Enabled = General.Sistema.SysStatus.SysCtrlActive

            frmDatagrid.Show()

            ' Lets the next pDataRefreshed prune stale rows. pRaiseStartRefresh below also sets
            ' this flag.
            pNeedDataRefresh()

            'Unselect all
            .ClearSelection()

            'Insert an instruction in the database, ensuring the next reading will be made
            pRaiseStartRefresh()
        End With
    End Sub

    Public Sub pHideList()
        frmDatagrid.Hide()

        'Send stop signal to timer
        pRaiseStopRefresh()
    End Sub

    Public Sub pClearList()
        'Remove all rows
        While frmDatagrid.dgvShowInfo.Rows.Count > 0
            ' Removes from the end, one row at a time, until none remain.
            frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        ' Records the grid's current sort column and order after the rows are removed.
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    ''' <summary>
    ''' Copies rows 0 to 3. If the grid has fewer than four rows, or a value does not convert (for
    ''' example, a delay of 300 overflows Byte), the exception is swallowed and no editor opens.
    ''' Arrays already partly overwritten keep those values.
    ''' </summary>
    Public Sub pOpenOutputDelaysEditor()
        Try
            For i As Integer = 0 To 3
                _ids(i) = CStr(frmDatagrid.dgvShowInfo(COLS.ID, i).Value)
                _names(i) = CStr(frmDatagrid.dgvShowInfo(COLS.NAME, i).Value)
                _delays(i) = CByte(frmDatagrid.dgvShowInfo(COLS.DELAY_MS, i).Value)
            Next
        Catch ex As Exception
            Exit Sub
        End Try

        ' A new editor is created on every call, and the field keeps only the latest one.
        frmOutputDelaysEditor = New clsFormOutputDelaysEditor(_showDeviceKey, _ids, _names, _delays, _showDeviceModel, _showDeviceIP)
        frmOutputDelaysEditor.pShow()
    End Sub

    Public Sub pCloseOutputDelaysEditor()
        ' Acts on the editor most recently created by pOpenOutputDelaysEditor.
        frmOutputDelaysEditor.pWindowClose()
    End Sub

    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        ' Passes the localized "updating" text along with the start-refresh event raised through
        ' clsNEOcGUI.
        clsNEOcGUI.raiseOutputDelaysStartRefresh(My.Resources.StringResources.Actualizando)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseOutputDelaysStopRefresh()
    End Sub

    ''' <summary>
    ''' These values double as column indices through the integer overload of Columns, so their
    ''' order must match the order in which the constructor adds the columns.
    ''' </summary>
    Private Enum COLS As Integer
        ID
        NAME
        DELAY_MS
        BLOCKS_24MS
        FILL
    End Enum

#Region "Data sorting"
    ''' <summary>
    ''' For ID, delay and block columns, cell values are compared as integers, so 9 against 10 gives
    ''' -1 and 10 sorts after 9 rather than before it as text would. The name and filler columns are
    ''' left unhandled, and the grid's default comparison applies to them.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        If e.Column.Index = COLS.ID _
        OrElse e.Column.Index = COLS.DELAY_MS _
        OrElse e.Column.Index = COLS.BLOCKS_24MS Then
            ' Sort as a Integer
            Dim itemACol As Integer = frmDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value
            Dim itemBCol As Integer = frmDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value

            If itemACol > itemBCol Then
                e.SortResult = 1
            ElseIf itemBCol > itemACol Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            ' Marks the comparison as done so the grid uses SortResult instead of its own text
            ' comparison.
            e.Handled = True
        End If
    End Sub
#End Region

#Region "Button click"
    ''' <summary>
    ''' The toolbar button's click handler, which only opens the editor.
    ''' </summary>
    Private Sub hEditOutputDelays()
        pOpenOutputDelaysEditor()
    End Sub
#End Region
End Class

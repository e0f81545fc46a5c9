''' <summary>
''' Wraps an embedded grid form that lists a device's GPIOs. Row 0 is always the add row created in
''' the constructor, and the other routines rely on it staying at index 0.
''' </summary>
Public Class clsFormGpioList
    Implements IDisposable

#Region "Constants"
    ''' <summary>
    ''' Column indexes. They must follow the order of the Columns.Add calls in the constructor,
    ''' because every cell is looked up by position.
    ''' </summary>
    Private Const COL_ID As Integer = 0
    Private Const COL_NAME As Integer = 1
    Private Const COL_FUNCTION As Integer = 2
    Private Const COL_STATUS As Integer = 3
    ''' <summary>
    ''' Empty trailing column that takes the spare width, so the data columns keep their set widths.
    ''' </summary>
    Private Const COL_FILL As Integer = 4
#End Region

#Region "Variables"
    Public WithEvents frmGpioListDatagrid As clsFrmDatagridTemplate
    '---
    Private _disposed As Boolean
    ''' <summary>
    ''' Starts True so the first refresh received is applied.
    ''' </summary>
    Private _needDataRefresh As Boolean
    Private _showDeviceKey As String
    Private _selectedRow As Integer
    Private _oldCellVal As Object
    Private _sortingColumn As DataGridViewColumn
    ''' <summary>
    ''' Holds a SortOrder value, saved together with _sortingColumn by pClearList.
    ''' </summary>
    Private _sortDirection As Object
#End Region


#Region "Constructor / Destructor"
    ''' <summary>
    ''' NEOc client class for displaying the list of GPIO's for a device.
    ''' </summary>
    Public Sub New()
        Dim column As DataGridViewColumn

        frmGpioListDatagrid = Nothing
        _disposed = False
        _needDataRefresh = True
        _showDeviceKey = String.Empty
        _selectedRow = 0
        _oldCellVal = Nothing

        'Initialize the form
        frmGpioListDatagrid = New clsFrmDatagridTemplate
        ' A form must not be top-level before it can be placed inside another control.
        frmGpioListDatagrid.TopLevel = False
        frmGpioListDatagrid.Dock = DockStyle.Fill
        frmGpioListDatagrid.Hide() 'Hide by default, children decide when to show
        frmGpioListDatagrid.lblTopBarTitle.Text = String.Empty
        frmGpioListDatagrid.pnlTopBar.Height = 25

        With frmGpioListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' With the grid's own new-row placeholder present, pClearList would reach it as the
            ' last row, and RemoveAt cannot remove that row.
            .AllowUserToAddRows = False '<---- Conflicts with the NEW row feature
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders 'Adjust row size automatically to fit multiline cells values
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            '--
            .Columns.Add(COL_ID, My.Resources.StringResources.Id)
            column = .Columns.Item(COL_ID)
            ' This column sizes to its contents, while the others keep their set widths.
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            column.Width = 45
            column.FillWeight = 45
            column.SortMode = DataGridViewColumnSortMode.Automatic

            '--
            .Columns.Add(COL_NAME, My.Resources.StringResources.Nombre)
            column = .Columns.Item(COL_NAME)
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            column.Width = 100
            column.FillWeight = 100
            column.SortMode = DataGridViewColumnSortMode.Automatic

            '--
            .Columns.Add(COL_FUNCTION, My.Resources.StringResources.Función)
            column = .Columns.Item(COL_FUNCTION)
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            column.Width = 100
            column.FillWeight = 100
            column.SortMode = DataGridViewColumnSortMode.Automatic

            '--
            .Columns.Add(COL_STATUS, My.Resources.StringResources.Estado)
            column = .Columns.Item(COL_STATUS)
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            column.Width = 100
            column.FillWeight = 100
            column.SortMode = DataGridViewColumnSortMode.Automatic


            '--
            .Columns.Add(COL_FILL, "")
            .Columns.Item(COL_FILL).ReadOnly = True
            .Columns.Item(COL_FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns.Item(COL_FILL).SortMode = DataGridViewColumnSortMode.NotSortable

            ' The default sort is ascending by identifier until pClearList records the grid's own
            ' sort state.
            _sortingColumn = .Columns.Item(0)
            _sortDirection = SortOrder.Ascending

        End With

        'Add special row to datagrid
        pAddRowAdd()

        'Add Event Handlers
        AddHandler frmGpioListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf Me.pEditCell
        AddHandler frmGpioListDatagrid.dgvShowInfo.CellEndEdit, AddressOf Me.pCellEndEdit
        AddHandler frmGpioListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf Me.pCellBeginEdit
        AddHandler frmGpioListDatagrid.dgvShowInfo.SortCompare, AddressOf Me.pSortCompare

        'Hide datagrid
        frmGpioListDatagrid.Hide()


    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Repeated calls do nothing once the form has been disposed.
        If _disposed = False Then
            If disposing Then
                'dispose Managed resources
                _disposed = True
                'dispose
                frmGpioListDatagrid.Dispose()
            End If
        End If
    End Sub
#End Region

#Region "Instance Management"
    ''' <summary>
    ''' Get the refresh flag.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Free datagrid rows that correspond to "deleted" items according 
    ''' to received list of valid devices.
    ''' </summary>
    ''' <param name="idCol">
    ''' New Collection containig identifiers of all valid devices.
    ''' </param>
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        Dim idx As Integer

        ' Runs once per refresh request. The flag is cleared here and set again by
        ' pNeedDataRefresh or pShowList.
        If _needDataRefresh Then
            'Update record
            _needDataRefresh = False

            If Not idCol Is Nothing Then
                ' An empty or missing list means no valid items, so every row except the add row
                ' is removed.
                If idCol.Count > 0 Then
                    'Remove the rows whose identifier is not in the collection
                    For idx = frmGpioListDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        ' The loop walks backwards so removing a row does not shift the rows still
                        ' to be visited. Row 0 is the add row, and its empty identifier must not
                        ' reach CInt.
                        If frmGpioListDatagrid.dgvShowInfo.Rows(idx).Index > 0 Then
                            ' Collection.Contains looks up keys, so idCol must be keyed by
                            ' identifier text. CInt normalizes the cell first, so "07" becomes
                            ' "7".
                            If Not idCol.Contains(CInt(frmGpioListDatagrid.dgvShowInfo.Rows(idx).Cells(COL_ID).Value).ToString()) Then
                                'Remove row
                                frmGpioListDatagrid.dgvShowInfo.Rows.Remove(frmGpioListDatagrid.dgvShowInfo.Rows(idx))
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

    ''' <summary>
    ''' Flag the list to be refreshed.
    ''' </summary>
    Public Sub pNeedDataRefresh()
        'Set the flag to True
        _needDataRefresh = True
    End Sub


    Public Sub pAddGpioListEntry(id As String, name As String, funct As String, status As String)
        Dim drev As DataGridViewRow = Nothing
        Dim newRow As Boolean = True
        'Check if row exists
        For Each dgrw As DataGridViewRow In frmGpioListDatagrid.dgvShowInfo.Rows
            ' Rows are matched by identifier, so a repeated id updates the existing row instead of
            ' adding another.
            If dgrw.Cells(COL_ID).Value = id Then
                'Already in list: get reference
                drev = dgrw
                newRow = False
                Exit For
            End If
        Next

        ' Only new rows get the combo box function cell. Existing rows keep the cell they already
        ' have.
        If newRow Then
            'Not found: Add
            drev = New DataGridViewRow()
            ' Cells are created from the grid's columns, so the row has one cell per column before
            ' its function cell is replaced.
            drev.CreateCells(frmGpioListDatagrid.dgvShowInfo)
            '-
            drev.Cells(COL_FUNCTION) = New clsCustomComboBoxDGVCell(COMBO_OPS_GPIO_DIR, 0)
        End If


        'Fill content
        With drev
            .Cells(COL_ID).Value = id
            .Cells(COL_NAME).Value = name
            .Cells(COL_FUNCTION).Value = funct
            .Cells(COL_STATUS).Value = status
            .Cells(COL_FILL).Value = String.Empty
        End With

        'Add row
        If newRow Then frmGpioListDatagrid.dgvShowInfo.Rows.Add(drev)
    End Sub

    ''' <summary>
    ''' Show the list of GPIOs.
    ''' </summary>
    Public Sub pShowList(ByVal showDeviceKey As String)
        Dim dgvDataGrid As clsDoubleBufferedDatagrid = frmGpioListDatagrid.dgvShowInfo

        'Save device parent key
        _showDeviceKey = showDeviceKey

        'append tab title
        frmGpioListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.GPIO

        'Set datagrid to read-only mode
        dgvDataGrid.ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or _
                                    appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

        '---
        dgvDataGrid.Rows.Item(0).Visible = False
        ' Row 0, the add row, is hidden above. Only the function column stays editable, and a
        ' grid-wide ReadOnly still overrides this.
        dgvDataGrid.Columns.Item(COL_ID).ReadOnly = True
        dgvDataGrid.Columns.Item(COL_NAME).ReadOnly = True
        dgvDataGrid.Columns.Item(COL_FUNCTION).ReadOnly = False
        dgvDataGrid.Columns.Item(COL_STATUS).ReadOnly = True
        dgvDataGrid.Columns.Item(COL_FILL).ReadOnly = True

        'Show datagrid
        frmGpioListDatagrid.Show()

        '***** DO THIS LAST
        'Flag the list to be refreshed
        pNeedDataRefresh()

        'Clear datagrid selection
        frmGpioListDatagrid.dgvShowInfo.ClearSelection()

        'Request the module being displayed to refresh the list content
        pRaiseStartRefresh()
    End Sub

    ''' <summary>
    ''' Hide the list of GPIOs.
    ''' </summary>
    Public Sub pHideList()

        'Hide list
        frmGpioListDatagrid.Hide()

        'Cancel event
        pRaiseStopRefresh()

    End Sub

    ''' <summary>
    ''' Remove all the GPIOs that were shown.
    ''' </summary>
    Public Sub pClearList()

        'Remove all Rows except the row add
        While frmGpioListDatagrid.dgvShowInfo.Rows.Count > 1
            ' Removes from the end, so row 0, the add row, is never reached.
            frmGpioListDatagrid.dgvShowInfo.Rows.RemoveAt(frmGpioListDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        'Save the sorting parameters
        _sortingColumn = frmGpioListDatagrid.dgvShowInfo.SortedColumn
        ' SortedColumn is Nothing when the grid has not been sorted, so _sortingColumn may become
        ' Nothing here.
        _sortDirection = frmGpioListDatagrid.dgvShowInfo.SortOrder
    End Sub

    ''' <summary>
    ''' Get form visibility state.
    ''' </summary>
    Public Function fbIsVisible() As Boolean
        Return frmGpioListDatagrid.Visible
    End Function

    ''' <summary>
    ''' Get the datagrid edit mode.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        Return frmGpioListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Get the device key handled by the current instance.
    ''' </summary>
    Public Function fsGetShowItemKey() As String
        Return _showDeviceKey
    End Function

    ''' <summary>
    ''' Raises event requesting the attached module to refresh the list
    ''' </summary>
    Private Sub pRaiseStartRefresh()
        'Set list items flag
        _needDataRefresh = True

        'Raise event
        Call clsNEOcGUI.raiseGpioStartRefresh(My.Resources.StringResources.ActualizandoListaDeGPIO)
    End Sub

    ''' <summary>
    ''' Raises event requesting the attached module to stop refreshing the list
    ''' </summary>
    Private Sub pRaiseStopRefresh()
        'Cancel event
        clsNEOcGUI.raiseGpioStopRefresh()
    End Sub

    ''' <summary>
    ''' Raises event requesting the attached module the GPIO list
    ''' </summary>
    Private Sub pRequestItemList()
        'Set list items flag
        pNeedDataRefresh()

        'Raise event
        clsNEOcGUI.raiseGpioStartRefresh(My.Resources.StringResources.ActualizandoListaDeGPIO)
    End Sub

#End Region

#Region "DataGrid Setup & Manipulation"
    ''' <summary>
    ''' Add a row to the datagrid to be used as "ADD Item" command.
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim rowAdd As New DataGridViewRow

        rowAdd.CreateCells(frmGpioListDatagrid.dgvShowInfo)

        '-
        rowAdd.Cells(COL_ID).Value = String.Empty
        rowAdd.Cells(COL_ID).ReadOnly = True

        '-
        rowAdd.Cells(COL_NAME).Value = String.Empty
        rowAdd.Cells(COL_NAME).ReadOnly = True

        '-
        rowAdd.Cells(COL_FUNCTION).Value = String.Empty
        rowAdd.Cells(COL_FUNCTION).ReadOnly = True

        '-
        rowAdd.Cells(COL_STATUS).Value = String.Empty
        rowAdd.Cells(COL_STATUS).ReadOnly = True

        '-
        rowAdd.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
        '-
        frmGpioListDatagrid.dgvShowInfo.Rows.Add(rowAdd)
        '-
        frmGpioListDatagrid.rowAddPresent = True

    End Sub

    ''' <summary>
    ''' Begin editing the cell contents.
    ''' </summary>
    Private Sub pEditCell(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        'Start edit mode
        If e.RowIndex <> -1 Then
            'Start editing
            frmGpioListDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    Private Sub pCellBeginEdit(ByVal Sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        ' Kept for pCellEndEdit to tell a real change from an edit that left the value as it was.
        _oldCellVal = frmGpioListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Raise an event if the cell content has changed.
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim _row As DataGridViewRow = frmGpioListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim newCellVal As Object = _row.Cells(e.ColumnIndex).Value

        'Check if cell value has changed
        If _oldCellVal <> newCellVal Then
            ' Only a function change is reported, with the row's identifier and the new function.
            Select Case e.ColumnIndex
                Case COL_FUNCTION
                    Call clsNEOcGUI.raiseGpioEditFunction(_row.Cells(COL_ID).Value, _row.Cells(COL_FUNCTION).Value)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Sort the system datagrid content.
    ''' </summary>
    ''' <remarks>
    ''' Important: The row ADD is always visible and must not be sorted.
    ''' </remarks>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs)
        Dim txtCellVal1 As Integer
        Dim txtCellVal2 As Integer

        'Check if the row is the ADD row
        If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then
            ' Comparisons involving row 0 are marked handled and always place the add row first,
            ' whichever the sort direction, so the add row is never compared by value.
            If e.RowIndex1 <> e.RowIndex2 Then
                e.SortResult = If(e.RowIndex1 = 0, -1, 1)
                If frmGpioListDatagrid.dgvShowInfo.SortOrder = SortOrder.Descending Then e.SortResult = -e.SortResult
            End If
            e.Handled = True
        ElseIf e.Column.Index = COL_ID Then

            ' Identifiers compare as integers, so 9 sorts before 10, where text order would put
            ' "10" first. Other columns fall back to the grid's default comparison.
            txtCellVal1 = frmGpioListDatagrid.dgvShowInfo.Item(COL_ID, e.RowIndex1).Value
            txtCellVal2 = frmGpioListDatagrid.dgvShowInfo.Item(COL_ID, e.RowIndex2).Value

            If txtCellVal1 > txtCellVal2 Then
                e.SortResult = 1
            ElseIf txtCellVal2 > txtCellVal1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            'Mark as handled
            e.Handled = True
        End If
    End Sub
#End Region

End Class

''' <summary>
''' Shows one device's access-control list in a grid form embedded in another container. Each row
''' holds a hidden ID, a name, an access mode picked from a combo box, and a PIN that can be edited
''' only when the mode is the PIN option. Row 0 is a reserved add row: the constructor creates it,
''' pShowList hides it, and clearing, pruning and sorting all skip it. Callers push rows in with
''' pAddNeoAccessEntry, then call pDataRefreshed with the current IDs to drop stale rows;
''' _needDataRefresh limits that pruning to once per refresh request. Access and PIN edits are
''' detected by comparing a cell's value before and after editing, and are reported through
''' clsNEOcGUI events.
''' </summary>
Public Class clsFormNeoAccess
    Implements IDisposable

#Region " VARS "

    ''' <summary>
    ''' Column positions used for every cell lookup; the constructor adds the columns in this order,
    ''' so each constant must match its position.
    ''' </summary>
    Private Const COL_ID As Integer = 0
    Private Const COL_NAME As Integer = 1
    Private Const COL_ACCESS As Integer = 2
    Private Const COL_PIN As Integer = 3
    Private Const COL_FILL As Integer = 4

    ''' <summary>
    ''' The form's TopLevel is switched off in the constructor so it can be docked inside a host
    ''' control.
    ''' </summary>
    Public WithEvents frmNeoAccessDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts True so the first pDataRefreshed call prunes rows; pDataRefreshed clears it, and
    ''' pNeedDataRefresh and pRaiseStartRefresh set it again.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    ''' <summary>
    ''' Value captured by pCellBeginEdit and compared in pCellEndEdit to decide whether an edit
    ''' event is raised.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    ''' <summary>
    ''' Sort state set to ID ascending at construction and recorded again each time pClearList
    ''' empties the grid.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object
    ''' <summary>
    ''' Device whose list is shown; set by pShowList and returned by fsWhichDevice.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty

#End Region

#Region " METHODS "

    ''' <summary>
    ''' The columns are built first, then the add row, then the handlers, so the add row sits at
    ''' index 0, which pDataRefreshed, pClearList, pShowList and pSortCompare all rely on.
    ''' </summary>
    Public Sub New()

        frmNeoAccessDatagrid = New clsFrmDatagridTemplate()
        With frmNeoAccessDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()
            .lblTopBarTitle.Text = String.Empty
            .pnlTopBar.Height = 25
            With .dgvShowInfo
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                .MultiSelect = False
                .AllowUserToResizeColumns = True
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                ' The hidden ID column is the only one with automatic sorting, so pSortCompare
                ' needs a rule only for IDs.
                .Columns.Add(COL_ID, My.Resources.StringResources.Id)
                With .Columns(COL_ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 75
                    .FillWeight = 75
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Visible = False
                End With

                .Columns.Add(COL_NAME, My.Resources.StringResources.Nombre)
                With .Columns(COL_NAME)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 150
                    .FillWeight = 150
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                .Columns.Add(COL_ACCESS, My.Resources.StringResources.ControlDeAcceso)
                With .Columns(COL_ACCESS)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 150
                    .FillWeight = 150
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                .Columns.Add(COL_PIN, My.Resources.StringResources.NúmeroPin)
                With .Columns(COL_PIN)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 150
                    .FillWeight = 150
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                ' This trailing blank column is the only one in Fill mode, so it takes up the
                ' leftover width while the others keep fixed widths.
                .Columns.Add(COL_FILL, String.Empty)
                With .Columns(COL_FILL)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .Width = 150
                    .FillWeight = 150
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                _sortingColumn = .Columns(COL_ID)
                _sortDirection = SortOrder.Ascending
            End With

        End With

        pAddRowAdd()

        AddHandler frmNeoAccessDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmNeoAccessDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmNeoAccessDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmNeoAccessDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare
        AddHandler frmNeoAccessDatagrid.dgvShowInfo.EditingControlShowing, AddressOf pEditingControlShowing

        frmNeoAccessDatagrid.Hide()

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The flag and the form disposal happen only on the disposing path, so a call with False
    ''' changes nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmNeoAccessDatagrid.Dispose()
            End If
        End If
    End Sub

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Does nothing unless a refresh was requested; it then clears the flag and walks the rows from
    ''' the bottom up, so a removal never shifts a row not yet visited. Row 0 is skipped. A row is
    ''' kept only if its ID, turned into an integer and back into text, is a key in idCol, so an ID
    ''' of "007" is looked up as "7". A null or empty idCol removes every entry row.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False
            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    For i As Integer = frmNeoAccessDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        If frmNeoAccessDatagrid.dgvShowInfo.Rows(i).Index > 0 Then
                            If Not idCol.Contains(CInt(frmNeoAccessDatagrid.dgvShowInfo.Rows(i).Cells(COL_ID).Value).ToString) Then
                                frmNeoAccessDatagrid.dgvShowInfo.Rows.Remove(frmNeoAccessDatagrid.dgvShowInfo.Rows(i))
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
    ''' Finds the row whose ID equals id and updates it in place; if none exists, it builds a row
    ''' with a combo-box access cell and adds it only after its cells are filled.
    ''' </summary>
    Public Sub pAddNeoAccessEntry(id As String, name As String, access As String, pin As String)
        Dim newRow As DataGridViewRow = Nothing
        Dim addNewRow As Boolean = True

        For Each row As DataGridViewRow In frmNeoAccessDatagrid.dgvShowInfo.Rows
            If row.Cells(COL_ID).Value = id Then
                newRow = row
                addNewRow = False
                Exit For
            End If
        Next

        If addNewRow Then
            newRow = New DataGridViewRow
            newRow.CreateCells(frmNeoAccessDatagrid.dgvShowInfo)
            newRow.Cells(COL_ACCESS) = New clsCustomComboBoxDGVCell(mdlMain.COMBO_OPS_ACCESS_CONTROL, 0)
        End If

        With newRow
            .Cells(COL_ID).Value = id
            .Cells(COL_NAME).Value = name
            .Cells(COL_ACCESS).Value = access
            ' The PIN is kept and editable only when the access text equals the PIN resource
            ' string; any other mode blanks the PIN and locks its cell.
            If access = My.Resources.StringResources.Pin Then
                .Cells(COL_PIN).Value = pin
                .Cells(COL_PIN).ReadOnly = False
            Else
                .Cells(COL_PIN).Value = String.Empty
                .Cells(COL_PIN).ReadOnly = True
            End If
            .Cells(COL_FILL).Value = String.Empty
        End With

        If addNewRow Then
            frmNeoAccessDatagrid.dgvShowInfo.Rows.Add(newRow)
        End If

    End Sub

    ''' <summary>
    ''' Remembers the device, sets up editability, then shows the form and raises the start-refresh
    ''' event with _needDataRefresh set, so the next pDataRefreshed call prunes.
    ''' </summary>
    Public Sub pShowList(showDeviceKey As String)
        _showDeviceKey = showDeviceKey
        frmNeoAccessDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ControlDeAcceso
        With frmNeoAccessDatagrid.dgvShowInfo

            ' The whole grid is read-only when system control is inactive or the backup node is
            ' selected; the column flags below matter only when it is editable.
            .ReadOnly = Not (General.Sistema.SysStatus.SysCtrlActive) Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup

            ' The add row is hidden but stays in the collection, so index 0 remains reserved.
            .Rows(0).Visible = False

            .Columns(COL_ID).ReadOnly = True
            .Columns(COL_NAME).ReadOnly = True
            .Columns(COL_ACCESS).ReadOnly = False
            .Columns(COL_PIN).ReadOnly = False
            .Columns(COL_FILL).ReadOnly = True

        End With

        frmNeoAccessDatagrid.Show()
        pNeedDataRefresh()
        frmNeoAccessDatagrid.dgvShowInfo.ClearSelection()
        pRaiseStartRefresh()
    End Sub

    ''' <summary>
    ''' Counterpart of pShowList: hides the form and raises the stop-refresh event.
    ''' </summary>
    Public Sub pHideList()
        frmNeoAccessDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Removes rows from the end while more than one is left, so the add row at index 0 survives,
    ''' then records the grid's current sort column and direction.
    ''' </summary>
    Public Sub pClearList()

        While frmNeoAccessDatagrid.dgvShowInfo.Rows.Count > 1
            frmNeoAccessDatagrid.dgvShowInfo.Rows.RemoveAt(frmNeoAccessDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        _sortingColumn = frmNeoAccessDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmNeoAccessDatagrid.dgvShowInfo.SortOrder

    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmNeoAccessDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return frmNeoAccessDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseNeoAccessStartRefresh(My.Resources.StringResources.ActualizandoControlAcceso)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseNeoAccessStopRefresh()
    End Sub

    ''' <summary>
    ''' Same effect as pRaiseStartRefresh: marks the data stale and raises the start-refresh event.
    ''' </summary>
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raiseNeoAccessStartRefresh(My.Resources.StringResources.ActualizandoControlAcceso)
    End Sub

    ''' <summary>
    ''' The add row gets an empty ID and its own back colour, and the form is told that one is
    ''' present.
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim rowAdd = New DataGridViewRow()
        rowAdd.CreateCells(frmNeoAccessDatagrid.dgvShowInfo)
        rowAdd.Cells(COL_ID).Value = ""
        rowAdd.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
        frmNeoAccessDatagrid.dgvShowInfo.Rows.Add(rowAdd)
        frmNeoAccessDatagrid.rowAddPresent = True
    End Sub

    ''' <summary>
    ''' A double-click on any row opens the cell for editing with its text selected; clicks on the
    ''' column header (row -1) are ignored.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If Not e.RowIndex = -1 Then
            frmNeoAccessDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    Private Sub pCellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        _oldCellVal = frmNeoAccessDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Raises an event only when the value changed and the edited column is access or PIN, passing
    ''' the row's ID and new value; edits to other columns are dropped.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        With frmNeoAccessDatagrid.dgvShowInfo.Rows(e.RowIndex)
            Dim newCellVal As Object = .Cells(e.ColumnIndex).Value
            If _oldCellVal <> newCellVal Then
                If e.ColumnIndex = COL_ACCESS Then
                    clsNEOcGUI.raiseNeoAccessEditAccess(.Cells(COL_ID).Value, .Cells(COL_ACCESS).Value)
                ElseIf e.ColumnIndex = COL_PIN Then
                    clsNEOcGUI.raiseNeoAccessEditPin(.Cells(COL_ID).Value, .Cells(COL_PIN).Value)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Any comparison that involves row 0 is marked handled with the default result, so the ID rule
    ''' below never reads the add row's empty ID, which CInt cannot convert.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        'do not sort add row
        If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then
            e.Handled = True
            Return
        End If

        ' IDs are compared as integers, so "9" sorts before "10", whereas a text comparison would
        ' put "10" first.
        If e.Column.Index = COL_ID Then
            Dim r1 As Integer = CInt(frmNeoAccessDatagrid.dgvShowInfo(COL_ID, e.RowIndex1).Value), r2 As Integer = CInt(frmNeoAccessDatagrid.dgvShowInfo(COL_ID, e.RowIndex2).Value)
            If r1 > r2 Then
                e.SortResult = 1
            ElseIf r2 > r1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The grid reuses one TextBox editor across cells. The PIN key filter is therefore detached
    ''' first and attached again only for the PIN column; without the removal, handlers would pile
    ''' up and the filter would also affect other text cells.
    ''' </summary>
    Private Sub pEditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        e.Control.Font = CustomFontBold.GetInstance(9.0F, FontStyle.Bold)
        Dim editTb As TextBox = TryCast(e.Control, TextBox)
        If editTb IsNot Nothing Then
            RemoveHandler editTb.KeyPress, AddressOf pPinKeyPress
        End If
        If frmNeoAccessDatagrid.dgvShowInfo.CurrentCell.ColumnIndex = COL_PIN Then
            AddHandler DirectCast(e.Control, TextBox).KeyPress, AddressOf pPinKeyPress
        End If
    End Sub

    ''' <summary>
    ''' Accepts digits and control keys such as Backspace and rejects everything else. It also
    ''' rejects a new digit once the box holds 4 characters and nothing is selected: with "1234",
    ''' typing "5" is dropped, but selecting "34" and typing lets the digit replace the selection.
    ''' </summary>
    Private Sub pPinKeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        Dim kc As String = e.KeyChar
        If Not Char.IsDigit(kc) And Not Char.IsControl(kc) Then
            ' Not a control or digit
            e.Handled = True
        Else
            Dim tb As TextBox = sender
            If tb.Text.Length >= 4 And tb.SelectionLength = 0 And Not Char.IsControl(kc) Then
                e.Handled = True
            End If
        End If
    End Sub

#End Region

End Class

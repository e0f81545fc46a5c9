''' <summary>
''' Drives an embedded grid form that lists one device's live sources with source priority,
''' system-volume override and volume, and turns user edits into configuration requests. Row 0 is a
''' read-only add row with an empty ID, and clearing, refresh pruning and sorting all keep it first.
''' pShowList binds a device key, sets _needDataRefresh and raises the start-refresh event. Rows
''' then arrive through pAddLivesSourcesListEntry, and pDataRefreshed removes rows whose IDs are
''' missing from the received set and clears the flag. pCellBeginEdit captures a cell's value, and
''' if it changed, pCellEndEdit sends the whole row with the device key through clsNEOcGUI.
''' </summary>
Public Class clsFormLiveSources : Implements IDisposable

    Private Enum COLS
        ID
        SOURCE_PRIO
        OVER_SYSTEM_VOLUME
        VOLUME
        FILL
    End Enum

    ''' <summary>
    ''' Embedded grid form owned by this class; WithEvents lets DataGridView1_CellClick handle its
    ''' evDgvShowInfoCellClick event.
    ''' </summary>
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False

    ''' <summary>
    ''' True from construction, pShowList, pNeedDataRefresh or pRequestItemList until pDataRefreshed
    ''' consumes it; while True, single clicks on check boxes do not start an edit.
    ''' </summary>
    Private _needDataRefresh As Boolean = True      'If does not ANY of the working plants related to the current system (Means theres no system softly selected in GUI)
    Private _selectedRow As Integer = 0
    ''' <summary>
    ''' Value of the cell when editing began, compared in pCellEndEdit to decide whether to send the
    ''' change.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    ''' <summary>
    ''' Sort column and direction, seeded as ID ascending and overwritten by pClearList with the
    ''' grid's current sort state.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object
    ''' <summary>
    ''' Device whose live sources are shown; set by pShowList and sent with every configuration
    ''' change.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty
    Private disposedValue As Boolean

    ''' <summary>
    ''' Columns are added in COLS order so each enum value equals the column index used throughout,
    ''' including the check box column, which is added as an object and lands at index 2.
    ''' </summary>
    Public Sub New()
        frmDatagrid = New clsFrmDatagridTemplate
        With frmDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()
            .lblTopBarTitle.Text = My.Resources.StringResources.FuentesLive & " - " & My.Resources.StringResources.Configuracion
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
                .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
                With .Columns(COLS.ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                    .Width = 45
                    .FillWeight = 45
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
                .Columns.Add(COLS.SOURCE_PRIO, My.Resources.StringResources.FuentesLivePrioridadDeFuente)
                With .Columns(COLS.SOURCE_PRIO)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 110
                    .FillWeight = 110
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
                Dim c As New DataGridViewCheckBoxColumn()
                c.HeaderText = My.Resources.StringResources.FuentesLiveSysVolOverride
                c.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                c.MinimumWidth = 100
                c.Width = 100
                c.FillWeight = 100
                c.SortMode = DataGridViewColumnSortMode.Automatic
                c.Resizable = DataGridViewTriState.False
                c.CellTemplate = New DataGridViewCheckBoxCell()
                .Columns.Add(c)
                .Columns.Add(COLS.VOLUME, My.Resources.StringResources.Volumen)
                With .Columns(COLS.VOLUME)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 85
                    .FillWeight = 85
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
                ' The empty, read-only fill column takes the remaining width because the grid
                ' fills its columns.
                .Columns.Add(COLS.FILL, "")
                With .Columns(COLS.FILL)     'To aim this column is onyl viewed by the user at empty state
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With
                _sortingColumn = .Columns(COLS.ID)
                _sortDirection = SortOrder.Ascending
            End With
            ' The add row is created only here; afterwards pShowList hides it and pClearList keeps
            ' it.
            pAddRowAdd()    'I add it once is desired to be present
            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
            ' Sorting goes through the template's evSortCompare event rather than the grid's
            ' SortCompare, and pSortCompare keeps the add row on top.
            AddHandler .evSortCompare, AddressOf pSortCompare
            .Hide()
        End With
    End Sub

#Region "Dispose Pattern Public Implementation"

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Dispose Pattern Private Implementation"

    Protected Overridable Sub Dispose(disposing As Boolean)

#Region "Copied from MS page at dispose pattern"
        ' The _disposed flag makes repeated Dispose calls do nothing; with disposing False nothing
        ' is released.
        If Not _disposed Then
            If disposing Then   'No need to use Finalize if these are well disposed.
                _disposed = True
#End Region
                frmDatagrid.Dispose()
#Region "Copied from MS page at dispose pattern"
            End If
        End If
#End Region

    End Sub

#End Region


    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Ends a refresh cycle: it runs only while _needDataRefresh is True and clears it first, so a
    ''' second call in the same cycle does nothing. Nothing or an empty collection clears every row
    ''' but the add row; otherwise rows whose ID is not a key of idCol are removed. Keys are looked
    ''' up as CInt(ID).ToString, so an ID of "05" matches key "5". For rows 3, 5 and 7 with keys "3"
    ''' and "7", row 5 is removed.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False
            If IsNothing(idCol) = False Then    'the collection has to be at least a new collection empty
                If idCol.Count > 0 Then
                    ' Walks backwards so removing a row does not shift the indices still to visit;
                    ' Index > 0 skips row 0, which the sort keeps as the add row.
                    For index As Integer = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        If frmDatagrid.dgvShowInfo.Rows(index).Index > 0 Then
                            If idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(index).Cells(COLS.ID).Value).ToString) = False Then  'CInt(frmDatagrid.dgvShowInfo.Rows(index).Cells(COLS.ID).Value) was working PREVIOUSLY until twoSections were handled; with sections, SECTION column was SORTABLE and therefore it was causing INVALIDCAST in the form of EXCEPTION of this CINT
                                'The user removed the participateonSection[] from the target device
                                frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(index))
                            End If
                        End If
                    Next
                Else    'List is empty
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
    ''' Updates the row whose ID equals idLiveSrc or appends a new one; the search stops at the
    ''' first match, so IDs are expected to be unique. Priority and volume are written as the given
    ''' strings and the override as a Boolean.
    ''' </summary>
    Public Sub pAddLivesSourcesListEntry(ByVal idLiveSrc As String,
                                         ByVal srcPrio As String,
                                         ByVal sysVolOv As Boolean,
                                         ByVal vol As String)
        Dim rowEditing As DataGridViewRow = Nothing, bListingNewRow As Boolean = True
        For Each row As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If row.Cells(COLS.ID).Value = idLiveSrc Then
                rowEditing = row
                bListingNewRow = False
                GoTo continueEntryCreation
            End If
        Next
continueEntryCreation:
        ' Only new rows get the NumericUpDownCell editors and the flat check box; an existing row
        ' keeps its cells and only has its values replaced.
        If bListingNewRow Then
            'The entry is not on the list... I add it
            rowEditing = New DataGridViewRow()
            rowEditing.CreateCells(frmDatagrid.dgvShowInfo)
            With rowEditing
                .Cells(COLS.SOURCE_PRIO) = New NumericUpDownCell(0, 6, 0, 1, 0, "")
                .Cells(COLS.VOLUME) = New NumericUpDownCell(-100, 0, 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
                .Cells(COLS.OVER_SYSTEM_VOLUME) = New DataGridViewCheckBoxCell()
                CType(.Cells(COLS.OVER_SYSTEM_VOLUME), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
        End If
        With rowEditing
            .Cells(COLS.ID).Value = idLiveSrc
            .Cells(COLS.SOURCE_PRIO).Value = srcPrio
            .Cells(COLS.OVER_SYSTEM_VOLUME).Value = sysVolOv
            .Cells(COLS.VOLUME).Value = vol
            .Cells(COLS.FILL).Value = String.Empty
        End With
        ' The row is added to the grid only after all its cells and values are in place.
        If bListingNewRow Then frmDatagrid.dgvShowInfo.Rows.Add(rowEditing)
    End Sub

    ''' <summary>
    ''' Binds the grid to a device and starts a refresh cycle; the whole grid is read-only unless
    ''' system control is active, and the per-column settings below only matter when it is not.
    ''' </summary>
    Public Sub pShowList(ByVal showDeviceKey As String)
        With frmDatagrid.dgvShowInfo
            _showDeviceKey = showDeviceKey
            .Rows(0).Visible = False 'the first row is always the ADD one
            .ReadOnly = Not (General.Sistema.SysStatus.SysCtrlActive)
            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.SOURCE_PRIO).ReadOnly = False
            .Columns(COLS.OVER_SYSTEM_VOLUME).ReadOnly = False
            .Columns(COLS.VOLUME).ReadOnly = False
            frmDatagrid.Show()
            pNeedDataRefresh()
            frmDatagrid.dgvShowInfo.ClearSelection()
            pRaiseStartRefresh()
        End With
    End Sub

    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Removes rows from the end until only row 0, the add row, is left, then records the grid's
    ''' current sort column and order; SortedColumn is Nothing if the grid was never sorted.
    ''' </summary>
    Public Sub pClearList()
        Do While frmDatagrid.dgvShowInfo.Rows.Count > 1
            frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        Loop
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    ''' <summary>
    ''' Sets the refresh flag itself, so callers need not call pNeedDataRefresh first, and raises
    ''' the start event with the priority-config progress text.
    ''' </summary>
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseLiveSourcesStartRefresh(My.Resources.StringResources.ActualizandoPrioConfig)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseLiveSourcesStopRefresh()
    End Sub

    ''' <summary>
    ''' Does the same work as pRaiseStartRefresh: flags a refresh and raises the start event with
    ''' the same text.
    ''' </summary>
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raiseLiveSourcesStartRefresh(My.Resources.StringResources.ActualizandoPrioConfig)
    End Sub


    ''' <summary>
    ''' The empty ID is what fbIsRowAdd and pSortCompare use to recognise this row; every cell is
    ''' read-only so it cannot be edited into a normal entry.
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim row As DataGridViewRow = New DataGridViewRow()
        'Set row info
        row.CreateCells(frmDatagrid.dgvShowInfo)
        row.Cells(COLS.ID).Value = String.Empty
        row.Cells(COLS.ID).ReadOnly = True
        row.Cells(COLS.SOURCE_PRIO).Value = String.Empty
        row.Cells(COLS.SOURCE_PRIO).ReadOnly = True
        row.Cells(COLS.OVER_SYSTEM_VOLUME).Value = False
        row.Cells(COLS.OVER_SYSTEM_VOLUME).ReadOnly = True
        row.Cells(COLS.VOLUME).Value = String.Empty
        row.Cells(COLS.VOLUME).ReadOnly = True
        row.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
        'Add created row
        frmDatagrid.dgvShowInfo.Rows.Add(row)
        frmDatagrid.rowAddPresent = True
    End Sub

    ''' <summary>
    ''' Starts editing at once on a check box cell so a single click toggles it, but only for rows
    ''' whose ID is set and only when no refresh is pending.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles frmDatagrid.evDgvShowInfoCellClick
        Dim row As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim col As DataGridViewCell = row.Cells(e.ColumnIndex)
        If col.GetType Is GetType(DataGridViewCheckBoxCell) Then
            If row.Cells(COLS.ID).Value IsNot Nothing Then
                If _needDataRefresh = False Then
                    frmDatagrid.dgvShowInfo.BeginEdit(False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double-click starts editing on any non-check-box cell and selects its whole content; check
    ''' boxes are left to the single-click handler.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' A header double-click gives RowIndex -1 (ColumnIndex -1 on a row header) and is ignored.
        If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 Then
            Dim row As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
            Dim col As DataGridViewCell = row.Cells(e.ColumnIndex)
            If col.GetType Is GetType(DataGridViewCheckBoxCell) Then 'check box cell is just click once to change the value
                'do nothing
            Else
                frmDatagrid.dgvShowInfo.BeginEdit(True)
            End If
        End If
    End Sub

    Private Sub pCellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        _oldCellVal = frmDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Compares the value saved by pCellBeginEdit with the new one and, if they differ, sends the
    ''' device key with all four values of the row, not just the edited cell. Any runtime error,
    ''' such as comparing values of incompatible types, jumps to L10 and the change is not sent.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)

        On Error GoTo L10
        Dim row As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim newCellVal As Object = row.Cells(e.ColumnIndex).Value
        If _oldCellVal <> newCellVal Then
            clsNEOcGUI.raiseSetLiveSourceConfiguration(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.SOURCE_PRIO).Value, row.Cells(COLS.OVER_SYSTEM_VOLUME).Value, row.Cells(COLS.VOLUME).Value)
        End If
L10:
    End Sub

    ''' <summary>
    ''' The add row (empty ID) is kept before every other row whatever the sort direction.
    ''' ID is compared as integers, so 9 sorts before 10 instead of after it as text would. Other
    ''' columns fall through to the grid's default comparison.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        ' When both rows are add rows, SortResult keeps its default 0 and the comparison is still
        ' marked handled.
        Dim bAdd1 As Boolean = fbIsRowAdd(e.RowIndex1), bAdd2 As Boolean = fbIsRowAdd(e.RowIndex2)
        If bAdd1 Or bAdd2 Then
            If bAdd1 <> bAdd2 Then
                e.SortResult = If(bAdd1, -1, 1)
                ' Negated when descending so the add row keeps first place whatever the direction.
                If frmDatagrid.dgvShowInfo.SortOrder = SortOrder.Descending Then e.SortResult = -e.SortResult
            End If
            e.Handled = True
        Else
            ' Both IDs are read from the grid by row index and converted to Integer, not taken
            ' from the event's cell values.
            If e.Column.Index = COLS.ID Then
                Dim fVal1 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value
                Dim fVal2 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value
                If (fVal1 > fVal2) Then
                    e.SortResult = 1
                ElseIf (fVal2 > fVal1) Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing and an empty string both count as the add row's ID.
    ''' </summary>
    Private Function fbIsRowAdd(ByVal rowIndex As Integer) As Boolean
        Return String.IsNullOrEmpty(CStr(frmDatagrid.dgvShowInfo(COLS.ID, rowIndex).Value))
    End Function

    ''' <summary>
    ''' Sends the value of the NumericUpDown that raised the event for the shown device; On Error
    ''' Resume Next ignores a sender of another type or a failing send.
    ''' </summary>
    Private Sub hInputPrioGainChange(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        clsNEOcGUI.raiseSetInputPrioGain(_showDeviceKey, CType(sender, NumericUpDown).Value)
    End Sub

End Class

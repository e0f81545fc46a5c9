''' <summary>
''' Wraps a hidden, dockable datagrid template form that lists general VA configuration parameters
''' as rows of hidden ID, description, checkbox value and an empty filler column. pShowList shows
''' the grid, sets _needDataRefresh and raises a start-refresh notification. Entries then arrive
''' through pAddVAConfigGeneralEntry, and pDataRefreshed clears the flag and drops rows whose IDs
''' were not returned. When the user edits a checkbox, pCellBeginEdit stores the old value and
''' pCellEndEdit raises a change notification carrying the row ID and new value when it differs.
''' </summary>
Public Class clsFormVAConfigGeneral
    Implements IDisposable

    Private _disposed As Boolean = False

    ''' <summary>
    ''' Starts True, so the first pDataRefreshed call prunes rows; while it is True, a single click
    ''' on a checkbox cell does not start an edit.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0

    ''' <summary>
    ''' Set in pCellBeginEdit and compared in pCellEndEdit to decide whether a change is reported.
    ''' </summary>
    Private _oldCellVal As Object = Nothing

    ''' <summary>
    ''' Sort state set to ID ascending here, and overwritten in pClearList with the grid's current
    ''' SortedColumn and SortOrder.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object

    ''' <summary>
    ''' Used both as the column name in Columns.Add and as the index afterwards, so the order of the
    ''' Add calls must match these values.
    ''' </summary>
    Private Enum COLS As Integer
        ID = 0
        NAME = 1
        VALUE = 2
        FILL = 3
    End Enum

    Private ACTION_ENABLE As String = My.Resources.StringResources.Habilitar
    Private ACTION_DISABLE As String = My.Resources.StringResources.Deshabilitar
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing
    Private disposedValue As Boolean

#Region "Constructors & destructor"

    Public Sub New()
        ' Created as a non-top-level, fill-docked form so a parent container can host it; it stays
        ' hidden until pShowList.
        frmDatagrid = New clsFrmDatagridTemplate

        With frmDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()

            .lblTopBarTitle.Text = String.Empty
            .pnlTopBar.Height = 25

            With .dgvShowInfo
                ' Editing on keystroke works together with the CellClick handler, which starts the
                ' edit on a single click for checkbox cells.
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect

                .AllowUserToAddRows = False
                .ReadOnly = False

                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                .MultiSelect = False
                .AllowUserToResizeColumns = True
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

                ' Only the filler column uses Fill sizing; the other three use None with fixed
                ' widths, so the filler takes the leftover width.
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
                With .Columns(COLS.ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    ' ID is the only sortable column, and pSortCompare orders it numerically even
                    ' though it is hidden.
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Visible = False
                    .ReadOnly = True
                End With

                .Columns.Add(COLS.NAME, My.Resources.StringResources.Descripcion)
                With .Columns(COLS.NAME)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 300
                    .FillWeight = 300
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .ReadOnly = True
                End With

                .Columns.Add(COLS.VALUE, My.Resources.StringResources.Estado)
                With .Columns(COLS.VALUE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 125
                    .FillWeight = 125
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .ReadOnly = False
                End With

                .Columns.Add(COLS.FILL, "")
                With .Columns(COLS.FILL)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                _sortingColumn = .Columns(COLS.ID)
                _sortDirection = SortOrder.Ascending

            End With

            ' A double click enters edit mode through pEditCell, while pCellBeginEdit and
            ' pCellEndEdit track the value change.
            AddHandler frmDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell

            AddHandler frmDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit

            AddHandler frmDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit

            AddHandler frmDatagrid.evSortCompare, AddressOf pSortCompare

            frmDatagrid.Hide()

        End With

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The flag is set before frmDatagrid is disposed, so any later call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                ' free other state (managed objects).
                Me._disposed = True
                Me.frmDatagrid.Dispose()
            End If
        End If
    End Sub

#End Region

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Runs only while a refresh is pending. Rows are walked from the last to the first so that
    ''' removing one does not shift rows not yet visited. Example: the grid holds IDs 1, 2 and 3,
    ''' and idCol has keys "1" and "3", so only row 2 is removed. Passing Nothing or an empty
    ''' collection clears every row.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False
            If Not idCol Is Nothing Then
                If idCol.Count > 0 Then
                    For i As Integer = Me.frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        ' The ID goes through CInt before ToString, so keys must be the plain
                        ' decimal form; a stored "007" matches the key "7".
                        If Not idCol.Contains(CInt(Me.frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value).ToString) Then
                            With Me.frmDatagrid.dgvShowInfo
                                .Rows.Remove(.Rows(i))
                            End With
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
    ''' Finds a row by ID. An existing row is updated in place whatever its description. A new row
    ''' is created only when paramName equals one of the five listed resource descriptions; any
    ''' other new entry is discarded.
    ''' </summary>
    Public Sub pAddVAConfigGeneralEntry(ByVal id As String, ByVal paramName As String, ByVal paramValue As String, ByVal action As String)

        Dim needsAdd As Boolean = True
        Dim dgvRow As DataGridViewRow = Nothing
        For Each row As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If row.Cells(COLS.ID).Value = id Then
                dgvRow = row
                needsAdd = False
                Exit For
            End If
        Next

        If needsAdd Then
            dgvRow = New DataGridViewRow
            dgvRow.CreateCells(Me.frmDatagrid.dgvShowInfo)
            Select Case paramName
                Case My.Resources.StringResources.VAConfigGeneralMicrofonosPaDesc,
                     My.Resources.StringResources.VAConfigGeneralFuentesPaDesc,
                     My.Resources.StringResources.VAConfigGeneralFuentesPaBattDesc,
                     My.Resources.StringResources.PermitirAudioPuertoXemg,
                     My.Resources.StringResources.PermitirDatosPuertoXemg


                    ' The default text cell in the value column is replaced with a checkbox cell
                    ' so the value shows as a tick box.
                    dgvRow.Cells(COLS.VALUE) = New DataGridViewCheckBoxCell
                    CType(dgvRow.Cells(COLS.VALUE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
                    dgvRow.Cells(COLS.VALUE).ReadOnly = False
                Case Else
                    dgvRow.Dispose()
                    dgvRow = Nothing
                    Exit Sub
            End Select
        End If

        With dgvRow
            .Cells(COLS.ID).Value = id
            .Cells(COLS.NAME).Value = paramName
            ' CBool accepts "True", "False" or numeric text, for example "0" gives False and "1"
            ' gives True; other text throws InvalidCastException.
            .Cells(COLS.VALUE).Value = CBool(paramValue)     ' a checkbox cell: Mono draws the text "True" unchecked
            .Cells(COLS.FILL).Value = String.Empty
        End With

        If needsAdd Then
            Me.frmDatagrid.dgvShowInfo.Rows.Add(dgvRow)
        End If
    End Sub

    Public Sub pShowList()

        With frmDatagrid.dgvShowInfo

            Me.frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.VA
            ' The whole grid is editable only while system control is active. pCellEndEdit reads
            ' the same ReadOnly flag before it reports a change.
            .ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive

            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.NAME).ReadOnly = True
            .Columns(COLS.VALUE).ReadOnly = False
            .Columns(COLS.FILL).ReadOnly = True

            frmDatagrid.Show()

            ' Sets the pending flag before the start notification, so the next pDataRefreshed call
            ' prunes rows.
            pNeedDataRefresh()

            Me.frmDatagrid.dgvShowInfo.ClearSelection()

            pRaiseStartRefresh()
        End With
    End Sub

    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Removes rows one by one from the end, then saves the grid's sort state; SortedColumn is
    ''' Nothing when the grid is unsorted.
    ''' </summary>
    Public Sub pClearList()

        ' Rows are removed from the end until none is left.
        While frmDatagrid.dgvShowInfo.Rows.Count > 0
            Me.frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        With frmDatagrid.dgvShowInfo

            _sortingColumn = .SortedColumn
            _sortDirection = .SortOrder
        End With

    End Sub

    Public Function fbIsVisible() As Boolean
        Return Me.frmDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return Me.frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

#Region "Raise Update Events"
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseVAConfigGeneralStartRefresh(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseVAConfigGeneralStopRefresh()
    End Sub

    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raiseVAConfigGeneralStartRefresh(My.Resources.StringResources.ActualizandoConfiguraciónGeneralVA)
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' The sender is late-bound to the grid. The cell type check limits the immediate BeginEdit to
    ''' checkbox cells, and it is skipped while a refresh is pending.
    ''' </summary>
    Private Sub frmDatagrid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmDatagrid.evDgvShowInfoCellClick
        If CType(sender.Rows(e.RowIndex), DataGridViewRow).Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
            ' Esta linea hace que el compo de tipo check sea funciona de un click ya que si no habia que hacer
            ' 2 o 3 intentos.
            If Not _needDataRefresh Then sender.BeginEdit(False)
        End If
    End Sub
    Private Sub pEditCell(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        ' A RowIndex of -1 is the header row, which has no editable cell.
        If Not e.RowIndex = -1 Then
            Me.frmDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        ' Stores the cell value before the edit so pCellEndEdit can tell whether it changed.
        _oldCellVal = Me.frmDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
    End Sub

    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        With Me.frmDatagrid.dgvShowInfo.Rows(e.RowIndex)

            Dim aVal As Object = .Cells(e.ColumnIndex).Value

            If Not sender.ReadOnly Then
                If e.RowIndex >= 0 Then
                    ' This is a late-bound comparison of the old and new cell values. Example: the
                    ' old value is False and the new one is True, so the VALUE column raises a
                    ' change with the row's ID and True. Edits in any other column report nothing.
                    If _oldCellVal <> aVal Then
                        Select Case e.ColumnIndex

                            Case COLS.VALUE
                                clsNEOcGUI.raiseVAConfigGeneralChange(.Cells(COLS.ID).Value,
                                                                      .Cells(COLS.VALUE).Value)
                        End Select

                    End If
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Any comparison that involves row 0 is marked handled with SortResult left at 0, so row 0
    ''' compares equal to every row. Only the ID column is compared here, as integers, so "10" sorts
    ''' after "9", where a text compare would put it first.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        If (e.RowIndex1 = 0 Or e.RowIndex2 = 0) Then
            e.Handled = True
            Exit Sub
        End If

        Dim id1 As Integer
        Dim id2 As Integer
        If e.Column.Index = COLS.ID Then
            id1 = CInt(Me.frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value)
            id2 = CInt(Me.frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value)
            If (id1 > id2) Then
                e.SortResult = 1
            Else
                If (id2 > id1) Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If
            End If
            e.Handled = True
        End If
    End Sub

#End Region

End Class

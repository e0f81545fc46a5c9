' Wraps an embedded grid form that lists device parameters (id, name, value, an action button and
' a filler column) for either an advanced or a manufacturer view. A caller first runs pShowList,
' which clears the grid, sets the title and read-only state, shows the form and raises a
' start-refresh event. It then feeds rows through pAddNeoInfoEntry, which updates a row with the
' same id or builds a new one with an editor cell chosen by id. Last, pDataRefreshed receives the
' ids still present and drops stale rows. The _needDataRefresh flag links these steps: showing or
' requesting a list sets it, and pDataRefreshed only acts while it is set, then clears it. Value
' edits are captured between the begin-edit and end-edit handlers and reported through clsNEOcGUI
' events, with the three screensaver parameters always sent together.
Imports System.ComponentModel
Imports General.Sistema
Imports NEOc.My.Resources

Public Class clsFormNEOadvanced
    Implements IDisposable

    ''' <summary>
    ''' Hosted form owned by this class and disposed with it; the constructor sets TopLevel False so
    ''' it can be docked inside another control.
    ''' </summary>
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts True, so the first pDataRefreshed call after construction prunes rows.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Int32 = 0
    ''' <summary>
    ''' Value captured by pCellBeginEdit and compared in pCellEndEdit; the two handlers share it,
    ''' which assumes one cell is edited at a time.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    ''' <summary>
    ''' Sort column and order: the constructor sets ID ascending, and pClearList overwrites them
    ''' from the grid.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection
    Private ACTION_LOAD As String = StringResources.Cargar
    Private _filter As FILTERS = FILTERS.ADVANCED
    ''' <summary>
    ''' Device key passed along with non-screensaver edit events; empty when pShowList gets no key.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty
    ''' <summary>
    ''' Computed in pShowList and applied by pAddNeoInfoEntry only to the ids in its editable list.
    ''' </summary>
    Private _readonly As Boolean = False

    Public Enum FILTERS
        ADVANCED
        MANUFACTURER
    End Enum

    ''' <summary>
    ''' These values double as column indexes because the constructor adds the columns in this same
    ''' order: ID 0, PARAM_NAME 1, PARAM_VALUE 2, ACTION 3, FILL 4.
    ''' </summary>
    Private Enum COLS
        ID
        PARAM_NAME
        PARAM_VALUE
        ACTION
        FILL
    End Enum

    ''' <summary>
    ''' Builds the grid once; the form stays hidden until pShowList.
    ''' </summary>
    Public Sub New()
        frmDatagrid = New clsFrmDatagridTemplate
        frmDatagrid.TopLevel = False
        frmDatagrid.Dock = DockStyle.Fill
        frmDatagrid.Hide()
        frmDatagrid.lblTopBarTitle.Text = String.Empty
        frmDatagrid.pnlTopBar.Height = 25

        With frmDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' The enum value is passed as the column name, and the following lines look the column
            ' up by index; both work only while the add order matches COLS.
            .Columns.Add(COLS.ID, StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 40
                .FillWeight = 40
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' Hidden but sortable; pSortCompare supplies a numeric order for it.
                .Visible = False
            End With

            .Columns.Add(COLS.PARAM_NAME, StringResources.Parametro)
            With .Columns(COLS.PARAM_NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 400
                .FillWeight = 400
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            .Columns.Add(COLS.PARAM_VALUE, StringResources.Valor)
            With .Columns(COLS.PARAM_VALUE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 400
                .FillWeight = 400
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            ' Added without a COLS name, but it lands at index 3, which is what COLS.ACTION
            ' addresses.
            Dim accCol As New DataGridViewButtonColumn
            accCol.SortMode = DataGridViewColumnSortMode.NotSortable
            accCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            accCol.HeaderText = ""
            accCol.Text = String.Empty
            accCol.ReadOnly = True
            accCol.DataPropertyName = "btn1.DataPropertyName"
            accCol.Name = "btnAccion"
            accCol.Width = 80
            accCol.DefaultCellStyle.ForeColor = Color.Black
            accCol.DefaultCellStyle.SelectionForeColor = Color.Black
            accCol.DefaultCellStyle.BackColor = Color.White
            accCol.DefaultCellStyle.SelectionBackColor = Color.WhiteSmoke

            .Columns.Add(accCol)

            ' Every other column has AutoSizeMode None, so this column takes up the remaining
            ' width.
            .Columns.Add(COLS.FILL, "")
            .Columns(COLS.FILL).ReadOnly = True
            .Columns(COLS.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(COLS.FILL).SortMode = DataGridViewColumnSortMode.NotSortable

            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = SortOrder.Ascending
        End With


        ' Double-click opens the editor; begin and end edit form a pair that detects changes;
        ' SortCompare handles the ID column.
        AddHandler frmDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare

        frmDatagrid.Hide()
    End Sub

    'IDisposable
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the disposing path does work, and the flag makes a second call a no-op.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                _disposed = True

                frmDatagrid.Dispose()
            End If
        End If
    End Sub

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Called after a load with the ids that still exist. Rows are walked from the end so a removal
    ''' never shifts a row not yet visited. Example: rows with ids 3, 5, 7 and idCol holding "3" and
    ''' "7" leave only 3 and 7. A Nothing or empty collection clears the whole grid. Nothing happens
    ''' unless a refresh was requested.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False
            If Not idCol Is Nothing Then
                'LOAD FINISH IF YOU DID NOT CANCEL INTENTIONALLY
                If idCol.Count > 0 Then
                    'LOAD NEW INFO
                    For i As Integer = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        ' Collection.Contains checks keys, so the caller must key idCol by the id
                        ' text; CInt then ToString turns a stored "05" into "5" before the lookup.
                        If Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value).ToString()) Then
                            'REMOVE NO LONGER EXISTING GROUP
                            frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(i))
                        End If
                    Next
                Else
                    'DELETE BECAUSE GROUP INFO FAILED OR SITE NO LONGER EXISTS
                    pClearList()
                End If
            Else
                'DELETE BECAUSE GROUP INFO FAILED OR SITE NO LONGER EXISTS
                pClearList()
            End If
        End If
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Adds or updates one row by id. The first row whose ID cell matches is reused. Otherwise a
    ''' new row is built and only added to the grid at the end. Example: calling twice with the same
    ''' id and different values leaves one row holding the second value.
    ''' </summary>
    Public Sub pAddNeoInfoEntry(id As String, paramName As String, paramValue As String, action As String)
        Dim dgvRow As DataGridViewRow = Nothing
        Dim isNewRow As Boolean = True

        For Each r As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If r.Cells(COLS.ID).Value = id Then
                dgvRow = r
                isNewRow = False
                Exit For
            End If
        Next

        If isNewRow Then
            dgvRow = New DataGridViewRow
            dgvRow.CreateCells(frmDatagrid.dgvShowInfo)

            ' Some ids get a combo or numeric editor in the value column. Every other id keeps the
            ' default text cell from CreateCells.
            Select Case id
                Case ADVANCED_PARAMS.ETHERNET_RESET
                    dgvRow.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_RESET_ETHERNET_CONFIG, 0)

                Case ADVANCED_PARAMS.SAMPLE_RATE
                    dgvRow.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SAMPLE_RATE, 0)

                Case ADVANCED_PARAMS.ALARMS_NC
                    dgvRow.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)

                Case ADVANCED_PARAMS.SCREENSAVER_ENABLE
                    dgvRow.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)

                Case ADVANCED_PARAMS.ENABLE_ON_SCREEN_SLOW_GRAPHS
                    dgvRow.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)

                Case ADVANCED_PARAMS.ENABLE_BATT_TEST_MENU
                    dgvRow.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)

                Case ADVANCED_PARAMS.SCREENSAVER_HIGH
                    ' The two screensaver levels differ only in the first constructor argument, 50
                    ' here and 10 for the low level.
                    dgvRow.Cells(COLS.PARAM_VALUE) = New NumericUpDownCell(50, 100, 0, 1, 100, "%")

                Case ADVANCED_PARAMS.SCREENSAVER_LOW
                    dgvRow.Cells(COLS.PARAM_VALUE) = New NumericUpDownCell(10, 100, 0, 1, 100, "%")


                Case ADVANCED_PARAMS.ZALROVIO_PARAMETER
                    dgvRow.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_ZALROVIO_BUS_MODE, 0)

                Case ADVANCED_PARAMS.WI_FI_ENABLE
                    dgvRow.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)
                Case ADVANCED_PARAMS.ETHERNET_ENABLE
                    dgvRow.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)

            End Select
        End If

        If Not dgvRow Is Nothing Then
            ' Nothing for action or value becomes an empty string, so the cells never receive
            ' Nothing from these arguments.
            If action Is Nothing Then
                action = String.Empty
            End If
            If paramValue Is Nothing Then
                paramValue = String.Empty
            End If
            With dgvRow
                .Cells(COLS.ID).Value = id
                .Cells(COLS.PARAM_NAME).Value = paramName
                .Cells(COLS.PARAM_VALUE).Value = paramValue

                If action = String.Empty Then
                    .Cells(COLS.ACTION).Value = ""
                Else
                    .Cells(COLS.ACTION).Value = action
                End If

                ' RESET_NEO is not in the Select above, so its value cell is the default text box
                ' cell and the cast holds; input is capped at 8 characters.
                If id = RESET_NEO Then
                    CType(.Cells(COLS.PARAM_VALUE), DataGridViewTextBoxCell).MaxInputLength = 8
                End If


                ' Ids in this list follow _readonly, ETHERNET_RESET is always editable, and any
                ' other id is read-only. The rule is reapplied on every update, so a change to
                ' _readonly reaches existing rows on their next update.
                If (id = RESET_NEO) OrElse (id = ADVANCED_PARAMS.SAMPLE_RATE) OrElse (id = ADVANCED_PARAMS.ALARMS_NC) OrElse (id = ADVANCED_PARAMS.ENABLE_ON_SCREEN_SLOW_GRAPHS) OrElse (id = ADVANCED_PARAMS.ENABLE_BATT_TEST_MENU) OrElse (id = ADVANCED_PARAMS.SCREENSAVER_HIGH) OrElse (id = ADVANCED_PARAMS.SCREENSAVER_LOW) OrElse (id = ADVANCED_PARAMS.SCREENSAVER_ENABLE) OrElse (id = ADVANCED_PARAMS.ZALROVIO_PARAMETER) OrElse (id = ADVANCED_PARAMS.WI_FI_ENABLE) OrElse (id = ADVANCED_PARAMS.ETHERNET_ENABLE) Then
                    .Cells(COLS.PARAM_VALUE).ReadOnly = _readonly
                Else
                    If id = ADVANCED_PARAMS.ETHERNET_RESET Then
                        .Cells(COLS.PARAM_VALUE).ReadOnly = False
                    Else
                        .Cells(COLS.PARAM_VALUE).ReadOnly = True
                    End If
                End If

                .Cells(COLS.FILL).Value = String.Empty


            End With

            ' A matched row is already in the grid and was updated in place.
            If isNewRow Then
                frmDatagrid.dgvShowInfo.Rows.Add(dgvRow)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the grid first so rows from the previous device or filter don't linger, then records
    ''' the key and filter before raising the refresh.
    ''' </summary>
    Public Sub pShowList(filter As FILTERS, Optional devKey As String = Nothing)
        With frmDatagrid.dgvShowInfo
            pClearList()
            If devKey Is Nothing Then
                _showDeviceKey = String.Empty
            Else
                _showDeviceKey = devKey
            End If

            _filter = filter
            Select Case _filter
                Case FILTERS.ADVANCED
                    frmDatagrid.lblTopBarTitle.Text = StringResources.ConfiguracionAvanzada

                Case FILTERS.MANUFACTURER
                    frmDatagrid.lblTopBarTitle.Text = StringResources.ConfiguracionFabricante

            End Select

            ' Read-only when system control is inactive or the selected tree node is a backup.
            _readonly = (Not SysStatus.SysCtrlActive) Or mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.PARAM_NAME).ReadOnly = True
            ' The column stays editable so that per-cell ReadOnly, set in pAddNeoInfoEntry,
            ' decides which values can be changed.
            .Columns(COLS.PARAM_VALUE).ReadOnly = False  'SO HE CAN SELECT THE ACTION
            .Columns(COLS.ACTION).ReadOnly = True
            .Columns(COLS.FILL).ReadOnly = True

            frmDatagrid.Show()


            ' Sets the refresh flag before the start event goes out, so the data that comes back
            ' can be pruned by pDataRefreshed.
            pNeedDataRefresh()
            frmDatagrid.dgvShowInfo.ClearSelection()
        End With
        pRaiseStartRefresh()
    End Sub

    ''' <summary>
    ''' Pairs with pShowList: hides the form and raises the stop-refresh event.
    ''' </summary>
    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Empties the grid through the form, then records the grid's current sort column and order.
    ''' </summary>
    Public Sub pClearList()
        frmDatagrid.dgvShowInfoRowsClear()

        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    Public Function foWhichFilter() As FILTERS
        Return _filter
    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    ''' <summary>
    ''' Sets the flag again and raises the start event with the status text.
    ''' </summary>
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseNeoAdvancedStartRefresh(StringResources.ActualizandoInfoEquipo)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseNeoAdvancedStopRefresh()
    End Sub

    ''' <summary>
    ''' Same effect as pRaiseStartRefresh, reached through pNeedDataRefresh.
    ''' </summary>
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raiseNeoAdvancedStartRefresh(StringResources.ActualizandoInfoEquipo)
    End Sub

#Region "SELECCION"
    Private Sub DataGridView1_CellClick(sender As Object, r As Integer, c As Integer) Handles frmDatagrid.evDgvShowInfoCellClick

    End Sub

#End Region

#Region "EDIT CELL"
    'https://www.c-sharpcorner.com/UploadFile/2c192d/how-to-edit-a-single-datagridview-table-row-in-C-Sharp/

    Private Sub pEditCell(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        ' RowIndex -1 is the header row, so double-clicking a header does not start an edit;
        ' BeginEdit(True) selects the cell's content.
        If e.RowIndex <> -1 Then
            frmDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Stores the value before editing so pCellEndEdit can tell whether the user changed it.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        _oldCellVal = frmDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
    End Sub
    ''' <summary>
    ''' Raises an event only when the value column actually changed. Screensaver ids send all three
    ''' screensaver values at once. Any other id sends its id, new value and the device key.
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim neoAdvRow As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim newVal As Object = neoAdvRow.Cells(e.ColumnIndex).Value

        ' An edit that leaves the same value raises nothing.
        If _oldCellVal <> newVal Then
            If e.ColumnIndex = COLS.PARAM_VALUE Then
                If neoAdvRow.Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_ENABLE Or neoAdvRow.Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_HIGH Or neoAdvRow.Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_LOW Then
                    'MUST READ ALL PARAMS
                    Dim screensaverEnableVal As String = String.Empty
                    Dim screensaverHighVal As String = String.Empty
                    Dim screensaverLowVal As String = String.Empty
                    Dim screensaverParamsRead As Integer = 0
                    ' Scans all rows and stops early once all three screensaver rows are found;
                    ' any row that is not found is sent as an empty string.
                    For i As Integer = 0 To frmDatagrid.dgvShowInfo.RowCount - 1
                        If frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_ENABLE Then
                            screensaverEnableVal = CStr(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.PARAM_VALUE).Value)
                            screensaverParamsRead += 1
                        End If
                        If frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_HIGH Then
                            screensaverHighVal = CStr(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.PARAM_VALUE).Value)
                            screensaverParamsRead += 1
                        End If
                        If frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_LOW Then
                            screensaverLowVal = CStr(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.PARAM_VALUE).Value)
                            screensaverParamsRead += 1
                        End If

                        If screensaverParamsRead = 3 Then
                            Exit For
                        End If
                    Next
                    clsNEOcGUI.raiseScreensaverEditValue(screensaverEnableVal, screensaverHighVal, screensaverLowVal)
                Else
                    clsNEOcGUI.raiseNeoAdvancedEditParameter(CStr(neoAdvRow.Cells(COLS.ID).Value), CStr(neoAdvRow.Cells(COLS.PARAM_VALUE).Value), _showDeviceKey)
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Compares IDs as integers, so 9 sorts before 10, where a text comparison would put "10"
    ''' first. Other columns are left to the grid's default comparison.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        If e.Column.Index = COLS.ID Then
            Dim a As Integer = CInt(frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value)
            Dim b As Integer = CInt(frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value)

            If (a > b) Then
                e.SortResult = 1
            ElseIf (b > a) Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            e.Handled = True
        End If
    End Sub

End Class

' Shows and edits the per-output priority settings of one device in a grid, with an input-gain
' spinner in the template's special-parameters panel. Row 0 is a read-only placeholder that stays
' hidden, is never pruned and always sorts first. pAddPrioConfigListEntry creates real rows or
' updates them in place, matching them by the ID column. pShowList raises a start-refresh request,
' and pDataRefreshed later removes rows whose IDs were not reported. _needDataRefresh links these
' steps: it is set when a refresh starts and cleared by pDataRefreshed, and while it is set,
' checkbox clicks do not open editing. Edits go back as whole rows through
' clsNEOcGUI.raiseSetOutChPrioConfig.
Partial Public Class clsFormPrioConfig
    Implements IDisposable

    ' --- INICIO: CONTROLES ESPECIALES POR DISPO ---

    ' --- FIN: CONTROLES ESPECIALES POR DISPO ---

    Private Enum COLS
        ''' <summary>
        ''' Column positions. They must match the order in which the constructor adds the columns,
        ''' because the checkbox columns are added without names and every lookup uses these values
        ''' as indexes.
        ''' </summary>
        ID = 0
        GAIN = COLS.ID + 1
        OVER_MUTE = COLS.GAIN + 1
        OVER_VOLUME = COLS.OVER_MUTE + 1
        OFFSET_VOLUME = COLS.OVER_VOLUME + 1
        FILL = COLS.OFFSET_VOLUME + 1
    End Enum

    Public Sub New()
        frmDatagrid = New clsFrmDatagridTemplate

        With frmDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()

            .lblTopBarTitle.Text = My.Resources.StringResources.PrioConfig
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

                .Columns.Add(COLS.GAIN, My.Resources.StringResources.Volumen)
                With .Columns(COLS.GAIN)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                ' The checkbox columns are built explicitly so their cells are
                ' DataGridViewCheckBoxCell, the type the click and double-click handlers test for.
                Dim dgvChkbxCol_1 As New DataGridViewCheckBoxColumn
                With dgvChkbxCol_1
                    .HeaderText = My.Resources.StringResources.PrioMuteOverride
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Resizable = DataGridViewTriState.[False]
                    .CellTemplate = New DataGridViewCheckBoxCell()
                End With
                .Columns.Add(dgvChkbxCol_1)

                Dim dgvChkbxCol_2 As New DataGridViewCheckBoxColumn
                With dgvChkbxCol_2
                    .HeaderText = My.Resources.StringResources.PrioVolOverride
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Resizable = DataGridViewTriState.[False]
                    .CellTemplate = New DataGridViewCheckBoxCell()
                End With
                .Columns.Add(dgvChkbxCol_2)

                Dim dgvChkbxCol_3 As New DataGridViewCheckBoxColumn
                With dgvChkbxCol_3
                    .HeaderText = My.Resources.StringResources.PrioVolOffset
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Resizable = DataGridViewTriState.[False]
                    .CellTemplate = New DataGridViewCheckBoxCell()
                End With
                .Columns.Add(dgvChkbxCol_3)

                ' A read-only, unsortable column that takes the width the other columns leave.
                .Columns.Add(COLS.FILL, "")
                With .Columns(COLS.FILL)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                ' The initial sort state is the ID column ascending. pClearList later replaces it
                ' with the grid's own current sort.
                _sortingColumn = .Columns(COLS.ID)
                _sortDirection = SortOrder.Ascending
            End With

            ' The placeholder must be added before any data row so that it holds index 0, which
            ' pDataRefreshed, pClearList, pShowList and pSortCompare all treat as special.
            pAddRowAdd()

            ' --- INICIO: SELECTOR POTENCIA DE ENTRADA ---
            frmDatagrid.pnlSpecialParameters.Show()

            ' The gain label sits at the top left, the spinner just right of it, and the outputs
            ' label below the spinner. The panel height is the two control heights plus 10 pixels
            ' of spacing.
            With frmDatagrid.pnlSpecialParameters
                lblPrioInputGain = New Label
                With lblPrioInputGain
                    .Text = My.Resources.StringResources.PrioVolEntrada & ":"
                    .Left = 5
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .AutoSize = True
                    .Top = 7
                End With
                .Controls.Add(lblPrioInputGain)

                nudPrioInputGain = New NumericUpDown
                With nudPrioInputGain
                    .Maximum = 12
                    .Minimum = -100
                    .Width = 50
                    .Height = 12
                    .BorderStyle = BorderStyle.FixedSingle
                    .Top = 5
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .Left = lblPrioInputGain.Right + 5
                    ' ValueChanged also fires for programmatic changes, so values set through
                    ' pSetPrioInputGain reach this handler whenever they differ from the current
                    ' value.
                    AddHandler .ValueChanged, AddressOf hInputPrioGainChange
                End With
                .Controls.Add(nudPrioInputGain)

                lblPrioOutputConfig = New Label
                With lblPrioOutputConfig
                    .Text = My.Resources.StringResources.PrioConfigOutputs & ":"
                    .Left = 5
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .AutoSize = True
                    .Top = nudPrioInputGain.Bottom + 5
                End With
                .Controls.Add(lblPrioOutputConfig)

                .Height = nudPrioInputGain.Height + lblPrioOutputConfig.Height + 10
            End With
            ' --- FIN: SELECTOR POTENCIA DE ENTRADA ---

            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
            ' The template's sort event goes to pSortCompare, which pins row 0 and compares IDs
            ' numerically.
            AddHandler .evSortCompare, AddressOf pSortCompare
            .Hide()

        End With
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only a disposing call marks the instance disposed and frees the grid form.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmDatagrid.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tells callers whether a refresh was requested and has not yet been completed.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Acts once per requested refresh and clears the flag first. idCol is a keyed Collection whose
    ''' keys are output IDs as text. Each row's ID goes through CInt, so a cell holding "07" is
    ''' looked up as "7". For example, rows 1, 2 and 3 with keys "1" and "3" lose row 2. A missing
    ''' or empty collection clears every row except the placeholder.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False

            If Not idCol Is Nothing Then
                If idCol.Count > 0 Then
                    ' Walking backwards keeps the indexes of rows not yet visited valid while rows
                    ' are removed. Index 0 is skipped so the placeholder survives.
                    For x As Integer = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        If frmDatagrid.dgvShowInfo.Rows(x).Index > 0 Then
                            If Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(x).Cells(COLS.ID).Value).ToString) Then
                                frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(x))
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

    ' --- INICIO: CONTROLES ESPECIALES POR DISPO ---
    Public Sub pSetPrioInputGain(ByVal prioInputGain As SByte)
        ' Out-of-range values would throw if assigned, so they are ignored and the spinner keeps
        ' its previous value. For example, 20 leaves the spinner unchanged.
        If prioInputGain >= nudPrioInputGain.Minimum And prioInputGain <= nudPrioInputGain.Maximum Then
            nudPrioInputGain.Value = prioInputGain
        End If
    End Sub
    ' --- FIN: CONTROLES ESPECIALES POR DISPO ---

    Public Sub pAddPrioConfigListEntry(ByVal idChOut As String, ByVal gain As String, ByVal muteOv As Boolean, ByVal volOv As Boolean, ByVal volOff As Boolean)
        ' Upserts one output row. The first row whose ID cell equals idChOut is updated in place
        ' and keeps its position; otherwise a new row is built and appended. An empty idChOut
        ' matches the placeholder's empty ID.
        Dim row As DataGridViewRow = Nothing
        Dim isNewRow As Boolean = True
        For Each iRow As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If iRow.Cells(COLS.ID).Value = idChOut Then
                row = iRow
                isNewRow = False
                Exit For
            End If
        Next

        If isNewRow Then
            row = New DataGridViewRow
            row.CreateCells(frmDatagrid.dgvShowInfo)

            ' New rows get a NumericUpDownCell for the gain and popup-style checkbox cells, while
            ' existing rows keep the cells they already have.
            row.Cells(COLS.GAIN) = New NumericUpDownCell(-100, 100, 0, 1, 1, My.Resources.StringResources.DecibeliosAbr)
            row.Cells(COLS.OVER_MUTE) = New DataGridViewCheckBoxCell
            DirectCast(row.Cells(COLS.OVER_MUTE), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            row.Cells(COLS.OVER_VOLUME) = New DataGridViewCheckBoxCell
            DirectCast(row.Cells(COLS.OVER_VOLUME), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            row.Cells(COLS.OFFSET_VOLUME) = New DataGridViewCheckBoxCell
            DirectCast(row.Cells(COLS.OFFSET_VOLUME), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
        End If

        With row
            .Cells(COLS.ID).Value = idChOut
            .Cells(COLS.GAIN).Value = gain
            .Cells(COLS.OVER_MUTE).Value = muteOv
            .Cells(COLS.OVER_VOLUME).Value = volOv
            .Cells(COLS.OFFSET_VOLUME).Value = volOff
            .Cells(COLS.FILL).Value = String.Empty
        End With

        If isNewRow Then
            frmDatagrid.dgvShowInfo.Rows.Add(row)
        End If
    End Sub

    ''' <summary>
    ''' Records the device key that fsWhichDevice returns and edits report. Editing rights follow
    ''' Sistema.SysStatus.SysCtrlActive for both the grid and the gain panel. The refresh flag is
    ''' set before the start-refresh event, so pDataRefreshed accepts the data that follows.
    ''' </summary>
    Public Sub pShowList(ByVal showDeviceKey As String)
        With frmDatagrid.dgvShowInfo

            _showDeviceKey = showDeviceKey

            .Rows(0).Visible = False
            .ReadOnly = Not Sistema.SysStatus.SysCtrlActive
            frmDatagrid.pnlSpecialParameters.Enabled = Sistema.SysStatus.SysCtrlActive

            ' Literal indexes 0 to 4 are ID through OFFSET_VOLUME, and only the ID stays
            ' read-only.
            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = False
            .Columns(2).ReadOnly = False
            .Columns(3).ReadOnly = False
            .Columns(4).ReadOnly = False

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
    ''' Removes rows from the end until only the placeholder remains, then records the grid's
    ''' current sort column and order. The column is Nothing when the grid is unsorted.
    ''' </summary>
    Public Sub pClearList()
        While frmDatagrid.dgvShowInfo.Rows.Count > 1
            frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ' --- INICIO: CONTROLES ESPECIALES POR DISPO ---
    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function
    ' --- FIN: CONTROLES ESPECIALES POR DISPO ---

    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raisePrioConfigStartRefresh(My.Resources.StringResources.ActualizandoPrioConfig)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raisePrioConfigStopRefresh()
    End Sub

    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raisePrioConfigStartRefresh(My.Resources.StringResources.ActualizandoPrioConfig)
    End Sub

    ''' <summary>
    ''' Builds the placeholder row: empty ID and gain, unchecked boxes, every cell read-only, and a
    ''' distinct background. Its gain cell is a plain cell, not a NumericUpDownCell. rowAddPresent
    ''' tells the template that such a row exists.
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim row As New DataGridViewRow
        row.CreateCells(frmDatagrid.dgvShowInfo)

        row.Cells(COLS.ID).Value = String.Empty
        row.Cells(COLS.ID).ReadOnly = True
        row.Cells(COLS.GAIN).Value = String.Empty
        row.Cells(COLS.GAIN).ReadOnly = True
        row.Cells(COLS.OVER_MUTE).Value = False
        row.Cells(COLS.OVER_MUTE).ReadOnly = True
        row.Cells(COLS.OVER_VOLUME).Value = False
        row.Cells(COLS.OVER_VOLUME).ReadOnly = True
        row.Cells(COLS.OFFSET_VOLUME).Value = False
        row.Cells(COLS.OFFSET_VOLUME).ReadOnly = True

        row.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD

        frmDatagrid.dgvShowInfo.Rows.Add(row)
        frmDatagrid.rowAddPresent = True
    End Sub

    ''' <summary>
    ''' A single click on a checkbox cell enters edit mode at once, so the box toggles on the first
    ''' click. This is skipped while a refresh is pending. The placeholder's ID is an empty string
    ''' rather than Nothing, so it passes the check, but its cells are read-only.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmDatagrid.evDgvShowInfoCellClick

        Dim row As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)

        If row.Cells(e.ColumnIndex).GetType() Is GetType(DataGridViewCheckBoxCell) Then
            If Not row.Cells(COLS.ID).Value Is Nothing Then
                If Not _needDataRefresh Then
                    frmDatagrid.dgvShowInfo.BeginEdit(False)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A double-click opens a non-checkbox cell for editing with its content selected. Header
    ''' clicks carry index -1 and are ignored.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 Then
            If Not frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).GetType() Is GetType(DataGridViewCheckBoxCell) Then
                frmDatagrid.dgvShowInfo.BeginEdit(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the value from before editing so pCellEndEdit can tell whether anything changed.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        _oldCellVal = frmDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub

    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Dim row As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
        ' --- INICIO: CONTROLES ESPECIALES POR DISPO ---
        Dim newVal As Object

        ' Any error, such as a cell value that cannot become Boolean, jumps to the end, and
        ' nothing is sent.
        On Error GoTo fin
        newVal = row.Cells(e.ColumnIndex).Value

        ' An unchanged value sends nothing. When one of the two volume checkboxes is edited, the
        ' other is sent as its opposite: ticking OFFSET_VOLUME on a row with OVER_VOLUME ticked
        ' sends over-volume False and offset True. Only the sent values differ; the other checkbox
        ' cell in the grid is not updated here. Edits to GAIN or OVER_MUTE send both flags as
        ' shown in the grid.
        If Not _oldCellVal = newVal Then
            Dim volVov As Boolean = row.Cells(COLS.OVER_VOLUME).Value
            Dim volOff As Boolean = row.Cells(COLS.OFFSET_VOLUME).Value

            If e.ColumnIndex = COLS.OFFSET_VOLUME Then
                volVov = Not row.Cells(COLS.OFFSET_VOLUME).Value
            ElseIf e.ColumnIndex = COLS.OVER_VOLUME Then
                volOff = Not row.Cells(COLS.OVER_VOLUME).Value
            End If
            clsNEOcGUI.raiseSetOutChPrioConfig(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.GAIN).Value, row.Cells(COLS.OVER_MUTE).Value, volVov, volOff)
        End If
        ' --- FIN: CONTROLES ESPECIALES POR DISPO ---
fin:
    End Sub

    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        ' Any comparison involving row 0 is marked handled and keeps row 0 first in either direction.
        If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then
            ' The grid reverses custom results for descending order, so returning 1 there and -1
            ' for ascending keeps row 0 on top in both directions.
            Dim firstResult As Integer = If(frmDatagrid.dgvShowInfo.SortOrder = SortOrder.Descending, 1, -1)
            If e.RowIndex1 = e.RowIndex2 Then
                e.SortResult = 0
            ElseIf e.RowIndex1 = 0 Then
                e.SortResult = firstResult
            Else
                e.SortResult = -firstResult
            End If
            e.Handled = True
        ElseIf e.Column.Index = COLS.ID Then
            Dim id1 As Integer = frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value
            Dim id2 As Integer = frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value
            If id1 > id2 Then
                e.SortResult = 1
            ElseIf id2 > id1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If
    End Sub


End Class

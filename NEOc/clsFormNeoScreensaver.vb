' Presents the screensaver settings as an editable grid inside a child form that is docked into a
' host container. Row 0 is always the add row created in the constructor and hidden by pShowList;
' each setting row below it is found or created by its ID in pAddNeoScreensaverConfigEntry and
' pruned by pDataRefreshed. The _needDataRefresh flag is set by pShowList and pNeedDataRefresh and
' cleared by the next pDataRefreshed call, so pruning happens at most once per refresh request.
' Edits to the value column pass the values of rows 1, 2 and 3 to raiseScreensaverEditValue.
Imports VB = Microsoft.VisualBasic

Public Class clsFormNeoScreensaver
    Implements IDisposable

    ''' <summary>
    ''' The enum values 0 to 3 are used as column indices throughout, so the order of the
    ''' Columns.Add calls in the constructor must match this order.
    ''' </summary>
    Private Enum COLS
        ID
        PARAMETER
        VALUE
        FILL
    End Enum

    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing
    Private _disposed As Boolean = False

    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    Private _oldCellVal As Object = Nothing
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection
    Private disposedValue As Boolean

    ''' <summary>
    ''' TopLevel is False so the form can be placed inside another control, where Dock Fill makes it
    ''' take the whole area.
    ''' </summary>
    Sub New()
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
            ' The grid fills its width, but only the FILL column auto-sizes, so it absorbs the
            ' space the fixed-width columns leave over.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill


            'columnas
            'ID
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = False
            End With

            'PARAMETER
            .Columns.Add(COLS.PARAMETER, My.Resources.StringResources.Parametro)
            With .Columns(COLS.PARAMETER)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 250
                .FillWeight = 250
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            'VALUE
            .Columns.Add(COLS.VALUE, My.Resources.StringResources.Valor)
            With .Columns(COLS.VALUE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 200
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            'FILL COL
            .Columns.Add(COLS.FILL, String.Empty)
            With .Columns(COLS.FILL)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = SortOrder.Ascending
        End With

        ' The add row must be created before any entries so that it stays at index 0, which
        ' pDataRefreshed, pClearList, pShowList and pSortCompare all rely on.
        pAddRowAdd()

        AddHandler frmDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare

        frmDatagrid.Hide()
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The form is disposed only on an explicit Dispose call; a call with disposing False changes
    ''' nothing, not even the _disposed flag.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmDatagrid.Dispose()
            End If
        End If
    End Sub
    Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function
    ''' <summary>
    ''' Acts only on the first call after a refresh was requested. An empty or missing collection
    ''' clears every setting row, and otherwise rows whose ID is not a key of idCol are removed.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As VB.Collection)
        If _needDataRefresh Then
            _needDataRefresh = False
            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    'borrar las que no tengan info en la lista
                    For i As Integer = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        If frmDatagrid.dgvShowInfo.Rows(i).Index > 0 Then
                            ' The ID is normalised through CInt before the lookup, so an ID cell
                            ' holding "07" is looked up as the key "7".
                            If Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value).ToString) Then
                                'no esta en la lista, borrar
                                frmDatagrid.dgvShowInfo.Rows().Remove(frmDatagrid.dgvShowInfo.Rows(i))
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
    ''' Updates the row whose ID equals id or appends a new one. The editor of the value cell is
    ''' chosen only when the row is created, so a later call with the same id keeps the existing
    ''' editor and changes only the cell values.
    ''' </summary>
    Public Sub pAddNeoScreensaverConfigEntry(id As String, name As String,
                                           value As String)
        Dim row As DataGridViewRow = Nothing
        Dim bNewRow As Boolean = True

        For Each r As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If r.Cells(COLS.ID).Value = id Then
                row = r
                bNewRow = False
                Exit For
            End If
        Next

        If bNewRow Then
            row = New DataGridViewRow
            row.CreateCells(frmDatagrid.dgvShowInfo)

            ' The name is matched against localised resource strings. A name matching none of the
            ' cases keeps the column's default text cell.
            Select Case name
                Case My.Resources.StringResources.SalvapantallasActivar
                    row.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)
                Case My.Resources.StringResources.SalvapantallasNivelBrilloAlto
                    row.Cells(COLS.VALUE) = New NumericUpDownCell(50, 100, 0, 1, 100, "%")
                Case My.Resources.StringResources.SalvapantallasNivelBrilloBajo
                    row.Cells(COLS.VALUE) = New NumericUpDownCell(10, 100, 0, 1, 100, "%")
            End Select
        End If
        With row
            .Cells(COLS.ID).Value = id
            .Cells(COLS.PARAMETER).Value = name
            .Cells(COLS.VALUE).Value = value
            .Cells(COLS.FILL).Value = String.Empty
        End With
        If bNewRow Then
            frmDatagrid.dgvShowInfo.Rows.Add(row)
        End If
    End Sub

    ''' <summary>
    ''' Only the value column is editable. The refresh flag is set so that the next pDataRefreshed
    ''' call prunes the rows.
    ''' </summary>
    Public Sub pShowList()
        With frmDatagrid.dgvShowInfo
            frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Salvapantallas
            .Rows.Item(0).Visible = False

            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.PARAMETER).ReadOnly = True
            .Columns(COLS.VALUE).ReadOnly = False
            .Columns(COLS.FILL).ReadOnly = True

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
    ''' Removes every row except the add row at index 0 and records the grid's current sort column
    ''' and direction.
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

    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        raiseScreensaverStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionSalvapantallas)
    End Sub

    Private Sub pRaiseStopRefresh()
        raiseScreensaverStopRefresh()
    End Sub
    ''' <summary>
    ''' Sets the refresh flag and passes the same status text that pRaiseStartRefresh uses.
    ''' </summary>
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        raiseScreensaverStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionSalvapantallas)
    End Sub
    ''' <summary>
    ''' The add row has an empty ID and its own back colour, and frmDatagrid.rowAddPresent is set to
    ''' record it.
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim row As New DataGridViewRow

        row.CreateCells(frmDatagrid.dgvShowInfo)

        row.Cells(COLS.ID).Value = ""
        row.DefaultCellStyle.BackColor = cBACKCOLOR_DGV_ROW_ADD

        frmDatagrid.dgvShowInfo.Rows.Add(row)
        frmDatagrid.rowAddPresent = True
    End Sub
    ''' <summary>
    ''' Header clicks report row -1, so only double clicks on data cells start editing.
    ''' </summary>
    Private Sub pEditCell(sender As Object,
                               e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            frmDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    Private Sub pCellBeginEdit(sender As Object,
                                e As DataGridViewCellCancelEventArgs)

        ' Holds the value from before the edit so that pCellEndEdit can tell whether the edit
        ' changed anything.
        _oldCellVal = frmDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value

    End Sub

    Private Sub pCellEndEdit(sender As Object,
                             e As DataGridViewCellEventArgs)

        Dim newCellValue = frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        ' If an edit leaves the value unchanged, nothing is raised.
        If _oldCellVal <> newCellValue Then
            'el valor de la celda ha cambiado
            If e.ColumnIndex = COLS.VALUE Then

                ' Rows are read by position, so this assumes the three settings sit in rows 1 to 3
                ' just below the add row. For example, if rows 1 to 3 hold the activation choice
                ' and the two brightness levels, all three current values are passed even when
                ' only one was edited.
                raiseScreensaverEditValue(frmDatagrid.dgvShowInfo.Rows(1).Cells(COLS.VALUE).Value,
                                          frmDatagrid.dgvShowInfo.Rows(2).Cells(COLS.VALUE).Value,
                                          frmDatagrid.dgvShowInfo.Rows(3).Cells(COLS.VALUE).Value)

            End If
        End If

    End Sub

    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        ' Any comparison that involves the add row is handled with the default result of 0, so the
        ' built-in comparison is never used for it.
        If (e.RowIndex1 = 0) Or (e.RowIndex2 = 0) Then
            e.Handled = True
            Return
        End If
        ' IDs are compared as integers, so "9" sorts before "10". Other columns are left to the
        ' grid's default comparison.
        If e.Column.Index = COLS.ID Then
            Dim val1 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value
            Dim val2 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value
            If val1 > val2 Then
                e.SortResult = 1
            ElseIf val2 > val1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
            Exit Sub
        End If
    End Sub

End Class

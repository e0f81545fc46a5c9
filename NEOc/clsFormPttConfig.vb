''' <summary>
''' Hosts a grid of PTT configuration entries inside an embedded datagrid form and keeps it in step
''' with data pushed in from outside. The constructor builds four columns (a hidden Id, Name, an
''' editable Value shown as a yes/no combo, and a filler), puts a coloured add-row at index 0 and
''' wires the grid events. Callers show the list with pShowList, which raises the flag and a
''' start-refresh event; they then push rows through pAddNeoPttConfigEntry and call pDataRefreshed
''' with the current id set to drop stale rows. Edits to a Value cell are sent back out through
''' clsNEOcGUI together with the row's Id.
''' </summary>
Public Class clsFormPttConfig
    Implements IDisposable

#Region "Subs_&_Functions"

    Public Sub New()
        'Inicializamos el formulario principal
        frmDatagrid = New clsFrmDatagridTemplate
        ' TopLevel False lets the form be placed inside another container, and Dock Fill stretches
        ' it over that parent.
        With frmDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()
            .lblTopBarTitle.Text = String.Empty
            .pnlTopBar.Height = 25
        End With
        'Preparamos la grid
        With frmDatagrid.dgvShowInfo
            ' EditOnKeystroke lets typing start an edit; a double-click starts one through
            ' pEditCell.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' The columns must be added in the order of the COL_ constants, because every later
            ' access uses those numbers as indexes.
            .Columns.Add(COL_ID, My.Resources.StringResources.Id)
            With .Columns(COL_ID)        'Id
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = False
            End With
            .Columns.Add(COL_NAME, My.Resources.StringResources.Nombre)
            With .Columns(COL_NAME)        'Name
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 250
                .FillWeight = 250
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            .Columns.Add(COL_VALUE, My.Resources.StringResources.Valor)
            With .Columns(COL_VALUE)        'Combo Entity
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 200
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            .Columns.Add(COL_FILL, String.Empty)
            With .Columns(COL_FILL)        'Fill column...
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            ' These defaults are overwritten by pClearList with whatever sort the grid holds at
            ' that moment.
            _sortingColumn = .Columns(COL_ID)
            _sortDirection = SortOrder.Ascending
        End With
        'Añadimos la última fila de añadir...
        pAddRowAdd()
        'Manejamos los diferentes eventos...

        AddHandler frmDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        ' CellBeginEdit stores the cell's value before the edit, and CellEndEdit compares against
        ' it, so both handlers must stay attached together.
        AddHandler frmDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare

        frmDatagrid.Hide()
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                ' dispose managed state (managed objects)
                _disposed = True
                ' The flag is set before the form is disposed, so a second Dispose call does
                ' nothing.
                frmDatagrid.Dispose()
            End If
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in 'Dispose(disposing As Boolean)' method
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function
    ''' <summary>
    ''' Only runs while the refresh flag is set, and it clears the flag first, so a second call does
    ''' nothing until pNeedDataRefresh or pShowList sets it again.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False
            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    ' The loop walks from the last row to the first, so removing a row does not
                    ' shift the rows that are still to be checked.
                    For i = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        'No se toca la fila 0 (si existe)
                        If frmDatagrid.dgvShowInfo.Rows(i).Index > 0 Then
                            'Si la identificacion no esta en la RemoteCollection, se
                            'borra el elemento del grid
                            If Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(i).Cells(COL_ID).Value).ToString) Then
                                ' For example, with ids 3, 5 and 7 in the grid and idCol holding
                                ' "3" and "7", only the row with id 5 is removed. Ids are compared
                                ' as the text of their integer value.
                                frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(i))
                            End If
                        End If
                    Next
                Else
                    'Si la coleccion esta vacia se borra la lista
                    pClearList()
                End If
            Else
                'Si la coleccion es nothing se borra la lista
                pClearList()
            End If
        End If
    End Sub
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Adds a row, or updates it if a row with the same Id already exists. Name and Value are
    ''' overwritten either way.
    ''' </summary>
    Public Sub pAddNeoPttConfigEntry(id As String, name As String, value As String)
        Dim drw As DataGridViewRow = Nothing
        Dim bNew = True
        For Each item As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If item.Cells(COL_ID).Value = id Then
                drw = item
                bNew = False
                Exit For
            End If
        Next

        If bNew Then
            drw = New DataGridViewRow
            drw.CreateCells(frmDatagrid.dgvShowInfo)

            ' Only new rows get the yes/no combo cell; an existing row keeps the cell it already
            ' has.
            drw.Cells(COL_VALUE) = New clsCustomComboBoxDGVCell(mdlMain.COMBO_OPS_YES_NO, 0)
        End If

        With drw
            .Cells(COL_ID).Value = id
            .Cells(COL_NAME).Value = name
            .Cells(COL_VALUE).Value = value
            .Cells(COL_FILL).Value = String.Empty
        End With

        If bNew Then
            ' The row is added at the end; any reordering is left to the grid's own sort.
            frmDatagrid.dgvShowInfo.Rows.Add(drw)
        End If
    End Sub

    Public Sub pShowList(showDeviceKey As String)

        With frmDatagrid.dgvShowInfo
            _showDeviceKey = showDeviceKey
            frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ConfiguracionMicrofonoPTT
            ' The grid is read-only when system control is not active or when the selected tree
            ' node is the backup one. Both conditions are evaluated because Or does not
            ' short-circuit.
            .ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup
            ' Row 0 is the add-row from pAddRowAdd. It stays in the grid but is hidden from this
            ' view.
            .Rows(0).Visible = False
            .Columns(COL_ID).ReadOnly = True
            .Columns(COL_NAME).ReadOnly = True
            .Columns(COL_VALUE).ReadOnly = False
            .Columns(COL_FILL).ReadOnly = True
        End With
        frmDatagrid.Show()
        pNeedDataRefresh()
        frmDatagrid.dgvShowInfo.ClearSelection()
        ' pRaiseStartRefresh sets the refresh flag again and asks the rest of the GUI to start
        ' sending entries.
        pRaiseStartRefresh()
    End Sub
    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub
    Public Sub pClearList()
        ' Keeps only row 0, the add-row, so the grid's structure survives a clear.
        While frmDatagrid.dgvShowInfo.Rows.Count > 1
            frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        End While
        ' Saves the grid's current sort column and direction for later use.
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

    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseNeoPttConfigStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionPTT)
    End Sub
    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseNeoPttConfigStopRefresh()
    End Sub

    ''' <summary>
    ''' Unlike pRaiseStartRefresh, this goes through pNeedDataRefresh to set the flag before raising
    ''' the same start event.
    ''' </summary>
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raiseNeoPttConfigStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionPTT)
    End Sub
#End Region

#Region "GUI"

    Private Sub pAddRowAdd()
        Dim drw As New DataGridViewRow
        drw.CreateCells(frmDatagrid.dgvShowInfo)
        drw.Cells(COL_ID).Value = ""
        drw.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
        frmDatagrid.dgvShowInfo.Rows.Add(drw)
        ' Tells the template form that an add-row sits at the top of the grid.
        frmDatagrid.rowAddPresent = True
    End Sub

    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        ' A header double-click gives RowIndex -1, so it starts no edit.
        If (e.RowIndex <> -1) Then
            frmDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        _oldCellVal = frmDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        With frmDatagrid.dgvShowInfo
            Dim row As DataGridViewRow = .Rows(e.RowIndex)
            Dim newVal As Object = row.Cells(e.ColumnIndex).Value
            ' Objects are compared with <> under late binding. If the value did not change,
            ' nothing is raised.
            If (_oldCellVal <> newVal) Then
                Select Case e.ColumnIndex
                    Case COL_VALUE
                        ' Only edits in the Value column are sent out, together with the row's Id;
                        ' other columns are read-only in pShowList.
                        clsNEOcGUI.raiseNeoPttConfigEditValue(CStr(row.Cells(COL_ID).Value), CStr(row.Cells(COL_VALUE).Value))
                End Select
            End If
        End With
    End Sub

    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        ' Any comparison that involves row 0 is marked handled without a result being set, so the
        ' default sort comparison is not used for it.
        If (e.RowIndex1 = 0) Or (e.RowIndex2 = 0) Then
            'RowAdd present...
            'Not sortable....
            e.Handled = True
            Return
        End If

        ' Ids are compared as integers, so 9 sorts before 10, where a text comparison would put
        ' "10" first. For example, rows with ids 10 and 9 give SortResult 1.
        If (e.Column.Index = COL_ID) Then
            Dim iVal1 As Int32 = frmDatagrid.dgvShowInfo(COL_ID, e.RowIndex1).Value
            Dim iVal2 As Int32 = frmDatagrid.dgvShowInfo(COL_ID, e.RowIndex2).Value

            If iVal1 > iVal2 Then
                e.SortResult = 1
            ElseIf iVal2 > iVal1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            ' Other columns are left unhandled and fall back to the grid's default comparison.
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Variables"
    ''' <summary>
    ''' Column indexes used throughout this class; they follow the order in which the constructor
    ''' adds the columns.
    ''' </summary>
    Private Const COL_ID As Integer = 0
    Private Const COL_NAME As Integer = 1
    Private Const COL_VALUE As Integer = 2
    Private Const COL_FILL As Integer = 3

    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False

    ''' <summary>
    ''' Starts as True, so the first pDataRefreshed call acts even if pShowList has not yet been
    ''' called.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    ''' <summary>
    ''' Set in pCellBeginEdit and read in pCellEndEdit to detect whether the edit changed anything.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object
    Private _showDeviceKey As String = String.Empty
    Private disposedValue As Boolean
#End Region
End Class

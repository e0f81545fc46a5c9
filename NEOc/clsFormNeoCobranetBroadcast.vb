' Hosts an embedded datagrid form that lists one device's broadcast settings as ID, parameter,
' value and comment rows, with a hidden "add" row kept at index 0. The host pushes rows through
' pAddCnBroadcastListEntry and then calls pDataRefreshed with the IDs still present, which prunes
' stale rows. The _needDataRefresh flag gates that pruning so it runs once per refresh request.
' pShowList and pHideList show the grid and raise start and stop refresh notifications through
' clsNEOcGUI. When the user finishes editing a value, pCellEndEdit reads the whole grid by fixed
' row positions and raises one edit event with all values, so row order matters.
Imports System.ComponentModel

Public Class clsFormNeoCobranetBroadcast
    Implements IDisposable

    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False

    ''' <summary>
    ''' Starts True so the first pDataRefreshed call after construction prunes rows; pShowList,
    ''' pRaiseStartRefresh, pRequestItemList and an unchanged edit set it again.
    ''' </summary>
    Private _needDataRefresh As Boolean = True

    Private _selectedRow As Integer = 0

    ''' <summary>
    ''' Value of the cell as it was when editing started; pCellEndEdit compares it with the new
    ''' value to decide whether to raise an edit event.
    ''' </summary>
    Private _oldCellVal As Object = Nothing

    ''' <summary>
    ''' Hold the grid's sort state: ID ascending after construction, then whatever the grid reports
    ''' each time pClearList runs.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object

    Private _showItemKey As String = String.Empty
    ''' <summary>
    ''' Selects the row layout that pCellEndEdit expects and the value range of the AES67 stream ID
    ''' cell; pShowList clears the list when this changes.
    ''' </summary>
    Private _isMaster As Boolean = False
    Private _isNeoPlus As Boolean = False

    Private _nSrcs As UInt16 = 0

#Region "/* CONSTANTS */"

    ''' <summary>
    ''' Each value is both a column index and, through CStr, the column name ("0" to "3") given to
    ''' Columns.Add.
    ''' </summary>
    Private Enum COLS
        ID = 0
        PARAMETER
        VALUE
        FILL
    End Enum

#End Region '/* CONSTANTS */


#Region "Constructor and destructor"

    ''' <summary>
    ''' Builds the grid as a borderless child form that fills its container, defines the four
    ''' columns and inserts the add row before any data row exists.
    ''' </summary>
    Public Sub New()
        frmDatagrid = New clsFrmDatagridTemplate() With {
            .TopLevel = False,
            .Dock = DockStyle.Fill
            }
        frmDatagrid.Hide()
        frmDatagrid.lblTopBarTitle.Text = String.Empty
        frmDatagrid.pnlTopBar.Height = 25

        With (frmDatagrid.dgvShowInfo)
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders

            .MultiSelect = False

            .AllowUserToResizeColumns = True

            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Dim c As DataGridViewColumn
            'COLUMNAS:
            '0: Device (original) Id:
            .Columns.Add(CStr(COLS.ID), My.Resources.StringResources.Id)
            c = .Columns(COLS.ID)
            With c
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' The ID column stays hidden but is still the key for matching rows, pruning and
                ' sorting.
                .Visible = False
            End With 'c
            '1: Device Parameter:
            .Columns.Add(CStr(COLS.PARAMETER), My.Resources.StringResources.Parametro)
            c = .Columns(COLS.PARAMETER)
            With c
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 250
                .FillWeight = 250
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With 'c
            '2: Device Value:
            .Columns.Add(CStr(COLS.VALUE), My.Resources.StringResources.Valor)
            c = .Columns(COLS.VALUE)
            With c
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 175
                .FillWeight = 175
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With 'c
            '3: OneLine
            .Columns.Add(CStr(COLS.FILL), "")
            .Columns(COLS.FILL).ReadOnly = True
            ' The last column absorbs the remaining width, so the three fixed-width columns keep
            ' their size when the container is resized.
            .Columns(COLS.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(COLS.FILL).SortMode = DataGridViewColumnSortMode.NotSortable

            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = SortOrder.Ascending
        End With 'frmDatagrid.dgvShowInfo

        ' The add row must be added here, before any data, because pDataRefreshed, pShowList and
        ' pSortCompare all treat row index 0 as this row.
        pAddRowAdd()

        ' Double-click starts editing; begin and end edit handlers bracket each edit so the old
        ' value can be compared with the new one.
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
    ''' Only the managed path does anything: the flag is set and the embedded form is disposed once,
    ''' so repeated Dispose calls are harmless.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True
                frmDatagrid.Dispose()
            End If
        End If
    End Sub

#End Region 'Constructor and destructor

#Region "Data refresh"

    Public Function fbNeedDataRefresh() As Boolean

        Return _needDataRefresh

    End Function 'fbNeedDataRefresh

    ''' <summary>
    ''' idCol is a Visual Basic Collection looked up by key, so it must be keyed by ID strings; rows
    ''' whose ID is not a key are removed. Example: rows add, 5, 7 and idCol keyed "5" leave rows
    ''' add and 5.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)

        If _needDataRefresh Then

            _needDataRefresh = False

            If (Not (idCol Is Nothing)) Then

                If idCol.Count > 0 Then

                    ' Walking from the last row down means removing a row does not shift the
                    ' indices still to be visited.
                    For i = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        ' Index 0 is the add row, whose ID is empty and must not be converted or
                        ' removed.
                        If (frmDatagrid.dgvShowInfo.Rows(i).Index > 0) Then
                            ' The stored ID goes through CInt before ToString so that, for
                            ' example, a cell value "05" is looked up as key "5".
                            If Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value).ToString) Then
                                frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(i))
                            End If
                        End If
                    Next i

                Else

                    ' An empty or missing ID collection is taken as "no rows": everything but the
                    ' add row is cleared.
                    pClearList()

                End If

            Else

                pClearList()

            End If 'Not (idCol Is Nothing)

        End If '_needDataRefresh

    End Sub 'pDataRefreshed

    Public Sub pNeedDataRefresh()

        _needDataRefresh = True

    End Sub

    ''' <summary>
    ''' Inserts or updates one row keyed by id. The editor type of the value cell is fixed when the
    ''' row is first created, so a later call for the same ID with a different param keeps the
    ''' original cell type.
    ''' </summary>
    Public Sub pAddCnBroadcastListEntry(ByVal id As String, ByVal param As String, ByVal value As String, ByVal comment As String)

        Dim row As DataGridViewRow = Nothing
        Dim add As Boolean = True

        For Each r As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If (r.Cells(COLS.ID).Value = id) Then
                row = r
                add = False
                Exit For
            End If
        Next r

        If (add) Then

            row = New DataGridViewRow
            row.CreateCells(frmDatagrid.dgvShowInfo)

            ' The editor is chosen by comparing param with localized resource strings, so the
            ' caller must pass exactly those texts.
            If param = My.Resources.StringResources.BundleDeTransmision Then
                row.Cells(COLS.VALUE) = New NumericUpDownCell(1, UInt16.MaxValue, 0, 1, 1, "")
            ElseIf param = My.Resources.StringResources.AES67IdStreamTransmision Then
                ' Master and non-master differ only in the first argument given to the AES67
                ' stream ID cell.
                If _isMaster Then
                    row.Cells(COLS.VALUE) = New NumericUpDownCell(1, Byte.MaxValue, 0, 1, 1, "")
                Else
                    row.Cells(COLS.VALUE) = New NumericUpDownCell(0, Byte.MaxValue, 0, 1, 1, "")
                End If
            ElseIf param = My.Resources.StringResources.DifusionDeFuentesLocales Then
                row.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_COBRANET_BROADCAST, 0)
            ElseIf param = My.Resources.StringResources.ModoPrivado Then
                row.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_ENABLE_DISABLE, 0)
            Else
                row.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_ENABLE_DISABLE, 0)
            End If
        End If

        With row
            .Cells(COLS.ID).Value = id
            .Cells(COLS.PARAMETER).Value = param

            ' The value is written only when it differs from what the cell already holds.
            If .Cells(COLS.VALUE).Value <> value Then
                .Cells(COLS.VALUE).Value = value

            End If
            ' For a non-master device, the AES67 stream ID and bundle rows show a fixed resource
            ' text in the comment column, with " - " and the comment appended when there is one.
            ' Example: comment "X" gives that text followed by " - X".
            If Not _isMaster And (param = My.Resources.StringResources.AES67IdStreamTransmision OrElse param = My.Resources.StringResources.BundleDeTransmision) Then

                If comment <> String.Empty Then
                    comment = " - " & comment
                End If

                row.Cells(COLS.FILL).Value = My.Resources.StringResources.AES67IdStreamTransValorDesahabilita & comment
            Else
                .Cells(COLS.FILL).Value = comment
            End If
        End With 'row

        ' New rows are appended in call order, which fixes the row positions pCellEndEdit reads
        ' later.
        If add Then
            frmDatagrid.dgvShowInfo.Rows.Add(row)
        End If

    End Sub

    ''' <summary>
    ''' Prepares and shows the grid for one device key and starts a refresh. Editing is disabled
    ''' when system control is inactive or the current tree node is a backup node.
    ''' </summary>
    Public Sub pShowList(ByVal devKey As String, ByVal isMaster As Boolean, ByVal isNeoPlus As Boolean)
        Dim dgv As clsDoubleBufferedDatagrid = frmDatagrid.dgvShowInfo
        dgv.ReadOnly = (Not General.Sistema.SysStatus.SysCtrlActive) Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup

        _showItemKey = devKey
        _isNeoPlus = isNeoPlus
        ' Master and non-master lists use different row layouts, so existing rows are dropped
        ' before switching.
        If _isMaster <> isMaster Then
            pClearList()
            _isMaster = isMaster
        End If

        If isNeoPlus Then
            frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.AES67Transmision
        Else
            frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.CobranetDifusion
        End If
        ' The add row stays in the grid for indexing but is never shown.
        dgv.Rows(0).Visible = False
        dgv.Columns(COLS.ID).ReadOnly = True
        dgv.Columns(COLS.PARAMETER).ReadOnly = True
        dgv.Columns(COLS.VALUE).ReadOnly = False
        dgv.Columns(COLS.FILL).ReadOnly = True

        frmDatagrid.Show()

        ' Marks a refresh as pending before the start notification, so the next pDataRefreshed
        ' call prunes rows.
        pNeedDataRefresh()

        frmDatagrid.dgvShowInfo.ClearSelection()
        pRaiseStartRefresh()

    End Sub 'pShowList

    Public Sub pHideList()

        frmDatagrid.Hide()

        pRaiseStopRefresh()

    End Sub 'pHideList

    Public Sub pClearList()
        'dejar solo la fila "añadir"
        ' The current cell is let go first: Mono moves it row by row onto the hidden add row and keeps a
        ' cell no longer in the grid, which the next click fails on.
        frmDatagrid.dgvShowInfo.CurrentCell = Nothing
        ' Removing from the end leaves only index 0, the add row, when the loop stops at a count
        ' of 1.
        While (frmDatagrid.dgvShowInfo.Rows.Count > 1)
            frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        End While
        ' Records whatever sort state the grid reports after clearing.
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder

    End Sub 'pClearList

    Public Function fbIsVisible() As Boolean

        Return frmDatagrid.Visible

    End Function 'fbIsVisible

    ''' <summary>
    ''' Lets callers know whether a cell editor is currently open in the grid.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean

        Return frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode

    End Function 'fbIsInEditMode

    Public Function fsGetShowItemKey() As String

        Return _showItemKey

    End Function 'fsGetShowItemKey

#End Region 'Data refresh

    ''' <summary>
    ''' The status text depends on the project-wide NeoPlus setting, not on the isNeoPlus value
    ''' given to pShowList.
    ''' </summary>
    Private Sub pRaiseStartRefresh()

        _needDataRefresh = True

        If General.Sistema.isNeoPlusProject Then
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionAES67)
        Else
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionCobranet)
        End If

    End Sub 'pRaiseStartRefresh

    Private Sub pRaiseStopRefresh()

        clsNEOcGUI.raiseCobranetStopRefresh()

    End Sub 'pRaiseStopRefresh

    ''' <summary>
    ''' Same effect as pRaiseStartRefresh: sets the refresh flag and raises the start notification
    ''' with the project-dependent text.
    ''' </summary>
    Private Sub pRequestItemList()

        pNeedDataRefresh()

        If General.Sistema.isNeoPlusProject Then
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionAES67)
        Else
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionCobranet)
        End If

    End Sub

#Region "DataGridView methods"

    ''' <summary>
    ''' Builds the add row with empty, read-only ID, parameter and value cells, colors it with the
    ''' add-row color and tells the form that it exists.
    ''' </summary>
    Private Sub pAddRowAdd()

        'A NEW ROW ADD:
        Dim rowAdd As New DataGridViewRow
        rowAdd.CreateCells(frmDatagrid.dgvShowInfo)
        rowAdd.Cells(COLS.ID).Value = String.Empty
        rowAdd.Cells(COLS.ID).ReadOnly = True
        rowAdd.Cells(COLS.PARAMETER).Value = String.Empty
        rowAdd.Cells(COLS.PARAMETER).ReadOnly = True
        rowAdd.Cells(COLS.VALUE).Value = String.Empty
        rowAdd.Cells(COLS.VALUE).ReadOnly = True

        rowAdd.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD

        frmDatagrid.dgvShowInfo.Rows.Add(rowAdd)
        frmDatagrid.rowAddPresent = True

    End Sub 'pAddRowAdd

    ''' <summary>
    ''' RowIndex -1 is the column header; any other double-click opens the current cell's editor
    ''' with its contents selected.
    ''' </summary>
    Private Sub pEditCell(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        If e.RowIndex <> -1 Then
            frmDatagrid.dgvShowInfo.BeginEdit(True)

        End If

    End Sub 'pEditCell

    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As Windows.Forms.DataGridViewCellCancelEventArgs)


        _oldCellVal = frmDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value

    End Sub 'pCellBeginEdit

    ''' <summary>
    ''' When a value cell changes, the whole grid is sent as one event by fixed row positions.
    ''' Master rows 1 to 3 are common values; with NeoPlus, rows 4 and 5 are source configuration
    ''' and group size, and sources start at row 6, otherwise at row 4. Non-master layouts are
    ''' shifted up by one row, and Nothing is sent in the first value slot.
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        Dim val As Object = frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        Dim fuentes() As String = {}

        Dim fuentesConfig As String = String.Empty
        Dim grpSize As String = String.Empty

        ' An unchanged value raises nothing and only sets the refresh flag again.
        If _oldCellVal <> val Then

            ' Only edits in the value column are sent; edits elsewhere are ignored.
            If e.ColumnIndex = COLS.VALUE Then
                Dim startIndex As Integer
                If _isMaster Then
                    'administrador
                    If _isNeoPlus Then
                        startIndex = 6
                        ' Rows 4 and 5 are read only in the master NeoPlus layout; in every other
                        ' layout both strings stay empty.
                        fuentesConfig = frmDatagrid.dgvShowInfo.Rows(4).Cells(COLS.VALUE).Value
                        grpSize = frmDatagrid.dgvShowInfo.Rows(5).Cells(COLS.VALUE).Value
                    Else
                        startIndex = 4
                    End If

                    ' With no rows past the fixed parameters, Nothing is sent instead of a source
                    ' array.
                    If frmDatagrid.dgvShowInfo.Rows.Count > startIndex Then
                        'bundle, dispositivos mute, dispositivos solo
                        For i = startIndex To frmDatagrid.dgvShowInfo.Rows.Count - 1
                            ' The array grows by one per row; example: master, not NeoPlus, 6 rows
                            ' gives startIndex 4 and sources from rows 4 and 5, length 2.
                            ReDim Preserve fuentes(i - startIndex)
                            fuentes(i - startIndex) = frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.VALUE).Value
                        Next i

                        ' Argument order differs from row order: row 1, then row 3, then row 2.
                        clsNEOcGUI.raiseCobranetEditBroadcastValue(_showItemKey,
                                                                   frmDatagrid.dgvShowInfo.Rows(1).Cells(COLS.VALUE).Value,
                                                                   frmDatagrid.dgvShowInfo.Rows(3).Cells(COLS.VALUE).Value,
                                                                   frmDatagrid.dgvShowInfo.Rows(2).Cells(COLS.VALUE).Value,
                                                                   fuentes,
                                                                   fuentesConfig, grpSize)

                    Else
                        'no fuentes disponibles:
                        clsNEOcGUI.raiseCobranetEditBroadcastValue(_showItemKey,
                                                                   frmDatagrid.dgvShowInfo.Rows(1).Cells(COLS.VALUE).Value,
                                                                   frmDatagrid.dgvShowInfo.Rows(3).Cells(COLS.VALUE).Value,
                                                                   frmDatagrid.dgvShowInfo.Rows(2).Cells(COLS.VALUE).Value, Nothing,
                                                                   fuentesConfig, grpSize)
                    End If

                Else
                    'parámetros comunes:
                    If _isNeoPlus Then
                        'envio de canales aes67: no hay bundle:
                        startIndex = 5
                        fuentesConfig = frmDatagrid.dgvShowInfo.Rows(3).Cells(COLS.VALUE).Value
                        grpSize = frmDatagrid.dgvShowInfo.Rows(4).Cells(COLS.VALUE).Value
                    Else
                        startIndex = 3
                    End If

                    If frmDatagrid.dgvShowInfo.Rows.Count > startIndex Then
                        'fuentes configuradas para transmitir
                        For i = startIndex To frmDatagrid.dgvShowInfo.Rows.Count - 1
                            ReDim Preserve fuentes(i - startIndex)
                            fuentes(i - startIndex) = frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.VALUE).Value
                        Next i

                        ' For non-master, the value slots get Nothing, row 2, then row 1.
                        clsNEOcGUI.raiseCobranetEditBroadcastValue(_showItemKey,
                                                                   Nothing,
                                                                   frmDatagrid.dgvShowInfo.Rows(2).Cells(COLS.VALUE).Value,
                                                                   frmDatagrid.dgvShowInfo.Rows(1).Cells(COLS.VALUE).Value,
                                                                   fuentes,
                                                                   fuentesConfig, grpSize)
                    Else
                        'no fuentes configuradas para transmitir
                        clsNEOcGUI.raiseCobranetEditBroadcastValue(_showItemKey,
                                                                   Nothing,
                                                                   frmDatagrid.dgvShowInfo.Rows(2).Cells(COLS.VALUE).Value,
                                                                   frmDatagrid.dgvShowInfo.Rows(1).Cells(COLS.VALUE).Value, Nothing,
                                                                   fuentesConfig, grpSize)
                    End If
                End If
            End If
        Else
            _needDataRefresh = True
        End If

    End Sub 'pCellEndEdit

    ''' <summary>
    ''' Any comparison involving row 0, the add row, is marked handled and left at the default
    ''' result of 0, that is, equal.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)

        'siempre ordenamos por ID:
        If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then

            'no movemos la fila de añadir
            e.Handled = True

        Else

            ' Sorts IDs by number rather than text; example: "10" and "9" convert to 10 and 9, so
            ' 10 sorts after 9, unlike a text compare. Other columns fall through to the grid's
            ' default comparison.
            If e.Column.Index = COLS.ID Then

                'convertimos los valores a numero y los comparamos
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
        End If

    End Sub 'pSortCompare

#End Region 'DataGridView methods

End Class

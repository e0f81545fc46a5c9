' Wraps a hidden child datagrid form that lists device parameters with hidden ID, name, value,
' action button and filler columns, and passes user edits and button clicks to clsNEOcGUI as
' events. pShowList clears the grid and stores the filter and device key. It then works out
' read-only mode, shows the form and raises a start-refresh event. Rows then arrive through
' pAddNeoInfoEntry, and pDataRefreshed prunes rows whose IDs were not reported, but only while
' _needDataRefresh is set. Edits are tracked by capturing a cell's value at begin-edit and
' comparing it at end-edit, and a change to any of the three screensaver rows sends all three
' values together.
Option Explicit On
Option Infer Off

Imports System.ComponentModel


Public Class clsFormNEOadvanced
    Implements IDisposable

    ''' <summary>
    ''' Declared WithEvents so DataGridView1_CellClick can handle the form's evDgvShowInfoCellClick
    ''' event.
    ''' </summary>
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False

    ''' <summary>
    ''' Starts True so the first pDataRefreshed call after construction prunes or clears the grid.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    ''' <summary>
    ''' Set in pCellBeginEdit and compared in pCellEndEdit to decide whether an edit changed
    ''' anything.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object

    ''' <summary>
    ''' Values double as column indexes, so their order must match the order in which New adds the
    ''' columns; ACTION = 3 is the button column, which is added fourth.
    ''' </summary>
    Private Enum COLS
        ID = 0
        PARAM_NAME
        PARAM_VALUE
        ACTION
        FILL
    End Enum


    Private ACTION_LOAD As String = My.Resources.StringResources.Cargar

    Public Enum FILTERS
        ADVANCED
        MANUFACTURER
    End Enum

    Private _filter As FILTERS = FILTERS.ADVANCED


    ''' <summary>
    ''' Sent with every action and edit event; pShowList sets it to empty when no key is given.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty

    ''' <summary>
    ''' Decided in pShowList and applied per row in pAddNeoInfoEntry to the parameters that may be
    ''' edited.
    ''' </summary>
    Private _readonly As Boolean = False

    ''' <summary>
    ''' Builds the grid form as an embeddable control that is not top level and fills its parent,
    ''' and keeps it hidden until pShowList.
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

            ' Each column's name is its enum value as a string, e.g. "0" for ID; the ID column is
            ' hidden but drives sorting and row lookups.
            .Columns.Add(CType(COLS.ID, String), My.Resources.StringResources.Id)
            With .Columns.Item(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 40
                .FillWeight = 40.0F
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = False
            End With

            .Columns.Add(CType(COLS.PARAM_NAME, String), My.Resources.StringResources.Parametro)
            With .Columns.Item(COLS.PARAM_NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 400
                .FillWeight = 400.0F
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            .Columns.Add(CType(COLS.PARAM_VALUE, String), My.Resources.StringResources.Valor)
            With .Columns.Item(COLS.PARAM_VALUE)

                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 400

                .FillWeight = 400.0F
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            'nueva versión dgv.
            Dim btnColumn1 As New DataGridViewButtonColumn
            ' Added fourth so it lands at index COLS.ACTION; the column text is empty, so each
            ' button shows its cell value as set by pAddNeoInfoEntry.
            btnColumn1.SortMode = DataGridViewColumnSortMode.NotSortable
            btnColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            btnColumn1.HeaderText = String.Empty

            btnColumn1.Text = String.Empty
            btnColumn1.ReadOnly = True
            btnColumn1.DataPropertyName = "btn1.DataPropertyName"
            btnColumn1.Name = "btnAccion"
            btnColumn1.Width = 80

            btnColumn1.DefaultCellStyle.ForeColor = Color.Black
            btnColumn1.DefaultCellStyle.SelectionForeColor = Color.Black
            btnColumn1.DefaultCellStyle.BackColor = Color.White
            btnColumn1.DefaultCellStyle.SelectionBackColor = Color.WhiteSmoke
            .Columns.Add(btnColumn1)

            ' The other columns use AutoSizeMode None, so this read-only filler column takes the
            ' remaining width.
            .Columns.Add(CType(COLS.FILL, String), String.Empty)
            .Columns.Item(COLS.FILL).ReadOnly = True
            .Columns.Item(COLS.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns.Item(COLS.FILL).SortMode = DataGridViewColumnSortMode.NotSortable


            ' The initial sort is by ID, ascending.
            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = SortOrder.Ascending

        End With

        ' Double-click starts editing, and begin/end edit bracket the change check; SortCompare
        ' gives the ID column numeric ordering.
        AddHandler frmDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit      'para identificar el antvalor antes de cambiarlo y trazar el cambio de valor.
        AddHandler frmDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare          'Controla el modo en el que se ordena el dgv.

        frmDatagrid.Hide()

    End Sub


    ''' <summary>
    ''' Sets the refresh flag before raising the event so that the following pDataRefreshed prunes
    ''' stale rows.
    ''' </summary>
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseNeoAdvancedStartRefresh(waitTxt:=My.Resources.StringResources.ActualizandoInfoEquipo)
    End Sub
    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseNeoAdvancedStopRefresh()
    End Sub


    ''' <summary>
    ''' Has the same effect as pRaiseStartRefresh, setting the flag and raising the same start
    ''' event.
    ''' </summary>
    Private Sub pRequestItemList()
        Call Me.pNeedDataRefresh()
        clsNEOcGUI.raiseNeoAdvancedStartRefresh(waitTxt:=My.Resources.StringResources.ActualizandoInfoEquipo)
    End Sub

    ''' <summary>
    ''' Only clicks in the action column with a non-empty button label raise DoAction, which
    ''' receives the row's ID, current value, label and the device key.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles frmDatagrid.evDgvShowInfoCellClick     'Controlador de los botones del dgv.

        'recogemos los datos que necesitemos de la fila seleccionada

        On Error Resume Next

        If e.ColumnIndex = COLS.ACTION Then
            Dim row As DataGridViewRow = Me.frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
            If row.Cells(COLS.ACTION).Value IsNot Nothing Then
                If row.Cells(COLS.ACTION).Value <> String.Empty Then
                    'mandamos la informacion al controlador
                    clsNEOcGUI.raiseNeoAdvancedDoAction(CStr(row.Cells(COLS.ID).Value), CStr(row.Cells(COLS.PARAM_VALUE).Value), CStr(row.Cells(COLS.ACTION).Value), _showDeviceKey)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' A row index of -1 means a header, which is ignored; BeginEdit(True) selects the whole cell
    ''' content.
    ''' </summary>
    Private Sub pEditCell(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If (e.RowIndex <> -1) Then
            Call frmDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub
    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        _oldCellVal = frmDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value 'lo necesitamos para un cambio de valor de screensaver
    End Sub

    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)  'notifica el cambio de valor.

        Dim row As DataGridViewRow = Me.frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim newCellVal As Object = row.Cells(e.ColumnIndex).Value


        ' Only changes in the value column are reported. Comparison is late-bound on Object
        ' values, so an edit from "5" back to "5" raises nothing.
        If (_oldCellVal <> newCellVal) AndAlso e.ColumnIndex = COLS.PARAM_VALUE Then
            If row.Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_ENABLE _
                        Or row.Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_HIGH _
                        Or row.Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_LOW Then

                Dim enabledTime As String = String.Empty
                Dim inactiveTimeHIGH As String = String.Empty
                Dim inactiveTimeLOW As String = String.Empty

                'si uno de los 3 valores ha cambiado acumulamos los valores de las 3 filas y notificamos del cambio.
                Dim j As Integer = 0
                ' Collects the three screensaver values in one pass; j counts rows found and stops
                ' the loop at three, and a missing row leaves its value as an empty string.
                For i As Integer = 0 To frmDatagrid.dgvShowInfo.RowCount - 1
                    If frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_ENABLE Then
                        enabledTime = CStr(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.PARAM_VALUE).Value)
                        j = j + 1
                    End If
                    If frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_HIGH Then
                        inactiveTimeHIGH = CStr(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.PARAM_VALUE).Value)
                        j = j + 1
                    End If
                    If frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value = ADVANCED_PARAMS.SCREENSAVER_LOW Then
                        inactiveTimeLOW = CStr(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.PARAM_VALUE).Value)
                        j = j + 1
                    End If
                    If j = 3 Then Exit For
                Next
                'notificamos
                clsNEOcGUI.raiseScreensaverEditValue(enabledTime, inactiveTimeHIGH, inactiveTimeLOW)
            Else
                ' Non-screensaver parameters are reported one at a time with the device key.
                clsNEOcGUI.raiseNeoAdvancedEditParameter(CStr(row.Cells(COLS.ID).Value), CStr(row.Cells(COLS.PARAM_VALUE).Value), _showDeviceKey)  'notifica el cambio de valor.

            End If    'notifica el cambio de valor.
        End If  'end If _oldCellVal <> newCellVal
    End Sub

    ''' <summary>
    ''' Compares IDs as integers so "10" sorts after "9" instead of after "1"; other columns are
    ''' left to the default comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        If (e.Column.Index = COLS.ID) Then
            Dim l1 As Integer = CInt(frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value)
            Dim l2 As Integer = CInt(frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value)

            If (l1 > l2) Then
                e.SortResult = 1
            ElseIf (l2 > l1) Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            e.Handled = True
        End If
    End Sub


    'To manage the Advanced list / Datagrid
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Acts only once per refresh cycle because it clears the flag first. A Nothing or empty
    ''' collection clears every row; otherwise rows whose ID is not a key in idCol are removed.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)

        If _needDataRefresh Then
            _needDataRefresh = False

            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    ' Walks backwards so removing a row does not shift the indexes still to be
                    ' visited.
                    For i As Integer = (frmDatagrid.dgvShowInfo.Rows.Count - 1) To 0 Step -1
                        ' The ID is normalised through CInt, so a cell holding "07" is looked up
                        ' as key "7".
                        If Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows.Item(i).Cells(COLS.ID).Value).ToString) Then
                            frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows.Item(i))
                        End If
                    Next

                Else
                    Call pClearList()
                End If
            Else
                Call pClearList()
            End If

        End If


    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Updates the row whose ID equals id, or builds a new one. Existing rows keep their cell
    ''' types; only new rows get editor cells.
    ''' </summary>
    Public Sub pAddNeoInfoEntry(id As String, paramName As String, paramValue As String, action As String)  'NEO ADVANCED
        'así actualizamos la información mostrada.
        Dim rowFound As DataGridViewRow = Nothing
        Dim newRowOption As Boolean = True
        For Each item As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If item.Cells(COLS.ID).Value = id Then
                'encontrado
                rowFound = item
                newRowOption = False
                Exit For
            End If
        Next

        If newRowOption = True Then
            'agregar nuevo.
            rowFound = New DataGridViewRow
            rowFound.CreateCells(frmDatagrid.dgvShowInfo)

            ' New rows get special editor cells: combo cells for IDs 0, 1, 3, 4, 5, 6, 11, 12 and
            ' 13, and numeric up-down cells with a "%" suffix for 7 and 8. Any other ID keeps the
            ' default text cell.
            Select Case id
                Case 0
                    rowFound.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_RESET_ETHERNET_CONFIG, 0)
                Case 1
                    rowFound.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SAMPLE_RATE, 0)
                Case 3
                    rowFound.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)
                Case 5
                    rowFound.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)
                Case 4
                    rowFound.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)
                Case 6
                    rowFound.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)
                Case 7
                    rowFound.Cells(COLS.PARAM_VALUE) = New NumericUpDownCell(50, 100, 0, 1, 100, "%")
                Case 8
                    rowFound.Cells(COLS.PARAM_VALUE) = New NumericUpDownCell(10, 100, 0, 1, 100, "%")
                Case 11
                    rowFound.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_ZALROVIO_BUS_MODE, 0)
                Case 12
                    rowFound.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)
                Case 13
                    rowFound.Cells(COLS.PARAM_VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_YES_NO, 0)
            End Select

        End If    'End If newRowOption = True Then

        If Not rowFound Is Nothing Then
            ' Nothing is turned into an empty string, so cells never hold Nothing and an empty
            ' action shows a blank button that CellClick ignores.
            If action Is Nothing Then action = String.Empty
            If paramValue Is Nothing Then paramValue = String.Empty
            'update current info.
            With rowFound
                .Cells(COLS.ID).Value = id
                .Cells(COLS.PARAM_NAME).Value = paramName
                .Cells(COLS.PARAM_VALUE).Value = paramValue

                If action = String.Empty Then
                    .Cells(COLS.ACTION).Value = ""
                Else
                    .Cells(COLS.ACTION).Value = action
                End If

                ' ID 10 falls to no custom case, so its value cell is a plain text box, which
                ' DirectCast needs; input there is capped at 8 characters.
                If CDbl(id) = 10 Then
                    DirectCast(.Cells(COLS.PARAM_VALUE), DataGridViewTextBoxCell).MaxInputLength = 8
                End If

                ' These IDs follow _readonly, and ID 0 is always editable. Any other ID, e.g. 2 or
                ' 9, is always read-only.
                If CDbl(id) = 10 _
                 OrElse CDbl(id) = 1 _
                 OrElse CDbl(id) = 3 _
                 OrElse CDbl(id) = 4 _
                 OrElse CDbl(id) = 6 _
                 OrElse CDbl(id) = 7 _
                 OrElse CDbl(id) = 8 _
                 OrElse CDbl(id) = 5 _
                 OrElse CDbl(id) = 11 _
                 OrElse CDbl(id) = 12 _
                 OrElse CDbl(id) = 13 Then

                    .Cells(COLS.PARAM_VALUE).ReadOnly = _readonly
                ElseIf CDbl(id) = 0 Then
                    .Cells(COLS.PARAM_VALUE).ReadOnly = False
                Else
                    .Cells(COLS.PARAM_VALUE).ReadOnly = True
                End If
                .Cells(COLS.FILL).Value = String.Empty

            End With

            ' A new row is added only after all its cells are filled, so the grid never shows it
            ' half-filled.
            If newRowOption = True Then
                'si la row es nueva. la añadimos.
                frmDatagrid.dgvShowInfo.Rows.Add(rowFound)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Resets the grid for a new device or filter and then starts a refresh cycle; the caller is
    ''' expected to feed rows and then call pDataRefreshed.
    ''' </summary>
    Public Sub pShowList(filter As FILTERS, Optional devKey As String = Nothing)

        With frmDatagrid.dgvShowInfo
            Call pClearList()
            If devKey Is Nothing Then
                _showDeviceKey = String.Empty
            Else
                _showDeviceKey = devKey
            End If

            _filter = filter
            Select Case _filter
                Case FILTERS.ADVANCED
                    frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ConfiguracionAvanzada 'Traducción en vez de en duro.
                Case FILTERS.MANUFACTURER
                    frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ConfiguracionFabricante 'Traducción en vez de en duro.
            End Select


            ' Rows are editable only when system control is active and the selected tree node is
            ' not a neo backup; And evaluates both sides.
            If General.Sistema.SysStatus.SysCtrlActive = True And mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup = False Then
                _readonly = False
            Else
                _readonly = True
            End If
            ' The value column stays writable at column level so that per-cell ReadOnly set in
            ' pAddNeoInfoEntry decides which values can be edited.
            .Columns.Item(COLS.ID).ReadOnly = True
            .Columns.Item(COLS.PARAM_NAME).ReadOnly = True
            .Columns.Item(COLS.PARAM_VALUE).ReadOnly = False
            .Columns.Item(COLS.ACTION).ReadOnly = True
            .Columns.Item(COLS.FILL).ReadOnly = True

            frmDatagrid.Show()
            ' Selection is cleared so no row is highlighted until the user picks one.
            Call pNeedDataRefresh()
            frmDatagrid.dgvShowInfo.ClearSelection()
        End With

        'request item list
        Call pRaiseStartRefresh()

    End Sub

    ''' <summary>
    ''' Hides the grid and signals the controller to stop refreshing.
    ''' </summary>
    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub


    ''' <summary>
    ''' Removes all rows and records the grid's current sort column and order.
    ''' </summary>
    Public Sub pClearList()
        frmDatagrid.dgvShowInfoRowsClear()
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function

    ''' <summary>
    ''' True while a cell editor is open, e.g. during a combo or numeric edit.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        Return frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    Public Function foWhichFilter() As FILTERS
        Return _filter
    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    'van de dispose()

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the explicit Dispose path disposes the form and sets _disposed, so repeated calls
    ''' dispose it once.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Me._disposed = False Then
            If disposing Then
                Me._disposed = True
                frmDatagrid.Dispose()
            End If
        End If
    End Sub

End Class

' Shows one device's serial-port parameters as rows in a hosted grid form and passes the user's
' edits and button actions back out through clsNEOcGUI events. pShowList clears the grid, records
' the device key and raises a start-refresh event; callers then feed rows through pAddNeoInfoEntry
' and prune stale ones with pDataRefreshed. The _needDataRefresh flag makes pDataRefreshed act
' only once per refresh request. Edits are tracked from CellBeginEdit to CellEndEdit, which then
' sends the whole parameter group of that port.
#Region "IMPORTS"


Imports System.Windows.Forms

Imports NEOc.mdlNeoSerialPorts
#End Region 'IMPORTS

Public Class clsFormNEOserialPorts
    Implements IDisposable


#Region "DEFINICIONES"

    ''' <summary>
    ''' Columns are added to the grid in this same order, so each member's value is also its column
    ''' index; the button column added fourth lands at index 3, which is ACTION.
    ''' </summary>
    Private Enum COLS
        ID = 0
        NAME
        VALUE
        ACTION
        FILL
    End Enum


#End Region 'DEFINICIONES


#Region "ATRIBUTOS"

    ''' <summary>
    ''' Hosted as a docked child control, not a separate window, and kept hidden until pShowList.
    ''' </summary>
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean
    ''' <summary>
    ''' Starts True so that the first pDataRefreshed call after construction is not skipped.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer
    ''' <summary>
    ''' Cell value captured when editing starts; pCellEndEdit compares against it to skip edits that
    ''' changed nothing.
    ''' </summary>
    Private _oldCellVal As Object
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object

    Private ACTION_LOAD As String = My.Resources.StringResources.Cargar

    ''' <summary>
    ''' Device key of the list now shown; it is empty when pShowList got no key, and it is sent with
    ''' every action event.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty

#End Region 'ATRIBUTOS


#Region "CONSTRUCTOR Y DESTRUCTOR"

    ''' <summary>
    ''' Builds the hidden grid form and its five columns, then attaches the edit, sort and selection
    ''' handlers; nothing is shown until pShowList.
    ''' </summary>
    Sub New()
        'Acá crea typedgrid
        frmDatagrid = New clsFrmDatagridTemplate
        With frmDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()

            .lblTopBarTitle.Text = My.Resources.StringResources.PuertosSerie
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

                ''Acá agrega columnas y set size mode...size y otas propiedades
                .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
                With .Columns(COLS.ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 40
                    .FillWeight = 40
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Visible = False
                End With


                .Columns.Add(COLS.NAME, My.Resources.StringResources.Parametro)
                With .Columns(COLS.NAME)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 400
                    .FillWeight = 400
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                .Columns.Add(COLS.VALUE, My.Resources.StringResources.Valor)

                With .Columns(COLS.VALUE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 400
                    .FillWeight = 400
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With


                Dim okbtn As DataGridViewButtonColumn = New DataGridViewButtonColumn()
                With okbtn
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .HeaderText = ""
                    .Text = String.Empty
                    .ReadOnly = True
                    .DataPropertyName = "btn1.DataPropertyName"
                    .Name = "btnAccion"
                    .Width = 80
                    .DefaultCellStyle.ForeColor = Color.Black
                    .DefaultCellStyle.SelectionForeColor = Color.Black
                    .DefaultCellStyle.BackColor = Color.White
                    .DefaultCellStyle.SelectionBackColor = Color.WhiteSmoke

                End With
                .Columns.Add(okbtn)
                .Columns(COLS.ACTION).Visible = False


                .Columns.Add(COLS.FILL, String.Empty)
                .Columns(COLS.FILL).ReadOnly = True
                .Columns(COLS.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Columns(COLS.FILL).SortMode = DataGridViewColumnSortMode.NotSortable


                ' Default sort state is ascending by ID; pClearList later overwrites it with the
                ' grid's actual sort state.
                _sortingColumn = .Columns(COLS.ID)
                _sortDirection = SortOrder.Ascending
            End With

            AddHandler frmDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler frmDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            AddHandler frmDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
            AddHandler frmDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare
            ' With this handler any selection is cleared at once, so no row stays highlighted
            ' despite FullRowSelect.
            AddHandler frmDatagrid.dgvShowInfo.SelectionChanged, AddressOf pSelectionChanged

            .Hide()
        End With
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' _disposed is set only on the disposing path, so a call with False leaves the flag unset and
    ''' disposes nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                ' Call Dispose() on other objects owned by this instance.
                ' You can reference other finalizable objects here.
                _disposed = True
                frmDatagrid.Dispose()
            End If
            ' Release unmanaged resources associated with this object here
            ' if there are any.  They must be released whether disposing 
            ' equals True or False.
            ' Note that this method can be called twice, with unpredictable
            ' results, if the caller does not call GC.SuppressFinalize().
        End If
        ' Base class has nothing to dispose.
    End Sub

#End Region 'CONSTRUCTOR Y DESTRUCTOR


#Region "METODOS PRIVADOS"

    '''---------------------------------------------------------------------------------------------------
    Private Sub pRaiseStartRefresh()
        ' Setting the flag before raising the event means that rows pushed back during the refresh
        ' are pruned by the next pDataRefreshed.
        _needDataRefresh = True
        clsNEOcGUI.raiseNeoSerialPortsStartRefresh(My.Resources.StringResources.ActualizandoInfoEquipo)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseNeoSerialPortsStopRefresh()
    End Sub

    ''' <summary>
    ''' Same effect as pRaiseStartRefresh: the refresh flag is set and then the start-refresh event
    ''' is raised.
    ''' </summary>
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raiseNeoSerialPortsStartRefresh(My.Resources.StringResources.ActualizandoInfoEquipo) 'Actualizando
    End Sub

#End Region 'METODOS PRIVADOS


#Region "PROPIEDADES"

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Ends a refresh request: removes every row whose ID is not a key in idCol, and clears the
    ''' list when idCol is Nothing or empty. Calls made without a pending request do nothing.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)

        If Not _needDataRefresh Then
            Exit Sub
        End If
        ' Cleared before any pruning, so a second call for the same request returns at once.
        _needDataRefresh = False

        If idCol Is Nothing Then
            pClearList()
            Exit Sub
        End If

        REM Si hay item lo busca, agrega si no está, actualiza si está
        If idCol.Count > 0 Then
            ' Walks backwards so that removing row i does not shift the rows not yet checked.
            ' Example: rows with IDs 1, 2, 3 and keys "1" and "3" remove only the row with ID 2.
            For i As Integer = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                ' The ID is converted to Integer and then to String so it matches the Collection's
                ' string keys; an ID cell that cannot become an Integer throws here.
                If Not idCol.Contains(CType(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value, Integer).ToString) Then
                    frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(i))
                End If
            Next
        Else
            pClearList()
        End If
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

#End Region 'PROPIEDADES


#Region "METODOS PÚBLICOS"

    ''' <summary>
    ''' Adds a row or updates one, matched by the ID cell. Existing rows only get new values and
    ''' keep their cell types; new rows get an editor cell chosen by the displayed parameter name.
    ''' </summary>
    Public Sub pAddNeoInfoEntry(ByVal id As String, ByVal paramName As String, ByVal paramValue As String, ByVal action As String)
        Dim dr As DataGridViewRow = Nothing
        Dim newRow As Boolean = True

        For Each objRow As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            ' Comparing an Object cell with a String here is late-bound, so a cell holding the
            ' number 3 matches the id "3".
            If objRow.Cells(COLS.ID).Value = id Then
                dr = objRow
                newRow = False
                Exit For
            End If
        Next

        If newRow Then
            dr = New DataGridViewRow
            dr.CreateCells(frmDatagrid.dgvShowInfo)

            ' The name must equal a port resource string, a space and a parameter resource string.
            ' For example, the PA port name plus " " plus the BaudRate string gives a combo cell
            ' built from COMBO_OPS_SERIAL_PORT_BAUDRATE_PA.
            Select Case paramName
                ' The special VCC mode is shown as a read-only checkbox.
                Case My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.VCCModoEspecial
                    dr.Cells(COLS.VALUE) = New DataGridViewCheckBoxCell
                    DirectCast(dr.Cells(COLS.VALUE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
                    dr.Cells(COLS.VALUE).ReadOnly = True

                Case My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.BaudRate
                    dr.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SERIAL_PORT_BAUDRATE_PA, 0)

                Case My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.Paridad
                    dr.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SERIAL_PORT_PARITY, 0)

                Case My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.BitsDeParada
                    dr.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SERIAL_PORT_STOPBITS, 0)

                Case My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.Modo
                    dr.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SERIAL_PORT_MODE_PA, 0)

                Case My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.BaudRate
                    dr.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SERIAL_PORT_BAUDRATE_VA, 0)

                Case My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.Paridad
                    dr.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SERIAL_PORT_PARITY, 0)

                Case My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.BitsDeParada
                    dr.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SERIAL_PORT_STOPBITS, 0)

                ' The VA mode combo is read-only, so only the VA baud rate, parity and stop bits
                ' can raise an edit event.
                Case My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.Modo
                    dr.Cells(COLS.VALUE) = New clsCustomComboBoxDGVCell(COMBO_OPS_SERIAL_PORT_MODE_VA, 0)
                    dr.Cells(COLS.VALUE).ReadOnly = True

                ' Any name not listed is dropped: the new row is disposed and never added, so
                ' unknown parameters never appear.
                Case Else
                    dr.Dispose()
                    dr = Nothing

            End Select

        End If

        ' Null action and value become empty strings, so later comparisons with String.Empty do
        ' not fail on Nothing.
        If Not dr Is Nothing Then
            If action Is Nothing Then
                action = String.Empty
            End If
            If paramValue Is Nothing Then
                paramValue = String.Empty
            End If
            With dr
                .Cells(COLS.ID).Value = id
                .Cells(COLS.NAME).Value = paramName
                .Cells(COLS.VALUE).Value = paramValue
                If action = String.Empty Then
                    .Cells(COLS.ACTION).Value = ""
                Else
                    .Cells(COLS.ACTION).Value = action
                End If
                .Cells(COLS.FILL).Value = String.Empty
            End With

            ' Existing rows are already in the grid; only new ones are added.
            If newRow Then
                frmDatagrid.dgvShowInfo.Rows.Add(dr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the list for the given device and shows it, then asks for fresh data; rows arrive
    ''' later through pAddNeoInfoEntry.
    ''' </summary>
    Public Sub pShowList(Optional ByVal devKey As String = Nothing)
        Dim dgv As clsDoubleBufferedDatagrid = frmDatagrid.dgvShowInfo
        pClearList()
        If devKey Is Nothing Then
            _showDeviceKey = String.Empty
        Else
            _showDeviceKey = devKey
        End If
        ' The grid is read-only when system control is off or when the selected tree node is a
        ' backup; Or evaluates both calls.
        dgv.ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
        dgv.Columns(COLS.ID).ReadOnly = True
        dgv.Columns(COLS.NAME).ReadOnly = True
        dgv.Columns(COLS.VALUE).ReadOnly = False
        dgv.Columns(COLS.ACTION).ReadOnly = True

        frmDatagrid.Show()
        ' The flag is set twice, here and in pRaiseStartRefresh, so the pending pDataRefreshed
        ' will prune.
        pNeedDataRefresh()
        frmDatagrid.dgvShowInfo.ClearSelection()
        pRaiseStartRefresh()
    End Sub

    ''' <summary>
    ''' Hiding also raises the stop-refresh event, so updates end once the list is gone.
    ''' </summary>
    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub

    Public Sub pClearList()
        frmDatagrid.dgvShowInfoRowsClear()
        ' Records the grid's sort column and order after the rows are cleared.
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function

    ''' <summary>
    ''' True while a cell editor is open.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        Return frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

#End Region 'METODOS PÚBLICOS


#Region "MANEJADORES DE EVENTOS"


    ''' <summary>
    ''' Only clicks in the action column count. A non-empty action text raises the action event with
    ''' the row's ID, value, action and the current device key.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmDatagrid.evDgvShowInfoCellClick
        If e.ColumnIndex = COLS.ACTION Then
            With (frmDatagrid.dgvShowInfo.Rows(e.RowIndex))
                'Guard against the icon problem
                If .Cells(COLS.ACTION).Value Is Nothing Then
                    Exit Sub
                End If
                If Not .Cells(COLS.ACTION).Value = String.Empty Then
                    clsNEOcGUI.raiseNeoSerialPortsDoAction(.Cells(COLS.ID).Value, .Cells(COLS.VALUE).Value, .Cells(COLS.ACTION).Value, _showDeviceKey)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' A double-click on a data row opens the editor at once. Header double-clicks report row -1
    ''' and are ignored.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        'Si se hacen doubleclic en la fila de los iconos de grupos éste es -1
        If e.RowIndex <> -1 Then
            'To end edit the begin edit must be called with true
            Call frmDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Stores the value before editing so pCellEndEdit can detect a real change.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        With frmDatagrid.dgvShowInfo
            _oldCellVal = .Item(e.ColumnIndex, e.RowIndex).Value
        End With
    End Sub

    ''' <summary>
    ''' After a changed edit in the value column, raises one edit event carrying the whole parameter
    ''' group of that port.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Dim Dr As DataGridViewRow
        Dim newCellVal As Object

        Dr = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)

        newCellVal = Dr.Cells(e.ColumnIndex).Value

        ' Late-bound equality, so an edit that leaves the value unchanged raises nothing.
        If _oldCellVal = newCellVal Then
            Exit Sub
        End If


        Select Case e.ColumnIndex

            Case COLS.VALUE
                ' Rows are told apart by parameter ID, not by displayed name.
                Select Case Dr.Cells(COLS.ID).Value
                    ' The PA group sends False and reads the grid by fixed position: the value in
                    ' row 4 first, then rows 1, 2 and 3. This relies on the rows sitting at those
                    ' positions.
                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_BAUDRATE,
                    SERIAL_PORT_PARAMS.SERIAL_PORT_PA_PARITY,
                    SERIAL_PORT_PARAMS.SERIAL_PORT_PA_STOP_BITS,
                    SERIAL_PORT_PARAMS.SERIAL_PORT_PA_MODE

                        '' sItemKey El valor del combo
                        clsNEOcGUI.raiseNeoSerialPortsEditParameter(False,
                                                             CType(frmDatagrid.dgvShowInfo(COLS.VALUE, 4), clsCustomComboBoxDGVCell).Value,
                                                             frmDatagrid.dgvShowInfo(COLS.VALUE, 1).Value,
                                                             frmDatagrid.dgvShowInfo(COLS.VALUE, 2).Value,
                                                             frmDatagrid.dgvShowInfo(COLS.VALUE, 3).Value)

                    ' The VA group sends True and reads row 8 first, then rows 5, 6 and 7, again
                    ' by grid position and not by ID.
                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_VA_BAUDRATE,
                    SERIAL_PORT_PARAMS.SERIAL_PORT_VA_PARITY,
                    SERIAL_PORT_PARAMS.SERIAL_PORT_VA_STOP_BITS

                        '' sItemKey El valor del combo
                        clsNEOcGUI.raiseNeoSerialPortsEditParameter(True,
                                                             frmDatagrid.dgvShowInfo(COLS.VALUE, 8).Value,
                                                             frmDatagrid.dgvShowInfo(COLS.VALUE, 5).Value,
                                                             frmDatagrid.dgvShowInfo(COLS.VALUE, 6).Value,
                                                             frmDatagrid.dgvShowInfo(COLS.VALUE, 7).Value)
                End Select
        End Select

    End Sub


    ''' <summary>
    ''' Sorts the ID column as numbers, not as text. For example, IDs 9 and 10 sort 9 then 10, where
    ''' a text sort would put "10" first. Other columns fall back to the default comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        If e.Column.Index = COLS.ID Then

            Dim id1 As Integer = CInt(frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value)
            Dim id2 As Integer = CInt(frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value)

            If id1 > id2 Then
                e.SortResult = 1
            ElseIf id2 > id1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            ' Marking the event handled makes the grid use this result instead of its own
            ' comparison.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Together with the constructor's hookup, this keeps the grid showing no selected rows at any
    ''' time.
    ''' </summary>
    Private Sub pSelectionChanged(sender As Object, e As EventArgs)
        frmDatagrid.dgvShowInfo.ClearSelection()
    End Sub

#End Region 'MANEJADORES DE EVENTOS


End Class

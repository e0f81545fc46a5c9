Imports NEOc.mdlNEOc
Imports NEOc.clsNEOcGUI
Imports MELDAREL.Device.NEO240EN

''' <summary>
''' Hosts a clsFrmDatagridTemplate that lists live sources. Row 0 is always the hidden ADDING row,
''' and every other row is keyed by the text in its ID cell.
''' </summary>
Public Class clsFormLiveSources : Implements IDisposable

    ' we have to be able to reference Me.frmDatagrid from the CLASS
    ' to get rid of this error, "frmDatagrid" has to be a property.
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False

    ' This variable marks if the content in the presentation layer has to be updated.
    ' If the datagridview has been added a new tag, set it to true.
    Private _needDataRefresh As Boolean = True

    ' variables which will be used to save state of the datagridview
    Private _selectedRow As Integer = 0

    Private _oldCellVal As Object = Nothing

    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object

    Private Enum COLS As Integer
        ID = 0
        SOURCE_PRIO = 1
        OVER_SYSTEM_VOLUME = 2
        VOLUME = 3
        FILL = 4
    End Enum

    Private _showDeviceKey As String = String.Empty


    ' COSNTRUCTOR ************************************************************************************************************************************
    Public Sub New()
        frmDatagrid = New clsFrmDatagridTemplate
        With frmDatagrid
            ' TopLevel must be False for this form to be placed inside another control. Dock Fill
            ' then makes it cover the host area.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()
            ' Form title
            .lblTopBarTitle.Text = My.Resources.StringResources.FuentesLive & " - " & My.Resources.StringResources.Configuracion
            .pnlTopBar.Height = 25
            With .dgvShowInfo
                ' Settings related with edition. We allow to edit from any keystroke
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                ' Allow click by full row
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                ' Do not allow to add rows manually
                .AllowUserToAddRows = False
                ' Automatically resize the heigth of every new row. It will be done whenever the cell content
                ' exceeders the column size
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                ' Only a row can be selected at the display
                .MultiSelect = False
                ' Allow the resize of columns at will
                .AllowUserToResizeColumns = True
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                ' Define columns, set their content format and PADDING
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                ' Columns are read back by index through COLS, so they must be added in the order
                ' of the enum values, including the checkbox column.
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
                ' Custom column as booleancell
                Dim ColOVER_SYSTEM_VOLUME As New DataGridViewCheckBoxColumn
                ' Columns.Add(name, header) only creates a text column, so the checkbox column is
                ' built first and added as an object at position COLS.OVER_SYSTEM_VOLUME.
                With ColOVER_SYSTEM_VOLUME
                    .HeaderText = My.Resources.StringResources.FuentesLiveSysVolOverride
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Resizable = DataGridViewTriState.False
                    .CellTemplate = New DataGridViewCheckBoxCell
                End With
                .Columns.Add(ColOVER_SYSTEM_VOLUME)

                .Columns.Add(COLS.VOLUME, My.Resources.StringResources.Volumen)
                With .Columns(COLS.VOLUME)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 85
                    .FillWeight = 85
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
                ' DUMMY column. Set only to fill the space to the right.
                .Columns.Add(COLS.FILL, "")
                ' The other columns have fixed or content-based widths, so FILL takes the leftover
                ' width. It is read-only and not sortable, so it never edits or reorders anything.
                With .Columns(COLS.FILL)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                ' The initial sort state is ID ascending.
                _sortingColumn = .Columns(COLS.ID)
                _sortDirection = SortOrder.Ascending
            End With
            ' Create the row for ADDING new tag
            pAddRowAdd()

            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
            AddHandler frmDatagrid.evSortCompare, AddressOf pSortCompare

            frmDatagrid.Hide()
        End With
    End Sub
    ' CLOSE DE FORM ******************************************************************************************************************************************************
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Private disposedValue As Boolean
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the disposing path does work. _disposed is set before frmDatagrid is disposed, so a
        ' second Dispose call does nothing.
        If Not Me._disposed Then
            If disposing Then
                ' mandamos a dispose los recursos manejados
                _disposed = True
                '--------------------------------------------------
                frmDatagrid.Dispose()
            End If
        End If
    End Sub
    ' GET DATA REFRESHED *************************************************************************************************************************************************
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function
    ' SET DATA REFRESHED *************************************************************************************************************************************************
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        ' This acts once per refresh request. The flag is cleared first, and later calls do
        ' nothing until pNeedDataRefresh or pShowList sets it again. An empty or Nothing idCol
        ' clears every row except the ADDING row.
        If _needDataRefresh Then
            _needDataRefresh = False

            ' Pasa el nuevo conjunto de datos que revienen del nivel de calculo y se lo
            ' pasa a la ventana abierta.
            ' No comprobamos si idCol está vacio ya que se le deben quitar filas.
            If Not idCol Is Nothing Then
                ' Remove rows
                If idCol.Count > 0 Then
                    ' Walking from the last row down keeps the indices of rows not yet visited
                    ' valid while rows are removed.
                    For i = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        ' Row 0 is the ADDING row and is skipped, so a refresh never removes it.
                        If frmDatagrid.dgvShowInfo.Rows(i).Index > 0 Then
                            ' idCol is searched by key, so it must be keyed by the ID as integer
                            ' text. CInt normalises the cell value, so a cell holding "07" still
                            ' matches the key "7".
                            If Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value).ToString) Then
                                frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(i))
                            End If
                        End If

                    Next

                Else
                    ' If the list has to be cleared, ClearList() will preserve the ADDING row
                    ' by search it.
                    pClearList()
                End If
            Else
                ' If the list has to be cleared, ClearList() will preserve the ADDING row
                ' by search it.
                pClearList()
            End If

        End If
    End Sub
    ' FORCE DATA REFRESH *************************************************************************************************************************************************
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub
    ' ADD ENTRY TO LIST **************************************************************************************************************************************************
    Public Sub pAddLivesSourcesListEntry(ByVal idLiveSrc As String,
                                         ByVal srcPrio As String,
                                     ByVal sysVolOv As Boolean,
                                     ByVal vol As String)

        ' If exists a row which ID match, it is selected (editing). Else we create a new row (adding).
        Dim existentRow As DataGridViewRow = Nothing
        Dim newRow As Boolean = True
        For Each nRow As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            ' An idLiveSrc equal to String.Empty matches the ADDING row, whose ID is String.Empty.
            If nRow.Cells(COLS.ID).Value = idLiveSrc Then
                existentRow = nRow
                newRow = False
                Exit For
            End If
        Next
        If newRow Then
            existentRow = New DataGridViewRow
            existentRow.CreateCells(frmDatagrid.dgvShowInfo)
            With existentRow
                ' Custom cells are swapped in only for new rows, and before Rows.Add. An existing
                ' row keeps the cells it was created with and only its values change.
                .Cells(COLS.SOURCE_PRIO) = New NumericUpDownCell(0, 6, 0, 1, 0)
                .Cells(COLS.VOLUME) = New NumericUpDownCell(-100, 0, 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
                .Cells(COLS.OVER_SYSTEM_VOLUME) = New DataGridViewCheckBoxCell
                DirectCast(.Cells(COLS.OVER_SYSTEM_VOLUME), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
        End If
        With existentRow
            .Cells(COLS.ID).Value = idLiveSrc
            .Cells(COLS.SOURCE_PRIO).Value = srcPrio
            .Cells(COLS.OVER_SYSTEM_VOLUME).Value = sysVolOv
            .Cells(COLS.VOLUME).Value = vol
            .Cells(COLS.FILL).Value = String.Empty
        End With
        If newRow Then
            frmDatagrid.dgvShowInfo.Rows.Add(existentRow)
        End If
    End Sub
    ' SHOW LIST AT FORM **************************************************************************************************************************************************
    Public Sub pShowList(ByVal showDeviceKey As String)
        With frmDatagrid.dgvShowInfo
            ' Set the identifier device name to be showed, kind of sys ctrl, timer types and configuration read-only
            _showDeviceKey = showDeviceKey
            ' Inhibit "ADDING" row
            .Rows(0).Visible = False
            ' config in readonly mode if neosys is not at config
            .ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive
            ' ID is always ReadOnly
            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.SOURCE_PRIO).ReadOnly = False
            .Columns(COLS.OVER_SYSTEM_VOLUME).ReadOnly = False
            .Columns(COLS.VOLUME).ReadOnly = False
            frmDatagrid.Show()
            ' Force new read of tags
            pNeedDataRefresh()
            frmDatagrid.dgvShowInfo.ClearSelection()
            ' This sets _needDataRefresh again and asks for new data. pDataRefreshed only acts
            ' while that flag is set.
            pRaiseStartRefresh()
        End With

    End Sub
    ' HIDE FORM **********************************************************************************************************************************************************
    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub
    ' EMPTY LIST *********************************************************************************************************************************************************
    Public Sub pClearList()
        ' resets the visible windows and saves the "state" of the sorting
        While frmDatagrid.dgvShowInfo.Rows.Count > 1
            ' Rows.Count > 1 keeps row 0, the ADDING row, in the grid.
            frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        ' Save the dgv state
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder

    End Sub
    ' GET IF VISIBLE *****************************************************************************************************************************************************
    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function
    ' GET EDITION MODE ***************************************************************************************************************************************************
    Public Function fbIsInEditMode() As Boolean
        Return frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function
    ' GET SELECTED DEVICE ************************************************************************************************************************************************
    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    ' REQUEST REFRESH ****************************************************************************************************************************************************
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        raiseLiveSourcesStartRefresh(My.Resources.StringResources.ActualizandoPrioConfig)
    End Sub
    ' REQUEST STOP REFRESH ***********************************************************************************************************************************************
    Private Sub pRaiseStopRefresh()
        raiseLiveSourcesStopRefresh()
    End Sub
    ' REQUEST ITEM LIST **************************************************************************************************************************************************
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        raiseLiveSourcesStartRefresh(My.Resources.StringResources.ActualizandoPrioConfig)
    End Sub

    ' ADD ROW TO ADD A NEW ROW ********************************************************************************************************************************************
    Private Sub pAddRowAdd()

        Dim nRow As New DataGridViewRow
        nRow.CreateCells(frmDatagrid.dgvShowInfo)
        nRow.Cells(COLS.ID).Value = String.Empty
        ' Every cell of the ADDING row is read-only, so it can be shown but never edited.
        nRow.Cells(COLS.ID).ReadOnly = True
        nRow.Cells(COLS.SOURCE_PRIO).Value = String.Empty
        nRow.Cells(COLS.SOURCE_PRIO).ReadOnly = True
        nRow.Cells(COLS.OVER_SYSTEM_VOLUME).Value = False
        nRow.Cells(COLS.OVER_SYSTEM_VOLUME).ReadOnly = True
        nRow.Cells(COLS.VOLUME).Value = String.Empty
        nRow.Cells(COLS.VOLUME).ReadOnly = True

        ' Change colour 
        nRow.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD

        ' This must be the first row added, because the rest of the class treats index 0 as the
        ' ADDING row.
        frmDatagrid.dgvShowInfo.Rows.Add(nRow)

        ' Set flag at true, aknowledging the row add is already at the grid
        frmDatagrid.rowAddPresent = True
    End Sub
    ' Click on cell only to select
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmDatagrid.evDgvShowInfoCellClick

        ' Si es un checkbox cell, comienza edición y es evento click el que lo gestiona.
        ' En caso contrario pasan por el for e-e-leave de pEditCell() y es el e-e-leave de esta fucnión
        ' la que lo gestiona

        ' Start edit only if there is no limitation by def. and id is added
        With frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
            If .Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
                ' Checkbox cells start editing on a single click, but only when the row has an ID
                ' and no refresh is pending. This keeps values that are about to be replaced by
                ' fresh data from being edited.
                If Not .Cells(COLS.ID).Value Is Nothing AndAlso Not _needDataRefresh Then
                    frmDatagrid.dgvShowInfo.BeginEdit(False)
                End If
            End If
        End With
    End Sub
    ' Show edit box after a double click on cell
    Private Sub pEditCell(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        'On Dobleclick captured, it goes to editing mode      
        If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 AndAlso Not frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
            ' A double click starts editing with the cell content selected. Checkbox cells are
            ' left to the single-click handler, and RowIndex -1 is the header.
            frmDatagrid.dgvShowInfo.BeginEdit(True)

        End If
    End Sub

    ' SAVE VALUE OF THE CELL FOR FUTURE COMPARE **************************************************************************************************************************
    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)

        ' Keeps the value from before the edit so pCellEndEdit can tell whether anything changed.
        _oldCellVal = frmDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value

    End Sub
    ' SAVE DATA FROM CELL WHEN EDITION IS FINISHED ***********************************************************************************************************************
    Private Sub pCellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' Some sort of bug that I don't understand
        ' add statement to not handle errors to avoid problems when cancel edit
        On Error GoTo lbErr

        Dim activeRow As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim cellVal As Object = activeRow.Cells(e.ColumnIndex).Value

        ' Something is sent only when the edited cell really changed, so leaving an edit with the
        ' same value sends nothing.
        If _oldCellVal <> cellVal Then
            ' The call always carries the row's priority, override and volume together, not only
            ' the edited cell.
            raiseSetLiveSourceConfiguration(_showDeviceKey, activeRow.Cells(COLS.ID).Value, activeRow.Cells(COLS.SOURCE_PRIO).Value,
                                            activeRow.Cells(COLS.OVER_SYSTEM_VOLUME).Value, activeRow.Cells(COLS.VOLUME).Value)
        End If

lbErr:
    End Sub


    Private Sub pSortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs)
        ' WARNING. System makes an automatic sort, I think its a side work from VBasic. We cant hide "ADDING" row in
        ' every sorting movemente. To avoid this, I will capture the event and define a priority in sorting.
        ' Not perfect, but prevents the "flick" effect of adding and removing the "ADDING" row from view

        ' If either row is the ADDING row (ID0), keep the ADD row first in both directions so
        ' that index 0 stays the ADDING row. 
        If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then
            e.SortResult = e.RowIndex1.CompareTo(e.RowIndex2)
            If frmDatagrid.dgvShowInfo.SortOrder = SortOrder.Descending Then
                e.SortResult = -e.SortResult
            End If
            e.Handled = True
            Return
        End If


        ' Sort based on the ID column.
        If e.Column.Index = COLS.ID Then
            ' IDs are held as text. Converting them to Integer makes "10" sort after "9" rather
            ' than before "2" as plain text would. An empty or non-numeric ID cannot be converted
            ' here.
            Dim cadena1 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value
            Dim cadena2 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value
            '-----------------------------------------------------------------------
            If cadena1 > cadena2 Then
                e.SortResult = 1
            ElseIf cadena2 > cadena1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            ' Only the ID column is handled. Other sortable columns fall back to the grid's
            ' default value comparison.
            e.Handled = True

        End If

    End Sub
End Class

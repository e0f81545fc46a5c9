' Shows and edits the per-output priority settings of one device in an embedded grid: gain, mute
' override, volume override and volume offset, plus an input gain spinner above the grid. Row 0 is
' a read-only add row; it is hidden when shown and kept first when sorting. pShowList shows the
' grid and raises a refresh start. Callers then fill or update rows through
' pAddPrioConfigListEntry and finish with pDataRefreshed, which drops rows whose ids were not
' reported. User edits go out through clsNEOcGUI raise methods, and _needDataRefresh blocks
' checkbox editing until a refresh completes.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Button

Public Class clsFormPrioConfig
   Implements IDisposable

   Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing

   Private _disposed As Boolean = False
   ''' <summary>
   ''' Starts True, so checkbox clicks do not begin editing until the first pDataRefreshed call
   ''' clears it; pShowList sets it again on every show.
   ''' </summary>
   Private _needDataRefresh As Boolean = True
   Private _selectedRow As Integer = 0
   ''' <summary>
   ''' Value of the cell when editing began, saved by pCellBeginEdit and compared in pCellEndEdit to
   ''' decide whether anything is sent.
   ''' </summary>
   Private _oldCellVal As Object = Nothing

   Private _sortingColumn As DataGridViewColumn
   Private _sortDirection

   ''' <summary>
   ''' Device whose settings the grid shows; set by pShowList and passed with every outgoing change.
   ''' </summary>
   Private _showDeviceKey As String = String.Empty

   Private nudPrioInputGain As NumericUpDown
   Private lblPrioInputGain As Label
   Private lblPrioOutputConfig As Label

   Private disposedValue As Boolean


   Public Sub New()
      '----------------------------------------------------------------------------------------------------
      'formulario
      '----------------------------------------------------------------------------------------------------
      frmDatagrid = New clsFrmDatagridTemplate
      ' TopLevel is turned off so the form can be embedded as a child control rather than shown as
      ' its own window.
      With frmDatagrid
         .TopLevel = False
         .Dock = DockStyle.Fill
         .Hide()

         .lblTopBarTitle.Text = My.Resources.StringResources.PrioConfig
         .pnlTopBar.Height = 25
      End With
      '----------------------------------------------------------------------------------------------------
      'tabla
      '----------------------------------------------------------------------------------------------------
      With frmDatagrid.dgvShowInfo
         ' Editing starts by typing, by a double-click through pEditCell, or by a single click on
         ' a checkbox through the CellClick handler.
         .EditMode = DataGridViewEditMode.EditOnKeystroke
         .ShowEditingIcon = True
         .SelectionMode = DataGridViewSelectionMode.FullRowSelect
         .AllowUserToAddRows = False
         .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
         .MultiSelect = False
         .AllowUserToResizeColumns = True
         .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
         .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
         '------------------------------
         'definir las columnas de la fila
         '------------------------------
         .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
         With .Columns(COLS.ID)
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .Width = 45
            .FillWeight = 45
            .SortMode = DataGridViewColumnSortMode.Automatic
         End With

         'gain
         .Columns.Add(COLS.GAIN, My.Resources.StringResources.Volumen)
         With .Columns(COLS.GAIN)
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .Width = 100
            .FillWeight = 100
            .SortMode = DataGridViewColumnSortMode.Automatic
         End With

         'override mute
         Dim ch3Ck As New DataGridViewCheckBoxColumn
         With ch3Ck
            .HeaderText = My.Resources.StringResources.PrioMuteOverride
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .MinimumWidth = 100
            .Width = 100
            .FillWeight = 100
            .SortMode = DataGridViewColumnSortMode.Automatic
            .Resizable = DataGridViewTriState.False
            .CellTemplate = New DataGridViewCheckBoxCell
         End With
         .Columns.Add(ch3Ck)

         'override volume
         Dim ch4Ck As New DataGridViewCheckBoxColumn
         With ch4Ck
            .HeaderText = My.Resources.StringResources.PrioVolOverride
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .MinimumWidth = 100
            .Width = 100
            .FillWeight = 100
            .SortMode = DataGridViewColumnSortMode.Automatic
            .Resizable = DataGridViewTriState.False
            .CellTemplate = New DataGridViewCheckBoxCell
         End With
         .Columns.Add(ch4Ck)

         'offset volume
         Dim ch5Ck As New DataGridViewCheckBoxColumn
         With ch5Ck
            .HeaderText = My.Resources.StringResources.PrioVolOffset
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .MinimumWidth = 100
            .Width = 100
            .FillWeight = 100
            .SortMode = DataGridViewColumnSortMode.Automatic
            .Resizable = DataGridViewTriState.False
            .CellTemplate = New DataGridViewCheckBoxCell
         End With
         .Columns.Add(ch5Ck)

         ' The last column takes the leftover width so the fixed-width columns keep their size; it
         ' is read-only and never sorts.
         .Columns.Add(COLS.FILL, "")
         With .Columns(COLS.FILL)
            .ReadOnly = True
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .SortMode = DataGridViewColumnSortMode.NotSortable
         End With

         _sortingColumn = .Columns(COLS.ID)
         _sortDirection = SortOrder.Ascending
      End With
      ' Runs after all columns exist because CreateCells builds one cell per column; the row it
      ' adds becomes row 0.
      pAddRowAdd()
      '----------------------------------------------------------------------------------------------------
      'special component
      '----------------------------------------------------------------------------------------------------
      frmDatagrid.pnlSpecialParameters.Show()
      With frmDatagrid.pnlSpecialParameters
         lblPrioInputGain = New Label
         With lblPrioInputGain
            .Text = My.Resources.StringResources.PrioVolEntrada &
                                              ":"
            .Left = 5
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .AutoSize = True
            .Top = 7
         End With
         .Controls.Add(lblPrioInputGain)

         ' This range, -100 to 12, is also the range pSetPrioInputGain accepts.
         nudPrioInputGain = New clsNumericUpDown
         nudPrioInputGain.Maximum = 12
         nudPrioInputGain.Minimum = -100
         With nudPrioInputGain
            .Width = 50
            .Height = 12
            .BorderStyle = BorderStyle.FixedSingle
            .Top = 5
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            ' Placed after the auto-sized label, so a longer label text pushes the spinner to the
            ' right.
            .Left = lblPrioInputGain.Right + 5
            ' ValueChanged fires for user edits and also when pSetPrioInputGain changes the value,
            ' and both paths reach hInputPrioGainChange.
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

         ' The panel height is the spinner plus the label plus 10 pixels for the top and gap
         ' offsets.
         .Height = nudPrioInputGain.Height + lblPrioOutputConfig.Height + 10

      End With

      '----------------------------------------------------------------------------------------------------
      'handlers
      '----------------------------------------------------------------------------------------------------
      AddHandler frmDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
      AddHandler frmDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
      AddHandler frmDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
      AddHandler frmDatagrid.evSortCompare, AddressOf pSortCompare

      frmDatagrid.Hide()
   End Sub

   ''' <summary>
   ''' Implementación del método Dispose de IDisposable.
   ''' </summary>
   Public Overloads Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub

   ''' <summary>
   ''' Sobrescribir este método para liberar los recursos.
   ''' </summary>
   ''' <param name="disposing">Usado para distinguir si Dispose se llamó explícitamente.</param>
   Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
      ' Only the first explicit Dispose disposes frmDatagrid; later calls find _disposed already
      ' True.
      If Not _disposed Then
         If disposing Then
            ' Liberar recursos aquí. Por ejemplo:
            _disposed = True
            frmDatagrid.Dispose()
         End If

         ' Liberar recursos no administrados aquí.
      End If
   End Sub

   Public Function fbNeedDataRefresh() As Boolean
      Return _needDataRefresh
   End Function

   ''' <summary>
   ''' Reconciles the grid with the ids the device reported and ends the refresh cycle; it acts once
   ''' per cycle, since the flag is cleared on entry and only pNeedDataRefresh or a refresh start
   ''' sets it again.
   ''' </summary>
   Public Sub pDataRefreshed(ByVal idCol As Collection)
      If _needDataRefresh Then
         _needDataRefresh = False
         If idCol IsNot Nothing Then
            If idCol.Count > 0 Then
               ' Walks rows from the end so removing one does not shift the indexes still to be
               ' visited; index 0, the add row, is never removed.
               For f = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                  If frmDatagrid.dgvShowInfo.Rows(f).Index > 0 Then
                     ' Collection.Contains looks up keys, so idCol must be keyed by the id text;
                     ' the cell value goes through Integer first, so an id cell holding "07" is
                     ' looked up as "7".
                     If Not idCol.Contains(CType(frmDatagrid.dgvShowInfo.Rows(f).Cells(COLS.ID).Value, Integer).ToString) Then
                        frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(f))
                     End If
                  End If
               Next
            Else
               ' An empty or missing collection means no outputs, so every row but the add row is
               ' removed.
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

   Public Sub pSetPrioInputGain(ByVal prioInputGain As SByte)
      ' Out-of-range values are dropped without change, e.g. 20 leaves the spinner as it was.
      If prioInputGain >= nudPrioInputGain.Minimum And prioInputGain <= nudPrioInputGain.Maximum Then
         nudPrioInputGain.Value = prioInputGain
      End If
   End Sub

   ''' <summary>
   ''' Updates the row whose ID equals idChOut or appends a new one, so a repeated id never creates
   ''' a second row.
   ''' </summary>
   Public Sub pAddPrioConfigListEntry(ByVal idChOut As String, ByVal gain As String,
                             ByVal muteOv As Boolean, ByVal volOv As Boolean, ByVal volOff As Boolean)
      '-------------------------
      'obtener o crear la fila
      '-------------------------
      Dim row As DataGridViewRow = Nothing
      Dim isNewRow As Boolean = True
      For Each r As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows

         ' An empty idChOut matches the add row, whose ID is String.Empty, and overwrites it.
         If r.Cells(COLS.ID).Value = idChOut Then
            row = r
            isNewRow = False
            Exit For
         End If
      Next
      If isNewRow Then
         row = New DataGridViewRow
         ' Only new rows get typed cells; a matched row keeps the cells it was built with and only
         ' receives new values.
         row.CreateCells(frmDatagrid.dgvShowInfo)

         'cell modos
         row.Cells(COLS.GAIN) = New NumericUpDownCell(-100, 100, 0, 1, 1, My.Resources.StringResources.DecibeliosAbr)
         row.Cells(COLS.OVER_MUTE) = New DataGridViewCheckBoxCell
         CType(row.Cells(COLS.OVER_MUTE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
         row.Cells(COLS.OVER_VOLUME) = New DataGridViewCheckBoxCell
         CType(row.Cells(COLS.OVER_VOLUME), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
         row.Cells(COLS.OFFSET_VOLUME) = New DataGridViewCheckBoxCell
         CType(row.Cells(COLS.OFFSET_VOLUME), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
      End If
      '-------------------
      'cargar los datos
      '-------------------
      With row
         .Cells(COLS.ID).Value = idChOut
         .Cells(COLS.GAIN).Value = gain
         .Cells(COLS.OVER_MUTE).Value = muteOv
         .Cells(COLS.OVER_VOLUME).Value = volOv
         .Cells(COLS.OFFSET_VOLUME).Value = volOff
         .Cells(COLS.FILL).Value = String.Empty
      End With
      ' Existing rows are already in the grid and are updated in place.
      If isNewRow Then
         frmDatagrid.dgvShowInfo.Rows.Add(row)
      End If

   End Sub

   Public Sub pShowList(ByVal showDeviceKey As String)
      With frmDatagrid.dgvShowInfo
         _showDeviceKey = showDeviceKey
         ' The add row stays in the collection but is never shown here.
         .Rows(0).Visible = False                                       'ocultar la fila add
         ' Without system control the whole grid and the input gain panel are locked; ID stays
         ' read-only in every case.
         .ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive        'estado lectura y demás luces
         frmDatagrid.pnlSpecialParameters.Enabled = General.Sistema.SysStatus.SysCtrlActive
         .Columns(COLS.ID).ReadOnly = True
         .Columns(COLS.GAIN).ReadOnly = False
         .Columns(COLS.OVER_MUTE).ReadOnly = False
         .Columns(COLS.OVER_VOLUME).ReadOnly = False
         .Columns(COLS.OFFSET_VOLUME).ReadOnly = False
         '----------------------------------------------------
         'mostrar formulario
         '----------------------------------------------------
         frmDatagrid.Show()
         '----------------------------------------------------
         'control de toda la info actualizada
         '----------------------------------------------------
         pNeedDataRefresh()
         frmDatagrid.dgvShowInfo.ClearSelection()
         Call pRaiseStartRefresh()
      End With
   End Sub

   Public Sub pHideList()
      frmDatagrid.Hide()
      ' Stops the refresh that pShowList started.
      Call pRaiseStopRefresh()
   End Sub

   Public Sub pClearList()
      ' Stops at one row so the add row and its read-only cells survive every clear.
      While frmDatagrid.dgvShowInfo.Rows.Count > 1
         frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
      End While
      ' Saves the current sort; SortedColumn is Nothing when the grid has not been sorted.
      _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
      _sortDirection = frmDatagrid.dgvShowInfo.SortOrder
   End Sub

   Public Function fbIsVisible() As Boolean
      fbIsVisible = frmDatagrid.Visible
   End Function

   Public Function fbIsInEditMode() As Boolean
      fbIsInEditMode = frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
   End Function

   Public Function fsWhichDevice() As String
      fsWhichDevice = _showDeviceKey
   End Function

   'private
   Private Sub pRaiseStartRefresh()
      ' Set here as well as in pNeedDataRefresh, so any path that starts a refresh also blocks
      ' checkbox editing.
      _needDataRefresh = True
      'raise
      Call clsNEOcGUI.raisePrioConfigStartRefresh(My.Resources.StringResources.ActualizandoPrioConfig)
   End Sub

   Private Sub pRaiseStopRefresh()
      'raise
      Call clsNEOcGUI.raisePrioConfigStopRefresh()
   End Sub

   Private Sub pRequestItemList()
      pNeedDataRefresh()
      Call clsNEOcGUI.raisePrioConfigStartRefresh(My.Resources.StringResources.ActualizandoPrioConfig)
   End Sub

   '---------------------------------------
   'fila 'únicamente' de add
   '---------------------------------------
   Private Sub pAddRowAdd()
      '--------------------------------------
      'crear fila
      '--------------------------------------
      Dim addRow As New DataGridViewRow
      ' Every cell is read-only and holds an empty or False value, so the row carries no settings
      ' of its own.
      addRow.CreateCells(frmDatagrid.dgvShowInfo)
      '--------------------------------------
      'insertar datos en la fila
      '--------------------------------------
      'idChOut
      addRow.Cells(COLS.ID).Value = String.Empty
      addRow.Cells(COLS.ID).ReadOnly = True
      'gain
      addRow.Cells(COLS.GAIN).Value = String.Empty
      addRow.Cells(COLS.GAIN).ReadOnly = True
      'mute
      addRow.Cells(COLS.OVER_MUTE).Value = False
      addRow.Cells(COLS.OVER_MUTE).ReadOnly = True
      'override volume
      addRow.Cells(COLS.OVER_VOLUME).Value = False
      addRow.Cells(COLS.OVER_VOLUME).ReadOnly = True
      'offset volume
      addRow.Cells(COLS.OFFSET_VOLUME).Value = False
      addRow.Cells(COLS.OFFSET_VOLUME).ReadOnly = True
      '--------------------------------------
      'color de fondo de la fila
      '--------------------------------------
      addRow.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
      '--------------------------------------
      'insertar la fila al datagrid
      '--------------------------------------
      frmDatagrid.dgvShowInfo.Rows.Add(addRow)
      ' Tells the template that an add row is present.
      frmDatagrid.rowAddPresent = True
      '--------------------------------------
   End Sub

   '--------------------------
   'eventos datagrid
   '--------------------------
   'click
   Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles frmDatagrid.evDgvShowInfoCellClick
      '----------------------------------
      'encontrar la fila seleccionada
      '----------------------------------
      Dim selectedRow As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
      '---------------------------
      'checkbox + selected row
      '---------------------------
      If selectedRow.Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
         ' A click on a checkbox in a row with an ID enters edit mode at once, so the click
         ' toggles the box; nothing happens while a refresh is pending.
         If selectedRow.Cells(COLS.ID).Value IsNot Nothing Then
            If Not _needDataRefresh Then
               frmDatagrid.dgvShowInfo.BeginEdit(False)
            End If
         End If
      End If
   End Sub

   Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
      ' Header clicks give -1 indexes and are ignored.
      If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 Then
         Dim sRow As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex) 'línea seleccionada
         'columnas checkbox
         If Not sRow.Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
            ' True selects the whole cell text; checkbox cells are left to the single-click
            ' handler.
            frmDatagrid.dgvShowInfo.BeginEdit(True)
         End If
      End If
   End Sub

   Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
      ' Saved for every cell, checkbox or not, before the editor opens.
      _oldCellVal = frmDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
   End Sub

   Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
      ' Any error while reading the row skips the send entirely.
      On Error GoTo L0
      Dim sRow As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)             'línea seleccionada
      Dim newCellVal As Object = sRow.Cells(e.ColumnIndex).Value
      'cambió el valor de la celda?
      If _oldCellVal <> newCellVal Then
         Dim volOV As Boolean = sRow.Cells(COLS.OVER_VOLUME).Value
         Dim volOF As Boolean = sRow.Cells(COLS.OFFSET_VOLUME).Value

         ' Volume override and volume offset are sent as opposites: checking offset sends volOV
         ' False and volOF True, and checking override sends volOF False. Only the sent values
         ' change; the other checkbox in the grid keeps its value. Edits to gain or mute send both
         ' flags as stored.
         If e.ColumnIndex = COLS.OFFSET_VOLUME Then
            'solo una confi - tonto
            volOV = Not sRow.Cells(COLS.OFFSET_VOLUME).Value
         ElseIf e.ColumnIndex = COLS.OVER_VOLUME Then
            'solo una confi - tonto
            volOF = Not sRow.Cells(COLS.OVER_VOLUME).Value
         End If

         ' The whole row goes out with the device key, not just the edited cell.
         Call clsNEOcGUI.raiseSetOutChPrioConfig(_showDeviceKey, sRow.Cells(COLS.ID).Value, sRow.Cells(COLS.GAIN).Value,
                                      sRow.Cells(COLS.OVER_MUTE).Value, volOV, volOF
                                      )
      End If
L0:
   End Sub

   ''' <summary>
   ''' Column indexes; the order must match the order in which the constructor adds the columns.
   ''' </summary>
   Private Enum COLS
      ID = 0
      GAIN
      OVER_MUTE
      OVER_VOLUME
      OFFSET_VOLUME
      FILL
   End Enum

   Private Sub pSortCompare(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs)
      '----------------------------------------------------------------------
      'no ordenar el 1er encabezado -- 2nd encaezado out of the row
      '----------------------------------------------------------------------
      If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then
         ' Row 0 (the add row) is kept first in either direction.
         If e.RowIndex1 <> e.RowIndex2 Then
            ' With row 0 as RowIndex1 the result is -1, which places it before the other row.
            e.SortResult = If(e.RowIndex1 = 0, -1, 1)
            ' The grid reverses results for a descending sort, so this reverses them first and row
            ' 0 still ends up first.
            If frmDatagrid.dgvShowInfo.SortOrder = SortOrder.Descending Then e.SortResult = -e.SortResult
         End If
         e.Handled = True
         Exit Sub
      End If
      '----------------------------------------------------------------------
      'sorting alternationcount real
      '----------------------------------------------------------------------
      If e.Column.Index = COLS.ID Then
         Dim v1 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value
         Dim v2 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value
         'cast to int to sort as int
         If v1 > v2 Then
            e.SortResult = 1
         ElseIf v2 > v1 Then
            e.SortResult = -1
         Else
            e.SortResult = 0
         End If
         e.Handled = True
      End If
   End Sub

   Private Sub hInputPrioGainChange(sender As Object, e As System.EventArgs)
      ' Errors from the raise are ignored, and the spinner keeps its new value.
      On Error Resume Next
      ' The Decimal spinner value is sent unchanged with the current device key.
      Call clsNEOcGUI.raiseSetInputPrioGain(_showDeviceKey, CType(sender, NumericUpDown).Value)
   End Sub

End Class

''' <summary>
''' Builds a hidden, embeddable grid form that lists status inputs, with check-box columns for
''' enable, supervision and NC mode, and above it a settings area of five 30-pixel panels for the
''' general options. Incoming data reaches the view through pAddStatusInputListEntry, pSetEciStatus
''' and the pSet… methods, and user changes leave only as clsNEOcGUI.raise… calls. Row 0 is a
''' placeholder add row made in the constructor; showing, pruning, clearing and sorting all leave it
''' alone. A refresh cycle runs as pShowList (sets _needDataRefresh and raises start refresh), then
''' the caller pushes entries, then pDataRefreshed prunes rows whose ids are gone and clears the
''' flag. While the flag is set, a single click on a check box does not start editing.
''' </summary>
Public Class clsFormStatusInputList : Implements IDisposable

    ''' <summary>
    ''' Every Cells and Columns lookup uses these values as positions, but the constructor passes
    ''' them to Columns.Add only as the column name, so each position comes from the order of
    ''' adding. The three check-box columns are added without a name and land at 4, 5 and 6 only
    ''' because they are added fourth, fifth and sixth.
    ''' </summary>
    Private Enum COLS As Integer
        ID = 0
        DESC = 1
        LINE = 2
        FAULT = 3
        ENABLE = 4
        SUPERVISION = 5
        NCMODE = 6
        STATE = 7
        FILL = 8
    End Enum
#Region "controls"
    ''' <summary>
    ''' WithEvents lets DataGridView1_CellClick take evDgvShowInfoCellClick through a Handles
    ''' clause; Dispose disposes this form.
    ''' </summary>
    Public WithEvents frmStatusInputsListDatagrid As clsFrmDatagridTemplate = Nothing
#End Region
    ''' <summary>
    ''' Set by the first Dispose(True), so later calls dispose nothing again.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' True from construction and whenever a refresh is requested; pDataRefreshed acts only while
    ''' it is True and clears it.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0

    ''' <summary>
    ''' Cell value captured when editing begins, so pCellEndEdit can tell whether the edit changed
    ''' anything.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    ''' <summary>
    ''' Starts as column 0 ascending; pClearList replaces both values with the grid's current sort
    ''' state.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection
    ''' <summary>
    ''' Device key set by pShowList, returned by fsWhichDevice and sent with every enable,
    ''' supervision and NC mode change.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty
#Region "class methods"
    ''' <summary>
    ''' Creates the columns, then the add row, then the settings panels, and wires the handlers; the
    ''' form stays hidden until pShowList.
    ''' </summary>
    Public Sub New()
        frmStatusInputsListDatagrid = New clsFrmDatagridTemplate
        ' Only a form with TopLevel False can be added as a child control; Dock Fill then makes it
        ' fill its host.
        frmStatusInputsListDatagrid.TopLevel = False
        frmStatusInputsListDatagrid.Dock = DockStyle.Fill
        frmStatusInputsListDatagrid.Hide()
        frmStatusInputsListDatagrid.lblTopBarTitle.Text = String.Empty
        frmStatusInputsListDatagrid.pnlTopBar.Height = 25

        With frmStatusInputsListDatagrid.dgvShowInfo
            ' Typing starts editing; pEditCell starts it on double-click and
            ' DataGridView1_CellClick starts it on a single click in a check-box cell.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            ' Every column but FILL sets its AutoSizeMode to None, so the leftover width all goes
            ' to the trailing blank column.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'configuro el orden de columnas
            .Columns.Add(COLS.ID, My.Resources.Id)
            ' This hidden ID is the key used for matching rows in pAddStatusInputListEntry,
            ' pSetEciStatus and pDataRefreshed, and it is the only sortable column.
            With .Columns.Item(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = False
            End With
            .Columns.Add(COLS.DESC, My.Resources.Descripcion)
            With .Columns.Item(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 200
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            .Columns.Add(COLS.LINE, My.Resources.Linea)
            With .Columns.Item(COLS.LINE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            .Columns.Add(COLS.FAULT, My.Resources.Fallo)
            With .Columns.Item(COLS.FAULT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            ' Added as an object, this column takes the next position, 4, which is COLS.ENABLE;
            ' col2 and col3 follow at 5 and 6.
            Dim col1 As New DataGridViewCheckBoxColumn
            col1.HeaderText = My.Resources.Habilitar
            col1.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col1.MinimumWidth = 10
            col1.Width = 100
            col1.FillWeight = 100
            col1.SortMode = DataGridViewColumnSortMode.NotSortable
            col1.Resizable = DataGridViewTriState.False
            ' pAddStatusInputListEntry casts these cells to DataGridViewCheckBoxCell to set
            ' FlatStyle, so the template must stay a check-box cell.
            col1.CellTemplate = New DataGridViewCheckBoxCell()
            .Columns.Add(col1)

            Dim col2 As New DataGridViewCheckBoxColumn
            col2.HeaderText = My.Resources.Supervision
            col2.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col2.MinimumWidth = 10
            col2.Width = 100
            col2.FillWeight = 100
            col2.SortMode = DataGridViewColumnSortMode.NotSortable
            col2.Resizable = DataGridViewTriState.False
            col2.CellTemplate = New DataGridViewCheckBoxCell()
            .Columns.Add(col2)

            Dim col3 As New DataGridViewCheckBoxColumn
            col3.HeaderText = My.Resources.NCMode
            col3.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col3.MinimumWidth = 10
            col3.Width = 100
            col3.FillWeight = 100
            col3.SortMode = DataGridViewColumnSortMode.NotSortable
            col3.Resizable = DataGridViewTriState.False
            col3.CellTemplate = New DataGridViewCheckBoxCell()
            .Columns.Add(col3)

            .Columns.Add(COLS.STATE, My.Resources.Estado)
            With .Columns.Item(COLS.STATE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            ' A blank, read-only Fill column takes up whatever width the fixed columns leave.
            .Columns.Add(COLS.FILL, "")
            .Columns.Item(COLS.FILL).ReadOnly = True
            .Columns.Item(COLS.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns.Item(COLS.FILL).SortMode = DataGridViewColumnSortMode.NotSortable

            _sortingColumn = .Columns.Item(0)
            _sortDirection = SortOrder.Ascending
        End With

        ' Must run before any data row is added so that the placeholder is row 0, which pShowList
        ' hides and which pDataRefreshed, pClearList and pSortCompare skip.
        pAddRowAdd()

        ' Each setting sits in its own 30-pixel panel docked to the top; pShowList decides which
        ' panels show and sets the height of this area.
        With frmStatusInputsListDatagrid.pnlSpecialParameters
            .Height = 200
            .Show()

            pnlGeneralECI = New Panel
            lblGeneralECIentryPoint = New Label
            With lblGeneralECIentryPoint
                .Text = My.Resources.ECIgeneralPuntoEntrada
                .Left = 5
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
                .Top = 4
            End With
            pnlGeneralECI.Controls.Add(lblGeneralECIentryPoint)

            cbxGeneralECIentryPoint = New ComboBox
            With cbxGeneralECIentryPoint
                .Left = lblGeneralECIentryPoint.Right + 5
                .Top = 2
                .Width = 200
                .Height = 12
                .FlatStyle = FlatStyle.Standard
            End With
            ' Fires both on user selection and when pAddStatusInputsECIentryPointParams sets
            ' SelectedIndex, so the value is sent in both cases.
            AddHandler cbxGeneralECIentryPoint.SelectedIndexChanged, AddressOf Me.hGeneralECIentryPointValueChange
            pnlGeneralECI.Controls.Add(cbxGeneralECIentryPoint)

            pnlMonitorEstado = New Panel

            lblSalidaMonitorEstado = New Label
            With lblSalidaMonitorEstado
                .Text = $"{My.Resources.SalidasEstadoSistema}  -  {My.Resources.Configuracion}:"
                .Left = 5
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
                .Top = 4
            End With
            pnlMonitorEstado.Controls.Add(lblSalidaMonitorEstado)

            cbxSalidaMonitorEstadoConfig = New ComboBox
            With cbxSalidaMonitorEstadoConfig
                .Left = lblSalidaMonitorEstado.Right + 5
                .Top = 2
                .Width = 200
                .Height = 12
                .FlatStyle = FlatStyle.Standard
            End With
            ' pSetStatusOutConfig selects by index into this list, while the handler sends the
            ' selected item itself.
            cbxSalidaMonitorEstadoConfig.Items.AddRange(COMBO_OPS_STATUS_OUT_CONFIG)
            ' A relaxed delegate conversion lets the handler, which takes no parameters, attach to
            ' this event and to the NC check box's MouseClick; either change sends both values
            ' together.
            AddHandler cbxSalidaMonitorEstadoConfig.SelectedIndexChanged, AddressOf Me.hSalidaMonitorEstadoConfigValueChange
            pnlMonitorEstado.Controls.Add(cbxSalidaMonitorEstadoConfig)

            lblSalidaMonitorEstadoModoNC = New Label
            With lblSalidaMonitorEstadoModoNC
                .Text = $"{My.Resources.NCMode}:"
                .Left = cbxSalidaMonitorEstadoConfig.Right + 10
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
                .Top = 4
            End With
            pnlMonitorEstado.Controls.Add(lblSalidaMonitorEstadoModoNC)

            chkSalidaMonitorEstadoModoNC = New CheckBox
            With chkSalidaMonitorEstadoModoNC
                .FlatStyle = FlatStyle.Popup
                .Left = lblSalidaMonitorEstadoModoNC.Right + 5
                .Top = 0
                .Width = 20
            End With
            ' MouseClick rather than CheckedChanged means only a mouse click sends the setting;
            ' assigning Checked in pSetStatusOutConfig raises no MouseClick, so an incoming value
            ' is not echoed back.
            AddHandler chkSalidaMonitorEstadoModoNC.MouseClick, AddressOf Me.hSalidaMonitorEstadoConfigValueChange
            pnlMonitorEstado.Controls.Add(chkSalidaMonitorEstadoModoNC)

            pnlECIqueueVAmsgs = New Panel
            lblECIqueueVAmsgs = New Label
            With lblECIqueueVAmsgs
                .Text = $"{My.Resources.ECIqueueVAmsgs}:"
                .Left = 5
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
                .Top = 4
            End With
            pnlECIqueueVAmsgs.Controls.Add(lblECIqueueVAmsgs)

            chkECIqueueVAmsgs = New CheckBox
            With chkECIqueueVAmsgs
                .FlatStyle = FlatStyle.Popup
                .Left = lblECIqueueVAmsgs.Right + 5
                .Top = 0
                .Width = 20
            End With
            ' Same MouseClick pattern, so pSetECIqueueVAmsgs can set the box without sending
            ' anything.
            AddHandler chkECIqueueVAmsgs.MouseClick, AddressOf Me.hECIqueueVAmsgsChanged
            pnlECIqueueVAmsgs.Controls.Add(chkECIqueueVAmsgs)


            pnlECIautoReset = New Panel
            lblECIautoReset = New Label
            With lblECIautoReset
                .Text = $"{My.Resources.ECIAutoReset}:"
                .Left = 5
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
                .Top = 4
            End With
            pnlECIautoReset.Controls.Add(lblECIautoReset)

            chkECIautoReset = New CheckBox
            With chkECIautoReset
                .FlatStyle = FlatStyle.Popup
                .Left = lblECIautoReset.Right + 5
                .Top = 0
                .Width = 20
            End With
            ' Same MouseClick pattern as the other check boxes; pSetECIautoReset sets it without
            ' raising a change.
            AddHandler chkECIautoReset.MouseClick, AddressOf Me.hECIautoResetCheckedChanged
            pnlECIautoReset.Controls.Add(chkECIautoReset)


            pnlRecOutActiveHigh = New Panel
            lblRecOutActiveHigh = New Label
            With lblRecOutActiveHigh
                .Text = $"{My.Resources.RecOutActiveHigh}:"
                .Left = 5
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
                .Top = 4
            End With
            pnlRecOutActiveHigh.Controls.Add(lblRecOutActiveHigh)

            chkRecOutActiveHigh = New CheckBox
            With chkRecOutActiveHigh
                .FlatStyle = FlatStyle.Popup
                .Left = lblRecOutActiveHigh.Right + 5
                .Top = 0
                .Width = 20
            End With
            ' Same MouseClick pattern; pSetRecOutActiveHigh sets it without raising a change.
            AddHandler chkRecOutActiveHigh.MouseClick, AddressOf Me.hRecOutActiveHighCheckedChanged
            pnlRecOutActiveHigh.Controls.Add(chkRecOutActiveHigh)

            lblStatusInputsTitle = New Label
            With lblStatusInputsTitle
                .Text = My.Resources.EntradasDeEstado
                .BackColor = Color.FromArgb(200, 200, 200)
                .Height = 30
                .Dock = DockStyle.Top
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .TextAlign = ContentAlignment.MiddleLeft
                .Padding = New Padding(5, 0, 0, 0)
            End With

            ' WinForms lays out docked controls in reverse z-order, and Controls.Add puts each new
            ' control at the back, so this adding order decides how the Top-docked rows stack.
            .Controls.Add(pnlECIqueueVAmsgs)
            .Controls.Add(pnlECIautoReset)
            .Controls.Add(pnlGeneralECI)
            .Controls.Add(lblStatusInputsTitle)
            .Controls.Add(pnlRecOutActiveHigh)
            .Controls.Add(pnlMonitorEstado)


            pnlMonitorEstado.Height = 30
            pnlMonitorEstado.Dock = DockStyle.Top


            pnlRecOutActiveHigh.Height = 30
            pnlRecOutActiveHigh.Dock = DockStyle.Top


            pnlGeneralECI.Height = 30
            pnlGeneralECI.Dock = DockStyle.Top

            pnlECIautoReset.Height = 30
            pnlECIautoReset.Dock = DockStyle.Top

            pnlECIqueueVAmsgs.Height = 30
            pnlECIqueueVAmsgs.Dock = DockStyle.Top

        End With

        ' The sort-compare and selection events come from the template form, not straight from the
        ' grid.
        AddHandler frmStatusInputsListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf Me.pEditCell
        AddHandler frmStatusInputsListDatagrid.dgvShowInfo.CellEndEdit, AddressOf Me.pCellEndEdit
        AddHandler frmStatusInputsListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf Me.pCellBeginEdit
        AddHandler frmStatusInputsListDatagrid.evSortCompare, AddressOf Me.pSortCompare
        AddHandler frmStatusInputsListDatagrid.evSelectionChanged, AddressOf Me.pSelectionChanged

        frmStatusInputsListDatagrid.Hide()
    End Sub

    Private lblStatusInputsTitle As Label

    Private lblGeneralECIentryPoint As Label
    Private cbxGeneralECIentryPoint As ComboBox
    Private pnlGeneralECI As Panel

    Private lblSalidaMonitorEstado As Label
    Private lblSalidaMonitorEstadoConfig As Label
    Private cbxSalidaMonitorEstadoConfig As ComboBox
    Private lblSalidaMonitorEstadoModoNC As Label
    Private chkSalidaMonitorEstadoModoNC As CheckBox
    Private pnlMonitorEstado As Panel

    Private pnlECIautoReset As Panel
    Private lblECIautoReset As Label
    Private chkECIautoReset As CheckBox

    Private pnlECIqueueVAmsgs As Panel
    Private lblECIqueueVAmsgs As Label
    Private chkECIqueueVAmsgs As CheckBox


    Private pnlRecOutActiveHigh As Panel
    Private lblRecOutActiveHigh As Label
    Private chkRecOutActiveHigh As CheckBox


#Region "IDisposable Support"
    Private disposedValue As Boolean

    ''' <summary>
    ''' Only the managed path, disposing True, does any work: it marks the instance and disposes the
    ''' hosted form, so repeated calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmStatusInputsListDatagrid.Dispose()
            End If
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
#Region "refresh data"
    ''' <summary>
    ''' Tells the caller a refill has been requested and pDataRefreshed has not yet been called.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function
    ''' <summary>
    ''' Acts once per request: after the first call clears the flag, later calls do nothing until
    ''' pNeedDataRefresh or pShowList sets it again.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)
        If _needDataRefresh = True Then
            _needDataRefresh = False
            If Not idCol Is Nothing Then
                If idCol.Count > 0 Then
                    Dim rowHdrIndex As Integer
                    With frmStatusInputsListDatagrid.dgvShowInfo
                        ' Walks backwards so that removing a row does not shift the rows still to
                        ' be visited.
                        For rowIndex As Integer = .Rows.Count - 1 To 0 Step -1
                            rowHdrIndex = .Rows(rowIndex).Index
                            ' Index equals rowIndex here, so this test keeps row 0, the add row.
                            If rowHdrIndex > 0 Then
                                ' Collection.Contains looks up keys, so idCol must hold the
                                ' current ids as keys in CInt text form; a cell holding "007" is
                                ' looked up as "7". ID cells must hold text that CInt can convert.
                                If idCol.Contains(CInt(.Rows(rowIndex).Cells(COLS.ID).Value).ToString) = False Then
                                    .Rows.Remove(.Rows(rowIndex))
                                End If
                            End If
                        Next
                    End With
                Else
                    ' An empty collection means no entries exist, so every data row goes and only
                    ' the add row stays.
                    pClearList()
                End If
            Else
                ' Nothing is treated the same as an empty collection.
                pClearList()
            End If
        End If
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' With On Error Resume Next, any failing statement is skipped and the method goes on with the
    ''' next one.
    ''' </summary>
    Public Sub pAddStatusInputsECIentryPointParams(value As String, Optional eciComboOptions() As String = Nothing)
        On Error Resume Next
        Dim updateEciComboOptions As Boolean = False

        ' While the drop-down is open, nothing changes, so the list is not rebuilt under the user.
        If cbxGeneralECIentryPoint.DroppedDown = True Then Exit Sub
        ' The items are rebuilt only if the count differs or an element differs in order; with
        ' items {A,B} and options {A,C}, index 1 differs, so the list is cleared and refilled.
        If (eciComboOptions Is Nothing) = False Then
            If cbxGeneralECIentryPoint.Items.Count <> eciComboOptions.Length Then
                updateEciComboOptions = True
            Else
                For cnt As Integer = 0 To eciComboOptions.Length - 1
                    If eciComboOptions(cnt) <> cbxGeneralECIentryPoint.Items(cnt) Then updateEciComboOptions = True : Exit For
                Next
            End If
            If updateEciComboOptions = True Then
                cbxGeneralECIentryPoint.Items.Clear()
                cbxGeneralECIentryPoint.Items.AddRange(eciComboOptions)
            End If
        End If
        ' Selects only when the value is in the list and not already selected. IndexOf picks
        ' the first item equal to the value. This selection raises
        ' SelectedIndexChanged, and so hGeneralECIentryPointValueChange runs.
        If cbxGeneralECIentryPoint.Items.Contains(value) And (cbxGeneralECIentryPoint.SelectedItem <> value) Then
            cbxGeneralECIentryPoint.SelectedIndex = cbxGeneralECIentryPoint.Items.IndexOf(value)
        End If

    End Sub
    ''' <summary>
    ''' mode is an index into COMBO_OPS_STATUS_OUT_CONFIG; an out-of-range value throws after the
    ''' check box is already set, and the Catch swallows it.
    ''' </summary>
    Public Sub pSetStatusOutConfig(nc As Boolean, mode As Integer)
        Try
            chkSalidaMonitorEstadoModoNC.Checked = nc
            ' When the index changes, SelectedIndexChanged runs
            ' hSalidaMonitorEstadoConfigValueChange, which sends the NC flag and the config back
            ' out.
            cbxSalidaMonitorEstadoConfig.SelectedIndex = mode


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Assigning Checked raises no MouseClick, so the value is shown without being sent back.
    ''' </summary>
    Public Sub pSetECIautoReset(ea As Boolean)
        Try
            chkECIautoReset.Checked = ea

        Catch ex As Exception

        End Try
    End Sub
    Public Sub pSetECIqueueVAmsgs(eq As Boolean)
        Try
            chkECIqueueVAmsgs.Checked = eq


        Catch ex As Exception

        End Try
    End Sub
    Public Sub pSetRecOutActiveHigh(ah As Boolean)
        Try
            chkRecOutActiveHigh.Checked = ah
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Updates the row whose ID matches, or builds and appends a new one. The match is the first
    ''' row whose ID value equals id, and row 0 is searched too, so an empty id matches the add row,
    ''' whose ID is String.Empty.
    ''' </summary>
    Public Sub pAddStatusInputListEntry(id As String, desc As String, line As String, fault As String, enable As Boolean, supervision As Boolean, ncmode As Boolean, status As String)
        Dim iRow As DataGridViewRow = Nothing
        Dim agregar As Boolean = True
        For Each iRow In frmStatusInputsListDatagrid.dgvShowInfo.Rows
            If iRow.Cells(COLS.ID).Value = id Then : agregar = False : Exit For : End If
        Next
        If agregar = True Then
            ' FlatStyle is set only on rows created here; an existing row keeps its cells.
            iRow = New System.Windows.Forms.DataGridViewRow
            iRow.CreateCells(frmStatusInputsListDatagrid.dgvShowInfo)
            CType(iRow.Cells(COLS.ENABLE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            CType(iRow.Cells(COLS.SUPERVISION), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            CType(iRow.Cells(COLS.NCMODE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE

        End If
        With iRow
            .Cells(COLS.ID).Value = id
            .Cells(COLS.DESC).Value = desc
            .Cells(COLS.LINE).Value = line
            .Cells(COLS.FAULT).Value = fault
            .Cells(COLS.ENABLE).Value = enable
            .Cells(COLS.SUPERVISION).Value = supervision
            .Cells(COLS.STATE).Value = status
            .Cells(COLS.FILL).Value = String.Empty

            ' AC, DC, battery and internal power fault rows get NC mode and enable forced to False
            ' and locked, whatever values came in.
            If desc = My.Resources.FalloAC OrElse desc = My.Resources.FalloDC OrElse desc = My.Resources.FalloBateria OrElse desc = My.Resources.InternalAcDcPower Then
                .Cells(COLS.NCMODE).ReadOnly = True
                .Cells(COLS.NCMODE).Value = False
                .Cells(COLS.ENABLE).ReadOnly = True
                .Cells(COLS.ENABLE).Value = False
            Else
                .Cells(COLS.NCMODE).ReadOnly = False
                .Cells(COLS.NCMODE).Value = ncmode
                .Cells(COLS.ENABLE).ReadOnly = False
                .Cells(COLS.ENABLE).Value = enable
            End If
            ' The emergency input is matched regardless of case and has its three check boxes
            ' locked, keeping the values given above.
            If desc.ToUpper = My.Resources.Emergencia.ToUpper Then
                .Cells(COLS.NCMODE).ReadOnly = True
                .Cells(COLS.SUPERVISION).ReadOnly = True
                .Cells(COLS.ENABLE).ReadOnly = True
            End If

        End With
        If agregar = True Then
            ' The row goes to the end; nothing re-sorts the grid here.
            frmStatusInputsListDatagrid.dgvShowInfo.Rows.Add(iRow)
        End If

    End Sub

    ''' <summary>
    ''' Changes only the STATE cell of the first row with that ID; an unknown id changes nothing.
    ''' </summary>
    Public Sub pSetEciStatus(id As String, status As String)
        For Each iRow As DataGridViewRow In frmStatusInputsListDatagrid.dgvShowInfo.Rows
            If iRow.Cells(COLS.ID).Value = id Then
                iRow.Cells(COLS.STATE).Value = status
                Return
            End If
        Next
    End Sub


    ''' <summary>
    ''' Editing is allowed only when SysCtrlActive is True and
    ''' fbGetCurrentSystemTreeNodeKeyIsNeoBackup returns False; otherwise the grid and every
    ''' settings panel are locked.
    ''' </summary>
    Public Sub pShowList(showDeviceKey As String, ismaster As Boolean)
        With frmStatusInputsListDatagrid.dgvShowInfo
            _showDeviceKey = showDeviceKey
            frmStatusInputsListDatagrid.lblTopBarTitle.Text = My.Resources.SalidasDeEstado
            .ReadOnly = (Not General.Sistema.SysStatus.SysCtrlActive) Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
            pnlRecOutActiveHigh.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
            pnlMonitorEstado.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
            pnlGeneralECI.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
            pnlECIqueueVAmsgs.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
            pnlECIautoReset.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())

            ' Relies on the constructor's add row being at index 0.
            .Rows(0).Visible = False
            .Columns.Item(COLS.ID).ReadOnly = True
            .Columns.Item(COLS.DESC).ReadOnly = True
            .Columns.Item(COLS.LINE).ReadOnly = True
            .Columns.Item(COLS.FAULT).ReadOnly = True
            ' These are column-level flags; cells locked in pAddStatusInputListEntry stay
            ' read-only whatever the column says.
            .Columns.Item(COLS.ENABLE).ReadOnly = False
            .Columns.Item(COLS.SUPERVISION).ReadOnly = False

            .Columns.Item(COLS.STATE).ReadOnly = True
            .Columns.Item(COLS.FILL).ReadOnly = True
        End With
        frmStatusInputsListDatagrid.Show()
        ' A master shows all five panels, so the area is 30 for the title plus 5 × 30, which is
        ' 180. Otherwise only the status output panel shows, and the area is 30 + 30 = 60.
        If ismaster = True Then
            pnlGeneralECI.Show()
            pnlMonitorEstado.Show()
            pnlECIautoReset.Show()
            pnlECIqueueVAmsgs.Show()
            pnlRecOutActiveHigh.Show()

            pnlGeneralECI.Top = 5
            pnlECIautoReset.Top = pnlGeneralECI.Bottom
            pnlECIqueueVAmsgs.Top = pnlECIautoReset.Bottom
            pnlMonitorEstado.Top = pnlECIautoReset.Bottom
            pnlRecOutActiveHigh.Top = pnlMonitorEstado.Bottom
            frmStatusInputsListDatagrid.pnlSpecialParameters.Height = lblStatusInputsTitle.Height + pnlGeneralECI.Height + pnlMonitorEstado.Height + pnlECIautoReset.Height + pnlRecOutActiveHigh.Height + pnlECIqueueVAmsgs.Height
        Else
            pnlGeneralECI.Hide()
            pnlMonitorEstado.Show()
            pnlECIautoReset.Hide()
            pnlECIqueueVAmsgs.Hide()
            pnlRecOutActiveHigh.Hide()

            pnlGeneralECI.Top = 0
            pnlECIautoReset.Top = 0
            pnlECIqueueVAmsgs.Top = 0
            pnlMonitorEstado.Top = 5
            pnlRecOutActiveHigh.Top = 0
            frmStatusInputsListDatagrid.pnlSpecialParameters.Height = lblStatusInputsTitle.Height + pnlMonitorEstado.Height
        End If

        ' Sets the flag and then asks for data; the caller is expected to push entries and then
        ' call pDataRefreshed to prune stale rows.
        pNeedDataRefresh()
        frmStatusInputsListDatagrid.dgvShowInfo.ClearSelection()

        pRaiseStartRefresh()
    End Sub

    ''' <summary>
    ''' Hides the view and raises stop refresh, so updates for the list end while it is not shown.
    ''' </summary>
    Public Sub pHideList()
        frmStatusInputsListDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Removes rows from the end while more than one remains, so the add row at index 0 always
    ''' stays.
    ''' </summary>
    Public Sub pClearList()
        While frmStatusInputsListDatagrid.dgvShowInfo.Rows.Count > 1
            frmStatusInputsListDatagrid.dgvShowInfo.Rows.RemoveAt(frmStatusInputsListDatagrid.dgvShowInfo.Rows.Count - 1)
        End While
        ' SortedColumn is Nothing and SortOrder is None when the grid is not sorted, and these
        ' fields take those values as they are.
        _sortingColumn = frmStatusInputsListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmStatusInputsListDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmStatusInputsListDatagrid.Visible
    End Function
    Public Function fbIsInEditMode() As Boolean
        Return frmStatusInputsListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function
    Public Function fsWhichDevice() As String

        Return _showDeviceKey

    End Function
    Public Sub pShowGeneralECIentryPoint(show As Boolean)

    End Sub

#End Region
#Region "requests"
    ''' <summary>
    ''' Sets the flag before raising, so the next pDataRefreshed prunes.
    ''' </summary>
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseStatusInputsStartRefresh(My.Resources.ActualizandoEntradasDeEstado)
    End Sub
    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseStatusInputsStopRefresh()
    End Sub
    ''' <summary>
    ''' Same effect as pRaiseStartRefresh, with the flag set through pNeedDataRefresh.
    ''' </summary>
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raiseStatusInputsStartRefresh(My.Resources.ActualizandoEntradasDeEstado)
    End Sub
#End Region
#Region "add entry"
    ''' <summary>
    ''' Every cell given a value here is also made read-only, so the placeholder row cannot be
    ''' edited; its back color marks it, and the template is told it exists through rowAddPresent.
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim row As New DataGridViewRow
        row.CreateCells(frmStatusInputsListDatagrid.dgvShowInfo)
        row.Cells(COLS.ID).Value = String.Empty
        row.Cells(COLS.ID).ReadOnly = True
        row.Cells(COLS.DESC).Value = String.Empty
        row.Cells(COLS.DESC).ReadOnly = True
        row.Cells(COLS.LINE).Value = String.Empty
        row.Cells(COLS.LINE).ReadOnly = True
        row.Cells(COLS.FAULT).Value = String.Empty
        row.Cells(COLS.FAULT).ReadOnly = True
        row.Cells(COLS.ENABLE).Value = False
        row.Cells(COLS.ENABLE).ReadOnly = True
        row.Cells(COLS.SUPERVISION).Value = False
        row.Cells(COLS.SUPERVISION).ReadOnly = True

        row.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
        frmStatusInputsListDatagrid.dgvShowInfo.Rows.Add(row)
        frmStatusInputsListDatagrid.rowAddPresent = True
    End Sub

#End Region
#Region "eventos"
    ''' <summary>
    ''' Starts editing on a single click in a check-box cell, but only while no refresh is pending
    ''' and the row's ID is not Nothing. The add row has an empty, non-Nothing ID, yet its cells are
    ''' read-only, so nothing changes there.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmStatusInputsListDatagrid.evDgvShowInfoCellClick
        With frmStatusInputsListDatagrid.dgvShowInfo
            Dim row As DataGridViewRow = .Rows(e.RowIndex)

            If (row.Cells(e.ColumnIndex).GetType() Is GetType(DataGridViewCheckBoxCell)) Then
                If Not (row.Cells(COLS.ID).Value Is Nothing) Then
                    ' False leaves the cell content unselected when editing starts.
                    If _needDataRefresh = False Then .BeginEdit(False)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' RowIndex -1 is the header row, where there is nothing to edit.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)

        If e.RowIndex <> -1 Then
            frmStatusInputsListDatagrid.dgvShowInfo.BeginEdit(True)
        End If

    End Sub

    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        _oldCellVal = frmStatusInputsListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
    End Sub
    ''' <summary>
    ''' Only the three check-box columns raise anything; the row is identified by its description,
    ''' not its ID, and the new value is sent as Boolean.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Dim row As DataGridViewRow = frmStatusInputsListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim newVal As Object = row.Cells(e.ColumnIndex).Value
        ' With late binding this compares the values, so re-committing the same value raises
        ' nothing.
        If _oldCellVal <> newVal Then

            If e.ColumnIndex = COLS.ENABLE Then
                clsNEOcGUI.raiseStatusInputEnable(_showDeviceKey, CStr(row.Cells(COLS.DESC).Value), CBool(row.Cells(COLS.ENABLE).Value))
            ElseIf e.ColumnIndex = COLS.SUPERVISION Then
                clsNEOcGUI.raiseStatusInputEditFunction(_showDeviceKey, CStr(row.Cells(COLS.DESC).Value), CBool(row.Cells(COLS.SUPERVISION).Value))
            ElseIf e.ColumnIndex = COLS.NCMODE Then
                clsNEOcGUI.raiseStatusInputEditNCMode(_showDeviceKey, CStr(row.Cells(COLS.DESC).Value), CBool(row.Cells(COLS.NCMODE).Value))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Any comparison that involves row 0 is marked handled with SortResult left at 0, so the add
    ''' row compares equal to every row.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        If (e.RowIndex1 = 0) Or (e.RowIndex2 = 0) Then : e.Handled = True : Exit Sub : End If
        ' IDs are compared as integers, so "9" sorts before "10" (SortResult -1) instead of after
        ' it as text; any other column falls back to the grid's default comparison.
        If e.Column.Index = COLS.ID Then
            Dim rowid1 As Integer = CInt(frmStatusInputsListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value)
            Dim rowid2 As Integer = CInt(frmStatusInputsListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value)
            If rowid1 > rowid2 Then
                e.SortResult = 1
            ElseIf rowid2 > rowid1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If
    End Sub

    Private Sub pSelectionChanged(sender As Object, e As EventArgs)
    End Sub

    Private Sub hGeneralECIentryPointValueChange(sender As Object, e As EventArgs)
        On Error Resume Next
        ' SelectedItem can be sent whether the change came from the user or from
        ' pAddStatusInputsECIentryPointParams.
        clsNEOcGUI.raiseSetNeoECIGeneralEntryPoint(cbxGeneralECIentryPoint.SelectedItem)
    End Sub
    ''' <summary>
    ''' Serves both the combo and the NC check box; it sends the selected item text, not the index
    ''' that pSetStatusOutConfig takes in.
    ''' </summary>
    Private Sub hSalidaMonitorEstadoConfigValueChange()
        On Error Resume Next
        clsNEOcGUI.raiseSetNeoStatusOutConfig(chkSalidaMonitorEstadoModoNC.Checked, cbxSalidaMonitorEstadoConfig.SelectedItem)
    End Sub
    ''' <summary>
    ''' On Error Resume Next means a failure in the raise call is dropped with no report.
    ''' </summary>
    Private Sub hECIautoResetCheckedChanged()
        On Error Resume Next
        clsNEOcGUI.raiseSetNeoECIautoReset(chkECIautoReset.Checked)
    End Sub
    Private Sub hECIqueueVAmsgsChanged()
        On Error Resume Next
        clsNEOcGUI.raiseSetNeoECIqueueVAmsgs(chkECIqueueVAmsgs.Checked)
    End Sub
    Private Sub hRecOutActiveHighCheckedChanged()
        On Error Resume Next
        clsNEOcGUI.raiseSetNeoRecOutActiveHigh(chkRecOutActiveHigh.Checked)
    End Sub

#End Region
End Class

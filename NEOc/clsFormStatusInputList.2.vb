' Builds and drives a hosted grid page that lists the status inputs of one device, with a panel of
' device-wide settings above it, and turns user edits into notifications raised through
' clsNEOcGUI. The caller opens the page for a device key with pShowList, which marks the data as
' stale and raises the start-refresh event. Rows are then added or updated one by one through
' pAddStatusInputListEntry and pSetEciStatus. pDataRefreshed, called with the current set of IDs,
' ends the cycle and drops rows that no longer exist. Row 0 is a hidden placeholder row created in
' the constructor, and the removal and sort code treats index 0 as that row.
Imports NEOc.clsNEOcGUI

Public Class clsFormStatusInputList
    Implements IDisposable

    ''' <summary>
    ''' Grid column indexes. The constructor adds the columns in exactly this order, so each
    ''' member's value is the position later used with Columns(), Item() and Cells().
    ''' </summary>
    Private Enum COLS
        ID
        DESC
        LINE
        FAULT
        ENABLE
        SUPERVISION
        NCMODE
        STATE
        FILL
    End Enum

    ''' <summary>
    ''' Hosted child form that holds the grid, the top bar and the special-parameters panel.
    ''' WithEvents lets DataGridView1_CellClick handle its evDgvShowInfoCellClick event.
    ''' </summary>
    Public WithEvents frmStatusInputsListDatagrid As clsFrmDatagridTemplate = Nothing
    Private _disposed As Boolean = False

    ''' <summary>
    ''' True while the grid content is stale. pNeedDataRefresh, pShowList and pRaiseStartRefresh set
    ''' it, and only pDataRefreshed clears it. While it is True, single-click checkbox editing is
    ''' held back.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    ''' <summary>
    ''' Cell value captured in pCellBeginEdit and compared in pCellEndEdit to decide whether an edit
    ''' notification must be raised.
    ''' </summary>
    Private _oldCellVal As Object = Nothing

    ''' <summary>
    ''' Sort column and order. They start as ascending by ID in the constructor and are overwritten
    ''' from the grid in pClearList.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection

    'Variable para identificar el dispositivo cuyos parametros me estan mostrando actualmente
    Private _showDeviceKey As String = String.Empty

    'Paneles y controles con parametros generales a todos los dispositivos
    Private lblStatusInputsTitle As System.Windows.Forms.Label

    ' Grupo de controles de interfaz humana de las entradas de estado que gestionan el algoritmo de inclusión de bateria
    Private pnlGeneralECI As Panel
    Private lblGeneralECIentryPoint As System.Windows.Forms.Label
    Private cbxGeneralECIentryPoint As System.Windows.Forms.ComboBox

    ' Grupo de controles de interfaz humana de las salidas de monitorización de estado
    Private pnlMonitorEstado As System.Windows.Forms.Panel
    Private lblSalidaMonitorEstado As System.Windows.Forms.Label
    Private lblSalidaMonitorEstadoConfig As System.Windows.Forms.Label
    Private cbxSalidaMonitorEstadoConfig As System.Windows.Forms.ComboBox
    Private lblSalidaMonitorEstadoModoNC As System.Windows.Forms.Label
    Private chkSalidaMonitorEstadoModoNC As CheckBox

    ' Grupo de controles para la gestión de ajustes generales de ECI
    Private pnlECIautoReset As System.Windows.Forms.Panel
    Private lblECIautoReset As System.Windows.Forms.Label
    Private chkECIautoReset As System.Windows.Forms.CheckBox

    ' Grupo de controles para la gestión de ajustes generales de ECI
    Private pnlECIqueueVAmsgs As System.Windows.Forms.Panel
    Private lblECIqueueVAmsgs As System.Windows.Forms.Label
    Private chkECIqueueVAmsgs As System.Windows.Forms.CheckBox

    ' Grupo de controles para gestionar la salida de reconocimiento de estado de entradas activas a nivel alto
    Private pnlRecOutActiveHigh As System.Windows.Forms.Panel
    Private lblRecOutActiveHigh As System.Windows.Forms.Label
    Private chkRecOutActiveHigh As System.Windows.Forms.CheckBox

    Private disposedValue As Boolean

    Public Sub New()

        frmStatusInputsListDatagrid = New clsFrmDatagridTemplate
        ' TopLevel False lets the form be embedded as a child control, and Dock Fill makes it take
        ' its host's whole area.
        frmStatusInputsListDatagrid.TopLevel = False
        frmStatusInputsListDatagrid.Dock = DockStyle.Fill
        frmStatusInputsListDatagrid.Hide()

        frmStatusInputsListDatagrid.lblTopBarTitle.Text = String.Empty
        frmStatusInputsListDatagrid.pnlTopBar.Height = 25
        With frmStatusInputsListDatagrid.dgvShowInfo

            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Columns must be added in COLS order. Text columns are fetched back by index right
            ' after Add. The three checkbox columns land at ENABLE, SUPERVISION and NCMODE (4, 5,
            ' 6) only because they follow the four text columns.
            With .Columns
                .Add(COLS.ID, My.Resources.StringResources.Id)
                With .Item(COLS.ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    ' ID is the only column with automatic sorting. It is hidden, and its numeric
                    ' order comes from pSortCompare.
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Visible = False
                End With
                .Add(COLS.DESC, My.Resources.StringResources.Descripcion)
                With .Item(COLS.DESC)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 200
                    .FillWeight = 200
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With
                .Add(COLS.LINE, My.Resources.StringResources.Linea)
                With .Item(COLS.LINE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With
                .Add(COLS.FAULT, My.Resources.StringResources.Fallo)
                With .Item(COLS.FAULT)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                'Habilitada/Inhibida
                Dim isEnabledCol = New DataGridViewCheckBoxColumn()
                isEnabledCol.HeaderText = My.Resources.StringResources.Habilitar
                isEnabledCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                isEnabledCol.MinimumWidth = 10
                isEnabledCol.Width = 100
                isEnabledCol.FillWeight = 100
                isEnabledCol.SortMode = DataGridViewColumnSortMode.NotSortable
                isEnabledCol.Resizable = DataGridViewTriState.False
                isEnabledCol.CellTemplate = New DataGridViewCheckBoxCell
                .Add(isEnabledCol)

                'Funcion de supervision (ON/OFF)
                Dim isSupervisionCol = New DataGridViewCheckBoxColumn()
                isSupervisionCol.HeaderText = My.Resources.StringResources.Supervision
                isSupervisionCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                isSupervisionCol.MinimumWidth = 10
                isSupervisionCol.Width = 100
                isSupervisionCol.FillWeight = 100
                isSupervisionCol.SortMode = DataGridViewColumnSortMode.NotSortable
                isSupervisionCol.Resizable = DataGridViewTriState.False
                isSupervisionCol.CellTemplate = New DataGridViewCheckBoxCell
                .Add(isSupervisionCol)

                'Tipo NC mode
                Dim isNCmodeCol = New DataGridViewCheckBoxColumn()
                isNCmodeCol.HeaderText = My.Resources.StringResources.NCMode
                isNCmodeCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                isNCmodeCol.MinimumWidth = 10
                isNCmodeCol.Width = 100
                isNCmodeCol.FillWeight = 100
                isNCmodeCol.SortMode = DataGridViewColumnSortMode.NotSortable
                isNCmodeCol.Resizable = DataGridViewTriState.False
                isNCmodeCol.CellTemplate = New DataGridViewCheckBoxCell
                .Add(isNCmodeCol)

                'Leyenda de estado
                .Add(COLS.STATE, My.Resources.StringResources.Estado)
                With .Item(COLS.STATE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                'Columna Fill
                .Add(COLS.FILL, "")
                ' Read-only filler column that takes the remaining width under the grid's Fill
                ' sizing mode, while the other columns keep their fixed widths because their
                ' AutoSizeMode is None.
                With .Item(COLS.FILL)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

            End With

            ' Default sort state is ascending by ID until pClearList copies the grid's actual sort
            ' state.
            _sortingColumn = .Columns.Item(COLS.ID)
            _sortDirection = SortOrder.Ascending
        End With

        ' The placeholder row must exist before any data row, because pClearList, pDataRefreshed
        ' and pSortCompare treat index 0 as this row. CreateCells inside it needs the columns
        ' above to be in place already.
        pAddRowAdd()

        ' This starting height is replaced in pShowList by the summed height of the title and the
        ' visible panels.
        With frmStatusInputsListDatagrid.pnlSpecialParameters
            .Height = 200
            .Show()

            pnlGeneralECI = New Panel
            lblGeneralECIentryPoint = New Label
            With lblGeneralECIentryPoint
                .Text = My.Resources.StringResources.ECIgeneralPuntoEntrada
                .Left = 5
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular)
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
            AddHandler cbxGeneralECIentryPoint.SelectedIndexChanged, AddressOf hGeneralECIentryPointValueChange
            pnlGeneralECI.Controls.Add(cbxGeneralECIentryPoint)

            pnlMonitorEstado = New Panel
            lblSalidaMonitorEstado = New Label
            With lblSalidaMonitorEstado
                .Text = My.Resources.StringResources.SalidasEstadoSistema + "  -  " + My.Resources.StringResources.Configuracion + ":"
                .Left = 5
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular)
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
                ' The selected position in this list is what hSalidaMonitorEstadoConfigValueChange
                ' sends as the mode, and pSetStatusOutConfig selects by the same position.
                .Items.AddRange(COMBO_OPS_STATUS_OUT_CONFIG)
            End With
            ' Changing SelectedIndex from code, as pSetStatusOutConfig does, also fires this
            ' handler and so can raise the config event.
            AddHandler cbxSalidaMonitorEstadoConfig.SelectedIndexChanged, AddressOf hSalidaMonitorEstadoConfigValueChange
            pnlMonitorEstado.Controls.Add(cbxSalidaMonitorEstadoConfig)

            lblSalidaMonitorEstadoModoNC = New Label
            With lblSalidaMonitorEstadoModoNC
                .Text = My.Resources.StringResources.NCMode + ":"
                .Left = cbxSalidaMonitorEstadoConfig.Right + 10
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular)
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
            ' MouseClick rather than CheckedChanged means only user clicks reach the handler, so
            ' the pSet methods can change Checked without echoing a change back. VB relaxed
            ' delegate conversion lets a parameterless handler subscribe. The checkboxes below
            ' follow the same pattern.
            AddHandler chkSalidaMonitorEstadoModoNC.MouseClick, AddressOf hSalidaMonitorEstadoConfigValueChange
            pnlMonitorEstado.Controls.Add(chkSalidaMonitorEstadoModoNC)

            'en este checkbox definimos si la cola de mensajes de alarma de las entradas por activación consecutiva debe ir a parar a una unica cola (True) o a 8 independientes (False)
            pnlECIqueueVAmsgs = New Panel
            lblECIqueueVAmsgs = New Label
            With lblECIqueueVAmsgs
                .Text = My.Resources.StringResources.ECIqueueVAmsgs + ":"
                .Left = 5
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular)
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
            AddHandler chkECIqueueVAmsgs.MouseClick, AddressOf hECIqueueVAmsgsChanged
            pnlECIqueueVAmsgs.Controls.Add(chkECIqueueVAmsgs)

            pnlECIautoReset = New Panel
            lblECIautoReset = New Label
            With lblECIautoReset
                .Text = My.Resources.StringResources.ECIAutoReset + ":"
                .Left = 5
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular)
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
            AddHandler chkECIautoReset.MouseClick, AddressOf hECIautoResetCheckedChanged
            pnlECIautoReset.Controls.Add(chkECIautoReset)

            pnlRecOutActiveHigh = New Panel
            lblRecOutActiveHigh = New Label
            With lblRecOutActiveHigh
                .Text = My.Resources.StringResources.RecOutActiveHigh + ":"
                .Left = 5
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular)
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
            AddHandler chkRecOutActiveHigh.MouseClick, AddressOf hRecOutActiveHighCheckedChanged
            pnlRecOutActiveHigh.Controls.Add(chkRecOutActiveHigh)

            lblStatusInputsTitle = New Label
            With lblStatusInputsTitle
                .Text = My.Resources.StringResources.EntradasDeEstado
                .BackColor = Color.FromArgb(200, 200, 200)
                .Height = 30
                .Dock = DockStyle.Top
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular)
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                .Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
            End With

            ' All panels and the title are docked to the top, so their vertical order comes from
            ' their order in this Controls collection, not from the Top values assigned later.
            .Controls.Add(pnlECIqueueVAmsgs)
            .Controls.Add(pnlECIautoReset)
            .Controls.Add(pnlGeneralECI)
            .Controls.Add(lblStatusInputsTitle)
            .Controls.Add(pnlRecOutActiveHigh)
            .Controls.Add(pnlMonitorEstado)

            ' Each settings row is 30 high, matching the title label. pShowList sums these heights
            ' to size the panel.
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

        ' Double-clicks go to pEditCell for editing with the content selected. Single clicks
        ' arrive through the template's evDgvShowInfoCellClick, handled by
        ' DataGridView1_CellClick.
        AddHandler frmStatusInputsListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmStatusInputsListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmStatusInputsListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmStatusInputsListDatagrid.evSortCompare, AddressOf pSortCompare
        AddHandler frmStatusInputsListDatagrid.evSelectionChanged, AddressOf pSelectionChanged


        frmStatusInputsListDatagrid.Hide()

    End Sub

    ' Implement IDisposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose(False) does nothing in this class, so suppressing finalization after the managed
        ' dispose loses nothing.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Disposes the hosted form once. Later calls find _disposed set and return without doing
    ''' anything.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True
                Me.frmStatusInputsListDatagrid.Dispose()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Reports whether a reload is pending, meaning pShowList, pNeedDataRefresh or pRequestItemList
    ''' ran since the last pDataRefreshed.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean

        Return Me._needDataRefresh

    End Function

    ''' <summary>
    ''' Ends a refresh cycle. It clears the stale flag, then removes data rows whose ID is not a key
    ''' of idCol. A Nothing or empty collection clears all data rows instead. If no refresh was
    ''' pending it does nothing, so a second call in the same cycle prunes nothing.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)

        If Me._needDataRefresh Then

            '"flag" de datos (ya) actualizados
            Me._needDataRefresh = False

            If idCol IsNot Nothing Then

                If idCol.Count > 0 Then 'Tengo dispositivos presentes en el sistema

                    'eliminar del grid aquellos dispositivos que ya no existen
                    Dim i As Integer
                    ' Walks backwards so that removing a row does not shift the indexes still to
                    ' be visited. Index 0, the placeholder, is skipped by the check below.
                    For i = Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        'borrar si no esta presente en el NEO
                        If Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows(i).Index > 0 Then 'por si acaso me llaman antes de tener al menos la entrada de "añadir dispositivo"
                            ' IDs are matched as Collection keys in integer form. A cell holding
                            ' "07" becomes 7 and then "7", so idCol must have the key "7" for that
                            ' row to survive. A non-numeric ID cell makes CInt throw.
                            If Not idCol.Contains(CInt(Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value).ToString) Then 'si el ID no lo tengo en la tabla no se debe mostrar...
                                Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows.Remove(Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows(i))
                            End If
                        End If
                    Next i

                Else
                    ' An empty collection means no devices are present, so every row except the
                    ' placeholder is removed.
                    pClearList()

                End If

            Else
                pClearList()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Only marks the data as stale. Unlike pRaiseStartRefresh, it raises no event.
    ''' </summary>
    Public Sub pNeedDataRefresh()
        Me._needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Sets the NC checkbox first, then the combo index. An out-of-range mode throws on
    ''' SelectedIndex and is swallowed, leaving nc applied. An actual index change fires the combo
    ''' handler, which raises the config event when system control is active.
    ''' </summary>
    Public Sub pSetStatusOutConfig(nc As Boolean, mode As Integer)
        Try
            chkSalidaMonitorEstadoModoNC.Checked = nc
            cbxSalidaMonitorEstadoConfig.SelectedIndex = mode

        Catch ex As Exception
            ' no me habían puesto aún el valor
        End Try
    End Sub

    ''' <summary>
    ''' Checked is changed from code here and in the next two setters, which MouseClick does not
    ''' see, so none of them raises a config event.
    ''' </summary>
    Public Sub pSetECIautoReset(ea As Boolean)
        Try
            chkECIautoReset.Checked = ea

        Catch ex As Exception
            ' no me habían puesto aún el valor
        End Try
    End Sub

    Public Sub pSetECIqueueVAmsgs(eq As Boolean)
        Try
            chkECIqueueVAmsgs.Checked = eq

        Catch ex As Exception
            ' no me habían puesto aún el valor
        End Try
    End Sub

    Public Sub pSetRecOutActiveHigh(ah As Boolean)
        Try
            chkRecOutActiveHigh.Checked = ah

        Catch ex As Exception
            ' no me habían puesto aún el valor
        End Try
    End Sub

    ''' <summary>
    ''' Adds a row for a new ID, or rewrites in place the row already holding that ID, so repeated
    ''' calls during a refresh update rows rather than duplicate them.
    ''' </summary>
    Public Sub pAddStatusInputListEntry(ByVal id As String, ByVal desc As String, ByVal line As String, ByVal fault As String,
                                        ByVal enable As Boolean, ByVal supervision As Boolean, ncmode As Boolean, status As String
                                        )

        Dim row As DataGridViewRow = Nothing
        Dim isNewDevice As Boolean = True
        ' Linear search over all rows. The ID cell is compared with the string id through
        ' late-bound equality, and the first match wins.
        For Each itRow As DataGridViewRow In Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows
            If itRow.Cells(COLS.ID).Value = id Then ' ya tenia el dispositivo
                row = itRow
                isNewDevice = False
                Exit For

            End If

        Next

        ' A detached row needs its cells created from the grid's column set before any
        ' Cells(COLS.x) access. The checkbox cells get the popup flat style used by the panel
        ' checkboxes.
        If isNewDevice Then ' no tenia el dispositivo, se crea la fila
            row = New DataGridViewRow()
            row.CreateCells(Me.frmStatusInputsListDatagrid.dgvShowInfo)
            CType(row.Cells(COLS.ENABLE), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            CType(row.Cells(COLS.SUPERVISION), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            CType(row.Cells(COLS.NCMODE), DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup

        End If

        With row
            .Cells(COLS.ID).Value = id
            .Cells(COLS.DESC).Value = desc
            .Cells(COLS.LINE).Value = line
            .Cells(COLS.FAULT).Value = fault
            ' This is set unconditionally here, then overwritten by the branch below, which alone
            ' decides the final enable value.
            .Cells(COLS.ENABLE).Value = enable
            .Cells(COLS.SUPERVISION).Value = supervision
            .Cells(COLS.STATE).Value = status
            .Cells(COLS.FILL).Value = String.Empty

            ' Power-fault inputs are recognized by their localized description. For them, NC mode
            ' and enable are forced to False and locked, and the passed ncmode and enable are
            ' ignored. Other rows have these two cells unlocked again, so an updated row does not
            ' keep an earlier lock.
            If (desc = My.Resources.StringResources.FalloAC) OrElse (desc = My.Resources.StringResources.FalloDC) OrElse (desc = My.Resources.StringResources.FalloBateria) OrElse (desc = My.Resources.StringResources.InternalAcDcPower) Then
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

            ' The emergency input is matched case-insensitively. Its three checkbox cells are
            ' locked but keep the values just written.
            If desc.ToUpper = My.Resources.StringResources.Emergencia.ToUpper Then
                .Cells(COLS.NCMODE).ReadOnly = True
                .Cells(COLS.SUPERVISION).ReadOnly = True
                .Cells(COLS.ENABLE).ReadOnly = True
            End If

        End With

        ' Rows.Add is used only for a new row, since an existing row was already edited in place
        ' above.
        If isNewDevice Then ' si es un device nuevo le añado la fila, si no, ya la estoy actualizando.
            Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows.Add(row)
        End If

    End Sub

    ''' <summary>
    ''' Updates only the state text of the first row with that ID. An unknown ID changes nothing.
    ''' </summary>
    Public Sub pSetEciStatus(id As String, status As String)
        For Each row As DataGridViewRow In Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows
            If row.Cells(COLS.ID).Value = id Then
                row.Cells(COLS.STATE).Value = status
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Prepares and shows the page for a device key. It applies login-dependent editability, hides
    ''' the placeholder row, locks the non-editable columns and lays out the settings panels by node
    ''' type. It then marks the data stale and raises the start-refresh event.
    ''' </summary>
    Public Sub pShowList(ByVal showDeviceKey As String, ismaster As Boolean) ' ismaster indica si es un NEO master o slave


        Dim dgv As clsDoubleBufferedDatagrid = Me.frmStatusInputsListDatagrid.dgvShowInfo

        _showDeviceKey = showDeviceKey
        Me.frmStatusInputsListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.SalidasDeEstado

        'Habilito / deshabilito controles en función del login y tipo de nodo del dispositivo que deseo mostrar
        dgv.ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
        pnlRecOutActiveHigh.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
        pnlMonitorEstado.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
        pnlGeneralECI.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
        pnlECIqueueVAmsgs.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
        pnlECIautoReset.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())

        'Ocultar el "add device"
        dgv.Rows(0).Visible = False
        'ReadOnly en todos los campos salvo los "editables"
        dgv.Columns(COLS.ID).ReadOnly = True
        dgv.Columns(COLS.DESC).ReadOnly = True
        dgv.Columns(COLS.LINE).ReadOnly = True
        dgv.Columns(COLS.FAULT).ReadOnly = True
        ' Only ENABLE and SUPERVISION are opened at column level. NCMODE is not set here, so its
        ' editability comes from the grid-wide setting and the per-cell locks applied in
        ' pAddStatusInputListEntry.
        dgv.Columns(COLS.ENABLE).ReadOnly = False
        dgv.Columns(COLS.SUPERVISION).ReadOnly = False
        dgv.Columns(COLS.STATE).ReadOnly = True
        dgv.Columns(COLS.FILL).ReadOnly = True
        Me.frmStatusInputsListDatagrid.Show()

        'Muestro u oculto el panel de parámetros especiales en función del tipo de nodo
        If (ismaster) Then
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
            ' Master layout: the title plus five panels, each 30 high as set in the constructor,
            ' gives 6 × 30 = 180.
            Me.frmStatusInputsListDatagrid.pnlSpecialParameters.Height = lblStatusInputsTitle.Height + pnlGeneralECI.Height + pnlMonitorEstado.Height + pnlECIautoReset.Height + pnlRecOutActiveHigh.Height + pnlECIqueueVAmsgs.Height

        Else
            ' Slave nodes keep only the status-output panel visible.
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
            ' Slave layout: title plus one panel gives 30 + 30 = 60.
            Me.frmStatusInputsListDatagrid.pnlSpecialParameters.Height = lblStatusInputsTitle.Height + pnlMonitorEstado.Height
        End If
        Me.pNeedDataRefresh()

        Me.frmStatusInputsListDatagrid.dgvShowInfo.ClearSelection()

        Me.pRaiseStartRefresh()


    End Sub

    ''' <summary>
    ''' Hides the page and raises the stop-refresh event, the counterpart of the start event raised
    ''' by pShowList.
    ''' </summary>
    Public Sub pHideList()
        Me.frmStatusInputsListDatagrid.Hide()
        Me.pRaiseStopRefresh()
    End Sub

    Public Sub pClearList()


        'Con el método Clear del DataGridview se va restaurando la primera columna de selección
        'y su asociación con las líneas va saliendo un poco de madre.
        'Por ello, vacío el control utilizando directamente los métodos de las rows

        Do While Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows.Count > 1
            ' Removes the last row each time until one row remains, which keeps the placeholder at
            ' index 0.
            Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows.RemoveAt(Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows.Count - 1)
        Loop

        ' Copies the grid's current sort state. SortedColumn is Nothing and SortOrder is None when
        ' the grid has not been sorted.
        _sortingColumn = Me.frmStatusInputsListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = Me.frmStatusInputsListDatagrid.dgvShowInfo.SortOrder

    End Sub

    Public Function fbIsVisible() As Boolean
        Return Me.frmStatusInputsListDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean

        Return Me.frmStatusInputsListDatagrid.dgvShowInfo.IsCurrentCellInEditMode

    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    'Ocultar entrada relativa a punto de entrada de ECI general en los dispositivos que no correspondan
    Public Sub pShowGeneralECIentryPoint(ByVal show As Boolean)

    End Sub

    'Gestores de eventos

    Private Sub pRaiseStartRefresh()
        'Lanzar evento
        Me._needDataRefresh = True
        ' Marks the data stale and raises the start-refresh event with the localized progress
        ' text.
        clsNEOcGUI.raiseStatusInputsStartRefresh(My.Resources.StringResources.ActualizandoEntradasDeEstado)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseStatusInputsStopRefresh()
    End Sub

    ''' <summary>
    ''' Same effect as pRaiseStartRefresh: marks the data stale and raises start-refresh with the
    ''' same message.
    ''' </summary>
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raiseStatusInputsStartRefresh(My.Resources.StringResources.ActualizandoEntradasDeEstado)

    End Sub

    ''' <summary>
    ''' Builds the placeholder row, with empty text cells, unchecked and locked ID to SUPERVISION
    ''' cells, and the add-row color. rowAddPresent tells the template that the row exists.
    ''' </summary>
    Private Sub pAddRowAdd()

        'Añadir "+"
        Dim row As New DataGridViewRow()
        row.CreateCells(Me.frmStatusInputsListDatagrid.dgvShowInfo)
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
        Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows.Add(row)
        Me.frmStatusInputsListDatagrid.rowAddPresent = True

    End Sub

    ''' <summary>
    ''' Begins editing on the first click of a checkbox cell so that one click toggles it. This
    ''' happens only when the row's ID is not Nothing and no refresh is pending. BeginEdit(False)
    ''' leaves the cell content unselected.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles frmStatusInputsListDatagrid.evDgvShowInfoCellClick
        'coloco los checkbox en modo edicion a un click, en lugar de hacer que el usuario tenga que hacer 2 click

        With CType(Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows.Item(e.RowIndex), DataGridViewRow)

            If .Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
                If .Cells(COLS.ID).Value IsNot Nothing Then
                    ' While _needDataRefresh is True the rows may still be replaced, so
                    ' single-click editing waits until pDataRefreshed clears the flag.
                    If Not Me._needDataRefresh Then
                        Me.frmStatusInputsListDatagrid.dgvShowInfo.BeginEdit(False)
                    End If
                End If
            End If

        End With

    End Sub

    'Entramos en modo edicion de la celda sin pasar por el evento click
    Private Sub pEditCell(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        ' Header double-clicks arrive with RowIndex -1 and are ignored. Otherwise editing starts
        ' with the cell content selected.
        If e.RowIndex <> -1 Then 'no soy una cabecera
            Me.frmStatusInputsListDatagrid.dgvShowInfo.BeginEdit(True)
        End If

    End Sub

    ''' <summary>
    ''' Stores the value before editing for the comparison in pCellEndEdit.
    ''' </summary>
    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        _oldCellVal = Me.frmStatusInputsListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value

    End Sub

    ''' <summary>
    ''' Raises a notification only for the three checkbox columns. Each one carries the shown device
    ''' key, the row's description as the input's identifier, and the new Boolean. Example:
    ''' unticking SUPERVISION on a row raises raiseStatusInputEditFunction(key, description, False).
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        With CType(Me.frmStatusInputsListDatagrid.dgvShowInfo.Rows.Item(e.RowIndex), DataGridViewRow)

            Dim newCellVal = .Cells(e.ColumnIndex).Value

            ' Late-bound comparison of two Objects. An edit that ends with the value unchanged
            ' raises nothing.
            If _oldCellVal <> newCellVal Then ' cambió el valor

                If e.ColumnIndex = COLS.ENABLE Then 'enabled column
                    clsNEOcGUI.raiseStatusInputEnable(_showDeviceKey, CType(.Cells(COLS.DESC).Value, String), CType(.Cells(COLS.ENABLE).Value, Boolean))
                ElseIf e.ColumnIndex = COLS.SUPERVISION Then 'ON/OFF column
                    clsNEOcGUI.raiseStatusInputEditFunction(_showDeviceKey, CType(.Cells(COLS.DESC).Value, String), CType(.Cells(COLS.SUPERVISION).Value, Boolean))
                ElseIf e.ColumnIndex = COLS.NCMODE Then 'NC mode column
                    clsNEOcGUI.raiseStatusInputEditNCMode(_showDeviceKey, CType(.Cells(COLS.DESC).Value, String), CType(.Cells(COLS.NCMODE).Value, Boolean))
                End If
            End If
        End With


    End Sub

    ''' <summary>
    ''' Gives the ID column a numeric order. Other columns get the grid's default comparison,
    ''' because Handled stays False for them.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs)

        'Mantengo siempre la fila de add en la parte superior
        If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then
            ' Any comparison that involves row index 0, the placeholder row, is marked handled
            ' without comparing values.
            e.Handled = True
            Exit Sub
        End If

        If e.Column.Index = COLS.ID Then 'Es la columna de identificación, debe ser numérica e incrementar como tal
            'Convierto a enteros
            Dim v1 = CInt(Me.frmStatusInputsListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value)
            ' As strings, "10" would sort before "9". Converted, 10 > 9 gives SortResult 1, so 9
            ' comes first in ascending order. A non-numeric ID makes CInt throw.
            Dim v2 = CInt(Me.frmStatusInputsListDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value)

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

    Private Sub pSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub hGeneralECIentryPointValueChange(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' Shared by the combo's SelectedIndexChanged and the NC checkbox's MouseClick, so either
    ''' change sends both current values together. SelectedIndex is -1 while nothing is selected,
    ''' and that -1 is sent as the mode.
    ''' </summary>
    Private Sub hSalidaMonitorEstadoConfigValueChange()

        If General.Sistema.SysStatus.SysCtrlActive Then 'check user is logged in
            raiseStatusOutMonitorConfig(_showDeviceKey, System.Convert.ToBoolean(chkSalidaMonitorEstadoModoNC.Checked), System.Convert.ToInt32(cbxSalidaMonitorEstadoConfig.SelectedIndex))

        End If
    End Sub

    ''' <summary>
    ''' There is no login check here or in the two handlers below. pShowList disables their panels
    ''' when system control is inactive or the node is a backup.
    ''' </summary>
    Private Sub hECIqueueVAmsgsChanged()
        clsNEOcGUI.raiseECIqueueVAmsgsConfigChange(_showDeviceKey, chkECIqueueVAmsgs.Checked)

    End Sub

    ''' <summary>
    ''' Sends the auto-reset checkbox state as it is after the click, tied to the device key stored
    ''' by pShowList.
    ''' </summary>
    Private Sub hECIautoResetCheckedChanged()

        clsNEOcGUI.raiseECIautoResetConfigChange(_showDeviceKey, chkECIautoReset.Checked)

    End Sub

    ''' <summary>
    ''' Sends the active-high checkbox state as it is after the click, for the device shown.
    ''' </summary>
    Private Sub hRecOutActiveHighCheckedChanged()

        clsNEOcGUI.raiseRecOutActiveHighChange(_showDeviceKey, chkRecOutActiveHigh.Checked)

    End Sub

End Class

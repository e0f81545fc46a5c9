''' <summary>
''' Builds a hidden panel holding two embedded datagrid forms: a top grid of domain configuration
''' parameters and a fill grid of domain devices with lock and unlock buttons. Outside code fills
''' both grids through the two upsert functions, which match rows by their ID cell. It then calls
''' pDataRefreshed with the IDs still present, which drops stale rows, re-sorts the devices and
''' recomputes the lock button state. pShowList shows the panel and raises the start-refresh
''' notification, pHideList hides it and raises the stop one, and the _needDataRefresh flag links
''' these calls to the outside refresh loop. The config grid is refitted to its rows on every
''' resize, and lock requests leave through clsNEOcGUI.raiseZALROVIONetDeviceLocking carrying the
''' sender numbers and UIDs of the selected rows.
''' </summary>
Public Class clsFormZALROVIONetDomain
	Implements IDisposable

    ''' <summary>
    ''' Values double as column indexes: the constructor adds the devices columns in exactly this
    ''' order, so each member can be passed straight to Columns.Item and Cells. Inserting a member
    ''' without adding a column at the same position shifts every lookup below it. SUPERVISION and
    ''' LOCK are check box columns added without names, so their positions come only from the order
    ''' in which they are added.
    ''' </summary>
    Public Enum COLS_DEVICES
        DEVICE_ID
        SUPERVISION
        LOCK
        DEVICE_MODEL
        DEVICE_UID
        MICS_COUNT
        TALKING
        SOURCE_ID
        TALKING_MIC
        STATUS
        FILL
    End Enum

    ''' <summary>
    ''' The same index rule holds for the config grid. ID is hidden and is the key that rows are
    ''' matched and pruned by, and FILL carries the comment text.
    ''' </summary>
    Public Enum COLS_GENERAL
        ID
        PARAM_NAME
        PARAM_VALUE
        FILL
    End Enum


    ''' <summary>
    ''' Minimum width given to the supervision and lock check box columns.
    ''' </summary>
    Private cMIN_COL_WIDTH = 50
	Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts True so the first poll reports that data must be loaded; only pDataRefreshed sets it
    ''' back to False.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _isConfig As Boolean = False
    ''' <summary>
    ''' Column the devices grid was last sorted by; it is updated by pDoSortDomainDevs and by the
    ''' custom comparer.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn = Nothing
    Private _sortDirection As System.ComponentModel.ListSortDirection

    Private btnEditZALROVIONetDomainConfig As ToolStripButton
    Private btnLockDevice As ToolStripButton
    Private btnUnlockDevice As ToolStripButton
    Private lblNumberOfSenders As ToolStripLabel

    Public WithEvents dbpPanel As clsDoubleBufferedPanel
    Public WithEvents frmDomainConfigDatagrid As clsFrmDatagridTemplate
    Public WithEvents frmDomainDevicesDatagrid As clsFrmDatagridTemplate

	Public Sub New()

		Me.frmDomainConfigDatagrid = Nothing
		Me.frmDomainDevicesDatagrid = Nothing
        ' Main window Container.
        Me.dbpPanel = New clsDoubleBufferedPanel()
		Me.dbpPanel.Dock = DockStyle.Fill
		Me.dbpPanel.BorderStyle = BorderStyle.None
        Me.dbpPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        ' The same height recalculation is also hooked to the config form's and its grid's Resize
        ' events, so any change of width, rows or scroll bars refits the top grid.
        AddHandler Me.dbpPanel.Resize, AddressOf hFrmConfigPanelResize

        ' Datagrid for displaying configution settings
        Me.frmDomainConfigDatagrid = New clsFrmDatagridTemplate
        ' TopLevel False lets the form be hosted as a child control inside the panel.
        Me.frmDomainConfigDatagrid.TopLevel = False
        Me.dbpPanel.Controls.Add(Me.frmDomainConfigDatagrid)
        Me.frmDomainConfigDatagrid.Dock = DockStyle.Top
        Me.frmDomainConfigDatagrid.Show()
        Me.frmDomainConfigDatagrid.lblTopBarTitle.Text = My.Resources.ZALROVIONetDominioConfiguracionGeneral
        Me.frmDomainConfigDatagrid.pnlTopBar.Height = 25
        AddHandler Me.frmDomainConfigDatagrid.Resize, AddressOf hFrmConfigPanelResize
        AddHandler Me.frmDomainConfigDatagrid.dgvShowInfo.Resize, AddressOf hFrmConfigPanelResize
        AddHandler Me.frmDomainConfigDatagrid.dgvShowInfo.EditingControlShowing, AddressOf hZALROVIONetDomainConfigEditingControlShowing
        With Me.frmDomainConfigDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'ID unico
            .Columns.Add(COLS_GENERAL.ID, String.Empty)
            ' Hidden and fixed at 35 pixels; it holds the id passed to
            ' pAddZALROVIONetDomainConfigEntry, which is what confIdCol is checked against.
            With .Columns.Item(COLS_GENERAL.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 35
                .Width = 35
                .FillWeight = 50
                .ReadOnly = True
                .Resizable = DataGridViewTriState.False
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = False
            End With
            'Param name
            .Columns.Add(COLS_GENERAL.PARAM_NAME, My.Resources.Parametro)
            With .Columns.Item(COLS_GENERAL.PARAM_NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 200
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            'Param value
            .Columns.Add(COLS_GENERAL.PARAM_VALUE, My.Resources.Valor)
            With .Columns.Item(COLS_GENERAL.PARAM_VALUE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 200
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            'Comment
            .Columns.Add(COLS_GENERAL.FILL, "")
            ' The filler column takes the remaining width and shows the comment argument of each
            ' entry.
            With .Columns.Item(COLS_GENERAL.FILL)
                .ReadOnly = True
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
        End With
        With Me.frmDomainConfigDatagrid.tsToolBar
            ' Its enabled state is set in pShowList and its visibility in
            ' pShowEditZALROVIONetConf.
            Me.btnEditZALROVIONetDomainConfig = New ToolStripButton() With {
                .Image = My.Resources.editIcon,
                .ImageAlign = ContentAlignment.MiddleLeft,
                .Text = My.Resources.ZALROVIONetEditarConfiguracionDominio & My.Resources.PuntosSuspensivos,
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular),
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                .Margin = New Padding(0, 0, 1, 0),
                .AutoSize = True,
                .Height = 22
            }
            AddHandler Me.btnEditZALROVIONetDomainConfig.Click, AddressOf hEditZalrovioConfig
            .Items.Add(Me.btnEditZALROVIONetDomainConfig)
        End With


        ' Datagrid for displaying domain devices
        Me.frmDomainDevicesDatagrid = New clsFrmDatagridTemplate
        Me.frmDomainDevicesDatagrid.TopLevel = False
        Me.dbpPanel.Controls.Add(Me.frmDomainDevicesDatagrid)
        ' WinForms docks controls from the back of the z-order forward; bringing this form to the
        ' front makes the top-docked config form dock first, so this fill-docked form gets the
        ' space below it.
        Me.frmDomainDevicesDatagrid.BringToFront()
        Me.frmDomainDevicesDatagrid.Dock = DockStyle.Fill
        Me.frmDomainDevicesDatagrid.Show()
        Me.frmDomainDevicesDatagrid.lblTopBarTitle.Text = My.Resources.ZALROVIONetDominioDispositivos
        Me.frmDomainDevicesDatagrid.pnlTopBar.Height = 25
        Me.frmDomainDevicesDatagrid.tsToolBar.Visible = True
        ' Every selection change recomputes which of the lock and unlock buttons may be enabled.
        AddHandler Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectionChanged, AddressOf hZALROVIONetDevicesSelectionChanged
        With Me.frmDomainDevicesDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            ' Multi-select lets one lock or unlock request carry several devices at once.
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'ID unico
            .Columns.Add(COLS_DEVICES.DEVICE_ID, My.Resources.ZALROVIONetDeviceID)
            With .Columns.Item(COLS_DEVICES.DEVICE_ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'Supervisados
            Dim supColumn As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn()
            supColumn.HeaderText = My.Resources.ZALROVIONetSupervision
            supColumn.MinimumWidth = cMIN_COL_WIDTH
            supColumn.Width = 125
            supColumn.FillWeight = 125
            supColumn.SortMode = DataGridViewColumnSortMode.Automatic
            supColumn.CellTemplate = New DataGridViewCheckBoxCell
            With supColumn
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(supColumn)

            'Bloqueados
            Dim lockColumn As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn()
            lockColumn.HeaderText = My.Resources.ZALROVIONetLock
            lockColumn.MinimumWidth = cMIN_COL_WIDTH
            lockColumn.Width = 125
            lockColumn.FillWeight = 125
            lockColumn.SortMode = DataGridViewColumnSortMode.Automatic
            lockColumn.CellTemplate = New DataGridViewCheckBoxCell
            With lockColumn
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(lockColumn)


            'Modelo del dispositivo
            .Columns.Add(COLS_DEVICES.DEVICE_MODEL, My.Resources.ZALROVIONetDeviceModel)
            With .Columns.Item(COLS_DEVICES.DEVICE_MODEL)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            'UID del dispositivo
            .Columns.Add(COLS_DEVICES.DEVICE_UID, My.Resources.ZALROVIONetDeviceUID)
            With .Columns.Item(COLS_DEVICES.DEVICE_UID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            'MICS Disponibles
            .Columns.Add(COLS_DEVICES.MICS_COUNT, My.Resources.ZALROVIONetNumeroMics)
            With .Columns.Item(COLS_DEVICES.MICS_COUNT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            'Id sentido de la palabra
            .Columns.Add(COLS_DEVICES.TALKING, My.Resources.ZALROVIONetPalabra)
            With .Columns.Item(COLS_DEVICES.TALKING)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            'ID fuente
            .Columns.Add(COLS_DEVICES.SOURCE_ID, My.Resources.ZALROVIONetIdFuente)
            With .Columns.Item(COLS_DEVICES.SOURCE_ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            'Mic con palabra
            .Columns.Add(COLS_DEVICES.TALKING_MIC, My.Resources.ZALROVIONetMicPalabra)
            With .Columns.Item(COLS_DEVICES.TALKING_MIC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            'Estado del Dispositivo
            .Columns.Add(COLS_DEVICES.STATUS, My.Resources.ZALROVIONetEstado)
            With .Columns.Item(COLS_DEVICES.STATUS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .Width = 100
                .FillWeight = 100
                .ReadOnly = True
                .Resizable = DataGridViewTriState.True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'Filler 
            .Columns.Add(COLS_DEVICES.FILL, "")
            With .Columns.Item(COLS_DEVICES.FILL)
                .ReadOnly = True
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
        End With
        ' The template's sort-compare event routes comparisons to pSortCompareDomainDevs, which
        ' handles the DEVICE_ID column numerically.
        AddHandler Me.frmDomainDevicesDatagrid.evSortCompare, AddressOf pSortCompareDomainDevs
        With Me.frmDomainDevicesDatagrid.tsToolBar
            Me.btnLockDevice = New ToolStripButton() With {
                .Image = My.Resources.editIcon,
                .ImageAlign = ContentAlignment.MiddleLeft,
                .Text = My.Resources.ZALROVIONetBotonVincular,
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular),
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                .Margin = New Padding(0, 0, 1, 0),
                .AutoSize = True,
                .Height = 22
            }
            ' Both buttons share hDeviceLocking, which tells lock from unlock by comparing the
            ' sender with btnLockDevice.
            AddHandler Me.btnLockDevice.Click, AddressOf hDeviceLocking
            Me.btnUnlockDevice = New ToolStripButton() With {
                .Image = My.Resources.editIcon,
                .ImageAlign = ContentAlignment.MiddleLeft,
                .Text = My.Resources.ZALROVIONetBotonDesvincular,
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular),
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                .Margin = New Padding(0, 0, 1, 0),
                .AutoSize = True,
                .Height = 22
            }
            AddHandler Me.btnUnlockDevice.Click, AddressOf hDeviceLocking
            Me.lblNumberOfSenders = New ToolStripLabel
            With Me.lblNumberOfSenders
                .Font = CustomFont.GetInstance(9.0!, FontStyle.Regular)
                .Text = String.Empty
                .TextAlign = ContentAlignment.MiddleCenter
                .Padding = New Padding(0, 4, 8, 0)
            End With
            ' Toolbar order is lock, unlock, then the senders count label.
            .Items.AddRange(New ToolStripItem() {Me.btnLockDevice, Me.btnUnlockDevice, Me.lblNumberOfSenders})

        End With
		' The panel stays hidden until pShowList is called.
		Me.dbpPanel.Hide()

	End Sub

	''' <summary>
	''' Records disposal in _disposed; nothing else is done here in either branch.
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If Not Me._disposed Then
		End If
		Me._disposed = True
	End Sub

	''' <summary>
	''' Runs the overload with True, then tells the garbage collector that no finalizer run is
	''' needed for this instance.
	''' </summary>
	Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

    ''' <summary>
    ''' Polled by outside code: True after construction, pNeedDataRefresh or pShowList, and False
    ''' after pDataRefreshed.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return Me._needDataRefresh
    End Function

    ''' <summary>
    ''' Last step of a refresh cycle, after the upsert functions have written every current entry.
    ''' The two collections name the IDs present in the latest data; grid rows whose ID is absent
    ''' are removed, and a Nothing or empty collection clears that grid entirely. Afterwards the
    ''' devices are re-sorted, the lock buttons re-evaluated and the config grid height refitted.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal confIdCol As Collection, ByVal devsIdCol As Collection)
        Dim fila As DataGridViewRow = Nothing

        ' Cleared before the Try, so the refresh counts as done even if the pruning below throws.
        Me._needDataRefresh = False
        ' Layout is suspended around the removals and resumed after the Catch, so the panel is
        ' laid out once at the end.
        Me.dbpPanel.SuspendLayout()
        Try
            If confIdCol IsNot Nothing AndAlso confIdCol.Count > 0 Then
                'Recorro grilla de configuracion generada y me fijo que exista el llamador en la stored config
                For i As Integer = Me.frmDomainConfigDatagrid.dgvShowInfo.RowCount - 1 To 0 Step -1
                    fila = Me.frmDomainConfigDatagrid.dgvShowInfo.Rows.Item(i)
                    'Si la ID de la fila generada está en la colección de la stored config sigo con la próx fila
                    If confIdCol.Contains(fila.Cells(COLS_GENERAL.ID).Value) Then
                        Continue For
                    End If
                    Me.frmDomainConfigDatagrid.dgvShowInfo.Rows.Remove(fila)
                Next
            Else
                ' No config IDs means no config entries remain, so the whole grid is cleared.
                Me.pClearConfList()
            End If
            'Recorro la grilla de dispositivos generada y me fijo que exista el mic/station en la stored devices table
            If devsIdCol IsNot Nothing AndAlso devsIdCol.Count > 0 Then
                For i As Integer = Me.frmDomainDevicesDatagrid.dgvShowInfo.RowCount - 1 To 0 Step -1
                    fila = Me.frmDomainDevicesDatagrid.dgvShowInfo.Rows.Item(i)
                    'Si la ID de la fila generada está en la colección de la stored devices table sigo con la prox fila
                    If devsIdCol.Contains(fila.Cells(COLS_DEVICES.DEVICE_ID).Value) Then
                        Continue For
                    End If
                    Me.frmDomainDevicesDatagrid.dgvShowInfo.Rows.Remove(fila)
                Next
            Else
                Me.pClearDevsList()
            End If
            ' New rows are appended at the end by the upsert, so sorting is redone here; the lock
            ' buttons are then updated for whatever selection survived the removals.
            Me.pDoSortDomainDevs()
            Me.pSetLockingButtonsState()
        Catch ex As Exception

        End Try
        Me.dbpPanel.Refresh()
        Me.dbpPanel.ResumeLayout()
        ' Runs after ResumeLayout so the config grid height matches the final row count.
        Me.hFrmConfigPanelResize()
    End Sub

    Public Sub pNeedDataRefresh()
        Me._needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Upsert keyed by the ID cell: a linear scan finds an existing row to update in place,
    ''' otherwise a new row is built from the grid's columns and appended. Declared without a return
    ''' type, so it returns Object holding the row's index.
    ''' </summary>
    Public Function pAddZALROVIONetDomainConfigEntry(ByVal id As String, ByVal param As String, ByVal value As String, ByVal comment As String)
        Dim fila As DataGridViewRow = Nothing
        Dim isNew As Boolean = True
        Dim dgvRowIdx As Integer = -1

        For Each fila In Me.frmDomainConfigDatagrid.dgvShowInfo.Rows
            If fila.Cells(COLS_GENERAL.ID).Value = id Then
                isNew = False
                Exit For
            End If
        Next

        If isNew Then
            fila = New DataGridViewRow
            fila.CreateCells(Me.frmDomainConfigDatagrid.dgvShowInfo)
        End If

        With fila
            ' For the UID and concurrency parameters the value cell is replaced by a
            ' NumericUpDownCell before the value is written, so the value lands in the new cell.
            ' The replacement also happens each time an existing row is updated. The name
            ' parameter keeps its text cell, whose length the editing handler caps.
            If param = My.Resources.ZALROVIONetDominioUID Then
                fila.Cells(COLS_GENERAL.PARAM_VALUE) = New NumericUpDownCell(0, 128, 0, 1, 0, "")
            ElseIf param = My.Resources.ZALROVIONetDominioConcurrencia Then
                fila.Cells(COLS_GENERAL.PARAM_VALUE) = New NumericUpDownCell(1, 16, 0, 1, 0, "")
            ElseIf param = My.Resources.ZALROVIONetDominioNombre Then
            End If

            .Cells(COLS_GENERAL.ID).Value = id
            .Cells(COLS_GENERAL.PARAM_NAME).Value = param
            .Cells(COLS_GENERAL.PARAM_VALUE).Value = value
            .Cells(COLS_GENERAL.FILL).Value = comment
        End With

        ' Only a new row is added here, because an existing row already belongs to the grid.
        If isNew Then Me.frmDomainConfigDatagrid.dgvShowInfo.Rows.Add(fila)

        If fila IsNot Nothing Then dgvRowIdx = fila.Index
        Return dgvRowIdx
    End Function

    ''' <summary>
    ''' Same upsert as the config function, keyed by DEVICE_ID. Every column is overwritten on each
    ''' call, and no sort happens here; pDataRefreshed sorts once the batch is complete.
    ''' </summary>
    Public Function pAddZALROVIONetDomainDevicesEntry(ByVal deviceId As String, ByVal supervision As Boolean, ByVal lock As Boolean, ByVal model As String, ByVal uid As String,
                                                  ByVal micCnt As String, ByVal talking As String, ByVal sourceId As String, ByVal talkingMic As String, ByVal status As String, ByVal isSender As Boolean)
        Dim fila As DataGridViewRow = Nothing
        Dim isNew As Boolean = True
        Dim dgvRowIdx As Integer = -1

        For Each fila In Me.frmDomainDevicesDatagrid.dgvShowInfo.Rows
            If fila.Cells(COLS_DEVICES.DEVICE_ID).Value = deviceId Then
                isNew = False
                Exit For
            End If
        Next

        If isNew Then
            fila = New DataGridViewRow
            fila.CreateCells(Me.frmDomainDevicesDatagrid.dgvShowInfo)
        End If
        With fila
            .Cells(COLS_DEVICES.DEVICE_ID).Value = deviceId
            ' isSender is kept in the ID cell's Tag; lock handling and button state treat only
            ' rows whose Tag is True as lockable devices.
            .Cells(COLS_DEVICES.DEVICE_ID).Tag = isSender

            .Cells(COLS_DEVICES.SUPERVISION).Value = supervision
            .Cells(COLS_DEVICES.LOCK).Value = lock
            .Cells(COLS_DEVICES.DEVICE_MODEL).Value = model
            .Cells(COLS_DEVICES.DEVICE_UID).Value = uid
            .Cells(COLS_DEVICES.MICS_COUNT).Value = micCnt
            .Cells(COLS_DEVICES.TALKING).Value = talking
            .Cells(COLS_DEVICES.SOURCE_ID).Value = sourceId
            .Cells(COLS_DEVICES.TALKING_MIC).Value = talkingMic
            .Cells(COLS_DEVICES.STATUS).Value = status
        End With
        If isNew Then Me.frmDomainDevicesDatagrid.dgvShowInfo.Rows.Add(fila)

        If fila IsNot Nothing Then dgvRowIdx = fila.Index
        Return dgvRowIdx
    End Function

    ''' <summary>
    ''' The three buttons are enabled only when the profile has DEV_Conf permission and system
    ''' control is active; pSetLockingButtonsState later narrows the lock buttons by selection. Ends
    ''' by raising the start-refresh notification with empty wait text, which also sets
    ''' _needDataRefresh.
    ''' </summary>
    Public Sub pShowList(Optional ByVal isConfig As Boolean = False)
        Me._isConfig = isConfig
        Me.dbpPanel.SuspendLayout()

        Me.btnEditZALROVIONetDomainConfig.Enabled = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive
        Me.btnLockDevice.Enabled = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive
        Me.btnUnlockDevice.Enabled = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive

        Me.frmDomainConfigDatagrid.tsToolBar.Show()

        Me.dbpPanel.Show()
        Me.dbpPanel.Refresh()
        Me.dbpPanel.ResumeLayout()

        Me.hFrmConfigPanelResize()
        Me.pRaiseStartRefresh(String.Empty)
    End Sub

    ''' <summary>
    ''' Hides the panel and raises the stop notification; the grid rows are kept for the next
    ''' pShowList.
    ''' </summary>
    Public Sub pHideList()
		Me.dbpPanel.Hide()
        Me.pRaiseStopRefresh()
    End Sub

    Public Sub pClearConfList()
        Me.frmDomainConfigDatagrid.dgvShowInfoRowsClear()
    End Sub

    Public Sub pClearDevsList()
        Me.frmDomainDevicesDatagrid.dgvShowInfoRowsClear()

    End Sub

    Public Function fbIsVisible() As Boolean
        Return Me.dbpPanel.Visible
    End Function

    ''' <summary>
    ''' Returns Object: the editor's own answer once the default editor form instance exists,
    ''' otherwise False.
    ''' </summary>
    Public Function fbEditorIsVisible() As Object
        If My.Forms.m_frmZalrovioMicsEditor IsNot Nothing Then
            Return clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.frmZalrovioMicsEditor.fbEditorIsVisible()
        End If
        Return False
    End Function

    Public Sub pShowEditZALROVIONetConf(ByVal show As Boolean)
        Me.btnEditZALROVIONetDomainConfig.Visible = show
    End Sub

    Public Sub pShowLockingZALROVIONetDevs(ByVal show As Boolean)
        Me.btnLockDevice.Visible = show
        Me.btnUnlockDevice.Visible = show
    End Sub

    ''' <summary>
    ''' Byte limits the count to 0 through 255; for example, num 3 shows the
    ''' ZALROVIONetNumeroEmisores text followed by ": 3".
    ''' </summary>
    Public Sub pSetNumberOfSenders(ByVal num As Byte)
        Me.lblNumberOfSenders.Text = My.Resources.ZALROVIONetNumeroEmisores & ": " & num.ToString
    End Sub

    Private Sub pRaiseStartRefresh(ByVal waitTxt As String)
        Me._needDataRefresh = True
        clsNEOcGUI.raiseZalrovioDevsStartRefresh(waitTxt)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseZalrovioDevsStopRefresh()
    End Sub

    Friend Sub pDoSortDomainDevs()
        'can sort only if not in edition
        If Not Me.frmDomainDevicesDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            Me._sortingColumn = Me.frmDomainDevicesDatagrid.dgvShowInfo.SortedColumn

            'Field sort?
            Me._sortDirection = CType(Me.frmDomainDevicesDatagrid.dgvShowInfo.SortOrder, ComponentModel.ListSortDirection)
            'Default sort
            If Me._sortingColumn Is Nothing Then Me._sortingColumn = Me.frmDomainDevicesDatagrid.dgvShowInfo.Columns(COLS_DEVICES.DEVICE_ID)
            If Me._sortDirection = SortOrder.None Then Me._sortDirection = ComponentModel.ListSortDirection.Descending
            ' Any exception from Sort is caught here and the method simply returns.
            Try
                Me.frmDomainDevicesDatagrid.dgvShowInfo.Sort(Me._sortingColumn, If(Me._sortDirection = SortOrder.Descending,
                                                          ComponentModel.ListSortDirection.Descending, ComponentModel.ListSortDirection.Ascending))
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Computes a config grid height that shows every row without vertical scrolling: top bar,
    ''' toolbar when visible, column headers, every row height, the horizontal scroll bar when
    ''' visible, plus 10. For example, a 25-pixel top bar and toolbar, 23-pixel headers and three
    ''' 22-pixel rows give 139, so the height becomes 149.
    ''' </summary>
    Private Sub hFrmConfigPanelResize()
        Dim lastHeight = Me.frmDomainConfigDatagrid.Height
        Dim newHeight As Integer = 0

        Me.dbpPanel.SuspendLayout()
        Try
            newHeight = Me.frmDomainConfigDatagrid.pnlTopBar.Height
            If Me.frmDomainConfigDatagrid.tsToolBar.Visible Then newHeight += Me.frmDomainConfigDatagrid.tsToolBar.Height
            newHeight += Me.frmDomainConfigDatagrid.dgvShowInfo.ColumnHeadersHeight
            For Each row As DataGridViewRow In Me.frmDomainConfigDatagrid.dgvShowInfo.Rows
                newHeight += row.Height
            Next
            ' DataGridView keeps its horizontal scroll bar among its child controls; when that bar
            ' is shown it covers row space, so its height is added.
            If Me.frmDomainConfigDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault.Visible Then
                newHeight += Me.frmDomainConfigDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault.Height
            End If
        Catch ex As Exception
            ' On any exception the height the grid had before is reused.
            newHeight = lastHeight
        Finally
            ' The 10-pixel margin is applied in both the normal and the exception path.
            newHeight += 10
            Me.frmDomainConfigDatagrid.Height = newHeight
            Me.dbpPanel.ResumeLayout()
        End Try
    End Sub

    Private Sub hEditZalrovioConfig()
        ' Opens the mics editor on its ACSINET_DOMAIN tab, passing True as the second argument.
        clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.pOpenZalrovioMicsEditor(clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB.ACSINET_DOMAIN, True)
    End Sub

    ''' <summary>
    ''' Collects the selected sender devices into two parallel arrays, numbers and UIDs, and raises
    ''' a single lock or unlock request for them. Exits without raising anything when no row is
    ''' selected.
    ''' </summary>
    Private Sub hDeviceLocking(ByVal sender As Object, ByVal e As EventArgs)
        Dim devsNumber(-1) As Integer
        Dim devsUID(-1) As String
        Dim selDevs As Integer = 0
        Dim reqDevs As Integer = 0
        Dim lock As Boolean = False
        Dim auxNum As Integer = 0
        Dim auxUID As String = String.Empty

        selDevs = Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows.Count
        ' lock is True only when the lock button raised the click; the unlock button shares this
        ' handler.
        lock = sender.Equals(Me.btnLockDevice)
        'Si no hay ninguna fila seleccionada salgo
        If selDevs = 0 Then Exit Sub
        'Me quedo solo con las filas de los MICS, no las de las estaciones
        For row As Integer = 0 To selDevs - 1
            ' A row is kept only if its Tag marks it as a sender and its ID text, with the
            ' ZALROVIONetEmisor and ZALROVIONetReceptor strings removed, parses as Int32. For
            ' example, the emisor string followed by "7" yields 7; text with any other characters
            ' is skipped.
            If (Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(row).Cells(COLS_DEVICES.DEVICE_ID).Tag IsNot Nothing AndAlso CType(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(row).Cells(COLS_DEVICES.DEVICE_ID).Tag, Boolean)) AndAlso
               (Int32.TryParse(CStr(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(row).Cells(COLS_DEVICES.DEVICE_ID).Value).Replace(My.Resources.ZALROVIONetEmisor, String.Empty).Replace(My.Resources.ZALROVIONetReceptor, String.Empty), auxNum)) Then
                ' Lock sends each row's UID; unlock sends an empty string for every device.
                If lock Then
                    auxUID = Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(row).Cells(COLS_DEVICES.DEVICE_UID).Value
                Else
                    auxUID = String.Empty
                End If
                '
                ReDim Preserve devsNumber(reqDevs)
                ReDim Preserve devsUID(reqDevs)
                devsNumber(reqDevs) = auxNum
                devsUID(reqDevs) = auxUID
                reqDevs += 1
            End If
        Next
        ' Raised even when no selected row qualified, in which case both arrays are empty.
        clsNEOcGUI.raiseZALROVIONetDeviceLocking(lock, devsNumber, devsUID)
    End Sub

    ''' <summary>
    ''' Acts only on the text box editing control of a PARAM_VALUE cell in the row whose name equals
    ''' the ZALROVIONetDominioNombre resource, capping input there at 32 characters.
    ''' </summary>
    Private Sub hZALROVIONetDomainConfigEditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs)
        Dim txtBox As TextBox
        Dim rowIdx As Integer

        If TypeOf e.Control Is TextBox Then
            txtBox = e.Control
            rowIdx = Me.frmDomainConfigDatagrid.dgvShowInfo.CurrentCell.RowIndex
            If Me.frmDomainConfigDatagrid.dgvShowInfo.CurrentCell.ColumnIndex = COLS_GENERAL.PARAM_VALUE Then
                If Me.frmDomainConfigDatagrid.dgvShowInfo(COLS_GENERAL.PARAM_NAME, rowIdx).Value = My.Resources.ZALROVIONetDominioNombre Then
                    txtBox.MaxLength = 32
                End If
            End If
        End If
    End Sub

    Private Sub hZALROVIONetDevicesSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.pSetLockingButtonsState()
    End Sub

    ''' <summary>
    ''' Sorts each selected row into one of three counts: senders marked locked, unlocked senders
    ''' with a non-empty UID, and everything else, including non-senders. Unlock is offered only
    ''' when every selected row is a locked sender, and lock only when every one is an unlocked
    ''' sender with a UID. For example, two locked senders enable unlock, while one locked and one
    ''' unlocked sender enable neither.
    ''' </summary>
    Private Sub pSetLockingButtonsState()
        Dim enableLock As Boolean = False
        Dim enableUnlock As Boolean = False
        Dim uidsWUnvLocked As Integer = 0
        Dim uidsWLocked As Integer = 0
        Dim idsWUIDs As Integer = 0
        Dim selDevs = Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows.Count

        If selDevs = 0 Then
            enableLock = False
            enableUnlock = False
        Else
            For row As Integer = 0 To selDevs - 1
                If Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(row).Cells(COLS_DEVICES.DEVICE_ID).Tag IsNot Nothing AndAlso CType(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(row).Cells(COLS_DEVICES.DEVICE_ID).Tag, Boolean) Then
                    If Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(row).Cells(COLS_DEVICES.LOCK).Value Then
                        'This mic is locked
                        uidsWLocked += 1
                    ElseIf (Not Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(row).Cells(COLS_DEVICES.LOCK).Value AndAlso Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(row).Cells(COLS_DEVICES.DEVICE_UID).Value <> String.Empty) Then
                        'This mic is unlocked but has a UID stored
                        uidsWUnvLocked += 1
                    Else
                        'There is no UID
                        idsWUIDs += 1
                    End If
                Else
                    'not a sender == no UID
                    idsWUIDs += 1
                End If
            Next
            ' Any row in the third count, or a mix of locked and unlocked senders, leaves both
            ' buttons disabled.
            If idsWUIDs = 0 AndAlso uidsWUnvLocked = 0 AndAlso uidsWLocked > 0 Then
                enableUnlock = True
            ElseIf idsWUIDs = 0 AndAlso uidsWUnvLocked > 0 AndAlso uidsWLocked = 0 Then
                enableLock = True
            End If
        End If

        ' Recomputed on every selection change from the selection, permission and system control
        ' state, replacing the enabled state set in pShowList.
        Me.btnLockDevice.Enabled = enableLock And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive
        Me.btnUnlockDevice.Enabled = enableUnlock And clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive
    End Sub

    ''' <summary>
    ''' Handles only the DEVICE_ID column; for other columns Handled stays False, so the grid's
    ''' default comparison applies.
    ''' </summary>
    Private Sub pSortCompareDomainDevs(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        If e.Column.Index = COLS_DEVICES.DEVICE_ID Then
            Dim value1 As Int32 = 0
            Dim value2 As Int32 = 0
            Dim str1 As String = Me.frmDomainDevicesDatagrid.dgvShowInfo.Item(e.Column.Index, e.RowIndex1).Value
            Dim str2 As String = Me.frmDomainDevicesDatagrid.dgvShowInfo.Item(e.Column.Index, e.RowIndex2).Value

            ' A receptor row compared with an emisor row returns -1, so receptors come before
            ' emisors in ascending order.
            If str1.Contains(My.Resources.ZALROVIONetReceptor) AndAlso str2.Contains(My.Resources.ZALROVIONetEmisor) Then
                e.SortResult = -1
                e.Handled = True
                Exit Sub
            ElseIf str2.Contains(My.Resources.ZALROVIONetReceptor) AndAlso str1.Contains(My.Resources.ZALROVIONetEmisor) Then
                e.SortResult = 1
                e.Handled = True
                Exit Sub
            End If
            ' With both strings removed, the remaining digits are compared as numbers, so ID 9
            ' sorts before 10, unlike text order, where "10" precedes "9".
            str1 = str1.Replace(My.Resources.ZALROVIONetEmisor, String.Empty)
            str1 = str1.Replace(My.Resources.ZALROVIONetReceptor, String.Empty)
            str2 = str2.Replace(My.Resources.ZALROVIONetEmisor, String.Empty)
            str2 = str2.Replace(My.Resources.ZALROVIONetReceptor, String.Empty)
            ' Implicit String to Int32 conversion, relying on the file's loose typing.
            value1 = str1
            value2 = str2
            If value1 > value2 Then
                e.SortResult = 1
            ElseIf value2 > value1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            ' Remembers the column so later re-sorts in pDoSortDomainDevs reuse it.
            Me._sortingColumn = e.Column

            e.Handled = True
        End If
    End Sub

End Class

' Builds a panel that stays hidden until shown and holds two grids: a domain's configuration
' parameters in a grid docked at the top, and its devices in a grid that fills the rest. Outside
' code fills the grids through pAddZALROVIONetDomainConfigEntry and
' pAddZALROVIONetDomainDevicesEntry, which update the row with the same id or append a new one. It
' then calls pDataRefreshed with the ids that are still current, so stale rows are dropped, the
' device list is re-sorted and the lock buttons are re-evaluated. pShowList and pHideList show or
' hide the panel and raise the start and stop refresh calls, while _needDataRefresh records
' whether the shown data is out of date. hFrmConfigPanelResize keeps the config grid just tall
' enough for its rows, and the lock and unlock buttons pass the selected sender ids to
' raiseZALROVIONetDeviceLocking.
Option Explicit On

Imports NEOc.clsNEOcGUI

Public Class clsFormZALROVIONetDomain
    Implements IDisposable

#Region "Atributs"

    'Mida mínima de la columna d'estat dels dispositius
    'en píxels
    Private cMIN_COL_WIDTH = 50

    Private _disposed As Boolean = False

    'Si cal actualitzar la informació que es mostra
    Private _needDataRefresh As Boolean = True

    'Si s'ha de mostrar informació de la config o
    'de dispositius
    Private _isConfig As Boolean = False

    Private btnEditZALROVIONetDomainConfig As ToolStripButton

    ''' <summary>
    ''' Column and direction last read from the devices grid by pDoSortDomainDevs;
    ''' pSortCompareDomainDevs also records the compared column here.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As ComponentModel.ListSortDirection

    ''' <summary>
    ''' Both buttons share hDeviceLocking, which tells lock from unlock by comparing the sender with
    ''' btnLockDevice.
    ''' </summary>
    Private btnLockDevice As ToolStripButton
    Private btnUnlockDevice As ToolStripButton
    ''' <summary>
    ''' Shows the sender count written by pSetNumberOfSenders; it starts empty.
    ''' </summary>
    Private lblNumberOfSenders As ToolStripLabel

#End Region

#Region "Accessors"

    Public WithEvents dbpPanel As clsDoubleBufferedPanel

    Public WithEvents frmDomainConfigDatagrid As clsFrmDatagridTemplate

    Public WithEvents frmDomainDevicesDatagrid As clsFrmDatagridTemplate

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        Me.frmDomainConfigDatagrid = Nothing
        Me.frmDomainDevicesDatagrid = Nothing

        'Panel principal
        Me.dbpPanel = New clsDoubleBufferedPanel
        Me.dbpPanel.Dock = DockStyle.Fill
        Me.dbpPanel.BorderStyle = BorderStyle.None
        Me.dbpPanel.BackColor = Color.FromArgb(255, 224, 224, 224)

        ' hFrmConfigPanelResize takes no parameters, yet VB's relaxed delegate conversion lets it
        ' serve as a Resize handler here and on the config form and its grid.
        AddHandler Me.dbpPanel.Resize, AddressOf hFrmConfigPanelResize

#Region "Domain Config Datagrid"

        Me.frmDomainConfigDatagrid = New clsFrmDatagridTemplate()
        With Me.frmDomainConfigDatagrid
            ' A form must stop being top level before it can be added as a child control, so this
            ' comes before Controls.Add.
            .TopLevel = False
            Me.dbpPanel.Controls.Add(Me.frmDomainConfigDatagrid)
            .Dock = DockStyle.Top
            .Show()
            .lblTopBarTitle.Text = My.Resources.StringResources.ZALROVIONetDominioConfiguracionGeneral
            .pnlTopBar.Height = 25
            ' Any size change of the config form or its grid recomputes the config height, so
            ' adding or removing rows keeps the top grid fitted.
            AddHandler .Resize, AddressOf hFrmConfigPanelResize
            AddHandler .dgvShowInfo.Resize, AddressOf hFrmConfigPanelResize
            ' Used to cap the length of the domain name while it is being edited.
            AddHandler .dgvShowInfo.EditingControlShowing, AddressOf hZALROVIONetDomainConfigEditingControlShowing

            ' Defineix l'aparença de la datagrid
            With .dgvShowInfo
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .ReadOnly = True
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                ' Single selection in the config grid; the devices grid below allows several rows
                ' so that lock and unlock can act on many devices at once.
                .MultiSelect = False
                .AllowUserToResizeColumns = True
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                ' Columns 0 to 3 line up with COLS_GENERAL. The hidden column 0 holds the id that
                ' pDataRefreshed and pAddZALROVIONetDomainConfigEntry use to match rows.
                .Columns.Add(0, String.Empty)
                With .Columns(0)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .MinimumWidth = 35
                    .Width = 35
                    .FillWeight = 50
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.False
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Visible = False
                End With

                .Columns.Add(1, My.Resources.StringResources.Parametro)
                With .Columns(1)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 200
                    .FillWeight = 200
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                .Columns.Add(2, My.Resources.StringResources.Valor)
                With .Columns(2)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 200
                    .FillWeight = 200
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                ' Column 3 takes the remaining width and shows the comment passed to
                ' pAddZALROVIONetDomainConfigEntry.
                .Columns.Add(3, "")
                With .Columns(3)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

            End With

            ' Defineix les accions del menú de la Datagrid
            With .tsToolBar
                btnEditZALROVIONetDomainConfig = New ToolStripButton() With {
                    .Image = My.Resources.editIcon,
                    .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft,
                    .Text = My.Resources.StringResources.ZALROVIONetEditarConfiguracionDominio & My.Resources.StringResources.PuntosSuspensivos,
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular),
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                    .Margin = New Padding(0, 0, 1, 0),
                    .AutoSize = True, .Height = 22}
                AddHandler btnEditZALROVIONetDomainConfig.Click, AddressOf hEditZalrovioConfig
                .Items.Add(btnEditZALROVIONetDomainConfig)

            End With

        End With

#End Region

#Region "Domain Devices Datagrid"

        Me.frmDomainDevicesDatagrid = New clsFrmDatagridTemplate()
        With Me.frmDomainDevicesDatagrid
            .TopLevel = False
            Me.dbpPanel.Controls.Add(Me.frmDomainDevicesDatagrid)
            ' Docking is laid out from the back of the z-order to the front, so bringing this form
            ' to the front makes its Fill docking take only the space left below the Top-docked
            ' config form.
            .BringToFront()
            .Dock = DockStyle.Fill
            .Show()
            .lblTopBarTitle.Text = My.Resources.StringResources.ZALROVIONetDominioDispositivos
            .pnlTopBar.Height = 25
            .tsToolBar.Visible = True

            AddHandler .dgvShowInfo.SelectionChanged, AddressOf hZALROVIONetDevicesSelectionChanged

            ' Defineix l'aparença de la datagrid
            With .dgvShowInfo
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .ReadOnly = True
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                .MultiSelect = True
                .AllowUserToResizeColumns = True
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                ' Later lookups such as Columns(COLS_DEVICES.DEVICE_MODEL) index by position, so
                ' the columns must be added in exactly the order of COLS_DEVICES; the two checkbox
                ' columns added next land at positions 1 and 2, matching SUPERVISION and LOCK.
                .Columns.Add(COLS_DEVICES.DEVICE_ID, My.Resources.StringResources.ZALROVIONetDeviceID)
                With .Columns(COLS_DEVICES.DEVICE_ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                ' Checkbox column whose cells receive the supervision flag passed to
                ' pAddZALROVIONetDomainDevicesEntry.
                Dim col_supervision As New DataGridViewCheckBoxColumn()
                With col_supervision
                    .HeaderText = My.Resources.StringResources.ZALROVIONetSupervision
                    .MinimumWidth = cMIN_COL_WIDTH
                    .Width = 125
                    .FillWeight = 125
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .CellTemplate = New DataGridViewCheckBoxCell()
                    With .DefaultCellStyle
                        .Alignment = DataGridViewContentAlignment.MiddleCenter
                    End With
                    With CType(.CellTemplate, DataGridViewCheckBoxCell)
                        .FlatStyle = FlatStyle.Popup
                    End With
                End With

                .Columns.Add(col_supervision)

                ' Checkbox column for the lock flag; pSetLockingButtonsState reads it to decide
                ' which of the two lock buttons can be enabled.
                Dim col_lock As New DataGridViewCheckBoxColumn()
                With col_lock
                    .HeaderText = My.Resources.StringResources.ZALROVIONetLock
                    .MinimumWidth = cMIN_COL_WIDTH
                    .Width = 125
                    .FillWeight = 125
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .CellTemplate = New DataGridViewCheckBoxCell()
                    With .DefaultCellStyle
                        .Alignment = DataGridViewContentAlignment.MiddleCenter
                    End With
                    With CType(.CellTemplate, DataGridViewCheckBoxCell)
                        .FlatStyle = FlatStyle.Popup
                    End With
                End With
                .Columns.Add(col_lock)

                .Columns.Add(COLS_DEVICES.DEVICE_MODEL, My.Resources.StringResources.ZALROVIONetDeviceModel)
                With .Columns(COLS_DEVICES.DEVICE_MODEL)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS_DEVICES.DEVICE_UID, My.Resources.StringResources.ZALROVIONetDeviceUID)
                With .Columns(COLS_DEVICES.DEVICE_UID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS_DEVICES.MICS_COUNT, My.Resources.StringResources.ZALROVIONetNumeroMics)
                With .Columns(COLS_DEVICES.MICS_COUNT)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS_DEVICES.TALKING, My.Resources.StringResources.ZALROVIONetPalabra)
                With .Columns(COLS_DEVICES.TALKING)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS_DEVICES.SOURCE_ID, My.Resources.StringResources.ZALROVIONetIdFuente)
                With .Columns(COLS_DEVICES.SOURCE_ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS_DEVICES.TALKING_MIC, My.Resources.StringResources.ZALROVIONetMicPalabra)
                With .Columns(COLS_DEVICES.TALKING_MIC)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS_DEVICES.STATUS, My.Resources.StringResources.ZALROVIONetEstado)
                With .Columns(COLS_DEVICES.STATUS)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 100
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                ' Last column, which takes the remaining width and receives no value from
                ' pAddZALROVIONetDomainDevicesEntry.
                .Columns.Add(COLS_DEVICES.FILL, "")
                With .Columns(COLS_DEVICES.FILL)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

            End With

            'Funció de creació d'ordre personalitzada
            AddHandler .evSortCompare, AddressOf pSortCompareDomainDevs

            ' Defineix les accions del menú de la Datagrid
            With .tsToolBar
                btnLockDevice = New ToolStripButton() With {
                    .Image = My.Resources.editIcon,
                    .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft,
                    .Text = My.Resources.StringResources.ZALROVIONetBotonVincular,
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular),
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                    .Margin = New Padding(0, 0, 1, 0),
                    .AutoSize = True,
                    .Height = 22}
                AddHandler btnLockDevice.Click, AddressOf hDeviceLocking

                btnUnlockDevice = New ToolStripButton() With {
                    .Image = My.Resources.editIcon,
                    .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft,
                    .Text = My.Resources.StringResources.ZALROVIONetBotonDesvincular,
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular),
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                    .Margin = New Padding(0, 0, 1, 0),
                    .AutoSize = True,
                    .Height = 22}
                AddHandler btnUnlockDevice.Click, AddressOf hDeviceLocking

                lblNumberOfSenders = New ToolStripLabel()
                With lblNumberOfSenders
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .Text = String.Empty
                    .TextAlign = ContentAlignment.MiddleCenter
                    .Padding = New Padding(0, 4, 8, 0)
                End With


                .Items.AddRange(New System.Windows.Forms.ToolStripItem() {btnLockDevice, btnUnlockDevice, lblNumberOfSenders})

            End With

        End With

#End Region

        ' The panel starts hidden; pShowList is what makes it visible.
        Me.dbpPanel.Hide()

    End Sub

    ''' <summary>
    ''' Once _disposed is set, later calls change nothing; the disposing branch releases nothing
    ''' itself.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
            End If
        End If
        _disposed = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "New Methods"

    ''' <summary>
    ''' Lets outside code ask whether the shown data must be reloaded.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    'S'ha actualitzat la informació de la vista des de fora
    'i ja no cal actualitzar-la quan sigui visible
    Public Sub pDataRefreshed(confIdCol As Collection, devsIdCol As Collection)
        ' The rows matched against the id collections are compared by the value in their first
        ' cell, which holds the hidden id in the config grid and DEVICE_ID in the devices grid.
        Dim thisConfigDataRow As DataGridViewRow
        Dim thisDevDataRow As DataGridViewRow

        ' The flag is cleared before the work begins, so it stays cleared even if an exception
        ' ends the pruning early.
        _needDataRefresh = False

        ' Layout is suspended while rows are removed and is resumed below whether or not the Try
        ' block completes.
        Me.dbpPanel.SuspendLayout()

        Try
            'Actualitza llista de configs
            If confIdCol IsNot Nothing AndAlso confIdCol.Count > 0 Then
                ' The walk goes from the last row to the first so that removing a row does not
                ' shift the indexes still to be visited.
                For i_config = Me.frmDomainConfigDatagrid.dgvShowInfo.RowCount - 1 To 0 Step -1
                    thisConfigDataRow = Me.frmDomainConfigDatagrid.dgvShowInfo.Rows(i_config)

                    ' Collection.Contains looks up a key, so confIdCol must be keyed by the id
                    ' text; a row whose id is not a key is removed.
                    If Not confIdCol.Contains(CStr(thisConfigDataRow.Cells(0).Value)) Then
                        Me.frmDomainConfigDatagrid.dgvShowInfo.Rows.Remove(thisConfigDataRow)
                    End If
                Next
            Else
                ' A missing or empty collection means there are no current entries, so the whole
                ' list is cleared.
                pClearConfList()
            End If

            'Actualitza llista de dispositius
            If devsIdCol IsNot Nothing AndAlso devsIdCol.Count > 0 Then
                For i_devs = Me.frmDomainDevicesDatagrid.dgvShowInfo.RowCount - 1 To 0 Step -1
                    thisDevDataRow = Me.frmDomainDevicesDatagrid.dgvShowInfo.Rows(i_devs)

                    ' Same pruning for devices: devsIdCol must be keyed by the device id text as
                    ' shown in the DEVICE_ID cell.
                    If Not devsIdCol.Contains(CStr(thisDevDataRow.Cells(0).Value)) Then
                        Me.frmDomainDevicesDatagrid.dgvShowInfo.Rows.Remove(thisDevDataRow)
                    End If
                Next
            Else
                pClearDevsList()
            End If

            ' Re-sorting after the prune places any rows appended since the last sort according to
            ' the grid's current sort.
            Call pDoSortDomainDevs()

            ' The selection may have changed after the removals, so the lock buttons are
            ' recomputed from what is still selected.
            pSetLockingButtonsState()
        Catch ex As Exception
        End Try

        Me.dbpPanel.Refresh()
        Me.dbpPanel.ResumeLayout()

        'Desencadena l'event perquè el panel sigui tot el llarg
        hFrmConfigPanelResize()
    End Sub

    ''' <summary>
    ''' Marks the data as stale so that the next check through fbNeedDataRefresh asks for a reload.
    ''' </summary>
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Upserts by id: it scans the config rows for one whose ID cell equals id, updates that row in
    ''' place, and otherwise builds and appends a new row; it returns the row index (the return type
    ''' is not declared, so it is Object).
    ''' </summary>
    Public Function pAddZALROVIONetDomainConfigEntry(id As String, param As String, value As String, comment As String)
        Dim pRow As DataGridViewRow = Nothing
        Dim addNewRow As Boolean = True
        Dim rowIndex As Integer = -1
        Dim thisRow As System.Windows.Forms.DataGridViewRow

        For Each thisRow In Me.frmDomainConfigDatagrid.dgvShowInfo.Rows
            If thisRow.Cells(COLS_GENERAL.ID).Value = id Then
                pRow = thisRow
                addNewRow = False
                Exit For
            End If
        Next

        If addNewRow Then
            pRow = New DataGridViewRow
            ' CreateCells gives the detached row one cell per grid column, so the COLS_GENERAL
            ' indexes below are valid before the row is added.
            pRow.CreateCells(frmDomainConfigDatagrid.dgvShowInfo)
        End If

        With pRow
            ' For the UID and concurrency parameters, the value cell is replaced with a
            ' NumericUpDownCell built with different arguments (0 and 128 as the first two for
            ' UID, 1 and 16 for concurrency); other parameters keep the grid's default cell.
            If param = My.Resources.StringResources.ZALROVIONetDominioUID Then
                pRow.Cells(COLS_GENERAL.PARAM_VALUE) = New NumericUpDownCell(0, 128, 0, 1, 0, "")
            ElseIf param = My.Resources.StringResources.ZALROVIONetDominioConcurrencia Then
                pRow.Cells(COLS_GENERAL.PARAM_VALUE) = New NumericUpDownCell(1, 16, 0, 1, 0, "")
            ElseIf param = My.Resources.StringResources.ZALROVIONetDominioNombre Then
            End If
            .Cells(COLS_GENERAL.ID).Value = id
            .Cells(COLS_GENERAL.PARAM_NAME).Value = param
            ' The value is set after the cell swap so that it goes into the new NumericUpDownCell
            ' and not into the cell that was replaced.
            .Cells(COLS_GENERAL.PARAM_VALUE).Value = value
            .Cells(COLS_GENERAL.FILL).Value = comment
        End With

        If addNewRow Then Me.frmDomainConfigDatagrid.dgvShowInfo.Rows.Add(pRow)
        ' After Rows.Add a new row has a real index, and a found row already has one; pRow is
        ' always set by this point, so -1 is not returned here.
        If pRow IsNot Nothing Then rowIndex = pRow.Index
        Return rowIndex
    End Function

    ''' <summary>
    ''' Same upsert pattern as the config entries, keyed on the DEVICE_ID cell; isSender travels in
    ''' that cell's Tag, where hDeviceLocking and pSetLockingButtonsState read it.
    ''' </summary>
    Public Function pAddZALROVIONetDomainDevicesEntry(
                                        deviceId As String,
                                        supervision As Boolean,
                                        [lock] As Boolean,
                                        model As String,
                                        uid As String,
                                        micCnt As String,
                                        talking As String,
                                        sourceId As String,
                                        talkingMic As String,
                                        status As String,
                                        isSender As Boolean
                                        )

        Dim pRow As DataGridViewRow = Nothing
        Dim addNewRow As Boolean = True
        Dim rowIndex As Integer = -1
        Dim thisRow As System.Windows.Forms.DataGridViewRow

        For Each thisRow In Me.frmDomainDevicesDatagrid.dgvShowInfo.Rows
            ' The match compares the cell's Object value with the string, so the id must be passed
            ' in exactly as it is shown, including any sender or receiver text.
            If thisRow.Cells(COLS_DEVICES.DEVICE_ID).Value = deviceId Then
                pRow = thisRow
                addNewRow = False
                Exit For
            End If
        Next

        If addNewRow Then
            pRow = New DataGridViewRow
            pRow.CreateCells(frmDomainDevicesDatagrid.dgvShowInfo)
        End If

        With pRow
            .Cells(COLS_DEVICES.DEVICE_ID).Value = deviceId
            ' The Tag rather than the visible text marks a row as a sender, so only rows added
            ' with isSender True can be locked or unlocked.
            .Cells(COLS_DEVICES.DEVICE_ID).Tag = isSender
            .Cells(COLS_DEVICES.SUPERVISION).Value = supervision
            .Cells(COLS_DEVICES.LOCK).Value = [lock]
            .Cells(COLS_DEVICES.DEVICE_MODEL).Value = model
            .Cells(COLS_DEVICES.DEVICE_UID).Value = uid
            .Cells(COLS_DEVICES.MICS_COUNT).Value = micCnt
            .Cells(COLS_DEVICES.TALKING).Value = talking
            .Cells(COLS_DEVICES.SOURCE_ID).Value = sourceId
            .Cells(COLS_DEVICES.TALKING_MIC).Value = talkingMic
            .Cells(COLS_DEVICES.STATUS).Value = status
        End With

        If addNewRow Then Me.frmDomainDevicesDatagrid.dgvShowInfo.Rows.Add(pRow)
        If pRow IsNot Nothing Then rowIndex = pRow.Index
        Return rowIndex
    End Function

    ''' <summary>
    ''' Enables the edit and lock buttons only when the user profile has the DEV_Conf permission and
    ''' system control is active; until the next selection change or data refresh the lock buttons
    ''' reflect only those two conditions, not the selection.
    ''' </summary>
    Public Sub pShowList(Optional isConfig As Boolean = False)
        Me._isConfig = isConfig

        dbpPanel.SuspendLayout()

        btnEditZALROVIONetDomainConfig.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive
        btnLockDevice.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive
        btnUnlockDevice.Enabled = currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive

        Me.frmDomainConfigDatagrid.tsToolBar.Show()

        Me.dbpPanel.Show()
        Me.dbpPanel.Refresh()
        Me.dbpPanel.ResumeLayout()

        hFrmConfigPanelResize()
        ' pRaiseStartRefresh also sets _needDataRefresh, so showing the list always marks the data
        ' as stale until pDataRefreshed is called.
        pRaiseStartRefresh("")

    End Sub

    Public Sub pHideList()
        Me.dbpPanel.Hide()
        ' Hiding the panel is paired with the stop refresh call, as showing it is paired with the
        ' start call.
        pRaiseStopRefresh()
    End Sub

    Public Sub pClearConfList()
        ' Both clear methods go through the template's dgvShowInfoRowsClear rather than clearing
        ' the Rows collection here.
        Me.frmDomainConfigDatagrid.dgvShowInfoRowsClear()
    End Sub

    Public Sub pClearDevsList()
        Me.frmDomainDevicesDatagrid.dgvShowInfoRowsClear()
    End Sub

    Public Function fbIsVisible() As Boolean
        Return Me.dbpPanel.Visible
    End Function

    ''' <summary>
    ''' Returns False when the editor form's default instance does not exist; otherwise it asks the
    ''' editor held by the main form's mics list view. The return type is not declared, so it is
    ''' Object.
    ''' </summary>
    Public Function fbEditorIsVisible()

        If My.Forms.m_frmZalrovioMicsEditor IsNot Nothing Then
            Return clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.frmZalrovioMicsEditor.fbEditorIsVisible
        Else
            Return False
        End If

    End Function

    Public Sub pShowEditZALROVIONetConf(show As Boolean)
        btnEditZALROVIONetDomainConfig.Visible = show
    End Sub

    Public Sub pShowLockingZALROVIONetDevs(show As Boolean)
        btnLockDevice.Visible = show
        btnUnlockDevice.Visible = show
    End Sub

    ''' <summary>
    ''' A Byte limits the shown count to 0 through 255; the label reads the resource caption, a
    ''' colon and the number.
    ''' </summary>
    Public Sub pSetNumberOfSenders(num As Byte)
        lblNumberOfSenders.Text = My.Resources.StringResources.ZALROVIONetNumeroEmisores & ": " & num.ToString
    End Sub

    Private Sub pRaiseStartRefresh(waitTxt As String)
        _needDataRefresh = True
        raiseZalrovioDevsStartRefresh(waitTxt)
    End Sub

    Private Sub pRaiseStopRefresh()
        raiseZalrovioDevsStopRefresh()
    End Sub

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Re-applies a sort to the devices grid using its current sorted column, or column 0 when none
    ''' is set; it is skipped while a cell is being edited, and any exception from Sort is
    ''' swallowed.
    ''' </summary>
    Friend Sub pDoSortDomainDevs()
        If Not frmDomainDevicesDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            _sortingColumn = frmDomainDevicesDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = frmDomainDevicesDatagrid.dgvShowInfo.SortOrder

            If _sortingColumn Is Nothing Then
                _sortingColumn = frmDomainDevicesDatagrid.dgvShowInfo.Columns(0)
            End If

            If _sortDirection = ComponentModel.ListSortDirection.Ascending Then
                _sortDirection = ComponentModel.ListSortDirection.Descending
            End If

            Dim lo_direction As ComponentModel.ListSortDirection
            If _sortDirection = SortOrder.Descending Then
                lo_direction = ComponentModel.ListSortDirection.Descending
            Else
                lo_direction = ComponentModel.ListSortDirection.Ascending
            End If

            Try
                ' When the sort is on DEVICE_ID, Sort goes through pSortCompareDomainDevs via the
                ' template's compare event.
                frmDomainDevicesDatagrid.dgvShowInfo.Sort(_sortingColumn, lo_direction)
            Catch ex As Exception

            End Try
        End If

    End Sub

    'Ajusta l'altura del panel de config per tal de que quedi ben presentat
    Private Sub hFrmConfigPanelResize()
        ' Kept so that a failed calculation can fall back to the current height.
        Dim pnl_prev_height As Integer = Me.frmDomainConfigDatagrid.Height
        Dim pnl_height As Integer = 0

        Me.dbpPanel.SuspendLayout()

        Try
            'Altura del panell superior
            pnl_height = Me.frmDomainConfigDatagrid.pnlTopBar.Height

            'Altura de la barra d'eines
            If Me.frmDomainConfigDatagrid.tsToolBar.Visible Then
                pnl_height += Me.frmDomainConfigDatagrid.tsToolBar.Height
            End If

            'Altura de la capçalera
            pnl_height += Me.frmDomainConfigDatagrid.dgvShowInfo.ColumnHeadersHeight

            'Altura de les files
            Dim thisDataRow As System.Windows.Forms.DataGridViewRow

            ' Every row counts, so the grid grows with its row count and never needs a vertical
            ' scrollbar; for example three rows of 22 pixels add 66.
            For Each thisDataRow In Me.frmDomainConfigDatagrid.dgvShowInfo.Rows
                pnl_height += thisDataRow.Height
            Next

            'Altura de l'scrollbar horitzontal si hi és
            If _
                Me.frmDomainConfigDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault.Visible _
            Then
                pnl_height += Me.frmDomainConfigDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault.Height
            End If

        Catch ex As Exception
            'S'ha produit un error calculant la mida
            'mantenim la mida anterior. En tot cas
            'com que és un canvi de mida caldria tornar a desencadenar l'event.
            pnl_height = pnl_prev_height
        Finally
            ' The Finally adds a 10-pixel margin on both paths; for example a top bar of 25, a
            ' header of 23 and two rows of 22 give 92, plus the toolbar if visible, plus 10. On
            ' the error path the result is the previous height plus 10.
            pnl_height += 10
            Me.frmDomainConfigDatagrid.Height = pnl_height

            Me.dbpPanel.ResumeLayout()
        End Try
    End Sub

    Private Sub hEditZalrovioConfig()
        ' Opens the mics editor on its domain tab, through the mics list view held by the main
        ' form.
        clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.pOpenZalrovioMicsEditor(clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB.ACSINET_DOMAIN, True)
    End Sub

    ''' <summary>
    ''' Collects the numeric ids of the selected sender rows and sends them, with their UIDs when
    ''' locking or empty text when unlocking, through raiseZALROVIONetDeviceLocking.
    ''' </summary>
    Private Sub hDeviceLocking(sender As Object, e As System.EventArgs)
        Dim device_id As Integer() = {}
        Dim device_uid As String() = {}
        Dim num_sel_rows As Integer = 0
        Dim num_rows_to_lock As Integer = 0
        Dim isLocking As Boolean
        Dim thisRow As Integer = 0
        Dim thisUID As String = String.Empty

        num_sel_rows = Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows.Count
        ' Both buttons share this handler, so any sender other than btnLockDevice means unlocking.
        isLocking = CBool(sender.Equals(Me.btnLockDevice))

        ' With no selection nothing is raised; with a selection but no qualifying rows the event
        ' is still raised with empty arrays.
        If num_sel_rows = 0 Then Exit Sub

        For i_row = 0 To num_sel_rows - 1
            'Nomes vinculem/desvinculem als emisors
            'Obtenim el id de la fila seleccionada
            If _
                CBool(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(i_row).Cells(COLS_DEVICES.DEVICE_ID).Tag IsNot Nothing AndAlso
                      CBool(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(i_row).Cells(COLS_DEVICES.DEVICE_ID).Tag)) _
                        AndAlso
                Integer.TryParse(
                                CStr(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(i_row).Cells(COLS_DEVICES.DEVICE_ID).Value).
                                    Replace(My.Resources.StringResources.ZALROVIONetEmisor, String.Empty).
                                    Replace(My.Resources.StringResources.ZALROVIONetReceptor, String.Empty),
                                thisRow
                                ) Then

                If isLocking Then
                    thisUID = CStr(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(i_row).Cells(COLS_DEVICES.DEVICE_UID).Value)
                Else
                    thisUID = String.Empty
                End If
                'S'ha obtingut l'identificador
                'per tant podem fer el canvi
                ReDim Preserve device_id(num_rows_to_lock)
                ReDim Preserve device_uid(num_rows_to_lock)
                device_id(num_rows_to_lock) = thisRow
                device_uid(num_rows_to_lock) = thisUID
                num_rows_to_lock += 1
            End If

        Next
        raiseZALROVIONetDeviceLocking(isLocking, device_id, device_uid)
    End Sub

    ''' <summary>
    ''' Caps the edit box at 32 characters, but only in the value column of the row whose parameter
    ''' name is the domain name resource text; other cells keep the default limit.
    ''' </summary>
    Private Sub hZALROVIONetDomainConfigEditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        If TypeOf e.Control Is TextBox Then
            Dim editTextBox As TextBox = e.Control
            Dim row As Integer = Me.frmDomainConfigDatagrid.dgvShowInfo.CurrentCell.RowIndex

            If _
                Me.frmDomainConfigDatagrid.dgvShowInfo.CurrentCell.ColumnIndex = COLS_GENERAL.PARAM_VALUE _
                    AndAlso
                Me.frmDomainConfigDatagrid.dgvShowInfo.Item(COLS_GENERAL.PARAM_NAME, row).Value =
                        My.Resources.StringResources.ZALROVIONetDominioNombre _
            Then

                editTextBox.MaxLength = 32
            End If
        End If
    End Sub

    Private Sub hZALROVIONetDevicesSelectionChanged(sender As Object, e As System.EventArgs)
        pSetLockingButtonsState()
    End Sub

    ''' <summary>
    ''' Sorts each selected row into one bucket: a sender with its lock box checked counts in
    ''' selectedSenders; a sender with the box unchecked and a non-empty UID counts in lockSenders;
    ''' every other row counts in excluded.
    ''' </summary>
    Private Sub pSetLockingButtonsState()
        Dim canLock As Boolean = False
        Dim unlock As Boolean = False

        Dim lockSenders As Integer = 0
        Dim selectedSenders As Integer = 0
        Dim excluded As Integer = 0

        Dim num_sel_rows As Integer = Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows.Count

        If num_sel_rows = 0 Then
            canLock = False
            unlock = False
        Else
            For i_row = 0 To num_sel_rows - 1
                'Nomes vinculem/desvinculem els emisors
                If _
                    CBool(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(i_row).Cells(COLS_DEVICES.DEVICE_ID).Tag IsNot Nothing AndAlso
                          CBool(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(i_row).Cells(COLS_DEVICES.DEVICE_ID).Tag)) _
                        Then

                    ' The value is converted with CBool, so a lock cell with no value counts as
                    ' unchecked.
                    If CBool(Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(i_row).Cells(COLS_DEVICES.LOCK).Value) Then
                        'Columna de vinculació marcada
                        selectedSenders += 1
                    ElseIf _
                    Not Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(i_row).Cells(COLS_DEVICES.LOCK).Value _
                            AndAlso
                            Me.frmDomainDevicesDatagrid.dgvShowInfo.SelectedRows(i_row).Cells(COLS_DEVICES.DEVICE_UID).Value _
                                        <> String.Empty _
                    Then
                        'Columna de vinculació buida però
                        'amb uid emès. Desvinculació
                        lockSenders += 1
                    Else
                        excluded += 1
                    End If
                Else
                    excluded += 1
                End If
            Next

            ' A button is enabled only when the whole selection agrees: unlock when every selected
            ' row is a checked sender, lock when every one is an unchecked sender with a UID; for
            ' example two checked senders and one unchecked sender leave both disabled.
            If excluded = 0 AndAlso lockSenders = 0 AndAlso selectedSenders > 0 Then
                'La úncica opció possible és desmarcar tots
                'els emisosors
                unlock = True
            ElseIf excluded = 0 AndAlso lockSenders > 0 AndAlso selectedSenders = 0 Then
                'La úncica opció possible és marcar tots
                'els receptors
                canLock = True
            End If
        End If

        ' This runs on every selection change and after each data refresh. It sets both lock
        ' buttons from the current selection, the DEV_Conf permission and the system control state.
        btnLockDevice.Enabled = CBool(canLock = True) And currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive
        ' And and AndAlso share one precedence level and are applied from left to right, so the
        ' flag and the permission are combined first and then the system control state.
        btnUnlockDevice.Enabled = CBool(unlock = True) And currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive
    End Sub

    ''' <summary>
    ''' Handles only the DEVICE_ID column and leaves the other columns unhandled, so the grid
    ''' compares them itself.
    ''' </summary>
    Private Sub pSortCompareDomainDevs(sender As Object, e As DataGridViewSortCompareEventArgs)

        If e.Column.Index = COLS_DEVICES.DEVICE_ID Then
            Dim id1 As String = CStr(Me.frmDomainDevicesDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value)
            Dim id2 As String = CStr(Me.frmDomainDevicesDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value)

            ' A receiver compared with a sender returns -1, so in ascending order receivers come
            ' before senders whatever their numbers.
            If id1.Contains(My.Resources.StringResources.ZALROVIONetReceptor) AndAlso
                    id2.Contains(My.Resources.StringResources.ZALROVIONetEmisor) Then

                e.SortResult = -1
                e.Handled = True
                Exit Sub
            End If

            If id2.Contains(My.Resources.StringResources.ZALROVIONetReceptor) AndAlso
                    id1.Contains(My.Resources.StringResources.ZALROVIONetEmisor) Then

                e.SortResult = 1
                e.Handled = True
                Exit Sub
            End If

            ' With the role texts removed, the ids are compared as numbers rather than text, so 9
            ' sorts before 10; CInt requires the remainder to be numeric text.
            id1 = id1.Replace(My.Resources.StringResources.ZALROVIONetEmisor, String.Empty)
            id1 = id1.Replace(My.Resources.StringResources.ZALROVIONetReceptor, String.Empty)
            id2 = id2.Replace(My.Resources.StringResources.ZALROVIONetEmisor, String.Empty)
            id2 = id2.Replace(My.Resources.StringResources.ZALROVIONetReceptor, String.Empty)

            Dim d1 As Integer
            Dim d2 As Integer

            d1 = CInt(id1)
            d2 = CInt(id2)

            If d1 > d2 Then
                e.SortResult = 1
            ElseIf d2 > d1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            Me._sortingColumn = e.Column
            e.Handled = True
        End If

    End Sub
#End Region

#Region "Form Apariència"

    ''' <summary>
    ''' Positions of the config grid columns; they must match the order in which the constructor
    ''' adds them.
    ''' </summary>
    Public Enum COLS_GENERAL
        ID
        PARAM_NAME
        PARAM_VALUE
        FILL
    End Enum

    ''' <summary>
    ''' Positions of the devices grid columns; the constructor adds the columns in this order, and
    ''' every cell lookup by these values depends on that order.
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

#End Region

End Class

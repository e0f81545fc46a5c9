' Builds and runs a two-pane view of audio sources: a SplitContainer whose top pane holds a
' one-row grid for entering a new source and whose bottom pane lists existing sources. The caller
' opens it with pShowList, which applies the NeoPlus (AES67) or bundle layout, marks the data
' stale and raises the start-refresh notification. List rows then arrive one at a time through
' pAddCnSourcesListEntry, and pDataRefreshed removes rows whose IDs were not reported and clears
' the stale flag. Both grids share the same cell handlers, which tell the grids apart by sender.
' The fields _needDataRefresh, _isNeoPlus and _aes67advancedMode are shared state that gate
' editing and choose which columns are shown.
Imports System.Windows.Forms.DataGridView

Partial Public Class clsFormNeoCobranetSources
    Implements IDisposable

    ''' <summary>
    ''' Column indexes of the list grid. The constructor adds the list columns in exactly this
    ''' order, and every cell lookup uses these values as positions, so a new column must be placed
    ''' both here and in the Add sequence.
    ''' </summary>
    Private Enum COLS
        ID = 0
        NAME = 1
        DESCRIPTION = 2
        BUNDLE = 3
        CHANNEL = 4
        PRE_LINKED = 5
        DETAILS = 6
    End Enum

    ''' <summary>
    ''' Column indexes of the entry grid, whose columns are added in this order. It has stream IP
    ''' and port columns that the list lacks and no ID or pre-linked column, so its numbers only
    ''' line up with COLS where the values happen to coincide.
    ''' </summary>
    Private Enum COLS_EDIT
        NAME = 0
        DESCRIPTION = 1
        STREAM_IP = 2
        STREAM_PORT = 3
        BUNDLE = 4
        CHANNEL = 5
        DETAILS = 6
    End Enum

    Private _selectedRow As Int32 = 0

    Public Sub New()

        ' Users cannot drag the splitter. hFrmPanelResize is hooked to every resize and is also
        ' called after layout changes in pShowList and in the advanced-mode toggle.
        frmPanel = New SplitContainer
        frmPanel.Dock = DockStyle.Fill
        frmPanel.Orientation = Orientation.Horizontal
        frmPanel.IsSplitterFixed = True
        AddHandler frmPanel.Resize, AddressOf hFrmPanelResize

        'Datagrid when adding new measurement
        frmEditDatagrid = New clsFrmDatagridTemplate()
        ' TopLevel is turned off so the template form can sit inside a split-container pane as an
        ' ordinary child control. Show is still needed for it to appear there.
        frmEditDatagrid.TopLevel = False
        frmEditDatagrid.Dock = DockStyle.Fill
        frmEditDatagrid.Show()
        frmEditDatagrid.pnlTopBar.Height = 25

        With frmEditDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Index 0 of the entry grid is its name column, because COLS.ID has the same value as
            ' COLS_EDIT.NAME. The 32-character limit matches the list grid's name column.
            .Columns.Add(COLS.ID, My.Resources.StringResources.Nombre)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 200
                .Width = 200
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            DirectCast(.Columns(COLS.ID), DataGridViewTextBoxColumn).MaxInputLength = 32

            .Columns.Add(COLS_EDIT.DESCRIPTION, My.Resources.StringResources.Descripcion)
            With .Columns(COLS_EDIT.DESCRIPTION)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 300
                .Width = 300
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            DirectCast(.Columns(COLS_EDIT.DESCRIPTION), DataGridViewTextBoxColumn).MaxInputLength = 64

            .Columns.Add(COLS_EDIT.STREAM_IP, My.Resources.StringResources.AES67TransmisionDireccionIPdeStream)
            With .Columns(COLS_EDIT.STREAM_IP)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS_EDIT.STREAM_PORT, My.Resources.StringResources.Puerto)
            With .Columns(COLS_EDIT.STREAM_PORT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 80
                .FillWeight = 80
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS_EDIT.BUNDLE, My.Resources.StringResources.Bundle)
            With .Columns(COLS_EDIT.BUNDLE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 80
                .FillWeight = 80
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS_EDIT.CHANNEL, My.Resources.StringResources.Canal)
            With .Columns(COLS_EDIT.CHANNEL)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 80
                .FillWeight = 80
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS_EDIT.DETAILS, My.Resources.StringResources.AES67DetalleStream)
            With .Columns(COLS_EDIT.DETAILS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 300
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' This second AutoSizeMode assignment overrides the None set above, so the details
                ' column takes whatever width the fixed-width columns leave.
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                ' The cell is read-only because its text is written from raiseGetAES67StreamInfo
                ' and is not typed by the user.
                .ReadOnly = True
            End With

        End With
        ' The same handlers serve both grids. pCellEndEdit and pSortCompare compare sender with
        ' the entry grid to tell the two grids apart.
        AddHandler frmEditDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmEditDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmEditDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmEditDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare
        AddHandler frmEditDatagrid.dgvShowInfo.SelectionChanged, AddressOf pSelectionChanged
        ' From here on the entry grid must keep its frozen row at index 0. pShowList,
        ' pCheckAES67mode and pCellEndEdit all reach it as Rows(0) without checking that it
        ' exists.
        pAddRowAdd()

        btnAddCSource = New System.Windows.Forms.ToolStripButton
        With btnAddCSource
            .Image = My.Resources.Resources.addIcon
            .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Añadir
            .Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
            .BackColor = System.Drawing.Color.Transparent
            .Enabled = True
            AddHandler btnAddCSource.Click, AddressOf hAddCSource
        End With

        ' The check box is only shown and enabled in NeoPlus mode; pShowList and pCheckAES67mode
        ' set that.
        chkAdvancedAES67 = New ToolStripCheckBox
        With chkAdvancedAES67
            .AutoSize = True
            .Text = My.Resources.StringResources.AES67NuevaEntradaModoAvanzado
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .BackColor = System.Drawing.Color.Transparent
            .Margin = New System.Windows.Forms.Padding(10, 2, 3, 0)
        End With
        frmEditDatagrid.tsToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {btnAddCSource, chkAdvancedAES67})

        frmEditDatagrid.tsToolBar.Show()

        'Datagrid when searching measurements
        frmListDatagrid = New clsFrmDatagridTemplate()
        frmListDatagrid.TopLevel = False
        frmListDatagrid.Dock = DockStyle.Fill
        frmListDatagrid.Show()

        frmListDatagrid.pnlTopBar.Height = 25

        With frmListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' The ID column sizes to its content, while the other list columns keep fixed widths
            ' apart from the filling details column.
            .Columns.Add(COLS.ID, My.Resources.StringResources.AES67RxStreamIdLocal)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 200
                .Width = 200
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            DirectCast(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 32

            .Columns.Add(COLS.DESCRIPTION, My.Resources.StringResources.Descripcion)
            With .Columns(COLS.DESCRIPTION)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 300
                .Width = 300
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            DirectCast(.Columns(COLS.DESCRIPTION), DataGridViewTextBoxColumn).MaxInputLength = 64

            .Columns.Add(COLS.BUNDLE, My.Resources.StringResources.Bundle)
            With .Columns(COLS.BUNDLE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 80
                .FillWeight = 80
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.CHANNEL, My.Resources.StringResources.Canal)
            With .Columns(COLS.CHANNEL)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 80
                .FillWeight = 80
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            'Prelinked
            Dim chkPrelNodeIDColumn As New DataGridViewCheckBoxColumn
            With chkPrelNodeIDColumn
                .HeaderText = My.Resources.StringResources.AES67RxStreamPreLinked
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            End With
            ' This column is added as a column object, not by name, so it gets check-box cells.
            ' Because it is the sixth column added, it lands at index 5, which is COLS.PRE_LINKED.
            .Columns.Add(chkPrelNodeIDColumn)

            .Columns.Add(COLS.DETAILS, My.Resources.StringResources.AES67DetalleStream)
            With .Columns(COLS.DETAILS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 300
                .Width = 300
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End With

            ' The initial sort state is ID ascending. pClearList later overwrites these fields
            ' with whatever sort the grid reports.
            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = SortOrder.Ascending

        End With

        AddHandler frmListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmListDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare
        AddHandler frmListDatagrid.dgvShowInfo.SelectionChanged, AddressOf pSelectionChanged

        btnDeleteSelectedCSource = New System.Windows.Forms.ToolStripButton
        With btnDeleteSelectedCSource
            .Image = My.Resources.Resources.deleteIcon
            .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EliminarSeleccionada
            .Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
            .BackColor = System.Drawing.Color.Transparent
            .Enabled = True
            AddHandler btnDeleteSelectedCSource.Click, AddressOf hDeleteCSource
        End With
        frmListDatagrid.tsToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {btnDeleteSelectedCSource})

        frmListDatagrid.tsToolBar.Show()

        ' The entry grid takes the top pane and the list takes the bottom pane. The whole panel
        ' stays hidden until pShowList.
        frmPanel.Panel2.Controls.Add(frmListDatagrid)
        frmPanel.Panel1.Controls.Add(frmEditDatagrid)
        frmPanel.Hide()
        hFrmPanelResize()
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The list grid, the edit grid and the panel are disposed here. Dispose(False) leaves
    ''' _disposed unset and releases nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' A second Dispose(True) finds _disposed already set and does nothing, so the forms and
        ' the panel are disposed at most once.
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmListDatagrid.Dispose()
                frmEditDatagrid.Dispose()
                frmPanel.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports whether a list reload is pending. The flag is set by pNeedDataRefresh, pShowList and
    ''' the start-refresh helpers, and cleared in pDataRefreshed.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Ends a reload. If the flag is not set, the call does nothing. Otherwise idCol is the set of
    ''' IDs still present, looked up by key, and each list row whose ID is missing is removed. For
    ''' example, rows with IDs 3, 5 and 7 and a collection keyed "3" and "7" leave only rows 3 and
    ''' 7. A Nothing or empty collection empties the whole list.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False
            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    ' Walks backwards so that removing a row does not shift the indexes of
                    ' rows still to be visited. Rows(i).Index >= 0 holds for every row, so the
                    ' row at index 0 is checked as well.
                    For i As Int32 = frmListDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        If frmListDatagrid.dgvShowInfo.Rows(i).Index >= 0 Then
                            ' The cell value goes through CInt before ToString, so a stored "05"
                            ' is looked up as key "5". The collection's keys must therefore be
                            ' plain decimal ID strings.
                            If Not idCol.Contains(CInt(frmListDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value).ToString) Then
                                frmListDatagrid.dgvShowInfo.Rows.Remove(frmListDatagrid.dgvShowInfo.Rows(i))
                            End If
                        End If
                    Next
                Else
                    'clean list
                    pClearList()
                End If
            Else
                'clean list
                pClearList()
            End If
        End If
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Inserts or updates one list row keyed by its ID. The first row whose ID cell equals id is
    ''' reused and its cells are overwritten. Otherwise a new row is built and is appended only
    ''' after all its values are set. Calling it twice with the same id leaves one row holding the
    ''' latest values.
    ''' </summary>
    Public Sub pAddCnSourcesListEntry(id As String, name As String, desc As String, bundle As String, channel As String, fastlink As Boolean, details As String)
        Dim newRow As DataGridViewRow = Nothing
        Dim isNewRow As Boolean = True

        For Each row As DataGridViewRow In frmListDatagrid.dgvShowInfo.Rows
            If row.Cells(COLS.ID).Value = id Then
                newRow = row
                isNewRow = False
                Exit For
            End If
        Next

        If isNewRow Then
            newRow = New DataGridViewRow
            ' CreateCells gives the row one cell per list column, including a check-box cell at
            ' PRE_LINKED. The bundle and channel cells are then swapped for NumericUpDownCell
            ' instances whose arguments do not depend on _isNeoPlus.
            newRow.CreateCells(frmListDatagrid.dgvShowInfo)

            'Create the NumbericUpDown cells
            newRow.Cells(COLS.BUNDLE) = New NumericUpDownCell(1, 65535, 0, 1, 1, "")
            newRow.Cells(COLS.CHANNEL) = New NumericUpDownCell(1, 8, 0, 1, 1, "")
        End If

        With newRow
            .Cells(COLS.ID).Value = id
            .Cells(COLS.NAME).Value = name
            .Cells(COLS.DESCRIPTION).Value = desc
            .Cells(COLS.BUNDLE).Value = bundle
            .Cells(COLS.CHANNEL).Value = channel
            .Cells(COLS.PRE_LINKED).Value = fastlink
            .Cells(COLS.DETAILS).Value = details
        End With

        If isNewRow Then
            frmListDatagrid.dgvShowInfo.Rows.Add(newRow)
        End If
    End Sub

    ''' <summary>
    ''' Opens the view for one device, and the order of steps matters. The mode and key are stored
    ''' first because pCheckAES67mode reads _isNeoPlus. The layout is adjusted before the panel is
    ''' shown. Only then is the data marked stale and the start-refresh notification raised.
    ''' </summary>
    Public Sub pShowList(ByVal showDeviceKey As String, ByVal isNeoPlus As Boolean)

        _isNeoPlus = isNeoPlus
        _showDeviceKey = showDeviceKey

        chkAdvancedAES67.Visible = isNeoPlus

        If isNeoPlus Then
            frmEditDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.AES67NuevaEntrada
            frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.AES67Entradas
            frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.BUNDLE).HeaderText = My.Resources.StringResources.AES67IdentificadorStream
            frmListDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).HeaderText = My.Resources.StringResources.AES67IdentificadorStream
            ' Rows(0) is the frozen entry row. Its bundle cell gets the arguments 1 and 255 here,
            ' in place of whatever pAddRowAdd chose when the row was built.
            DirectCast(frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.BUNDLE), NumericUpDownCell).pSetParams(1, 255, 0, 1, 1, "")
        Else
            frmEditDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NuevaEntradaCobranet
            frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.CobranetEntradas
            frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.BUNDLE).HeaderText = My.Resources.StringResources.Bundle
            frmListDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).HeaderText = My.Resources.StringResources.Bundle
            ' Only this branch empties the entry row's details cell. In NeoPlus mode,
            ' pCheckAES67mode below rewrites that cell.
            frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DETAILS).Value = String.Empty
            DirectCast(frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.BUNDLE), NumericUpDownCell).pSetParams(1, 65535, 0, 1, 1, "")
        End If

        'Hide Advanced mode button if not neoplus 
        chkAdvancedAES67.Visible = isNeoPlus
        chkAdvancedAES67.Enabled = isNeoPlus

        'Enable Datagrid controls if we are the active control system
        frmListDatagrid.tsToolBar.Enabled = General.Sistema.SysStatus.SysCtrlActive And Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
        ' Editing is allowed only when SysCtrlActive is set and the current tree node is not a
        ' backup node. The toolbar uses the condition as Enabled, and the grid uses its negation
        ' as ReadOnly.
        frmListDatagrid.dgvShowInfo.ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

        frmEditDatagrid.tsToolBar.Enabled = General.Sistema.SysStatus.SysCtrlActive And Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
        frmEditDatagrid.dgvShowInfo.ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

        'if we are showing stream details, hide the first row
        pCheckAES67mode()

        With frmListDatagrid.dgvShowInfo

            hFrmPanelResize()

            ' In the list, only the name, description and pre-linked cells are user-editable.
            ' Bundle and channel are shown but locked, and the pre-linked column appears only for
            ' NeoPlus devices.
            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.NAME).ReadOnly = False
            .Columns(COLS.DESCRIPTION).ReadOnly = False
            .Columns(COLS.BUNDLE).ReadOnly = True
            .Columns(COLS.CHANNEL).ReadOnly = True
            .Columns(COLS.DETAILS).ReadOnly = True
            .Columns(COLS.PRE_LINKED).ReadOnly = False
            .Columns(COLS.PRE_LINKED).Visible = _isNeoPlus

        End With

        frmPanel.Show()

        ' pNeedDataRefresh and pRaiseStartRefresh both set the flag. While it is set, single
        ' clicks on a pre-linked check box do not start editing.
        pNeedDataRefresh()
        frmListDatagrid.dgvShowInfo.ClearSelection()
        pRaiseStartRefresh()
    End Sub

    ''' <summary>
    ''' Hides the panel and raises the stop-refresh notification. The list rows and _needDataRefresh
    ''' are left as they are.
    ''' </summary>
    Public Sub pHideList()
        frmPanel.Hide()
        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Empties the list, then stores the grid's current sort column and direction in _sortingColumn
    ''' and _sortDirection.
    ''' </summary>
    Public Sub pClearList()
        frmListDatagrid.dgvShowInfoRowsClear()

        _sortingColumn = frmListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmListDatagrid.dgvShowInfo.SortOrder
    End Sub

    ''' <summary>
    ''' Control.Visible also reads False while a parent is hidden, so this result follows the panel
    ''' that pShowList shows and pHideList hides.
    ''' </summary>
    Public Function fbIsVisible() As Boolean
        Return frmListDatagrid.Visible
    End Function

    ''' <summary>
    ''' Only the list grid is checked, so an edit in progress in the entry row is not reported.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        Return frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Returns the device key stored by the last pShowList call.
    ''' </summary>
    Public Function fsGetShowItemKey() As String
        Return _showDeviceKey
    End Function

#Region "Private"

    ''' <summary>
    ''' The message is chosen by the project-wide isNeoPlusProject flag, not by the isNeoPlus
    ''' argument that pShowList received.
    ''' </summary>
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        If General.Sistema.isNeoPlusProject Then
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionAES67)
        Else
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionCobranet)
        End If
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseCobranetStopRefresh()
    End Sub

    ''' <summary>
    ''' Sends the same notification as pRaiseStartRefresh, and sets the stale flag through
    ''' pNeedDataRefresh.
    ''' </summary>
    Private Sub pRequestItemList()
        pNeedDataRefresh()
        If General.Sistema.isNeoPlusProject Then
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionAES67)
        Else
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionCobranet)
        End If
    End Sub

    ''' <summary>
    ''' Builds the single frozen entry row. The bundle cell's arguments depend on _isNeoPlus at the
    ''' time of the call, and pShowList later resets them with pSetParams for the chosen mode. The
    ''' stream IP and port start with default values, with the port stored as a UShort.
    ''' rowAddPresent is set once the row is in the grid.
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim row As DataGridViewRow

        row = New DataGridViewRow
        ' A frozen row does not scroll, so the entry row stays in place.
        row.Frozen = True
        row.CreateCells(frmEditDatagrid.dgvShowInfo)
        row.Cells(COLS_EDIT.NAME).Value = String.Empty
        row.Cells(COLS_EDIT.NAME).ReadOnly = False
        row.Cells(COLS_EDIT.DESCRIPTION).Value = String.Empty
        row.Cells(COLS_EDIT.DESCRIPTION).ReadOnly = False
        If _isNeoPlus Then
            row.Cells(COLS_EDIT.BUNDLE) = New NumericUpDownCell(1, 255, 0, 1, 1, "")
        Else
            row.Cells(COLS_EDIT.BUNDLE) = New NumericUpDownCell(1, 65535, 0, 1, 1, "")
        End If
        row.Cells(COLS_EDIT.BUNDLE).ReadOnly = False
        row.Cells(COLS_EDIT.CHANNEL) = New NumericUpDownCell(1, 8, 0, 1, 1, "")
        row.Cells(COLS_EDIT.CHANNEL).ReadOnly = False
        row.Cells(COLS_EDIT.STREAM_IP).ReadOnly = False
        row.Cells(COLS_EDIT.STREAM_IP).Value = "232.1.1.1"
        row.Cells(COLS_EDIT.STREAM_PORT) = New NumericUpDownCell(1024, 65535, 0, 1, 1, "")
        row.Cells(COLS_EDIT.STREAM_PORT).ReadOnly = False
        row.Cells(COLS_EDIT.STREAM_PORT).Value = 5004US
        row.Cells(COLS_EDIT.DETAILS).ReadOnly = True
        row.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
        frmEditDatagrid.dgvShowInfo.Rows.Add(row)
        frmEditDatagrid.rowAddPresent = True
    End Sub

    ''' <summary>
    ''' Applies the entry-grid layout for the current mode. NeoPlus simple mode shows the stream ID
    ''' column and fills the details cell from raiseGetAES67StreamInfo. NeoPlus advanced mode swaps
    ''' that column for stream IP and port and blanks the details. Bundle mode shows the bundle
    ''' column, hides IP and port, and drops the details headers. The list-grid headers are set to
    ''' match.
    ''' </summary>
    Private Sub pCheckAES67mode()

        If _isNeoPlus Then
            chkAdvancedAES67.Visible = True

            'If advanced mode change
            If _aes67advancedMode Then
                'Hide stream id column in datagrid
                frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.BUNDLE).Visible = False
                'Show IP and port columns in datagrid
                frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.STREAM_IP).Visible = True
                frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.STREAM_PORT).Visible = True
                frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.DETAILS).HeaderText = String.Empty
                'clean current nodo row details
                frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DETAILS).Value = String.Empty
            Else
                'Show stream id column in datagrid
                frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.BUNDLE).Visible = True
                'Hide IP and port columns in datagrid
                frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.STREAM_IP).Visible = False
                frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.STREAM_PORT).Visible = False
                frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.DETAILS).HeaderText = My.Resources.StringResources.AES67DetalleStream
                'Get stream details
                Dim details As String = String.Empty
                ' The current stream ID from the entry row is passed in, and whatever details
                ' holds after the call is written into the row's details cell.
                clsNEOcGUI.raiseGetAES67StreamInfo(frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.BUNDLE).Value, details)
                frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DETAILS).Value = details
            End If
            ' This runs after both branches and keeps the details header empty in advanced
            ' mode.
            frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.DETAILS).HeaderText = If(_aes67advancedMode, String.Empty, My.Resources.StringResources.AES67DetalleStream)
            frmListDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).HeaderText = My.Resources.StringResources.AES67IdentificadorStream
            frmListDatagrid.dgvShowInfo.Columns(COLS.DETAILS).HeaderText = My.Resources.StringResources.AES67DetalleStream
        Else
            chkAdvancedAES67.Visible = False

            'Show stream id column in datagrid
            frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.BUNDLE).Visible = True
            'Hide IP and port columns in datagrid
            frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.STREAM_IP).Visible = False
            frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.STREAM_PORT).Visible = False
            frmEditDatagrid.dgvShowInfo.Columns(COLS_EDIT.DETAILS).HeaderText = String.Empty

            frmListDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).HeaderText = My.Resources.StringResources.Bundle
            frmListDatagrid.dgvShowInfo.Columns(COLS.DETAILS).HeaderText = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' A click on a pre-linked check box starts editing at once. The type check is exact, so a
    ''' subclass of DataGridViewCheckBoxCell would not match. Rows with no ID are ignored, and so is
    ''' any click while a reload is pending, which keeps the check boxes fixed until pDataRefreshed
    ''' has run.
    ''' </summary>
    Private Sub frmListDatagrid_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles frmListDatagrid.evDgvShowInfoCellClick
        Dim selectedRow As DataGridViewRow

        selectedRow = frmListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        If selectedRow.Cells(e.ColumnIndex).GetType() Is GetType(DataGridViewCheckBoxCell) Then
            If selectedRow.Cells(COLS.ID).Value IsNot Nothing AndAlso Not _needDataRefresh Then
                frmListDatagrid.dgvShowInfo.BeginEdit(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking a data cell starts editing with its contents selected. A header double-click
    ''' has RowIndex -1 and does nothing. sender is used late-bound, so it must be a grid.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            sender.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' sender(column, row) is the grid's default indexer. The value goes into the single field
    ''' _oldCellVal, which both grids share and which pCellEndEdit reads back.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)

        '---------------------------------------------------------------------------------------
        ' procedure : pCellBeginEdit
        ' Purpose   : save the old value in case we get to commit
        '---------------------------------------------------------------------------------------

        _oldCellVal = sender(e.ColumnIndex, e.RowIndex).Value

    End Sub

    ''' <summary>
    ''' In the entry grid, an ended edit does something only for a stream ID change in NeoPlus
    ''' simple mode, where the details cell is refreshed. In the list grid, the new value is
    ''' compared with the value saved at begin-edit, and nothing is raised if they are equal. For
    ''' example, renaming row ID 4 from "Mic 1" to "Mic 2" raises raiseAudioSourceEditNameDesc with
    ''' ID 4, the new name and the unchanged description.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)

        Dim row As DataGridViewRow
        Dim currVal

        '----------------------------------------------------------------------------------------------------------------
        'If we are using the add datagrid
        '----------------------------------------------------------------------------------------------------------------

        If DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmEditDatagrid.dgvShowInfo) Then
            If _isNeoPlus AndAlso Not _aes67advancedMode AndAlso e.ColumnIndex = COLS_EDIT.BUNDLE Then
                Dim details As String = String.Empty
                clsNEOcGUI.raiseGetAES67StreamInfo(frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.BUNDLE).Value, details)
                frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DETAILS).Value = details
            End If
        Else
            '----------------------------------------------------------------------------------------------------------------
            '   We pass strings
            '----------------------------------------------------------------------------------------------------------------

            row = sender.Rows(e.RowIndex)
            currVal = row.Cells(e.ColumnIndex).Value

            ' The comparison is late-bound on Object values, so a cell that ends up holding its
            ' old value produces no notification.
            If _oldCellVal <> currVal Then
                ' A change to bundle, channel or pre-linked sends all three current values of the
                ' row together with its ID, not only the value that changed.
                If e.ColumnIndex = COLS.BUNDLE OrElse e.ColumnIndex = COLS.CHANNEL OrElse e.ColumnIndex = COLS.PRE_LINKED Then
                    'we send the rx id as the first parameter, then the bundle, channel and pre-linked values
                    clsNEOcGUI.raiseCobranetEditSource(row.Cells(COLS.ID).Value, row.Cells(COLS.BUNDLE).Value, row.Cells(COLS.CHANNEL).Value, row.Cells(COLS.PRE_LINKED).Value)
                ElseIf e.ColumnIndex = COLS.NAME Or e.ColumnIndex = COLS.DESCRIPTION Then
                    clsNEOcGUI.raiseAudioSourceEditNameDesc(row.Cells(COLS.ID).Value, row.Cells(COLS.NAME).Value, row.Cells(COLS.DESCRIPTION).Value)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles sorting for the list grid's ID column only. When both IDs are numeric they are
    ''' compared as Int32. For example, IDs "9" and "10" give 10 &gt; 9 and SortResult 1, so 9 sorts
    ''' first, where text order would put "10" first. If either value is not numeric, Handled stays
    ''' False and the grid's own comparison is used.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)

        'sort the id column numerically

        If Not DirectCast(sender, clsDoubleBufferedDatagrid).Equals(frmEditDatagrid.dgvShowInfo) Then
            If e.Column.Index = COLS.ID Then
                If IsNumeric(sender(COLS.ID, e.RowIndex1).Value) And IsNumeric(sender(COLS.ID, e.RowIndex2).Value) Then
                    Dim iID1 As Int32 = sender(COLS.ID, e.RowIndex1).Value
                    Dim iID2 As Int32 = sender(COLS.ID, e.RowIndex2).Value
                    If iID1 > iID2 Then
                        e.SortResult = 1
                    ElseIf iID2 > iID1 Then
                        e.SortResult = -1
                    Else
                        e.SortResult = 0
                    End If
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggling advanced mode re-applies the entry layout and then resizes the panel, because the
    ''' set of visible entry columns changes.
    ''' </summary>
    Private Sub chkAdvancedAES67_CheckedChanged(sender As Object, e As EventArgs) Handles chkAdvancedAES67.CheckedChanged
        _aes67advancedMode = chkAdvancedAES67.Checked
        pCheckAES67mode()
        hFrmPanelResize()
    End Sub

    Private Sub pEditResize()

    End Sub

#End Region

#Region "Public ToolBar"
#End Region

End Class

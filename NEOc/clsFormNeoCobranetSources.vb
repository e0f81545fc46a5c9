' Builds and drives a two-pane editor for network audio input sources: the upper pane holds one
' frozen entry row for defining a new source, and the lower pane lists existing sources with one
' row per ID. Callers open it with pShowList, which chooses Cobranet or AES67 (NeoPlus) titles,
' value ranges, editability and column visibility, and flags a pending data refresh. The list is
' then filled through pAddCnSourcesListEntry and pruned through pDataRefreshed. Adding, deleting
' and cell edits do not change list rows here; they become clsNEOcGUI raise calls carrying the
' row's values. Both grids share the same begin/end-edit, sort and selection handlers, which tell
' the grids apart by comparing the sender with the edit grid and keep the pre-edit value in
' _oldCellVal.
Imports NEOc.mdlMain
''' <summary>
''' Not a control itself: frmPanel is the container that hosting code puts on screen, and the two
''' template forms live inside its panels as embedded child forms.
''' </summary>
Public Class clsFormNeoCobranetSources
    Implements IDisposable

    ''' <summary>
    ''' Horizontal split with the edit form in Panel1 (top) and the list form in Panel2 (bottom);
    ''' hFrmPanelResize sets the splitter position.
    ''' </summary>
    Public frmPanel As SplitContainer

    Public WithEvents frmEditDatagrid As clsFrmDatagridTemplate = Nothing
    Public WithEvents frmListDatagrid As clsFrmDatagridTemplate = Nothing
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts True and is set again by pNeedDataRefresh, pShowList and pRaiseStartRefresh;
    ''' pDataRefreshed consumes it once. While it is True, clicks on pre-linked checkboxes do not
    ''' start an edit.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    ''' <summary>
    ''' Shared by both grids: pCellBeginEdit stores the cell value here, and pCellEndEdit compares
    ''' it with the new value to decide whether a change command is raised.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object
    Private _showDeviceKey As String = String.Empty
    ''' <summary>
    ''' Set by pShowList; it selects AES67 behaviour (identifier range 1..255, advanced checkbox,
    ''' pre-linked column) instead of Cobranet behaviour.
    ''' </summary>
    Private _isNeoPlus As Boolean
    ''' <summary>
    ''' Mirrors chkAdvancedAES67.Checked. When True, a new AES67 source is defined by stream IP and
    ''' port instead of by stream identifier.
    ''' </summary>
    Private _aes67advancedMode As Boolean

    Private ACTION_ADD As String = My.Resources.StringResources.Añadir
    Private ACTION_DELETE As String = My.Resources.StringResources.Eliminar

    ''' <summary>
    ''' Column positions of the list grid. The edit grid is also built and addressed with these
    ''' values, but only as raw positions, so there COLS.DESCRIPTION (2) is the stream IP column,
    ''' COLS.BUNDLE (3) the port column and COLS.CHANNEL (4) the bundle/identifier column.
    ''' </summary>
    Private Enum COLS
        ID = 0
        NAME
        DESCRIPTION
        BUNDLE
        CHANNEL
        PRE_LINKED
        DETAILS
    End Enum

    ''' <summary>
    ''' Meaning of each position in the edit grid; for example, COLS_EDIT.BUNDLE and COLS.CHANNEL
    ''' both refer to position 4.
    ''' </summary>
    Private Enum COLS_EDIT
        NAME = 0
        DESCRIPTION
        STREAM_IP
        STREAM_PORT
        BUNDLE
        CHANNEL
        DETAILS
    End Enum
    Friend btnDeleteSelectedCSource As System.Windows.Forms.ToolStripButton
    Friend btnAddCSource As System.Windows.Forms.ToolStripButton
    Friend WithEvents chkAdvancedAES67 As ToolStripCheckBox

    Public Sub New()
        MyBase.New()

        frmPanel = New SplitContainer
        With frmPanel
            .Dock = DockStyle.Fill
            .Orientation = Orientation.Horizontal
            ' The user cannot drag the splitter; the top pane is sized to fit exactly the header
            ' plus the single entry row.
            .IsSplitterFixed = True
            AddHandler .Resize, AddressOf hFrmPanelResize
        End With

        ' A form can only be placed inside another control's Controls collection when TopLevel is
        ' False, so it is set before the form is added to frmPanel.
        Me.frmEditDatagrid = New clsFrmDatagridTemplate
        Me.frmEditDatagrid.TopLevel = False
        Me.frmEditDatagrid.Dock = DockStyle.Fill
        Me.frmEditDatagrid.Show()
        Me.frmEditDatagrid.pnlTopBar.Height = 25
        With Me.frmEditDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' The headers follow COLS_EDIT order (name, description, stream IP, port, bundle,
            ' channel, details), even though the positions are written with COLS names.
            .Columns.Add(COLS.ID, My.Resources.StringResources.Nombre)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 200
                .Width = 200
                .FillWeight = 200
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            ' The name is limited to 32 characters and the description to 64, the same limits the
            ' list grid applies.
            DirectCast(.Columns(COLS.ID), DataGridViewTextBoxColumn).MaxInputLength = 32
            .Columns.Add(COLS.NAME, My.Resources.StringResources.Descripcion)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .MinimumWidth = 300
                .Width = 300
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            DirectCast(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 64
            .Columns.Add(COLS.DESCRIPTION, My.Resources.StringResources.AES67TransmisionDireccionIPdeStream)
            With .Columns(COLS.DESCRIPTION)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS.BUNDLE, My.Resources.StringResources.Puerto)
            With .Columns(COLS.BUNDLE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 80
                .FillWeight = 80
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS.CHANNEL, My.Resources.StringResources.Bundle)
            With .Columns(COLS.CHANNEL)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 80
                .FillWeight = 80
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS.PRE_LINKED, My.Resources.StringResources.Canal)
            With .Columns(COLS.PRE_LINKED)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 80
                .FillWeight = 80
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' Details is display-only text (filled from raiseGetAES67StreamInfo) and takes up the
            ' remaining width.
            .Columns.Add(COLS.DETAILS, My.Resources.StringResources.AES67DetalleStream)
            With .Columns(COLS.DETAILS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 300
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .ReadOnly = True
            End With
        End With
        ' Both grids use the same handler methods, so each handler must check which grid raised
        ' the event.
        AddHandler Me.frmEditDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler Me.frmEditDatagrid.dgvShowInfo.CellEndEdit, AddressOf Me.pCellEndEdit
        AddHandler Me.frmEditDatagrid.dgvShowInfo.CellBeginEdit, AddressOf Me.pCellBeginEdit
        AddHandler Me.frmEditDatagrid.dgvShowInfo.SortCompare, AddressOf Me.pSortCompare
        AddHandler Me.frmEditDatagrid.dgvShowInfo.SelectionChanged, AddressOf Me.pSelectionChanged
        ' At this point _isNeoPlus is still False, so the identifier cell gets the 1..65535 range;
        ' pShowList later resets the range with pSetParams.
        Me.pAddRowAdd()

        Me.btnAddCSource = New ToolStripButton
        With Me.btnAddCSource
            .Image = My.Resources.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Añadir
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
            AddHandler .Click, AddressOf Me.hAddCSource
        End With
        Me.chkAdvancedAES67 = New ToolStripCheckBox
        With Me.chkAdvancedAES67
            .AutoSize = True
            .Text = My.Resources.StringResources.AES67NuevaEntradaModoAvanzado
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .BackColor = Color.Transparent
            .Margin = New Padding(10, 2, 3, 0)
        End With

        Me.frmEditDatagrid.tsToolBar.Items.AddRange({Me.btnAddCSource, Me.chkAdvancedAES67})
        Me.frmEditDatagrid.tsToolBar.Show()

        ' List grid of existing sources, addressed with COLS positions.
        Me.frmListDatagrid = New clsFrmDatagridTemplate
        Me.frmListDatagrid.TopLevel = False
        Me.frmListDatagrid.Dock = DockStyle.Fill
        Me.frmListDatagrid.Show()
        Me.frmListDatagrid.pnlTopBar.Height = 25

        With Me.frmListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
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

            ' Added as a column object rather than by name, so the PRE_LINKED cells are checkbox
            ' cells; frmListDatagrid_CellClick relies on that cell type.
            Dim column As New DataGridViewCheckBoxColumn
            With column
                .HeaderText = My.Resources.StringResources.AES67RxStreamPreLinked
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
                DirectCast(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(column)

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

            ' Initial sort memory: ID ascending. pClearList overwrites these fields.
            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = SortOrder.Ascending

        End With
        AddHandler Me.frmListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler Me.frmListDatagrid.dgvShowInfo.CellEndEdit, AddressOf Me.pCellEndEdit
        AddHandler Me.frmListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf Me.pCellBeginEdit
        AddHandler Me.frmListDatagrid.dgvShowInfo.SortCompare, AddressOf Me.pSortCompare
        AddHandler Me.frmListDatagrid.dgvShowInfo.SelectionChanged, AddressOf Me.pSelectionChanged

        Me.btnDeleteSelectedCSource = New ToolStripButton
        With Me.btnDeleteSelectedCSource
            .Image = My.Resources.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EliminarSeleccionada
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
            AddHandler .Click, AddressOf Me.hDeleteCSource
        End With

        Me.frmListDatagrid.tsToolBar.Items.AddRange({Me.btnDeleteSelectedCSource})
        Me.frmListDatagrid.tsToolBar.Show()

        ' The list goes in the lower panel and the entry row in the upper panel.
        frmPanel.Panel2.Controls.Add(frmListDatagrid)
        frmPanel.Panel1.Controls.Add(frmEditDatagrid)

        ' Stays hidden until pShowList. The resize here sizes the top pane now that the entry row
        ' exists.
        frmPanel.Hide()
        hFrmPanelResize()
    End Sub

#Region "IDisposable Support"
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the disposing path marks the object disposed and releases the two embedded forms
        ' and the split container; a second call does nothing.
        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True
                Me.frmListDatagrid.Dispose()
                Me.frmEditDatagrid.Dispose()
                Me.frmPanel.Dispose()
            End If
        End If
    End Sub

    ' Visual Basic agrega este código para implementar correctamente el modelo desechable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambie este código. Ponga el código de limpieza en Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "GUI Interactions"
    ''' <summary>
    ''' Reports whether a refresh is still pending, that is, whether pDataRefreshed has not yet run
    ''' since the last request.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return Me._needDataRefresh
    End Function

    ''' <summary>
    ''' Runs only while a refresh is pending and clears the flag first. idCol holds the IDs that
    ''' still exist, stored as keys. Any list row whose ID is not a key is removed; a Nothing or
    ''' empty collection clears the whole list. Example: rows with IDs 3, 5 and 7 and keys "3" and
    ''' "7" leave rows 3 and 7.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        If Me._needDataRefresh Then

            Me._needDataRefresh = False
            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    ' The loop walks from the last row down so that removing a row does not shift
                    ' the index of rows still to be checked.
                    For row As Integer = Me.frmListDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        With Me.frmListDatagrid.dgvShowInfo.Rows(row)
                            If .Index >= 0 Then
                                ' Collection.Contains checks keys. The ID is normalised through
                                ' CInt before ToString, so a cell value "007" is looked up as "7".
                                If Not idCol.Contains(CInt(Me.frmListDatagrid.dgvShowInfo.Rows(row).Cells(CInt(COLS.ID)).Value).ToString) Then
                                    Me.frmListDatagrid.dgvShowInfo.Rows.Remove(Me.frmListDatagrid.dgvShowInfo.Rows(row))
                                End If
                            End If
                        End With
                    Next row
                Else
                    Me.pClearList()
                End If
            Else
                Me.pClearList()
            End If
        End If
    End Sub

    Public Sub pNeedDataRefresh()
        Me._needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Inserts or updates a row: the first existing row whose ID cell equals id is overwritten in
    ''' place; otherwise a new row is built and appended.
    ''' </summary>
    Public Sub pAddCnSourcesListEntry(ByVal id As String, ByVal name As String, ByVal desc As String, ByVal bundle As String, ByVal channel As String, ByVal fastlink As Boolean, ByVal details As String)
        Dim row As DataGridViewRow = Nothing
        Dim newRow As Boolean = True
        'Chequeamos si el objeto añadir ya existe.
        For Each existingRow As DataGridViewRow In Me.frmListDatagrid.dgvShowInfo.Rows
            If existingRow.Cells(CInt(COLS.ID)).Value = id Then
                row = existingRow
                newRow = False
                Exit For
            End If
        Next
        'Si no existe, lo añadimos.
        If newRow Then
            row = New DataGridViewRow
            row.CreateCells(Me.frmListDatagrid.dgvShowInfo)
            'Establecemos las propiedades individualizadas por columnas.
            row.Cells(CInt(COLS.BUNDLE)) = New NumericUpDownCell(1, 65535, 0, 1, 1, "")
            row.Cells(CInt(COLS.CHANNEL)) = New NumericUpDownCell(1, 8, 0, 1, 1, "")
        End If
        With row
            .Cells(CInt(COLS.ID)).Value = id
            .Cells(CInt(COLS.NAME)).Value = name
            .Cells(CInt(COLS.DESCRIPTION)).Value = desc
            .Cells(CInt(COLS.BUNDLE)).Value = bundle
            .Cells(CInt(COLS.CHANNEL)).Value = channel
            .Cells(CInt(COLS.PRE_LINKED)).Value = fastlink
            .Cells(CInt(COLS.DETAILS)).Value = details
        End With
        'Añadimos la fila a la lista (si es nueva).
        If newRow Then
            ' The row is added only after all its values are set, so the grid never shows a
            ' half-filled entry.
            Me.frmListDatagrid.dgvShowInfo.Rows.Add(row)
        End If
    End Sub

    ''' <summary>
    ''' Entry point when the view is shown for a device: it stores the mode and key, relabels both
    ''' grids, sets editability from system state, arranges columns, shows the panel and starts a
    ''' refresh cycle.
    ''' </summary>
    Public Sub pShowList(ByVal showDeviceKey As String, ByVal isNeoPlus As Boolean)
        Me._isNeoPlus = isNeoPlus
        Me._showDeviceKey = showDeviceKey

        Me.chkAdvancedAES67.Visible = isNeoPlus

        If isNeoPlus Then
            Me.frmEditDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.AES67NuevaEntrada
            Me.frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.AES67Entradas
            Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.CHANNEL).HeaderText = My.Resources.StringResources.AES67IdentificadorStream
            Me.frmListDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).HeaderText = My.Resources.StringResources.AES67IdentificadorStream
            ' Position 4 in the edit row is the stream identifier in NeoPlus mode and is limited
            ' to 1..255.
            DirectCast(Me.frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS.CHANNEL), NumericUpDownCell).pSetParams(1, 255, 0, 1, 1, "")
        Else
            Me.frmEditDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NuevaEntradaCobranet
            Me.frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.CobranetEntradas
            Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.CHANNEL).HeaderText = My.Resources.StringResources.Bundle
            Me.frmListDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).HeaderText = My.Resources.StringResources.Bundle
            Me.frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS.DETAILS).Value = String.Empty
            ' In Cobranet mode the same cell is a bundle number, 1..65535, and the details text is
            ' cleared.
            DirectCast(Me.frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS.CHANNEL), NumericUpDownCell).pSetParams(1, 65535, 0, 1, 1, "")
        End If

        Me.chkAdvancedAES67.Visible = isNeoPlus
        Me.chkAdvancedAES67.Enabled = isNeoPlus

        ' Toolbars are enabled only while system control is active and the selected tree node is
        ' not a backup; each ReadOnly value is the exact opposite of the matching toolbar state.
        Me.frmListDatagrid.tsToolBar.Enabled = General.Sistema.SysStatus.SysCtrlActive And Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
        Me.frmListDatagrid.dgvShowInfo.ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
        Me.frmEditDatagrid.tsToolBar.Enabled = General.Sistema.SysStatus.SysCtrlActive And Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
        Me.frmEditDatagrid.dgvShowInfo.ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

        ' Lays out the edit columns for the current mode and checkbox state before the resize
        ' below measures heights.
        pCheckAES67mode()

        With Me.frmListDatagrid.dgvShowInfo
            hFrmPanelResize()
            ' In the list, only name, description and pre-linked can be edited, so these are the
            ' only list edits pCellEndEdit can receive from the user.
            .Columns(CInt(COLS.ID)).ReadOnly = True
            .Columns(CInt(COLS.NAME)).ReadOnly = False
            .Columns(CInt(COLS.DESCRIPTION)).ReadOnly = False
            .Columns(CInt(COLS.BUNDLE)).ReadOnly = True
            .Columns(CInt(COLS.CHANNEL)).ReadOnly = True
            .Columns(CInt(COLS.DETAILS)).ReadOnly = True
            .Columns(CInt(COLS.PRE_LINKED)).ReadOnly = False
            ' The pre-linked column exists only for NeoPlus.
            .Columns(CInt(COLS.PRE_LINKED)).Visible = _isNeoPlus
        End With


        Me.frmPanel.Show()

        ' Marks the list stale so that the next pDataRefreshed call prunes it; pRaiseStartRefresh
        ' sets the same flag again.
        Me.pNeedDataRefresh()

        Me.frmListDatagrid.dgvShowInfo.ClearSelection()

        pRaiseStartRefresh()
    End Sub

    Public Sub pHideList()
        Me.frmPanel.Hide()
        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Empties the list and then records its current sort column and order in the sort fields.
    ''' </summary>
    Public Sub pClearList()

        Me.frmListDatagrid.dgvShowInfoRowsClear()
        _sortingColumn = Me.frmListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = Me.frmListDatagrid.dgvShowInfo.SortOrder

    End Sub

    ''' <summary>
    ''' Visibility comes from the list form, not from frmPanel.
    ''' </summary>
    Public Function fbIsVisible() As Boolean
        Return Me.frmListDatagrid.Visible
    End Function

    ''' <summary>
    ''' Reflects only the list grid; edits in the entry row are not reported.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        Return Me.frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Returns the device key last passed to pShowList.
    ''' </summary>
    Public Function fsGetShowItemKey() As String
        Return Me._showDeviceKey
    End Function

    ''' <summary>
    ''' Flags a pending refresh and asks the GUI to start refreshing. The progress text depends on
    ''' the project-wide NeoPlus setting, not on _isNeoPlus.
    ''' </summary>
    Private Sub pRaiseStartRefresh()

        Me._needDataRefresh = True
        If General.Sistema.isNeoPlusProject Then
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionAES67)
        Else
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionCobranet)
        End If
    End Sub

    ''' <summary>
    ''' Paired with pRaiseStartRefresh; it is called when the list is hidden.
    ''' </summary>
    Private Sub pRaiseStopRefresh()

        clsNEOcGUI.raiseCobranetStopRefresh()

    End Sub

    ''' <summary>
    ''' Does the same as pRaiseStartRefresh: it sets the refresh flag and raises the start event
    ''' with the message for the project type.
    ''' </summary>
    Private Sub pRequestItemList()

        Me.pNeedDataRefresh()
        If General.Sistema.isNeoPlusProject Then
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionAES67)
        Else
            clsNEOcGUI.raiseCobranetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionCobranet)

        End If
    End Sub

    ''' <summary>
    ''' Builds the single entry row of the edit grid. hAddCSource reads its cells to create a
    ''' source, and other code reaches it through Rows(0).
    ''' </summary>
    Private Sub pAddRowAdd()
        Dim rowAdd As New DataGridViewRow
        ' Freezing the row keeps it in place when the grid is sorted or scrolled.
        rowAdd.Frozen = True
        rowAdd.CreateCells(Me.frmEditDatagrid.dgvShowInfo)
        'Añadimos la primera fila el estilo de row GRIS, que indica que este row ADD será el que genere la orden de CREAR.
        rowAdd.Cells(CInt(COLS_EDIT.NAME)).Value = String.Empty
        rowAdd.Cells(CInt(COLS_EDIT.NAME)).ReadOnly = False
        rowAdd.Cells(CInt(COLS_EDIT.DESCRIPTION)).Value = String.Empty
        rowAdd.Cells(CInt(COLS_EDIT.DESCRIPTION)).ReadOnly = False
        ' Chooses the identifier range from the current mode: 1..255 for NeoPlus and 1..65535
        ' otherwise.
        If _isNeoPlus Then
            rowAdd.Cells(CInt(COLS_EDIT.BUNDLE)) = New NumericUpDownCell(1, 255, 0, 1, 1, "")
        Else
            rowAdd.Cells(CInt(COLS_EDIT.BUNDLE)) = New NumericUpDownCell(1, 65535, 0, 1, 1, "")
        End If
        rowAdd.Cells(CInt(COLS_EDIT.BUNDLE)).ReadOnly = False
        rowAdd.Cells(CInt(COLS_EDIT.CHANNEL)) = New NumericUpDownCell(1, 8, 0, 1, 1, "")
        rowAdd.Cells(CInt(COLS_EDIT.CHANNEL)).ReadOnly = False
        rowAdd.Cells(CInt(COLS_EDIT.STREAM_IP)).ReadOnly = False
        ' Default stream address shown in the entry row for advanced AES67 entry.
        rowAdd.Cells(CInt(COLS_EDIT.STREAM_IP)).Value = "232.1.1.1"
        rowAdd.Cells(CInt(COLS_EDIT.STREAM_PORT)) = New NumericUpDownCell(1024, 65535, 0, 1, 1, "")
        rowAdd.Cells(CInt(COLS_EDIT.STREAM_PORT)).ReadOnly = False
        ' The port spinner accepts 1024..65535; the default is stored as UShort 5004.
        rowAdd.Cells(CInt(COLS_EDIT.STREAM_PORT)).Value = CUShort(5004)
        rowAdd.Cells(CInt(COLS_EDIT.DETAILS)).ReadOnly = True
        rowAdd.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD

        Me.frmEditDatagrid.dgvShowInfo.Rows.Add(rowAdd)
        ' Tells the template form that it holds an add row.
        Me.frmEditDatagrid.rowAddPresent = True
    End Sub

    ''' <summary>
    ''' Shows the edit columns that match the mode. Advanced AES67 shows stream IP (position 2) and
    ''' port (3) and hides the identifier (4). Identifier mode and Cobranet do the opposite. In
    ''' identifier mode the details cell is filled with the stream info for the current identifier.
    ''' </summary>
    Private Sub pCheckAES67mode()
        If _isNeoPlus Then
            Me.chkAdvancedAES67.Visible = True
            If Me._aes67advancedMode Then
                ' AES67 por IP.
                Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.CHANNEL).Visible = False
                Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.DESCRIPTION).Visible = True
                Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).Visible = True
                Me.frmEditDatagrid.dgvShowInfo.Columns(CInt(COLS.DETAILS)).HeaderText = String.Empty
                Me.frmEditDatagrid.dgvShowInfo.Rows(0).Cells(CInt(COLS.DETAILS)).Value = String.Empty
            Else
                'Por identificador.
                Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.CHANNEL).Visible = True
                Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.DESCRIPTION).Visible = False
                Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).Visible = False

                Me.frmEditDatagrid.dgvShowInfo.Columns(CInt(COLS.DETAILS)).HeaderText = My.Resources.StringResources.AES67DetalleStream
                Dim subscriptionString As String = String.Empty
                ' The subscription text is returned through the second argument and written into
                ' the entry row's details cell.
                clsNEOcGUI.raiseGetAES67StreamInfo(Me.frmEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS.CHANNEL).Value, subscriptionString)
                Me.frmEditDatagrid.dgvShowInfo.Rows(0).Cells(CInt(COLS.DETAILS)).Value = subscriptionString
            End If

            ' This is set after both branches and keeps the details header empty in advanced
            ' mode.
            Me.frmEditDatagrid.dgvShowInfo.Columns(CInt(COLS.DETAILS)).HeaderText = If(Me._aes67advancedMode, String.Empty, My.Resources.StringResources.AES67DetalleStream)
            Me.frmListDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).HeaderText = My.Resources.StringResources.AES67IdentificadorStream
            Me.frmListDatagrid.dgvShowInfo.Columns(CInt(COLS.DETAILS)).HeaderText = My.Resources.StringResources.AES67DetalleStream
        Else
            Me.chkAdvancedAES67.Visible = False
            Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.CHANNEL).Visible = True
            Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.DESCRIPTION).Visible = False
            Me.frmEditDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).Visible = False
            Me.frmEditDatagrid.dgvShowInfo.Columns(CInt(COLS.DETAILS)).HeaderText = String.Empty
            Me.frmListDatagrid.dgvShowInfo.Columns(COLS.BUNDLE).HeaderText = My.Resources.StringResources.Bundle
            Me.frmListDatagrid.dgvShowInfo.Columns(CInt(COLS.DETAILS)).HeaderText = String.Empty
        End If
    End Sub
#End Region


#Region "Handlers List Datagrid"

#Region "Handlers List Datagrid Edición fila"
    ''' <summary>
    ''' Clicking a pre-linked checkbox starts its edit at once, so a single click can change it.
    ''' This happens only when the row has an ID and no refresh is pending, so rows that are about
    ''' to be pruned are not edited.
    ''' </summary>
    Private Sub frmListDatagrid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmListDatagrid.evDgvShowInfoCellClick
        Dim clickedRow As DataGridViewRow = Me.frmListDatagrid.dgvShowInfo.Rows(e.RowIndex)

        If clickedRow.Cells(e.ColumnIndex).GetType() Is GetType(DataGridViewCheckBoxCell) Then
            If clickedRow.Cells(0).Value IsNot Nothing AndAlso Not _needDataRefresh Then
                ' If it is a PRE_LINKED cell then proceed.
                ' If not datarefresh is executing then proceed.
                Me.frmListDatagrid.dgvShowInfo.BeginEdit(False)
            End If
        End If
    End Sub

    'Lanza entrar en modo edición.
    Private Sub pEditCell(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        ' A double-click on any data row starts editing with the cell text selected; header clicks
        ' (row -1) are ignored.
        If e.RowIndex <> -1 Then
            sender.BeginEdit(True)
        End If
    End Sub

    'Guarda el valor previo en la variable temporal.
    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)

        ' Late-bound indexer on the grid: sender(column, row) returns the cell being edited.
        _oldCellVal = sender(e.ColumnIndex, e.RowIndex).Value
    End Sub

    'Si el valor ha cambiado genera la orden de cambiar configuración y genera el comando correspondiente.
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        ' In the edit grid nothing is sent; only the details preview is refreshed.
        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmEditDatagrid.dgvShowInfo) Then
            ' After the identifier (position 4) is edited in NeoPlus identifier mode, the stream
            ' info is looked up again so that details match the new identifier.
            If _isNeoPlus AndAlso Not Me._aes67advancedMode AndAlso e.ColumnIndex = CInt(COLS_EDIT.BUNDLE) Then
                'Activo el modo de trabajar con el identificador de stream.
                Dim subscriptionString As String = String.Empty
                clsNEOcGUI.raiseGetAES67StreamInfo(Me.frmEditDatagrid.dgvShowInfo.Rows(0).Cells(CInt(COLS_EDIT.BUNDLE)).Value, subscriptionString)
                Me.frmEditDatagrid.dgvShowInfo.Rows(0).Cells(CInt(COLS_EDIT.DETAILS)).Value = subscriptionString
            End If
        Else
            Dim eventRow As DataGridViewRow = sender.Rows(e.RowIndex)
            'Controlar que el valor no haya cambiado (mismo que en cellBeginEdit).
            Dim valNew As Object = eventRow.Cells(e.ColumnIndex).Value

            ' Late-bound comparison of the values before and after the edit; an edit that leaves
            ' the value unchanged raises nothing.
            If _oldCellVal <> valNew Then
                ' Bundle, channel or pre-linked changes send the row's full routing state (ID,
                ' bundle, channel, pre-linked) in one call. Name or description changes send ID,
                ' name and description together.
                If e.ColumnIndex = CInt(COLS.BUNDLE) OrElse e.ColumnIndex = CInt(COLS.CHANNEL) OrElse e.ColumnIndex = CInt(COLS.PRE_LINKED) Then
                    'Canal. Generar evento de edición de Channel Source.
                    clsNEOcGUI.raiseCobranetEditSource(eventRow.Cells(CInt(COLS.ID)).Value, _
                                              eventRow.Cells(CInt(COLS.BUNDLE)).Value, _
                                              eventRow.Cells(CInt(COLS.CHANNEL)).Value, _
                                              eventRow.Cells(CInt(COLS.PRE_LINKED)).Value)
                ElseIf e.ColumnIndex = CInt(COLS.NAME) Or e.ColumnIndex = CInt(COLS.DESCRIPTION) Then
                    'Nombre y descripción  
                    clsNEOcGUI.raiseAudioSourceEditNameDesc(eventRow.Cells(CInt(COLS.ID)).Value, _
                                              eventRow.Cells(CInt(COLS.NAME)).Value, _
                                              eventRow.Cells(CInt(COLS.DESCRIPTION)).Value)
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only the list grid's ID column gets custom sorting, and only when both IDs are numeric. It
    ''' compares them as integers, so 9 sorts before 10, whereas a text comparison would put "10"
    ''' first. Other cases use the default comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        If Not CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmEditDatagrid.dgvShowInfo) Then
            If e.Column.Index = CInt(COLS.ID) AndAlso (IsNumeric(sender(COLS.ID, e.RowIndex1).Value) And IsNumeric(sender(COLS.ID, e.RowIndex2).Value)) Then
                Dim ID1 As Integer = sender(COLS.ID, e.RowIndex1).Value
                Dim ID2 As Integer = sender(COLS.ID, e.RowIndex2).Value
                If ID1 > ID2 Then
                    e.SortResult = 1
                ElseIf ID2 > ID1 Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If
                ' Handled tells the grid to use this SortResult instead of its own comparison.
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any error in this handler is ignored.
    ''' </summary>
    Private Sub pSelectionChanged(sender As Object, e As EventArgs)
        On Error Resume Next

        ' The entry row must never appear selected, so any selection in the edit grid is removed
        ' immediately.
        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmEditDatagrid.dgvShowInfo) Then
            sender.ClearSelection()
            Exit Sub
        End If

        ' Deleting works on exactly one row, so the button is enabled only when exactly one list
        ' row is selected.
        If sender.SelectedRows.Count = 1 Then
            Me.btnDeleteSelectedCSource.Enabled = True
        Else
            Me.btnDeleteSelectedCSource.Enabled = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sizes the top pane to fit the toolbar, column headers and the single entry row. For example,
    ''' 25 + 25 + 23 + 22 gives a splitter distance of 95; the height of the horizontal scroll bar
    ''' is added when that bar is visible.
    ''' </summary>
    Private Sub hFrmPanelResize()
        On Error Resume Next
        ' Provisional height. Under Resume Next, it stays in effect if the exact calculation below
        ' fails, for example when row 0 does not exist yet.
        Me.frmEditDatagrid.Height = Me.frmEditDatagrid.pnlTopBar.Height + Me.frmEditDatagrid.tsToolBar.Height + 75
        Me.frmPanel.SuspendLayout()
        Me.frmEditDatagrid.Height = Me.frmEditDatagrid.pnlTopBar.Height + Me.frmEditDatagrid.tsToolBar.Height + Me.frmEditDatagrid.dgvShowInfo.ColumnHeadersHeight + Me.frmEditDatagrid.dgvShowInfo.Rows(0).Height
        ' If the grid has no horizontal scroll bar, SingleOrDefault returns Nothing and the error
        ' is skipped, so nothing is added.
        If Me.frmEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar)().SingleOrDefault.Visible Then Me.frmEditDatagrid.Height += Me.frmEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar)().SingleOrDefault.Height
        ' The list pane below takes all the remaining height.
        Me.frmPanel.SplitterDistance = Me.frmEditDatagrid.Height
        Me.frmPanel.ResumeLayout()
    End Sub

#Region "Nueva configuración"

    ''' <summary>
    ''' Creates a source from the entry row. The arguments sent depend on the mode: advanced AES67
    ''' sends -1 instead of the identifier plus IP and port; identifier mode sends the identifier
    ''' plus IP and port; Cobranet sends bundle and channel with empty IP and port.
    ''' </summary>
    Private Sub hAddCSource()
        On Error Resume Next
        ' Commits a pending edit so that a value still being typed is included in the row that is
        ' read.
        Me.frmEditDatagrid.dgvShowInfo.EndEdit()
        Dim row As DataGridViewRow = Me.frmEditDatagrid.dgvShowInfo.Rows(0)
        If _isNeoPlus Then
            If _aes67advancedMode Then
                clsNEOcGUI.raiseCobranetAddSource(row.Cells(COLS_EDIT.NAME).Value, _
                                                   row.Cells(COLS_EDIT.DESCRIPTION).Value, _
                                                    -1, _
                                                row.Cells(COLS_EDIT.CHANNEL).Value, _
                                                row.Cells(COLS_EDIT.STREAM_IP).Value, _
                                                row.Cells(COLS_EDIT.STREAM_PORT).Value)
            Else
                clsNEOcGUI.raiseCobranetAddSource(row.Cells(COLS_EDIT.NAME).Value, _
                                                   row.Cells(COLS_EDIT.DESCRIPTION).Value, _
                                                row.Cells(COLS_EDIT.BUNDLE).Value, _
                                                row.Cells(COLS_EDIT.CHANNEL).Value, _
                                                row.Cells(COLS_EDIT.STREAM_IP).Value, _
                                                row.Cells(COLS_EDIT.STREAM_PORT).Value)
            End If
        Else
            clsNEOcGUI.raiseCobranetAddSource(row.Cells(COLS_EDIT.NAME).Value, _
                                               row.Cells(COLS_EDIT.DESCRIPTION).Value, _
                                               row.Cells(COLS_EDIT.BUNDLE).Value, _
                                               row.Cells(COLS_EDIT.CHANNEL).Value, _
                                               String.Empty, _
                                               String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Commits pending edits in both grids first, then requests removal of the single selected
    ''' source by its ID. The list row itself is not removed here.
    ''' </summary>
    Private Sub hDeleteCSource()
        On Error Resume Next
        Me.frmEditDatagrid.dgvShowInfo.EndEdit()
        Me.frmListDatagrid.dgvShowInfo.EndEdit()

        If Me.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            Dim row As DataGridViewRow = Me.frmListDatagrid.dgvShowInfo.SelectedRows(0)
            'Lanza evento de borrar fuente.
            clsNEOcGUI.raiseCobranetRemoveSource(row.Cells(CInt(COLS.ID)).Value)
        End If

    End Sub
#End Region

#Region "List Edit Handlers"
    ''' <summary>
    ''' Switching the advanced checkbox shows or hides columns, and the resize accounts for a scroll
    ''' bar that may appear or disappear as a result.
    ''' </summary>
    Private Sub chkAdvancedAES67_CheckedChanged(sender As Object, e As EventArgs) Handles chkAdvancedAES67.CheckedChanged
        Me._aes67advancedMode = Me.chkAdvancedAES67.Checked
        pCheckAES67mode()
        hFrmPanelResize()
    End Sub

    Private Sub pEditResize()

    End Sub

#End Region

End Class

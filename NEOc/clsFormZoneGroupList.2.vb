' Manages a zone-group list shown in a docked child copy of the template grid form, with ID, type,
' name, selection and a hidden level column. Callers add or update rows with pAddListEntry, then
' call pDataRefreshed with the IDs that still exist to drop stale rows and re-sort. That pass runs
' only while _needDataRefresh is set, and showing the list sets it. Showing and hiding start and
' stop a refresh notice through clsNEOcGUI. The toolbar button opens the zone group editor on the
' active equipment's groups and zones.
Imports System.ComponentModel

Public Class clsFormZoneGroupList
    Implements IDisposable

    Friend WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing
    Friend frmZoneGroupsEditor As clsFormZoneGroupEditor = Nothing

    ''' <summary>
    ''' Each value doubles as a column index, so the columns must be added in exactly this order.
    ''' </summary>
    Friend Enum COLS
        ID
        TYPE
        NAME
        SELECTION
        LEVEL
    End Enum

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts as True. It is cleared only in pDataRefreshed and set again by pNeedDataRefresh and
    ''' pShowList.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _isConfig As Boolean = False

    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As ComponentModel.ListSortDirection
    Private btnEditZoneGroups As ToolStripButton

    Public Sub New()
        frmDatagrid = New clsFrmDatagridTemplate
        ' The form is not top level, so it can be docked inside another container. It stays hidden
        ' until pShowList.
        frmDatagrid.TopLevel = False
        frmDatagrid.Dock = DockStyle.Fill
        frmDatagrid.Hide()
        frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.GruposConfiguracion
        frmDatagrid.pnlTopBar.Height = 25

        With frmDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'Columns
            Dim c As DataGridViewColumn

            'id
            .Columns.Add(COLS.ID, My.Resources.StringResources.GruposIdDeGrupo)
            c = .Columns(COLS.ID)
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            c.Width = 50
            c.MinimumWidth = 65
            c.FillWeight = 50
            c.SortMode = DataGridViewColumnSortMode.Automatic
            c.ReadOnly = True
            'type
            .Columns.Add(COLS.TYPE, My.Resources.StringResources.Tipo)
            c = .Columns(COLS.TYPE)
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            c.Width = 110
            c.MinimumWidth = 50
            c.FillWeight = 110
            c.SortMode = DataGridViewColumnSortMode.Automatic
            c.ReadOnly = True
            'name
            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            c = .Columns(COLS.NAME)
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            c.Width = 100
            c.MinimumWidth = 50
            c.FillWeight = 100
            c.SortMode = DataGridViewColumnSortMode.Automatic
            c.ReadOnly = True
            ' Columns.Add with a name and a header creates a text box column, so this cast holds
            ' and names are limited to 64 characters.
            CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 64
            'indicaciones de seleccion
            .Columns.Add(COLS.SELECTION, My.Resources.StringResources.Seleccion)
            c = .Columns(COLS.SELECTION)
            ' Only this column fills, so it takes whatever width the fixed-size columns leave
            ' over.
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            c.Width = 100
            c.MinimumWidth = 100
            c.FillWeight = 100
            c.SortMode = DataGridViewColumnSortMode.Automatic
            c.ReadOnly = True
            'nivel
            .Columns.Add(COLS.LEVEL, My.Resources.StringResources.GruposNivel)
            c = .Columns(COLS.LEVEL)
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            c.Width = 100
            c.FillWeight = 100
            c.SortMode = DataGridViewColumnSortMode.Automatic
            ' The column is hidden but can still be sorted numerically through pSortCompare.
            c.Visible = False
            c.ReadOnly = True

            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = ComponentModel.ListSortDirection.Ascending
        End With

        'bar buttons
        With frmDatagrid.tsToolBar
            'edit
            btnEditZoneGroups = New ToolStripButton
            With btnEditZoneGroups
                .Image = My.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.GruposEditarConfiguración & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(0, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                AddHandler .Click, AddressOf hEditZoneGroups
            End With
            .Items.Add(btnEditZoneGroups)
        End With
        frmDatagrid.tsToolBar.Visible = True

        AddHandler frmDatagrid.evSortCompare, AddressOf pSortCompare

        ' Sorting the still-empty grid sets ID ascending as the initial sorted column, which
        ' pDoSort later reads back.
        frmDatagrid.dgvShowInfo.Sort(_sortingColumn, _sortDirection)

        frmDatagrid.Hide()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the hosted grid form is released, and only on the disposing path. Once _disposed is
    ''' set, repeated calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmDatagrid.Dispose()
            End If
        End If
    End Sub

    '================================================================================================
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' idCol is keyed by ID text: each row's ID cell is converted to an integer and looked up as a
    ''' key, so a row with ID 7 survives only if the key "7" exists. Rows are walked from the end so
    ''' that removals do not shift rows not yet checked. A Nothing or empty collection clears the
    ''' whole list. Layout is suspended and resumed on every call, even when no refresh is pending.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        frmDatagrid.SuspendLayout()

        If _needDataRefresh Then
            _needDataRefresh = False

            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    'se remueven las filas de grupos y zonas que estan borrados en la DB
                    For ir_cont As Integer = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        With frmDatagrid.dgvShowInfo
                            If .Rows(ir_cont).Index >= 0 Then
                                If Not idCol.Contains(CInt(.Rows(ir_cont).Cells(0).Value).ToString) Then
                                    .Rows.Remove(.Rows(ir_cont))
                                End If
                            End If
                        End With
                    Next
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If

            pDoSort()
        End If

        frmDatagrid.ResumeLayout()
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Updates the row whose ID cell equals id, or adds a new one. For example, calling twice with
    ''' id "12" updates the same row on the second call. With idCheck False the search is skipped
    ''' and a row is always added, even for an ID that already exists.
    ''' </summary>
    Public Sub pAddListEntry(ByVal id As String, ByVal type As String, ByVal selection As String, ByVal desc As String, ByVal level As String, Optional ByVal edit As Boolean = False, Optional ByVal idCheck As Boolean = True)
        'Agregar datos
        Dim dgvRow As DataGridViewRow = Nothing
        Dim newRow As Boolean = True
        Dim auxRow As DataGridViewRow

        If idCheck Then
            'busca por id de grupo
            For Each auxRow In frmDatagrid.dgvShowInfo.Rows
                If auxRow.Cells(COLS.ID).Value = id Then
                    dgvRow = auxRow
                    newRow = False
                    Exit For
                End If
            Next
        End If

        If newRow Then
            dgvRow = New DataGridViewRow
            dgvRow.CreateCells(frmDatagrid.dgvShowInfo)
            ' New rows get a combo cell in the type column, filled from COMBO_ZONE_GROUP_TYPES.
            dgvRow.Cells(COLS.TYPE) = New clsCustomComboBoxDGVCell(COMBO_ZONE_GROUP_TYPES, 0)
        End If

        With dgvRow
            .Cells(COLS.ID).Value = id
            .Cells(COLS.TYPE).Value = type
            .Cells(COLS.SELECTION).Value = selection
            ' Selection text is shown in black only for the two group types. For other types it is
            ' painted transparent, so the value is kept but not visible. The edit flag changes the
            ' cell's ReadOnly only when it is True.
            If type = My.Resources.StringResources.GruposGrupoDeZonas OrElse type = My.Resources.StringResources.GruposGrupoDeGrupos Then
                .Cells(COLS.SELECTION).Style.ForeColor = Color.Black
                If edit Then .Cells(COLS.SELECTION).ReadOnly = False
            Else
                .Cells(COLS.SELECTION).Style.ForeColor = Color.Transparent
                If edit Then .Cells(COLS.SELECTION).ReadOnly = True
            End If
            .Cells(COLS.NAME).Value = desc
            .Cells(COLS.LEVEL).Value = level
        End With

        ' A new row is added only after all its cells are filled; existing rows were already
        ' changed in place.
        If newRow Then frmDatagrid.dgvShowInfo.Rows.Add(dgvRow)
    End Sub

    Public Sub pShowList(ByVal isConfig As Boolean)
        _isConfig = isConfig
        frmDatagrid.tsToolBar.Visible = _isConfig

        ' The edit button needs configuration mode, the current profile's DEV_Conf permission and
        ' an active system control, all checked once when the list is shown.
        btnEditZoneGroups.Enabled = _isConfig AndAlso clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso General.Sistema.SysStatus.SysCtrlActive

        With frmDatagrid.dgvShowInfo
            frmDatagrid.Show()
        End With
        pNeedDataRefresh()
        frmDatagrid.dgvShowInfo.ClearSelection()

        pRaiseStartRefresh()
    End Sub

    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub

    Public Sub pClearList()
        frmDatagrid.dgvShowInfoRowsClear()
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function

    Public Sub pOpenZoneGroupsEditor()
        ' Each call builds a new editor from the active equipment's groups and zones and replaces
        ' the previous reference. pCloseZoneGroupsEditor acts on the latest editor and needs this
        ' method to have run first, since the field starts as Nothing.
        frmZoneGroupsEditor = New clsFormZoneGroupEditor(General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.zm.groups, General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE).DLLReference.NeoConfig.zm.zones)
        frmZoneGroupsEditor.pShow()
    End Sub

    Public Sub pCloseZoneGroupsEditor()
        frmZoneGroupsEditor.pWindowClose()
    End Sub
    '================================================================================================

    'control de actualizacion
    Private Sub pRaiseStartRefresh()
        ' Also sets the refresh flag, so showing the list always leads to a full refresh pass.
        _needDataRefresh = True
        clsNEOcGUI.raiseZoneGroupsStartRefresh(My.Resources.StringResources.Actualizando)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseZoneGroupsStopRefresh()
    End Sub


    '================================================================================================
    'ordenamiento formato tipo número
    'reordenar/ordenar
    Friend Sub pDoSort()
        ' Re-sorting is skipped while a cell is being edited, so rows do not move under the edit.
        If Not frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = frmDatagrid.dgvShowInfo.SortOrder

            ' The direction field receives the grid's SortOrder as a number (0 none, 1 ascending,
            ' 2 descending). A value of 2 maps back to Descending and anything else to Ascending.
            ' Example: an unsorted grid gives 0, which becomes 1, so the ID column is sorted
            ' Ascending.
            If _sortingColumn Is Nothing Then _sortingColumn = frmDatagrid.dgvShowInfo.Columns(COLS.ID)
            If _sortDirection = 0 Then _sortDirection = ComponentModel.ListSortDirection.Descending
            Dim oldDirection As ComponentModel.ListSortDirection = If(_sortDirection = 2, ComponentModel.ListSortDirection.Descending, ComponentModel.ListSortDirection.Ascending)

            ' Any exception from Sort is discarded, so a failed re-sort does not reach the caller.
            Try
                frmDatagrid.dgvShowInfo.Sort(_sortingColumn, oldDirection)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        ' ID and level cell values are converted to Integer and compared as numbers, so 9 sorts
        ' before 10 rather than after it as text would. Other columns keep the default comparison
        ' because Handled stays False.
        If e.Column.Index = COLS.ID OrElse e.Column.Index = COLS.LEVEL Then
            Dim cell1 As Integer = frmDatagrid.dgvShowInfo.Item(e.Column.Index, e.RowIndex1).Value
            Dim cell2 As Integer = frmDatagrid.dgvShowInfo.Item(e.Column.Index, e.RowIndex2).Value
            If cell1 > cell2 Then
                e.SortResult = 1
            ElseIf cell2 > cell1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            _sortingColumn = e.Column
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Handler for the toolbar click. It takes no parameters, which VB allows through relaxed
    ''' delegate conversion.
    ''' </summary>
    Private Sub hEditZoneGroups()
        pOpenZoneGroupsEditor()
    End Sub
End Class

' Builds and drives a preset panel made of a horizontal split container: the upper grid holds one
' editable row for the preset about to be saved, and the lower grid lists stored presets by
' zero-padded ID, name, description and date. The panel starts hidden. pShowList titles both
' grids, shows the panel, marks the data as needing a refresh and raises a list request through
' clsNEOcGUI, while pHideList hides the panel and raises a stop-refresh event. Incoming entries
' are merged into the lower grid by pAddPresetListEntry, and pDelPresetListEntry removes a row
' before raising a delete event that carries the numeric ID and the target. The toolbar buttons
' start disabled and are switched on according to the lower grid's selection.
Imports System.ComponentModel

Partial Public Class clsFormPresetList
#Region "DECLARACIONES"
    Implements IDisposable

    ''' <summary>
    ''' Column positions of the preset list grid. The values are used as column indices, so their
    ''' order must match the order in which the constructor adds the columns.
    ''' </summary>
    Private Enum COLS
        ID
        NAME
        DESC
        DATEC
        FILL
    End Enum
    ''' <summary>
    ''' Column positions of the new-preset grid, which has no ID or date column. The same ordering
    ''' rule as COLS applies.
    ''' </summary>
    Private Enum COLS_EDIT
        NAME
        DESC
        FILL
    End Enum


#End Region

#Region "CONSTRUCTOR / DESTRUCTOR"
    ''' <summary>
    ''' Builds both grids, their toolbars and the split container, and wires the event handlers. The
    ''' target is kept in _target, sent with every add and delete request, and used to pick the
    ''' title suffix.
    ''' </summary>
    Public Sub New(Optional target As Sys.SYSCTRL_TARGET = Nothing)

        MyBase.New()
        _target = target


        ' The splitter is fixed and horizontal: Panel1 holds the new-preset grid docked to the
        ' top, and Panel2 holds the list grid filling the rest.
        frmPresetsPanel = New SplitContainer With {
            .Dock = DockStyle.Fill,
            .Orientation = Orientation.Horizontal,
            .IsSplitterFixed = True
        }
        AddHandler frmPresetsPanel.Resize, AddressOf hFrmPresetsPanelResize

        ' The template forms are made non-top-level so they can be added later as child controls
        ' of the split panels.
        frmNewPresetsDatagrid = New clsFrmDatagridTemplate With {
            .TopLevel = False,
            .Dock = DockStyle.Top
        }
        frmNewPresetsDatagrid.pnlTopBar.Height = 25
        frmNewPresetsDatagrid.tsToolBar.Visible = True
        frmNewPresetsDatagrid.Show()
        With frmNewPresetsDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ReadOnly = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            ' Name input is capped at 32 characters and description at 64, in both grids, so a
            ' name typed here fits the list columns.
            .Columns.Add(COLS_EDIT.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS_EDIT.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 250
                .ReadOnly = False
                .SortMode = DataGridViewColumnSortMode.Automatic
                CType(.DataGridView.Columns(COLS_EDIT.NAME), DataGridViewTextBoxColumn).MaxInputLength = 32
            End With

            .Columns.Add(COLS_EDIT.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS_EDIT.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 500
                .ReadOnly = False
                .SortMode = DataGridViewColumnSortMode.Automatic
                CType(.DataGridView.Columns(COLS_EDIT.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64
            End With

            ' The trailing blank column absorbs the remaining width so the fixed-width columns
            ' keep their size. It is never edited or sorted.
            .Columns.Add(COLS_EDIT.FILL, "")
            .Columns(COLS_EDIT.FILL).ReadOnly = True
            .Columns(COLS_EDIT.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(COLS_EDIT.FILL).SortMode = DataGridViewColumnSortMode.NotSortable
        End With

        With frmNewPresetsDatagrid.tsToolBar.Items
            btnSavePreset = New ToolStripButton
            With btnSavePreset
                .Image = My.Resources.saveAsIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.Guardar
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(0, 0, 1, 0)
                .AutoSize = False
                .Height = 22
                .Width = 100
                ' Every toolbar button starts disabled; frmPresets_SelectionChanged enables them
                ' once the list grid's selection changes.
                .Enabled = False
                AddHandler .Click, AddressOf hSavePreset
            End With
            .Add(btnSavePreset)

            btnReplacePreset = New ToolStripButton
            With btnReplacePreset
                .Image = My.Resources.saveIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.Reemplazar
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(3, 0, 5, 0)
                .AutoSize = False
                .Width = 100
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hReplacePreset
            End With
            .Add(btnReplacePreset)
        End With

        ' Both grids share these handlers, so each handler has to tell from sender which grid
        ' raised it.
        AddHandler frmNewPresetsDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmNewPresetsDatagrid.evDgvShowInfoCellValueChanged, AddressOf pCellValueChanged
        AddHandler frmNewPresetsDatagrid.evDgvShowInfoCellEndEdit, AddressOf pCellEndEdit
        AddHandler frmNewPresetsDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare

        ' Single placeholder row for the current preset, highlighted with the add-row colour. Its
        ' name and description are the only cells a user can actually edit.
        Dim newRow As New DataGridViewRow()
        With newRow
            .CreateCells(frmNewPresetsDatagrid.dgvShowInfo)
            .Cells(COLS_EDIT.NAME).Value = My.Resources.StringResources.PresetActual
            .Cells(COLS_EDIT.DESC).Value = ""
            .DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
            frmNewPresetsDatagrid.dgvShowInfoRowsAdd(newRow)
        End With
        frmPresetsDatagrid = New clsFrmDatagridTemplate With {
            .TopLevel = False,
            .Dock = DockStyle.Fill
        }
        frmPresetsDatagrid.pnlTopBar.Height = 25
        frmPresetsDatagrid.tsToolBar.Visible = True
        frmPresetsDatagrid.Show()
        With frmPresetsDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ReadOnly = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False

            ' IDs are stored as four-digit zero-padded strings, as pAddPresetListEntry writes
            ' them. Every list column is read-only, so stored presets cannot be edited in place.
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 50
                .ReadOnly = True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 250
                .ReadOnly = True
                .SortMode = DataGridViewColumnSortMode.Automatic
                CType(.DataGridView.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 32
            End With

            .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 500
                .ReadOnly = True
                .SortMode = DataGridViewColumnSortMode.Automatic
                CType(.DataGridView.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64
            End With

            .Columns.Add(COLS.DATEC, My.Resources.StringResources.Fecha)
            With .Columns(COLS.DATEC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 150
                .ReadOnly = True
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.FILL, "")
            .Columns(COLS.FILL).ReadOnly = True
            .Columns(COLS.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(COLS.FILL).SortMode = DataGridViewColumnSortMode.NotSortable
        End With

        With frmPresetsDatagrid.tsToolBar.Items
            btnLoadPreset = New ToolStripButton
            With btnLoadPreset
                .Image = My.Resources.loadIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.Cargar
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(0, 0, 1, 0)
                .AutoSize = False
                .Height = 22
                .Width = 100
                .Enabled = False
                AddHandler .Click, AddressOf hLoadPreset
            End With
            .Add(btnLoadPreset)

            btnDeletePreset = New ToolStripButton
            With btnDeletePreset
                .Image = My.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.Eliminar
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(3, 0, 5, 0)
                .AutoSize = False
                .Width = 100
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hDeletePreset
            End With
            .Add(btnDeletePreset)

            ' Export and import auto-size to fit their longer captions, which include an appended
            ' ellipsis.
            btnExportToFile = New ToolStripButton
            With btnExportToFile
                .Image = My.Resources.saveIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.PresetExportarAFichero & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(3, 0, 5, 0)
                .AutoSize = True
                .Width = 100
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hExportPreset
            End With
            .Add(btnExportToFile)

            btnImportFromFile = New ToolStripButton
            With btnImportFromFile
                .Image = My.Resources.openIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.PresetImportarDesdeFichero & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(3, 0, 5, 0)
                .AutoSize = True
                .Width = 100
                .Height = 22
                .Enabled = False
                AddHandler .Click, AddressOf hImportPreset
            End With
            .Add(btnImportFromFile)
        End With

        AddHandler frmPresetsDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmPresetsDatagrid.evDgvShowInfoCellValueChanged, AddressOf pCellValueChanged
        AddHandler frmPresetsDatagrid.evDgvShowInfoCellEndEdit, AddressOf pCellEndEdit
        AddHandler frmPresetsDatagrid.dgvShowInfo.SortCompare, AddressOf pSortCompare

        frmPresetsPanel.Panel1.Controls.Add(frmNewPresetsDatagrid)
        frmPresetsPanel.Panel2.Controls.Add(frmPresetsDatagrid)
        ' The panel stays hidden until pShowList is called.
        frmPresetsPanel.Hide()

    End Sub

    ''' <summary>
    ''' _disposed is set before any control is released, so a second call does nothing. This
    ''' releases the save, replace, load and delete buttons and both grids, and then the container
    ''' that hosts them.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                _disposed = True

                btnDeletePreset?.Dispose()
                btnLoadPreset?.Dispose()
                btnReplacePreset?.Dispose()
                btnSavePreset?.Dispose()

                frmPresetsDatagrid?.Dispose()
                frmNewPresetsDatagrid?.Dispose()
                frmPresetsPanel?.Dispose()
            End If
        End If
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Explicit disposal has already released the controls, so finalization is suppressed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "PROCEDIMIENTOS/FUNCIONES PUBLICAS"


    ''' <summary>
    ''' Reports the list grid's visibility, not the split container's.
    ''' </summary>
    Public Function fbIsVisible() As Boolean
        Return frmPresetsDatagrid.Visible
    End Function

    ''' <summary>
    ''' Refresh flag that pShowList sets and pDataRefreshed clears. It is only stored here; callers
    ''' decide when to read it and reset it.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function
    Public Sub pDataRefreshed()
        _needDataRefresh = False
    End Sub
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' These three only forward to clsNEOcGUI events; this class neither waits for nor handles any
    ''' response.
    ''' </summary>
    Public Sub pRequestPresetsList()
        clsNEOcGUI.raiseRequestPresetList()
    End Sub
    Public Sub pRaiseStopPresetListRefresh()
        Call clsNEOcGUI.raiseStopPresetListRefresh()
    End Sub
    Public Sub pRaiseStartPresetListRefresh()
        Call clsNEOcGUI.raiseStartPresetListRefresh(My.Resources.StringResources.ActualizandoListaPresets)
    End Sub

    ''' <summary>
    ''' Titles are reassigned first, so repeated calls do not stack suffixes. A controller suffix is
    ''' added only when master/backup mode is enabled and the target is master or backup; any other
    ''' target keeps the plain titles.
    ''' </summary>
    Public Sub pShowList()
        frmNewPresetsDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NuevoPreset
        frmPresetsDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Presets
        If General.Sistema.MasterBackupEnabled Then
            If _target = Sys.SYSCTRL_TARGET.SYSCTRL_TARGET_MASTER Then
                frmNewPresetsDatagrid.lblTopBarTitle.Text += " - " & My.Resources.StringResources.ControladorPrincipal
                frmPresetsDatagrid.lblTopBarTitle.Text += " - " & My.Resources.StringResources.ControladorPrincipal
            ElseIf _target = Sys.SYSCTRL_TARGET.SYSCTRL_TARGET_BACKUP Then
                frmNewPresetsDatagrid.lblTopBarTitle.Text += " - " & My.Resources.StringResources.ControladorBackup
                frmPresetsDatagrid.lblTopBarTitle.Text += " - " & My.Resources.StringResources.ControladorBackup
            End If
        End If
        ' Marks a refresh as needed, then raises a request for the current list.
        frmPresetsPanel.Show()
        pNeedDataRefresh()
        clsNEOcGUI.raiseRequestPresetList()
    End Sub
    ''' <summary>
    ''' Hiding also raises the stop-refresh event, so list refreshing ends together with the panel.
    ''' </summary>
    Public Sub pHideList()
        frmPresetsPanel.Hide()
        pRaiseStopPresetListRefresh()
    End Sub


    Public Sub pClearPresets()
        frmPresetsDatagrid.dgvShowInfoRowsClear()
    End Sub

    Public Function pContainsPresetsEntry(ByVal id As String) As Boolean
        Return frmPresetsDatagrid.dgvShowInfoRowsContains(id)
    End Function
    Public Function pCountPresetList() As Integer
        Return frmPresetsDatagrid.dgvShowInfoRowsCount()
    End Function

    ''' <summary>
    ''' Sends the name and description with _target in an add request; the grids are not changed
    ''' here.
    ''' </summary>
    Public Sub pSaveCurrentPreset(ByVal name As String, desc As String)
        clsNEOcGUI.raiseAddPreset(name, desc, _target)
    End Sub
    ''' <summary>
    ''' Adds a new row or updates an existing one, keyed by the zero-padded ID. entry_found stays
    ''' True when no row matched, which means a new row must be created; a matching row is updated
    ''' in place. For example, id 7 is stored as "0007", so a second call with id 7 overwrites that
    ''' row's name, description and date instead of adding a duplicate.
    ''' </summary>
    Public Sub pAddPresetListEntry(ByVal id As Byte, ByVal name As String, ByVal desc As String, ByVal datePst As String)
        Dim row As DataGridViewRow = Nothing
        Dim entry_found As Boolean = True
        For Each rowFiltered As DataGridViewRow In frmPresetsDatagrid.dgvShowInfo.Rows
            ' Byte IDs range from 0 to 255, so keys run from "0000" to "0255".
            If rowFiltered.Cells(COLS.ID).Value = id.ToString("0000") Then
                row = rowFiltered
                entry_found = False
                Exit For
            End If
        Next
        If entry_found Then
            row = New DataGridViewRow()
            row.CreateCells(frmPresetsDatagrid.dgvShowInfo)
        End If
        With row
            .Cells(COLS.ID).Value = id.ToString("0000")
            .Cells(COLS.NAME).Value = name
            .Cells(COLS.DESC).Value = desc
            .Cells(COLS.NAME).ReadOnly = True
            .Cells(COLS.DESC).ReadOnly = True
            .Cells(COLS.DATEC).Value = datePst
            .Cells(COLS.FILL).Value = ""
            ' Only new rows are appended, because an updated row is already in the grid.
            If entry_found Then
                frmPresetsDatagrid.dgvShowInfoRowsCount()
                frmPresetsDatagrid.dgvShowInfo.Rows.Add(row)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Removes the first row whose ID cell equals id and raises the delete request with its numeric
    ''' value and _target. If no row matches, nothing is raised. For example, "0012" removes that
    ''' row and sends 12, so id must use the four-digit form to match.
    ''' </summary>
    Public Sub pDelPresetListEntry(id As String)

        For i As Integer = 0 To (frmPresetsDatagrid.dgvShowInfo.Rows.Count - 1)
            If frmPresetsDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value = id Then
                Dim id_entry As Integer = CInt(frmPresetsDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value)
                ' The Exit For after RemoveAt is required: the loop bound was fixed before
                ' removal, so continuing would index past the shortened row collection.
                frmPresetsDatagrid.dgvShowInfo.Rows.RemoveAt(i)
                Call clsNEOcGUI.raiseDeletePreset(id_entry, _target)
                Exit For
            End If
        Next
    End Sub
#End Region

#Region "PROCEDIMIENTOS/FUNCIONES PRIVADAS"
    ''' <summary>
    ''' Handles selection in both grids. Selection in the new-preset grid is always cleared, so its
    ''' placeholder row never looks selected. Selection in the list grid decides which buttons are
    ''' enabled.
    ''' </summary>
    Private Sub frmPresets_SelectionChanged(sender As Object, e As EventArgs) Handles frmNewPresetsDatagrid.evDgvShowInfoSelectionChanged, frmPresetsDatagrid.evDgvShowInfoSelectionChanged
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmNewPresetsDatagrid.dgvShowInfo) Then
            sender.ClearSelection()
        Else
            If frmPresetsDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                ' Row "0000" allows save, load and import but not replace, delete or export. Any
                ' other single selected row enables all six buttons.
                If frmPresetsDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value = "0000" Then
                    btnSavePreset.Enabled = True
                    btnReplacePreset.Enabled = False
                    btnDeletePreset.Enabled = False
                    btnLoadPreset.Enabled = True
                    btnExportToFile.Enabled = False
                    btnImportFromFile.Enabled = True
                Else
                    btnSavePreset.Enabled = True
                    btnReplacePreset.Enabled = True
                    btnDeletePreset.Enabled = True
                    btnLoadPreset.Enabled = True
                    btnExportToFile.Enabled = True
                    btnImportFromFile.Enabled = True
                End If
            Else
                ' With no row selected, save is the only one of the five buttons set here that
                ' gets enabled; the import button keeps whatever state it already had.
                btnSavePreset.Enabled = True
                btnReplacePreset.Enabled = False
                btnDeletePreset.Enabled = False
                btnLoadPreset.Enabled = False
                btnExportToFile.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' A double-click on a data cell starts editing with the text selected, and RowIndex -1 (the
    ''' header) is ignored. Because the list grid's columns are read-only, in practice only the
    ''' new-preset row's name and description get edited.
    ''' </summary>
    Private Sub pEditCell(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        ' On cell selected for EDIT (with double click)
        If e.RowIndex <> -1 Then
            sender.BeginEdit(True)
        End If
    End Sub
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    End Sub
    Private Sub pCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    End Sub
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        ' Any comparison involving the row at index 0 is marked handled so that row sorts first
        ' in either direction. All other pairs use the grid's own comparison.
        If ((e.RowIndex1 = 0) Or (e.RowIndex2 = 0)) Then
            ' For example, rows 0 and 5 give -1, so row 0 comes first, and rows 5 and 0 give 1. In
            ' descending order the signs are flipped to 1 and -1.
            e.SortResult = If(e.RowIndex1 = e.RowIndex2, 0, If(e.RowIndex1 = 0, -1, 1))
            If CType(sender, DataGridView).SortOrder = SortOrder.Descending Then e.SortResult = -e.SortResult
            e.Handled = True
        End If
    End Sub
#End Region

End Class

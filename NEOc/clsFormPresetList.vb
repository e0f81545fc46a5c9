''' <summary>
''' Builds and drives a two-pane preset browser hosted in a SplitContainer. The upper grid holds one
''' editable row whose name and description are used when saving or replacing, and the lower grid
''' lists stored presets, one row per id. Toolbar actions read these grids and are passed on as
''' clsNEOcGUI raise calls tagged with the controller target, while the list itself is filled and
''' trimmed through the public entry methods. Selection changes in the list decide which buttons are
''' enabled, and resizing the panel fits the upper pane to its single row. pShowList shows the
''' panel, sets a refresh flag that is read through fbNeedDataRefresh and cleared by pDataRefreshed,
''' and requests the list.
''' </summary>
Public Class clsFormPresetList
    Implements IDisposable

    ''' <summary>
    ''' Column positions of the preset list grid. Each member is passed both as the column name when
    ''' the column is added and as the index when it is read back, so the members must stay in the
    ''' same order as the Columns.Add calls.
    ''' </summary>
    Private Enum COLS As Integer
        ID = 0
        NAME
        DESC
        DATEC
        FILL
    End Enum
    ''' <summary>
    ''' Column positions of the upper grid. It has no id or date column, so it must not be indexed
    ''' with COLS.
    ''' </summary>
    Private Enum COLS_EDIT As Integer
        NAME = 0
        DESC
        FILL
    End Enum

    ''' <summary>
    ''' Upper grid with the single editable row. Save and replace read their name and description
    ''' from its Rows(0).
    ''' </summary>
    Public WithEvents frmNewPresetsDatagrid As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Lower grid of stored presets. Its id cells hold four-digit strings such as "0007", and every
    ''' lookup and button rule compares against that form.
    ''' </summary>
    Public WithEvents frmPresetsDatagrid As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Outer container that callers place in their own layout. It starts hidden and is shown only
    ''' by pShowList.
    ''' </summary>
    Public frmPresetsPanel As SplitContainer

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Set by pShowList or pNeedDataRefresh and cleared only by pDataRefreshed; this class never
    ''' reads it itself.
    ''' </summary>
    Private _needDataRefresh As Boolean = False
    ''' <summary>
    ''' Controller that every raised preset event is addressed to. It also chooses the title suffix
    ''' in pShowList. It is 0 when the constructor gets no argument.
    ''' </summary>
    Private _target As Sys.SYSCTRL_TARGET = Nothing
    Private WithEvents timerRefresh As Timers.Timer = Nothing

    Private ACTION_SAVE As String = My.Resources.StringResources.Guardar
    Private ACTION_REPLACE As String = My.Resources.StringResources.Reemplazar
    Private ACTION_LOAD As String = My.Resources.StringResources.Cargar
    Private ACTION_DELETE As String = My.Resources.StringResources.Eliminar

    Private btnSavePreset As ToolStripButton
    Private btnReplacePreset As ToolStripButton
    Private btnLoadPreset As ToolStripButton
    Private btnDeletePreset As ToolStripButton

    Private btnExportToFile As ToolStripButton
    Private btnImportFromFile As ToolStripButton


    ''' <summary>
    ''' Builds both grids, their toolbars and the container in one pass. Nothing is shown to the
    ''' user until pShowList runs.
    ''' </summary>
    Public Sub New(Optional target As Sys.SYSCTRL_TARGET = 0)
        _target = target

        frmPresetsPanel = New SplitContainer
        With frmPresetsPanel
            .Dock = DockStyle.Fill
            .Orientation = Orientation.Horizontal
            ' The splitter position comes only from hFrmPresetsPanelResize, so the user cannot
            ' drag it away from the fitted height.
            .IsSplitterFixed = True
            AddHandler .Resize, AddressOf hFrmPresetsPanelResize
        End With

        'Alerta
        frmNewPresetsDatagrid = New clsFrmDatagridTemplate
        With frmNewPresetsDatagrid
            ' A form must not be top-level to be hosted as a child control, and Show makes it
            ' visible inside its panel.
            .TopLevel = False
            .Dock = DockStyle.Top
            .pnlTopBar.Height = 25
            .tsToolBar.Visible = True
            .Show()

            With .dgvShowInfo
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .ReadOnly = False
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                .MultiSelect = False


                ' The enum member becomes the column name here, and the later Columns(...) call
                ' uses it as an index.
                .Columns.Add(COLS_EDIT.NAME, My.Resources.StringResources.Nombre)
                With .Columns(COLS_EDIT.NAME)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 250
                    .ReadOnly = False
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
                ' Limits typed names to 32 characters. Descriptions below are limited to 64.
                CType(.Columns(COLS_EDIT.NAME), DataGridViewTextBoxColumn).MaxInputLength = 32

                .Columns.Add(COLS_EDIT.DESC, My.Resources.StringResources.Descripcion)
                With .Columns(COLS_EDIT.DESC)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 500
                    .ReadOnly = False
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
                CType(.Columns(COLS_EDIT.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64

                ' Empty header column that absorbs the remaining width so the grid has no blank
                ' area on the right.
                .Columns.Add(COLS_EDIT.FILL, "")
                .Columns(COLS_EDIT.FILL).ReadOnly = True
                .Columns(COLS_EDIT.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Columns(COLS_EDIT.FILL).SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            With .tsToolBar
                btnSavePreset = New ToolStripButton
                With btnSavePreset
                    .Image = My.Resources.saveAsIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.Guardar
                    .Font = CustomFont.GetInstance(9)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(0, 0, 1, 0)
                    .AutoSize = False
                    .Height = 22
                    .Width = 100

                    ' All buttons start disabled. frmPresets_SelectionChanged turns them on from
                    ' the lower grid's selection, including the buttons on this upper toolbar.
                    .Enabled = False

                End With
                AddHandler btnSavePreset.Click, AddressOf hSavePreset
                .Items.Add(btnSavePreset)

                btnReplacePreset = New ToolStripButton
                With btnReplacePreset
                    .Image = My.Resources.saveIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.Reemplazar
                    .Font = CustomFont.GetInstance(9)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(3, 0, 5, 0)
                    .AutoSize = False
                    .Width = 100
                    .Height = 22


                    .Enabled = False
                End With
                AddHandler btnReplacePreset.Click, AddressOf hReplacePreset
                .Items.Add(btnReplacePreset)

            End With


            ' Both grids share these handlers. pSortCompare keeps row 0 at the top of this one-row
            ' grid when a header is clicked.
            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .evDgvShowInfoCellValueChanged, AddressOf pCellValueChanged
            AddHandler .evDgvShowInfoCellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.SortCompare, AddressOf pSortCompare

            ' The only row this grid ever gets, since adding rows by the user is off. Save,
            ' replace and the resize handler all assume Rows(0) exists.
            Dim row = New DataGridViewRow
            row.CreateCells(.dgvShowInfo)
            row.Cells(COLS_EDIT.NAME).Value = My.Resources.StringResources.PresetActual
            row.Cells(COLS_EDIT.DESC).Value = ""
            row.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
            .dgvShowInfoRowsAdd(row)

        End With

        'datos
        frmPresetsDatagrid = New clsFrmDatagridTemplate
        With frmPresetsDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .pnlTopBar.Height = 25
            .tsToolBar.Visible = True
            .Show()

            With .dgvShowInfo
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .ReadOnly = False
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                .MultiSelect = False


                ' Ids are shown as zero-padded strings, so automatic sorting orders them as text,
                ' which for equal-length strings matches numeric order.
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
                    ' The list is not editable here. pAddPresetListEntry also marks the name and
                    ' description cells read-only on every row it writes.
                    .ReadOnly = True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
                CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 32

                .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
                With .Columns(COLS.DESC)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 500
                    .ReadOnly = True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
                CType(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 64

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


            With .tsToolBar
                btnLoadPreset = New ToolStripButton
                With btnLoadPreset
                    .Image = My.Resources.loadIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.Cargar
                    .Font = CustomFont.GetInstance(9)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(0, 0, 1, 0)
                    .AutoSize = False
                    .Height = 22
                    .Width = 100

                    .Enabled = False

                End With
                AddHandler btnLoadPreset.Click, AddressOf hLoadPreset
                .Items.Add(btnLoadPreset)


                btnDeletePreset = New ToolStripButton
                With btnDeletePreset
                    .Image = My.Resources.deleteIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.Eliminar
                    .Font = CustomFont.GetInstance(9)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(3, 0, 5, 0)
                    .AutoSize = False
                    .Width = 100
                    .Height = 22

                    .Enabled = False
                End With
                AddHandler btnDeletePreset.Click, AddressOf hDeletePreset
                .Items.Add(btnDeletePreset)


                btnExportToFile = New ToolStripButton
                With btnExportToFile
                    .Image = My.Resources.saveIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    ' These two buttons size to their text, unlike the fixed 100-pixel buttons
                    ' above.
                    .Text = My.Resources.StringResources.PresetExportarAFichero & My.Resources.StringResources.PuntosSuspensivos
                    .Font = CustomFont.GetInstance(9)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(3, 0, 5, 0)
                    .AutoSize = True
                    .Width = 100
                    .Height = 22

                    .Enabled = False
                End With
                AddHandler btnExportToFile.Click, AddressOf hExportPreset
                .Items.Add(btnExportToFile)

                btnImportFromFile = New ToolStripButton
                With btnImportFromFile
                    .Image = My.Resources.openIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.PresetImportarDesdeFichero & My.Resources.StringResources.PuntosSuspensivos
                    .Font = CustomFont.GetInstance(9)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(3, 0, 5, 0)
                    .AutoSize = True
                    .Width = 100
                    .Height = 22

                    .Enabled = False
                End With
                AddHandler btnImportFromFile.Click, AddressOf hImportPreset
                .Items.Add(btnImportFromFile)

            End With

            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .evDgvShowInfoCellValueChanged, AddressOf pCellValueChanged
            AddHandler .evDgvShowInfoCellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.SortCompare, AddressOf pSortCompare
        End With


        ' Upper pane gets the editor and lower pane the list. The container stays hidden until
        ' pShowList.
        frmPresetsPanel.Panel1.Controls.Add(frmNewPresetsDatagrid)
        frmPresetsPanel.Panel2.Controls.Add(frmPresetsDatagrid)
        frmPresetsPanel.Hide()
    End Sub

    ''' <summary>
    ''' Standard dispose pattern. The finalizer is suppressed because cleanup has already run.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If (Not Me._disposed) Then
            If (disposing) Then
                ' Setting the flag first makes any later Dispose call do nothing.
                _disposed = True

                If btnDeletePreset IsNot Nothing Then btnDeletePreset.Dispose()
                If btnLoadPreset IsNot Nothing Then btnLoadPreset.Dispose()
                If btnReplacePreset IsNot Nothing Then btnReplacePreset.Dispose()
                If btnSavePreset IsNot Nothing Then btnSavePreset.Dispose()
                If frmPresetsDatagrid IsNot Nothing Then frmPresetsDatagrid.Dispose()
                If frmNewPresetsDatagrid IsNot Nothing Then frmNewPresetsDatagrid.Dispose()
                If frmPresetsPanel IsNot Nothing Then frmPresetsPanel.Dispose()
            End If

        End If
    End Sub


    ''' <summary>
    ''' A child control reports Visible only when all its parents are visible, so this follows the
    ''' container that pShowList and pHideList toggle.
    ''' </summary>
    Public Function fbIsVisible() As Boolean
        Return frmPresetsDatagrid.Visible
    End Function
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
    ''' Asks for the list without a target, unlike the add, load and delete raises.
    ''' </summary>
    Public Sub pRequestPresetsList()
        clsNEOcGUI.raiseRequestPresetList()
    End Sub

    'GUI
    Public Sub pRaiseStopPresetListRefresh()
        clsNEOcGUI.raiseStopPresetListRefresh()
    End Sub
    Public Sub pRaiseStartPresetListRefresh()
        clsNEOcGUI.raiseStartPresetListRefresh(My.Resources.StringResources.ActualizandoListaPresets)
    End Sub

    ''' <summary>
    ''' Titles are reassigned before the suffix is appended, so repeated calls never stack suffixes.
    ''' The suffix is added only when master-backup mode is on and the target is the main or backup
    ''' controller.
    ''' </summary>
    Public Sub pShowList()

        frmNewPresetsDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NuevoPreset
        frmPresetsDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Presets

        If General.Sistema.MasterBackupEnabled Then
            If _target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
                frmNewPresetsDatagrid.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.ControladorPrincipal
                frmPresetsDatagrid.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.ControladorPrincipal
            ElseIf _target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
                frmNewPresetsDatagrid.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.ControladorBackup
                frmPresetsDatagrid.lblTopBarTitle.Text &= " - " & My.Resources.StringResources.ControladorBackup
            End If
        End If

        frmPresetsPanel.Show()
        ' The flag is set before the request, so it already reads true when the list arrives.
        pNeedDataRefresh()
        clsNEOcGUI.raiseRequestPresetList()
    End Sub
    ''' <summary>
    ''' Hides the pane and also asks for periodic list refreshing to stop.
    ''' </summary>
    Public Sub pHideList()
        frmPresetsPanel.Hide()
        pRaiseStopPresetListRefresh()
    End Sub
    Public Sub pClearPresets()
        frmPresetsDatagrid.dgvShowInfoRowsClear()
    End Sub
    ''' <summary>
    ''' The id must be in the same string form the grid stores, such as "0012".
    ''' </summary>
    Public Function pContainsPresetsEntry(id As String) As Boolean
        Return frmPresetsDatagrid.dgvShowInfoRowsContains(id)
    End Function
    Public Function pCountPresetList() As Integer
        Return frmPresetsDatagrid.dgvShowInfoRowsCount
    End Function

    ''' <summary>
    ''' Raises the same add event as the save button, but with caller-supplied text instead of the
    ''' upper grid's row.
    ''' </summary>
    Public Sub pSaveCurrentPreset(name As String, desc As String)
        clsNEOcGUI.raiseAddPreset(name, desc, _target)
    End Sub

    ''' <summary>
    ''' Upserts one list row keyed by id. For example, id 7 becomes "0007"; if a row with that text
    ''' exists it is rewritten in place, keeping its position and selection, otherwise a new row is
    ''' built and appended. The largest Byte, 255, gives "0255".
    ''' </summary>
    Public Sub pAddPresetListEntry(id As Byte, name As String, desc As String, datePst As String)
        Dim row As DataGridViewRow = Nothing
        Dim needAdd As Boolean = True

        ' Reutilizamos objeto row existente
        For Each r As DataGridViewRow In frmPresetsDatagrid.dgvShowInfo.Rows
            ' The cell value is compared as text with the padded id, so only rows written by this
            ' method can match.
            If r.Cells(COLS.ID).Value = id.ToString("0000") Then
                row = r
                needAdd = False
                Exit For
            End If
        Next

        If needAdd Then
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
        End With
        If needAdd Then
            frmPresetsDatagrid.dgvShowInfoRowsCount()
            ' New rows are appended at the end, so an unsorted list keeps arrival order.
            frmPresetsDatagrid.dgvShowInfo.Rows.Add(row)
        End If
    End Sub
    ''' <summary>
    ''' Removes the first row whose id text matches, for example "0007", then raises a delete for
    ''' the numeric id 7. Nothing happens if no row matches.
    ''' </summary>
    Public Sub pDelPresetListEntry(id As String)
        For row = 0 To frmPresetsDatagrid.dgvShowInfo.Rows.Count - 1

            If frmPresetsDatagrid.dgvShowInfo.Rows.Item(row).Cells(COLS.ID).Value = id Then
                Dim idd As Integer = CInt(frmPresetsDatagrid.dgvShowInfo.Rows.Item(row).Cells(COLS.ID).Value)
                frmPresetsDatagrid.dgvShowInfo.Rows.RemoveAt(row)
                clsNEOcGUI.raiseDeletePreset(CSByte(idd), _target)
                ' The loop bound was fixed before RemoveAt, so leaving here avoids reading past
                ' the shortened row collection.
                Exit For
            End If
        Next
    End Sub

    Private Sub hSavePreset(sender As Object, e As EventArgs)
        ' Any error in this handler is skipped and the handler simply ends without raising.
        On Error Resume Next

        ' Commits text still being typed in the cell, so Value includes it when read below.
        frmNewPresetsDatagrid.dgvShowInfo.EndEdit()

        clsNEOcGUI.raiseAddPreset(CStr(frmNewPresetsDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.NAME).Value), CStr(frmNewPresetsDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DESC).Value), _target)
    End Sub
    ''' <summary>
    ''' Runs only with exactly one list row selected. The id comes from that row, for example "0007"
    ''' becomes 7, and the new name and description come from the upper grid.
    ''' </summary>
    Private Sub hReplacePreset(sender As Object, e As EventArgs)
        On Error Resume Next

        If frmPresetsDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then

            frmNewPresetsDatagrid.dgvShowInfo.EndEdit()

            clsNEOcGUI.raiseReplacePreset(CByte(frmPresetsDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value), CStr(frmNewPresetsDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.NAME).Value), CStr(frmNewPresetsDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DESC).Value), _target)
        End If
    End Sub
    Private Sub hLoadPreset(sender As Object, e As EventArgs)
        On Error Resume Next

        If frmPresetsDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            ' Converts the padded id text to a signed byte, for example "0003" becomes 3.
            Dim selectedPresetId = CSByte(frmPresetsDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value)


            ' The "0000" row is sent as -1 rather than 0.
            If selectedPresetId = 0 Then
                selectedPresetId = -1
            End If
            clsNEOcGUI.raiseLoadPreset(selectedPresetId, _target)

        End If
    End Sub

    ''' <summary>
    ''' Only raises the delete request. The row stays in the grid until removed through
    ''' pDelPresetListEntry or a list refresh.
    ''' </summary>
    Private Sub hDeletePreset(sender As Object, e As EventArgs)
        On Error Resume Next

        If frmPresetsDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            Dim selectedPresetId = CSByte(frmPresetsDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value)

            clsNEOcGUI.raiseDeletePreset(selectedPresetId, _target)
        End If
    End Sub

    ''' <summary>
    ''' Works without any selection, since it does not read the grid.
    ''' </summary>
    Private Sub hImportPreset(sender As Object, e As EventArgs)
        On Error Resume Next

        clsNEOcGUI.raiseImportPresetFromFile(_target)
    End Sub

    ''' <summary>
    ''' Uses the same 0 to -1 mapping as load, although the export button is disabled while the
    ''' "0000" row is selected.
    ''' </summary>
    Private Sub hExportPreset(sender As Object, e As EventArgs)
        On Error Resume Next

        If frmPresetsDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            Dim selectedPresetId = CSByte(frmPresetsDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value)
            If selectedPresetId = 0 Then
                selectedPresetId = -1
            End If


            clsNEOcGUI.raiseExportPresetToFile(selectedPresetId, _target)
        End If
    End Sub
    ''' <summary>
    ''' Both grids raise this event. The upper grid's selection is always cleared, and the lower
    ''' grid's selection decides which buttons are enabled.
    ''' </summary>
    Private Sub frmPresets_SelectionChanged(sender As Object, e As EventArgs) Handles frmNewPresetsDatagrid.evDgvShowInfoSelectionChanged, frmPresetsDatagrid.evDgvShowInfoSelectionChanged
        ' En el +nuevo preset+ no queremos seleccionar ninguna
        If CType(sender, clsDoubleBufferedDatagrid).Equals(frmNewPresetsDatagrid.dgvShowInfo) Then
            ' Keeps the editable row from showing as selected.
            sender.ClearSelection()
        Else
            If frmPresetsDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then

                ' The "0000" row (id 0) can be loaded but not replaced, deleted or exported. Any
                ' other single selection enables every button.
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
                ' With no single selection, import keeps its previous state.
                btnSavePreset.Enabled = True
                btnReplacePreset.Enabled = False
                btnDeletePreset.Enabled = False
                btnLoadPreset.Enabled = False
                btnExportToFile.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Row index -1 is the header row, so header double-clicks do nothing. BeginEdit(True) selects
    ''' the cell's text when editing starts.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            sender.BeginEdit(True)
        End If
    End Sub
    ''' <summary>
    ''' Attached to both grids but has no effect.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)

    End Sub
    ''' <summary>
    ''' Attached to both grids but has no effect.
    ''' </summary>
    Private Sub pCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)

    End Sub
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        ' Any comparison involving the row at index 0 is handled so that row sorts first in either
        ' direction. All other pairs use the default comparison.
        If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then
            ' For rows 0 and 3 in ascending order, pin is -1; in descending order it becomes 1. A
            ' row compared with itself gives 0.
            Dim pin As Integer = If(e.RowIndex1 = e.RowIndex2, 0, If(e.RowIndex1 = 0, -1, 1))
            If CType(sender, DataGridView).SortOrder = SortOrder.Descending Then pin = -pin
            e.SortResult = pin
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Fits the upper pane exactly to its title bar, toolbar, column headers and single row, then
    ''' moves the fixed splitter to that height. For example, bars of 25 and 25, headers of 23 and a
    ''' row of 22 give a height of 95.
    ''' </summary>
    Private Sub hFrmPresetsPanelResize()
        ' If any step fails, such as Rows(0) being missing or the splitter distance being out of
        ' range, that step is skipped and the rest still runs.
        On Error Resume Next

        frmNewPresetsDatagrid.Height = frmNewPresetsDatagrid.pnlTopBar.Height + frmNewPresetsDatagrid.tsToolBar.Height + 75
        frmPresetsPanel.SuspendLayout()
        ' Overwrites the provisional height set just above with the measured sum.
        frmNewPresetsDatagrid.Height = frmNewPresetsDatagrid.pnlTopBar.Height + frmNewPresetsDatagrid.tsToolBar.Height + frmNewPresetsDatagrid.dgvShowInfo.ColumnHeadersHeight + frmNewPresetsDatagrid.dgvShowInfo.Rows(0).Height

        ' When the horizontal scroll bar shows, its height is added so the row is not hidden
        ' behind it.
        If frmNewPresetsDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault().Visible Then
            frmNewPresetsDatagrid.Height += frmNewPresetsDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault().Height
        End If
        ' Since the splitter is fixed, this is the only place its position is set.
        frmPresetsPanel.SplitterDistance = frmNewPresetsDatagrid.Height
        frmPresetsPanel.ResumeLayout()
    End Sub


End Class

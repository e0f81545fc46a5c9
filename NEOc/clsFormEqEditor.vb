' Runs a modal equalizer editor for one input or output channel, with the channel's bands in an
' upper grid and preset files from a watched folder in a lower grid. Bands arrive from
' clsNEOcGUI.raiseRequestChEqBands as 12-slot arrays in _eqBands, enter the grid through
' pUpdateEqBands and pAddEqBandEntry, and leave through pRaiseEditZoneApply to
' clsNEOcGUI.raiseSetChEqBands. Loading a preset tries the text line format first and then the
' fixed 217-byte binary format, while the Save As button writes the binary format. Two cell tags
' carry each row's enabled and coefficient flags, and pUpdateRowEditControls turns them into
' locked, hidden cells. Closing the window disposes the whole editor, so an instance serves one
' showing.
Imports System.IO
Imports filteredComboBox
Imports MELDAREL

''' <summary>
''' Owns every control it creates and the folder watcher; Dispose releases them all and is reached
''' from the window's FormClosed handler.
''' </summary>
Public Class clsFormEqEditor
    Implements IDisposable
    ''' <summary>
    ''' Set by the first Dispose call, so any later call skips all cleanup.
    ''' </summary>
    Private _disposed As Boolean = False
    Private _frmEqBands As clsFrmDatagridTemplate = Nothing
    Private _frmEqFiles As clsFrmDatagridTemplate = Nothing
    Private _frmWindow As frmWindowTemplate = Nothing
    Private _btnLoad As ToolStripButton = Nothing
    Private _btnBrowse As ToolStripButton = Nothing
    Private _btnSaveAs As ToolStripButton = Nothing
    Private _btnApply As ToolStripButton = Nothing
    Private _scContainer As New SplitContainer
    Private _id As String = String.Empty
    ''' <summary>
    ''' Decides which filter list, extra columns and title the editor uses; only ChIn and ChOut
    ''' produce band rows.
    ''' </summary>
    Private _type As clsFormZoneList.ItemTypeToShow = clsFormZoneList.ItemTypeToShow.Matrix
    ''' <summary>
    ''' Holds the channel's bands as 12-slot arrays: id, filter name, freq, Q, gain, b0, b1, b2, a1,
    ''' a2, enabled flag, coefficient flag.
    ''' </summary>
    Private _eqBands As Collection = Nothing
    Private _eqDir = DEFAULT_EQ_FILES_FULLPATH
    ''' <summary>
    ''' Watches the preset folder so the file grid refreshes when presets are created, deleted,
    ''' renamed or change attributes.
    ''' </summary>
    Private fswEqFolderWatcher As FileSystemWatcher
    ''' <summary>
    ''' Filter name a FilterType cell held when its edit began; pCellValueChanged bases default
    ''' coefficients on it.
    ''' </summary>
    Private _prevFilterValue As String = String.Empty

    ' Helper delegate updater.
    Public Delegate Sub pUpdateEqFilesCallback()

    ' Declare column indexes for easy change
    Friend Enum COLS_EQ
        ''' <summary>
        ''' Columns(...) below looks columns up by position, so these values must stay equal to the
        ''' order in which the columns are added; coefficient columns 5 to 9 appear only for ChOut.
        ''' </summary>
        Id = 0
        FilterType = 1
        Freq = 2
        Q = 3
        Gain = 4
        b0 = 5
        b1 = 6
        b2 = 7
        a1 = 8
        a2 = 9
    End Enum
    Friend Enum COLS_FILES
        ''' <summary>
        ''' Same position rule for the file grid, whose FileName column holds the preset name
        ''' without its extension.
        ''' </summary>
        FileId = 0
        FileName = 1
        FileDate = 2
    End Enum


    ''' <summary>
    ''' Builds the whole window before it is shown: toolbar buttons, a split view with the band grid
    ''' on top and the file grid below, the columns, the current bands and the file list. The
    ''' channel's bands are fetched once here; later edits reach the channel only through Apply.
    ''' </summary>
    Sub New(id As String, type As clsFormZoneList.ItemTypeToShow)
        _id = id
        _type = type

        _frmWindow = New frmWindowTemplate
        ' Minimize and maximize are hidden because the window is shown modally by pShow.
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Drawing.Size(New Point(800, 600))
        _frmWindow.lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.EditorDeEcualización

        ' Create top bar buttons for Editor Screen
        _btnApply = New ToolStripButton
        With _btnApply
            .Image = My.Resources.applyIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = 20
            .Alignment = ToolStripItemAlignment.Right
            .Text = My.Resources.StringResources.Aplicar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        ' Apply sends the grid content to the channel through pRaiseEditZoneApply.
        AddHandler _btnApply.Click, AddressOf pRaiseEditZoneApply
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)


        _scContainer = New SplitContainer
        With _scContainer
            .Dock = DockStyle.Fill
            .Orientation = Orientation.Horizontal
            .SplitterWidth = 5
            .BackColor = Color.FromArgb(224, 224, 224)
        End With
        _frmWindow.pnlContent.Controls.Add(_scContainer)
        ' Halves the height the container has once placed in the content panel; each panel then
        ' keeps at least 100 pixels.
        _scContainer.SplitterDistance = _scContainer.Height / 2
        _scContainer.Panel1MinSize = 100
        _scContainer.Panel2MinSize = 100
        _scContainer.BorderStyle = BorderStyle.None

        ' Initialize Frm for Bands
        _frmEqBands = New clsFrmDatagridTemplate
        ' TopLevel must be False before a form can sit inside another control.
        _frmEqBands.TopLevel = False
        _frmEqBands.Dock = DockStyle.Fill
        _frmEqBands.pnlTopBar.Height = 25
        _frmEqBands.pnlTopBar.Show()
        _frmEqBands.tsToolBar.Show()
        _frmEqBands.Show()
        _scContainer.Panel1.Controls.Add(_frmEqBands)


        _btnSaveAs = New ToolStripButton
        With _btnSaveAs
            .Image = My.Resources.saveAsIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 125
            .Height = 20
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.GuardarComo + My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        ' Save As writes the binary preset through pButtonSaveAs2.
        AddHandler _btnSaveAs.Click, AddressOf pButtonSaveAs2
        _frmEqBands.tsToolBar.Items.Add(_btnSaveAs)


        ' Initialize Frm for Files
        _frmEqFiles = New clsFrmDatagridTemplate
        _frmEqFiles.TopLevel = False
        _frmEqFiles.Dock = DockStyle.Fill
        _frmEqFiles.tsToolBar.Show()
        _frmEqFiles.Show()
        _scContainer.Panel2.Controls.Add(_frmEqFiles)

        _btnLoad = New ToolStripButton
        With _btnLoad
            .Image = My.Resources.loadIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = 20
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Cargar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        ' Load reads the preset selected in the file grid.
        AddHandler _btnLoad.Click, AddressOf pButtonLoad
        _frmEqFiles.tsToolBar.Items.Add(_btnLoad)

        _btnBrowse = New ToolStripButton
        With _btnBrowse
            .Image = My.Resources.viewIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = 20
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Explorar + My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        ' Browse lets the user pick another preset folder.
        AddHandler _btnBrowse.Click, AddressOf pButtonBrowse
        _frmEqFiles.tsToolBar.Items.Add(_btnBrowse)

        ' Define frmEqBands DGV
        With _frmEqBands.dgvShowInfo
            ' Typing starts an edit at once; only whole rows are selectable and users cannot add
            ' rows, so the row count comes only from the loaded bands.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = False

            ' 1st: Id
            .Columns.Add(COLS_EQ.Id, My.Resources.StringResources.Id)
            With .Columns(COLS_EQ.Id)
                .MinimumWidth = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = True
                ' Hidden, but holds the band key and, in its Tag, the row's enabled flag.
                .Visible = False
            End With
            ' 2nd: Filter
            .Columns.Add(COLS_EQ.FilterType, My.Resources.StringResources.EqFilter)
            With .Columns(COLS_EQ.FilterType)
                .MinimumWidth = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
            End With
            ' 3rd: Freq
            .Columns.Add(COLS_EQ.Freq, My.Resources.StringResources.Freq)
            With .Columns(COLS_EQ.Freq)
                .MinimumWidth = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
            End With
            ' 4th: Q factor
            .Columns.Add(COLS_EQ.Q, My.Resources.StringResources.Q)
            With .Columns(COLS_EQ.Q)
                .MinimumWidth = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
            End With
            ' 5th: Gain
            .Columns.Add(COLS_EQ.Gain, My.Resources.StringResources.Gain)
            With .Columns(COLS_EQ.Gain)
                .MinimumWidth = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
            End With
            ' Coef. B0
            .Columns.Add(COLS_EQ.b0, My.Resources.StringResources.EqFilterIIRCoefficientB0)
            With .Columns(COLS_EQ.b0)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                ' Coefficient columns exist for every type but are visible only for ChOut, the
                ' only type for which pAddEqBandEntry gives them numeric cells.
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With
            ' Coef. B1
            .Columns.Add(COLS_EQ.b1, My.Resources.StringResources.EqFilterIIRCoefficientB1)
            With .Columns(COLS_EQ.b1)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With
            ' Coef. B2
            .Columns.Add(COLS_EQ.b2, My.Resources.StringResources.EqFilterIIRCoefficientB2)
            With .Columns(COLS_EQ.b2)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With
            ' Coef. A1
            .Columns.Add(COLS_EQ.a1, My.Resources.StringResources.EqFilterIIRCoefficientA1)
            With .Columns(COLS_EQ.a1)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With
            ' Coef. A2
            .Columns.Add(COLS_EQ.a2, My.Resources.StringResources.EqFilterIIRCoefficientA2)
            With .Columns(COLS_EQ.a2)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With

            ' Double-click starts editing, begin and end edit toggle form key preview, and a
            ' change in the filter column updates flags and coefficients.
            AddHandler .CellDoubleClick, AddressOf pEditCell
            AddHandler .CellValueChanged, AddressOf pCellValueChanged
            AddHandler .CellBeginEdit, AddressOf pCellBeginEdit
            AddHandler .CellEndEdit, AddressOf pCellEndEdit
        End With

        ' Define frmPresetFiles DGV
        With _frmEqFiles.dgvShowInfo
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            ' Read-only; the list changes only through the folder, the watcher and the refresh
            ' calls.
            .ReadOnly = True

            ' 1st: FileId
            .Columns.Add(COLS_FILES.FileId, My.Resources.StringResources.Id)
            With .Columns(COLS_FILES.FileId)
                .MinimumWidth = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            ' 2nd: Name
            .Columns.Add(COLS_FILES.FileName, My.Resources.StringResources.Nombre)
            With .Columns(COLS_FILES.FileName)
                .MinimumWidth = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            ' 3rd: Creation date
            .Columns.Add(COLS_FILES.FileDate, My.Resources.StringResources.Fecha)
            With .Columns(COLS_FILES.FileDate)
                .MinimumWidth = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
        End With

        ' Set window title
        _frmEqBands.lblTopBarTitle.Text = My.Resources.StringResources.Ecualizador + " - "
        ' Only ChIn and ChOut add a channel kind to the title; other types show just the id after
        ' the dash.
        Select Case _type
            Case clsFormZoneList.ItemTypeToShow.ChIn
                _frmEqBands.lblTopBarTitle.Text += My.Resources.StringResources.EntradaDeAudio
            Case clsFormZoneList.ItemTypeToShow.ChOut
                _frmEqBands.lblTopBarTitle.Text += My.Resources.StringResources.SalidaDeAmplificación
        End Select
        _frmEqBands.lblTopBarTitle.Text += " #" + _id


        ' Fill frmEqBands DGV
        _eqBands = New Collection
        ' The request fills the new collection with the channel's current bands before the grid is
        ' filled from it.
        clsNEOcGUI.raiseRequestChEqBands(_id, _type, _eqBands)
        pUpdateEqBands()

        ' Fill frmEqFiles DGV
        fswEqFolderWatcher = New FileSystemWatcher
        _eqDir = DEFAULT_EQ_FILES_FULLPATH
        ' CreateDirectory does nothing when the folder already exists and otherwise creates it, so
        ' the watcher gets an existing path.
        System.IO.Directory.CreateDirectory(_eqDir)
        _frmEqFiles.lblTopBarTitle.Text = My.Resources.StringResources.PresetsEqDisponibles + " - " + _eqDir
        fswEqFolderWatcher.Path = _eqDir
        ' File names, folder names and attributes are watched; the handler reloads the whole list
        ' whatever the event.
        fswEqFolderWatcher.NotifyFilter = IO.NotifyFilters.DirectoryName
        fswEqFolderWatcher.NotifyFilter = fswEqFolderWatcher.NotifyFilter Or IO.NotifyFilters.FileName
        fswEqFolderWatcher.NotifyFilter = fswEqFolderWatcher.NotifyFilter Or IO.NotifyFilters.Attributes
        AddHandler fswEqFolderWatcher.Changed, AddressOf pUpdateEqFiles
        AddHandler fswEqFolderWatcher.Created, AddressOf pUpdateEqFiles
        AddHandler fswEqFolderWatcher.Deleted, AddressOf pUpdateEqFiles
        AddHandler fswEqFolderWatcher.Renamed, AddressOf pUpdateEqFiles
        ' Events start from here and arrive on worker threads, which pUpdateEqFiles passes to the
        ' UI thread.
        fswEqFolderWatcher.EnableRaisingEvents = True
        ' Initial fill, since the watcher reports only later changes.
        pUpdateEqFiles()

        ' Handles
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose
    End Sub

    ''' <summary>
    ''' Standard dispose pattern; finalization is suppressed because all cleanup happens in
    ''' Dispose(True).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                If fswEqFolderWatcher IsNot Nothing Then
                    ' Stops watcher events first so no refresh runs against grids that are being
                    ' disposed.
                    fswEqFolderWatcher.EnableRaisingEvents = False
                    fswEqFolderWatcher.Dispose()
                    fswEqFolderWatcher = Nothing
                End If
                If _btnLoad IsNot Nothing Then _btnLoad.Dispose()
                If _btnBrowse IsNot Nothing Then _btnBrowse.Dispose()
                If _btnSaveAs IsNot Nothing Then _btnSaveAs.Dispose()
                If _btnApply IsNot Nothing Then _btnApply.Dispose()
                If _frmEqBands IsNot Nothing Then _frmEqBands.Dispose()
                If _frmEqFiles IsNot Nothing Then _frmEqFiles.Dispose()
                If _scContainer IsNot Nothing Then _scContainer.Dispose()
                If _frmWindow IsNot Nothing Then
                    ' When Dispose is reached from FormClosed the window is already closed before
                    ' Close runs.
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        _disposed = True
    End Sub

    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible
    End Function

    Public Sub pShow()
        ' Blocks until the window closes, with the main form as owner; by then pWindowClose has
        ' disposed the editor.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    ''' <summary>
    ''' Handles FormClosed without parameters, which VB's relaxed delegate matching allows.
    ''' </summary>
    Public Sub pWindowClose()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Passes each stored band to pAddEqBandEntry in slot order; rows are matched by id, so calling
    ''' this again updates rows in place. For types other than ChIn and ChOut nothing is added.
    ''' </summary>
    Private Sub pUpdateEqBands()
        For Each entry As Array In _eqBands
            If (_type = clsFormZoneList.ItemTypeToShow.ChIn) Then
                pAddEqBandEntry(entry(0), entry(1), entry(2), entry(3), entry(4), entry(5), entry(6), entry(7), entry(8), entry(9), entry(10), entry(11))
            ElseIf (_type = clsFormZoneList.ItemTypeToShow.ChOut) Then
                pAddEqBandEntry(entry(0), entry(1), entry(2), entry(3), entry(4), entry(5), entry(6), entry(7), entry(8), entry(9), entry(10), entry(11))
            End If
        Next
    End Sub

    Private Sub pUpdateEqFiles()
        ' Any error is skipped and execution goes on with the next statement, so a failing listing
        ' leaves a partial or empty grid instead of an exception.
        On Error Resume Next
        ' To prevent some sync errors when updating the table, implement a delegate
        ' here which executes itself in the same thread than the datagridview control.
        ' otherwise an error would be thrown.
        If _frmEqFiles.dgvShowInfo.InvokeRequired Then
            ' Invoke waits while the UI thread re-enters this method, where InvokeRequired is
            ' False.
            Dim d As New pUpdateEqFilesCallback(AddressOf pUpdateEqFiles)
            _frmWindow.Invoke(d, New Object() {})
        Else
            Dim folder As New DirectoryInfo(_eqDir)
            ' Only files with the preset extension are listed, in the order GetFiles returns them.
            Dim files = folder.GetFiles("*." + EXTENSION_FILE_EQ)
            Dim fileId As UShort = 0

            ' The grid is rebuilt from scratch, so numbering restarts at 0001 and need not match
            ' earlier numbers for the same file.
            _frmEqFiles.dgvShowInfo.Rows.Clear()
            For Each file In files
                fileId += 1
                With _frmEqFiles.dgvShowInfo.Rows
                    ' Example: the third file gives '0003', its name cut one character before the
                    ' last match of the extension so the dot goes too, and its creation time in
                    ' the app's format and culture.
                    .Add(String.Format("{0:0000}", fileId),
                         file.Name.Remove(file.Name.LastIndexOf(EXTENSION_FILE_EQ) - 1),
                         file.CreationTime.ToString(DateFormat, clsNEOcGUI.currentCulture))
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' RowIndex -1 is the header row; double-clicking a data cell enters edit mode with its content
    ''' selected.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If (e.RowIndex <> -1) Then
            _frmEqBands.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Saves the filter name before a filter edit so pCellValueChanged can seed coefficients from
    ''' it; key preview is turned off so form-level key handling does not take keystrokes meant for
    ''' the cell editor.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        If e.ColumnIndex = COLS_EQ.FilterType Then
            _prevFilterValue = _frmEqBands.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
        End If
        _frmWindow.KeyPreview = False
    End Sub

    Private Sub pCellEndEdit()
        ' Restores form key preview once editing ends.
        _frmWindow.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Runs for every cell change but acts only on the filter column.
    ''' </summary>
    Private Sub pCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If e.ColumnIndex = COLS_EQ.FilterType Then
            ' Manage enable of gain column
            _frmEqBands.dgvShowInfo.Item(COLS_EQ.Id, e.RowIndex).Tag = (_frmEqBands.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value <> My.Resources.StringResources.EqFilterNone)
            _frmEqBands.dgvShowInfo.Item(COLS_EQ.FilterType, e.RowIndex).Tag = (_frmEqBands.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value = My.Resources.StringResources.EqFilterIIRCoefficient)

            ' Manage enable of freq/q/gain/coef columns
            pUpdateRowEditControls(_frmEqBands.dgvShowInfo.Rows(e.RowIndex))

            ' Switching to the coefficient filter seeds b0 to a2 from the previous filter and the
            ' row's freq, gain and Q, so the coefficient cells start from the response the row
            ' already had.
            If _frmEqBands.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value = My.Resources.StringResources.EqFilterIIRCoefficient Then
                Dim b() As Single = {0, 0, 0, 0, 0}
                Dim i As Integer

                ' The previous name is found in the output filter list and its index used in the
                ' parallel code list; an unknown name falls back to index 0.
                i = Array.IndexOf(COMBO_CH_OUT_EQ_FILTERS, _prevFilterValue)
                If i < 0 Then i = 0

                ' Calculate default coefficients
                If (MELDAREL.Device.NEO240EN.foSetCoefEq(COMBO_EQ_FILTERS_VALUES(i),
                                        _frmEqBands.dgvShowInfo.Item(COLS_EQ.Freq, e.RowIndex).Value,
                                        0,
                                        _frmEqBands.dgvShowInfo.Item(COLS_EQ.Gain, e.RowIndex).Value,
                                        _frmEqBands.dgvShowInfo.Item(COLS_EQ.Q, e.RowIndex).Value,
                                        b)) Then
                    ' The result array holds b0, b1, b2, a1, a2 in that order; cells change only
                    ' if the calculation returns True.
                    _frmEqBands.dgvShowInfo.Item(COLS_EQ.b0, e.RowIndex).Value = b(0)
                    _frmEqBands.dgvShowInfo.Item(COLS_EQ.b1, e.RowIndex).Value = b(1)
                    _frmEqBands.dgvShowInfo.Item(COLS_EQ.b2, e.RowIndex).Value = b(2)
                    _frmEqBands.dgvShowInfo.Item(COLS_EQ.a1, e.RowIndex).Value = b(3)
                    _frmEqBands.dgvShowInfo.Item(COLS_EQ.a2, e.RowIndex).Value = b(4)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds or updates one band row. A row already holding the same id is reused and overwritten;
    ''' otherwise a row is built with a filter combo for the channel type and numeric cells with
    ''' fixed ranges. Both paths end in pUpdateRowEditControls so the cell locks match the flags.
    ''' </summary>
    Private Sub pAddEqBandEntry(id As String, filter As String, freq As String, q As String, gain As String, b0 As String, b1 As String, b2 As String, a1 As String, a2 As String, enable As Boolean, coef As Boolean)
        Dim row As DataGridViewRow = New DataGridViewRow
        Dim isNewRow As Boolean = True

        For Each entry As DataGridViewRow In _frmEqBands.dgvShowInfo.Rows
            ' Linear search; the first row whose id matches is reused.
            If entry.Cells(COLS_EQ.Id).Value = id Then
                row = entry
                isNewRow = False
                Exit For
            End If
        Next

        If isNewRow Then
            ' The row must to be created, as it does not currently exist.
            row = New DataGridViewRow
            ' CreateCells gives the row one default cell per grid column before specific cells
            ' replace some of them.
            row.CreateCells(_frmEqBands.dgvShowInfo)

            If (_type = clsFormZoneList.ItemTypeToShow.ChIn) Then
                row.Cells(COLS_EQ.FilterType) = New clsCustomComboBoxDGVCell(COMBO_CH_IN_EQ_FILTERS, 0)
            ElseIf (_type = clsFormZoneList.ItemTypeToShow.ChOut) Then
                row.Cells(COLS_EQ.FilterType) = New clsCustomComboBoxDGVCell(COMBO_CH_OUT_EQ_FILTERS, 0)
            End If

            row.Cells(COLS_EQ.Freq) = New NumericUpDownCell(3, 20000, 0, Decimal.One, Decimal.Zero, My.Resources.StringResources.Hz) ' (Minimum, Maximum, Decimals (the default value is 0), Increment, DefaultValue, addedText)
            ' Q keeps 2 decimals, which the text preset format preserves by storing Q times 100 as
            ' an integer.
            row.Cells(COLS_EQ.Q) = New NumericUpDownCell(0.01, 16, 2, 0.01, Decimal.Zero, "")               ' (Minimum, Maximum, Decimals (the default value is 0), Increment, DefaultValue, addedText)
            row.Cells(COLS_EQ.Gain) = New NumericUpDownCell(-10, 10, 0, Decimal.One, Decimal.Zero, My.Resources.StringResources.DecibeliosAbr)      ' (Minimum, Maximum, Decimals (the default value is 0), Increment, DefaultValue, addedText)
            If (_type = clsFormZoneList.ItemTypeToShow.ChOut) Then
                ' Coefficients take -16 to 16 with 8 decimals, the precision the binary loader
                ' formats them with; ChIn rows keep plain cells in these hidden columns.
                row.Cells(COLS_EQ.b0) = New NumericUpDownCell(-16, 16, 8, 0.00000001, Decimal.Zero, "")          ' (Minimum, Maximum, Decimals (the default value is 0), Increment, DefaultValue, addedText)
                row.Cells(COLS_EQ.b1) = New NumericUpDownCell(-16, 16, 8, 0.00000001, Decimal.Zero, "")          ' (Minimum, Maximum, Decimals (the default value is 0), Increment, DefaultValue, addedText)
                row.Cells(COLS_EQ.b2) = New NumericUpDownCell(-16, 16, 8, 0.00000001, Decimal.Zero, "")          ' (Minimum, Maximum, Decimals (the default value is 0), Increment, DefaultValue, addedText)
                row.Cells(COLS_EQ.a1) = New NumericUpDownCell(-16, 16, 8, 0.00000001, Decimal.Zero, "")          ' (Minimum, Maximum, Decimals (the default value is 0), Increment, DefaultValue, addedText)
                row.Cells(COLS_EQ.a2) = New NumericUpDownCell(-16, 16, 8, 0.00000001, Decimal.Zero, "")          ' (Minimum, Maximum, Decimals (the default value is 0), Increment, DefaultValue, addedText)
            End If
        End If

        With row
            ' the "enable" tag in cell ID is used to store the enabled flag
            .Cells(COLS_EQ.Id).Value = id
            .Cells(COLS_EQ.Id).Tag = enable

            ' For a row already in the grid this assignment raises CellValueChanged, which may
            ' write computed coefficients; the assignments below then replace them with the given
            ' values.
            .Cells(COLS_EQ.FilterType).Value = filter
            ' Coefficient flag, read by pUpdateRowEditControls.
            .Cells(COLS_EQ.FilterType).Tag = coef

            .Cells(COLS_EQ.Freq).Value = freq
            .Cells(COLS_EQ.Q).Value = q
            .Cells(COLS_EQ.Gain).Value = gain
            .Cells(COLS_EQ.b0).Value = b0
            .Cells(COLS_EQ.b1).Value = b1
            .Cells(COLS_EQ.b2).Value = b2
            .Cells(COLS_EQ.a1).Value = a1
            .Cells(COLS_EQ.a2).Value = a2
        End With
        ' New rows join the grid only after their cells are filled, so the assignments above do
        ' not raise the grid's CellValueChanged for them.
        If isNewRow Then _frmEqBands.dgvShowInfoRowsAdd(row)
        pUpdateRowEditControls(row)
    End Sub

    ''' <summary>
    ''' Sets each cell's read-only state and visibility from the two tags and the filter name.
    ''' Example: enabled, not coefficient, LowPassButterworth gives freq editable, Q and gain
    ''' locked, coefficients locked. Read-only cells get transparent text so their value is hidden.
    ''' An exception, for example from a Tag left Nothing, is swallowed and stops the update at that
    ''' point.
    ''' </summary>
    Private Sub pUpdateRowEditControls(ByRef row As DataGridViewRow)
        Try
            ' Low and high pass filters have a fixed gain, so gain is locked for them.
            Dim filterWithPredefinedGain As Boolean = ((row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterLowPass) Or
                                                       (row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterHighPass) Or
                                                       (row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterLowPassButterworth) Or
                                                       (row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterHighPassButterworth))
            ' The Butterworth variants also lock Q.
            Dim filterWithDefinedGainAndFreqReadOnly As Boolean = ((row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterLowPassButterworth) Or
                                                                   (row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterHighPassButterworth))

            ' Disable freq/q/gain edit if filter is disabled or the filter is a coefficient one
            row.Cells(COLS_EQ.Freq).ReadOnly = Not (row.Cells(COLS_EQ.Id).Tag) Or row.Cells(COLS_EQ.FilterType).Tag
            ' Disable gain edit if filter is disabled or the gain is predefined in the filter
            row.Cells(COLS_EQ.Gain).ReadOnly = Not (row.Cells(COLS_EQ.Id).Tag) Or row.Cells(COLS_EQ.FilterType).Tag Or filterWithPredefinedGain
            ' Disable Q edit if filter is disabled or the q is only readable
            row.Cells(COLS_EQ.Q).ReadOnly = Not (row.Cells(COLS_EQ.Id).Tag) Or row.Cells(COLS_EQ.FilterType).Tag Or filterWithDefinedGainAndFreqReadOnly
            ' If coef is selected, then enable coefficient edit and disable freq/q/gain
            row.Cells(COLS_EQ.b0).ReadOnly = Not (row.Cells(COLS_EQ.Id).Tag) Or Not (row.Cells(COLS_EQ.FilterType).Tag)
            row.Cells(COLS_EQ.b1).ReadOnly = Not (row.Cells(COLS_EQ.Id).Tag) Or Not (row.Cells(COLS_EQ.FilterType).Tag)
            row.Cells(COLS_EQ.b2).ReadOnly = Not (row.Cells(COLS_EQ.Id).Tag) Or Not (row.Cells(COLS_EQ.FilterType).Tag)
            row.Cells(COLS_EQ.a1).ReadOnly = Not (row.Cells(COLS_EQ.Id).Tag) Or Not (row.Cells(COLS_EQ.FilterType).Tag)
            row.Cells(COLS_EQ.a2).ReadOnly = Not (row.Cells(COLS_EQ.Id).Tag) Or Not (row.Cells(COLS_EQ.FilterType).Tag)

            ' Transparent text hides values that do not apply without clearing them, so they are
            ' still saved and sent on Apply.
            If row.Cells(COLS_EQ.Freq).ReadOnly Then row.Cells(COLS_EQ.Freq).Style.ForeColor = Color.Transparent Else row.Cells(COLS_EQ.Freq).Style.ForeColor = Color.Black
            If row.Cells(COLS_EQ.Gain).ReadOnly Then row.Cells(COLS_EQ.Gain).Style.ForeColor = Color.Transparent Else row.Cells(COLS_EQ.Gain).Style.ForeColor = Color.Black
            If row.Cells(COLS_EQ.Q).ReadOnly Then row.Cells(COLS_EQ.Q).Style.ForeColor = Color.Transparent Else row.Cells(COLS_EQ.Q).Style.ForeColor = Color.Black
            If row.Cells(COLS_EQ.b0).ReadOnly Then row.Cells(COLS_EQ.b0).Style.ForeColor = Color.Transparent Else row.Cells(COLS_EQ.b0).Style.ForeColor = Color.Black
            If row.Cells(COLS_EQ.b1).ReadOnly Then row.Cells(COLS_EQ.b1).Style.ForeColor = Color.Transparent Else row.Cells(COLS_EQ.b1).Style.ForeColor = Color.Black
            If row.Cells(COLS_EQ.b2).ReadOnly Then row.Cells(COLS_EQ.b2).Style.ForeColor = Color.Transparent Else row.Cells(COLS_EQ.b2).Style.ForeColor = Color.Black
            If row.Cells(COLS_EQ.a1).ReadOnly Then row.Cells(COLS_EQ.a1).Style.ForeColor = Color.Transparent Else row.Cells(COLS_EQ.a1).Style.ForeColor = Color.Black
            If row.Cells(COLS_EQ.a2).ReadOnly Then row.Cells(COLS_EQ.a2).Style.ForeColor = Color.Transparent Else row.Cells(COLS_EQ.a2).Style.ForeColor = Color.Black
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the text preset: one line per band as freq|Q times 100|gain, with 9-field lines also
    ''' accepted though only 3 fields are used. Each line is range-checked, coefficients come from
    ''' filter code 160, and the band is stored enabled and not coefficient. True only when the end
    ''' of file follows exactly 7 good lines (id reaches 8); a bad line stops reading and gives
    ''' False. Example: '1000|71|-3' gives freq 1000, Q 0.71, gain -3.
    ''' </summary>
    Private Function fLoadEqFileOldVersion(filepath As String, ByRef eqTemp As Collection) As Boolean
        Dim stream As StreamReader = Nothing
        Dim line As String
        Dim id As Byte = 1
        Dim signalEndOfFile As Boolean = False
        Dim signalTotalLineRead As Boolean = False
        Dim values As String()
        Dim indexComma As Integer
        Dim freq As UInteger
        Dim q As Single
        Dim gain As Short
        Dim coef(4) As Single
        Try
            stream = New StreamReader(filepath)
            ' eqTemp is emptied even if reading fails later, so its content is meaningless after
            ' False.
            If eqTemp Is Nothing Then
                eqTemp = New Collection
            Else
                eqTemp.Clear()
            End If
            Do
                line = stream.ReadLine()
                If line Is Nothing Then
                    If id = 8 Then
                        signalTotalLineRead = True
                    End If
                    Exit Do
                End If
                values = line.Split("|")
                If Not (values.Length = 3) And Not (values.Length = 9) Then
                    ' File seems corrupted
                    Exit Do
                End If
                ' A part after a dot or comma is cut off before conversion, so '70.7' becomes 70
                ' and Q 0.70.
                indexComma = values(1).IndexOfAny(".,")
                If indexComma > 0 Then
                    values(1) = values(1).Remove(indexComma)
                End If
                Try
                    freq = Convert.ToUInt32(values(0))
                    q = Convert.ToSingle(values(1)) / 100
                    gain = Convert.ToInt16(values(2))
                    If (freq < 0) Or (freq > 24000) Then Exit Do
                    If (q < 0) Or (q > 16) Then Exit Do
                    If (gain < -10) Or (gain > 10) Then Exit Do
                    ' A failed coefficient calculation also stops reading.
                    If MELDAREL.Device.NEO240EN.foSetCoefEq(160, freq, 0, gain, q, coef) = False Then Exit Do

                    ' The filter name is the output-list entry whose code is 160, and the band is
                    ' keyed by its id string.
                    eqTemp.Add({id.ToString, COMBO_CH_OUT_EQ_FILTERS(Array.IndexOf(COMBO_EQ_FILTERS_VALUES, CByte(160))), freq, q, gain, coef(0), coef(1), coef(2), coef(3), coef(4), True, False}, id.ToString(), Nothing, Nothing)
                Catch ex As OverflowException
                    Exit Do
                Catch ex As FormatException
                    Exit Do
                End Try

                id += 1
                If signalEndOfFile Then
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            ' Open and read errors give False.
            signalTotalLineRead = False
        Finally
            Try
                ' Wrapped because stream is still Nothing when opening failed.
                stream.Close()
            Catch ex As Exception

            End Try
        End Try
        Return signalTotalLineRead
    End Function

    ''' <summary>
    ''' Reads the binary preset: 7 records of 31 bytes (1 filter code, 4 freq, 4 Q, 2 gain, 5 times
    ''' 4 for coefficients), 7 times 31 = 217 bytes. BitConverter is used as in pButtonSaveAs2, so
    ''' byte order follows the machine. errInputCompatible becomes True when a record with code 168,
    ''' the code that sets the coefficient flag, appears in an editor that is not ChOut.
    ''' </summary>
    Private Function fLoadEqFileNewVersion(filepath As String, ByRef eqTemp As Collection, Optional ByRef errInputCompatible As Boolean = False) As Boolean
        Dim fs As FileStream = Nothing
        Dim fileVector(216) As Byte
        Dim i As Integer = 0
        Dim successfull As Boolean = True
        Dim id As Byte
        Dim filterNumber As UInteger
        Dim filterGain As Single
        Dim filterEnableQandGain As Short
        Dim coefB0 As Decimal
        Dim coefB1 As Decimal
        Dim coefB2 As Decimal
        Dim coefA1 As Decimal
        Dim coefA2 As Decimal
        Dim filteringIndex As String
        Try
            fs = File.Open(filepath, FileMode.Open, FileAccess.Read)
            ' Reads one byte at a time until 217 are in; a shorter file leaves i below 217 and
            ' fails, and bytes past 217 are never read.
            While fs.Read(fileVector, i, 1) > 0
                i += 1
                If (i > 216) Then
                    Exit While
                End If
            End While

            If (i = 217) Then
                If (eqTemp Is Nothing) Then
                    eqTemp = New Collection
                Else
                    eqTemp.Clear()
                End If

                i = 0
                For j As Integer = 0 To 6
                    id = fileVector(i)
                    ' One code 168 record outside ChOut rejects the whole file.
                    If (Not _type = clsFormZoneList.ItemTypeToShow.ChOut) And (id = 168) Then
                        successfull = False
                        errInputCompatible = True
                        Exit For
                    End If
                    i += 1
                    ' The second field fills the freq slot, the third the Q slot and the fourth
                    ' the gain slot, matching the write order in pButtonSaveAs2.
                    filterNumber = BitConverter.ToUInt32(fileVector, i)
                    i += 4

                    filterGain = BitConverter.ToSingle(fileVector, i)
                    i += 4
                    filterEnableQandGain = BitConverter.ToInt16(fileVector, i)
                    i += 2
                    ' Singles widen to Decimal here and are formatted to 8 decimals for the grid.
                    coefB0 = BitConverter.ToSingle(fileVector, i)
                    i += 4
                    coefB1 = BitConverter.ToSingle(fileVector, i)
                    i += 4
                    coefB2 = BitConverter.ToSingle(fileVector, i)
                    i += 4
                    coefA1 = BitConverter.ToSingle(fileVector, i)
                    i += 4
                    coefA2 = BitConverter.ToSingle(fileVector, i)
                    i += 4
                    ' Code to name goes through the parallel lists; an unknown code gives index
                    ' -1, whose exception fails the load.
                    filteringIndex = COMBO_CH_OUT_EQ_FILTERS(Array.IndexOf(COMBO_EQ_FILTERS_VALUES, id))

                    ' Ids are 1 to 7 by position; the band is enabled when its code is not 0 and a
                    ' coefficient band when it is 168.
                    eqTemp.Add({(j + 1).ToString, filteringIndex, filterNumber, filterGain, filterEnableQandGain, coefB0.ToString("0.00000000"), coefB1.ToString("0.00000000"), coefB2.ToString("0.00000000"), coefA1.ToString("0.00000000"), coefA2.ToString("0.00000000"), (id <> 0), (id = 168)}, (j + 1).ToString(), Nothing, Nothing)
                Next
            Else
                successfull = False
            End If
        Catch ex As Exception
            successfull = False
        Finally
            If fs IsNot Nothing Then
                fs.Close()
            End If
        End Try
        Return successfull
    End Function

    ''' <summary>
    ''' Loads the preset selected in the file grid into _eqBands and the band grid. An open cell
    ''' edit is committed first so its pending value is written before the rows are overwritten.
    ''' </summary>
    Private Sub pButtonLoad()
        Dim eqTemp As New Collection
        Dim errorInputCompatible As Boolean = False

        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then _frmEqBands.dgvShowInfo.EndEdit()

        If _frmEqFiles.dgvShowInfo.SelectedRows.Count() = 1 Then
            ' The path is rebuilt from the current folder, the shown name and the extension that
            ' the listing removed.
            Dim selectedFileToLoad As String = _eqDir + "\" +
                _frmEqFiles.dgvShowInfo.SelectedRows(0).Cells(COLS_FILES.FileName).Value.ToString() + "." + EXTENSION_FILE_EQ
            If File.Exists(selectedFileToLoad) Then
                ' OrElse tries the text format first; the binary loader runs only when that
                ' returns False.
                If fLoadEqFileOldVersion(selectedFileToLoad, eqTemp) OrElse
                   fLoadEqFileNewVersion(selectedFileToLoad, eqTemp, errorInputCompatible) Then
                    ' _eqBands is replaced only after a successful load, keyed by each band's id,
                    ' and grid rows are updated in place by id.
                    _eqBands.Clear()
                    For Each item In eqTemp
                        _eqBands.Add(item, item(0).ToString(), Nothing, Nothing)
                    Next
                    pUpdateEqBands()
                Else
                    ' The compatibility message appears only when the binary loader flagged a code
                    ' 168 band outside ChOut; every other failure gets the invalid file message.
                    If (errorInputCompatible) Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorEqParamsNoValidosEntradas, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Else
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFicheroNoValido, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    End If
                End If
            Else
                ' Reached when the listed file is no longer at the rebuilt path.
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFicheroNoExiste, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Switches the preset folder: the list, title and watcher all follow the chosen path, and
    ''' Cancel changes nothing.
    ''' </summary>
    Private Sub pButtonBrowse()
        Dim folderDlg As New FolderBrowserDialog
        folderDlg.SelectedPath = _eqDir

        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then _frmEqBands.dgvShowInfo.EndEdit()

        If folderDlg.ShowDialog = DialogResult.OK Then
            _eqDir = folderDlg.SelectedPath
            pUpdateEqFiles()
            _frmEqFiles.lblTopBarTitle.Text = My.Resources.StringResources.PresetsEqDisponibles + " - " + _eqDir
            ' Setting Path while events are enabled makes the watcher follow the new folder.
            fswEqFolderWatcher.Path = _eqDir
        End If
        folderDlg.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the text preset read by fLoadEqFileOldVersion: one line per row as freq|Q times 100
    ''' rounded to an integer|gain, skipping rows with an empty freq. Example: freq 1000, Q 0.71,
    ''' gain -3 gives '1000|71|-3'.
    ''' </summary>
    Private Sub pButtonSaveAs()
        Dim stream As StreamWriter = Nothing
        Dim saveDialog As New SaveFileDialog
        saveDialog.DefaultExt = EXTENSION_FILE_EQ
        saveDialog.AddExtension = True
        saveDialog.Filter = My.Resources.StringResources.ArchivosDeEcualización + " | *." + EXTENSION_FILE_EQ
        saveDialog.FilterIndex = 1
        saveDialog.RestoreDirectory = True
        saveDialog.InitialDirectory = _eqDir
        saveDialog.OverwritePrompt = True

        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then _frmEqBands.dgvShowInfo.EndEdit()

        If saveDialog.ShowDialog = DialogResult.OK Then
            ' The old file is deleted first because the writer opens in append mode.
            If File.Exists(saveDialog.FileName) Then File.Delete(saveDialog.FileName)
            stream = New StreamWriter(saveDialog.FileName, True)
            If stream IsNot Nothing Then
                Dim line As String = String.Empty
                For Each row As DataGridViewRow In _frmEqBands.dgvShowInfo.Rows
                    If row.Cells(COLS_EQ.Freq).Value IsNot Nothing Then
                        line = row.Cells(COLS_EQ.Freq).Value.ToString() + "|" +
                               CInt(row.Cells(COLS_EQ.Q).Value * 100).ToString() + "|" +
                               row.Cells(COLS_EQ.Gain).Value.ToString
                        stream.WriteLine(line)
                        stream.Flush()
                    End If
                Next
            End If
        End If
        saveDialog.Dispose()
        ' Refreshes the list directly as well as through the watcher.
        pUpdateEqFiles()
    End Sub

    ''' <summary>
    ''' Writes the binary preset read by fLoadEqFileNewVersion, one 31-byte record per grid row in
    ''' the loader's field order, then refreshes the list.
    ''' </summary>
    Private Sub pButtonSaveAs2()
        Dim cursor As UShort = 0
        ' The array holds 218 bytes, so with 7 rows the file ends with one zero byte past the 217
        ' the loader reads; fewer rows leave zero-filled records, and an 8th row overruns the
        ' array into the error path.
        Dim eqArray(217) As Byte
        Dim saveDialog As New SaveFileDialog
        Dim errSaving As Boolean = False

        saveDialog.DefaultExt = EXTENSION_FILE_EQ
        saveDialog.AddExtension = True
        saveDialog.Filter = My.Resources.StringResources.ArchivosDeEcualización + " | *." + EXTENSION_FILE_EQ
        saveDialog.FilterIndex = 1
        saveDialog.RestoreDirectory = True
        saveDialog.InitialDirectory = _eqDir
        saveDialog.OverwritePrompt = True

        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then _frmEqBands.dgvShowInfo.EndEdit()

        If saveDialog.ShowDialog = DialogResult.OK Then
            Try
                cursor = 0
                For Each row As DataGridViewRow In _frmEqBands.dgvShowInfo.Rows
                    ' The filter name maps to its code through the parallel lists, and only the
                    ' first byte of the converted value is copied.
                    Array.Copy(BitConverter.GetBytes(COMBO_EQ_FILTERS_VALUES(Array.IndexOf(COMBO_CH_OUT_EQ_FILTERS, row.Cells(COLS_EQ.FilterType).Value))), 0, eqArray, cursor, 1)
                    cursor += 1
                    Array.Copy(BitConverter.GetBytes(CUInt(row.Cells(COLS_EQ.Freq).Value)), 0, eqArray, cursor, 4)
                    cursor += 4
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.Q).Value)), 0, eqArray, cursor, 4)
                    cursor += 4
                    Array.Copy(BitConverter.GetBytes(CShort(row.Cells(COLS_EQ.Gain).Value)), 0, eqArray, cursor, 2)
                    cursor += 2
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.b0).Value)), 0, eqArray, cursor, 4)
                    cursor += 4
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.b1).Value)), 0, eqArray, cursor, 4)
                    cursor += 4
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.b2).Value)), 0, eqArray, cursor, 4)
                    cursor += 4
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.a1).Value)), 0, eqArray, cursor, 4)
                    cursor += 4
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.a2).Value)), 0, eqArray, cursor, 4)
                    cursor += 4
                Next
                ' The existing file is removed before the new bytes are written.
                If File.Exists(saveDialog.FileName) Then File.Delete(saveDialog.FileName)
                File.WriteAllBytes(saveDialog.FileName, eqArray)
                pUpdateEqFiles()
            Catch ex As Exception
                ' The error dialog receives a single fixed state entry.
                Dim errorInfo As New Collection From {{"state", CStr(69015)}}
                pShowErrorDialog(errorInfo, "")
                errorInfo.Clear()
                errSaving = True
            End Try
            If (errSaving) Then
                Try
                    ' After a failure, any file at the chosen path is deleted; errors from
                    ' deleting are ignored.
                    If File.Exists(saveDialog.FileName) Then File.Delete(saveDialog.FileName)
                Catch ex As Exception
                End Try
            End If
            ReDim eqArray(-1)
            eqArray = Nothing
        End If
        saveDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Collects every row into a 10-slot array keyed by id and hands the collection to
    ''' clsNEOcGUI.raiseSetChEqBands. The slot order is id, freq, Q, gain, filter, b0, b1, b2, a1,
    ''' a2, unlike the 12-slot order used for loading, and the enabled and coefficient tags are not
    ''' sent. Hidden and locked values are sent as they stand.
    ''' </summary>
    Private Sub pRaiseEditZoneApply()
        ' Raise event
        Dim eqTemp As New Collection

        ' Commits an open edit so the value being typed is included.
        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then _frmEqBands.dgvShowInfo.EndEdit()

        For Each row As DataGridViewRow In _frmEqBands.dgvShowInfo.Rows
            eqTemp.Add({row.Cells(COLS_EQ.Id).Value,
                        row.Cells(COLS_EQ.Freq).Value,
                        row.Cells(COLS_EQ.Q).Value,
                        row.Cells(COLS_EQ.Gain).Value,
                        row.Cells(COLS_EQ.FilterType).Value,
                        row.Cells(COLS_EQ.b0).Value,
                        row.Cells(COLS_EQ.b1).Value,
                        row.Cells(COLS_EQ.b2).Value,
                        row.Cells(COLS_EQ.a1).Value,
                        row.Cells(COLS_EQ.a2).Value},
                        row.Cells(COLS_EQ.Id).Value, Nothing, Nothing)
        Next

        clsNEOcGUI.raiseSetChEqBands(_id, _type, eqTemp)
    End Sub

End Class

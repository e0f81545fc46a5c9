' Builds and runs a modal equalizer editor for one input or output channel: the top grid holds the
' channel's bands and the bottom grid lists preset files in a watched folder. The constructor
' builds the window, asks clsNEOcGUI for the current bands into _eqBands and renders them through
' pUpdateEqBands, which passes each band through pAddEqBandEntry and pUpdateRowEditControls.
' Presets load by trying the pipe-separated text reader first and the fixed 217-byte binary reader
' second, and pButtonSaveAs2 writes the binary layout. Apply sends the grid back through
' clsNEOcGUI, and closing the window disposes the watcher, the controls and the window.
Imports System.IO

Partial Public Class clsFormEqEditor
    Implements IDisposable


#Region "Types"


    'EQ Bands Columns
    Friend Enum COLS_EQ
        ''' <summary>
        ''' Column positions in the bands grid. Each value must match the order in which the
        ''' constructor adds its column, because cells are read by these numbers and
        ''' pCellValueChanged also uses 0 and 1 directly.
        ''' </summary>
        Id = 0
        FilterType = 1
        Freq = 2
        Q = 3
        Gain = 4
        ''' <summary>
        ''' The five coefficient columns are shown only for output channels. They are editable only
        ''' while the row is in coefficient mode.
        ''' </summary>
        b0 = 5
        b1 = 6
        b2 = 7
        a1 = 8
        a2 = 9
    End Enum

    'EQ Files Columns
    Friend Enum COLS_FILES
        ''' <summary>
        ''' Column positions in the preset file grid. FileName holds the name without extension, and
        ''' pButtonLoad rebuilds it into a full path.
        ''' </summary>
        FileId = 0
        FileName = 1
        FileDate = 2
    End Enum


#End Region 'Types


#Region "Attributes"

    ''' <summary>
    ''' The top panel hosts the bands grid and the bottom panel the file list. The constructor
    ''' replaces this instance with a new one.
    ''' </summary>
    Private _scContainer As SplitContainer = New SplitContainer

    ''' <summary>
    ''' Folder whose presets are listed and watched. It starts at the default path, changes when the
    ''' user browses, and is used as a path string everywhere.
    ''' </summary>
    Private _eqDir As Object = mdlProjectManagement.DEFAULT_EQ_FILES_FULLPATH

#End Region 'Attributes


#Region "Constructors"
    ''' <summary>
    ''' Builds the whole window for channel id of the given kind. _type decides which filter list,
    ''' which cells and which columns the bands grid uses, so it is set before anything below reads
    ''' it.
    ''' </summary>
    Public Sub New(id As String, type As clsFormZoneList.ItemTypeToShow)
        MyBase.New()
        _id = id
        _type = type

        '/// Window
        'Create window
        _frmWindow = New frmWindowTemplate

        'Hide minimize and maximize buttons
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()

        'Set size and name
        _frmWindow.MinimumSize = New Size(New Point(800, 600))
        _frmWindow.lblWindowTitle.Text = mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.EditorDeEcualización

        '/// TopBar ToolStrip: Apply
        'Apply Button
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
            ' Apply pushes the grid contents to the channel without closing the window.
            AddHandler .Click, AddressOf pRaiseEditZoneApply
        End With

        'Add buttons to toolstrip
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)

        '/// Container
        _scContainer = New SplitContainer
        _scContainer.Dock = DockStyle.Fill
        _scContainer.Orientation = Orientation.Horizontal
        _scContainer.SplitterWidth = 5
        _scContainer.BackColor = Color.FromArgb(224, 224, 224)
        _frmWindow.pnlContent.Controls.Add(_scContainer)
        ' This is set after the container is docked into the content panel, so the half height
        ' comes from its docked size.
        _scContainer.SplitterDistance = _scContainer.Height / 2
        ' The two minimum sizes keep each grid at least 100 pixels tall while the splitter is
        ' dragged.
        _scContainer.Panel1MinSize = 100
        _scContainer.Panel2MinSize = 100
        _scContainer.BorderStyle = BorderStyle.None


        '/// EqBands

        'Create template
        _frmEqBands = New clsFrmDatagridTemplate
        ' TopLevel False lets the template form be hosted as a child control inside the split
        ' panel.
        _frmEqBands.TopLevel = False
        _frmEqBands.Dock = DockStyle.Fill
        _frmEqBands.pnlTopBar.Height = 25
        _frmEqBands.pnlTopBar.Show()
        _frmEqBands.tsToolBar.Show() 'Mostrar botons
        _frmEqBands.Show()
        _scContainer.Panel1.Controls.Add(_frmEqBands)

        '/// Custom ToolStrip


        'Save as button
        _btnSaveAs = New ToolStripButton
        With _btnSaveAs
            .Image = My.Resources.saveAsIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 125
            .Height = 20
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.GuardarComo & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            ' Save As writes the binary preset layout through pButtonSaveAs2.
            AddHandler .Click, AddressOf pButtonSaveAs2
        End With


        'Add buttons to toolstrip
        _frmEqBands.tsToolBar.Items.Add(_btnSaveAs)


        '/// EqFiles

        'Create template
        _frmEqFiles = New clsFrmDatagridTemplate
        _frmEqFiles.TopLevel = False
        _frmEqFiles.Dock = DockStyle.Fill
        _frmEqFiles.tsToolBar.Show()
        _frmEqFiles.Show()
        _scContainer.Panel2.Controls.Add(_frmEqFiles)

        '/// Custom ToolStrip

        'Load button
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
            ' Load reads the preset selected in the file grid into the bands grid.
            AddHandler .Click, AddressOf pButtonLoad
        End With

        'Add button to toolstrip
        _frmEqFiles.tsToolBar.Items.Add(_btnLoad)

        'Browse button
        _btnBrowse = New ToolStripButton
        With _btnBrowse
            .Image = My.Resources.viewIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = 20
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Explorar & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            ' Browse switches the folder that is listed and watched.
            AddHandler .Click, AddressOf pButtonBrowse
        End With

        'Add button to toolstrip
        _frmEqFiles.tsToolBar.Items.Add(_btnBrowse)

        '/// Datagrid: EqBands
        With _frmEqBands.dgvShowInfo
            'Properties
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            ' EditOnKeystroke, together with the double-click handler, lets a cell be edited
            ' either by typing or by double clicking.
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = False

            'Id
            .Columns.Add(COLS_EQ.Id, My.Resources.StringResources.Id)
            With .Columns(COLS_EQ.Id)
                .MinimumWidth = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = True
                ' The Id column is hidden, but its Value keys each row and its Tag carries the
                ' band's enabled flag.
                .Visible = False
            End With

            'Type
            .Columns.Add(COLS_EQ.FilterType, My.Resources.StringResources.EqFilter)
            With .Columns(COLS_EQ.FilterType)
                .MinimumWidth = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.NotSortable
                ' The Tag of this column's cells carries the coefficient-mode flag that
                ' pUpdateRowEditControls reads.
                .ReadOnly = False
            End With

            'Freq
            .Columns.Add(COLS_EQ.Freq, My.Resources.StringResources.Freq)
            With .Columns(COLS_EQ.Freq)
                .MinimumWidth = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
            End With

            'Q
            .Columns.Add(COLS_EQ.Q, My.Resources.StringResources.Q)
            With .Columns(COLS_EQ.Q)
                .MinimumWidth = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
            End With

            'Gain
            .Columns.Add(COLS_EQ.Gain, My.Resources.StringResources.Gain)
            With .Columns(COLS_EQ.Gain)
                .MinimumWidth = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
            End With

            'b0
            .Columns.Add(COLS_EQ.b0, My.Resources.StringResources.EqFilterIIRCoefficientB0)
            With .Columns(COLS_EQ.b0)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                ' Coefficient columns are visible only in an output-channel editor. Input rows
                ' keep the plain cells made by CreateCells here.
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With

            'b1
            .Columns.Add(COLS_EQ.b1, My.Resources.StringResources.EqFilterIIRCoefficientB1)
            With .Columns(COLS_EQ.b1)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With

            'b2
            .Columns.Add(COLS_EQ.b2, My.Resources.StringResources.EqFilterIIRCoefficientB2)
            With .Columns(COLS_EQ.b2)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With

            'a1
            .Columns.Add(COLS_EQ.a1, My.Resources.StringResources.EqFilterIIRCoefficientA1)
            With .Columns(COLS_EQ.a1)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With

            'a2
            .Columns.Add(COLS_EQ.a2, My.Resources.StringResources.EqFilterIIRCoefficientA2)
            With .Columns(COLS_EQ.a2)
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = False
                .Visible = (_type = clsFormZoneList.ItemTypeToShow.ChOut)
            End With

            'Events
            AddHandler .CellDoubleClick, AddressOf pEditCell 'Open editor when double click
            ' CellValueChanged acts only on filter changes. It updates the flags and the read-only
            ' states and, in coefficient mode, fills in the coefficients.
            AddHandler .CellValueChanged, AddressOf pCellValueChanged
            AddHandler .CellBeginEdit, AddressOf pCellBeginEdit 'To remove the KeyPreview property
            AddHandler .CellEndEdit, AddressOf pCellEndEdit   'To put the KeyPreview property to True
        End With

        '/// Datagrid: EqFiles
        With _frmEqFiles.dgvShowInfo
            'Properties
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            ' The file list is read-only and serves only as the picker for pButtonLoad.
            .ReadOnly = True

            'Id
            .Columns.Add(COLS_FILES.FileId, My.Resources.StringResources.Id)
            With .Columns(COLS_FILES.FileId)
                .MinimumWidth = 50
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            'Name
            .Columns.Add(COLS_FILES.FileName, My.Resources.StringResources.Nombre)
            With .Columns(COLS_FILES.FileName)
                .MinimumWidth = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            'Date
            .Columns.Add(COLS_FILES.FileDate, My.Resources.StringResources.Fecha)
            With .Columns(COLS_FILES.FileDate)
                .MinimumWidth = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

        End With


        'Set title
        _frmEqBands.lblTopBarTitle.Text = My.Resources.StringResources.Ecualizador + " - "
        ' Only ChIn and ChOut add a channel kind to the title. Any other kind leaves just the
        ' equalizer name followed by the id.
        Select Case _type
            Case clsFormZoneList.ItemTypeToShow.ChIn
                _frmEqBands.lblTopBarTitle.Text &= My.Resources.StringResources.EntradaDeAudio
            Case clsFormZoneList.ItemTypeToShow.ChOut
                _frmEqBands.lblTopBarTitle.Text &= My.Resources.StringResources.SalidaDeAmplificación
        End Select
        _frmEqBands.lblTopBarTitle.Text &= " #" & _id

        '/// Update eqBands
        _eqBands = New Collection
        ' The request hands _eqBands to clsNEOcGUI, and pUpdateEqBands then renders whatever the
        ' collection holds. The grid therefore starts with the channel's current bands.
        clsNEOcGUI.raiseRequestChEqBands(_id, _type, _eqBands)
        pUpdateEqBands()


        '/// Update EqFiles list
        'Watchers
        Me.fswEqFolderWatcher = New FileSystemWatcher
        'Set Folder
        _eqDir = mdlProjectManagement.DEFAULT_EQ_FILES_FULLPATH
        ' CreateDirectory does nothing when the folder already exists, so the watcher path set
        ' below is valid on first use.
        System.IO.Directory.CreateDirectory(_eqDir)

        _frmEqFiles.lblTopBarTitle.Text = My.Resources.StringResources.PresetsEqDisponibles + " - " + _eqDir

        'Watch changes in folder
        fswEqFolderWatcher.Path = _eqDir
        'Watcher work when folder name changed, file added/deleted/renamed or attributes change.
        fswEqFolderWatcher.NotifyFilter = IO.NotifyFilters.DirectoryName
        ' LastWrite and Size are not in the filter. Refreshes therefore come from names appearing,
        ' vanishing or being renamed, and from attribute changes.
        fswEqFolderWatcher.NotifyFilter = fswEqFolderWatcher.NotifyFilter Or IO.NotifyFilters.FileName
        fswEqFolderWatcher.NotifyFilter = fswEqFolderWatcher.NotifyFilter Or IO.NotifyFilters.Attributes

        'Add watcher time events
        AddHandler fswEqFolderWatcher.Changed, AddressOf pUpdateEqFiles
        ' FileSystemWatcher raises these events on a thread-pool thread, because no
        ' SynchronizingObject is set.
        AddHandler fswEqFolderWatcher.Created, AddressOf pUpdateEqFiles
        AddHandler fswEqFolderWatcher.Deleted, AddressOf pUpdateEqFiles
        AddHandler fswEqFolderWatcher.Renamed, AddressOf pUpdateEqFiles
        ' Raising starts only after the path and the filters are in place.
        fswEqFolderWatcher.EnableRaisingEvents = True

        'Update
        pUpdateEqFiles()

        'Add handlers (always latest line)
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose
    End Sub


#End Region 'Constructors


#Region "Destroctor"
    ''' <summary>
    ''' This is the public entry point, which pWindowClose reaches from FormClosed. SuppressFinalize
    ''' skips finalization because the cleanup has already run.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Teardown runs once, guarded by _disposed. The watcher stops raising events before it is
    ''' disposed, so no folder event refreshes a grid that is being torn down.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                'Dispose managed objects
                If fswEqFolderWatcher IsNot Nothing Then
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

                    ' Close runs before Dispose so the window goes through its normal close path.
                    ' When teardown started from FormClosed, the window is already closing.
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        ' _disposed is set on every call, including when disposing is False, so any later Dispose
        ' call does nothing.
        Me._disposed = True
    End Sub
#End Region 'Destroctor

#Region "Methods"
    ''' <summary>
    ''' Returns the window's Visible flag. The function has no declared return type, so callers
    ''' receive the flag as an Object.
    ''' </summary>
    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible
    End Function

    ''' <summary>
    ''' ShowDialog blocks the caller until the window closes, with the main form as its owner.
    ''' </summary>
    Public Sub pShow() 'Call from clsNEOcGUI
        'Show
        Me._frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    ''' <summary>
    ''' This is the FormClosed handler, so closing the window always disposes the editor. A closed
    ''' editor cannot be shown again.
    ''' </summary>
    Public Sub pWindowClose() 'Dispose method
        Me.Dispose()
    End Sub

    'EqBands
    Private Sub pUpdateEqBands()
        ' Each entry is a 12-item array: id, filter text, freq, Q, gain, b0, b1, b2, a1, a2,
        ' enabled flag, coefficient-mode flag. This is the layout both loaders build. Both
        ' branches make the same call, and any other _type adds no rows.
        For Each eqBand As Array In _eqBands
            If _type = clsFormZoneList.ItemTypeToShow.ChIn Then
                pAddEqBandEntry(CStr(eqBand(0)), CStr(eqBand(1)), CStr(eqBand(2)), CStr(eqBand(3)), CStr(eqBand(4)), CStr(eqBand(5)), CStr(eqBand(6)), CStr(eqBand(7)), CStr(eqBand(8)), CStr(eqBand(9)), CBool(eqBand(10)), CBool(eqBand(11)))
            ElseIf _type = clsFormZoneList.ItemTypeToShow.ChOut Then
                pAddEqBandEntry(CStr(eqBand(0)), CStr(eqBand(1)), CStr(eqBand(2)), CStr(eqBand(3)), CStr(eqBand(4)), CStr(eqBand(5)), CStr(eqBand(6)), CStr(eqBand(7)), CStr(eqBand(8)), CStr(eqBand(9)), CBool(eqBand(10)), CBool(eqBand(11)))
            End If
        Next eqBand
    End Sub

    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        ' RowIndex -1 is the header row, which has no cell to edit.
        If e.RowIndex <> -1 Then
            'Begin edit
            _frmEqBands.dgvShowInfo.BeginEdit(True)
        End If
    End Sub


    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        ' Column 1 is FilterType. Its text before the edit is kept so that pCellValueChanged can
        ' compute coefficients from the filter the user is leaving.
        If e.ColumnIndex = 1 Then _prevFilterValue = _frmEqBands.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
        ' With KeyPreview off, keystrokes go to the cell editor without the window's key handling
        ' seeing them first. pCellEndEdit turns it back on.
        _frmWindow.KeyPreview = False
    End Sub
    Private Sub pCellEndEdit()
        _frmWindow.KeyPreview = True
    End Sub

    Private Sub pCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If e.ColumnIndex = 1 Then
            ' The Id Tag becomes the enabled flag: any filter other than None enables the band.
            _frmEqBands.dgvShowInfo(0, e.RowIndex).Tag = _frmEqBands.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value <> My.Resources.StringResources.EqFilterNone 'Activate or deactivate the row
            ' The FilterType Tag becomes the coefficient-mode flag, which swaps which cells in the
            ' row are editable.
            _frmEqBands.dgvShowInfo(1, e.RowIndex).Tag = _frmEqBands.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value = My.Resources.StringResources.EqFilterIIRCoefficient 'enable or disable the coefficient cells
            Dim row As DataGridViewRow = _frmEqBands.dgvShowInfo.Rows(e.RowIndex)
            ' Both Tags are written before this call because it reads them to set the read-only
            ' states and the hidden text.
            pUpdateRowEditControls(row) 'Update enable/disable controls


            'If it is an IIR coefficient, calculate the coefficients from the previous filter
            If _frmEqBands.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value = My.Resources.StringResources.EqFilterIIRCoefficient Then
                Dim filter() As Single = {0, 0, 0, 0, 0}
                Dim filterIndex As Integer
                ' The previous text is looked up in the output filter list, and its code is taken
                ' from COMBO_EQ_FILTERS_VALUES at the same position.
                filterIndex = Array.IndexOf(COMBO_CH_OUT_EQ_FILTERS, _prevFilterValue)

                ' IndexOf returns -1 when the stored text is not in the list. Position 0 is used
                ' in that case, so the lookup below stays in range.
                If filterIndex < 0 Then filterIndex = 0 'Crash prevent
                ' The coefficient cells change only when the call returns True. On False they keep
                ' their old values.
                If MELDAREL.Device.NEO240EN.foSetCoefEq(COMBO_EQ_FILTERS_VALUES(filterIndex), CUInt(_frmEqBands.dgvShowInfo(COLS_EQ.Freq, e.RowIndex).Value), 0, CShort(_frmEqBands.dgvShowInfo(COLS_EQ.Gain, e.RowIndex).Value), CSng(_frmEqBands.dgvShowInfo(COLS_EQ.Q, e.RowIndex).Value), filter) Then
                    'Actualizar coef
                    _frmEqBands.dgvShowInfo(COLS_EQ.b0, e.RowIndex).Value = filter(0)
                    _frmEqBands.dgvShowInfo(COLS_EQ.b1, e.RowIndex).Value = filter(1)
                    _frmEqBands.dgvShowInfo(COLS_EQ.b2, e.RowIndex).Value = filter(2)
                    _frmEqBands.dgvShowInfo(COLS_EQ.a1, e.RowIndex).Value = filter(3)
                    _frmEqBands.dgvShowInfo(COLS_EQ.a2, e.RowIndex).Value = filter(4)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts or refreshes one band row. A row whose Id cell already equals id is reused, so
    ''' reloading the same ids updates rows in place instead of adding duplicates.
    ''' </summary>
    Private Sub pAddEqBandEntry(id As String, filter As String, freq As String, q As String, gain As String, b0 As String, b1 As String, b2 As String, a1 As String, a2 As String, enable As Boolean, coef As Boolean)
        Dim row As New DataGridViewRow
        Dim isNewRow As Boolean = True

        'Check if row id is on dgv
        For Each existRow As DataGridViewRow In _frmEqBands.dgvShowInfo.Rows
            ' Value is an Object, so this comparison with the string id is late bound.
            If existRow.Cells(COLS_EQ.Id).Value = id Then
                row = existRow
                isNewRow = False
                Exit For
            End If
        Next existRow

        'Create row
        If isNewRow Then
            row = New DataGridViewRow
            ' CreateCells gives the row one plain cell per grid column. The cells replaced below
            ' get editor cells instead.
            row.CreateCells(_frmEqBands.dgvShowInfo)
            If _type = clsFormZoneList.ItemTypeToShow.ChIn Then
                ' Input and output editors offer different filter lists, so the combo cell takes
                ' the list that matches _type.
                row.Cells(COLS_EQ.FilterType) = New clsCustomComboBoxDGVCell(COMBO_CH_IN_EQ_FILTERS, 0)
            ElseIf _type = clsFormZoneList.ItemTypeToShow.ChOut Then
                row.Cells(COLS_EQ.FilterType) = New clsCustomComboBoxDGVCell(COMBO_CH_OUT_EQ_FILTERS, 0)
            End If

            ' Freq, Q and Gain get numeric editor cells whose arguments set their limits and unit.
            ' The coefficient cells get them only for output channels.
            row.Cells(COLS_EQ.Freq) = New NumericUpDownCell(3, 20000, 0, 1, 0, My.Resources.StringResources.Hz)
            row.Cells(COLS_EQ.Q) = New NumericUpDownCell(0.01, 16, 2, 0.01, 0, "")
            row.Cells(COLS_EQ.Gain) = New NumericUpDownCell(-10, 10, 0, 1, 0, My.Resources.StringResources.DecibeliosAbr)
            If _type = clsFormZoneList.ItemTypeToShow.ChOut Then 'Only for channel out
                row.Cells(COLS_EQ.b0) = New NumericUpDownCell(-16, 16, 8, 0.00000001, 0, "")
                row.Cells(COLS_EQ.b1) = New NumericUpDownCell(-16, 16, 8, 0.00000001, 0, "")
                row.Cells(COLS_EQ.b2) = New NumericUpDownCell(-16, 16, 8, 0.00000001, 0, "")
                row.Cells(COLS_EQ.a1) = New NumericUpDownCell(-16, 16, 8, 0.00000001, 0, "")
                row.Cells(COLS_EQ.a2) = New NumericUpDownCell(-16, 16, 8, 0.00000001, 0, "")
            End If
        End If

        'Load values
        With row
            ' Values are stored as given. The Tags carry the enabled and coefficient-mode flags
            ' that pUpdateRowEditControls reads.
            .Cells(COLS_EQ.Id).Value = id
            .Cells(COLS_EQ.Id).Tag = enable 'Enable/Disable row
            .Cells(COLS_EQ.FilterType).Value = filter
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

        ' The row joins the grid only when it is new. Its edit controls are updated after the Tags
        ' are set because they depend on them.
        If isNewRow Then _frmEqBands.dgvShowInfoRowsAdd(row)
        pUpdateRowEditControls(row)
    End Sub

    ''' <summary>
    ''' Sets each cell's read-only state and text color from the two Tag flags and the filter text.
    ''' A disabled row locks everything. Coefficient mode locks Freq, Gain and Q and unlocks b0 to
    ''' a2, and parametric mode does the reverse. For example, an enabled Butterworth low-pass
    ''' outside coefficient mode leaves Freq editable but locks Gain and Q.
    ''' </summary>
    Private Sub pUpdateRowEditControls(ByRef row As DataGridViewRow)
        Try
            ' Gain is locked for the four low-pass and high-pass filter texts.
            Dim gainISRO As Boolean = row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterLowPass Or row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterHighPass Or row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterLowPassButterworth Or row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterHighPassButterworth 'Gain ReadOnly
            ' Q is locked only for the two Butterworth texts.
            Dim qISRO As Boolean = row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterLowPassButterworth Or row.Cells(COLS_EQ.FilterType).Value = My.Resources.StringResources.EqFilterHighPassButterworth

            ' The Tags are Objects, so Not and Or are resolved at run time and act on them as
            ' Booleans.
            row.Cells(COLS_EQ.Freq).ReadOnly = Not row.Cells(COLS_EQ.Id).Tag Or row.Cells(COLS_EQ.FilterType).Tag
            row.Cells(COLS_EQ.Gain).ReadOnly = Not row.Cells(COLS_EQ.Id).Tag Or row.Cells(COLS_EQ.FilterType).Tag Or gainISRO
            row.Cells(COLS_EQ.Q).ReadOnly = Not row.Cells(COLS_EQ.Id).Tag Or row.Cells(COLS_EQ.FilterType).Tag Or qISRO

            row.Cells(COLS_EQ.b0).ReadOnly = Not row.Cells(COLS_EQ.Id).Tag Or Not row.Cells(COLS_EQ.FilterType).Tag
            row.Cells(COLS_EQ.b1).ReadOnly = Not row.Cells(COLS_EQ.Id).Tag Or Not row.Cells(COLS_EQ.FilterType).Tag
            row.Cells(COLS_EQ.b2).ReadOnly = Not row.Cells(COLS_EQ.Id).Tag Or Not row.Cells(COLS_EQ.FilterType).Tag
            row.Cells(COLS_EQ.a1).ReadOnly = Not row.Cells(COLS_EQ.Id).Tag Or Not row.Cells(COLS_EQ.FilterType).Tag
            row.Cells(COLS_EQ.a2).ReadOnly = Not row.Cells(COLS_EQ.Id).Tag Or Not row.Cells(COLS_EQ.FilterType).Tag

            ' Read-only cells get transparent text, so their values stay stored but are not shown.
            If row.Cells(COLS_EQ.Freq).ReadOnly Then
                row.Cells(COLS_EQ.Freq).Style.ForeColor = Color.Transparent
            Else
                row.Cells(COLS_EQ.Freq).Style.ForeColor = Color.Black
            End If

            If row.Cells(COLS_EQ.Gain).ReadOnly Then
                row.Cells(COLS_EQ.Gain).Style.ForeColor = Color.Transparent
            Else
                row.Cells(COLS_EQ.Gain).Style.ForeColor = Color.Black
            End If

            If row.Cells(COLS_EQ.Q).ReadOnly Then
                row.Cells(COLS_EQ.Q).Style.ForeColor = Color.Transparent
            Else
                row.Cells(COLS_EQ.Q).Style.ForeColor = Color.Black
            End If


            If row.Cells(COLS_EQ.b0).ReadOnly Then
                row.Cells(COLS_EQ.b0).Style.ForeColor = Color.Transparent
            Else
                row.Cells(COLS_EQ.b0).Style.ForeColor = Color.Black
            End If

            If row.Cells(COLS_EQ.b1).ReadOnly Then
                row.Cells(COLS_EQ.b1).Style.ForeColor = Color.Transparent
            Else
                row.Cells(COLS_EQ.b1).Style.ForeColor = Color.Black
            End If

            If row.Cells(COLS_EQ.b2).ReadOnly Then
                row.Cells(COLS_EQ.b2).Style.ForeColor = Color.Transparent
            Else
                row.Cells(COLS_EQ.b2).Style.ForeColor = Color.Black
            End If

            If row.Cells(COLS_EQ.a1).ReadOnly Then
                row.Cells(COLS_EQ.a1).Style.ForeColor = Color.Transparent
            Else
                row.Cells(COLS_EQ.a1).Style.ForeColor = Color.Black
            End If

            If row.Cells(COLS_EQ.a2).ReadOnly Then
                row.Cells(COLS_EQ.a2).Style.ForeColor = Color.Transparent
            Else
                row.Cells(COLS_EQ.a2).Style.ForeColor = Color.Black
            End If

        Catch ex As Exception

        End Try
    End Sub

    'Save/Load EqFiles
    Private Function fLoadEqFileOldVersion(filepath As String, ByRef eqTemp As Collection) As Boolean
        ' Reads the text preset layout: exactly seven lines of freq|Q*100|gain. Each line is
        ' range-checked and turned into coefficients for the fixed filter code 160. Success needs
        ' seven valid lines followed by end of file, and any bad line stops the loop with a False
        ' result. eqTemp is created or cleared first, so after a failure it may hold the bands
        ' read so far.
        Dim eqFilterFile As StreamReader = Nothing
        Dim line As String
        ' Byte counter starting at 1. It is each band's id and reaches 8 after seven good lines.
        Dim index As Byte = 1
        Dim exit_loop As Boolean = False
        Dim fileIsOK As Boolean = False


        Try
            eqFilterFile = New StreamReader(filepath)
            If eqTemp Is Nothing Then
                eqTemp = New Collection 'itself
            Else
                eqTemp.Clear() 'Clear collection
            End If

            Do
                line = eqFilterFile.ReadLine
                Dim dataLine As String() = Nothing
                Dim pointIndex As Integer

                If line Is Nothing Then
                    ' End of file counts as success only after exactly seven lines; more or fewer
                    ' lines return False.
                    If index = 8 Then
                        fileIsOK = True
                    End If
                    Exit Do
                End If

                dataLine = line.Split("|")

                ' A line must split into 3 or 9 fields, and only the first three are read in
                ' either case.
                If Not dataLine.Length = 3 And Not dataLine.Length = 9 Then
                    Exit Do
                End If

                'Parse: Convert gain and frequency values
                pointIndex = dataLine(1).IndexOfAny(".,")
                If pointIndex > 0 Then
                    'Eliminar decimales
                    dataLine(1) = dataLine(1).Remove(pointIndex)
                End If

                Try
                    Dim freqtmp As UInteger = Convert.ToUInt32(dataLine(0))
                    Dim qtmp As Single = Convert.ToSingle(dataLine(1)) / 100
                    Dim gaintmp As Short = Convert.ToInt16(dataLine(2))
                    Dim coef() As Single = {0, 0, 0, 0, 0}
                    ' The limits are frequency up to 24000, Q from 0 to 16 and gain from -10 to
                    ' 10. Any value outside them ends the read.
                    If freqtmp < 0 Or freqtmp > 24000 Then Exit Do
                    If qtmp < 0.0F Or qtmp > 16 Then Exit Do
                    If gaintmp < -10 Or gaintmp > 10 Then Exit Do
                    ' Coefficients come from the device routine for code 160, and a False result
                    ' from it also ends the read.
                    If Not MELDAREL.Device.NEO240EN.foSetCoefEq(CByte(160), freqtmp, 0, gaintmp, qtmp, coef) Then Exit Do

                    ' The band is stored in the 12-item layout, with the filter text found through
                    ' code 160, enabled True and coefficient mode False, keyed by its id.
                    eqTemp.Add({index.ToString, COMBO_CH_OUT_EQ_FILTERS(Array.IndexOf(COMBO_EQ_FILTERS_VALUES, CByte(160))), freqtmp, qtmp, gaintmp, coef(0), coef(1), coef(2), coef(3), coef(4), True, False}, index.ToString)
                Catch ex As OverflowException
                    ' Values that are not numbers, or that do not fit their types, end the read
                    ' the same way a range failure does.
                    Exit Do
                Catch ex As FormatException
                    Exit Do
                End Try
                index += 1
            Loop Until exit_loop
        Catch ex As Exception
            ' Any other failure, such as a path that cannot be opened, makes the result False.
            fileIsOK = False
        Finally
            Try
                ' Close has its own Try because eqFilterFile stays Nothing when opening failed.
                eqFilterFile.Close()
            Catch ex As Exception

            End Try
        End Try
        Return fileIsOK
    End Function

    Private Function fLoadEqFileNewVersion(filepath As String, ByRef eqTemp As Collection, Optional ByRef errInputCompatible As Boolean = False) As Boolean
        ' Reads the binary layout: seven 31-byte bands, each a filter code (1 byte), frequency
        ' UInt32, Q Single, gain Int16 and b0, b1, b2, a1, a2 as Singles. BitConverter reads the
        ' fields in the host's byte order, and errInputCompatible reports a band this editor kind
        ' cannot accept.
        Dim fs As FileStream = Nothing
        ' The buffer holds exactly 7 * 31 = 217 bytes.
        Dim data() As Byte = New Byte((7 * 31) - 1) {}
        Dim index As Integer = 0
        Dim size As Integer = 0
        Dim file_read As Boolean = True

        Try
            fs = File.Open(filepath, FileMode.Open, FileAccess.Read)

            ' Bytes are read one at a time. The loop stops at end of file or once 217 bytes are
            ' in, so a shorter file fails the check below and bytes past 217 are never read.
            While fs.Read(data, index, 1) > 0
                index += 1
                If index > 216 Then Exit While
            End While

            ' Only a full 217-byte read is parsed. eqTemp is touched only after this check, so a
            ' short file leaves it as it was.
            If index = (7 * 31) Then

                'Lectura OK pasar a estructuras
                If eqTemp Is Nothing Then
                    eqTemp = New Collection 'itself
                Else
                    eqTemp.Clear() 'Clear collection
                End If

                index = 0

                Dim activeband As Byte
                Dim filter As String
                Dim freq As UInteger
                Dim q As Single
                Dim gain As Short
                Dim b0, b1, b2, a1, a2 As Decimal

                For i = 0 To 6

                    'Filter type of the band
                    activeband = data(index)
                    ' Code 168 marks coefficient mode. In any editor other than ChOut it aborts
                    ' the load and sets errInputCompatible, so pButtonLoad can show the
                    ' input-specific message.
                    If _type <> clsFormZoneList.ItemTypeToShow.ChOut And activeband = 168 Then
                        'Import error
                        file_read = False
                        errInputCompatible = True
                        Exit For
                    End If
                    index += 1

                    'Freq | Q
                    freq = BitConverter.ToUInt32(data, index)
                    index += 4
                    q = BitConverter.ToSingle(data, index)
                    index += 4

                    'Gain
                    gain = BitConverter.ToInt16(data, index)
                    index += 2

                    'LBUIR coeficients
                    'b0
                    b0 = BitConverter.ToSingle(data, index)
                    index += 4
                    'b1
                    b1 = BitConverter.ToSingle(data, index)
                    index += 4
                    'b2
                    b2 = BitConverter.ToSingle(data, index)
                    index += 4
                    'a1
                    a1 = BitConverter.ToSingle(data, index)
                    index += 4
                    'a2
                    a2 = BitConverter.ToSingle(data, index)
                    index += 4

                    'Add entry
                    filter = COMBO_CH_OUT_EQ_FILTERS(Array.IndexOf(COMBO_EQ_FILTERS_VALUES, activeband))
                    ' A band is enabled for any nonzero code and is in coefficient mode for code
                    ' 168. Both flags go into the last two array slots.
                    eqTemp.Add({(i + 1).ToString, filter, freq, q, gain, b0.ToString("0.00000000"), b1.ToString("0.00000000"), b2.ToString("0.00000000"), a1.ToString("0.00000000"), a2.ToString("0.00000000"), activeband <> 0, activeband = 168}, (i + 1).ToString)
                Next i
            Else
                file_read = False
            End If

        Catch ex As Exception
            file_read = False
        Finally
            ' The stream is closed on every path, including the early size failure.
            If fs IsNot Nothing Then fs.Close()
        End Try
        Return file_read
    End Function

    'EqFiles
    Private Sub pButtonLoad()
        ' Loads the one selected preset into _eqBands and the grid. The file may be in either
        ' layout, since the text loader is tried first and the binary loader only when the text
        ' loader fails. With no single selected row nothing happens.
        Dim eqTemp As New Collection
        Dim errInputCompatible As Boolean = False

        'End cell edit
        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then
            ' Any open edit is committed first, so it is not left pending while the rows are
            ' rewritten.
            _frmEqBands.dgvShowInfo.EndEdit()
        End If

        '1st (and only)row selected
        If _frmEqFiles.dgvShowInfo.SelectedRows.Count = 1 Then

            'Check if file exists
            Dim filepath As String = _eqDir + "\" + _frmEqFiles.dgvShowInfo.SelectedRows.Item(0).Cells(COLS_FILES.FileName).Value.ToString + "." + mdlProjectManagement.EXTENSION_FILE_EQ
            ' The path is rebuilt as folder, backslash, listed name, dot and the preset extension.
            If File.Exists(filepath) Then
                ' OrElse skips the binary loader when the text loader succeeds. Both loaders
                ' receive the same eqTemp and reset it before parsing.
                If fLoadEqFileOldVersion(filepath, eqTemp) OrElse fLoadEqFileNewVersion(filepath, eqTemp, errInputCompatible) Then
                    ' _eqBands is replaced only on success, so a failed load leaves the collection
                    ' and the grid unchanged.
                    _eqBands.Clear()
                    'Update collection
                    For Each eqBand In eqTemp
                        ' Entries are keyed by their id, the first array item, which matches the
                        ' keys the loaders used.
                        _eqBands.Add(eqBand, eqBand(0).ToString)
                    Next eqBand

                    'Update datagrid
                    pUpdateEqBands()
                Else
                    'Error loading file
                    If errInputCompatible Then
                        ' errInputCompatible is set only by the binary loader's code-168 check in
                        ' a non-output editor.
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorEqParamsNoValidosEntradas, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Else
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFicheroNoValido, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    End If
                End If
            Else
                'No existe
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFicheroNoExiste, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            End If
        End If
    End Sub
    Private Sub pButtonBrowse()
        ' Lets the user pick another preset folder. On OK the list, its title and the watcher all
        ' move to that folder, while Cancel changes nothing.
        Dim FBD As New FolderBrowserDialog
        FBD.SelectedPath = _eqDir

        'End cell edit
        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then
            _frmEqBands.dgvShowInfo.EndEdit()
        End If

        If FBD.ShowDialog() = DialogResult.OK Then
            _eqDir = FBD.SelectedPath

            'Update file list
            pUpdateEqFiles()

            'Update foldername
            _frmEqFiles.lblTopBarTitle.Text = My.Resources.StringResources.PresetsEqDisponibles + " - " + _eqDir

            'Update watcher folder
            fswEqFolderWatcher.Path = _eqDir
        End If
        FBD.Dispose()
    End Sub
    Private Sub pButtonSaveAs()

        ' Writes the text layout read by fLoadEqFileOldVersion: one freq|Q*100|gain line for each
        ' row with a Freq value. For example, Freq 1000, Q 0.71 and gain -3 become 1000|71|-3.
        ' Filter type and coefficients are not written.
        Dim eqFilterFile As StreamWriter = Nothing
        Dim dialogSaveFile As New SaveFileDialog
        dialogSaveFile.DefaultExt = mdlProjectManagement.EXTENSION_FILE_EQ
        dialogSaveFile.AddExtension = True
        dialogSaveFile.Filter = My.Resources.StringResources.ArchivosDeEcualización + " | *." + mdlProjectManagement.EXTENSION_FILE_EQ
        dialogSaveFile.FilterIndex = 1
        dialogSaveFile.RestoreDirectory = True
        dialogSaveFile.InitialDirectory = _eqDir
        dialogSaveFile.OverwritePrompt = True


        'End cell edit
        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then
            _frmEqBands.dgvShowInfo.EndEdit()
        End If

        If dialogSaveFile.ShowDialog() = DialogResult.OK Then
            ' The old file is deleted first because the writer below opens in append mode.
            If File.Exists(dialogSaveFile.FileName) Then File.Delete(dialogSaveFile.FileName)
            eqFilterFile = New StreamWriter(dialogSaveFile.FileName, True)

            If Not eqFilterFile Is Nothing Then
                Dim line As String = String.Empty

                For Each row As DataGridViewRow In _frmEqBands.dgvShowInfo.Rows
                    If Not row.Cells(COLS_EQ.Freq).Value Is Nothing Then
                        'Request
                        line = row.Cells(COLS_EQ.Freq).Value.ToString + "|" + CInt(row.Cells(COLS_EQ.Q).Value * 100).ToString + "|" + row.Cells(COLS_EQ.Gain).Value.ToString
                        'Save
                        eqFilterFile.WriteLine(line)
                        ' Each line is flushed as soon as it is written.
                        eqFilterFile.Flush()
                    End If
                Next row
            End If
        End If
        'Update datagrid
        dialogSaveFile.Dispose()
        ' The file list refreshes whether the dialog was confirmed or cancelled.
        pUpdateEqFiles()
    End Sub

    Private Sub pButtonSaveAs2()
        ' Writes the binary layout read by fLoadEqFileNewVersion, one 31-byte block per grid row
        ' in grid order.
        Dim consumed As UShort = 0
        ' VB array bounds are inclusive, so this buffer is 218 bytes. Seven rows fill the first
        ' 217 and the last byte stays zero, and the loader never reads it. An eighth row would run
        ' past the buffer and go to the Catch.
        Dim data() As Byte = New Byte(7 * 31) {}
        Dim dialogSaveFile As New SaveFileDialog
        Dim escrituraCancelada As Boolean = False


        dialogSaveFile.DefaultExt = mdlProjectManagement.EXTENSION_FILE_EQ
        dialogSaveFile.AddExtension = True
        dialogSaveFile.Filter = My.Resources.StringResources.ArchivosDeEcualización + " | *." + mdlProjectManagement.EXTENSION_FILE_EQ
        dialogSaveFile.FilterIndex = 1
        dialogSaveFile.RestoreDirectory = True
        dialogSaveFile.InitialDirectory = _eqDir
        dialogSaveFile.OverwritePrompt = True


        'End cell edit
        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then
            _frmEqBands.dgvShowInfo.EndEdit()
        End If

        If dialogSaveFile.ShowDialog() = DialogResult.OK Then
            Try

                consumed = 0

                For Each row As DataGridViewRow In _frmEqBands.dgvShowInfo.Rows

                    'Set type first
                    Array.Copy(BitConverter.GetBytes(CShort(COMBO_EQ_FILTERS_VALUES(Array.IndexOf(COMBO_CH_OUT_EQ_FILTERS, row.Cells(COLS_EQ.FilterType).Value)))), 0, data, consumed, 1)

                    consumed += 1

                    'Freq | Q | Gain
                    Array.Copy(BitConverter.GetBytes(CUInt(row.Cells(COLS_EQ.Freq).Value)), 0, data, consumed, 4)
                    consumed += 4
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.Q).Value)), 0, data, consumed, 4)
                    consumed += 4
                    Array.Copy(BitConverter.GetBytes(CShort(row.Cells(COLS_EQ.Gain).Value)), 0, data, consumed, 2)
                    consumed += 2

                    'LBUIR coeficients
                    'b0
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.b0).Value)), 0, data, consumed, 4)
                    consumed += 4

                    'b1
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.b1).Value)), 0, data, consumed, 4)
                    consumed += 4

                    'b2
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.b2).Value)), 0, data, consumed, 4)
                    consumed += 4

                    'a1
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.a1).Value)), 0, data, consumed, 4)
                    consumed += 4
                    'a2
                    Array.Copy(BitConverter.GetBytes(CSng(row.Cells(COLS_EQ.a2).Value)), 0, data, consumed, 4)
                    consumed += 4
                Next row

                'Save
                If File.Exists(dialogSaveFile.FileName) Then File.Delete(dialogSaveFile.FileName)
                ' The whole file is written in one call after every row has been encoded, so a
                ' failure during encoding writes no new data.
                File.WriteAllBytes(dialogSaveFile.FileName, data)

                'Update datagrid
                pUpdateEqFiles()
            Catch ex As Exception
                Dim errParams As New Collection From {{"state", "69015"}}
                mdlMain.pShowErrorDialog(errParams, "")
                errParams.Clear()
                ' This flag triggers removal of any file at the chosen path after a failure.
                escrituraCancelada = True
            End Try
            'Borrar fichero parcial
            If escrituraCancelada Then
                Try
                    ' Errors while deleting are ignored, so the error dialog already shown is the
                    ' only report.
                    If IO.File.Exists(dialogSaveFile.FileName) Then IO.File.Delete(dialogSaveFile.FileName)
                Catch ex As Exception
                    'No error
                End Try
            End If

            'Dispose
            data = {}
            data = Nothing

        End If
        dialogSaveFile.Dispose()

    End Sub
    ''' <summary>
    ''' Sends every grid row to clsNEOcGUI keyed by Id. Each array holds id, freq, Q, gain, filter
    ''' text and b0 to a2. This order differs from the 12-item layout the loaders use, and the two
    ''' flags are not included.
    ''' </summary>
    Private Sub pRaiseEditZoneApply()
        Dim eqBands As New Collection

        'End cell edit
        If _frmEqBands.dgvShowInfo.IsCurrentCellInEditMode Then
            ' Committing the edit first makes the value being typed part of what is applied.
            _frmEqBands.dgvShowInfo.EndEdit()
        End If

        'Update collection
        For Each row As DataGridViewRow In _frmEqBands.dgvShowInfo.Rows
            eqBands.Add({row.Cells(COLS_EQ.Id).Value, row.Cells(COLS_EQ.Freq).Value, row.Cells(COLS_EQ.Q).Value, row.Cells(COLS_EQ.Gain).Value, row.Cells(COLS_EQ.FilterType).Value, row.Cells(COLS_EQ.b0).Value, row.Cells(COLS_EQ.b1).Value, row.Cells(COLS_EQ.b2).Value, row.Cells(COLS_EQ.a1).Value, row.Cells(COLS_EQ.a2).Value}, row.Cells(COLS_EQ.Id).Value)
        Next row

        'Raise event
        clsNEOcGUI.raiseSetChEqBands(_id, _type, eqBands)
    End Sub

#End Region 'Methods

#Region "Delegates"
    'The shown window populates all the files in the EQ folder
    Public Delegate Sub pUpdateEqFilesCallback()
#End Region 'Delegates

End Class 'clsFormEqEditor

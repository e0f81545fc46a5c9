''' <summary>
''' Builds a modal two-pane editor for one zone's members, where the type string chooses between
''' output channels and overrides: the upper grid holds the items already in the zone and the lower
''' grid lists the system's items of that kind. The constructor lays out the window and passes the
''' zone id and both collection fields to the request routine for the type. It then fills the grids
''' from those fields and wires the buttons. Add copies selected system rows not yet in the zone
''' into the zone grid, Remove deletes selected zone rows, and Apply hands the ID of every zone row
''' to the edit routine for the type. Closing the window disposes the editor, and that closes and
''' disposes the window.
''' </summary>
Public Class clsFormZoneEditor
    Implements IDisposable
    Private _disposed As Boolean = False
    Private _frmZoneItems As clsFrmDatagridTemplate = Nothing
    Private _frmSystemItems As clsFrmDatagridTemplate = Nothing
    Private _frmWindow As frmWindowTemplate = Nothing
    Private _btnAdd As ToolStripButton = Nothing
    Private _btnRemove As ToolStripButton = Nothing
    Private _btnApply As ToolStripButton = Nothing
    Private _scContainer As New SplitContainer
    ''' <summary>
    ''' Zone id, shown in both titles and passed unchanged to the request and edit routines.
    ''' </summary>
    Private _id As String = String.Empty
    ''' <summary>
    ''' Compared with the localized resource strings Canales and Override. Any other value matches
    ''' no Select Case branch, so no request is made and Apply sends nothing.
    ''' </summary>
    Private _type As String = String.Empty
    ''' <summary>
    ''' Both collections start as Nothing and are iterated right after the request call. Each
    ''' element must be an Array with at least five entries, in COLS order.
    ''' </summary>
    Private _sysItems As Collection = Nothing
    Private _zoneItems As Collection = Nothing
    ''' <summary>
    ''' The enum values double as column positions. The Columns.Add calls must follow this order,
    ''' because cells are read back by index.
    ''' </summary>
    Friend Enum COLS
        ID
        DEVICE
        NAME
        LABEL
        ZONE
    End Enum
    Public Sub New(id As String, type As String)
        MyBase.New()
        _id = id
        _type = type
        _frmWindow = New frmWindowTemplate
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Size(New Point(800, 600))
        _frmWindow.lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.EditorZonas + " : " + My.Resources.StringResources.Zona + " " + _id + " - " + _type
        _scContainer = New SplitContainer
        _scContainer.Dock = DockStyle.Fill
        _scContainer.Orientation = Orientation.Horizontal
        _scContainer.SplitterWidth = 5
        _scContainer.BackColor = Color.FromArgb(224, 224, 224)
        _frmWindow.pnlContent.Controls.Add(_scContainer)
        ' Half the container's height at this moment, rounded by CInt to even on ties: a height of
        ' 401 gives 200.5, which becomes 200.
        _scContainer.SplitterDistance = CInt(_scContainer.Height / 2)
        _scContainer.Panel1MinSize = 100
        _scContainer.Panel2MinSize = 100
        _scContainer.BorderStyle = BorderStyle.None
        _frmZoneItems = New clsFrmDatagridTemplate
        ' A form must stop being top-level before it can be added to another control's Controls
        ' collection, otherwise the add throws.
        _frmZoneItems.TopLevel = False
        _frmZoneItems.Dock = DockStyle.Fill
        _frmZoneItems.pnlTopBar.Height = 25
        _frmZoneItems.pnlTopBar.Show()
        _frmZoneItems.tsToolBar.Show()
        _frmZoneItems.Show()
        _scContainer.Panel1.Controls.Add(_frmZoneItems)
        _btnRemove = New ToolStripButton
        With _btnRemove
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Eliminar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            ' pButtonRemove takes no parameters; VB's relaxed delegate conversion still lets it
            ' handle Click.
            AddHandler _btnRemove.Click, AddressOf pButtonRemove
        End With
        _frmZoneItems.tsToolBar.Items.Add(_btnRemove)
        _frmSystemItems = New clsFrmDatagridTemplate
        _frmSystemItems.TopLevel = False
        _frmSystemItems.Dock = DockStyle.Fill
        _frmSystemItems.tsToolBar.Show()
        _frmSystemItems.Show()
        _scContainer.Panel2.Controls.Add(_frmSystemItems)

        _btnAdd = New ToolStripButton
        With _btnAdd
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Añadir
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            AddHandler _btnAdd.Click, AddressOf pButtonAdd
        End With
        _frmSystemItems.tsToolBar.Items.Add(_btnAdd)

        ' Turning off the new-row placeholder keeps Rows.Count equal to the number of data rows.
        ' pRaiseEditZoneApply relies on that when it sizes its array.
        With _frmZoneItems.dgvShowInfo
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = True
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            .Columns(COLS.ID).MinimumWidth = 45
            .Columns(COLS.ID).FillWeight = 45
            .Columns(COLS.ID).SortMode = DataGridViewColumnSortMode.Automatic
            .Columns(COLS.ID).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add(COLS.DEVICE, My.Resources.StringResources.Dispositivo)
            .Columns(COLS.DEVICE).MinimumWidth = 150
            .Columns(COLS.DEVICE).FillWeight = 150
            .Columns(COLS.DEVICE).SortMode = DataGridViewColumnSortMode.Automatic

            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            .Columns(COLS.NAME).MinimumWidth = 150
            .Columns(COLS.NAME).FillWeight = 150
            .Columns(COLS.NAME).SortMode = DataGridViewColumnSortMode.Automatic
            ' Overrides hide the NAME column, but it still exists, so the cell indexes stay the
            ' same for both types.
            Select Case _type
                Case My.Resources.StringResources.Canales
                    .Columns(COLS.NAME).Visible = True
                Case My.Resources.StringResources.Override
                    .Columns(COLS.NAME).Visible = False
            End Select
            .Columns.Add(COLS.LABEL, My.Resources.StringResources.Etiqueta)
            .Columns(COLS.LABEL).MinimumWidth = 100
            .Columns(COLS.LABEL).FillWeight = 100
            .Columns(COLS.LABEL).SortMode = DataGridViewColumnSortMode.Automatic

            .Columns.Add(COLS.ZONE, My.Resources.StringResources.Zona)
            .Columns(COLS.ZONE).MinimumWidth = 100
            .Columns(COLS.ZONE).FillWeight = 100
            .Columns(COLS.ZONE).SortMode = DataGridViewColumnSortMode.Automatic

        End With

        With _frmSystemItems.dgvShowInfo
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Both branches allow multiple selection, so Add can copy several system rows at once.
            Select Case _type
                Case My.Resources.StringResources.Canales
                    .MultiSelect = True
                Case My.Resources.StringResources.Override
                    .MultiSelect = True
            End Select

            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            .Columns(COLS.ID).MinimumWidth = 45
            .Columns(COLS.ID).FillWeight = 45
            .Columns(COLS.ID).SortMode = DataGridViewColumnSortMode.Automatic
            .Columns(COLS.ID).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add(COLS.DEVICE, My.Resources.StringResources.Dispositivo)
            .Columns(COLS.DEVICE).MinimumWidth = 150
            .Columns(COLS.DEVICE).FillWeight = 150
            .Columns(COLS.DEVICE).SortMode = DataGridViewColumnSortMode.Automatic

            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            .Columns(COLS.NAME).MinimumWidth = 150
            .Columns(COLS.NAME).FillWeight = 150
            .Columns(COLS.NAME).SortMode = DataGridViewColumnSortMode.Automatic
            Select Case _type
                Case My.Resources.StringResources.Canales
                    .Columns(COLS.NAME).Visible = True
                Case My.Resources.StringResources.Override
                    .Columns(COLS.NAME).Visible = False
            End Select

            .Columns.Add(COLS.LABEL, My.Resources.StringResources.Etiqueta)
            .Columns(COLS.LABEL).MinimumWidth = 100
            .Columns(COLS.LABEL).FillWeight = 100
            .Columns(COLS.LABEL).SortMode = DataGridViewColumnSortMode.Automatic

            .Columns.Add(COLS.ZONE, My.Resources.StringResources.Zona)
            .Columns(COLS.ZONE).MinimumWidth = 100
            .Columns(COLS.ZONE).FillWeight = 100
            .Columns(COLS.ZONE).SortMode = DataGridViewColumnSortMode.Automatic

        End With

        _btnApply = New ToolStripButton
        With _btnApply
            .Image = My.Resources.applyIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Right
            .Text = My.Resources.StringResources.Aplicar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            AddHandler _btnApply.Click, AddressOf pRaiseEditZoneApply
        End With
        ' Apply sits in the window's main menu strip, aligned right, apart from the two grid
        ' toolbars.
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)
        _frmZoneItems.lblTopBarTitle.Text = My.Resources.StringResources.Zona + " #" + _id.ToString + " - "

        ' The type picks both title suffixes and the routine that fills _sysItems and _zoneItems
        ' for this zone id.
        Select Case _type
            Case My.Resources.StringResources.Canales
                _frmZoneItems.lblTopBarTitle.Text += My.Resources.StringResources.CanalesDeAmplificación
                _frmSystemItems.lblTopBarTitle.Text = My.Resources.StringResources.CanalesDeAmplificación
                raiseRequestZoneOutputChannels(_id, _sysItems, _zoneItems)
            Case My.Resources.StringResources.Override
                _frmZoneItems.lblTopBarTitle.Text += My.Resources.StringResources.Override
                _frmSystemItems.lblTopBarTitle.Text = My.Resources.StringResources.Override
                raiseRequestZoneOutputOverrides(_id, _sysItems, _zoneItems)
        End Select
        ' The first five entries of each array map to ID, DEVICE, NAME, LABEL and ZONE; an array
        ' with fewer entries throws here.
        For Each item As Array In _sysItems
            _frmSystemItems.dgvShowInfo.Rows.Add(item(0), item(1), item(2), item(3), item(4))
        Next
        For Each item As Array In _zoneItems
            _frmZoneItems.dgvShowInfo.Rows.Add(item(0), item(1), item(2), item(3), item(4))
        Next
        ' Closing the window runs pWindowClose, which disposes this editor. A double click on the
        ' system grid does the same as Add.
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose
        AddHandler _frmSystemItems.dgvShowInfo.DoubleClick, AddressOf pButtonAdd
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' The flag stops a second call from disposing the controls again. It is set even when
        ' disposing is False.
        If Not _disposed Then
            If disposing Then
                ' Free other state (managed objects).
                If _btnAdd IsNot Nothing Then _btnAdd.Dispose()
                If _btnRemove IsNot Nothing Then _btnRemove.Dispose()
                If _btnApply IsNot Nothing Then _btnApply.Dispose()
                If _frmZoneItems IsNot Nothing Then _frmZoneItems.Dispose()
                If _frmSystemItems IsNot Nothing Then _frmSystemItems.Dispose()
                If _scContainer IsNot Nothing Then _scContainer.Dispose()
                ' The window is released last, after the buttons, hosted forms and splitter it
                ' contains.
                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        _disposed = True
    End Sub
    ''' <summary>
    ''' Declared without a return type, so the Boolean comes back boxed as Object.
    ''' </summary>
    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible
    End Function
    Public Sub pShow()
        ' Blocks until the window closes, with frmMain as owner.
        _frmWindow.ShowDialog(frmMain)
    End Sub
    Public Sub pWindowClose()
        Me.Dispose()
    End Sub
    Private Sub pButtonAdd()
        ' And binds tighter than Or, so this reads as a selection plus Override, or a selection
        ' plus Canales. Neither side short-circuits.
        If _frmSystemItems.dgvShowInfo.SelectedRows.Count >= 1 And _type = My.Resources.StringResources.Override Or _frmSystemItems.dgvShowInfo.SelectedRows.Count >= 1 And _type = My.Resources.StringResources.Canales Then
            ' Deselects every selected system row whose ID is already in the zone. Example: zone
            ' IDs 3 and 5 with system rows 2 and 3 selected leaves only 2 selected. j counts down
            ' because deselecting shrinks SelectedRows.
            For i As Integer = 0 To _frmZoneItems.dgvShowInfo.Rows.Count - 1
                For j As Integer = _frmSystemItems.dgvShowInfo.SelectedRows.Count - 1 To 0 Step -1
                    If _frmZoneItems.dgvShowInfo(COLS.ID, i).Value = _frmSystemItems.dgvShowInfo.SelectedRows(j).Cells(COLS.ID).Value Then
                        _frmSystemItems.dgvShowInfo.SelectedRows(j).Selected = False
                    End If
                Next
            Next
            Dim item As DataGridViewRow
            ' Clone copies the row's cells but not their values, so the values are copied one by
            ' one. Walking backward adds the rows in reverse selection order, and the sort below
            ' reorders them anyway.
            For i As Integer = _frmSystemItems.dgvShowInfo.SelectedRows.Count - 1 To 0 Step -1
                item = _frmSystemItems.dgvShowInfo.SelectedRows(i).Clone
                For j As Integer = 0 To item.Cells.Count - 1
                    item.Cells(j).Value = _frmSystemItems.dgvShowInfo.SelectedRows(i).Cells(j).Value
                Next
                _frmZoneItems.dgvShowInfo.Rows.Add(item)
            Next

            ' How the IDs compare depends on the type of the stored values. If they are strings,
            ' "10" sorts before "9".
            _frmZoneItems.dgvShowInfo.Sort(_frmZoneItems.dgvShowInfo.Columns(COLS.ID), ComponentModel.ListSortDirection.Ascending)
        End If
    End Sub
    Private Sub pButtonRemove()
        If _frmZoneItems.dgvShowInfo.SelectedRows.Count >= 1 Then
            ' Counts down because each removal shrinks SelectedRows, and a forward index would
            ' skip rows.
            For i As Integer = _frmZoneItems.dgvShowInfo.SelectedRows.Count - 1 To 0 Step -1
                _frmZoneItems.dgvShowInfo.Rows.Remove(_frmZoneItems.dgvShowInfo.SelectedRows(i))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Collects the ID cell of each zone row in display order, so a sort done in the grid carries
    ''' into the array. With no rows, ReDim with -1 yields an empty array, and that is still sent.
    ''' </summary>
    Private Sub pRaiseEditZoneApply()
        Dim zoneItems As String() = Nothing
        ReDim zoneItems(_frmZoneItems.dgvShowInfo.Rows.Count - 1)
        For i As Integer = 0 To zoneItems.Length - 1
            ' The cell value is converted to String implicitly when stored.
            zoneItems(i) = _frmZoneItems.dgvShowInfo.Rows(i).Cells(COLS.ID).Value
        Next
        ' Picks the edit routine that matches the type the editor was opened with.
        Select Case _type
            Case My.Resources.StringResources.Canales
                raiseZoneEditChannels(_id, zoneItems)
            Case My.Resources.StringResources.Override
                raiseZoneEditOverrides(_id, zoneItems)
        End Select
    End Sub

End Class

' Builds a modal editor in which the zones of one button (identified by `_keyMic` and `_idButton`)
' are chosen from a list of system zones. The window holds two grid forms stacked in a split
' container: the upper one lists the zones on the button, and the lower one lists every system
' zone. The constructor fills both grids from the collections that
' `raiseZalrovioDevRequestButtonZones` returns. Add and Remove edit only the upper grid, and Apply
' passes its zone IDs to `raiseZalrovioDevEditButtonZones`. Closing the window calls `Dispose`,
' which frees the buttons, the child forms and the window itself, so an instance serves one
' `pShow` only.
Imports System.Windows.Forms.ToolStrip

Public Class clsFormZalrovioMicButtonEditor
    Implements IDisposable

#Region "attributes"

    ''' <summary>
    ''' Column indices shared by both grids; they serve as column names when added and as positional
    ''' indexes when read back, which works only because the columns are added in order 0 then 1.
    ''' </summary>
    Private Const COL_ID As Integer = 0
    Private Const COL_NAME As Integer = 1

    Private _disposed As Boolean = False

    Private _frmButtonItems As clsFrmDatagridTemplate = Nothing
    Private _frmSystemItems As clsFrmDatagridTemplate = Nothing
    Private _frmWindow As frmWindowTemplate = Nothing

    Private _btnAdd As ToolStripButton = Nothing
    Private _btnRemove As ToolStripButton = Nothing
    Private _btnApply As ToolStripButton = Nothing

    Private _scContainer As SplitContainer = New SplitContainer

    ''' <summary>
    ''' Both values are passed unchanged to the request and edit calls; the button ID also appears
    ''' in the window title.
    ''' </summary>
    Private _keyMic As String = String.Empty
    Private _idButton As String = String.Empty

    ''' <summary>
    ''' After the request call, `_sysItems` maps a zone ID key to a two-element string array (ID,
    ''' name) and `_buttonItems` holds zone ID strings; both stay Nothing until that call.
    ''' </summary>
    Private _buttonItems As Collection = Nothing
    Private _sysItems As Collection = Nothing

#End Region

#Region "constructor"

    Public Sub New(keyMic As String, idButton As String)
        _keyMic = keyMic
        _idButton = idButton

        _frmWindow = New frmWindowTemplate
        With _frmWindow
            .pnlTopBarRightMin.Hide()
            .pnlTopBarRightMax.Hide()
            .MinimumSize = New Size(New Point(800, 600))
            .lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.EditorBotones + " : " + My.Resources.StringResources.Boton + " " + _idButton
        End With

        _scContainer = New SplitContainer
        With _scContainer
            .Dock = DockStyle.Fill
            .Orientation = Orientation.Horizontal
            .SplitterWidth = 5
            .BackColor = Color.FromArgb(224, 224, 224)
        End With
        _frmWindow.pnlContent.Controls.Add(_scContainer)
        ' Computed after the container joins the content panel, so half of whatever height it has
        ' at that moment is used.
        _scContainer.SplitterDistance = _scContainer.Height / 2
        _scContainer.Panel1MinSize = 100
        _scContainer.Panel2MinSize = 100
        _scContainer.BorderStyle = BorderStyle.None

        _frmButtonItems = New clsFrmDatagridTemplate
        With _frmButtonItems
            ' A Form must stop being top-level before it can be placed inside another control such
            ' as a split panel.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .pnlTopBar.Height = 25
            .tsToolBar.Show()
            .Show()
        End With
        _scContainer.Panel1.Controls.Add(_frmButtonItems)

        _frmSystemItems = New clsFrmDatagridTemplate
        With _frmSystemItems
            .TopLevel = False
            .Dock = DockStyle.Fill
            .tsToolBar.Show()
            .Show()
        End With
        _scContainer.Panel2.Controls.Add(_frmSystemItems)

        ' Apply sits on the window's main menu, Add on the lower grid's toolbar and Remove on the
        ' upper grid's toolbar, so each action is next to the grid it reads from.
        _btnApply = New ToolStripButton
        With _btnApply
            .Image = My.Resources.applyIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = 20
            .Alignment = ToolStripItemAlignment.Right
            .Text = My.Resources.StringResources.Aplicar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler _btnApply.Click, AddressOf pRaiseEditButtonApply
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)

        _btnAdd = New ToolStripButton
        With _btnAdd
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = 20
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Añadir
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler _btnAdd.Click, AddressOf pButtonAdd
        _frmSystemItems.tsToolBar.Items.Add(_btnAdd)

        _btnRemove = New ToolStripButton
        With _btnRemove
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = 20
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Eliminar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler _btnRemove.Click, AddressOf pButtonRemove
        _frmButtonItems.tsToolBar.Items.Add(_btnRemove)

        With _frmButtonItems.dgvShowInfo
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = True
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True
            ' NotSortable below only stops header clicks; `pButtonAdd` still sorts this grid in
            ' code.
            .Columns.Add(COL_ID, My.Resources.StringResources.Id)
            .Columns.Item(COL_ID).MinimumWidth = 50
            .Columns.Item(COL_ID).FillWeight = 50
            .Columns.Item(COL_ID).Width = 50
            .Columns.Item(COL_ID).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            .Columns.Item(COL_ID).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns.Add(COL_NAME, My.Resources.StringResources.Nombre)
            .Columns.Item(COL_NAME).MinimumWidth = 200
            .Columns.Item(COL_NAME).FillWeight = 200
            .Columns.Item(COL_NAME).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns.Item(COL_NAME).SortMode = DataGridViewColumnSortMode.NotSortable
        End With

        With _frmSystemItems.dgvShowInfo
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = True
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True
            .Columns.Add(COL_ID, My.Resources.StringResources.Id)
            .Columns.Item(COL_ID).MinimumWidth = 50
            .Columns.Item(COL_ID).FillWeight = 50
            .Columns.Item(COL_ID).Width = 50
            .Columns.Item(COL_ID).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            .Columns.Item(COL_ID).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns.Add(COL_NAME, My.Resources.StringResources.Nombre)
            .Columns.Item(COL_NAME).MinimumWidth = 200
            .Columns.Item(COL_NAME).FillWeight = 200
            .Columns.Item(COL_NAME).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns.Item(COL_NAME).SortMode = DataGridViewColumnSortMode.NotSortable
        End With

        _frmButtonItems.lblTopBarTitle.Text = My.Resources.StringResources.ZonasSeleccionadas
        _frmSystemItems.lblTopBarTitle.Text = My.Resources.StringResources.ZonasPA

        ' Both collections are iterated straight after this call, so the call must assign them.
        raiseZalrovioDevRequestButtonZones(_keyMic, _idButton, _sysItems, _buttonItems)

        ' The upper grid follows `_buttonItems` order and takes names from `_sysItems`; an
        ' assigned ID with no matching system zone is left out and so is dropped on the next
        ' Apply.
        For Each idItem As String In _buttonItems
            Dim lResultData(1) As String
            If _sysItems.Contains(idItem) Then
                lResultData = _sysItems(idItem)
                _frmButtonItems.dgvShowInfo.Rows.Add(lResultData(0), lResultData(1))
            End If
        Next

        ' VB `Collection` indexes start at 1, so the loop runs 1 to `Count`.
        For lKey As Integer = 1 To _sysItems.Count
            _frmSystemItems.dgvShowInfo.Rows.Add(_sysItems(lKey)(0), _sysItems(lKey)(1))
        Next

        ' Double-clicking the lower grid does the same as the Add button, acting on its current
        ' selection.
        AddHandler _frmSystemItems.dgvShowInfo.DoubleClick, AddressOf pButtonAdd
        ' Closing the window by any route disposes the whole editor.
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose

    End Sub

#End Region

#Region "dispose"

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Child controls are disposed before the window, and the window is closed before being
    ''' disposed; `_disposed` makes later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                If _btnAdd IsNot Nothing Then _btnAdd.Dispose()
                If _btnRemove IsNot Nothing Then _btnRemove.Dispose()
                If _btnApply IsNot Nothing Then _btnApply.Dispose()

                If _frmButtonItems IsNot Nothing Then _frmButtonItems.Dispose()
                If _frmSystemItems IsNot Nothing Then _frmSystemItems.Dispose()

                If _scContainer IsNot Nothing Then _scContainer.Dispose()

                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        _disposed = True
    End Sub

#End Region

#Region "interface"

    ''' <summary>
    ''' Declared without a return type, so the Boolean comes back as Object.
    ''' </summary>
    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible
    End Function

    Public Sub pShow()
        ' Modal with `frmMain` as owner; this blocks until the window closes, by which time the
        ' editor has disposed itself.
        _frmWindow.ShowDialog(frmMain)
    End Sub

#End Region

#Region "form"

    Public Sub pWindowClose()
        Dispose()
    End Sub

#End Region

#Region "buttons"

    ''' <summary>
    ''' Copies the lower grid's selected rows into the upper grid, at most 8 rows in total, and
    ''' leaves selected the rows that were added or already present. For example, if 7 rows exist
    ''' and 3 new zones are selected, the first is added, the other two set `overmaxzone`, and one
    ''' warning follows the loop.
    ''' </summary>
    Private Sub pButtonAdd()
        Dim isExist As Boolean = False
        Dim overmaxzone As Boolean = False

        If _frmSystemItems.dgvShowInfo.SelectedRows.Count > 0 Then
            _frmButtonItems.dgvShowInfo.ClearSelection()
            ' Selected rows are taken in grid order, not in selection order, so which rows fit
            ' under the cap depends on their position.
            For Each dgvr As DataGridViewRow In _frmSystemItems.dgvShowInfo.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index)
                isExist = False
                For idx = 0 To _frmButtonItems.dgvShowInfo.Rows.Count - 1
                    ' A zone already in the upper grid is not duplicated; its existing row is
                    ' selected instead.
                    If _frmButtonItems.dgvShowInfo.Item(COL_ID, idx).Value = dgvr.Cells(COL_ID).Value Then
                        isExist = True
                        _frmButtonItems.dgvShowInfo.Item(COL_ID, idx).Selected = True
                        Exit For
                    End If
                Next
                If isExist = False And _frmButtonItems.dgvShowInfo.Rows.Count < 8 Then
                    ' `Clone` copies the row's structure without its cell values, hence the copy
                    ' loop.
                    Dim dgvCopy As DataGridViewRow = dgvr.Clone()
                    Dim column As Integer
                    For column = 0 To dgvCopy.Cells.Count - 1
                        dgvCopy.Cells(column).Value = dgvr.Cells(column).Value
                    Next
                    Dim fila As Integer = _frmButtonItems.dgvShowInfo.Rows.Add(dgvCopy)
                    _frmButtonItems.dgvShowInfo.Rows(fila).Selected = True
                Else
                    If Not isExist Then
                        overmaxzone = True
                    End If
                End If
                ' Sorting compares the stored cell values, which are strings, so the order is
                ' textual; because `Apply` reads rows in grid order, this sort decides the order
                ' sent.
                _frmButtonItems.dgvShowInfo.Sort(_frmButtonItems.dgvShowInfo.Columns(COL_ID), System.ComponentModel.ListSortDirection.Ascending)
            Next
        End If

        If overmaxzone Then
            ' Shown once per call however many rows were refused; 8 fills the message's format
            ' placeholder.
            foShowOkDialog(String.Format(My.Resources.StringResources.ErrorACSImicMaxZonasPorBoton, 8), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Removal only changes the grid; nothing is sent until Apply.
    ''' </summary>
    Private Sub pButtonRemove()
        If _frmButtonItems.dgvShowInfo.SelectedRows.Count > 0 Then
            For Each dgvr As DataGridViewRow In _frmButtonItems.dgvShowInfo.SelectedRows
                _frmButtonItems.dgvShowInfo.Rows.Remove(dgvr)
            Next
        End If
    End Sub

#End Region

#Region "events"

    ''' <summary>
    ''' Sends the upper grid's IDs in display order; with no rows, `lZones` stays the zero-length
    ''' array from `lZones(-1)`, so an empty zone list is sent. The window stays open afterwards.
    ''' </summary>
    Private Sub pRaiseEditButtonApply()
        Dim lZones(-1) As String

        If _frmButtonItems.dgvShowInfo.Rows.Count > 0 Then
            ReDim lZones(_frmButtonItems.dgvShowInfo.Rows.Count - 1)
            For lIdx = 0 To lZones.Length - 1
                ' The cell value is an Object and converts implicitly to String here.
                lZones(lIdx) = _frmButtonItems.dgvShowInfo.Rows(lIdx).Cells(COL_ID).Value
            Next
        End If

        raiseZalrovioDevEditButtonZones(_keyMic, _idButton, lZones)
    End Sub

#End Region

End Class

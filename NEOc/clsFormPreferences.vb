' Builds and runs a modal preferences window. A tree on the left selects one of four views:
' language, date format, users or contact information. On the right, a one-row edit grid sits
' above a list grid. Selecting a node reuses the same six-column layout in both grids by
' relabelling and hiding columns, adds a fresh edit row, and raises a request through clsNEOcGUI;
' the public pAdd methods fill the grids from outside. The toolbar buttons copy a list row into
' the edit row, blank it, or raise load, delete and save requests, so storing the data happens
' outside this class. The menu and grid handlers find the active view from the text of the tree
' node at _currentFilterIndex, and closing the window disposes the whole object.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports Timer = System.Windows.Forms.Timer

Public Class clsFormPreferences
    Implements IDisposable

    ' CONSTANTES
    Private Const COL_ID As Integer = 0
    ''' <summary>
    ''' Both grids always have six columns, indexes 0 to 5, and each view gives those indexes its
    ''' own meaning, so several names share a number: 1 is the description, time or name column, 2
    ''' is the profile, date or company column, 3 is the password or address column, and 4 is the
    ''' confirmation or email column.
    ''' </summary>
    Private Const COL_DESC As Integer = 1
    Private Const COL_TIME As Integer = 1
    Private Const COL_DATE As Integer = 2
    Private Const COL_NAME As Integer = 1
    Private Const COL_PROF As Integer = 2
    Private Const COL_PASS1 As Integer = 3
    Private Const COL_PASS2 As Integer = 4
    Private Const COL_COMP As Integer = 2
    Private Const COL_ADDR As Integer = 3
    Private Const COL_EMAIL As Integer = 4
    Private Const COL_TEL As Integer = 5
    '

    'FIXED: Maximum permitido de esta propiedad, que es un VarChar ('nombre')
    Private Const MAX_LEN_USERNAME As Integer = 254

    ' FIXED: Por esquema modelo.umb
    Private Const MAX_LEN_PASSWORD As Integer = 64
    '

    ' ATTRIBUTES
    Private _disposed As Boolean = False

    ''' <summary>
    ''' The window that hosts every control here; its FormClosed event leads to Dispose, so this
    ''' object lives only as long as the window.
    ''' </summary>
    Private _frmWindow As frmWindowTemplate = Nothing

    ''' <summary>
    ''' Ticks once a second only while the date and time view is active, rewriting the clock cell of
    ''' the edit row.
    ''' </summary>
    Private _tmrTime As Timer

    ''' <summary>
    ''' The top grid holds the single edit or current-value row at index 0, which many methods index
    ''' directly; the bottom grid lists the available entries.
    ''' </summary>
    Private _dgvTop As clsFrmDatagridTemplate = Nothing
    Private _dgvBottom As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Declared WithEvents only so pnlToolBar_Paint can handle its Paint event.
    ''' </summary>
    Private WithEvents _tsMenu As System.Windows.Forms.MenuStrip = Nothing

    Private _btnLoad As ToolStripButton = Nothing

    Private _btnNew As ToolStripButton = Nothing
    Private _btnEdit As ToolStripButton = Nothing
    Private _btnRemove As ToolStripButton = Nothing
    Private _btnSave As ToolStripButton = Nothing

    ''' <summary>
    ''' _scMain splits the tree from the content; _scConfig, nested in its right panel, stacks the
    ''' top grid above the bottom grid.
    ''' </summary>
    Private _scMain As SplitContainer = Nothing
    Private _scConfig As SplitContainer = Nothing
    ''' <summary>
    ''' Declared WithEvents so the BeforeSelect and NodeMouseClick handlers below are bound to it.
    ''' </summary>
    Private WithEvents _tvFilter As clsDoubleBufferedTreeView = Nothing
    Private _filterImageList = New ImageList
    ''' <summary>
    ''' Index into _tvFilter.Nodes of the active view. 0 is the unselectable root, so it stays 0
    ''' until the first click. Because the four views are top-level siblings, 1 is language, 2 is
    ''' date and time, 3 is users and 4 is contact information.
    ''' </summary>
    Private _currentFilterIndex As Integer = 0

    ''' <summary>
    ''' Stays -1 until Edit copies a bottom row into the edit row. Save takes the old name from
    ''' _selectedEditName, since the row position can change after sorting or reloading.
    ''' </summary>
    Private _selectedEditRow As Integer = -1

    ''' <summary>
    ''' Name of the row copied by Edit, read on the edit path of Save.
    ''' </summary>
    Private _selectedEditName As Object = Nothing

    '
    ' FIXED: Lista de Perfiles seleccionables directamente desde la interfaz, dependiendo del Perfil actual.
    Private COMBO_OPS_USER_PROFILES As String()
    '


    '
    ' CONSTRUCTOR
    '

    Public Sub New()
        _frmWindow = New frmWindowTemplate()
        ' Hides the top bar panels whose names suggest minimize and maximize.
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Size(New Point(800, 600))
        ' The title joins the localized "Preferences" text and the application name with " - ".
        _frmWindow.lblWindowTitle.Text = My.Resources.StringResources.Preferencias + " - " + STR_APP_NAME

        ' TOOLBAR
        _frmWindow.pnlToolBar.Hide()

        ' Imágenes de los nodos del filter
        _filterImageList.Images.Add(My.Resources.nodeImageResizer)

        ' FILTER TREEVIEW
        _tvFilter = New clsDoubleBufferedTreeView()
        _tvFilter.Scrollable = True
        _tvFilter.ImageList = _filterImageList
        ' With OwnerDrawAll, nodes appear only as the DrawNode handler attached below paints them.
        _tvFilter.DrawMode = TreeViewDrawMode.OwnerDrawAll
        _tvFilter.ItemHeight = 25
        _tvFilter.Width = 200
        _tvFilter.Font = New Font(clsNEOcGUI.defaultFontFamily, 9.0F)
        ' Images of 22 by 22 pixels fit inside the 25-pixel item height set above.
        _tvFilter.ImageList.ImageSize = New Size(New Point(22, 22))
        _tvFilter.BorderStyle = BorderStyle.None

        AddHandler _tvFilter.DrawNode, AddressOf tvFilters_DrawNode

        ' FILTERING TREEVIEW NODES
        Dim rootFilterNode As New TreeNode
        rootFilterNode.Text = My.Resources.StringResources.Preferencias
        ' The tag "C" marks the header node: BeforeSelect cancels its selection and NodeMouseClick
        ' ignores clicks on it.
        rootFilterNode.Tag = "C"
        _tvFilter.Nodes.Add(rootFilterNode)

        Dim childrenFilter As New TreeNode
        childrenFilter.Text = My.Resources.StringResources.Idioma
        childrenFilter.Tag = My.Resources.StringResources.Idioma
        ' Inserting at the root's index plus 1 to 4 adds top-level siblings, not child nodes.
        ' Their insertion order sets the indexes that _currentFilterIndex and the menu handlers
        ' rely on.
        _tvFilter.Nodes.Insert(rootFilterNode.Index + 1, childrenFilter)

        childrenFilter = New TreeNode
        childrenFilter.Text = My.Resources.StringResources.FechaYHora
        childrenFilter.Tag = My.Resources.StringResources.FechaYHora
        _tvFilter.Nodes.Insert(rootFilterNode.Index + 2, childrenFilter)

        childrenFilter = New TreeNode
        childrenFilter.Text = My.Resources.StringResources.Usuarios
        childrenFilter.Tag = My.Resources.StringResources.Usuarios
        _tvFilter.Nodes.Insert(rootFilterNode.Index + 3, childrenFilter)

        childrenFilter = New TreeNode
        childrenFilter.Text = My.Resources.StringResources.InformaciónDeContacto
        childrenFilter.Tag = My.Resources.StringResources.InformaciónDeContacto
        _tvFilter.Nodes.Insert(rootFilterNode.Index + 4, childrenFilter)

        ' Closing the window by any means runs pWindowClose, which disposes this object.
        AddHandler _frmWindow.FormClosed, AddressOf Me.pWindowClose

        ' SPLIT CONTAINERS
        _scMain = New SplitContainer
        _scMain.Panel1MinSize = 225
        _scMain.BackColor = Color.FromArgb(255, 224, 224, 224)
        _scMain.SplitterWidth = 4

        _frmWindow.pnlContent.Controls.Add(_scMain)

        _scMain.Dock = DockStyle.Fill
        _scMain.SplitterDistance = 200
        _scMain.Panel1.Controls.Add(_tvFilter)
        _tvFilter.Dock = DockStyle.Fill

        _scConfig = New SplitContainer
        ' Horizontal orientation puts Panel1 above Panel2, so the edit grid appears over the list
        ' grid.
        _scConfig.Orientation = Orientation.Horizontal
        _scConfig.Panel1MinSize = 100
        _scConfig.Panel2MinSize = 100
        _scConfig.BackColor = Color.FromArgb(255, 224, 224, 224)
        _scConfig.SplitterWidth = 4

        _scMain.Panel2.Controls.Add(_scConfig)

        _scConfig.Dock = DockStyle.Fill
        _scConfig.SplitterDistance = 125

        ' TOP MENU
        _tsMenu = New MenuStrip()
        _tsMenu.Height = 28
        _tsMenu.Dock = DockStyle.Top
        _tsMenu.RenderMode = ToolStripRenderMode.Professional
        ' The strip uses a custom renderer with the default color scheme; its background is
        ' painted in pnlToolBar_Paint.
        _tsMenu.Renderer = New CustomMenuStripRenderer(New clsDefaultColorScheme())
        ' The menu strip is created hidden and is not shown anywhere in this class.
        _tsMenu.Hide()

        _dgvTop = New clsFrmDatagridTemplate
        _dgvTop.Dock = DockStyle.Fill
        ' A Form can only be added to another control's Controls collection when TopLevel is
        ' False; that is how each grid template is embedded in a split panel.
        _dgvTop.TopLevel = False
        _dgvTop.pnlTopBar.Height = 25
        _dgvTop.pnlTopBar.Show()
        _dgvTop.Show()
        _dgvBottom = New clsFrmDatagridTemplate
        _dgvBottom.Dock = DockStyle.Fill
        _dgvBottom.TopLevel = False
        _dgvBottom.pnlTopBar.Height = 25
        _dgvBottom.pnlTopBar.Show()
        _dgvBottom.tsToolBar.Show()
        _dgvBottom.Show()

        _scConfig.Panel1.Controls.Add(_dgvTop)
        _scConfig.Panel1.Controls.Add(_tsMenu)
        ' The whole right side is hidden below and stays hidden until tvFilter_SelectedNode shows
        ' it for the first selected view.
        _scConfig.Panel2.Controls.Add(_dgvBottom)

        ' FIXED: Oculto por defecto.
        _scConfig.Hide()
        'FIXED: Panel superior sólo visible para funciones de CRUD.

        ' Top menu LOAD
        _btnLoad = New ToolStripButton
        With _btnLoad
            .Image = My.Resources.loadPresetIcon
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Seleccionar
        End With
        AddHandler _btnLoad.Click, AddressOf pMenuLoad
        ' Load sits on the bottom toolbar because it applies the selected list row in the language
        ' and date views.
        _dgvBottom.tsToolBar.Items.Add(_btnLoad)

        ' Top Menu NEW
        _btnNew = New ToolStripButton
        With _btnNew
            .Image = My.Resources.newIcon
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Nuevo
        End With
        AddHandler _btnNew.Click, AddressOf pMenuNew
        _tsMenu.Items.Add(_btnNew)
        ' A ToolStripItem belongs to one strip at a time, so this second Add moves _btnNew off
        ' _tsMenu and onto the top grid's toolbar.
        _dgvTop.tsToolBar.Items.Add(_btnNew)

        ' Top Menu EDIT
        _btnEdit = New ToolStripButton
        With _btnEdit
            .Image = My.Resources.editIcon
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Editar
        End With
        AddHandler _btnEdit.Click, AddressOf pMenuEdit
        ' Edit and Remove act on the selected row of the bottom list, so they live on its toolbar.
        _dgvBottom.tsToolBar.Items.Add(_btnEdit)

        ' Top Menu REMOVE
        _btnRemove = New ToolStripButton
        With _btnRemove
            .Image = My.Resources.deleteIcon
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Eliminar
        End With
        AddHandler _btnRemove.Click, AddressOf pMenuRemove
        _dgvBottom.tsToolBar.Items.Add(_btnRemove)

        ' Top menu SAVE
        _btnSave = New ToolStripButton
        With _btnSave
            .Image = My.Resources.saveIcon
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Guardar
        End With
        ' Save is placed on the top toolbar next to New, because both act on the edit row.
        AddHandler _btnSave.Click, AddressOf Me.pMenuSave

        ' TOOL STRIP BOTONES
        _dgvTop.tsToolBar.Items.Add(_btnSave)

        ' The same fixed-width styling (100 pixels wide, image on the left, 5-pixel right margin)
        ' is applied to every strip. Each item is cast to ToolStripButton by the loop variable.
        For Each _toolButton As ToolStripButton In _tsMenu.Items
            _toolButton.ImageAlign = ContentAlignment.MiddleLeft
            _toolButton.AutoSize = False
            _toolButton.Width = 100
            _toolButton.Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            _toolButton.Margin = New Padding(0, 0, 5, 0)
            _toolButton.BackColor = Color.Transparent
        Next

        For Each _toolButton As ToolStripButton In _dgvTop.tsToolBar.Items
            _toolButton.ImageAlign = ContentAlignment.MiddleLeft
            _toolButton.AutoSize = False
            _toolButton.Width = 100
            _toolButton.Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            _toolButton.Margin = New Padding(0, 0, 5, 0)
            _toolButton.BackColor = Color.Transparent
        Next

        For Each _toolButton As ToolStripButton In _dgvBottom.tsToolBar.Items
            _toolButton.ImageAlign = ContentAlignment.MiddleLeft
            _toolButton.AutoSize = False
            _toolButton.Width = 100
            _toolButton.Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            _toolButton.Margin = New Padding(0, 0, 5, 0)
            _toolButton.BackColor = Color.Transparent
        Next

        Dim upTableGrid, downTableGrid As clsDoubleBufferedDatagrid

        ' The top grid is the edit row; its columns are created here and relabelled per view in
        ' tvFilter_SelectedNode.
        upTableGrid = _dgvTop.dgvShowInfo
        With upTableGrid
            .EditMode = DataGridViewEditMode.EditOnKeystroke

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' The second assignment is the one that stays, so the edit row selects single cells.
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .MultiSelect = False

            .ClearSelection()
            ' DEFINICIÓN DE ANCHOS DE COLUMNAS Y TAMAÑOS
            ' Anchos de Columnas
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' Anchos de Columnas en Filas
            .AllowUserToAddRows = False

            ' Starts read-only; the users and contact views unlock the grid, and the language and
            ' date views lock it again.
            .ReadOnly = True

            ' General columns initialization
            .Columns.Add(COL_ID, My.Resources.StringResources.Id)
            ' The ID column has a fixed width of 50 pixels and never fills; the other five columns
            ' share the remaining width.
            With .Columns(COL_ID)
                ' AutoSizeMode - Disabled
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                ' MinimumWidth
                .MinimumWidth = 50
                ' Width
                .Width = 50
                ' FillWeight
                .FillWeight = 50.0
                ' SortMode
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' ReadOnly
                .ReadOnly = True
                ' Resizable
                .Resizable = DataGridViewTriState.NotSet
            End With

            ' DESCRIPTION
            For i As Integer = 1 To 5 Step 1
                ' The integer i is passed as the column name, and the header starts empty; each
                ' view later sets the headers and visibility of columns 1 to 5.
                .Columns.Add(i, String.Empty)

                With .Columns(i)
                    ' MinimumWidth
                    .MinimumWidth = 125
                    ' FillWeight
                    .FillWeight = 125.0
                    ' SortMode
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
            Next

            ' Only the top grid gets the edit handlers; the bottom grid receives just the
            ' formatting handler.
            AddHandler .CellDoubleClick, AddressOf pEditCell
            AddHandler .CellBeginEdit, AddressOf pCellBeginEdit
            AddHandler .CellEndEdit, AddressOf pCellEndEdit
            AddHandler .CellFormatting, AddressOf pCellFormatting
            AddHandler .EditingControlShowing, AddressOf pEditingControlShowing
            ' Any selection in the edit row is cleared at once, so the row never shows a
            ' highlight.
            AddHandler .SelectionChanged, AddressOf pTopClearSelection
        End With

        ' The bottom grid uses full-row selection with no multi-select, so the menu handlers see
        ' either 0 or 1 selected rows.
        downTableGrid = _dgvBottom.dgvShowInfo

        With downTableGrid
            .EditMode = DataGridViewEditMode.EditOnKeystroke

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False

            .ClearSelection()
            ' DEFINICIÓN DE ANCHOS DE COLUMNAS Y TAMAÑOS
            ' Anchos de Columnas
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' Anchos de Columnas en Filas
            .AllowUserToAddRows = False

            .ReadOnly = True

            ' General columns initialization
            .Columns.Add(COL_ID, My.Resources.StringResources.Id)
            With .Columns(COL_ID)
                ' AutoSizeMode - Disabled
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                ' MinimumWidth
                .MinimumWidth = 50
                ' Width
                .Width = 50
                ' FillWeight
                .FillWeight = 50.0
                ' SortMode
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' ReadOnly
                .ReadOnly = True
                ' Resizable
                .Resizable = DataGridViewTriState.NotSet
            End With

            ' DESCRIPTION
            For i As Integer = 1 To 5 Step 1
                .Columns.Add(i, String.Empty)

                With .Columns(i)
                    ' MinimumWidth
                    .MinimumWidth = 125
                    ' FillWeight
                    .FillWeight = 125.0
                    ' SortMode
                    .SortMode = DataGridViewColumnSortMode.Automatic

                    .ReadOnly = False
                End With
            Next

            ' The bottom grid also shares pCellFormatting, so listed passwords are masked the same
            ' way as in the edit row.
            AddHandler .CellFormatting, AddressOf pCellFormatting
        End With

        _tmrTime = New System.Windows.Forms.Timer()
        _tmrTime.Stop()
        ' The timer is created stopped with a 1000 ms interval; only the date and time view starts
        ' it.
        _tmrTime.Interval = 1000
        AddHandler _tmrTime.Tick, AddressOf pTmrTimeTick

        ' The profiles offered in the users view depend on the logged-in profile: a Mantenedor may
        ' assign Informador or Operador; an Instalador, Administrador or Fabricante may also
        ' assign Instalador. For any other profile the array stays Nothing.
        If clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Mantenedor Then
            COMBO_OPS_USER_PROFILES = {
                My.Resources.StringResources.Informador,
                My.Resources.StringResources.Operador
            }
        ElseIf clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Instalador _
               OrElse clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Administrador _
               OrElse clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Fabricante Then

            COMBO_OPS_USER_PROFILES = {
                My.Resources.StringResources.Informador,
                My.Resources.StringResources.Operador,
                My.Resources.StringResources.Instalador
            }
        End If
    End Sub

    ''' <summary>
    ''' Standard dispose pattern: Dispose(True) releases the controls, and finalization is
    ''' suppressed because nothing is left for a finalizer to do.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The _disposed flag makes repeated calls do nothing. This matters because closing the
        ' form calls back into Dispose while Dispose itself also closes the form.
        If Not Me._disposed Then
            If disposing Then

                ' TIMER
                If Not Me._tmrTime Is Nothing Then
                    Me._tmrTime.Stop()
                    Me._tmrTime.Dispose()
                End If

                ' GRID TABLES CONTAINER
                If Not Me._dgvTop Is Nothing Then
                    Me._dgvTop.Dispose()
                End If

                If Not Me._dgvBottom Is Nothing Then
                    Me._dgvBottom.Dispose()
                End If

                ' FILTER TREEVIEW
                If Not Me._tvFilter Is Nothing Then
                    ' The nodes are cleared before the tree is disposed; the image list held in
                    ' _filterImageList is not disposed here.
                    Me._tvFilter.Nodes.Clear()
                    Me._tvFilter.Dispose()
                End If

                If Not Me._scConfig Is Nothing Then
                    Me._scConfig.Dispose()
                End If

                ' SPLIT CONTAINERS
                If Not Me._scMain Is Nothing Then
                    Me._scMain.Dispose()
                End If

                ' TOP MENU
                If Not Me._tsMenu Is Nothing Then
                    Me._tsMenu.Dispose()
                End If

                'MAIN FORM WINDOW
                If Not Me._frmWindow Is Nothing Then
                    ' The window is closed and disposed last, after its hosted controls. A second
                    ' Close from the FormClosed path is blocked by the _disposed check.
                    Me._frmWindow.Close()
                    Me._frmWindow.Dispose()
                End If
            End If
        End If

        ' The flag is set even when disposing is False, so a later Dispose(True) will not release
        ' the controls.
        Me._disposed = True
    End Sub

    Public Sub pShow()
        ' Modal with the main form as owner. The call returns only after the window closes, and by
        ' then the object has been disposed, so each instance can be shown once.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    Public Sub pWindowClose()
        ' Handler for the window's FormClosed event.
        Me.Dispose()
    End Sub

    ' FRONTEND

    Public Sub pClearItemList()
        ' Clears only the list grid; the edit row and the column setup stay as they are.
        Me._dgvBottom.dgvShowInfo.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Adds a list row for the users view: name goes to column 1, profile to column 2 (COL_NAME +
    ''' 1) and password to column 3 (COL_NAME + 2). The password is displayed as asterisks by
    ''' pCellFormatting.
    ''' </summary>
    Public Sub pAddUserEntry(ByVal id As String, ByVal name As String, ByVal profile As String, ByVal pass As String)
        Dim _newRow As DataGridViewRow
        _newRow = New DataGridViewRow()
        _newRow.CreateCells(_dgvBottom.dgvShowInfo)

        _newRow.Cells(COL_ID).Value = id
        _newRow.Cells(COL_NAME).Value = name
        _newRow.Cells(COL_NAME + 1).Value = profile
        _newRow.Cells(COL_NAME + 2).Value = pass

        Me._dgvBottom.dgvShowInfo.Rows.Add(_newRow)
    End Sub

    ''' <summary>
    ''' Adds a list row for the contact view across all six columns, 0 to 5.
    ''' </summary>
    Public Sub pAddContactEntry(ByVal id As String, ByVal name As String, ByVal company As String, ByVal address As String, ByVal email As String, ByVal telephone As String)
        Dim _newRow As DataGridViewRow
        _newRow = New DataGridViewRow()
        _newRow.CreateCells(_dgvBottom.dgvShowInfo)

        _newRow.Cells(COL_ID).Value = id
        _newRow.Cells(COL_NAME).Value = name
        _newRow.Cells(COL_COMP).Value = company
        _newRow.Cells(COL_ADDR).Value = address
        _newRow.Cells(COL_EMAIL).Value = email
        _newRow.Cells(COL_TEL).Value = telephone

        Me._dgvBottom.dgvShowInfo.Rows.Add(_newRow)
    End Sub

    ''' <summary>
    ''' Adds a list row for the language view with the ID in column 0 and the description in column
    ''' 1.
    ''' </summary>
    Public Sub pAddLangEntry(ByVal id As String, ByVal lang As String)
        Dim _newRow As DataGridViewRow
        _newRow = New DataGridViewRow()
        _newRow.CreateCells(_dgvBottom.dgvShowInfo)

        _newRow.Cells(COL_ID).Value = id
        _newRow.Cells(COL_DESC).Value = lang

        Me._dgvBottom.dgvShowInfo.Rows.Add(_newRow)
    End Sub

    ''' <summary>
    ''' Writes into row 0 of the top grid, so it works only after the language view has built its
    ''' edit row; otherwise Item fails for lack of a row.
    ''' </summary>
    Public Sub pAddLangSelected(ByVal id As String, ByVal lang As String)
        Me._dgvTop.dgvShowInfo.Item(COL_ID, 0).Value = id
        Me._dgvTop.dgvShowInfo.Item(COL_DESC, 0).Value = lang
    End Sub

    ''' <summary>
    ''' The format text goes into column 1 (COL_TIME), which the bottom grid labels as the
    ''' description in this view.
    ''' </summary>
    Public Sub pAddDateFormatEntry(ByVal id As String, ByVal df As String)
        Dim _newRow As DataGridViewRow
        _newRow = New DataGridViewRow()
        _newRow.CreateCells(_dgvBottom.dgvShowInfo)

        _newRow.Cells(COL_ID).Value = id
        _newRow.Cells(COL_TIME).Value = df

        Me._dgvBottom.dgvShowInfo.Rows.Add(_newRow)
    End Sub

    Public Sub pAddDateFormatSelected(ByVal id As String, ByVal df As String)
        Me._dgvTop.dgvShowInfo.Item(COL_ID, 0).Value = id
        ' Fills the clock cell at once so it does not stay empty until the first timer tick a
        ' second later. For example, 14:05:09 is written as "14:05:09".
        Me._dgvTop.dgvShowInfo.Item(COL_TIME, 0).Value = Now.ToString("HH:mm:ss")
        Me._dgvTop.dgvShowInfo.Item(COL_DATE, 0).Value = df
    End Sub

    ''' <summary>
    ''' Blanking every cell, including the ID, switches pMenuSave to its add path, because that
    ''' method decides between edit and add by whether the ID cell is Nothing. It requires row 0 to
    ''' exist.
    ''' </summary>
    Public Sub pClearEditRow()
        Me._dgvTop.dgvShowInfo.Rows(0).Cells(0).Value = Nothing
        Me._dgvTop.dgvShowInfo.Rows(0).Cells(1).Value = Nothing
        Me._dgvTop.dgvShowInfo.Rows(0).Cells(2).Value = Nothing
        Me._dgvTop.dgvShowInfo.Rows(0).Cells(3).Value = Nothing
        Me._dgvTop.dgvShowInfo.Rows(0).Cells(4).Value = Nothing
        Me._dgvTop.dgvShowInfo.Rows(0).Cells(5).Value = Nothing
    End Sub

    ' PAINT TOP MENU
    Private Sub pnlToolBar_Paint(sender As Object, e As PaintEventArgs) Handles _tsMenu.Paint
        Dim g = e.Graphics
        ' sender is used late-bound as the strip, and its size sets the gradient area.
        Dim rect = New Rectangle(0, 0, sender.Width, sender.Height)

        ' The gradient runs vertically from white at the top to mid-gray at the bottom of the
        ' strip.
        Dim br = New LinearGradientBrush(rect, Color.White, Color.FromArgb(128, 128, 128), LinearGradientMode.Vertical)

        ' The strip font is set again on every paint, at 9 points regular.
        sender.Font = CustomFont.GetInstance(9.0F, FontStyle.Regular)

        g.FillRectangle(br, rect)
        br.Dispose()
    End Sub

    ' SHOW TABLES of the FILTER HEADER selection
    Private Sub tvFilter_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles _tvFilter.BeforeSelect
        ' Cancelling here is what makes the header node unselectable by keyboard or mouse.
        If e.Node.Tag = "C" Then
            e.Cancel = True
        End If
    End Sub

    Private Sub tvFilter_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles _tvFilter.NodeMouseClick
        Dim clickLocation As New Point(e.X, e.Y)

        ' The node is found from the click point; the header node is filtered out by its tag
        ' before any view is built.
        Dim node As TreeNode = _tvFilter.GetNodeAt(clickLocation)

        If Not node.Tag = "C" Then
            tvFilter_SelectedNode(node)
        End If
    End Sub

    '
    ' FIXED: Arreglo del click repetido que generaba desfases de carga de informacion en el dgv del Perfil de MANTENIMIENTO.
    '
    Private Sub tvFilter_SelectedNode(node As TreeNode)
        ' The view is rebuilt unless the clicked node is both selected and already current. On the
        ' first click the index is still 0 (the root), so any view always builds.
        Dim sameView As Boolean = node.IsSelected AndAlso node.Index = _currentFilterIndex
        _currentFilterIndex = node.Index

        ' Clicking the node whose view is already shown does nothing, so its data is not requested
        ' again. _currentFilterIndex is still updated before this check.
        If (Not sameView) Then
            _tvFilter.SelectedNode = node

            ' Shows the right side, which has been hidden since construction.
            _scConfig.Show()
            ' The clock stops on every view change; only the date and time branch below restarts
            ' it.
            Me._tmrTime.Stop()
            ' The users and contact views get New and Save on the top toolbar plus Edit and
            ' Remove; the language and date views offer only Load.
            Select Case node.Tag
                Case My.Resources.StringResources.Usuarios, My.Resources.StringResources.InformaciónDeContacto
                    _dgvTop.tsToolBar.Show()
                    _btnLoad.Visible = False
                    _btnNew.Visible = True
                    _btnEdit.Visible = True
                    _btnRemove.Visible = True
                    _btnSave.Visible = True
                Case My.Resources.StringResources.Idioma, My.Resources.StringResources.FechaYHora
                    _dgvTop.tsToolBar.Hide()
                    _btnLoad.Visible = True
                    _btnNew.Visible = False
                    _btnEdit.Visible = False
                    _btnRemove.Visible = False
                    _btnSave.Visible = False
            End Select

            ' Both grids are emptied before being rebuilt, so earlier rows, including any edit in
            ' progress, are discarded.
            _dgvTop.dgvShowInfo.Rows.Clear()
            _dgvBottom.dgvShowInfo.Rows.Clear()

            Select Case node.Tag
                Case My.Resources.StringResources.Usuarios
                    With _dgvTop
                        ' The grid is unlocked for editing, but the ID column stays read-only.
                        .dgvShowInfo.ReadOnly = False
                        .dgvShowInfo.Columns(COL_ID).ReadOnly = True
                        .lblTopBarTitle.Text = My.Resources.StringResources.Usuarios
                        .dgvShowInfo.Columns(COL_NAME).HeaderText = My.Resources.StringResources.Nombre
                        .dgvShowInfo.Columns(COL_PROF).HeaderText = My.Resources.StringResources.Perfil
                        .dgvShowInfo.Columns(COL_PASS1).HeaderText = My.Resources.StringResources.Contraseña
                        ' FIXED: Existe este modo de introducción de contraseña por cuestión de estética.
                        .dgvShowInfo.Columns(COL_PASS2).HeaderText = My.Resources.StringResources.ConfirmarContraseña
                        ' Column 5 has no meaning in the users view, so it is blanked and hidden.
                        .dgvShowInfo.Columns(COL_PASS2 + 1).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_NAME).Visible = True
                        .dgvShowInfo.Columns(COL_PROF).Visible = True
                        .dgvShowInfo.Columns(COL_PASS1).Visible = True
                        .dgvShowInfo.Columns(COL_PASS2).Visible = True
                        .dgvShowInfo.Columns(COL_PASS2 + 1).Visible = False
                        Dim _newRow As DataGridViewRow
                        _newRow = New DataGridViewRow()
                        _newRow.CreateCells(_dgvTop.dgvShowInfo)

                        _newRow.Cells(COL_ID).Value = Nothing
                        ' FIXED: Ya se manda esta información antes que cualquier cosa así que no es editable.
                        _newRow.Cells(COL_ID).ReadOnly = True
                        _newRow.Cells(COL_NAME).Value = Nothing
                        _newRow.Cells(COL_NAME).ReadOnly = False
                        ' FIXED: Tipo Combo para esta celda

                        _newRow.Cells(COL_PROF) = New clsCustomComboBoxDGVCell(COMBO_OPS_USER_PROFILES, 0)
                        _newRow.Cells(COL_PROF).ReadOnly = False

                        _newRow.Cells(COL_PASS1).Value = Nothing
                        _newRow.Cells(COL_PASS1).ReadOnly = False
                        _newRow.Cells(COL_PASS2).Value = Nothing
                        _newRow.Cells(COL_PASS2).ReadOnly = False

                        _newRow.ReadOnly = False

                        ' This is the single row at index 0 that pClearEditRow, pMenuEdit,
                        ' pMenuSave and the pAdd*Selected methods address.
                        .dgvShowInfo.Rows.Add(_newRow)
                    End With

                    With _dgvBottom
                        .lblTopBarTitle.Text = My.Resources.StringResources.UsuariosDisponibles
                        .dgvShowInfo.Columns(COL_NAME).HeaderText = My.Resources.StringResources.Nombre
                        .dgvShowInfo.Columns(COL_PROF).HeaderText = My.Resources.StringResources.Perfil
                        .dgvShowInfo.Columns(COL_PASS1).HeaderText = My.Resources.StringResources.Contraseña
                        .dgvShowInfo.Columns(COL_PASS2).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_PASS2 + 1).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_NAME).Visible = True
                        .dgvShowInfo.Columns(COL_PROF).Visible = True
                        .dgvShowInfo.Columns(COL_PASS1).Visible = True
                        ' The confirmation column is hidden in the list, where only one password
                        ' is shown.
                        .dgvShowInfo.Columns(COL_PASS2).Visible = False
                        .dgvShowInfo.Columns(COL_PASS2 + 1).Visible = False
                    End With
                    ' The list is left empty here; pAddUserEntry is the method in this class that
                    ' adds its rows.
                    clsNEOcGUI.raisePrefsRequestUsers()
                Case My.Resources.StringResources.InformaciónDeContacto
                    With _dgvTop
                        .dgvShowInfo.ReadOnly = False
                        ' The contact view also keeps the ID read-only; the other five cells of
                        ' its edit row are editable.
                        .dgvShowInfo.Columns(COL_ID).ReadOnly = True
                        .lblTopBarTitle.Text = My.Resources.StringResources.InformaciónDeContacto
                        .dgvShowInfo.Columns(COL_NAME).HeaderText = My.Resources.StringResources.NombreDelTecnico
                        .dgvShowInfo.Columns(COL_COMP).HeaderText = My.Resources.StringResources.NombreDeLaEmpresa
                        .dgvShowInfo.Columns(COL_ADDR).HeaderText = My.Resources.StringResources.Direccion
                        .dgvShowInfo.Columns(COL_EMAIL).HeaderText = My.Resources.StringResources.Email
                        .dgvShowInfo.Columns(COL_TEL).HeaderText = My.Resources.StringResources.Tlf
                        .dgvShowInfo.Columns(COL_NAME).Visible = True
                        .dgvShowInfo.Columns(COL_COMP).Visible = True
                        .dgvShowInfo.Columns(COL_ADDR).Visible = True
                        .dgvShowInfo.Columns(COL_EMAIL).Visible = True
                        .dgvShowInfo.Columns(COL_TEL).Visible = True
                        Dim _newRow As DataGridViewRow
                        _newRow = New DataGridViewRow()
                        _newRow.CreateCells(_dgvTop.dgvShowInfo)

                        _newRow.Cells(COL_ID).Value = Nothing
                        _newRow.Cells(COL_ID).ReadOnly = True
                        _newRow.Cells(COL_NAME).Value = Nothing
                        _newRow.Cells(COL_NAME).ReadOnly = False
                        _newRow.Cells(COL_COMP).Value = Nothing
                        _newRow.Cells(COL_COMP).ReadOnly = False
                        _newRow.Cells(COL_ADDR).Value = Nothing
                        _newRow.Cells(COL_ADDR).ReadOnly = False
                        _newRow.Cells(COL_EMAIL).Value = Nothing
                        _newRow.Cells(COL_EMAIL).ReadOnly = False
                        _newRow.Cells(COL_TEL).Value = Nothing
                        _newRow.Cells(COL_TEL).ReadOnly = False

                        .dgvShowInfo.Rows.Add(_newRow)
                    End With

                    With _dgvBottom
                        .lblTopBarTitle.Text = My.Resources.StringResources.TecnicosDisponibles
                        .dgvShowInfo.Columns(COL_NAME).HeaderText = My.Resources.StringResources.NombreDelTecnico
                        .dgvShowInfo.Columns(COL_COMP).HeaderText = My.Resources.StringResources.NombreDeLaEmpresa
                        .dgvShowInfo.Columns(COL_ADDR).HeaderText = My.Resources.StringResources.Direccion
                        .dgvShowInfo.Columns(COL_EMAIL).HeaderText = My.Resources.StringResources.Email
                        .dgvShowInfo.Columns(COL_TEL).HeaderText = My.Resources.StringResources.Tlf
                        .dgvShowInfo.Columns(COL_NAME).Visible = True
                        .dgvShowInfo.Columns(COL_COMP).Visible = True
                        .dgvShowInfo.Columns(COL_ADDR).Visible = True
                        .dgvShowInfo.Columns(COL_EMAIL).Visible = True
                        .dgvShowInfo.Columns(COL_TEL).Visible = True
                    End With
                    ' Rows for this list are added through pAddContactEntry.
                    clsNEOcGUI.raisePrefsRequestContactInfo()
                Case My.Resources.StringResources.Idioma
                    With _dgvTop
                        ' The language view is display only; the current language changes only
                        ' through Load.
                        .dgvShowInfo.ReadOnly = True
                        .lblTopBarTitle.Text = My.Resources.StringResources.IdiomaSeleccionado
                        .dgvShowInfo.Columns(COL_DESC).HeaderText = My.Resources.StringResources.Descripcion
                        .dgvShowInfo.Columns(COL_PROF).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_PASS1).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_PASS2).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_PASS2 + 1).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_DESC).Visible = True
                        .dgvShowInfo.Columns(COL_PROF).Visible = False
                        .dgvShowInfo.Columns(COL_PASS1).Visible = False
                        .dgvShowInfo.Columns(COL_PASS2).Visible = False
                        .dgvShowInfo.Columns(COL_PASS2 + 1).Visible = False
                        Dim _newRow As DataGridViewRow
                        _newRow = New DataGridViewRow()
                        _newRow.CreateCells(_dgvTop.dgvShowInfo)

                        _newRow.Cells(COL_ID).Value = Nothing
                        _newRow.Cells(COL_ID).ReadOnly = True
                        _newRow.Cells(COL_DESC).Value = Nothing
                        ' Both cells are read-only as well, so nothing in this row can be typed
                        ' into.
                        _newRow.Cells(COL_DESC).ReadOnly = True

                        .dgvShowInfo.Rows.Add(_newRow)
                    End With

                    With _dgvBottom
                        .lblTopBarTitle.Text = My.Resources.StringResources.IdiomasDisponibles
                        .dgvShowInfo.Columns(COL_DESC).HeaderText = My.Resources.StringResources.Descripcion
                        .dgvShowInfo.Columns(COL_PROF).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_PASS1).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_PASS2).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_PASS2 + 1).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_DESC).Visible = True
                        .dgvShowInfo.Columns(COL_PROF).Visible = False
                        .dgvShowInfo.Columns(COL_PASS1).Visible = False
                        .dgvShowInfo.Columns(COL_PASS2).Visible = False
                        .dgvShowInfo.Columns(COL_PASS2 + 1).Visible = False
                    End With
                    ' pAddLangEntry fills the list and pAddLangSelected fills row 0 of the top
                    ' grid.
                    clsNEOcGUI.raisePrefsRequestLanguages()
                Case My.Resources.StringResources.FechaYHora
                    With _dgvTop
                        .dgvShowInfo.ReadOnly = True
                        .lblTopBarTitle.Text = My.Resources.StringResources.FechaYHora
                        ' In this view column 1 shows the live time and column 2 shows the chosen
                        ' date format.
                        .dgvShowInfo.Columns(COL_TIME).HeaderText = My.Resources.StringResources.Hora
                        .dgvShowInfo.Columns(COL_DATE).HeaderText = My.Resources.StringResources.Fecha
                        .dgvShowInfo.Columns(COL_DATE + 1).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_DATE + 2).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_DATE + 3).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_TIME).Visible = True
                        .dgvShowInfo.Columns(COL_DATE).Visible = True
                        .dgvShowInfo.Columns(COL_DATE + 1).Visible = False
                        .dgvShowInfo.Columns(COL_DATE + 2).Visible = False
                        .dgvShowInfo.Columns(COL_DATE + 3).Visible = False
                        Dim _newRow As DataGridViewRow
                        _newRow = New DataGridViewRow()
                        _newRow.CreateCells(_dgvTop.dgvShowInfo)

                        _newRow.Cells(COL_ID).Value = Nothing
                        _newRow.Cells(COL_ID).ReadOnly = True
                        _newRow.Cells(COL_TIME).Value = Nothing
                        _newRow.Cells(COL_TIME).ReadOnly = True
                        _newRow.Cells(COL_DATE).Value = Nothing
                        _newRow.Cells(COL_DATE).ReadOnly = True

                        ' The timer is started right after the row exists, since each tick writes
                        ' into row 0.
                        .dgvShowInfo.Rows.Add(_newRow)

                        ' TMR: HH:mm:ss
                        Me._tmrTime.Start()
                    End With

                    With _dgvBottom
                        .lblTopBarTitle.Text = My.Resources.StringResources.FormatosDeFechaDisponibles
                        .dgvShowInfo.Columns(COL_TIME).HeaderText = My.Resources.StringResources.Descripcion
                        .dgvShowInfo.Columns(COL_DATE).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_DATE + 1).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_DATE + 2).HeaderText = String.Empty
                        .dgvShowInfo.Columns(COL_DATE + 3).HeaderText = String.Empty
                        ' The bottom grid shows only the format description in column 1.
                        .dgvShowInfo.Columns(COL_TIME).Visible = True
                        .dgvShowInfo.Columns(COL_DATE).Visible = False
                        .dgvShowInfo.Columns(COL_DATE + 1).Visible = False
                        .dgvShowInfo.Columns(COL_DATE + 2).Visible = False
                        .dgvShowInfo.Columns(COL_DATE + 3).Visible = False
                    End With
                    ' pAddDateFormatEntry and pAddDateFormatSelected receive the results of this
                    ' request.
                    clsNEOcGUI.raisePrefsRequestDateFormats()
            End Select
        End If
    End Sub

    ' CRUD MENU
    Private Sub pMenuLoad()
        ' EndEdit commits any cell still being edited in the top grid, so the values read
        ' afterwards are current; New, Edit, Remove and Save do the same.
        Me._dgvTop.dgvShowInfo.EndEdit()

        ' The active view is found by the node text at _currentFilterIndex, which is why the node
        ' order from the constructor matters.
        Dim tableSelector As String = _tvFilter.Nodes(_currentFilterIndex).Text

        If tableSelector = My.Resources.StringResources.Idioma Then
            ' Nothing happens unless exactly one list row is selected.
            If Me._dgvBottom.dgvShowInfo.SelectedRows.Count = 1 Then
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_ID).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_ID).Value
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_DESC).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_DESC).Value
                ' The edit row is updated immediately, and the description, not the ID, is passed
                ' on with the language request.
                clsNEOcGUI.raisePrefsSetLanguage(Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_DESC).Value)
            End If
        ElseIf tableSelector = My.Resources.StringResources.FechaYHora Then
            If Me._dgvBottom.dgvShowInfo.SelectedRows.Count = 1 Then
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_ID).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_ID).Value
                ' The list keeps the format in column 1, but the edit row shows it in column 2
                ' (COL_DATE), next to the clock.
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_DATE).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_DESC).Value
                clsNEOcGUI.raisePrefsSetDateFormat(Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_DESC).Value)

            End If
        End If
    End Sub

    '
    ' FIXED: A partir de ahora no puede haber más de una fila de inserción a la vez.
    Private Sub pMenuNew()
        Me._dgvTop.dgvShowInfo.EndEdit()

        ' Reuses the single edit row instead of adding another: blanking it, ID included, makes
        ' the next Save add a record.
        pClearEditRow()
    End Sub

    Private Sub pMenuEdit()
        Me._dgvTop.dgvShowInfo.EndEdit()

        Dim fsTableSelector As String = _tvFilter.Nodes(_currentFilterIndex).Text

        If fsTableSelector = My.Resources.StringResources.Usuarios Then
            If Me._dgvBottom.dgvShowInfo.SelectedRows.Count = 1 Then
                ' The ID is copied as well; a non-Nothing ID is what makes pMenuSave take the edit
                ' path.
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_ID).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_ID).Value
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_NAME).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_NAME).Value
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_PROF).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_PROF).Value
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_PASS1).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_PASS1).Value
                ' The confirmation cell is filled from the same password column, so it starts
                ' equal to the stored password.
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_PASS2).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_PASS1).Value

                Me._selectedEditRow = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Index
                ' The name is kept as the key of the record being edited, because the user may
                ' change the name cell before saving.
                Me._selectedEditName = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_NAME).Value
            End If
        ElseIf fsTableSelector = My.Resources.StringResources.InformaciónDeContacto Then
            If Me._dgvBottom.dgvShowInfo.SelectedRows.Count = 1 Then
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_ID).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_ID).Value
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_NAME).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_NAME).Value
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_COMP).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_COMP).Value
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_ADDR).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_ADDR).Value
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_EMAIL).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_EMAIL).Value
                Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_TEL).Value = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_TEL).Value

                Me._selectedEditRow = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Index
                ' Contact records are keyed by the technician name in column 1, in the same way
                ' users are keyed by their user name.
                Me._selectedEditName = Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_NAME).Value
            End If
        End If
    End Sub

    Private Sub pMenuRemove()
        Me._dgvTop.dgvShowInfo.EndEdit()

        Dim fsTableSelector As String = _tvFilter.Nodes(_currentFilterIndex).Text

        If fsTableSelector = My.Resources.StringResources.Usuarios Then
            If Me._dgvBottom.dgvShowInfo.SelectedRows.Count = 1 Then
                ' The delete request passes the user name from column 1, not the ID.
                clsNEOcGUI.raisePrefsDeleteUser(Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_NAME).Value)
            End If
        ElseIf fsTableSelector = My.Resources.StringResources.InformaciónDeContacto Then
            If Me._dgvBottom.dgvShowInfo.SelectedRows.Count = 1 Then

                clsNEOcGUI.raisePrefsDeleteContactInfo(Me._dgvBottom.dgvShowInfo.SelectedRows(0).Cells(COL_NAME).Value)

            End If
        End If
    End Sub

    ' SAVE CRUD
    Private Sub pMenuSave()
        ' The edit row must be committed before validation, or the last typed value would be
        ' missing.
        Me._dgvTop.dgvShowInfo.EndEdit()

        Dim _tableSelector As String = _tvFilter.Nodes(_currentFilterIndex).Text

        If _tableSelector = My.Resources.StringResources.Usuarios Then
            ' The name is trimmed, but after check 1 below it can only equal the untrimmed text;
            ' both values are Nothing-safe through the If fallback to "".
            Dim _nombre As String = (If(Me._dgvTop.dgvShowInfo.Item(COL_NAME, 0).Value?.ToString(), "")).Trim
            Dim _contra1 As String = If(Me._dgvTop.dgvShowInfo.Item(COL_PASS1, 0).Value?.ToString(), "")
            Dim _contra2 As String = If(Me._dgvTop.dgvShowInfo.Item(COL_PASS2, 0).Value?.ToString(), "")

            Dim strUntrimmedUserName = If(Me._dgvTop.dgvShowInfo.Item(COL_NAME, 0).Value?.ToString(), "")

            ' 1.) LEADING OR TRAILING SPACES ARE INVALID: Show warning.
            If (strUntrimmedUserName.Trim() <> strUntrimmedUserName) Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.PrefsUsuarioNombreEspacios,
                                          STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Return
            End If

            ' 2.) INVALID AT-SIGN: Show warning.
            If (strUntrimmedUserName.Contains("@")) Then
                ' If the User name contains a '@' character then it automatically is considered as a valid 'email'.
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.PrefsUsuarioNombreArroba,
                                      STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Return
            End If

            ' MAX LEN VALIDATIONS
            If (strUntrimmedUserName.Length > MAX_LEN_USERNAME) Then

                clsNEOcGUI.foShowOkDialog(String.Format(My.Resources.StringResources.PrefsUsuarioNombreMaxCaracteres, MAX_LEN_USERNAME),
                                          STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Return
            End If

            ' Each password is limited to 64 characters on its own. Matching the two passwords is
            ' left to the receiver of the event.
            If (_contra1.Length > MAX_LEN_PASSWORD) Then

                clsNEOcGUI.foShowOkDialog(String.Format(My.Resources.StringResources.PrefsContrasenaMaxCaracteres, MAX_LEN_PASSWORD),
                                          STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Return
            End If

            If (_contra2.Length > MAX_LEN_PASSWORD) Then

                clsNEOcGUI.foShowOkDialog(String.Format(My.Resources.StringResources.PrefsContrasenaConfirmacionMaxCaracteres, MAX_LEN_PASSWORD),
                                          STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Return
            End If

            ' A non-Nothing ID means the row came from Edit, so the name kept by Edit is passed
            ' together with the new name; a blank ID adds a new user.
            If Not (Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_ID).Value Is Nothing) Then
                ' The old name is the one kept by Edit, and is passed together with the new name.
                clsNEOcGUI.raisePrefsEditUser(_selectedEditName,
                                              _nombre,
                                              Me._dgvTop.dgvShowInfo.Item(COL_PROF, 0).Value,
                                              _contra1,
                                              _contra2)
            Else
                clsNEOcGUI.raisePrefsAddUser(_nombre,
                                             Me._dgvTop.dgvShowInfo.Item(COL_PROF, 0).Value,
                                             _contra1,
                                             _contra2)
            End If
        ElseIf _tableSelector = My.Resources.StringResources.InformaciónDeContacto Then
            ' Contact information uses the same ID test to choose between edit and add, but its
            ' fields are passed as they are, without checks.
            If Not (Me._dgvTop.dgvShowInfo.Rows(0).Cells(COL_ID).Value Is Nothing) Then
                clsNEOcGUI.raisePrefsEditContactInfo(_selectedEditName,
                                                     Me._dgvTop.dgvShowInfo.Item(COL_NAME, 0).Value,
                                                     Me._dgvTop.dgvShowInfo.Item(COL_COMP, 0).Value,
                                                     Me._dgvTop.dgvShowInfo.Item(COL_ADDR, 0).Value,
                                                     Me._dgvTop.dgvShowInfo.Item(COL_EMAIL, 0).Value,
                                                     Me._dgvTop.dgvShowInfo.Item(COL_TEL, 0).Value)
            Else
                clsNEOcGUI.raisePrefsAddContactInfo(Me._dgvTop.dgvShowInfo.Item(COL_NAME, 0).Value,
                                                    Me._dgvTop.dgvShowInfo.Item(COL_COMP, 0).Value,
                                                    Me._dgvTop.dgvShowInfo.Item(COL_ADDR, 0).Value,
                                                    Me._dgvTop.dgvShowInfo.Item(COL_EMAIL, 0).Value,
                                                    Me._dgvTop.dgvShowInfo.Item(COL_TEL, 0).Value)
            End If
        End If
    End Sub

    '
    ' GRID
    '
    Private Sub pEditCell(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' A row index of -1 is the header row; a double-click on any data cell starts editing the
        ' current cell of the top grid.
        If e.RowIndex <> -1 Then
            Me._dgvTop.dgvShowInfo.BeginEdit(True)
        End If

    End Sub

    Private Sub pCellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs)

    End Sub

    Private Sub pCellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)

        ' Repainting the edited cell runs CellFormatting again, so a password is shown as
        ' asterisks as soon as editing ends.
        Me._dgvTop.dgvShowInfo.UpdateCellValue(e.ColumnIndex, e.RowIndex)

    End Sub

    Private Sub pTopClearSelection(sender As Object, e As EventArgs)
        ' Handler for the top grid's SelectionChanged event; clearing the selection here leaves
        ' the edit row unhighlighted.
        Me._dgvTop.dgvShowInfo.ClearSelection()
    End Sub

    '
    ' FIXED: Pasando el texto sujeto a un evento a asteriscos.
    Private Sub pCellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        ' Only the display value changes; the cell keeps the real text. For example, "abc12" in
        ' column 3 or 4 is shown as "*****". Other views use those columns for the address and
        ' email, so they are left unmasked.
        If _tvFilter.Nodes(_currentFilterIndex).Text = My.Resources.StringResources.Usuarios Then
            If e.ColumnIndex = COL_PASS1 Or e.ColumnIndex = COL_PASS2 Then
                If Not e.Value Is Nothing Then
                    e.Value = New String("*"c, e.Value.ToString().Length)
                End If
            End If
        End If
    End Sub

    Private Sub pEditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs)
        If _tvFilter.Nodes(_currentFilterIndex).Text = My.Resources.StringResources.Usuarios Then
            ' The column comes from the top grid's current cell, since this handler is attached
            ' only to the top grid.
            Dim colIndex As Integer = Me._dgvTop.dgvShowInfo.CurrentCell.ColumnIndex
            If colIndex = COL_PASS1 Or colIndex = COL_PASS2 Then

                ' Limita el máximo de asteriscos a MAX_LEN_PASSWORD.
                Dim pass2Textbox As TextBox = CType(e.Control, TextBox)
                If pass2Textbox IsNot Nothing Then
                    ' The editing control masks typed characters and allows at most 64 of them.
                    pass2Textbox.PasswordChar = "*"c
                    pass2Textbox.MaxLength = MAX_LEN_PASSWORD
                End If
            ElseIf colIndex = COL_NAME Then

                ' Limita el total de caracteres del Username a MAX_LEN_USERNAME (máximo de caracteres del VarChar).
                Dim pass2Textbox As TextBox = CType(e.Control, TextBox)
                If pass2Textbox IsNot Nothing Then
                    ' The grid reuses its editing text box from cell to cell, so the mask is
                    ' cleared here. Otherwise a name typed after editing a password would be
                    ' hidden.
                    pass2Textbox.PasswordChar = Nothing
                    pass2Textbox.MaxLength = MAX_LEN_USERNAME
                End If

            End If
        Else
            ' FIXED: Evita que el enmascarado de contraseña sea aplicado a los demás campos.
            Dim pass2Textbox As TextBox = CType(e.Control, TextBox)
            ' The same reset is needed in the other views, because a text box masked in the users
            ' view could be reused for a contact or other field.
            If pass2Textbox IsNot Nothing Then
                ' Casting nulo como desproteger la contraseñas.
                pass2Textbox.PasswordChar = Nothing

            End If
        End If
    End Sub

    Private Sub pTmrTimeTick()
        ' Writes the current time as hours, minutes and seconds in 24-hour form into row 0; the
        ' timer runs only while the date and time view is shown, so that row exists.
        Me._dgvTop.dgvShowInfo.Item(COL_TIME, 0).Value = Now.ToString("HH:mm:ss")
    End Sub

End Class

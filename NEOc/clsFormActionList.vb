' Builds a two-pane panel for browsing and composing device actions. The lower grid lists one
' action per row, keyed by its ID. The upper one-row grid composes a new action and is shown only
' in configuration mode. pShowList sets the VA/config mode, and pRequestActionList marks the list
' stale and raises the start event; rows then arrive through pAddActionListEntry, and
' pDataRefreshed prunes rows whose IDs are no longer valid and re-sorts. Cell edits pass through
' pCellBeginEdit, which stores the old value in _oldCellVal, and pCellEndEdit, which dispatches to
' pUpdateRowCellsArgs and pUpdateRowCellsReadOnly. Toolbar buttons raise add, edit, delete and
' apply events carrying the action object kept in the argument cell's Tag.
Imports System.ComponentModel
Imports NEOc.clsNEOcGUI

''' <summary>
''' Clase que implementa la ventana de listado de acciones
''' </summary>
''' <remarks></remarks>
Public Class clsFormActionList
    Implements IDisposable

#Region "Private Properties"
    ''' <summary>
    ''' One-row grid in the upper pane where a new action is composed; every method that touches it
    ''' addresses its single row by index 0, so the grid must never hold more or fewer rows once
    ''' pAddRowAdd has run.
    ''' </summary>
    Public WithEvents frmActionEditDatagrid As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Lower grid with one row per action, matched to incoming entries by the text in its ID column
    ''' and re-sorted by pDoSort after each refresh.
    ''' </summary>
    Public WithEvents frmActionListDatagrid As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Declared as Object, so the calls made on it (pShow, fbEditorIsVisible, hWindowClose,
    ''' Dispose) are resolved late; it holds only the editor most recently created by
    ''' pOpenActionEditor.
    ''' </summary>
    Public WithEvents frmActionEditor As Object = Nothing

    ''' <summary>
    ''' Set inside the disposing branch so that a second Dispose call does nothing.
    ''' </summary>
    Private _disposed As Boolean = False                        ' Nos indica si el objeto está already disposed
    ''' <summary>
    ''' Raised by pNeedDataRefresh, pRequestActionList and pRaiseStartActionManagement and lowered
    ''' by pDataRefreshed; while it is False, pDataRefreshed skips pruning and sorting entirely.
    ''' </summary>
    Private _needDataRefresh As Boolean = False                 ' Nos indica si necesita actualizar datagrid con la últimas modificaciones hechas en la edición
    ''' <summary>
    ''' Index of the last row that was validly selected alone; pSelectionChanged uses it to restore
    ''' a selection when the grid reports a selected row with a negative index.
    ''' </summary>
    Private _selectedRow As Integer = 0                         ' Fila seleccionada
    ''' <summary>
    ''' Written by pCellBeginEdit and compared in pCellEndEdit to decide whether an edit changed
    ''' anything; a single field serves both grids, so it holds whichever cell began editing last.
    ''' </summary>
    Private _oldCellVal As Object = Nothing                     ' Valor de celda antiguo antes de ser modificado con fbEditCell
    ''' <summary>
    ''' Picks the VA or PA option list for the entry row's type combo, the command subtype list, the
    ''' row read-only rule in pAddActionListEntry, and the permission check that enables the list
    ''' buttons.
    ''' </summary>
    Private _isVA As Boolean = False                            ' Muestra acciones VA o PA
    ''' <summary>
    ''' Copied from pShowList; when True, pRequestActionList makes the list grid editable and the
    ''' entry pane with both toolbars is shown.
    ''' </summary>
    Private _isConfig As Boolean = False                        ' Muestra si está en modo configuración
    ''' <summary>
    ''' Filled from the grid's own SortedColumn by pDoSort and pClearList; pDoSort reloads it from
    ''' the grid on each call before sorting.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn                ' Última columna pulsada para ordenar
    ''' <summary>
    ''' Declared without a type, so it is an Object holding a SortOrder value; pDoSort maps it to a
    ''' ListSortDirection before calling Sort.
    ''' </summary>
    Private _sortDirection                                      ' Última dirección pulsada 
    ''' <summary>
    ''' Localized labels read from the string resources when the object is created, one per kind of
    ''' operation.
    ''' </summary>
    Private ACTION_ADD As String = My.Resources.StringResources.Añadir            ' Constantes para los mensajes de error
    Private ACTION_DELETE As String = My.Resources.StringResources.Eliminar
    Private ACTION_EDIT As String = My.Resources.StringResources.Editar
    Private ACTION_DUP As String = My.Resources.StringResources.Duplicar
    '''' Componentes de la lista
    Friend btnDeleteSelectedAction As ToolStripButton
    ''' <summary>
    ''' The first three buttons go on the list toolbar and act on selected rows; the rest go on the
    ''' entry toolbar and act on the entry row. Most of them start disabled and are switched by
    ''' selection changes or by the type chosen in a row.
    ''' </summary>
    Friend btnEditSelectedAction As ToolStripButton
    Friend btnDuplicateSelectedAction As ToolStripButton
    Friend btnAddNewAction As ToolStripButton
    Friend btnReplaceSelectedAction As ToolStripButton
    Friend btnEditNewAction As ToolStripButton
    Friend btnClear As ToolStripButton

#Disable Warning IDE1006 ' Estilos de nombres
#Disable Warning IDE1006 ' Estilos de nombres
    ''' <summary>
    ''' Split host that callers place in their own window; Panel1 holds the entry grid and Panel2
    ''' the list grid, and it stays hidden until pShowList shows it.
    ''' </summary>
    Public frmActionsPanel As SplitContainer            ' Controles que implementa la ventana

    ''' <summary>
    ''' Values are column positions in the list grid. Columns are added in exactly this order and
    ''' every cell access uses these values, so reordering the enum or the additions in the
    ''' constructor would send values to the wrong cells. INUSE, VA and PA must stay last because
    ''' they are added as separate checkbox columns.
    ''' </summary>
    Private Enum COLS               ' Nombre de las cabeceras del listado
        ID = 0
        NAME
        DESC
        TYPE
        SUBTYPE
        ARGUMENT
        INUSE
        VA
        PA
    End Enum

    ''' <summary>
    ''' Column positions in the entry grid, which has no ID column, so each name sits one position
    ''' lower than in COLS; code that serves both grids chooses between the two sets with an editRow
    ''' or inAddMode flag.
    ''' </summary>
    Private Enum COLS_EDIT          ' Nombre de las cabeceras del listado
        NAME = 0
        DESC
        TYPE
        SUBTYPE
        ARGUMENT
    End Enum

#End Region

#Enable Warning IDE1006 ' Estilos de nombres
#Enable Warning IDE1006 ' Estilos de nombres

    ''' <summary>
    ''' Builds the split host, then the list grid, then the entry grid, and only then places both
    ''' grids in their panels. The entry row is created by pAddRowAdd during construction while
    ''' _isVA is still False, so its type combo starts with the PA option list until pShowList
    ''' switches mode.
    ''' </summary>
    Public Sub New()
        ''' <summary>
        ''' Constructor de objeto. Genera la ventana y añade los controles
        ''' </summary>
        ''' <remarks></remarks>

        '' Configuramos host de control de acciones
        ''
        Me.frmActionsPanel = New SplitContainer
        ' The splitter is fixed because its position is computed by hFrmActionPanelResize, which
        ' sizes the upper pane to fit exactly the header and the single entry row.
        With Me.frmActionsPanel
            .Dock = DockStyle.Fill
            .Orientation = Orientation.Horizontal
            'Panel horizontal
            .IsSplitterFixed = True
            AddHandler .Resize, New EventHandler(AddressOf Me.hFrmActionPanelResize)
        End With

        '' Añadimos ventana a lista de acciones
        ''
        frmActionListDatagrid = New clsFrmDatagridTemplate
        With frmActionListDatagrid
            ' A form must stop being top-level before it can be placed inside another control's
            ' Controls collection.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Show()

            'Altura de la barra de titulo
            .pnlTopBar.Height = 25
            .lblTopBarTitle.Text = My.Resources.StringResources.Acciones

            'Caracteristicas del datagrid
            With .dgvShowInfo
                ' Editing starts on a keystroke, or on a double-click through pEditCell, which
                ' calls BeginEdit directly.
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                'Sólo lectura
                .ReadOnly = True
                ' Row heights grow with wrapped text, which is why names, descriptions and
                ' arguments set WrapMode below.
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                .MultiSelect = True
                .AllowUserToResizeColumns = True
                'Para no poder cambiar altura de fila por el usuario
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                ' In Fill mode, the FillWeight values set on each column share out the spare
                ' width; for example, ARGUMENT's weight of 300 gets twice the share of NAME's
                ' weight of 150.
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                'Columnas del datagrid
                .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
                ' The column's position equals its COLS value only because columns are added in
                ' enum order, and every later lookup relies on that position.
                With .Columns(COLS.ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .MinimumWidth = 35
                    .Width = 35
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.False
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
                With .Columns(COLS.NAME)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 150
                    ' NAME and DESC are marked editable here, but the grid itself starts
                    ' read-only, so they only become editable once pRequestActionList lifts the
                    ' grid-level flag in configuration mode.
                    .ReadOnly = False
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With
                ' Caps what can be typed in the editing box at 31 characters; values written from
                ' code are not limited by this.
                CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31

                .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
                With .Columns(COLS.DESC)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 150
                    .ReadOnly = False
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With
                ' Descriptions typed by the user are capped at 63 characters in the same way.
                CType(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63

                .Columns.Add(COLS.TYPE, My.Resources.StringResources.Tipo)
                With .Columns(COLS.TYPE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 65
                    .Width = 65
                    .FillWeight = 65
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS.SUBTYPE, My.Resources.StringResources.Subtipo)
                With .Columns(COLS.SUBTYPE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 65
                    .Width = 65
                    .FillWeight = 65
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS.ARGUMENT, My.Resources.StringResources.Argumento)
                With .Columns(COLS.ARGUMENT)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 80
                    .FillWeight = 300
                    ' ARGUMENT is editable at column level, but pAddActionListEntry locks each
                    ' argument cell again except for delay actions, which are typed in place.
                    .ReadOnly = False
                    .Resizable = DataGridViewTriState.False
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With

                ' The flag columns are built explicitly as checkbox columns because Columns.Add
                ' with a name and a header creates a text column; they are given headers but no
                ' names, so code reaches them only by position.
                Dim ccbcInUse As New DataGridViewCheckBoxColumn
                With ccbcInUse
                    .HeaderText = My.Resources.StringResources.EnUso
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .MinimumWidth = 50
                    .Width = 50
                    .FillWeight = 50
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Resizable = DataGridViewTriState.False
                    .CellTemplate = New DataGridViewCheckBoxCell()
                    .ReadOnly = True
                End With
                .Columns.Add(ccbcInUse)

                Dim ccbcVA As New DataGridViewCheckBoxColumn
                With ccbcVA
                    .HeaderText = My.Resources.StringResources.VA
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .MinimumWidth = 40
                    .Width = 40
                    .FillWeight = 40
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Resizable = DataGridViewTriState.False
                    .CellTemplate = New DataGridViewCheckBoxCell()
                    .ReadOnly = True
                    .Visible = True
                End With
                .Columns.Add(ccbcVA)

                Dim ccbPA As New DataGridViewCheckBoxColumn
                With ccbPA
                    .HeaderText = My.Resources.StringResources.PA
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .MinimumWidth = 40
                    .Width = 40
                    .FillWeight = 40
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Resizable = DataGridViewTriState.False
                    .CellTemplate = New DataGridViewCheckBoxCell()
                    .ReadOnly = True
                End With
                .Columns.Add(ccbPA)

                'Eventos sobre celdas
                AddHandler .CellDoubleClick, AddressOf pEditCell
                AddHandler .CellEndEdit, AddressOf pCellEndEdit
                AddHandler .CellBeginEdit, AddressOf pCellBeginEdit
                ' SortCompare lets pSortCompare order the ID column numerically; columns it leaves
                ' unhandled fall back to the grid's default comparison.
                AddHandler .SortCompare, AddressOf pSortCompare

                ' pSelectionChanged keeps a single valid selection; button enabling is handled
                ' separately by the template's own selection event in
                ' frmActionListDatagrid_SelectionChanged.
                AddHandler .SelectionChanged, AddressOf pSelectionChanged
                ' Double-clicking a header resets that column's width through
                ' pSetDefaultColumnWidth.
                AddHandler .ColumnHeaderMouseDoubleClick, AddressOf pSetDefaultColumnWidth
            End With

            ' Boton de editar acción
            btnEditSelectedAction = New ToolStripButton
            With btnEditSelectedAction
                .Image = My.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.EditarSeleccionada & My.Resources.StringResources.PuntosSuspensivos
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                ' Starts disabled; frmActionListDatagrid_SelectionChanged enables it for a single
                ' selected row whose type has an editor and whose permissions allow it.
                .Enabled = False
                AddHandler .Click, AddressOf pEditSelectedActionMouseClick
            End With

            ' Boton de eliminar acción
            btnDeleteSelectedAction = New ToolStripButton
            With btnDeleteSelectedAction
                .Image = My.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.EliminarSeleccionada
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf pDeleteSelectedActionMouseClick
            End With

            ' Boton de duplicar acción
            btnDuplicateSelectedAction = New ToolStripButton
            With btnDuplicateSelectedAction
                .Image = My.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.Duplicar
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = False
                AddHandler .Click, AddressOf pDuplicateSelectedActionMouseClick
            End With

            ' The list toolbar is shown here, but pShowList hides it again outside configuration
            ' mode.
            .tsToolBar.Items.AddRange(New ToolStripItem() {btnEditSelectedAction, btnDeleteSelectedAction, btnDuplicateSelectedAction})
            .tsToolBar.Show()
        End With

        '' Añadimos ventana de edición de acciones
        ''
        frmActionEditDatagrid = New clsFrmDatagridTemplate
        ' Under Mono the scroll bar shows only after the grid's first layout; the splitter is set again then.
        AddHandler frmActionEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).Single().VisibleChanged, AddressOf hFrmActionPanelResize
        With frmActionEditDatagrid
            .TopLevel = False
            ' Docked to the top, with its height set by hFrmActionPanelResize rather than by the
            ' docking.
            .Dock = DockStyle.Top
            .Show()

            'Altura de la barra de titulo
            .lblTopBarTitle.Text = My.Resources.StringResources.NuevaAccion
            .pnlTopBar.Height = 25

            'Características del datagrid
            With .dgvShowInfo
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                'Sólo lectura
                .ReadOnly = False
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                .MultiSelect = True
                .AllowUserToResizeColumns = True
                'Para no poder cambiar altura de fila por el usuario
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                'Columnas del datagrid
                .Columns.Add(COLS_EDIT.NAME, My.Resources.StringResources.Nombre)
                With .Columns(COLS_EDIT.NAME)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 150
                    .ReadOnly = False
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With
                CType(.Columns(COLS_EDIT.NAME), DataGridViewTextBoxColumn).MaxInputLength = 31

                .Columns.Add(COLS_EDIT.DESC, My.Resources.StringResources.Descripcion)
                With .Columns(COLS_EDIT.DESC)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 150
                    .ReadOnly = False
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With
                CType(.Columns(COLS_EDIT.DESC), DataGridViewTextBoxColumn).MaxInputLength = 63

                .Columns.Add(COLS_EDIT.TYPE, My.Resources.StringResources.Tipo)
                With .Columns(COLS_EDIT.TYPE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 65
                    .Width = 65
                    .FillWeight = 65
                    ' TYPE is the only structured field the user can pick first in the entry row;
                    ' its cell is replaced by a combo cell in pAddRowAdd.
                    .ReadOnly = False
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS_EDIT.SUBTYPE, My.Resources.StringResources.Subtipo)
                With .Columns(COLS_EDIT.SUBTYPE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 65
                    .Width = 65
                    .FillWeight = 65
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS_EDIT.ARGUMENT, My.Resources.StringResources.Argumento)
                With .Columns(COLS_EDIT.ARGUMENT)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 80
                    .FillWeight = 300
                    ' The argument is locked at first because most types edit it through the
                    ' action editor dialog; pUpdateRowCellsReadOnly opens the column for types
                    ' that allow it.
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.False
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With

                'Fila de añadir
                pAddRowAdd()

                'Eventos sobre celdas
                AddHandler .CellDoubleClick, AddressOf pEditCell
                ' Handlers are registered after the entry row exists, so building that row raises
                ' none of them; CellValueChanged is wired only on this grid, to resize the pane
                ' when the row's height changes.
                AddHandler .CellEndEdit, AddressOf pCellEndEdit
                AddHandler .CellBeginEdit, AddressOf pCellBeginEdit
                AddHandler .CellValueChanged, AddressOf pCellValueChanged
            End With

            ' Boton de añadir acción
            btnAddNewAction = New ToolStripButton
            With btnAddNewAction
                .Image = My.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.Añadir
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                ' Always enabled; pAddNewActionMouseClick itself refuses to add a row whose
                ' argument Tag is still empty and shows a warning instead.
                .Enabled = True
                AddHandler .Click, AddressOf pAddNewActionMouseClick
            End With

            btnReplaceSelectedAction = New ToolStripButton
            With btnReplaceSelectedAction
                .Image = My.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.Reemplazar
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                ' Its Enabled state follows the list selection in
                ' frmActionListDatagrid_SelectionChanged, while Visible is left False here.
                .Enabled = False
                .Visible = False
                AddHandler .Click, AddressOf pReplaceSelectedActionMouseClick
            End With

            ' Boton de editar acción
            btnEditNewAction = New ToolStripButton
            With btnEditNewAction
                .Image = My.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.Editar & My.Resources.StringResources.PuntosSuspensivos
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                ' Enabled by pUpdateRowCellsArgs when the chosen type is edited through the editor
                ' dialog, and disabled for delay and undo, which have no dialog.
                .Enabled = False
                AddHandler .Click, AddressOf pEditNewActionMouseClick
            End With

            ' Boton de limpiar
            btnClear = New ToolStripButton
            With btnClear
                .Image = My.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = cDEFAULT_BUTTON_HEIGHT
                .Text = My.Resources.StringResources.Reset
                .Margin = New Padding(3, 0, 3, 0)
                .BackColor = Color.Transparent
                .Enabled = True
                ' Reset goes through pClearAddRow, which rebuilds the type combo for the current
                ' mode and locks subtype and argument again.
                AddHandler .Click, AddressOf pClearAddRow
            End With

            .tsToolBar.Items.AddRange(New ToolStripItem() {btnAddNewAction, btnReplaceSelectedAction, btnEditNewAction, btnClear})
            ' Hidden until pShowList enters configuration mode.
            .tsToolBar.Hide()
        End With

        ' Asignamos paneles de la ventana
        Me.frmActionsPanel.Panel2.Controls.Add(frmActionListDatagrid)
        Me.frmActionsPanel.Panel1.Controls.Add(frmActionEditDatagrid)
        Me.frmActionsPanel.Panel1Collapsed = True
        ' Stays hidden until pShowList shows it, so callers can add the panel to a window at once.
        Me.frmActionsPanel.Hide()
    End Sub

    ''' <summary>
    ''' Disposes the list grid form and any open editor when called with disposing True; with False
    ''' it does nothing, not even set _disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ''' <summary>
        ''' Destructor de objeto
        ''' </summary>
        ''' <remarks></remarks>

        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True

                Me.frmActionListDatagrid.Dispose()
                ' The editor is late-bound, so its Dispose is resolved at run time.
                If Me.frmActionEditor IsNot Nothing Then Me.frmActionEditor.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the disposing path once and removes the object from the finalization queue.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns an Object; it reports False when no editor has
    ''' been created, otherwise whatever the editor reports.
    ''' </summary>
    Public Function fbEditorIsVisible()
        ''' <summary>
        ''' Chequea si el editor de acciones está visible
        ''' </summary>
        ''' <returns>devuelve true o false</returns>
        ''' <remarks></remarks>

        If Me.frmActionEditor IsNot Nothing Then
            Return Me.frmActionEditor.fbEditorIsVisible()
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Lets callers know that a list request is pending and pDataRefreshed is still expected.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        ''' <summary>
        ''' Indica si hay que recargar la lista de acciones antes de mostrarla
        ''' </summary>
        ''' <returns>Devuelve si es necesario refrescar información</returns>
        ''' <remarks></remarks>

        Return Me._needDataRefresh
    End Function

    ''' <summary>
    ''' Ends a refresh cycle started by pRequestActionList, after the entries have been fed through
    ''' pAddActionListEntry. acIdCol is searched with Collection.Contains, which tests keys, so
    ''' valid IDs must be the collection's keys. A Nothing or empty collection clears the whole
    ''' list. Layout is suspended so that removals and the re-sort paint once.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal acIdCol As Collection)
        ''' <summary>
        ''' Elimina las acciones que están en la lista pero no aparecen en el listado acIdCol
        ''' </summary>
        ''' <param name="acIdCol">Lista de identificadores de acciones válidos</param>
        ''' <remarks></remarks>

        frmActionsPanel.SuspendLayout()
        If Me._needDataRefresh Then
            Me._needDataRefresh = False

            ' Eliminamos las acciones actuales que ya no existan
            If acIdCol IsNot Nothing Then
                ' An empty collection means there are no valid actions, so the list is cleared
                ' rather than scanned.
                If acIdCol.Count > 0 Then
                    Dim dgvRow As DataGridViewRow
                    With Me.frmActionListDatagrid.dgvShowInfo

                        'Recorremos filas y borramos las que no existan
                        For ii As Integer = (.RowCount - 1) To 0 Step -1
                            dgvRow = .Rows(ii)
                            ' Rows with an empty ID cell are kept, since there is nothing to
                            ' match.
                            If dgvRow.Cells(COLS.ID).Value IsNot Nothing Then
                                ' Converting to Integer and back normalizes the text, so an ID
                                ' cell holding "007" is looked up as key "7".
                                If (Not acIdCol.Contains(CType(dgvRow.Cells(COLS.ID).Value, Integer).ToString)) Then
                                    .Rows.Remove(dgvRow)
                                End If
                            End If
                        Next
                    End With
                Else
                    'No hay ninguna acción válida
                    pClearList()
                End If
            Else
                'No hay ninguna acción válida
                pClearList()
            End If

            'Orenamos si hay cambios
            pDoSort()
        End If
        ' Layout resumes even when no refresh was pending, matching the unconditional
        ' SuspendLayout above.
        frmActionsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Re-applies the grid's current sort, or ID ascending when nothing has been sorted yet, so
    ''' that rows inserted at the top by pAddActionListEntry land in order. It does nothing while a
    ''' cell is being edited, because sorting would move the row out from under the editor.
    ''' </summary>
    Private Sub pDoSort()
        ''' <summary>
        ''' Realiza el ordenamiento de la lista
        ''' </summary>
        ''' <remarks></remarks>

        If Not Me.frmActionListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            ' Ordenamos
            Me._sortingColumn = Me.frmActionListDatagrid.dgvShowInfo.SortedColumn
            Me._sortDirection = Me.frmActionListDatagrid.dgvShowInfo.SortOrder
            ' The first refresh has no sorted column, so ID is used by default.
            If Me._sortingColumn Is Nothing Then Me._sortingColumn = Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.ID)
            ' SortOrder.None has no ListSortDirection counterpart, so it is treated as ascending.
            If Me._sortDirection = SortOrder.None Then Me._sortDirection = SortOrder.Ascending
            Dim dirListOrder As ListSortDirection
            If Me._sortDirection = SortOrder.Descending Then
                dirListOrder = ListSortDirection.Descending
            Else
                dirListOrder = ListSortDirection.Ascending
            End If
            Try
                ' Any exception thrown by Sort leaves the rows in their current order.
                Me.frmActionListDatagrid.dgvShowInfo.Sort(Me._sortingColumn, dirListOrder)
            Catch ex As Exception
                'Dejamos el orden que tenía
            End Try

            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Only raises the refresh flag; the optional argument is not read.
    ''' </summary>
    Public Sub pNeedDataRefresh(Optional ByVal resetAddRow As Boolean = False)
        ''' <summary>
        ''' Actualiza indicador de necesidad de refresco de lista
        ''' </summary>
        ''' <remarks></remarks>

        Me._needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Sets editability for the current mode and then asks for fresh data. In configuration mode,
    ''' the grid opens and only NAME, DESC and ARGUMENT columns accept edits. Otherwise the whole
    ''' grid is read-only, and the column flags are left as they were. Individual argument cells
    ''' stay locked unless pAddActionListEntry unlocks them for delays.
    ''' </summary>
    Public Sub pRequestActionList(ByVal isVa As Boolean)
        ''' <summary>
        ''' Pide actualizar la lista de información de acciones
        ''' </summary>
        ''' <remarks></remarks>

        Me.frmActionListDatagrid.dgvShowInfo.ReadOnly = Not _isConfig

        If _isConfig Then
            Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.ARGUMENT).ReadOnly = False
            Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.DESC).ReadOnly = False

            Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.ID).ReadOnly = True

            Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.INUSE).ReadOnly = True

            Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.NAME).ReadOnly = False

            Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.PA).ReadOnly = True

            Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.SUBTYPE).ReadOnly = True

            Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.TYPE).ReadOnly = True

            Me.frmActionListDatagrid.dgvShowInfo.Columns(COLS.VA).ReadOnly = True
        End If

        ' Indicamos que necesitaremos refrescar datos
        pNeedDataRefresh()
        ' The refresh flag is raised before the start event, so data supplied while that event is
        ' being handled is pruned by the next pDataRefreshed.
        raiseStartEventManagement(isVa, My.Resources.StringResources.ActualizandoListaAcciones)
    End Sub

    ''' <summary>
    ''' Inserts a row for a new ID or updates the row that already has that ID. The action object
    ''' travels in the argument cell's Tag, which the edit, duplicate and add paths later hand back
    ''' out. New rows go in at the top (index 0) and reach their sorted place only when pDoSort
    ''' runs. For example, with rows for IDs 5 and 9, an entry for "9" rewrites the row at index 1,
    ''' while one for "12" is inserted at index 0.
    ''' </summary>
    Public Sub pAddActionListEntry(ByVal id As String, ByVal name As String, ByVal desc As String, ByVal type As String, ByVal subtype As String, ByVal argument As String, ByVal inuse As Boolean, ByVal obj As Object, ByVal validForVA As Boolean, ByVal validForPA As Boolean)
        ''' <summary>
        ''' Añade entrada de acción a lista de acciones
        ''' </summary>
        ''' <param name="id">Identificador de la acción</param>
        ''' <param name="name">Nombre de la acción</param>
        ''' <param name="desc">Descripción de la acción</param>
        ''' <param name="type">Tipo de la acción</param>
        ''' <param name="subtype">Subtipo de acción</param>
        ''' <param name="argument">Argumento de la acción descodificado</param>
        ''' <param name="inuse">Nos indica si la acción está siendo utilizada</param>
        ''' <param name="obj">Objeto de acción</param>
        ''' <param name="validForVA">Nos indica la validez de la acción para VA</param>
        ''' <param name="validForPA">Nos indica la validez de la acción para PA</param>
        ''' <remarks></remarks>

        Dim dgvRow As DataGridViewRow = Nothing
        Dim addNew As Boolean = True
        Dim insertPos As Integer = 0
        frmActionsPanel.SuspendLayout()

        ' Linear scan; the late-bound equality compares the cell's Object value with the string
        ' ID, and the first match wins.
        For Each row As DataGridViewRow In frmActionListDatagrid.dgvShowInfo.Rows
            If row.Cells(COLS.ID).Value = id Then
                'Hay que editar
                insertPos = row.Index
                dgvRow = row
                addNew = False
                Exit For
            End If
        Next

        If addNew Then
            dgvRow = New DataGridViewRow
            ' CreateCells builds cells from the grid's column templates; the three flag cells are
            ' then replaced so that their FlatStyle can be set.
            dgvRow.CreateCells(frmActionListDatagrid.dgvShowInfo)
            dgvRow.Cells(COLS.INUSE) = New DataGridViewCheckBoxCell
            CType(dgvRow.Cells(COLS.INUSE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            dgvRow.Cells(COLS.VA) = New DataGridViewCheckBoxCell
            CType(dgvRow.Cells(COLS.VA), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            dgvRow.Cells(COLS.PA) = New DataGridViewCheckBoxCell
            CType(dgvRow.Cells(COLS.PA), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
        End If

        'Configuramos valores de la fila
        With dgvRow
            .Cells(COLS.ID).Value = id
            .Cells(COLS.NAME).Value = name
            .Cells(COLS.DESC).Value = desc
            .Cells(COLS.TYPE).Value = type
            ' TYPE, SUBTYPE and ARGUMENT cells are locked per cell, so even in configuration mode
            ' they change only through the entry row or the editor.
            .Cells(COLS.TYPE).ReadOnly = True
            .Cells(COLS.SUBTYPE).Value = subtype
            .Cells(COLS.SUBTYPE).ReadOnly = True
            .Cells(COLS.ARGUMENT).Value = argument
            .Cells(COLS.ARGUMENT).ReadOnly = True
            ' The Tag keeps the action object itself, while the cell shows only its decoded
            ' argument text.
            .Cells(COLS.ARGUMENT).Tag = obj
            .Cells(COLS.INUSE).Value = inuse
            .Cells(COLS.VA).Value = validForVA
            .Cells(COLS.PA).Value = validForPA

            ' Only the delay type changes anything here: its argument cell is unlocked so the time
            ' can be typed in place. The other listed types keep the locked argument set above.
            Select Case type
                Case My.Resources.StringResources.Comando

                Case My.Resources.StringResources.Retardo
                    'Tratamos a parte
                    .Cells(COLS.ARGUMENT).ReadOnly = False
                Case My.Resources.StringResources.IniciarEmergencia

                Case My.Resources.StringResources.DetenerEmergencia

                Case My.Resources.StringResources.AccionALERTzonal

                Case My.Resources.StringResources.AccionEVACzonal

                Case My.Resources.StringResources.AccionEMGzonal

                Case My.Resources.StringResources.EjecutarAcciones

                Case My.Resources.StringResources.GPIO

                Case My.Resources.StringResources.Override

                Case My.Resources.StringResources.Mensaje

                Case My.Resources.StringResources.Rutar

                Case My.Resources.StringResources.DeshacerCambios

                Case My.Resources.StringResources.NivelDeVolumen

                Case My.Resources.StringResources.CambioDeVolumen

                Case My.Resources.StringResources.Mute

            End Select
        End With

        ' In PA mode, a row not valid for PA is locked entirely. In VA mode, the row-level lock is
        ' always cleared; for example, with _isVA False and validForPA False, the row becomes
        ' read-only.
        If (Not Me._isVA And Not validForPA) Then
            dgvRow.ReadOnly = True
        Else
            dgvRow.ReadOnly = False
        End If

        'Insertamos si es necesario
        If addNew Then frmActionListDatagrid.dgvShowInfo.Rows.Insert(insertPos, dgvRow)

        'Se hace con la fila, no con la celda, si no actualiza los combos adecuadamente
        pUpdateRowCellsReadOnly(frmActionListDatagrid.dgvShowInfo.Rows(insertPos), False)
        frmActionsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Switches mode, shows the panel and starts a list request. On Error Resume Next means a
    ''' failing step is skipped and the rest still run.
    ''' </summary>
    Public Sub pShowList(ByVal isVA As Boolean, Optional ByVal isConfig As Boolean = False)
        ''' <summary>
        ''' Muestra el listado
        ''' </summary>
        ''' <remarks></remarks>
        On Error Resume Next

        frmActionsPanel.SuspendLayout()
        With frmActionsPanel
            ' The entry row is rebuilt only when the VA/PA mode actually changes, so its type
            ' combo gets the option list of the new mode.
            If Me._isVA <> isVA Then
                Me._isVA = isVA

                ' Borramos la fila de añadir
                pClearAddRow()
            End If

            ' The mode flag is stored before pRequestActionList runs, because that method reads it
            ' to set column editability.
            Me._isConfig = isConfig

            If Me._isConfig Then
                .Panel1Collapsed = False

                frmActionEditDatagrid.tsToolBar.Show()
                frmActionListDatagrid.tsToolBar.Show()
            Else
                .Panel1Collapsed = True

                frmActionEditDatagrid.tsToolBar.Hide()
                frmActionListDatagrid.tsToolBar.Hide()
            End If

            pRequestActionList(Me._isVA)
            ' Clears any selection left from the previous view, which also disables the list
            ' buttons through the selection handlers.
            frmActionListDatagrid.dgvShowInfo.ClearSelection()
            .Show()

            ' Pane heights are recomputed after the panel is shown, so the row and header heights
            ' are measured on a laid-out grid.
            hFrmActionPanelResize()

            ' Refreshes the main window's edit-mode toolbar with the current system-control state.
            frmMain.viewProps.tsEventEditMode.pEnableToolbar(General.Sistema.SysStatus.SysCtrlActive)
        End With
        frmActionsPanel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Hiding the list also raises the stop event, pairing with the start event raised by
    ''' pRequestActionList.
    ''' </summary>
    Public Sub pHideList()
        ''' <summary>
        ''' Esconde el listado
        ''' </summary>
        ''' <remarks></remarks>

        With frmActionsPanel
            .Hide()
            'Accion a realizar cuando se quita la ventana : finalizar actualizacion de eventos
            raiseStopEventManagement()
        End With
    End Sub

    ''' <summary>
    ''' Empties the list through the template's own row-clearing helper and keeps the sort column
    ''' and direction the grid reported, so a later refresh can restore them.
    ''' </summary>
    Public Sub pClearList()
        ''' <summary>
        ''' Borra contenido de la lista de acciones
        ''' </summary>
        ''' <remarks></remarks>

        frmActionListDatagrid.dgvShowInfoRowsClear()

        'Guardamos el último orden aplicado
        '----------------------------------------
        _sortingColumn = frmActionListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmActionListDatagrid.dgvShowInfo.SortOrder
    End Sub

    ''' <summary>
    ''' The grid form is a child of the split host, so its Visible value also reflects the host
    ''' being shown or hidden by pShowList and pHideList.
    ''' </summary>
    Public Function fbIsVisible() As Boolean
        ''' <summary>
        ''' Devuelve si el editor está visible
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Return frmActionListDatagrid.Visible
    End Function

    ''' <summary>
    ''' Only types with a dialog open an editor: delay, start and stop emergency and undo fall into
    ''' Case Else and nothing opens. A new clsActionEditor is created on every call and replaces the
    ''' stored reference.
    ''' </summary>
    Public Sub pOpenActionEditor(ByVal id As Byte, ByVal type As String, ByVal subtype As String, ByVal action As Object, ByVal args As Object())
        ''' <summary>
        ''' Muestra la ventana del editor de acciones.
        ''' </summary>
        ''' <param name="id">Identificador de la acción que queremos modificar</param>
        ''' <param name="type">Tipo de acción</param>
        ''' <param name="subtype">Subtipo de la acción</param>
        ''' <param name="action">Acción a editar</param>
        ''' <remarks></remarks>

        Select Case type
            Case My.Resources.StringResources.NivelDeVolumen, My.Resources.StringResources.CambioDeVolumen, My.Resources.StringResources.Mute, My.Resources.StringResources.Comando, My.Resources.StringResources.EjecutarAcciones, My.Resources.StringResources.GPIO, My.Resources.StringResources.Override, My.Resources.StringResources.Mensaje, My.Resources.StringResources.Rutar, My.Resources.StringResources.AccionEVACzonal, My.Resources.StringResources.AccionALERTzonal, My.Resources.StringResources.AccionEMGzonal, My.Resources.StringResources.AccionErrorExterno
                Me.frmActionEditor = New clsActionEditor(id, type, subtype, action, args)
                Me.frmActionEditor.pShow()
            Case Else
                'No se puede editar
        End Select
    End Sub

    ''' <summary>
    ''' Closes the stored editor through its late-bound hWindowClose; nothing happens when no editor
    ''' was ever opened.
    ''' </summary>
    Public Sub pCloseActionEditor()
        ''' <summary>
        ''' Cierra ventana del editor de acciones
        ''' </summary>
        ''' <remarks></remarks>

        If Me.frmActionEditor IsNot Nothing Then Me.frmActionEditor.hWindowClose()
    End Sub

    ''' <summary>
    ''' Called with the result of the editor dialog for the entry row: the grid shows the action's
    ''' info text while the Tag keeps the object that pAddNewActionMouseClick will send. Both
    ''' members are late-bound on the Object parameter.
    ''' </summary>
    Public Sub pUpdateEditRowAction(ByVal action As Object)
        ''' <summary>
        '''  Actualiza la acción de la fila de edición
        ''' </summary>
        ''' <param name="action">Objeto de acción actualizado a incluir en la fila de edición</param>
        ''' <remarks></remarks>

        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Value = action.info
        frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Tag = action
    End Sub

    ''' <summary>
    ''' Reflects the list grid only; edits in the entry row are not counted.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        ''' <summary>
        ''' Nos permite saber si estamos realizando una edición de fila
        ''' </summary>
        ''' <returns>Nos indica si está en modo edición o no</returns>
        ''' <remarks></remarks>

        Return frmActionListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Re-runs pShowList with the current VA/PA mode, so entering or leaving configuration mode
    ''' rebuilds toolbars, pane layout and editability in one place.
    ''' </summary>
    Public Sub pUpdateEditMode(ByVal isConfig As Boolean)
        ''' <summary>
        ''' Nos llegan notificaciones sobre el modo de configuración.
        ''' </summary>
        ''' <param name="isConfig">Nos indica si está (True) o no (False) en modo configuración.</param>
        ''' <remarks></remarks>

        pShowList(Me._isVA, isConfig)
    End Sub

    ''' <summary>
    ''' Same flag-and-event sequence as the end of pRequestActionList, without touching column
    ''' editability.
    ''' </summary>
    Private Sub pRaiseStartActionManagement(ByVal isVa As Boolean)
        ''' <summary>
        ''' Marca que es necesario actualizar la lista y lanza el proceso de información
        ''' </summary>
        ''' <remarks></remarks>

        _needDataRefresh = True
        raiseStartEventManagement(isVa, My.Resources.StringResources.ActualizandoListaAcciones)
    End Sub

    ''' <summary>
    ''' Creates the entry row only when the grid is empty, so repeated calls never add a second row.
    ''' Freezing the row keeps it in place, and rowAddPresent tells the template that this row is
    ''' present.
    ''' </summary>
    Private Sub pAddRowAdd()
        ''' <summary>
        ''' Añadimos fila para añadir acciones
        ''' </summary>
        ''' <remarks></remarks>

        If Me.frmActionEditDatagrid.dgvShowInfo.Rows.Count = 0 Then
            'Creamos fila nueva
            Dim dgvRow As New DataGridViewRow
            dgvRow.CreateCells(Me.frmActionEditDatagrid.dgvShowInfo)
            dgvRow.Frozen = True
            dgvRow.Cells(COLS_EDIT.NAME).Value = Nothing
            dgvRow.Cells(COLS_EDIT.DESC).Value = Nothing

            If Me._isVA Then
                ' The combo cell starts on option index 0 of the chosen list; the same VA/PA
                ' choice is repeated in pUpdateAddRow and pClearAddRow.
                dgvRow.Cells(COLS_EDIT.TYPE) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_VA, 0)
            Else
                dgvRow.Cells(COLS_EDIT.TYPE) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_PA, 0)
            End If

            dgvRow.Cells(COLS_EDIT.SUBTYPE).Value = Nothing
            ' Subtype and argument are locked until a type is chosen; pUpdateRowCellsArgs and
            ' pUpdateRowCellsReadOnly then open them per type.
            dgvRow.Cells(COLS_EDIT.SUBTYPE).ReadOnly = True
            dgvRow.Cells(COLS_EDIT.ARGUMENT).Value = Nothing
            dgvRow.Cells(COLS_EDIT.ARGUMENT).ReadOnly = True

            ' This back colour marks the entry row, and pRowBlink returns the row to it after
            ' flashing.
            dgvRow.DefaultCellStyle.BackColor = cBACKCOLOR_DGV_ROW_ADD

            'Añadimos fila
            Me.frmActionEditDatagrid.dgvShowInfo.Rows.Add(dgvRow)
            Me.frmActionEditDatagrid.dgvShowInfo.ClearSelection()
            Me.frmActionEditDatagrid.rowAddPresent = True
        End If
    End Sub

    ''' <summary>
    ''' Resets the entry row for the mode given by the caller rather than _isVA: it replaces the
    ''' type combo, replaces the subtype with a plain locked text cell, and blanks name, description
    ''' and argument with empty strings.
    ''' </summary>
    Private Sub pUpdateAddRow(ByVal isVa As Boolean)
        ''' <summary>
        ''' Actualiza contenido de la fila de añadir
        ''' </summary>
        ''' <param name="isVa">Indicador de si es PA o VA</param>
        ''' <remarks></remarks>

        If isVa Then
            Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_VA, 0)
        Else
            Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_PA, 0)
        End If
        Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.SUBTYPE, 0) = New DataGridViewTextBoxCell
        Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.SUBTYPE, 0).ReadOnly = True
        Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Value = ""
        Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Tag = Nothing
        Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.DESC, 0).Value = ""
        Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.NAME, 0).Value = ""
    End Sub

    ''' <summary>
    ''' Resets the entry row and restores its per-type locks. EndEdit comes first, so an open editor
    ''' cannot write its pending value into the cells being rebuilt. The type combo is replaced for
    ''' the current mode and every value is cleared. Any exception, for instance when row 0 is
    ''' missing, is swallowed.
    ''' </summary>
    Private Sub pClearAddRow()
        ''' <summary>
        ''' Limpia contenido de la fila de añadir
        ''' </summary>
        ''' <remarks></remarks>

        Try
            Me.frmActionEditDatagrid.dgvShowInfo.EndEdit()

            'Limpiamos row y reconstruimos
            With Me.frmActionEditDatagrid.dgvShowInfo.Rows(0)
                'Nombre y descripción
                .Cells(COLS_EDIT.NAME).Value = Nothing
                .Cells(COLS_EDIT.DESC).Value = Nothing

                'Tipo de evento
                If Me._isVA Then
                    Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_VA, 0)
                Else
                    Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTIONS_PA, 0)
                End If
                .Cells(COLS_EDIT.TYPE).Value = Nothing
                .Cells(COLS_EDIT.SUBTYPE).Value = Nothing
                .Cells(COLS_EDIT.ARGUMENT).Value = Nothing
                .Cells(COLS_EDIT.ARGUMENT).Tag = Nothing

                'Actualizamos Subtipo, y argumento
                pUpdateRowCellsArgs(Me.frmActionEditDatagrid.dgvShowInfo.Rows(0), 2, True)
                pUpdateRowCellsReadOnly(Me.frmActionEditDatagrid.dgvShowInfo.Rows(0), True)
            End With
        Catch ex As Exception
            'No hay error
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds subtype and argument after the type or subtype of a row changes. col names the
    ''' changed column. A new type installs the right subtype cell, blanks the argument and puts a
    ''' fresh action object in its Tag. A new subtype only resets the argument. The same method
    ''' serves the entry row and list rows, with the column positions picked by editRow.
    ''' </summary>
    Private Sub pUpdateRowCellsArgs(ByRef row As DataGridViewRow, ByVal col As Integer, ByVal editRow As Boolean)
        ''' <summary>
        ''' Actualiza valores de una celda
        ''' </summary>
        ''' <param name="row">Fila que hay que actualizar</param>
        ''' <param name="col">Columna que ha sido modificada en la fila</param>
        ''' <param name="editRow">Indica si estamos en la fila de edición (True) o la fila de edición</param>
        ''' <remarks></remarks>

        Dim colType As Integer
        Dim colSubType As Integer
        Dim colArg As Integer
        Dim eventNumber As String = String.Empty

        If editRow Then
            colType = COLS_EDIT.TYPE
            colSubType = COLS_EDIT.SUBTYPE
            colArg = COLS_EDIT.ARGUMENT
            ' "0" marks the entry row; the delay, emergency and undo cases below raise
            ' raiseEditActionApply only for that value.
            eventNumber = "0"
        Else
            colType = COLS.TYPE
            colSubType = COLS.SUBTYPE
            colArg = COLS.ARGUMENT

            ' For list rows, the row's own ID is carried, which prevents the immediate apply in
            ' those cases.
            eventNumber = CType(row.Cells(COLS.ID).Value, String)
        End If

        ' The late-bound Select compares the cell value with localized resource strings, so the
        ' type cell must hold exactly the resource text for a case to match.
        Select Case row.Cells(colType).Value
            Case My.Resources.StringResources.NivelDeVolumen
                If col = colType Then
                    ' The volume types share a source/zone combo whose initial selection is option
                    ' index 1.
                    row.Cells(colSubType) = New clsCustomComboBoxDGVCell(COMBO_OPS_SOURCE_ZONE, 1)
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Volume
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                ElseIf col = colSubType Then
                    ' Changing source or zone discards the old argument and starts again from an
                    ' empty volume object.
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Volume
                End If
            Case My.Resources.StringResources.CambioDeVolumen
                If col = colType Then
                    row.Cells(colSubType) = New clsCustomComboBoxDGVCell(COMBO_OPS_SOURCE_ZONE, 1)
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                ElseIf col = colSubType Then
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr
                End If
            Case My.Resources.StringResources.Mute
                If col = colType Then
                    row.Cells(colSubType) = New clsCustomComboBoxDGVCell(COMBO_OPS_SOURCE_ZONE, 1)
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Mute
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                ElseIf col = colSubType Then
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Mute
                End If
            Case My.Resources.StringResources.Comando
                If col = colType Then
                    'Nuevo comando
                    If Me._isVA Then
                        ' The command subtype list depends on VA/PA mode.
                        row.Cells(colSubType) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTION_COMMAND_TYPE_VA, 1)
                    Else
                        row.Cells(colSubType) = New clsCustomComboBoxDGVCell(COMBO_OPS_ACTION_COMMAND_TYPE_PA, 1)
                    End If
                    row.Cells(colArg).Value = String.Empty
                    ' A new command starts as a UDP command object.
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Command_UDP
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If

                ElseIf col = colSubType Then
                    'Cambiamos argumento, ponemos vacío y tag correcto
                    row.Cells(colArg).Value = String.Empty
                    ' On a subtype change, the text is tested against the UDP resource string: a
                    ' match keeps a UDP object, and any other subtype gets an RS485 object.
                    If row.Cells(colSubType).Value = My.Resources.StringResources.UDP Then
                        row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Command_UDP
                    Else
                        row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Command_RS485
                    End If
                End If

            ' Delay is edited inline rather than in a dialog. Its argument cell becomes a time
            ' picker set to 00:00:00 with a fresh delay object in the Tag, and the edit button is
            ' disabled. For the entry row, the zero delay is sent at once through
            ' raiseEditActionApply, with the time text split on ':' into three parts.
            Case My.Resources.StringResources.Retardo
                'Sólo admite columna ARGUMENT
                If col = colType Then
                    If col = colType Then
                        'Ponemos valor por defecto
                        row.Cells(colSubType).Value = String.Empty
                        row.Cells(colArg) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, False)
                        row.Cells(colArg).Value = "00:00:00"
                        row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Delay
                        'Deshabilitamos edición del retardo si no es una fila que se está añadiendo
                        If editRow Then
                            Me.btnEditNewAction.Enabled = False
                        Else
                            Me.btnEditSelectedAction.Enabled = False
                        End If
                        'Actualiza acción con el valor nuevo 
                        If eventNumber = "0" Then
                            ' Splitting "00:00:00" on ':' gives the three parts "00", "00" and
                            ' "00".
                            Call raiseEditActionApply(eventNumber, row.Cells(colType).Value, row.Cells(colSubType).Value, row.Cells(colArg).Tag,
                                                      DirectCast(row.Cells(colArg).Value, String).Split(":"))
                        End If
                    End If
                End If

            Case My.Resources.StringResources.EjecutarAcciones
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    ' From here on, most types only react to a type change. Each installs its own
                    ' empty action object and enables the edit button of the row's grid, so the
                    ' details are filled in by the editor dialog.
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Execute_Other_Actions
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.GPIO
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_GPIO
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.AccionErrorExterno
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    ' An external-fault action uses its own action object; pOpenActionEditor also
                    ' lists this type, so it opens a dialog.
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Set_External_Fault
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.Override
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_GPIO
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.Mensaje
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Play_Msg
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.Rutar
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Route
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.IniciarEmergencia
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    ' Starting an emergency takes no argument, so for the entry row the action is
                    ' applied at once with no argument list.
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Enter_EMG
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If

                    'Actualiza acción con el valor nuevo 
                    If eventNumber = "0" Then
                        Call raiseEditActionApply(eventNumber, row.Cells(colType).Value, row.Cells(colSubType).Value, row.Cells(colArg).Tag, Nothing)
                    End If
                End If

            Case My.Resources.StringResources.DetenerEmergencia
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    ' Stopping an emergency is handled like starting one: no argument, and an
                    ' immediate apply for the entry row.
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Exit_EMG
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If

                    'Actualiza acción con el valor nuevo 
                    If eventNumber = "0" Then
                        Call raiseEditActionApply(eventNumber, row.Cells(colType).Value, row.Cells(colSubType).Value, row.Cells(colArg).Tag, Nothing)
                    End If
                End If

            Case My.Resources.StringResources.DeshacerCambios
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Undo_Changes
                    If editRow Then
                        ' Undo has no dialog, so its edit button is disabled, and for the entry
                        ' row the action is applied at once.
                        Me.btnEditNewAction.Enabled = False
                    Else
                        Me.btnEditSelectedAction.Enabled = False
                    End If

                    'Actualiza acción con el valor nuevo 
                    If eventNumber = "0" Then
                        Call raiseEditActionApply(eventNumber, row.Cells(colType).Value, row.Cells(colSubType).Value, row.Cells(colArg).Tag, Nothing)
                    End If
                End If

            Case My.Resources.StringResources.AccionALERTzonal
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Alert_Zone
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.AccionEVACzonal
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Evac_Zone
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                End If

            Case My.Resources.StringResources.AccionEMGzonal
                'Caso especial. Sólo admite columna TYPE
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Set_Zone_EMG
                    If editRow Then
                        Me.btnEditNewAction.Enabled = True
                    Else
                        Me.btnEditSelectedAction.Enabled = True
                    End If
                End If

            ' An empty or unrecognized type clears subtype and argument and leaves the Tag
            ' Nothing, which makes the add and replace buttons show their missing-parameters
            ' warning.
            Case Else
                If col = colType Then
                    row.Cells(colSubType).Value = String.Empty
                    row.Cells(colArg).Value = String.Empty
                    row.Cells(colArg).Tag = Nothing
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Sets which cells of a row accept edits for its type. For the entry row, it also opens or
    ''' locks the SUBTYPE and ARGUMENT columns, because their column flags start locked. For
    ''' example, choosing volume level in the entry row unlocks the subtype cell and both columns.
    ''' The same type in a list row keeps the subtype locked and only unlocks the argument cell.
    ''' </summary>
    Private Sub pUpdateRowCellsReadOnly(ByRef row As DataGridViewRow, ByVal editRow As Boolean)
        ''' <summary>
        ''' Actualiza valores de una celda para saber si es RO
        ''' </summary>
        ''' <param name="row">Fila que hay que actualizar</param>
        ''' <param name="editRow">Indica si estamos en la fila de edición (True) o la fila de edición</param>
        ''' <remarks></remarks>

        Dim colType As Integer
        Dim colSubType As Integer
        Dim colArg As Integer

        If editRow Then
            colType = COLS_EDIT.TYPE
            colSubType = COLS_EDIT.SUBTYPE
            colArg = COLS_EDIT.ARGUMENT
        Else
            colType = COLS.TYPE
            colSubType = COLS.SUBTYPE
            colArg = COLS.ARGUMENT
        End If

        Select Case row.Cells(colType).Value
            Case My.Resources.StringResources.NivelDeVolumen
                ' Not editRow unlocks the subtype only in the entry row; list rows cannot change
                ' subtype in place.
                row.Cells(colSubType).ReadOnly = Not editRow
                row.Cells(colArg).ReadOnly = False

                If editRow Then
                    ' Opening the column is needed because a locked column locks all of its cells,
                    ' whatever their own flag says.
                    row.DataGridView.Columns(colSubType).ReadOnly = False
                    row.DataGridView.Columns(colArg).ReadOnly = False

                End If

            Case My.Resources.StringResources.CambioDeVolumen
                row.Cells(colSubType).ReadOnly = Not editRow
                row.Cells(colArg).ReadOnly = False

                If editRow Then
                    row.DataGridView.Columns(colSubType).ReadOnly = False
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If

            Case My.Resources.StringResources.Mute
                row.Cells(colSubType).ReadOnly = Not editRow
                row.Cells(colArg).ReadOnly = False

                If editRow Then
                    row.DataGridView.Columns(colSubType).ReadOnly = False
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If

            Case My.Resources.StringResources.Comando
                row.Cells(colSubType).ReadOnly = Not editRow
                row.Cells(colArg).ReadOnly = False
                If editRow Then
                    row.DataGridView.Columns(colSubType).ReadOnly = False
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If
            ' Delay has no subtype, but its time argument is editable inline.
            Case My.Resources.StringResources.Retardo
                row.Cells(colSubType).ReadOnly = True
                row.Cells(colArg).ReadOnly = False
                If editRow Then
                    row.DataGridView.Columns(colSubType).ReadOnly = True
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If
            ' These types carry no subtype or argument, so both cells stay locked.
            Case My.Resources.StringResources.IniciarEmergencia, My.Resources.StringResources.DetenerEmergencia, My.Resources.StringResources.DeshacerCambios
                row.Cells(colSubType).ReadOnly = True
                row.Cells(colArg).ReadOnly = True
                If editRow Then
                    row.DataGridView.Columns(colSubType).ReadOnly = True
                    row.DataGridView.Columns(colArg).ReadOnly = True
                End If
            ' Types edited through the dialog keep the argument cell editable, so starting an edit
            ' there reaches pCellBeginEdit, which cancels it and opens the editor instead.
            Case My.Resources.StringResources.EjecutarAcciones, My.Resources.StringResources.GPIO, My.Resources.StringResources.Override, My.Resources.StringResources.Mensaje, My.Resources.StringResources.Rutar, My.Resources.StringResources.AccionEMGzonal, My.Resources.StringResources.AccionEVACzonal, My.Resources.StringResources.AccionALERTzonal, My.Resources.StringResources.AccionErrorExterno
                row.Cells(colSubType).ReadOnly = True
                row.Cells(colArg).ReadOnly = False
                If editRow Then
                    row.DataGridView.Columns(colSubType).ReadOnly = True
                    row.DataGridView.Columns(colArg).ReadOnly = False
                End If
            ' Unknown or empty types lock everything, as after pClearAddRow.
            Case Else
                row.Cells(colSubType).ReadOnly = True
                row.Cells(colArg).ReadOnly = True
                If editRow Then
                    row.DataGridView.Columns(colSubType).ReadOnly = True
                    row.DataGridView.Columns(colArg).ReadOnly = True
                End If
        End Select

        ' Repaints the entry grid so that its changed column flags show immediately.
        If editRow Then row.DataGridView.Refresh()
    End Sub

    ''' <summary>
    ''' Enables the list buttons according to the selection size, the row's VA/PA flags, the user's
    ''' permissions and the action type. Errors are skipped because of On Error Resume Next.
    ''' </summary>
    Private Sub frmActionListDatagrid_SelectionChanged(sender As Object, e As EventArgs) Handles frmActionListDatagrid.evDgvShowInfoSelectionChanged
        ''' <summary>
        ''' Capturamos llegda de evento de cambio de selección de datagrid
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>

        On Error Resume Next

        ' The entry grid never keeps a selection.
        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmActionEditDatagrid.dgvShowInfo) Then
            sender.clearSelection()
        ElseIf Me.frmActionListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            'Sólo dejamos selección multiple si sólo hay un elemento
            If Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.PA).Value.GetType() Is GetType(String) Then
                'Si no la tenemos cargada, ni editar no borrar
                btnDeleteSelectedAction.Enabled = False
                btnDuplicateSelectedAction.Enabled = False
                btnEditSelectedAction.Enabled = False
                btnReplaceSelectedAction.Enabled = False
            ElseIf ((Me._isVA = False And currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf)) And Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.PA).Value) Or (Me._isVA = True And currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)) Then
                btnDeleteSelectedAction.Enabled = True
                btnDuplicateSelectedAction.Enabled = True
                btnReplaceSelectedAction.Enabled = True
            Else
                'Si no es de las que se puede sustituir ni editar ni borrar
                btnDeleteSelectedAction.Enabled = False
                btnDuplicateSelectedAction.Enabled = False
                btnReplaceSelectedAction.Enabled = False
            End If

            ' Only types with an editor dialog can enable the edit button; delay, emergency and
            ' undo rows leave it disabled.
            Select Case Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.TYPE).Value
                Case My.Resources.StringResources.Comando, My.Resources.StringResources.EjecutarAcciones, My.Resources.StringResources.GPIO, My.Resources.StringResources.Override, My.Resources.StringResources.Mensaje, My.Resources.StringResources.Rutar, My.Resources.StringResources.NivelDeVolumen, My.Resources.StringResources.CambioDeVolumen, My.Resources.StringResources.Mute, My.Resources.StringResources.AccionALERTzonal, My.Resources.StringResources.AccionEVACzonal, My.Resources.StringResources.AccionEMGzonal, My.Resources.StringResources.AccionErrorExterno

                    If Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.PA).Value.GetType() Is GetType(String) Then
                        'Si no la tenemos cargada, ni editar no borrar
                        btnEditSelectedAction.Enabled = False
                    ElseIf Me._isVA And currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Or Not Me._isVA And currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) And Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.PA).Value Then
                        btnEditSelectedAction.Enabled = True
                    Else
                        btnEditSelectedAction.Enabled = False
                    End If

                Case Else
                    'No se puede editar
                    btnEditSelectedAction.Enabled = False
            End Select

        ElseIf Me.frmActionListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            btnDeleteSelectedAction.Enabled = True
            btnEditSelectedAction.Enabled = False
            btnDuplicateSelectedAction.Enabled = False
            btnReplaceSelectedAction.Enabled = False
        Else
            btnDeleteSelectedAction.Enabled = False
            btnEditSelectedAction.Enabled = False
            btnDuplicateSelectedAction.Enabled = False
            btnEditSelectedAction.Enabled = False
            btnReplaceSelectedAction.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Sends the selected row's ID, type, subtype and the action object from its argument Tag;
    ''' nothing happens unless exactly one row is selected.
    ''' </summary>
    Private Sub pEditSelectedActionMouseClick(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Editamos la acción seleccionada
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>

        On Error Resume Next
        If Me.frmActionListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            With Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(0)
                raiseEditAction(.Cells(COLS.ID).Value, .Cells(COLS.TYPE).Value, .Cells(COLS.SUBTYPE).Value, .Cells(COLS.ARGUMENT).Tag)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Gathers the ID text of every selected row into one array and raises a single delete for all
    ''' of them; for three selected rows, the array has indexes 0 to 2.
    ''' </summary>
    Private Sub pDeleteSelectedActionMouseClick(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Borramos las acciones seleccionadas
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>

        On Error Resume Next
        If Me.frmActionListDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            Dim selectedList(Me.frmActionListDatagrid.dgvShowInfo.SelectedRows.Count - 1) As String

            For i As Integer = 0 To (Me.frmActionListDatagrid.dgvShowInfo.SelectedRows.Count - 1)
                selectedList(i) = CType(Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.ID).Value, String)
            Next

            raiseDeleteAction(selectedList)

            ' Clearing both the selection and the current cell leaves the buttons disabled until
            ' the refreshed list is selected again.
            Me.frmActionListDatagrid.dgvShowInfo.ClearSelection()
            Me.frmActionListDatagrid.dgvShowInfo.CurrentCell = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Copies the single selected row into the entry row, so it can be added as a new action or
    ''' used to replace another. EndEdit first commits any pending entry-row edit, which would
    ''' otherwise overwrite the copied values.
    ''' </summary>
    Private Sub pDuplicateSelectedActionMouseClick(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Duplicamos la acción seleccionada
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>
        On Error Resume Next

        Me.frmActionEditDatagrid.dgvShowInfo.EndEdit()

        With Me.frmActionListDatagrid.dgvShowInfo
            If .SelectedRows.Count = 1 Then
                Dim rw As DataGridViewRow = .SelectedRows(0)
                Dim row_Name As String = CType(rw.Cells(COLS.NAME).Value, String)
                Dim row_Name_MaxInputLength As Integer = CType(.Columns(COLS.NAME), DataGridViewTextBoxColumn).MaxInputLength

                'Copiamos valores de nombre, descripción, tipo, subtipo y argumento
                Me.frmActionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.NAME).Value = row_Name
                ' Description, type, subtype and argument are read from the selected row itself,
                ' like the name.
                Me.frmActionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.DESC).Value = rw.Cells(COLS.DESC).Value
                ' The type is written before pUpdateRowCellsArgs because that method dispatches on
                ' the type value.
                Me.frmActionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.TYPE).Value = rw.Cells(COLS.TYPE).Value

                'Actualizamos Subtipo, y argumento
                pUpdateRowCellsArgs(Me.frmActionEditDatagrid.dgvShowInfo.Rows(0), COLS_EDIT.TYPE, True)
                Me.frmActionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.SUBTYPE).Value = rw.Cells(COLS.SUBTYPE).Value
                Me.frmActionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ARGUMENT).Value = rw.Cells(COLS.ARGUMENT).Value
                ' The Tag assignment hands the entry row the same object the list row holds.
                Me.frmActionEditDatagrid.dgvShowInfo.Rows(0).Cells(COLS_EDIT.ARGUMENT).Tag = rw.Cells(COLS.ARGUMENT).Tag
                pUpdateRowCellsReadOnly(Me.frmActionEditDatagrid.dgvShowInfo.Rows(0), True)

                'Hacemos efecto flash
                Dim tRowBlink As New Threading.Thread(AddressOf pRowBlink)
                tRowBlink.Start()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Two flashes of about 100 ms each, ending on the entry row's normal colour; any exception,
    ''' for instance when the grid has been disposed, ends the effect silently.
    ''' </summary>
    Private Sub pRowBlink()
        ''' <summary>
        ''' Hace efecto flash de del fondo de fila
        ''' </summary>
        ''' <remarks></remarks>
        Try
            pSetAddRowBackColor(cBACKCOLOR_DGV_ROW_SELECTED)
            Threading.Thread.Sleep(100)
            pSetAddRowBackColor(cBACKCOLOR_DGV_ROW_ADD)
            Threading.Thread.Sleep(100)
            pSetAddRowBackColor(cBACKCOLOR_DGV_ROW_SELECTED)
            Threading.Thread.Sleep(100)
            pSetAddRowBackColor(cBACKCOLOR_DGV_ROW_ADD)
            Threading.Thread.Sleep(100)
        Catch ex As Exception
            'No hay error
        End Try
    End Sub

    ''' <summary>
    ''' When called from another thread, it re-invokes itself on the grid's thread, so the row
    ''' colour and repaint always happen on the UI thread.
    ''' </summary>
    Private Sub pSetAddRowBackColor(ByVal backColor As Color)
        If Me.frmActionEditDatagrid.dgvShowInfo.InvokeRequired Then
            Me.frmActionEditDatagrid.dgvShowInfo.Invoke(New Action(Of Color)(AddressOf pSetAddRowBackColor), backColor)
        Else
            Me.frmActionEditDatagrid.dgvShowInfo.Rows(0).DefaultCellStyle.BackColor = backColor
            Me.frmActionEditDatagrid.dgvShowInfo.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Sends the entry row as a new action with ID "0". EndEdit first commits a value still being
    ''' typed. A Tag of Nothing means no type with an action object has been chosen yet, so a
    ''' warning is shown instead.
    ''' </summary>
    Private Sub pAddNewActionMouseClick(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Añadimos una nueva acción
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>
        On Error Resume Next

        Me.frmActionEditDatagrid.dgvShowInfo.EndEdit()
        If Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Tag IsNot Nothing Then
            raiseAddAction("0", Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.NAME, 0).Value, Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.DESC, 0).Value, Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0).Value, Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.SUBTYPE, 0).Value, Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Tag)
        Else
            ' No hay añadir la acción seleccionada, porque no tiene los parámetros necesarios
            Call foShowOkDialog(My.Resources.StringResources.ErrorFaltanParametros, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Opens the dialog for the entry row, using ID "0" and the row's current Tag; the result comes
    ''' back through pUpdateEditRowAction.
    ''' </summary>
    Private Sub pEditNewActionMouseClick(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Editamos la acción seleccionada
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>

        On Error Resume Next
        Me.frmActionEditDatagrid.dgvShowInfo.EndEdit()
        With Me.frmActionEditDatagrid.dgvShowInfo
            raiseEditAction("0", .Item(COLS_EDIT.TYPE, 0).Value, .Item(COLS_EDIT.SUBTYPE, 0).Value, .Item(COLS_EDIT.ARGUMENT, 0).Tag)
        End With
    End Sub

    ''' <summary>
    ''' Same as adding, but it sends the selected list row's ID, so the entry row's contents take
    ''' the place of that action.
    ''' </summary>
    Private Sub pReplaceSelectedActionMouseClick(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Reemplazamos la acción seleccionada en la lista por la nueva
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>

        On Error Resume Next
        Me.frmActionEditDatagrid.dgvShowInfo.EndEdit()
        If Me.frmActionListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            If Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Tag IsNot Nothing Then
                raiseAddAction(Me.frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Value, Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.NAME, 0).Value, Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.DESC, 0).Value, Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.TYPE, 0).Value, Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.SUBTYPE, 0).Value, Me.frmActionEditDatagrid.dgvShowInfo.Item(COLS_EDIT.ARGUMENT, 0).Tag)
            Else
                Call foShowOkDialog(My.Resources.StringResources.ErrorFaltanParametros, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a header has row index -1 and is ignored. BeginEdit(True) selects the cell's
    ''' text, and cells that are read-only do not enter edit mode.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        ''' <summary>
        ''' Permite la edición del contenido de una celda
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>

        ' Solo se permite modificar los Nombres/Descripciones
        If e.RowIndex <> -1 Then sender.BeginEdit(True)
    End Sub

    ''' <summary>
    ''' Sorting of the entry grid is blocked. Rows with an empty ID are marked handled without
    ''' setting a result, which the grid treats as equal. The ID column is compared as integers, so
    ''' "10" sorts after "9" rather than before it as text would. Other columns fall through to the
    ''' grid's default comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As System.Windows.Forms.DataGridViewSortCompareEventArgs)
        ''' <summary>
        ''' Compara dos filas para ordenar el listado
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>

        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmActionEditDatagrid.dgvShowInfo) Then
            'No ordenamos esta tabla
            e.Handled = True
        ElseIf sender(COLS.ID, e.RowIndex1).Value Is Nothing Or sender(COLS.ID, e.RowIndex2).Value Is Nothing Then
            e.Handled = True
        ElseIf e.Column.Index = COLS.ID Then
            Dim i1 As Integer = CType(sender(COLS.ID, e.RowIndex1).Value, Integer)
            Dim i2 As Integer = CType(sender(COLS.ID, e.RowIndex2).Value, Integer)

            If i1 > i2 Then
                e.SortResult = 1
            ElseIf i2 > i1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Applies a finished cell edit in either grid. Type and subtype changes rebuild the row. A
    ''' delay typed in the entry row is turned into a delay action. Name, description or delay
    ''' changes in an editable list row are sent back with the row's ID. Nothing happens when the
    ''' value matches the one saved by pCellBeginEdit.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        ''' <summary>
        ''' Permite la edición del contenido de una celda
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>
        Dim inAddMode As Boolean
        Dim colId As Integer
        Dim colName As Integer
        Dim colDesc As Integer
        Dim colType As Integer
        Dim colSubType As Integer
        Dim colArg As Integer
        ' Taken from the sender, so the same code serves the entry grid and the list grid.
        Dim dgvRow As DataGridViewRow = sender.Rows(e.RowIndex)

        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmActionEditDatagrid.dgvShowInfo) Then
            inAddMode = True
            colName = COLS_EDIT.NAME
            colDesc = COLS_EDIT.DESC
            colType = COLS_EDIT.TYPE
            colSubType = COLS_EDIT.SUBTYPE
            colArg = COLS_EDIT.ARGUMENT
        Else
            inAddMode = False
            colId = COLS.ID
            colName = COLS.NAME
            colDesc = COLS.DESC
            colType = COLS.TYPE
            colSubType = COLS.SUBTYPE
            colArg = COLS.ARGUMENT
        End If

        ' Si ha habido modificación atendemos a los cambios
        If _oldCellVal <> sender(e.ColumnIndex, e.RowIndex).Value Then
            If e.ColumnIndex = colType Or e.ColumnIndex = colSubType Then
                pUpdateRowCellsArgs(dgvRow, e.ColumnIndex, inAddMode)
                pUpdateRowCellsReadOnly(dgvRow, inAddMode)
            ElseIf e.ColumnIndex = colArg And sender(colType, e.RowIndex).Value = My.Resources.StringResources.Retardo And inAddMode Then
                'Caso especial : Retardo
                Dim retValue As Date
                Dim retArg As MELDAREL.Device.NEO240EN.sT_Action_Delay
                Dim retAction As MELDAREL.Device.NEO240EN.sT_ACTION

                ' The text must match HH:mm:ss exactly; for example, "01:30:05" gives 1 hour, 30
                ' minutes and 5 seconds, and any other layout makes ParseExact throw.
                retValue = Date.ParseExact(sender(colArg, e.RowIndex).Value, "HH:mm:ss", Nothing)

                ' A Tag can be missing if the type was set without going through
                ' pUpdateRowCellsArgs, so an empty delay object is created first.
                If sender(colArg, e.RowIndex).Tag Is Nothing Then
                    sender(colArg, e.RowIndex).Tag = New MELDAREL.Device.NEO240EN.sT_Action_Delay
                End If

                retAction = New MELDAREL.Device.NEO240EN.sT_ACTION
                retArg = CType(sender(colArg, e.RowIndex).Tag, MELDAREL.Device.NEO240EN.sT_Action_Delay)
                With retArg
                    .hours = CUShort(retValue.Hour)
                    .minutes = CUShort(retValue.Minute)
                    .seconds = CUShort(retValue.Second)

                    'Actualizamos la acción
                    .action = MELDAREL.Device.NEO240EN.fBuildActionDelay(.hours, .minutes, .seconds)

                    retAction.action = .action
                    .info = MELDAREL.Device.NEO240EN.fDecodeAction(retAction).info

                    'actualizamos el tag y el valor
                    sender(colArg, e.RowIndex).Tag = retArg
                    sender(colArg, e.RowIndex).Value = retArg.info
                End With
            ElseIf (e.ColumnIndex = colName Or e.ColumnIndex = colDesc) Or (e.ColumnIndex = colArg And sender(colType, e.RowIndex).Value = My.Resources.StringResources.Retardo) Then
                Try
                    ' Only an editable list grid (configuration mode) sends changes; edits in the
                    ' entry row are held until Add.
                    If Not (sender.ReadOnly) And Not inAddMode Then
                        'Caso especial : Retardo
                        If e.ColumnIndex = colArg And sender(colType, e.RowIndex).Value = My.Resources.StringResources.Retardo Then
                            Dim retValue As Date
                            Dim retArg As MELDAREL.Device.NEO240EN.sT_Action_Delay
                            Dim retAction As MELDAREL.Device.NEO240EN.sT_ACTION

                            retValue = Date.ParseExact(sender(colArg, e.RowIndex).Value, "HH:mm:ss", Nothing)
                            retAction = New MELDAREL.Device.NEO240EN.sT_ACTION
                            retArg = CType(sender(colArg, e.RowIndex).Tag, MELDAREL.Device.NEO240EN.sT_Action_Delay)

                            With retArg
                                .hours = CUShort(retValue.Hour)
                                .minutes = CUShort(retValue.Minute)
                                .seconds = CUShort(retValue.Second)

                                'Actualizamos la acción
                                .action = MELDAREL.Device.NEO240EN.fBuildActionDelay(.hours, .minutes, .seconds)

                                retAction.action = .action
                                .info = MELDAREL.Device.NEO240EN.fDecodeAction(retAction).info

                                'actualizamos el tag
                                sender(colArg, e.RowIndex).Tag = retArg
                            End With
                        End If

                        'Actualizamos el valor
                        sender(colArg, e.RowIndex).Value = frmActionListDatagrid.dgvShowInfo(colArg, e.RowIndex).Tag.info

                        'Actualiza acción con el valor nuevo 
                        If sender(colArg, e.RowIndex).Tag IsNot Nothing Then
                            Call raiseAddAction(sender(colId, e.RowIndex).Value,
                                                sender(colName, e.RowIndex).Value,
                                                sender(colDesc, e.RowIndex).Value,
                                                sender(colType, e.RowIndex).Value,
                                                sender(colSubType, e.RowIndex).Value,
                                                sender(colArg, e.RowIndex).Tag)
                        End If
                    Else
                        If inAddMode And (e.ColumnIndex = colArg And sender(colType, e.RowIndex).Value = My.Resources.StringResources.Retardo) Then
                            'Caso especial de editar retardo
                            Call raiseEditActionApply("0", sender(colType, 0).value, sender(colSubType, 0).value, sender(colArg, 0).tag, DirectCast(sender(colArg, 0).value, String).Split(":"))
                        End If
                    End If
                Catch ex As Exception
                    'No hay error
                End Try
            End If
        ElseIf e.ColumnIndex = colArg And sender(colType, e.RowIndex).Value = My.Resources.StringResources.Retardo Then
            If sender(colArg, e.RowIndex).Tag.info IsNot Nothing Then sender(colArg, e.RowIndex).Value = sender(colArg, e.RowIndex).Tag.info
        End If
    End Sub

    ''' <summary>
    ''' Sets up argument edits. For a delay, the cell is replaced by a time picker filled from the
    ''' Tag's hours, minutes and seconds, and the Tag is kept. For any other type, inline editing is
    ''' cancelled and the matching edit button is clicked to open the dialog. The value saved last,
    ''' after any replacement, is what pCellEndEdit compares against.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        ''' <summary>
        ''' Permite la edición del contenido de una celda mostrando el control adecuado
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>

        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmActionEditDatagrid.dgvShowInfo) Then
            If sender.currentcell.columnindex = COLS_EDIT.ARGUMENT Then
                '' Caso especial : Retardo
                If sender(COLS_EDIT.TYPE, e.RowIndex).Value = My.Resources.StringResources.Retardo Then
                    Dim objTagAnt As Object = Nothing

                    objTagAnt = sender(COLS_EDIT.ARGUMENT, e.RowIndex).Tag
                    sender(COLS_EDIT.ARGUMENT, e.RowIndex) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, False)

                    ' {0:00} pads each part to two digits, so a delay of 1 h 30 min 5 s shows as
                    ' "01:30:05", the layout that pCellEndEdit parses.
                    sender(COLS_EDIT.ARGUMENT, e.RowIndex).Value = String.Format("{0:00}", objTagAnt.hours) + ":" + String.Format("{0:00}", objTagAnt.minutes) + ":" + String.Format("{0:00}", objTagAnt.seconds)
                    sender(COLS_EDIT.ARGUMENT, e.RowIndex).Tag = objTagAnt
                Else
                    ' Cancelling keeps the grid out of edit mode while the dialog is opened
                    ' through the button's own click handler.
                    Me.btnEditNewAction.PerformClick()
                    e.Cancel = True
                End If
            End If
        Else
            If sender.currentcell.columnindex = COLS.ARGUMENT Then
                'Caso especial : Retardo
                If sender(COLS.TYPE, e.RowIndex).Value = My.Resources.StringResources.Retardo Then
                    Dim objTagAnt As Object = Nothing

                    objTagAnt = sender(COLS.ARGUMENT, e.RowIndex).Tag
                    sender(COLS.ARGUMENT, e.RowIndex) = New CalendarCell(CalendarCell.CalendarCellFormat.TimeHMS, False)

                    sender(COLS.ARGUMENT, e.RowIndex).Value = String.Format("{0:00}", objTagAnt.hours) + ":" + String.Format("{0:00}", objTagAnt.minutes) + ":" + String.Format("{0:00}", objTagAnt.seconds)
                    sender(COLS.ARGUMENT, e.RowIndex).Tag = objTagAnt
                Else
                    Me.btnEditSelectedAction.PerformClick()
                    e.Cancel = True
                End If
            End If
        End If

        ' Guardamos una copia del valor, para saber si se ha modificado
        _oldCellVal = sender(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Uses the list grid column's FillWeight as a pixel width; for example, DESC goes back to 150
    ''' and TYPE to 65.
    ''' </summary>
    Private Sub pSetDefaultColumnWidth(sender As Object, e As DataGridViewCellMouseEventArgs)
        ''' <summary>
        ''' Se asigna a la columna el ancho por defecto.
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>

        sender.Columns(e.ColumnIndex).Width = Me.frmActionListDatagrid.dgvShowInfo.Columns(e.ColumnIndex).FillWeight
    End Sub

    ''' <summary>
    ''' Keeps a single valid selection in the list grid. The static flag stops re-entry, because
    ''' EndEdit and changes to Selected below raise SelectionChanged again.
    ''' </summary>
    Private Sub pSelectionChanged(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Detectamos un cambio de selección en un dataGrid
        ''' </summary>
        ''' <param name="sender">Elemento que llama al evento</param>
        ''' <param name="e">Argumento del evento</param>
        ''' <remarks></remarks>
        Static rc As Boolean = False

        ' The entry grid's selection is always cleared, so its row never shows as selected.
        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmActionEditDatagrid.dgvShowInfo) Then
            sender.clearSelection()
            Exit Sub
        End If

        If rc Then Exit Sub

        rc = True

        'Finalizamos modo edición si estuviera activo en cualquiera de la filas
        frmActionListDatagrid.dgvShowInfo.EndEdit()

        If frmActionListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            ' A negative index means the selected row is not a real row of the grid, so the last
            ' known selection is restored instead.
            If frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Index >= 0 Then
                'Hay selección válida
                _selectedRow = frmActionListDatagrid.dgvShowInfo.SelectedRows(0).Index
            Else
                'Intentamos deseleccinar la última posición de la lista
                frmActionListDatagrid.dgvShowInfo.Rows(0).Selected = False

                ' Only indexes from 1 up to the last row are restored; a stored 0 or an index past
                ' the end clears the selection and resets the stored index.
                If _selectedRow > 0 And _selectedRow < frmActionListDatagrid.dgvShowInfo.Rows.Count Then
                    'Hay selección válida
                    frmActionListDatagrid.dgvShowInfo.Rows(_selectedRow).Selected = True
                Else
                    'No hay selección válida
                    frmActionListDatagrid.dgvShowInfo.ClearSelection()
                    _selectedRow = 0
                End If
            End If
        End If
        rc = False
    End Sub
    ''' <summary>
    ''' Wrapped text can change the entry row's height, so the upper pane is resized after each
    ''' value change there.
    ''' </summary>
    Private Sub pCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If CType(sender, clsDoubleBufferedDatagrid).Equals(Me.frmActionEditDatagrid.dgvShowInfo) Then
            hFrmActionPanelResize()
        End If
    End Sub
    ''' <summary>
    ''' Sizes the entry form and the splitter so that the upper pane holds exactly the top bar,
    ''' toolbar, column headers and the one entry row, plus the horizontal scroll bar when it shows.
    ''' For example, 25 + 25 + 23 + 22 = 95 pixels, or 112 with a 17-pixel scroll bar.
    ''' </summary>
    Private Sub hFrmActionPanelResize()
        ''' <summary>
        ''' Cambiamos tamaño de control y desplazamos si necesario scroll derecho
        ''' </summary>
        ''' <remarks></remarks>

        On Error Resume Next

        ' A first estimate with a fixed 75 pixels for the grid, replaced once layout is suspended
        ' by the measured height below.
        Me.frmActionEditDatagrid.Height = Me.frmActionEditDatagrid.pnlTopBar.Height + Me.frmActionEditDatagrid.tsToolBar.Height + 75

        frmActionsPanel.SuspendLayout()
        ' Needs row 0 to exist, which pAddRowAdd ensures during construction.
        Me.frmActionEditDatagrid.Height = Me.frmActionEditDatagrid.pnlTopBar.Height + Me.frmActionEditDatagrid.tsToolBar.Height + Me.frmActionEditDatagrid.dgvShowInfo.ColumnHeadersHeight + Me.frmActionEditDatagrid.dgvShowInfo.Rows(0).Height

        ' SingleOrDefault returns Nothing when no scroll bar is found; reading Visible then fails,
        ' and On Error Resume Next skips to the next statement.
        If Me.frmActionEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault.Visible Then
            Me.frmActionEditDatagrid.Height += Me.frmActionEditDatagrid.dgvShowInfo.Controls.OfType(Of HScrollBar).SingleOrDefault.Height
        End If

        ' The splitter distance equals Panel1's height, so the entry form fills the upper pane and
        ' the list takes the rest.
        frmActionsPanel.SplitterDistance = Me.frmActionEditDatagrid.Height
        frmActionsPanel.ResumeLayout()
    End Sub

End Class

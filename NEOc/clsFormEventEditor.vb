''' <summary>
''' Builds and runs a modal window that edits one event, either its entry and exit conditions or its
''' ordered list of actions, choosing the mode by comparing the type string with the Condiciones and
''' Acciones resource texts. The constructor creates the window and its buttons, then one init
''' method splits the content into an upper grid holding the event's current items and a lower grid
''' listing the items that can be picked, filled from the args array and the event object. Button
''' handlers copy rows from the lower grid to the upper one, keep the chosen entry and exit ids in
''' _inCond and _outCond, and remove or reorder action rows. Apply reads the result back and passes
''' it, with the id, type and event, to raiseEventEditApply. Closing the window calls Dispose, so
''' once the window has closed the instance holds only disposed controls.
''' </summary>
Public Class clsFormEventEditor : Implements IDisposable
    ' Most actions one event holds.
    Private Const ACT_MAX_SIZE As Integer = 16
    ''' <summary>
    ''' Column positions in the lower conditions grid, which lists the conditions that can be
    ''' picked; the values must match the order in which pEventConditionsInit adds the columns,
    ''' because cells are read by these indexes.
    ''' </summary>
    Private Const COL_CND_SYS_ID As Integer = 0
    Private Const COL_CND_SYS_NAME As Integer = 1
    Private Const COL_CND_SYS_DESC As Integer = 2
    Private Const COL_CND_SYS_ARG As Integer = 3
    Private Const COL_CND_SYS_VA As Integer = 4

    ''' <summary>
    ''' Column positions in the upper conditions grid. It has an extra marker column at 0 holding
    ''' "I" for the entry row or "O" for the exit row, so each other column sits one place to the
    ''' right of its counterpart in the lower grid, and copying between the grids pairs the two sets
    ''' of constants explicitly.
    ''' </summary>
    Private Const COL_CND_EV_ICO As Integer = 0
    Private Const COL_CND_EV_ID As Integer = 1
    Private Const COL_CND_EV_NAME As Integer = 2
    Private Const COL_CND_EV_DESC As Integer = 3
    Private Const COL_CND_EV_ARG As Integer = 4
    Private Const COL_CND_EV_VA As Integer = 5


    ''' <summary>
    ''' Column positions shared by both action grids. Because the upper and lower grids add these
    ''' columns in the same order, pButtonAdd can copy a row cell by cell using the same index on
    ''' both sides.
    ''' </summary>
    Private Const COL_ACT_ID As Integer = 0
    Private Const COL_ACT_NAME As Integer = 1
    Private Const COL_ACT_DESC As Integer = 2
    Private Const COL_ACT_TYPE As Integer = 3
    Private Const COL_ACT_SUBTYPE As Integer = 4
    Private Const COL_ACT_ARGUMENT As Integer = 5
    Private Const COL_ACT_PA As Integer = 6

    ''' <summary>
    ''' Set at the end of Dispose(Boolean) so that a second call does no work.
    ''' </summary>
    Private _disposed As Boolean = False

    ''' <summary>
    ''' Upper grid: the items the event currently holds. For actions its row order is the order
    ''' Apply sends back; for conditions row 0 holds the entry and row 1 the exit.
    ''' </summary>
    Private _frmEventItems As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Lower grid: the catalogue of items that can be picked. It is filled during init and no
    ''' handler changes its rows.
    ''' </summary>
    Private _frmSystemItems As clsFrmDatagridTemplate = Nothing
    Private _frmWindow As frmWindowTemplate = Nothing

    Private _btnAdd As ToolStripButton = Nothing
    Private _btnRemove As ToolStripButton = Nothing
    Private _btnApply As ToolStripButton = Nothing
    Private _btnMoveUp As ToolStripButton = Nothing
    Private _btnMoveDown As ToolStripButton = Nothing

    Private _btnOnCond As ToolStripButton = Nothing
    Private _btnOffCond As ToolStripButton = Nothing

    Private _nudValue As NumericUpDown = Nothing
    Private _lblText1 As Label = Nothing
    Private _lblText2 As Label = Nothing
    Private _lblText3 As Label = Nothing
    Private _chkCheck1 As CheckBox = Nothing
    Private _chkCheck2 As CheckBox = Nothing

    ''' <summary>
    ''' Event being edited, used late-bound: the actions init reads its actions member, and the
    ''' object is handed unchanged to raiseEventEditApply.
    ''' </summary>
    Private _ev As Object = Nothing
    ''' <summary>
    ''' Input values whose layout depends on the mode. For conditions: 0 exit mode, 1 entry id, 2
    ''' exit id, 3 condition objects, 4 their VA flags. For actions: 0 repetitions (0 meaning
    ''' endless loop), 1 undo flag, 3, 4 and 5 per-action type, subtype and argument, 6 action
    ''' objects, 7 their PA flags. Entries from 3 upward are parallel arrays read with the same
    ''' position.
    ''' </summary>
    Private _args() As Object = Nothing
    ''' <summary>
    ''' Event id as text; "0" marks a new event, which changes the title and suppresses the
    ''' unknown-entry placeholder row.
    ''' </summary>
    Private _id As String = String.Empty
    Private _type As String = String.Empty
    ''' <summary>
    ''' Replaced by a new container in whichever init method runs.
    ''' </summary>
    Private _scContainer As SplitContainer = New SplitContainer
    ''' <summary>
    ''' Entry condition id: set from _args(1) as given at load, and by pButtonOnCond to the grid's
    ''' Id text, such as "05".
    ''' </summary>
    Private _inCond As String = String.Empty
    ''' <summary>
    ''' Exit condition id: "V1" or "V2" for the virtual conditions, otherwise a condition id. While
    ''' empty it tells pButtonOffCond that no exit row exists yet, so it inserts one instead of
    ''' overwriting row 1.
    ''' </summary>
    Private _outCond As String = String.Empty
    ''' <summary>
    ''' Shows or hides the VA column in both condition grids.
    ''' </summary>
    Private _isVA As Boolean = False


    ''' <summary>
    ''' Stores the inputs, builds the window and its buttons, then runs the init method for the
    ''' mode. Buttons are created before init because the init methods place _btnAdd, _btnOnCond and
    ''' _btnOffCond on the lower grid's toolbar. If type matches neither resource text, only Apply
    ''' is created and both grids stay Nothing.
    ''' </summary>
    Public Sub New(id As String, type As String, ev As Object, args() As Object, isVA As Boolean)
        _id = id
        _type = type
        _ev = ev
        _args = args
        _isVA = isVA
        _frmWindow = New frmWindowTemplate
        ' Hides the minimise and maximise panels of the template's top bar.
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Point(800, 600)
        ' The title is the application name, the editor label and the mode text; the event part is
        ' appended below.
        _frmWindow.lblWindowTitle.Text = STR_APP_NAME +
                                         " - " + My.Resources.StringResources.EditorEventos +
                                         " : " + type

        ' An id of "0" means a new event. Otherwise the id goes through CByte and is printed with
        ' two digits, so "7" gives the Evento text followed by "07". CByte accepts only values
        ' from 0 to 255; other text throws.
        If id = "0" Then
            _frmWindow.lblWindowTitle.Text &= " - " &
                                              My.Resources.StringResources.NuevoEvento

        Else
            _frmWindow.lblWindowTitle.Text &= " - " &
                                              My.Resources.StringResources.Evento & " " &
                                              CByte(id).ToString("00")
        End If


        '********************
        '* Botón aplicar
        '********************
        _btnApply = New ToolStripButton With {
                                             .Image = My.Resources.applyIcon,
                                             .ImageAlign = ContentAlignment.MiddleLeft,
                                             .AutoSize = True,
                                             .Height = 20,
                                             .Alignment = ToolStripItemAlignment.Right,
                                             .Text = My.Resources.StringResources.Aplicar,
                                             .Margin = New Padding(0, 0, 5, 0),
                                             .BackColor = Color.Transparent
                                         }

        ' Apply is created in every mode; it sits on the right of the window's main menu and hands
        ' the edited values back through pRaiseEditEventApply.
        AddHandler _btnApply.Click, AddressOf pRaiseEditEventApply
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)


        '********************
        '* Botones comunes
        '********************
        Select Case type
            ' Select Case compares type with resource strings, so the caller must pass exactly the
            ' text those resources return. The entry and exit buttons are not put on the main menu
            ' here; pEventConditionsInit adds them to the lower grid's toolbar.
            Case My.Resources.StringResources.Condiciones
                _btnOnCond = New ToolStripButton With {
                                                      .Image = My.Resources.onConditionIcon,
                                                      .ImageAlign = ContentAlignment.MiddleLeft,
                                                      .AutoSize = True,
                                                      .Height = 20,
                                                      .Alignment = ToolStripItemAlignment.Left,
                                                      .Text = My.Resources.StringResources.CondicionInicio,
                                                      .Margin = New Padding(0, 0, 5, 0),
                                                      .BackColor = Color.Transparent
                                                  }
                AddHandler _btnOnCond.Click, AddressOf pButtonOnCond

                _btnOffCond = New ToolStripButton With {
                                                      .Image = My.Resources.offConditionIcon,
                                                      .ImageAlign = ContentAlignment.MiddleLeft,
                                                      .AutoSize = True,
                                                      .Height = 20,
                                                      .Alignment = ToolStripItemAlignment.Left,
                                                      .Text = My.Resources.StringResources.CondicionFin,
                                                      .Margin = New Padding(0, 0, 5, 0),
                                                      .BackColor = Color.Transparent
                                                  }
                AddHandler _btnOffCond.Click, AddressOf pButtonOffCond

            ' The Add button goes to the lower grid's toolbar in pEventActionsInit, while Remove,
            ' Up and Down act on the upper grid and go on the main menu.
            Case My.Resources.StringResources.Acciones
                _btnAdd = New ToolStripButton With {
                                                  .Image = My.Resources.addIcon,
                                                  .ImageAlign = ContentAlignment.MiddleLeft,
                                                  .AutoSize = True,
                                                  .Height = 20,
                                                  .Alignment = ToolStripItemAlignment.Left,
                                                  .Text = My.Resources.StringResources.Añadir,
                                                  .Margin = New Padding(0, 0, 5, 0),
                                                  .BackColor = Color.Transparent
                                              }
                AddHandler _btnAdd.Click, AddressOf pButtonAdd

                _btnRemove = New ToolStripButton With {
                                                      .Image = My.Resources.deleteIcon,
                                                      .ImageAlign = ContentAlignment.MiddleLeft,
                                                      .AutoSize = True,
                                                      .Height = 20,
                                                      .Alignment = ToolStripItemAlignment.Left,
                                                      .Text = My.Resources.StringResources.Eliminar,
                                                      .Margin = New Padding(0, 0, 5, 0),
                                                      .BackColor = Color.Transparent
                                                   }
                AddHandler _btnRemove.Click, AddressOf pButtonRemove
                _frmWindow.mnuPrincipalWindow.Items.Add(_btnRemove)

                _btnMoveUp = New ToolStripButton With {
                                                       .Image = My.Resources.updateIcon,
                                                       .ImageAlign = ContentAlignment.MiddleLeft,
                                                       .AutoSize = True,
                                                       .Height = 20,
                                                       .Alignment = ToolStripItemAlignment.Left,
                                                       .Text = My.Resources.StringResources.Subir,
                                                       .Margin = New Padding(0, 0, 5, 0),
                                                       .BackColor = Color.Transparent
                                                   }
                AddHandler _btnMoveUp.Click, AddressOf pButtonMoveUp
                _frmWindow.mnuPrincipalWindow.Items.Add(_btnMoveUp)

                _btnMoveDown = New ToolStripButton With {
                                                        .Image = My.Resources.downIcon,
                                                        .ImageAlign = ContentAlignment.MiddleLeft,
                                                        .AutoSize = True,
                                                        .Height = 20,
                                                        .Alignment = ToolStripItemAlignment.Left,
                                                        .Text = My.Resources.StringResources.Bajar,
                                                        .Margin = New Padding(0, 0, 5, 0),
                                                        .BackColor = Color.Transparent
                                                   }
                AddHandler _btnMoveDown.Click, AddressOf pButtonMovedown
                _frmWindow.mnuPrincipalWindow.Items.Add(_btnMoveDown)
        End Select


        '********************
        '* Iniciar controles
        '********************
        Select Case _type
            Case My.Resources.StringResources.Condiciones
                pEventConditionsInit()

            Case My.Resources.StringResources.Acciones
                pEventActionsInit()

        End Select

        ' Closing the window by any means disposes this object through pWindowClose, so the grids
        ' and buttons are gone once pShow returns.
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose
    End Sub


    ''' <summary>
    ''' Builds the actions layout: the event's action grid above, with repetition, loop and undo
    ''' controls in its top bar, and the catalogue of actions below. It then fills the catalogue
    ''' from _args(6) and the parallel arrays, and copies into the upper grid, in the order of
    ''' _ev.actions, each catalogue row whose id matches a stored one.
    ''' </summary>
    Private Sub pEventActionsInit()
        '********************
        '* Contenedor
        '********************
        _scContainer = New SplitContainer With {
                                                .Dock = DockStyle.Fill,
                                                .Orientation = Orientation.Horizontal,
                                                .SplitterWidth = 5,
                                                .BackColor = Color.FromArgb(224, 224, 224)
                                            }
        _frmWindow.pnlContent.Controls.Add(_scContainer)
        ' Height / 2 yields a Double that is rounded to Integer on assignment using banker's
        ' rounding: a height of 401 gives 200.5, stored as 200. The height used is the one the
        ' container has at this point, after it was placed in the content panel.
        _scContainer.SplitterDistance = _scContainer.Height / 2


        ' Each pane keeps at least 100 pixels when the splitter is dragged.
        _scContainer.Panel1MinSize = 100

        _scContainer.Panel2MinSize = 100

        _scContainer.BorderStyle = BorderStyle.None


        '********************
        '* Frame eventos
        '********************
        _frmEventItems = New clsFrmDatagridTemplate With
        {
            .TopLevel = False,
            .Dock = DockStyle.Fill
        }
        ' The 25 pixel top bar holds the labels, spinner and check boxes placed later at Top 3 to
        ' 8.
        _frmEventItems.pnlTopBar.Height = 25
        _frmEventItems.pnlTopBar.Show()
        _frmEventItems.Show()
        _scContainer.Panel1.Controls.Add(_frmEventItems)


        '********************
        '* Frame sistema
        '********************
        _frmSystemItems = New clsFrmDatagridTemplate With {
                                                         .TopLevel = False,
                                                         .Dock = DockStyle.Fill
                                                        }
        _frmSystemItems.lblTopBarTitle.Text = My.Resources.StringResources.Acciones
        _frmSystemItems.tsToolBar.Show()
        _frmSystemItems.Show()
        _scContainer.Panel2.Controls.Add(_frmSystemItems)


        '********************
        '* Cabeceras
        '********************
        With _frmEventItems.dgvShowInfo
            '# General
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Multiple selection lets Remove, Up and Down act on several actions at once.
            .MultiSelect = True
            .ClearSelection()

            '# Columnas
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            '# Visibles
            .AllowUserToAddRows = False
            ' Read-only: rows change only through the handlers.
            .ReadOnly = True

            '# Columnas
            '## Código
            .Columns.Add(COL_ACT_ID, My.Resources.StringResources.Id)
            ' Columns.Add takes a name and a header here, so the index constant becomes the
            ' column's name; the following lines address the column by position, which gives the
            ' same column only because columns are added in constant order.
            .Columns(COL_ACT_ID).MinimumWidth = 50
            .Columns(COL_ACT_ID).FillWeight = 50
            ' Sorting is off in the upper grid because its row order is the order of actions sent
            ' on Apply.
            .Columns(COL_ACT_ID).SortMode = DataGridViewColumnSortMode.NotSortable

            '## Nombre
            .Columns.Add(COL_ACT_NAME, My.Resources.StringResources.Nombre)
            .Columns(COL_ACT_NAME).MinimumWidth = 150
            .Columns(COL_ACT_NAME).FillWeight = 150
            .Columns(COL_ACT_NAME).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(COL_ACT_NAME).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Descripción
            .Columns.Add(COL_ACT_DESC, My.Resources.StringResources.Descripcion)
            .Columns(COL_ACT_DESC).MinimumWidth = 150
            .Columns(COL_ACT_DESC).FillWeight = 150
            .Columns(COL_ACT_DESC).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(COL_ACT_DESC).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Tipo
            .Columns.Add(COL_ACT_TYPE, My.Resources.StringResources.Tipo)
            .Columns(COL_ACT_TYPE).MinimumWidth = 100
            .Columns(COL_ACT_TYPE).FillWeight = 100
            .Columns(COL_ACT_TYPE).SortMode = DataGridViewColumnSortMode.NotSortable

            '## Subtipo
            .Columns.Add(COL_ACT_SUBTYPE, My.Resources.StringResources.Subtipo)
            .Columns(COL_ACT_SUBTYPE).MinimumWidth = 100
            .Columns(COL_ACT_SUBTYPE).FillWeight = 100
            .Columns(COL_ACT_SUBTYPE).SortMode = DataGridViewColumnSortMode.NotSortable

            '## Argumentu
            .Columns.Add(COL_ACT_ARGUMENT, My.Resources.StringResources.Argumento)
            .Columns(COL_ACT_ARGUMENT).MinimumWidth = 200
            .Columns(COL_ACT_ARGUMENT).FillWeight = 100
            .Columns(COL_ACT_ARGUMENT).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(COL_ACT_ARGUMENT).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Parámetro analógico
            Dim _dgvCheckBoxColumn As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            ' The PA column is built as a check box column so its cells show check boxes; it lands
            ' at COL_ACT_PA because it is the seventh column added.
            _dgvCheckBoxColumn.HeaderText = My.Resources.StringResources.PA
            _dgvCheckBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            _dgvCheckBoxColumn.MinimumWidth = 60
            _dgvCheckBoxColumn.Width = 60
            _dgvCheckBoxColumn.FillWeight = 60
            _dgvCheckBoxColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            _dgvCheckBoxColumn.Resizable = DataGridViewTriState.False
            _dgvCheckBoxColumn.CellTemplate = New DataGridViewCheckBoxCell
            .Columns.Add(_dgvCheckBoxColumn)
            CType(.Columns(COL_ACT_PA), DataGridViewCheckBoxColumn).FlatStyle = CHECKBOX_CELL_FLATSTYLE

        End With

        ' The lower grid repeats the upper grid's columns in the same order, which pButtonAdd
        ' relies on when copying cells by index. Unlike the upper grid, its text columns keep the
        ' default automatic sort mode, so sorting the catalogue does not affect the event's order.
        With _frmSystemItems.dgvShowInfo
            '# General
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = True
            .ClearSelection()

            '# Columnas
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            '# Visibles
            .AllowUserToAddRows = False
            .ReadOnly = True

            '# Columnas
            '## Código
            .Columns.Add(COL_ACT_ID, My.Resources.StringResources.Id)
            .Columns(COL_ACT_ID).MinimumWidth = 50
            .Columns(COL_ACT_ID).FillWeight = 50

            '## Nombre
            .Columns.Add(COL_ACT_NAME, My.Resources.StringResources.Nombre)
            .Columns(COL_ACT_NAME).MinimumWidth = 150
            .Columns(COL_ACT_NAME).FillWeight = 150
            .Columns(COL_ACT_NAME).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Descripción
            .Columns.Add(COL_ACT_DESC, My.Resources.StringResources.Descripcion)
            .Columns(COL_ACT_DESC).MinimumWidth = 150
            .Columns(COL_ACT_DESC).FillWeight = 150
            .Columns(COL_ACT_DESC).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Tipo
            .Columns.Add(COL_ACT_TYPE, My.Resources.StringResources.Tipo)
            .Columns(COL_ACT_TYPE).MinimumWidth = 100
            .Columns(COL_ACT_TYPE).FillWeight = 100

            '## Subtipo
            .Columns.Add(COL_ACT_SUBTYPE, My.Resources.StringResources.Subtipo)
            .Columns(COL_ACT_SUBTYPE).MinimumWidth = 100
            .Columns(COL_ACT_SUBTYPE).FillWeight = 100

            '## Argumentu
            .Columns.Add(COL_ACT_ARGUMENT, My.Resources.StringResources.Argumento)
            .Columns(COL_ACT_ARGUMENT).MinimumWidth = 200
            .Columns(COL_ACT_ARGUMENT).FillWeight = 100
            .Columns(COL_ACT_ARGUMENT).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Parámetro analógico
            Dim _dgvCheckBoxColumn As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            _dgvCheckBoxColumn.HeaderText = My.Resources.StringResources.PA
            _dgvCheckBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            _dgvCheckBoxColumn.MinimumWidth = 60
            _dgvCheckBoxColumn.Width = 60
            _dgvCheckBoxColumn.FillWeight = 60
            _dgvCheckBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
            _dgvCheckBoxColumn.Resizable = DataGridViewTriState.False
            _dgvCheckBoxColumn.CellTemplate = New DataGridViewCheckBoxCell

            .Columns.Add(_dgvCheckBoxColumn)
            CType(.Columns(COL_ACT_PA), DataGridViewCheckBoxColumn).FlatStyle = CHECKBOX_CELL_FLATSTYLE

        End With

        ' Double-clicking the catalogue adds its selected rows just as the Add button does; the
        ' handler takes no arguments, which Visual Basic allows for event handlers.
        AddHandler _frmSystemItems.dgvShowInfo.DoubleClick, AddressOf pButtonAdd

        '# Título
        _frmEventItems.lblTopBarTitle.Text = My.Resources.StringResources.AccionesEvento & "(0 / " &
                                             ACT_MAX_SIZE.ToString & ") - "


        '********************
        '* Agregar botones propios
        '********************


        '* Contenedor sistema
        '********************
        _frmSystemItems.tsToolBar.Items.Add(_btnAdd)


        '* contenedor eventos
        '********************
        '## Texto 1
        _lblText1 = New Label With {
                    .Text = My.Resources.StringResources.Repeticiones,
                    .Top = 5,
                    .Left = _frmEventItems.lblTopBarTitle.Right + 10,
                    .AutoSize = True
        }
        ' Each top-bar control is positioned from the Right edge of the one before it, so the
        ' creation order matters: title, repetitions label, spinner, loop label, loop check, undo
        ' label, undo check.
        _frmEventItems.pnlTopBar.Controls.Add(_lblText1)

        '## Valor
        _nudValue = New clsNumericUpDown With {
                    .Top = 3,
                    .Left = _lblText1.Right + 5,
                    .Maximum = 100,
                    .Minimum = 1
        }
        ' Repetitions range from 1 to 100; a stored count of 0 is shown through the loop check
        ' instead.
        _frmEventItems.pnlTopBar.Controls.Add(_nudValue)

        '## Texto 2
        _lblText2 = New Label With {
                    .Text = My.Resources.StringResources.ModoBucle,
                    .Top = 5,
                    .Left = _nudValue.Right + 10,
                    .AutoSize = True
        }
        _frmEventItems.pnlTopBar.Controls.Add(_lblText2)

        '## Check bucle infinito
        _chkCheck1 = New CheckBox With {
            .Top = 8,
            .Left = _lblText2.Right + 5,
            .Text = String.Empty,
            .AutoSize = True
        }
        _frmEventItems.pnlTopBar.Controls.Add(_chkCheck1)
        ' The handler is attached before the defaults are loaded, so setting the loop check to
        ' True below raises it and disables the spinner; setting False on a check that is already
        ' unchecked raises nothing and the spinner stays enabled.
        AddHandler _chkCheck1.CheckedChanged, AddressOf pLoopModeChange

        '## Texto 3
        _lblText3 = New Label With {
                    .Text = My.Resources.StringResources.DeshacerCambios,
                    .Top = 5,
                    .Left = _chkCheck1.Right + 10,
                    .AutoSize = True
        }
        _frmEventItems.pnlTopBar.Controls.Add(_lblText3)

        '## Check deshacer cambios
        _chkCheck2 = New CheckBox With {
            .Top = 8,
            .Left = _lblText3.Right + 5,
            .Text = String.Empty,
            .AutoSize = True
        }
        ' The undo check has no handler; its state is read only on Apply.
        _frmEventItems.pnlTopBar.Controls.Add(_chkCheck2)

        '********************
        '* Valores por defecto
        '********************
        If _args IsNot Nothing Then
            '* Opciones
            If _args(0) = 0 Then
                ' A stored repetition count of 0 means endless looping: the spinner shows its
                ' minimum of 1 and the loop check is ticked.
                _nudValue.Value = 1
                _chkCheck1.Checked = True

            Else
                ' Any other count is shown as is; it must lie between 1 and 100, because
                ' NumericUpDown throws ArgumentOutOfRangeException for a value outside its range.
                _nudValue.Value = _args(0)
                _chkCheck1.Checked = False
            End If

            ' The undo flag comes from _args(1).
            _chkCheck2.Checked = _args(1)

            '* Acciones
            If _args.Length > 0 Then
                ' Each catalogue row combines the action object at _args(6)(i) with the i-th
                ' entries of the type, subtype, argument and PA arrays, so those arrays must be at
                ' least as long as _args(6). The id is padded to two digits, so 5 becomes "05".
                If _args(6) IsNot Nothing Then
                    For i As Integer = 0 To _args(6).Length - 1 Step 1
                        With _frmSystemItems.dgvShowInfo
                            .Rows.Add(String.Format("{0:00}", _args(6)(i).id), _args(6)(i).name, _args(6)(i).desc, _args(3)(i), _args(4)(i), _args(5)(i), _args(7)(i))
                        End With
                    Next
                End If
            End If

            '* Acciones seleccionadas
            If _ev.actions IsNot Nothing Then
                If _ev.actions.Length > 0 Then
                    ' The counter shows how many ids the event stores against the limit, so 3 ids
                    ' give "(3 / 16)".
                    _frmEventItems.lblTopBarTitle.Text = My.Resources.StringResources.AccionesEvento & "(" & _ev.actions.length.ToString & " / " & ACT_MAX_SIZE.ToString & ") - "

                    ' For each stored id in order, the catalogue is searched with both sides
                    ' passed through CByte, so "5" and 5 match; the first match is copied and the
                    ' search stops. An id with no catalogue entry adds no row.
                    For j As Integer = 0 To _ev.actions.length - 1 Step 1
                        For k As Integer = 0 To _args(6).Length - 1 Step 1
                            If CByte(_ev.actions(j)) = CByte(_args(6)(k).id) Then
                                With _frmEventItems.dgvShowInfo
                                    .Rows.Add(String.Format("{0:00}", _args(6)(k).id), _args(6)(k).name, _args(6)(k).desc, _args(3)(k), _args(4)(k), _args(5)(k), _args(7)(k))
                                End With
                                Exit For
                            End If
                        Next
                    Next


                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Builds the conditions layout: the upper grid holds the entry row and the exit row, each
    ''' marked in its first column, and the lower grid lists the two virtual conditions followed by
    ''' the conditions from _args(3). The stored entry and exit are looked up by id and copied
    ''' upward, and _inCond and _outCond are set from args so the buttons and Apply start from the
    ''' loaded state.
    ''' </summary>
    Private Sub pEventConditionsInit()
        ' Records whether the stored entry id was found in the catalogue; it decides whether a
        ' placeholder row is added.
        Dim founded As Boolean = False

        '********************
        '* Contenedor
        '********************
        _scContainer = New SplitContainer With {
                                                .Dock = DockStyle.Fill,
                                                .Orientation = Orientation.Horizontal,
                                                .SplitterWidth = 5,
                                                .BackColor = Color.FromArgb(224, 224, 224)
                                            }
        _frmWindow.pnlContent.Controls.Add(_scContainer)
        _scContainer.SplitterDistance = _scContainer.Height / 2
        _scContainer.Panel1MinSize = 100
        _scContainer.Panel2MinSize = 100
        _scContainer.BorderStyle = BorderStyle.None

        '********************
        '* Frame eventos
        '********************
        _frmEventItems = New clsFrmDatagridTemplate With
        {
            .TopLevel = False,
            .Dock = DockStyle.Fill
        }
        _frmEventItems.pnlTopBar.Height = 25
        _frmEventItems.pnlTopBar.Show()
        _frmEventItems.Show()
        _scContainer.Panel1.Controls.Add(_frmEventItems)

        '********************
        '* Frame sistema
        '********************
        _frmSystemItems = New clsFrmDatagridTemplate With {
                                                         .TopLevel = False,
                                                         .Dock = DockStyle.Fill
                                                        }
        _frmSystemItems.lblTopBarTitle.Text = My.Resources.StringResources.Condiciones
        _frmSystemItems.tsToolBar.Show()
        _frmSystemItems.Show()
        _scContainer.Panel2.Controls.Add(_frmSystemItems)

        '********************
        '* Cabeceras
        '********************
        With _frmEventItems.dgvShowInfo
            '# General
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ClearSelection()

            '# Columnas
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            '# Visibles
            .AllowUserToAddRows = False
            .MultiSelect = False
            .ReadOnly = True

            '# Leyenda
            .Columns.Add(COL_CND_EV_ICO, String.Empty)
            .Columns(COL_CND_EV_ICO).MinimumWidth = 25
            .Columns(COL_CND_EV_ICO).FillWeight = 25
            .Columns(COL_CND_EV_ICO).SortMode = DataGridViewColumnSortMode.NotSortable

            '# Columnas
            '## Código
            .Columns.Add(COL_CND_EV_ID, My.Resources.StringResources.Id)
            .Columns(COL_CND_EV_ID).MinimumWidth = 50
            .Columns(COL_CND_EV_ID).FillWeight = 50
            .Columns(COL_CND_EV_ID).SortMode = DataGridViewColumnSortMode.NotSortable

            '## Nombre
            .Columns.Add(COL_CND_EV_NAME, My.Resources.StringResources.Nombre)
            .Columns(COL_CND_EV_NAME).MinimumWidth = 100
            .Columns(COL_CND_EV_NAME).FillWeight = 100
            .Columns(COL_CND_EV_NAME).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(COL_CND_EV_NAME).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Descripción
            .Columns.Add(COL_CND_EV_DESC, My.Resources.StringResources.Descripcion)
            .Columns(COL_CND_EV_DESC).MinimumWidth = 100
            .Columns(COL_CND_EV_DESC).FillWeight = 150
            .Columns(COL_CND_EV_DESC).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(COL_CND_EV_DESC).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Argumentu
            .Columns.Add(COL_CND_EV_ARG, My.Resources.StringResources.Argumento)
            .Columns(COL_CND_EV_ARG).MinimumWidth = 200
            .Columns(COL_CND_EV_ARG).FillWeight = 200
            .Columns(COL_CND_EV_ARG).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(COL_CND_EV_ARG).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Variable de acción
            Dim _dgvCheckBoxColumn As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            _dgvCheckBoxColumn.HeaderText = My.Resources.StringResources.VA
            _dgvCheckBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            _dgvCheckBoxColumn.MinimumWidth = 60
            _dgvCheckBoxColumn.Width = 60
            _dgvCheckBoxColumn.FillWeight = 60
            _dgvCheckBoxColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            _dgvCheckBoxColumn.Resizable = DataGridViewTriState.False
            _dgvCheckBoxColumn.CellTemplate = New DataGridViewCheckBoxCell
            ' The VA column exists in both grids whether shown or not, so cell positions stay the
            ' same either way.
            _dgvCheckBoxColumn.Visible = _isVA
            .Columns.Add(_dgvCheckBoxColumn)
            CType(.Columns(COL_CND_EV_VA), DataGridViewCheckBoxColumn).FlatStyle = CHECKBOX_CELL_FLATSTYLE

        End With

        With _frmSystemItems.dgvShowInfo
            '# General
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Single selection: the entry and exit buttons each copy exactly one catalogue row.
            .MultiSelect = False
            .ClearSelection()

            '# Columnas
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            '# Visibles
            .AllowUserToAddRows = False
            .ReadOnly = True

            '# Columnas
            '## Código
            .Columns.Add(COL_CND_SYS_ID, My.Resources.StringResources.Id)
            .Columns(COL_CND_SYS_ID).MinimumWidth = 50
            .Columns(COL_CND_SYS_ID).FillWeight = 50
            .Columns(COL_CND_SYS_ID).SortMode = DataGridViewColumnSortMode.NotSortable

            '## Nombre
            .Columns.Add(COL_CND_SYS_NAME, My.Resources.StringResources.Nombre)
            .Columns(COL_CND_SYS_NAME).MinimumWidth = 100
            .Columns(COL_CND_SYS_NAME).FillWeight = 100
            .Columns(COL_CND_SYS_NAME).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(COL_CND_SYS_NAME).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Descripción
            .Columns.Add(COL_CND_SYS_DESC, My.Resources.StringResources.Descripcion)
            .Columns(COL_CND_SYS_DESC).MinimumWidth = 100
            .Columns(COL_CND_SYS_DESC).FillWeight = 150
            .Columns(COL_CND_SYS_DESC).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(COL_CND_SYS_DESC).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Argumentu
            .Columns.Add(COL_CND_SYS_ARG, My.Resources.StringResources.Argumento)
            .Columns(COL_CND_SYS_ARG).MinimumWidth = 200
            .Columns(COL_CND_SYS_ARG).FillWeight = 200
            .Columns(COL_CND_SYS_ARG).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(COL_CND_SYS_ARG).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '## Variable de acción
            Dim _dgvCheckBoxColumn As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
            _dgvCheckBoxColumn.HeaderText = My.Resources.StringResources.VA
            _dgvCheckBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            _dgvCheckBoxColumn.MinimumWidth = 60
            _dgvCheckBoxColumn.Width = 60
            _dgvCheckBoxColumn.FillWeight = 60
            _dgvCheckBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
            _dgvCheckBoxColumn.Resizable = DataGridViewTriState.False
            _dgvCheckBoxColumn.CellTemplate = New DataGridViewCheckBoxCell
            _dgvCheckBoxColumn.Visible = _isVA
            .Columns.Add(_dgvCheckBoxColumn)
            CType(.Columns(COL_CND_SYS_VA), DataGridViewCheckBoxColumn).FlatStyle = CHECKBOX_CELL_FLATSTYLE

        End With


        '# Título
        _frmEventItems.lblTopBarTitle.Text = My.Resources.StringResources.CondicionesEvento

        '********************
        '* Agregar botones propios
        '********************

        '* Contenedor sistema
        '********************
        _frmSystemItems.tsToolBar.Items.AddRange(New ToolStripItem() {_btnOnCond, _btnOffCond})


        '********************
        '* Valores por defecto
        '********************
        _frmSystemItems.dgvShowInfo.Rows.Add("V1", My.Resources.StringResources.CondicionFinVirtual & " 1", My.Resources.StringResources.FinCondicionInicio, My.Resources.StringResources.NoCondicionInicioActiva, True)
        ' The virtual conditions V1 and V2 occupy rows 0 and 1 of the catalogue, with their VA
        ' cell ticked. pButtonOnCond refuses them as an entry; pButtonOffCond accepts them as an
        ' exit.
        _frmSystemItems.dgvShowInfo.Rows.Add("V2", My.Resources.StringResources.CondicionFinVirtual & " 2", My.Resources.StringResources.FinAcciones, My.Resources.StringResources.FinTodasAcciones, True)

        ' Freezing the two rows keeps them at the top while the rest of the catalogue scrolls.
        _frmSystemItems.dgvShowInfo.Rows(0).Frozen = True
        _frmSystemItems.dgvShowInfo.Rows(1).Frozen = True

        ' With no args, only the virtual rows are listed and both ids stay empty.
        If _args IsNot Nothing Then

            '* Acciones
            If _args.Length > 0 Then
                ' Catalogue rows take the id, name and description from each condition object, the
                ' argument text from ConvertCond2Text on its expr, and the VA flag from the same
                ' position in _args(4).
                If _args(3) IsNot Nothing Then
                    For i As Integer = 0 To _args(3).Length - 1 Step 1
                        _frmSystemItems.dgvShowInfo.Rows.Add(String.Format("{0:00}", _args(3)(i).id), _args(3)(i).name, _args(3)(i).desc, ConvertCond2Text(_args(3)(i).expr), _args(4)(i))
                    Next
                End If
            End If

            '* Entrada
            If _args(1) IsNot Nothing Then
                If _args(3) IsNot Nothing Then
                    For j As Integer = 0 To _args(3).Length - 1 Step 1
                        ' The entry id is matched with both sides passed through CByte, so "05"
                        ' and 5 compare equal; the matched row is added with marker "I".
                        If CByte(_args(1)) = CByte(_args(3)(j).id) Then
                            _frmEventItems.dgvShowInfo.Rows.Add("I", String.Format("{0:00}", _args(3)(j).id), _args(3)(j).name, _args(3)(j).desc, ConvertCond2Text(_args(3)(j).expr), _args(4)(j))
                            founded = True
                            Exit For
                        End If
                    Next
                End If

                ' When an existing event's entry id matches nothing, a row of question marks fills
                ' the entry slot; for a new event (id "0") nothing is added. CInt requires _id to
                ' be numeric.
                If founded = False And CInt(_id) <> 0 Then
                    _frmEventItems.dgvShowInfo.Rows.Add("I", "?", "?", "?", "?")
                End If

                ' _inCond keeps the stored id even when no catalogue row matched, so Apply can
                ' send it back unchanged.
                _inCond = _args(1)
            End If

            '* Salida
            Select Case _args(0)
                '* Fin verdadero
                Case 1
                    ' Exit mode 1 selects V1 and mode 3 selects V2; each is added with marker "O"
                    ' and the same texts as its catalogue row.
                    _frmEventItems.dgvShowInfo.Rows.Add("O", "V1", My.Resources.StringResources.CondicionFinVirtual & " 1", My.Resources.StringResources.FinCondicionInicio, My.Resources.StringResources.NoCondicionInicioActiva, True)
                    _outCond = "V1"

                    '* Fin todas
                Case 3
                    _frmEventItems.dgvShowInfo.Rows.Add("O", "V2", My.Resources.StringResources.CondicionFinVirtual & " 2", My.Resources.StringResources.FinAcciones, My.Resources.StringResources.FinTodasAcciones, True)
                    _outCond = "V2"

                    '* Fin de condición
                Case 2
                    ' Exit mode 2 looks up the condition whose id equals _args(2). If none
                    ' matches, or the mode is any other value, no exit row is added and _outCond
                    ' stays empty, so pButtonOffCond will insert one later.
                    If _args(3) IsNot Nothing Then
                        For k As Integer = 0 To _args(3).Length - 1 Step 1
                            If CByte(_args(2)) = CByte(_args(3)(k).id) Then
                                _frmEventItems.dgvShowInfo.Rows.Add("O", String.Format("{0:00}", _args(3)(k).id), _args(3)(k).name, _args(3)(k).desc, ConvertCond2Text(_args(3)(k).expr), _args(4)(k))
                                _outCond = _args(2)
                                Exit For
                            End If
                        Next
                    End If
            End Select

        End If

    End Sub

    ' Public implementation of Dispose pattern callable by consumers.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the managed cleanup and tells the garbage collector that no finalizer call is
        ' needed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' Protected implementation of Dispose pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes a second call do nothing; pWindowClose calls Dispose on FormClosed, and a
        ' caller may call it too.
        If Not _disposed Then
            If disposing Then
                ' Free managed resources here.
                If _btnAdd IsNot Nothing Then
                    _btnAdd.Dispose()
                End If
                If _btnRemove IsNot Nothing Then
                    _btnRemove.Dispose()
                End If
                If _btnApply IsNot Nothing Then
                    _btnApply.Dispose()
                End If
                If _btnMoveDown IsNot Nothing Then
                    _btnMoveDown.Dispose()
                End If
                If _btnMoveUp IsNot Nothing Then
                    _btnMoveUp.Dispose()
                End If
                If _btnOnCond IsNot Nothing Then
                    _btnOnCond.Dispose()
                End If
                If _btnOffCond IsNot Nothing Then
                    _btnOffCond.Dispose()
                End If
                If _nudValue IsNot Nothing Then
                    _nudValue.Dispose()
                End If
                If _lblText1 IsNot Nothing Then
                    _lblText1.Dispose()
                End If
                If _lblText2 IsNot Nothing Then
                    _lblText2.Dispose()
                End If
                If _lblText3 IsNot Nothing Then
                    _lblText3.Dispose()
                End If
                If _chkCheck1 IsNot Nothing Then
                    _chkCheck1.Dispose()
                End If
                If _chkCheck2 IsNot Nothing Then
                    _chkCheck2.Dispose()
                End If
                ' The hosted grid forms and the container are disposed before the window that
                ' contains them.
                If _frmEventItems IsNot Nothing Then
                    _frmEventItems.Dispose()
                End If
                If _frmSystemItems IsNot Nothing Then
                    _frmSystemItems.Dispose()
                End If
                If _scContainer IsNot Nothing Then
                    _scContainer.Dispose()
                End If
                If _frmWindow IsNot Nothing Then
                    ' Close comes before Dispose so a window that is still open is closed first;
                    ' when Dispose runs from the FormClosed handler the window is already closed.
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If

            ' Free unmanaged resources (if any).

        End If
        _disposed = True

    End Sub


    ''' <summary>
    ''' Returns the window's Visible state as a boxed Boolean.
    ''' </summary>
    Public Function fbEditorIsVisible() As Object
        Return _frmWindow.Visible
    End Function

    Public Sub pShow()
        ' ShowDialog blocks until the window closes, with the main form as owner; on return this
        ' object has already been disposed through the FormClosed handler.
        _frmWindow.ShowDialog(frmMain)
    End Sub

    ''' <summary>
    ''' FormClosed handler; it declares no parameters, which Visual Basic's relaxed delegates allow.
    ''' </summary>
    Public Sub pWindowClose()
        Dispose()
    End Sub

    Private Sub pLoopModeChange()
        ' Repetitions are editable only while endless looping is off.
        _nudValue.Enabled = Not _chkCheck1.Checked
    End Sub

    ''' <summary>
    ''' Sets the entry condition from the single selected catalogue row. Nothing happens when no row
    ''' is selected, and V1 or V2 are refused with a warning.
    ''' </summary>
    Private Sub pButtonOnCond()
        If _frmSystemItems.dgvShowInfo.SelectedRows.Count = 1 Then
            ' Value is an Object compared with a String, so the comparison is late-bound.
            If _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ID).Value <> "V1" And
                _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ID).Value <> "V2" Then

                ' Row 0 is always the entry. It is inserted when no entry row exists yet and
                ' overwritten after that.
                If _frmEventItems.dgvShowInfo.Rows.Count = 0 OrElse CStr(_frmEventItems.dgvShowInfo.Rows(0).Cells(COL_CND_EV_ICO).Value) <> "I" Then
                    ' Inserting at 0 puts the entry above an exit row that may already be present,
                    ' for example an exit loaded at startup when no entry row was added.
                    _frmEventItems.dgvShowInfo.Rows.Insert(0, "I",
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ID).Value,
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_NAME).Value,
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_DESC).Value,
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ARG).Value,
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_VA).Value)
                Else

                    ' SetValues rewrites the six cells in column order: the marker, then the five
                    ' catalogue cells shifted one place right.
                    _frmEventItems.dgvShowInfo.Rows(0).SetValues("I",
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ID).Value,
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_NAME).Value,
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_DESC).Value,
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ARG).Value,
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_VA).Value)

                End If

                ' The id is taken from the grid cell, so it is the two-digit text such as "05" or
                ' a virtual id.
                _inCond = _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ID).Value
            Else
                foShowOkDialog(My.Resources.StringResources.ErrorEventosCondicionEntrada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Sets the exit condition from the single selected catalogue row, which may be V1 or V2. An
    ''' entry row must exist first; the row-count check makes index 1 a valid insert position. The
    ''' first call inserts at row 1 and later calls overwrite that row, depending on whether
    ''' _outCond is empty.
    ''' </summary>
    Private Sub pButtonOffCond()
        If _frmSystemItems.dgvShowInfo.SelectedRows.Count = 1 Then
            If _frmEventItems.dgvShowInfo.Rows.Count > 0 Then

                If _outCond = String.Empty Then
                    _frmEventItems.dgvShowInfo.Rows.Insert(1, "O",
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ID).Value,
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_NAME).Value,
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_DESC).Value,
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ARG).Value,
                                                              _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_VA).Value)
                Else

                    _frmEventItems.dgvShowInfo.Rows(1).SetValues("O",
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ID).Value,
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_NAME).Value,
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_DESC).Value,
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ARG).Value,
                                                            _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_VA).Value)
                End If

                _outCond = _frmSystemItems.dgvShowInfo.SelectedRows(0).Cells(COL_CND_SYS_ID).Value
            Else
                foShowOkDialog(My.Resources.StringResources.ErrorDebeIndicarPrimeroCondicionEntrada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            End If
        Else
            foShowOkDialog(My.Resources.StringResources.ErrorNoHaSeleccionadoNingunElemento, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Appends the selected catalogue rows to the event's actions, up to ACT_MAX_SIZE, and leaves
    ''' the new rows selected. Nothing checks for duplicates, so one action can be added more than
    ''' once.
    ''' </summary>
    Private Sub pButtonAdd()
        If _frmSystemItems.dgvShowInfo.SelectedRows.Count > 0 Then
            ' Clearing the selection and the current cell first means that after the loop only the
            ' rows added here end up selected.
            _frmEventItems.dgvShowInfo.ClearSelection()
            _frmEventItems.dgvShowInfo.CurrentCell = Nothing
            ' Empty array, grown by one for each row added, holding the new rows' indexes.
            Dim _selectedRows(-1) As Integer
            Dim _counter As Integer = 0

            ' SelectedRows is walked from its last entry to its first.
            For i As Integer = _frmSystemItems.dgvShowInfo.SelectedRows.Count - 1 To 0 Step -1
                ' The limit is checked before each add, so with 14 actions and 3 rows selected,
                ' two are added and the warning shows on the third; rows already added stay.
                If _frmEventItems.dgvShowInfo.Rows.Count = ACT_MAX_SIZE Then
                    foShowOkDialog(My.Resources.StringResources.ErrorEventosMaximoAccionesPorEventoAlcanzado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Exit For
                End If

                ' Clone gives a row of the same cell types that belongs to no grid; the values are
                ' then copied cell by cell by position, which works because both action grids
                ' share the column order.
                Dim _row As DataGridViewRow = CType(_frmSystemItems.dgvShowInfo.SelectedRows(i).Clone, DataGridViewRow)
                For j As Integer = 0 To _row.Cells.Count - 1 Step 1
                    _row.Cells(j).Value = _frmSystemItems.dgvShowInfo.SelectedRows(i).Cells(j).Value
                Next
                _frmEventItems.dgvShowInfo.Rows.Add(_row)

                ReDim Preserve _selectedRows(_counter)
                ' After Rows.Add the row's Index is its position in the upper grid, the last one.
                _selectedRows(_counter) = _row.Index
                _counter += 1

                ' The counter is refreshed after each add, so it is correct even if the limit
                ' stops the loop early.
                _frmEventItems.lblTopBarTitle.Text = My.Resources.StringResources.AccionesEvento & "(" &
                _frmEventItems.dgvShowInfo.Rows.Count.ToString & " / " & ACT_MAX_SIZE.ToString & ") - "

            Next

            _frmEventItems.dgvShowInfo.ClearSelection()
            _frmEventItems.dgvShowInfo.CurrentCell = Nothing

            ' Reselects the added rows by their stored indexes.
            For i As Integer = 0 To _selectedRows.Length - 1 Step 1
                _frmEventItems.dgvShowInfo.Rows(_selectedRows(i)).Selected = True
            Next

        Else
            foShowOkDialog(My.Resources.StringResources.ErrorNoHaSeleccionadoNingunElemento, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Removes every selected action and refreshes the counter; with nothing selected only the
    ''' counter is rewritten. It has no mode check, and its button exists only in actions mode.
    ''' </summary>
    Private Sub pButtonRemove()
        For Each _dgvRow As DataGridViewRow In _frmEventItems.dgvShowInfo.SelectedRows
            _frmEventItems.dgvShowInfo.Rows.Remove(_dgvRow)
        Next

        _frmEventItems.lblTopBarTitle.Text = My.Resources.StringResources.AccionesEvento &
                                             "(" & _frmEventItems.dgvShowInfo.Rows.Count.ToString &
                                             " / " & ACT_MAX_SIZE.ToString & ") - "

    End Sub

    ''' <summary>
    ''' Moves each selected action one place up while keeping adjacent selected rows together.
    ''' Indexes are handled lowest first and updated in place, so a row moves only if the row above
    ''' is not selected after earlier moves. For selection {2, 3}: 2 moves to 1, giving {1, 3}; then
    ''' 2 is free, so 3 moves to 2, ending with {1, 2}. For {0, 1, 3}: 0 and 1 stay, and 3 moves to
    ''' 2.
    ''' </summary>
    Private Sub pButtonMoveUp()
        If _type = My.Resources.StringResources.Acciones Then
            Dim _selectedRows() As Integer = Nothing
            Dim _index As Integer = 0

            If _frmEventItems.dgvShowInfo.SelectedRows.Count > 0 Then
                ReDim _selectedRows(_frmEventItems.dgvShowInfo.SelectedRows.Count - 1)

                ' Ordering by Index gives the lowest-first order the loop below depends on.
                For Each row As DataGridViewRow In _frmEventItems.dgvShowInfo.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(dgvr) dgvr.Index)
                    _selectedRows(_index) = row.Index
                    _index += 1
                Next

                '* Cambiar índices
                '********************
                '* comprobar si empezamos por la posición 0
                For i As Integer = 0 To _selectedRows.Length - 1 Step 1
                    If _selectedRows(i) > 0 Then
                        If Array.IndexOf(_selectedRows, _selectedRows(i) - 1) < 0 Then
                            Dim _row As DataGridViewRow = _frmEventItems.dgvShowInfo.Rows(_selectedRows(i))
                            _selectedRows(i) -= 1
                            ' The row is removed and then reinserted one place higher; a row can
                            ' be inserted only while it belongs to no grid, so the removal comes
                            ' first.
                            _frmEventItems.dgvShowInfo.Rows.Remove(_row)
                            _frmEventItems.dgvShowInfo.Rows.Insert(_selectedRows(i), _row)
                        End If
                    End If
                Next

                '* reseleccionar
                '********************
                _frmEventItems.dgvShowInfo.ClearSelection()
                ' Selection is rebuilt from the updated indexes so exactly the moved rows end up
                ' selected.
                _frmEventItems.dgvShowInfo.CurrentCell = Nothing

                For i As Integer = 0 To _selectedRows.Length - 1 Step 1
                    _frmEventItems.dgvShowInfo.Rows(_selectedRows(i)).Selected = True
                Next

                ' Scrolls so the topmost selected row is the first one shown.
                _frmEventItems.dgvShowInfo.FirstDisplayedScrollingRowIndex = _selectedRows(0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirror of pButtonMoveUp: indexes are handled highest first, and a row moves down only if it
    ''' is not the last row and the row below is not selected. With 5 rows and selection {1, 2}: 2
    ''' moves to 3, then 1 moves to 2, ending with {3, 2}. With {3, 4} nothing moves, because 4 is
    ''' the last row.
    ''' </summary>
    Private Sub pButtonMovedown()
        If _type = My.Resources.StringResources.Acciones Then

            Dim _selectedRows() As Integer = Nothing
            Dim _index As Integer = 0

            If _frmEventItems.dgvShowInfo.SelectedRows.Count > 0 Then
                ReDim _selectedRows(_frmEventItems.dgvShowInfo.SelectedRows.Count - 1)

                ' Reversing the ascending order gives the highest-first order the loop below
                ' depends on.
                For Each row As DataGridViewRow In _frmEventItems.dgvShowInfo.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(dgvr) dgvr.Index).Reverse()
                    _selectedRows(_index) = row.Index
                    _index += 1
                Next


                '* Cambiar índices
                '********************
                '* comprobar si acabamos por la última posición
                For i As Integer = 0 To _selectedRows.Length - 1 Step 1
                    If _selectedRows(i) < _frmEventItems.dgvShowInfo.RowCount - 1 Then
                        If Array.IndexOf(_selectedRows, _selectedRows(i) + 1) < 0 Then
                            Dim _row As DataGridViewRow = _frmEventItems.dgvShowInfo.Rows(_selectedRows(i))
                            _selectedRows(i) += 1
                            _frmEventItems.dgvShowInfo.Rows.Remove(_row)
                            _frmEventItems.dgvShowInfo.Rows.Insert(_selectedRows(i), _row)
                        End If
                    End If
                Next

                '* reseleccionar
                '********************
                _frmEventItems.dgvShowInfo.ClearSelection()
                _frmEventItems.dgvShowInfo.CurrentCell = Nothing

                For i As Integer = 0 To _selectedRows.Length - 1 Step 1
                    _frmEventItems.dgvShowInfo.Rows(_selectedRows(i)).Selected = True
                Next

                ' The array is in descending order, so its last element is the topmost selected
                ' row, which is scrolled to the top.
                _frmEventItems.dgvShowInfo.FirstDisplayedScrollingRowIndex = _selectedRows(_selectedRows.Length - 1)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Hands the edited values to raiseEventEditApply without closing the window. Conditions mode
    ''' sends the entry and exit ids; actions mode sends the repetitions, loop flag, undo flag and
    ''' the ordered array of action ids.
    ''' </summary>
    Private Sub pRaiseEditEventApply()
        Select Case _type
            Case My.Resources.StringResources.Condiciones

                '* Condiciones de entrada y salida
                '********************
                If _frmEventItems.dgvShowInfo.Rows.Count = 2 Then
                    ' Apply requires exactly two rows in the upper grid, the entry and the exit;
                    ' the ids sent are the ones held in _inCond and _outCond, not read from the
                    ' grid.
                    raiseEventEditApply(_id, _type, _ev, {_inCond, _outCond})
                Else
                    foShowOkDialog(My.Resources.StringResources.ErrorDebeIndicarCondicionesIO, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                End If

                '* Acciones
                '********************
            Case My.Resources.StringResources.Acciones
                If _frmEventItems.dgvShowInfo.Rows.Count > 0 Then
                    ' One slot per row; ids are read in grid order, so the order set with Up and
                    ' Down is the order sent. Each id is the two-digit text from the Id column,
                    ' such as "05".
                    Dim _actions(_frmEventItems.dgvShowInfo.Rows.Count - 1) As String

                    For i As Integer = 0 To _actions.Length - 1 Step 1
                        _actions(i) = _frmEventItems.dgvShowInfo(COL_ACT_ID, i).Value
                    Next

                    ' When the loop check is ticked, the spinner value is still sent, next to the
                    ' loop flag.
                    raiseEventEditApply(_id, _type, _ev, {_nudValue.Value, _chkCheck1.Checked, _chkCheck2.Checked, _actions})
                Else
                    foShowOkDialog(My.Resources.StringResources.ErrorDebeAñadirAlMenosUnaAccion, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                End If

        End Select

    End Sub

End Class

' Lets the user pick one UserAuth entry from a read-only, single-row-select grid and hands it back
' through SelectedAccount with DialogResult OK, or returns Abort with no account when the cancel
' button is pressed. SetAccounts can run before or after the form has a window handle. It binds a
' partnerName-sorted copy of the list and picks a default row by userUid. It then either selects
' that row at once through BeginInvoke or leaves it in _pendingRowSelection for the Shown handler.
' Header clicks re-sort a fresh copy of the original list and keep the chosen account by userUid,
' and every change re-runs the sort-arrow and Select-button updates. Double-click, Enter and the
' Select button all end in pConfirmSelectedAccount.
Imports FireBaseClient

Public Class frmUserAccountSelect
    ''' <summary>
    ''' Column 0 is colPartnerName, which matches the partnerName ordering SetAccounts applies, so
    ''' the arrow drawn on it reflects the real initial order.
    ''' </summary>
    Private Const DefaultSortColumnIndex As Integer = 0
    ''' <summary>
    ''' Stays Nothing until pConfirmSelectedAccount succeeds; SetAccounts and the cancel button both
    ''' reset it.
    ''' </summary>
    Private _selectedAccount As UserAuth
    ''' <summary>
    ''' The list as passed to SetAccounts; sorting never reorders it, because each sort builds a new
    ''' list from it.
    ''' </summary>
    Private _accounts As List(Of UserAuth)
    ''' <summary>
    ''' El índice de la columna por la que se ordena; -1 significa que no hay ordenación activa.
    ''' </summary>
    Private _sortColumnIndex As Integer = -1
    Private _sortAscending As Boolean = True
    ''' <summary>
    ''' Índice de fila a seleccionar cuando el Form aún no tiene <see cref="Control.IsHandleCreated"/>
    ''' (p. ej. <see cref="SetAccounts"/> llamado antes de mostrar el diálogo, como en el flujo de startup).
    ''' </summary>
    Private _pendingRowSelection As Integer = -1
    ''' <summary>
    ''' Drag state for the custom title bar: whether a drag is in progress and the cursor offset
    ''' from the form's top-left corner.
    ''' </summary>
    Private _dragging As Boolean
    Private _mousex As Integer
    Private _mousey As Integer

    ''' <summary>
    ''' Usuario elegido al cerrar el formulario con selección confirmada.
    ''' </summary>
    Public ReadOnly Property SelectedAccount As UserAuth
        Get
            Return _selectedAccount
        End Get
    End Property

    Public Sub New()

        InitializeComponent()
        ' Fonts here are set again in the Load handler; in particular lblLoginEmail ends up with
        ' the regular CustomFont there, not the bold one set below.
        Font = CustomFont.GetInstance(9, FontStyle.Regular)
        pbxAppIcon.Image = mdlOEM.IMG_WINDOW_ICON
        Icon = mdlOEM.IMG_APP_ICON
        lblWindowTitle.Text = mdlMain.fsGetAppNameAndVersion(True)
        lblInstructions.Text = My.Resources.StringResources.eCloudSeleccioneCuentaUsuario
        lblLoginEmail.Font = CustomFontBold.GetInstance(9, FontStyle.Regular)
        btnSelect.Text = My.Resources.StringResources.eCloudSeleccionar
        btnCancel.Text = My.Resources.StringResources.eCloudCerrarSesion
        pConfigureDataGridView()
    End Sub

    Private Sub frmUserAccountSelect_Load(sender As Object, e As EventArgs) Handles Me.Load
        lblWindowTitle.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblInstructions.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblLoginEmail.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        btnCancel.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        btnSelect.Font = CustomFont.GetInstance(9, FontStyle.Bold)
    End Sub

    Private Sub pConfigureDataGridView()
        ' DoubleBuffered is not public on DataGridView, so it is set through reflection to cut
        ' flicker when rows repaint.
        Dim pi = dgvAccounts.GetType().GetProperty("DoubleBuffered", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        pi.SetValue(dgvAccounts, True, Nothing)

        With dgvAccounts
            .AutoGenerateColumns = False
            .Columns.Clear()
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeRows = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            .BackgroundColor = Color.White
            .CellBorderStyle = DataGridViewCellBorderStyle.None
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .EnableHeadersVisualStyles = False
            .GridColor = Color.White
            .MultiSelect = False
            .ReadOnly = True
            .RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
            .RowHeadersVisible = False
            ' With AutoSizeRowsMode AllCells and wrapping cell styles, rows can grow taller than
            ' this 28-pixel template when text wraps.
            .RowTemplate.Height = 28
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Dim AlternatingRowsStyle As New DataGridViewCellStyle With {.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ALT_BACK}
            AlternatingRowsStyle.WrapMode = DataGridViewTriState.True
            .AlternatingRowsDefaultCellStyle = AlternatingRowsStyle
            Dim StyleHeader As New DataGridViewCellStyle With {
            .Alignment = DataGridViewContentAlignment.MiddleCenter,
            .BackColor = Color.White,
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold),
            .ForeColor = Color.Black,
            .SelectionBackColor = SystemColors.HighlightText,
            .SelectionForeColor = SystemColors.HighlightText
        }
            StyleHeader.WrapMode = DataGridViewTriState.True
            .ColumnHeadersDefaultCellStyle = StyleHeader
            Dim StyleValues As New DataGridViewCellStyle With {
                .Alignment = DataGridViewContentAlignment.MiddleCenter,
                .BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_BACK,
                .Font = CustomFont.GetInstance(9, FontStyle.Regular),
                .ForeColor = Color.Black,
                .Padding = New Padding(3),
                .SelectionBackColor = Color.FromArgb(192, 192, 255),
                .SelectionForeColor = SystemColors.ControlText
            }
            StyleValues.WrapMode = DataGridViewTriState.True
            .DefaultCellStyle = StyleValues
            ' Columna Partner
            Dim colPartner As New DataGridViewTextBoxColumn With {
            .Name = "colPartnerName",
            .DataPropertyName = "partnerName",
            .HeaderText = My.Resources.StringResources.eCloudCuenta,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
            .FillWeight = 40,
            .MinimumWidth = 100,
            .ReadOnly = True
        }
            ' Columna Usuario
            Dim colUserName As New DataGridViewTextBoxColumn With {
            .Name = "colUserName",
            .DataPropertyName = "userName",
            .HeaderText = My.Resources.StringResources.eCloudNombreUsuario,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
            .FillWeight = 40,
            .MinimumWidth = 100,
            .ReadOnly = True
        }
            ' Columna Perfil
            Dim colUserProfile As New DataGridViewTextBoxColumn With {
            .Name = "colUserProfile",
            .DataPropertyName = "userProfile",
            .HeaderText = My.Resources.StringResources.eCloudPerfil,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
            .FillWeight = 20,
            .MinimumWidth = 80,
            .ReadOnly = True
        }

            ' Added in this order, so the indexes are 0 = partner, 1 = user name, 2 = profile;
            ' _sortColumnIndex and DefaultSortColumnIndex rely on these positions.
            .Columns.AddRange(New DataGridViewColumn() {colPartner, colUserName, colUserProfile})
        End With
    End Sub

    Private Sub dgvAccounts_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgvAccounts.CellPainting
        ' Column header cells only (row -1, real column): the default look is painted, a 1-pixel
        ' black line is drawn along the bottom edge, and Handled stops the grid from painting over
        ' it.
        If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 Then
            e.PaintBackground(e.CellBounds, True)
            e.Paint(e.CellBounds,
                DataGridViewPaintParts.Background Or
                DataGridViewPaintParts.ContentBackground Or
                DataGridViewPaintParts.ContentForeground Or
                DataGridViewPaintParts.ErrorIcon Or
                DataGridViewPaintParts.Focus Or
                DataGridViewPaintParts.SelectionBackground)
            Using pen As Pen = New Pen(Color.Black, 1)
                Dim y As Integer = e.CellBounds.Bottom - 1
                e.Graphics.DrawLine(pen, e.CellBounds.Left, y, e.CellBounds.Right, y)
            End Using
            e.Handled = True

        ElseIf sender(e.ColumnIndex, e.RowIndex).GetType() Is GetType(DataGridViewCheckBoxCell) AndAlso sender(e.ColumnIndex, e.RowIndex).ReadOnly Then
            e.PaintBackground(e.ClipBounds, True)

            If e.Value Then
                e.Graphics.DrawImage(My.Resources.Resources.ico_check, e.CellBounds.X + CInt(e.CellBounds.Width / 2) - 6, e.CellBounds.Y + CInt(e.CellBounds.Height / 2) - 6, 12, 12)
            End If
            e.Handled = True
        End If
    End Sub

    ''' <param name="defaultUserUid">
    ''' Opcional: <see cref="UserAuth.userUid"/> del perfil a seleccionar por defecto.
    ''' </param>
    ''' <param name="loginEmail">
    ''' Correo de acceso (Firebase Auth), mostrado como referencia en la barra de información.
    ''' </param>
    Public Sub SetAccounts(accounts As List(Of UserAuth), Optional defaultUserUid As String = Nothing, Optional loginEmail As String = Nothing)
        ' The caller's list is kept by reference; later header sorts read from it directly.
        _accounts = accounts
        _selectedAccount = Nothing
        ' Each call resets sorting to column 0 ascending, whatever the user picked before.
        _sortColumnIndex = DefaultSortColumnIndex
        _sortAscending = True

        If Not String.IsNullOrEmpty(loginEmail) Then
            lblLoginEmail.Text = loginEmail
            lblLoginEmail.Visible = True
        Else
            lblLoginEmail.Text = ""
            lblLoginEmail.Visible = False
        End If

        ' Unbinding first clears old rows, so an empty or Nothing list leaves an empty grid.
        dgvAccounts.DataSource = Nothing
        pUpdateColumnHeaderSortIndicator()

        If accounts IsNot Nothing AndAlso accounts.Count > 0 Then
            ' Binds a sorted copy, not _accounts itself; the comparer makes the order
            ' case-insensitive and culture-independent, and null names sort as "".
            Dim _OrderedBinding As List(Of UserAuth) = _accounts.OrderBy(pGetKeySelector("partnerName"), StringComparer.OrdinalIgnoreCase).ToList()
            dgvAccounts.DataSource = _OrderedBinding
            ' Drops any row selected as a side effect of binding, so only the computed target row
            ' ends up selected.
            dgvAccounts.ClearSelection()

            ' Falls back to the first row when no uid is given or none matches; for example, uid
            ' "x" matching the third sorted entry gives index 2.
            Dim targetIndex As Integer = 0
            If Not String.IsNullOrEmpty(defaultUserUid) Then
                Dim idx As Integer = _OrderedBinding.FindIndex(Function(a) a.userUid = defaultUserUid)
                If idx >= 0 Then targetIndex = idx
            End If

            ' With a handle, selection is queued through BeginInvoke so it runs after the binding
            ' has settled; without one, BeginInvoke is not usable, so the index waits for the
            ' Shown handler.
            If Me.IsHandleCreated Then
                Me.BeginInvoke(New Action(Sub()
                                              If dgvAccounts.Rows.Count > 0 AndAlso targetIndex < dgvAccounts.Rows.Count Then
                                                  dgvAccounts.Rows(targetIndex).Selected = True
                                              End If
                                              pUpdateColumnHeaderSortIndicator()
                                              pUpdateSelectButtonState()
                                          End Sub))
            Else
                _pendingRowSelection = targetIndex
            End If
        Else
            ' No accounts means no sort arrow at all.
            _sortColumnIndex = -1
            pUpdateColumnHeaderSortIndicator()
        End If

        pUpdateSelectButtonState()
    End Sub

    Private Sub pUpdateSelectButtonState()
        ' Sólo cuando hay una cuenta seleccionada se activa el botón
        btnSelect.Enabled = dgvAccounts.SelectedRows.Count = 1
    End Sub

    ' Actualiza la flecha en el encabezado con el sentido actual
    Private Sub pUpdateColumnHeaderSortIndicator()
        ' All arrows are cleared first so at most one column shows an arrow.
        For Each col As DataGridViewColumn In dgvAccounts.Columns
            col.HeaderCell.SortGlyphDirection = SortOrder.None
        Next
        If _sortColumnIndex >= 0 AndAlso _sortColumnIndex < dgvAccounts.Columns.Count Then
            dgvAccounts.Columns(_sortColumnIndex).HeaderCell.SortGlyphDirection = If(_sortAscending, SortOrder.Ascending, SortOrder.Descending)
        End If
    End Sub

    ''' <summary>
    ''' Función lambda de ordenación para datasource element { partnerName, userName, userProfile }
    ''' </summary>
    Private Shared Function pGetKeySelector(propName As String) As Func(Of UserAuth, String)
        Select Case propName
            Case "partnerName"
                ' Each selector maps Nothing entries and Nothing properties to "", so sorting
                ' never throws on missing values.
                Return Function(a As UserAuth) If(a?.partnerName, "")
            Case "userName"
                Return Function(a As UserAuth) If(a?.userName, "")
            Case "userProfile"
                Return Function(a As UserAuth) If(a?.userProfile, "")
            Case Else
                ' Unknown names give a constant key; LINQ ordering is stable, so the list then
                ' keeps its source order.
                Return Function(a As UserAuth) ""
        End Select
    End Function

    Private Sub pConfirmSelectedAccount()
        ' Does nothing unless exactly one row is selected and it is bound to a UserAuth, so the
        ' dialog stays open otherwise.
        If dgvAccounts.SelectedRows.Count = 1 Then
            Dim _Account As UserAuth = TryCast(dgvAccounts.SelectedRows(0).DataBoundItem, UserAuth)
            If _Account IsNot Nothing Then
                _selectedAccount = _Account
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    Private Sub frmUserAccountSelect_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Only acts when SetAccounts ran before the handle existed; the reset below makes it
        ' one-time, so later Shown events do not reselect.
        If _pendingRowSelection < 0 Then
            Return
        End If

        If dgvAccounts.Rows.Count > 0 AndAlso _pendingRowSelection < dgvAccounts.Rows.Count Then
            dgvAccounts.Rows(_pendingRowSelection).Selected = True
        End If
        _pendingRowSelection = -1
        pUpdateColumnHeaderSortIndicator()
        pUpdateSelectButtonState()
    End Sub

    Private Sub dgvAccounts_SelectionChanged(sender As Object, e As EventArgs) Handles dgvAccounts.SelectionChanged
        pUpdateSelectButtonState()
    End Sub

    Private Sub dgvAccounts_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvAccounts.ColumnHeaderMouseClick
        ' Header clicks are ignored until SetAccounts has supplied a non-empty list.
        If _accounts Is Nothing OrElse _accounts.Count = 0 Then
            Return
        End If
        If e.ColumnIndex < 0 OrElse e.ColumnIndex >= dgvAccounts.Columns.Count Then
            Return
        End If

        ' The data property name picks the key selector; columns without one cannot be sorted.
        Dim _PropertyName As String = If(dgvAccounts.Columns(e.ColumnIndex).DataPropertyName, "").Trim()
        If String.IsNullOrEmpty(_PropertyName) Then
            Return
        End If

        ' Clicking the sorted column flips direction; clicking another starts it ascending. From
        ' column 0 ascending, clicking user name gives column 1 ascending, and clicking it again
        ' gives descending.
        If _sortColumnIndex = e.ColumnIndex Then
            _sortAscending = Not _sortAscending
        Else
            _sortColumnIndex = e.ColumnIndex
            _sortAscending = True
        End If

        ' Conservar la selección actual del usuario
        Dim selectedKey As String = Nothing
        ' The selection is remembered by userUid rather than row index, because row positions
        ' change after re-sorting.
        If dgvAccounts.SelectedRows.Count = 1 Then
            Dim a As UserAuth = TryCast(dgvAccounts.SelectedRows(0).DataBoundItem, UserAuth)
            If a IsNot Nothing Then selectedKey = a.userUid
        End If

        Dim _SortedList As List(Of UserAuth)
        Dim _KeySelector As Func(Of UserAuth, String) = pGetKeySelector(_PropertyName)
        If _sortAscending Then
            ' Always sorts from the caller's original list, so equal keys keep the caller's order
            ' in both directions.
            _SortedList = _accounts.OrderBy(_KeySelector, StringComparer.OrdinalIgnoreCase).ToList()
        Else
            _SortedList = _accounts.OrderByDescending(_KeySelector, StringComparer.OrdinalIgnoreCase).ToList()
        End If

        ' Setting Nothing first forces the grid to rebind fully to the new list.
        dgvAccounts.DataSource = Nothing
        dgvAccounts.DataSource = _SortedList

        ' Restaurar selección
        If Not String.IsNullOrEmpty(selectedKey) Then
            Dim idx As Integer = _SortedList.FindIndex(Function(x) x.userUid = selectedKey)
            ' If the remembered account is not found, no row is selected here and the Select
            ' button follows whatever the grid reports.
            If idx >= 0 AndAlso idx < dgvAccounts.Rows.Count Then
                dgvAccounts.Rows(idx).Selected = True
            End If
        End If

        pUpdateColumnHeaderSortIndicator()
        pUpdateSelectButtonState()
    End Sub

    Private Sub dgvAccounts_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvAccounts.CellDoubleClick
        ' Row -1 is the header; double-clicks there fall through to the sort handler rather than
        ' confirming.
        If e.RowIndex >= 0 Then
            pConfirmSelectedAccount()
        End If
    End Sub

    Private Sub dgvAccounts_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvAccounts.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Both flags keep the grid from handling Enter itself, such as moving to the next row,
            ' so the confirmed row is the one the user saw selected.
            e.Handled = True
            e.SuppressKeyPress = True
            pConfirmSelectedAccount()
        End If
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        pConfirmSelectedAccount()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        'Si el usuario no selecciona nada, cerramos el form y posteriormente nos redirigira al login
        _selectedAccount = Nothing
        ' Abort, not Cancel, is what this button returns, with SelectedAccount left Nothing; the
        ' button text is the sign-out resource.
        Me.DialogResult = DialogResult.Abort
        Close()
    End Sub

#Region "Movimiento del form"
    ''' <summary>
    ''' The offset is taken from the form's corner at press time; cursor (500,300) with form at
    ''' (400,250) stores 100 and 50.
    ''' </summary>
    Private Sub pnlTopBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlTopBar.MouseDown, lblWindowTitle.MouseDown, pbxAppIcon.MouseDown
        _dragging = True
        _mousex = Cursor.Position.X - Me.Left
        _mousey = Cursor.Position.Y - Me.Top
    End Sub

    Private Sub pnlTopBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlTopBar.MouseMove, lblWindowTitle.MouseMove, pbxAppIcon.MouseMove
        If _dragging Then
            ' Keeps that offset while the mouse moves: moving the cursor to (600,320) places the
            ' form at Left 500, Top 270.
            Me.Top = Cursor.Position.Y - _mousey
            Me.Left = Cursor.Position.X - _mousex
        End If
    End Sub

    Private Sub pnlTopBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlTopBar.MouseUp, lblWindowTitle.MouseUp, pbxAppIcon.MouseUp
        ' Any of the three shared controls releasing the button ends the drag.
        _dragging = False
    End Sub
#End Region

End Class

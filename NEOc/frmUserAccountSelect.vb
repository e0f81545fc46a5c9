Imports FireBaseClient

Public Class frmUserAccountSelect
    Private _selectedAccount As UserAuth
    ''' <summary>
    ''' This is Nothing unless a row was confirmed with DialogResult.OK.
    ''' </summary>
    Public ReadOnly Property SelectedAccount As UserAuth
        Get
            Return _selectedAccount
        End Get
    End Property
    Private _accounts As List(Of UserAuth)
    ''' <summary>
    ''' A value of -1 means no column is sorted.
    ''' </summary>
    Private _sortColumnIndex As Integer = -1
    Private _sortAscending As Boolean = True

    ''' <summary>
    ''' Column 0 is colPartnerName, and SetAccounts orders by partnerName. The glyph and the actual
    ''' order agree only while both stay in sync.
    ''' </summary>
    Private Const DefaultSortColumnIndex As Integer = 0

    Private _pendingRowSelection As Integer = -1

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        ' Set OEM and application icons
        pbxAppIcon.Image = IMG_WINDOW_ICON
        Me.Icon = IMG_APP_ICON
        ' Set the window title
        Me.lblWindowTitle.Text = fsGetAppNameAndVersion(True)
        ' Update instruction labels with localized text
        lblInstructions.Text = My.Resources.StringResources.eCloudSeleccioneCuentaUsuario
        lblLoginEmail.Font = CustomFontBold.GetInstance(9, FontStyle.Regular)
        btnSelect.Text = My.Resources.StringResources.eCloudSeleccionar
        btnCancel.Text = My.Resources.StringResources.eCloudCerrarSesion
        ' This runs after InitializeComponent because it overrides the designer's grid settings.
        Call pConfigureDataGridView()
    End Sub

    ''' <summary>
    ''' Load runs after the constructor, so these fonts replace the ones set there. lblLoginEmail
    ''' ends up with CustomFont regular.
    ''' </summary>
    Private Sub frmUserAccountSelect_Load(sender As Object, e As EventArgs) Handles Me.Load
        lblWindowTitle.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblInstructions.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblLoginEmail.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        btnCancel.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        btnSelect.Font = CustomFont.GetInstance(9, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Configures the DataGridView control for user account selection.
    ''' Sets visual styles, columns, and row behavior.
    ''' </summary>
    Private Sub pConfigureDataGridView()
        'Precondition: DataGridView control exists.
        'Postcondition: DataGridView is configured and ready to use.
        'pConfigureDataGridView

        'Enable double buffering to reduce flicker
        dgvAccounts.GetType().GetProperty(
    "DoubleBuffered",
    Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
    ).SetValue(dgvAccounts, True, Nothing)


        With dgvAccounts
            ' Basic behavior
            .AutoGenerateColumns = False
            ' Clearing first means a second call cannot add the three columns twice.
            .Columns.Clear()
            ' Keeping the new-row placeholder off means grid row indices equal list indices. The
            ' selection code in SetAccounts, Shown and the header click relies on this.
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeRows = False
            ' With FillWeights 40/40/20, a 578 px wide grid splits into about 231, 231 and 116 px,
            ' subject to each MinimumWidth.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells

            ' Visual styling
            .BackgroundColor = Color.White
            ' Cell borders and grid lines are hidden. The only line drawn is the header underline
            ' from dgvAccounts_CellPainting.
            .CellBorderStyle = DataGridViewCellBorderStyle.None
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
            ' This replaces the designer's AutoSize header height, so the header height stays
            ' fixed.
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .EnableHeadersVisualStyles = False
            .GridColor = Color.White
            .MultiSelect = False
            .ReadOnly = True
            .RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
            .RowHeadersVisible = False
            .RowTemplate.Height = 28
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            'Alternate rows
            .AlternatingRowsDefaultCellStyle = New DataGridViewCellStyle() With {
    .BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ALT_BACK,
    .WrapMode = DataGridViewTriState.True
}

            ' Column header default style
            Dim columnHeaderStyle As New DataGridViewCellStyle()
            With columnHeaderStyle
                .Alignment = DataGridViewContentAlignment.MiddleCenter
                .BackColor = Color.White
                .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
                .ForeColor = Color.Black
                .SelectionBackColor = SystemColors.HighlightText
                .SelectionForeColor = SystemColors.HighlightText
                .WrapMode = DataGridViewTriState.True
            End With
            .ColumnHeadersDefaultCellStyle = columnHeaderStyle
            'End of Column header default style

            'Default row style
            Dim defaultCellStyle As New DataGridViewCellStyle()
            With defaultCellStyle
                ' This overrides the designer's MiddleLeft alignment for data cells.
                .Alignment = DataGridViewContentAlignment.MiddleCenter
                .BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_BACK
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .ForeColor = Color.Black
                .Padding = New Padding(3)
                .SelectionBackColor = Color.FromArgb(192, 192, 255)
                .SelectionForeColor = SystemColors.ControlText

                .WrapMode = DataGridViewTriState.True
            End With
            .DefaultCellStyle = defaultCellStyle
            'End of Default Row Style

        End With

        ' Partner name column
        Dim colPartnerName As New DataGridViewTextBoxColumn()
        With colPartnerName
            .Name = "colPartnerName"
            .DataPropertyName = "partnerName"
            .HeaderText = My.Resources.StringResources.eCloudCuenta
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .FillWeight = 40
            .MinimumWidth = 100
            .ReadOnly = True
        End With

        ' User name column
        Dim colUserName As New DataGridViewTextBoxColumn()
        With colUserName
            .Name = "colUserName"
            .DataPropertyName = "userName"
            .HeaderText = My.Resources.StringResources.eCloudNombreUsuario
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .FillWeight = 40
            .MinimumWidth = 100
            .ReadOnly = True
        End With

        ' User profile column
        Dim colUserProfile As New DataGridViewTextBoxColumn()
        With colUserProfile
            .Name = "colUserProfile"
            .DataPropertyName = "userProfile"
            .HeaderText = My.Resources.StringResources.eCloudPerfil
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .FillWeight = 20
            .MinimumWidth = 80
            .ReadOnly = True
        End With

        ' Add columns to DataGridView
        dgvAccounts.Columns.AddRange(colPartnerName, colUserName, colUserProfile)
        'End of pConfigureDataGridView
    End Sub

    ''' <summary>
    ''' Handles cell painting for column headers and checkbox cells in the dgvAccounts DataGridView.
    ''' Draws a custom bottom border under the column headers and center aligns the checkbox
    ''' </summary>
    ''' <param name="sender">The DataGridView raising the event.</param>
    ''' <param name="e">Cell painting event data.</param>
    Private Sub dgvAccounts_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgvAccounts.CellPainting
        'Precondition: e contains the cell being painted.
        'Postcondition: Column header bottom border is only drawn for column headers.
        'dgvAccounts_CellPainting

        'Check if the cell being painted is a column header
        If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 Then
            'Repaint background
            e.PaintBackground(e.CellBounds, True)
            'Paint all parts except the default border
            e.Paint(e.CellBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.Border)
            'Draw black bottom border
            Using bottomBorder As New Pen(Color.Black, 1)
                ' Bottom is exclusive, so the last visible pixel row is Bottom - 1. For example,
                ' Y=0 and Height=24 gives y=23.
                Dim y As Integer = e.CellBounds.Bottom - 1
                e.Graphics.DrawLine(bottomBorder, e.CellBounds.Left, y, e.CellBounds.Right, y)
            End Using
            'Mark the event as handled
            e.Handled = True
            ' Header cells have RowIndex -1. Leaving here keeps the check below from indexing the
            ' grid with that row.
            Exit Sub
        End If

        'Center checkbox
        If sender(e.ColumnIndex, e.RowIndex).GetType Is GetType(System.Windows.Forms.DataGridViewCheckBoxCell) AndAlso sender(e.ColumnIndex, e.RowIndex).ReadOnly Then
            e.PaintBackground(e.ClipBounds, True)
            If e.Value Then
                ' The 12x12 icon is centered by offsetting half its size. A cell at (0,0) sized
                ' 100x28 draws it at (44,8).
                e.Graphics.DrawImage(My.Resources.ico_check, e.CellBounds.X + CInt(e.CellBounds.Width / 2) - 6, e.CellBounds.Y + CInt(e.CellBounds.Height / 2) - 6, 12, 12)
            End If
            e.Handled = True
        End If
        'End of dgvAccounts_CellPainting
    End Sub

    ''' <summary>
    ''' Populates the account list, binds it to the grid, and selects the default account if provided.
    ''' </summary>
    ''' <param name="accounts">List of user account records.</param>
    ''' <param name="defaultUserUid">Optional default account to select.</param>
    ''' <param name="loginEmail">Optional login email to display.</param>
    Public Sub SetAccounts(accounts As List(Of UserAuth), Optional defaultUserUid As String = Nothing, Optional loginEmail As String = Nothing)
        'Precondition: accounts is not Nothing or empty.
        'Postcondition: dgvAccounts is populated, any specified default account is selected, and the login email is filled in.
        'SetAccounts

        'Store accounts list internally
        _accounts = accounts
        'Initialize selected account
        _selectedAccount = Nothing
        'Apply sorting
        _sortColumnIndex = DefaultSortColumnIndex
        ' Each call resets the sort, so the first header click after SetAccounts on column 0 sorts
        ' descending.
        _sortAscending = True

        'Set login email instruction if provided
        If Not String.IsNullOrEmpty(loginEmail) Then
            Me.lblLoginEmail.Text = loginEmail
            Me.lblLoginEmail.Visible = True
        Else
            ' Hiding the label stops the FlowLayoutPanel from reserving room beside the
            ' instructions.
            Me.lblLoginEmail.Text = ""
            Me.lblLoginEmail.Visible = False
        End If

        'Clear existing data binding
        dgvAccounts.DataSource = Nothing

        'Update header sorting indicator
        pUpdateColumnHeaderSortIndicator()

        'Bind the accounts list to the grid if valid accounts provided
        If accounts Is Nothing OrElse accounts.Count = 0 Then
            'No accounts to display
            _sortColumnIndex = -1
            pUpdateColumnHeaderSortIndicator()
        Else
            'Bind data source
            Dim defaultOrdered As List(Of UserAuth) = _accounts.
        OrderBy(pGetKeySelector("partnerName"), StringComparer.OrdinalIgnoreCase).
        ToList()

            dgvAccounts.DataSource = defaultOrdered
            ' Any selection made by binding is cleared, so only the row chosen below ends up
            ' selected.
            dgvAccounts.ClearSelection()

            'Determine initially selected row index
            Dim selectedIndex As Integer = 0

            'If defaultUserUid is provided, find its index
            If Not String.IsNullOrEmpty(defaultUserUid) Then
                ' FindIndex runs on the sorted list, so the index matches the grid row order. An
                ' unknown or empty uid leaves row 0 selected.
                Dim idx As Integer = defaultOrdered.FindIndex(Function(a) a.userUid = defaultUserUid)
                If idx >= 0 Then selectedIndex = idx
            End If

            'Delay selection until form is shown/bound
            If Me.IsHandleCreated Then
                ' BeginInvoke queues the selection to run after the current message finishes, so
                ' it happens after the binding above. selectedIndex is captured by value for that
                ' later run.
                Me.BeginInvoke(New Action(Sub()
                                              If dgvAccounts.Rows.Count > 0 AndAlso selectedIndex < dgvAccounts.Rows.Count Then
                                                  dgvAccounts.Rows(selectedIndex).Selected = True
                                              End If
                                              pUpdateColumnHeaderSortIndicator()
                                              pUpdateSelectButtonState()
                                          End Sub))
            Else
                ' Without a handle BeginInvoke cannot be used, so the index is kept here and
                ' applied once in frmUserAccountSelect_Shown. A value of -1 means nothing is
                ' pending.
                _pendingRowSelection = selectedIndex
            End If

        End If

        'Update selection dependent controls
        pUpdateSelectButtonState()
        'End of SetAccounts
    End Sub

    ''' <summary>
    ''' Enables or disables the Select button based on exactly one row selected.
    ''' </summary>
    Private Sub pUpdateSelectButtonState()
        'precondition: dgvAccounts control initialized
        'postcondition: btnSelect enabled only when exactly one account is selected

        'pUpdateSelectButtonState
        btnSelect.Enabled = (dgvAccounts.SelectedRows.Count = 1)
        'End of pUpdateSelectButtonState
    End Sub

    ''' <summary>
    ''' Updates the column header sort glyph to reflect the current sort column/direction.
    ''' </summary>
    Private Sub pUpdateColumnHeaderSortIndicator()
        'Precondition: dgvAccounts control initialized
        'Postcondition: Sort glyphs shown on one column only

        'pUpdateColumnHeaderSortIndicator
        For Each col As DataGridViewColumn In dgvAccounts.Columns
            col.HeaderCell.SortGlyphDirection = SortOrder.None
        Next
        ' A value of -1 is used after an empty account list and shows no glyph on any column.
        If _sortColumnIndex >= 0 AndAlso _sortColumnIndex < dgvAccounts.Columns.Count Then
            dgvAccounts.Columns(_sortColumnIndex).HeaderCell.SortGlyphDirection =
                If(_sortAscending, SortOrder.Ascending, SortOrder.Descending)
        End If
        'End of pUpdateColumnHeaderSortIndicator
    End Sub

    ''' <summary>
    ''' Returns a key-selector function for the given UserAuth property name.
    ''' </summary>
    ''' <param name="propName">One of 'partnerName', 'userName', or 'userProfile'.</param>
    ''' <returns>A function that extracts the specified property as a string, empty when missing.</returns>
    Private Shared Function pGetKeySelector(propName As String) As Func(Of UserAuth, String)
        'Precondition: propName matches a UserAuth property name.
        'Postcondition: Returns a string selector for that property.

        'pGetKeySelector
        Select Case propName
            Case "partnerName"
                ' A Nothing record or property sorts as "", so it comes first when ascending and
                ' last when descending.
                Return Function(a As UserAuth) If(a?.partnerName, "")
            Case "userName"
                Return Function(a As UserAuth) If(a?.userName, "")
            Case "userProfile"
                Return Function(a As UserAuth) If(a?.userProfile, "")
            Case Else
                ' Any unknown name gives every row the same key. The stable sort then leaves the
                ' list order unchanged.
                Return Function(a As UserAuth) ""
        End Select
        'End of pGetKeySelector
    End Function

    ''' <summary>
    ''' If exactly one account is selected, sets _selectedAccount and closes the form with OK result.
    ''' </summary>
    Private Sub pConfirmSelectedAccount()
        'Precondition: dgvAccounts.SelectedRows.Count indicates selection count
        'Postcondition: _selectedAccount set, Dialogresult=OK, form closed

        'pConfirmSelectedAccount
        If dgvAccounts.SelectedRows.Count = 1 Then
            ' If the bound item is not a UserAuth, nothing happens and the form stays open.
            Dim selectedRowItem As UserAuth = TryCast(dgvAccounts.SelectedRows(0).DataBoundItem, UserAuth)
            If selectedRowItem IsNot Nothing Then
                _selectedAccount = selectedRowItem
                ' Setting DialogResult before Close is what ShowDialog returns to the caller.
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        End If
        'End of pConfirmSelectedAccount
    End Sub

    ''' <summary>
    ''' Handles the Shown event, applies any pending row selection, syncs the header sort indicator,
    ''' and updates the Select button state.
    ''' </summary>
    Private Sub frmUserAccountSelect_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        'Precondition: Form is fully initialized and shown.
        'Postcondition: Initial row is selected, header sort glyph matches _sortColumnIndex, Select button enabled accordingly.

        'frmUserAccountSelect_Shown
        If _pendingRowSelection >= 0 Then
            If (dgvAccounts.Rows.Count > 0 AndAlso _pendingRowSelection < dgvAccounts.Rows.Count) Then
                dgvAccounts.Rows(_pendingRowSelection).Selected = True
            End If

            ' The pending index is reset so a later Shown does not select the row again.
            _pendingRowSelection = -1
            pUpdateColumnHeaderSortIndicator()
            pUpdateSelectButtonState()
        End If
        'End of frmUserAccountSelect_Shown
    End Sub

    ''' <summary>
    ''' Updates the Select button state whenever the grid's selection changes.
    ''' </summary>
    Private Sub dgvAccounts_SelectionChanged(sender As Object, e As EventArgs) Handles dgvAccounts.SelectionChanged
        'precondition: dgvAccounts control initialized
        'postcondition: btnSelect reflects current selection

        'dgvAccounts_SelectionChanged
        pUpdateSelectButtonState()
        'End of dgvAccounts_SelectionChanged
    End Sub

    ''' <summary>
    ''' Toggles ascending/descending sort when a header cell is clicked, preserving the original
    ''' row’s selection by userUid and updating the header sort glyph.
    ''' </summary>
    Private Sub dgvAccounts_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) _
    Handles dgvAccounts.ColumnHeaderMouseClick
        'Precondition: e.ColumnIndex is a valid header index.
        'Postcondition: dgvAccounts is re‑sorted, the same userUid is reselected if present, header glyphs updated.

        'dgvAccounts_ColumnHeaderMouseClick
        If _accounts Is Nothing OrElse _accounts.Count = 0 OrElse
       e.ColumnIndex < 0 OrElse e.ColumnIndex >= dgvAccounts.Columns.Count Then
            ' This also covers clicks made before SetAccounts has supplied any accounts.
            Exit Sub
        End If

        'Determine sort property from the column’s DataPropertyName
        Dim propName = If(dgvAccounts.Columns(e.ColumnIndex).DataPropertyName, "").Trim()
        ' Columns without a DataPropertyName are not sortable, and a click on one leaves the sort
        ' state unchanged.
        If String.IsNullOrEmpty(propName) Then Exit Sub

        'Toggle sort direction
        If _sortColumnIndex = e.ColumnIndex Then
            ' A second click on the same column flips the direction. A click on a new column
            ' always starts ascending.
            _sortAscending = Not _sortAscending
        Else
            _sortColumnIndex = e.ColumnIndex
            _sortAscending = True
        End If

        'Remember currently selected account
        Dim previouslySelectedUid As String = Nothing
        ' The selection is read before rebinding because resetting DataSource drops it. It is
        ' restored by userUid, not by row index.
        If dgvAccounts.SelectedRows.Count = 1 Then
            Dim prev = TryCast(dgvAccounts.SelectedRows(0).DataBoundItem, UserAuth)
            If prev IsNot Nothing Then previouslySelectedUid = prev.userUid
        End If

        Dim keySelector = pGetKeySelector(propName)
        Dim newList As List(Of UserAuth)

        ' OrderBy is stable, so rows with equal keys keep their order from _accounts, not their
        ' previous order in the grid. Case is ignored, so "abc" and "ABC" tie.
        newList = If(_sortAscending,
                 _accounts.OrderBy(keySelector, StringComparer.OrdinalIgnoreCase).ToList(),
                 _accounts.OrderByDescending(keySelector, StringComparer.OrdinalIgnoreCase).ToList())

        'Re‑bind the sorted list
        dgvAccounts.DataSource = Nothing
        ' AutoGenerateColumns is False, so the three configured columns stay and bind through
        ' their DataPropertyName.
        dgvAccounts.DataSource = newList

        'Reapply selection by userUid if it was previously selected
        If Not String.IsNullOrEmpty(previouslySelectedUid) Then
            Dim restoreIndex As Integer = newList.FindIndex(Function(a) a.userUid = previouslySelectedUid)
            ' The bounds check guards the row access. A uid that is no longer in the list leaves
            ' no row selected, and the Select button is then disabled.
            If restoreIndex >= 0 AndAlso restoreIndex < dgvAccounts.Rows.Count Then
                dgvAccounts.Rows(restoreIndex).Selected = True
            End If
        End If
        'Refresh sort glyphs
        pUpdateColumnHeaderSortIndicator()
        'Refresh selection button state
        pUpdateSelectButtonState()
        'End of dgvAccounts_ColumnHeaderMouseClick
    End Sub

    ''' <summary>
    ''' Double‑clicking a row immediately confirms and closes the form.
    ''' </summary>
    Private Sub dgvAccounts_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvAccounts.CellDoubleClick
        'Precondition: e.RowIndex is a valid row index.
        'Postcondition: Account is selected and form closes.

        'dgvAccounts_CellDoubleClick
        If e.RowIndex >= 0 Then
            pConfirmSelectedAccount()
        End If
        'End of dgvAccounts_CellDoubleClick
    End Sub

    ''' <summary>
    ''' Handles keyboard Enter to confirm the selected account.
    ''' </summary>
    Private Sub dgvAccounts_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvAccounts.KeyDown
        'Precondition: e.KeyCode identifies the pressed key.
        'Postcondition: Enter key confirms selection.

        'dgvAccounts_KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            ' Suppressing the key stops the grid from also handling Enter before the current row
            ' is confirmed.
            e.SuppressKeyPress = True
            pConfirmSelectedAccount()
        End If
        'End of dgvAccounts_KeyDown
    End Sub

    'Confirms the selected account when the Select button is clicked
    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        'Attempt to confirm the account
        pConfirmSelectedAccount()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        'Set dialog result to abort to indicate user intent to logout
        _selectedAccount = Nothing
        ' Abort lets the caller tell a logout apart from OK. Closing any other way leaves
        ' SelectedAccount as Nothing.
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub

#Region "Windows Movement Code"
    Private _dragging As Boolean
    Private _mousex As Integer
    Private _mousey As Integer

    Private Sub pnlTopBar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pbxAppIcon.MouseDown, pnlTopBar.MouseDown, lblWindowTitle.MouseDown
        'Get relative window position to mouse
        _dragging = True
        ' This stores the cursor offset inside the window in screen coordinates. With Left=100 and
        ' cursor X=130 the offset is 30, so moving the cursor to 200 puts Left at 170.
        _mousex = Cursor.Position.X - Me.Left
        _mousey = Cursor.Position.Y - Me.Top
    End Sub

    Private Sub pnlTopBar_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pbxAppIcon.MouseMove, pnlTopBar.MouseMove, lblWindowTitle.MouseMove
        If _dragging Then
            'Assign new window location
            Me.Top = Cursor.Position.Y - _mousey
            Me.Left = Cursor.Position.X - _mousex
        End If
    End Sub

    Private Sub pnlTopBar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pbxAppIcon.MouseUp, pnlTopBar.MouseUp, lblWindowTitle.MouseUp
        'Stop form from being dragged
        _dragging = False
    End Sub
#End Region
End Class

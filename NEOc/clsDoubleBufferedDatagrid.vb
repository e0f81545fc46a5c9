''' <summary>
''' Extends DataGridView with extra keyboard handling and Mono workarounds. ProcessDialogKey marks a
''' space on an editable, idle cell, and ProcessDataGridViewKey swallows the matching space that
''' arrives once the cell is already editing. Tab during an edit raises editNext instead of moving
''' on, and cursor keys during an edit are kept from the grid. Check-box changes are committed as
''' they happen. Off Windows, clsReplacingRows stands in for the row collection, so assigning a cell
''' by index replaces the old cell.
''' </summary>
Public Class clsDoubleBufferedDatagrid : Inherits DataGridView
    Private Const TVM_SETEXTENDEDSTYLE As Integer = 4396
    Private Const TVM_GETEXTENDEDSTYLE As Integer = 4397
    Private Const TVS_EX_DOUBLEBUFFER As Integer = 4

    ''' <summary>
    ''' This class only ever sets it to True, on Tab. Resetting it is up to whoever reads editNext.
    ''' </summary>
    Private _editNext As Boolean
    Private _rowAddPresent As Boolean
    Private _cursorPressed As Boolean
    ''' <summary>
    ''' Raised by ProcessDialogKey. It is cleared when ProcessDataGridViewKey swallows the next
    ''' space, or when it sees any other key while the cell is editing.
    ''' </summary>
    Private _beginEdit As Boolean

    Public Property editNext() As Boolean
        Get
            Return _editNext
        End Get
        Set(ByVal value As Boolean)
            _editNext = value
        End Set
    End Property

    ''' <summary>
    ''' Turns the grid's double buffering on or off.
    ''' </summary>
    Public Shadows Sub DoubleBuffered(ByVal value As Boolean)
        MyBase.DoubleBuffered = value
    End Sub

    Public Property rowAddPresent() As Boolean
        Get
            Return _rowAddPresent
        End Get
        Set(ByVal value As Boolean)
            _rowAddPresent = value
        End Set
    End Property

    ''' <summary>
    ''' Only marks _beginEdit. The key always goes on to the base, and On Error routes any failure
    ''' to the same call.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        On Error GoTo NoEditMode
        If Me.CurrentCell IsNot Nothing Then
            If Not Me.CurrentCell.ReadOnly And Not Me.CurrentCell.IsInEditMode And keyData = Keys.Space Then
                _beginEdit = True
            End If

        End If
        Return MyBase.ProcessDialogKey(keyData)
' Reached only through On Error.
NoEditMode:
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Protected Overrides Function ProcessDataGridViewKey(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        Try
            _cursorPressed = False
            If CurrentCell Is Nothing Then
                Return False
            ElseIf e.KeyCode = Keys.Tab And (Me.IsCurrentCellInEditMode And Me.CurrentCell.GetType <> GetType(System.Windows.Forms.DataGridViewCheckBoxCell)) Then
                _editNext = True
                Return True
            ElseIf Me.EditMode <> DataGridViewEditMode.EditOnKeystroke AndAlso (e.KeyCode = Keys.Space And Not Me.IsCurrentCellInEditMode) Then
                Me.BeginEdit(True)
                Return True
            ElseIf Me.EditMode = DataGridViewEditMode.EditOnKeystroke AndAlso (e.KeyCode = Keys.Space And Me.IsCurrentCellInEditMode And Me.CurrentCell.GetType <> GetType(NumericUpDownCell)) Then
                If _beginEdit Then
                    e.Handled = True
                    _beginEdit = False
                    Return True
                End If
            ElseIf e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Or e.KeyCode = Keys.Down Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.End Or e.KeyCode = Keys.Home Then
                _cursorPressed = True
                If Me.IsCurrentCellInEditMode AndAlso Me.CurrentCell.GetType <> GetType(System.Windows.Forms.DataGridViewCheckBoxCell) Then
                    e.Handled = True
                    Return False
                End If
            End If
            ' Any other key seen while editing drops a stale mark, so a later space isn't
            ' swallowed.
            If Me.IsCurrentCellInEditMode Then _beginEdit = False
            Return MyBase.ProcessDataGridViewKey(e)
        Catch ex As Exception
            If e.KeyCode = Keys.Enter Then
                e.Handled = False
                e.SuppressKeyPress = False
                Return ProcessEnterKey(e.KeyData)
            End If

            Return False
        End Try
    End Function

    Protected Overrides Sub OnCellBeginEdit(ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        MyBase.OnCellBeginEdit(e)
    End Sub
    Protected Overrides Sub OnCellEndEdit(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        MyBase.OnCellEndEdit(e)
    End Sub

    Protected Overrides Sub OnEditModeChanged(ByVal e As System.EventArgs)
        MyBase.OnEditModeChanged(e)
    End Sub
    Protected Overrides Sub OnCellValueChanged(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Try
            ' Committing at once makes a check-box change take effect without leaving the cell.
            ' Exceptions here, including those from ValueChanged handlers, are discarded.
            ' Mono raises CellValueChanged from inside its own EndEdit, with the cell still in edit mode,
            ' and fails on a nested EndEdit (endless recursion, then a NullReference): the edit is
            ' ended once the running call is over.
            If CurrentCell IsNot Nothing AndAlso CurrentCell.GetType Is GetType(DataGridViewCheckBoxCell) AndAlso CurrentCell.IsInEditMode Then
                ' The posted call rechecks, since the edit may have ended or the current cell
                ' changed by the time it runs.
                Me.BeginInvoke(New MethodInvoker(Sub() If CurrentCell IsNot Nothing AndAlso CurrentCell.IsInEditMode Then Me.EndEdit()))
            End If
            MyBase.OnCellValueChanged(e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnCellContentClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        MyBase.OnCellContentClick(e)
        ' Mono toggles a check box here (click or space) but never raises CurrentCellDirtyStateChanged, whose
        ' handler commits the toggle at once (clsFrmDatagridTemplate): it is raised here, as .NET raises it.
        If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso TypeOf CurrentCell Is DataGridViewCheckBoxCell AndAlso IsCurrentCellInEditMode Then OnCurrentCellDirtyStateChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnCellValidating(ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
        With Me
            ' For a CalendarCell with an editing panel, focus moves to that panel before
            ' validation runs.
            If .Item(e.ColumnIndex, e.RowIndex).GetType Is GetType(CalendarCell) AndAlso .EditingPanel IsNot Nothing Then .EditingPanel.Select()
        End With
        MyBase.OnCellValidating(e)
    End Sub
    ''' <summary>
    ''' Enter moves one row down in the same column, e.g. from row 2 to row 3 of 5 rows. On row 4,
    ''' the last, it stays. Errors, such as a missing current cell, are ignored.
    ''' </summary>
    Private Sub datagridview_keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                Dim i As Integer = Me.CurrentCell.RowIndex
                Dim j As Integer = Me.CurrentCell.ColumnIndex
                If i < (Me.Rows.Count - 1) Then
                    Me.CurrentCell = Me.Item(j, i + 1)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        Try
            MyBase.OnClick(e)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Protected Overrides Sub OnEditingControlShowing(ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs)
        MyBase.OnEditingControlShowing(e)
    End Sub

    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
    ''' <summary>
    ''' Mono's DataGridViewCellCollection inserts a cell assigned by index (row.Cells(i) = cell) instead
    ''' of replacing the old one. On Mono a cell assigned in a row of the grid, or in a row whose cells
    ''' were made from the grid (Mono's CreateCells asks Rows.Contains first), replaces the old one;
    ''' other extra cells are dropped when a row is added.
    ''' </summary>
    Protected Overrides Function CreateRowsInstance() As DataGridViewRowCollection
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return MyBase.CreateRowsInstance()
        Return New clsReplacingRows(Me)
    End Function

    ''' <summary>
    ''' Each row added, inserted, or looked up by Contains before joining a grid gets its cells
    ''' watched. An assignment that inserted a new cell then removes the old cell, which was pushed
    ''' one place to the right.
    ''' </summary>
    Private Class clsReplacingRows : Inherits DataGridViewRowCollection
        Public Sub New(dgv As DataGridView)
            MyBase.New(dgv)
        End Sub
        Public Overrides Function Add(row As DataGridViewRow) As Integer
            pTrimCells(row)
            Return MyBase.Add(row)
        End Function
        Public Overrides Sub Insert(rowIndex As Integer, row As DataGridViewRow)
            pTrimCells(row)
            MyBase.Insert(rowIndex, row)
        End Sub
        Public Overrides Function Contains(row As DataGridViewRow) As Boolean
            ' A row not yet in a grid starts being watched here, before cells are assigned into
            ' it.
            If row IsNot Nothing AndAlso row.DataGridView Is Nothing Then pWatchCells(row)
            Return MyBase.Contains(row)
        End Function
        Private Sub pTrimCells(row As DataGridViewRow)
            ' Cells past the column count are cut from the end before the base sees the row: 5
            ' cells in a 3-column grid lose the last 2.
            While row.Cells.Count > DataGridView.Columns.Count
                row.Cells.RemoveAt(row.Cells.Count - 1)
            End While
            pWatchCells(row)
        End Sub
        Private Sub pWatchCells(row As DataGridViewRow)
            ' Removing first keeps one subscription per collection, however often a row passes
            ' through here.
            RemoveHandler row.Cells.CollectionChanged, AddressOf hCellAssigned
            AddHandler row.Cells.CollectionChanged, AddressOf hCellAssigned
        End Sub
        Private Sub hCellAssigned(sender As Object, e As System.ComponentModel.CollectionChangeEventArgs)
            Dim cells As DataGridViewCellCollection = sender
            Dim cell As DataGridViewCell = TryCast(e.Element, DataGridViewCell)
            ' Acts on an Add that leaves more cells than columns and doesn't land last. For
            ' example, with 3 columns, [a,b,c] with a new cell assigned at 1 becomes [a,new,b,c],
            ' and index 2 (b) is removed. An appended cell is left to pTrimCells.
            If e.Action = System.ComponentModel.CollectionChangeAction.Add AndAlso cell IsNot Nothing AndAlso
               cells.Count > DataGridView.Columns.Count AndAlso cells.IndexOf(cell) < cells.Count - 1 Then cells.RemoveAt(cells.IndexOf(cell) + 1)
        End Sub
    End Class
End Class

''' <summary>
''' Wraps a single DataGridView in a reusable form that styles the grid and its two toolbars on
''' load, re-raises the grid's events as public events, and offers row operations that can be called
''' from any thread. Each row or count method checks InvokeRequired and, if needed, calls itself
''' again through a matching delegate with Me.Invoke, so the work always runs on the UI thread and
''' values come back to the caller. Click, content-click and mouse-down events pass on only for real
''' cells. A flag set in KeyDown lets a Space press on a button cell cancel the next click
''' notification.
''' </summary>
Public Class clsFrmDatagridTemplate
#Region "PUBLIC"

    Private _selectedRow As Integer = -1

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        dgvShowInfo.GetType().GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(dgvShowInfo, True, Nothing)
        dgvShowInfo.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        ' All custom cell painting comes from the shared handler in mdlDatagridUtils rather than
        ' from this class.
        AddHandler dgvShowInfo.CellPainting, AddressOf mdlDatagridUtils.dataGridView1_CellPainting
    End Sub

    ''' <summary>
    ''' Passes straight through to the grid. When True, pSelectionChanged keeps row 0 from staying
    ''' selected.
    ''' </summary>
    Public Property rowAddPresent() As Boolean
        Get
            Return dgvShowInfo.rowAddPresent
        End Get
        Set(ByVal value As Boolean)
            dgvShowInfo.rowAddPresent = value
        End Set
    End Property
#End Region

#Region "EVENTO SORTCOMPARE"

    Public Event evSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)

    Private Sub pSortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles dgvShowInfo.SortCompare
        Dim textoCell1 As String = String.Empty
        Dim textoCell2 As String = String.Empty

        If dgvShowInfo.Item(0, e.RowIndex1).Tag Is Nothing Then
            textoCell1 = String.Empty
        Else
            textoCell1 = dgvShowInfo.Item(0, e.RowIndex1).Tag.ToString
        End If

        If dgvShowInfo.Item(0, e.RowIndex2).Tag Is Nothing Then
            textoCell2 = String.Empty
        Else
            textoCell2 = dgvShowInfo.Item(0, e.RowIndex2).Tag.ToString
        End If
        ' e.Handled is not set here, so the grid does its own comparison unless a subscriber sets
        ' e.SortResult and e.Handled.
        RaiseEvent evSortCompare(sender, e)
    End Sub
#End Region

#Region "EVENTO SELECTIONCHANGED"

    Public Event evSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Private Sub pSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgvShowInfo.SelectionChanged
        ' Deselecting row 0 while rowAddPresent is True means other rows can be selected but that
        ' top row never stays selected.
        For Each dr As DataGridViewRow In dgvShowInfo.SelectedRows
            If dr.Index = 0 And rowAddPresent Then
                dr.Selected = False
            End If
        Next
        RaiseEvent evSelectionChanged(sender, e)
    End Sub


#End Region

    Private Sub frmDatagridTemplate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.DoubleBuffered = True
        pnlTopBar.Font = CustomFont.GetInstance(9)
        lblTopBarTitle.Font = CustomFont.GetInstance(9)
        pnlTopBar.BackColor = Color.FromArgb(200, 200, 200)
        With tsToolBar
            .Font = CustomFont.GetInstance(9)
            .RenderMode = ToolStripRenderMode.Professional
            .Renderer = New CustomMenuStripRenderer(New clsDefaultColorScheme)
            .BackColor = Color.FromArgb(224, 224, 224)
            .Height = 25
        End With
        With tsToolBar2
            .Font = CustomFont.GetInstance(9)
            .RenderMode = ToolStripRenderMode.Professional
            .Renderer = New CustomMenuStripRenderer(New clsDefaultColorScheme)
            .BackColor = Color.FromArgb(224, 224, 224)
            .Height = 25
        End With
        With dgvShowInfo
            .Font = CustomFont.GetInstance(9)
            .DefaultCellStyle.Font = CustomFont.GetInstance(9)
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            .ColumnHeadersDefaultCellStyle.BackColor = Color.White
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
            .BorderStyle = BorderStyle.None
            .CellBorderStyle = DataGridViewCellBorderStyle.None
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToResizeRows = False
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .EnableHeadersVisualStyles = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable
            .ColumnHeadersDefaultCellStyle.Padding = New Padding(0, 5, 0, 5)
        End With
        ' RoundedEdges exists only on ToolStripProfessionalRenderer, so it is set only if the
        ' custom renderer derives from it.
        If TypeOf tsToolBar.Renderer Is ToolStripProfessionalRenderer Then
            CType(tsToolBar.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False
        End If
        If TypeOf tsToolBar2.Renderer Is ToolStripProfessionalRenderer Then
            CType(tsToolBar2.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False
        End If
    End Sub

    Private Sub ff(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellStateChangedEventArgs) Handles dgvShowInfo.CellStateChanged
        ' Only an unchecked check-box cell whose ReadOnly state changed is redrawn, so it repaints
        ' right away to match its new state.
        If e.Cell.GetType.Equals(GetType(DataGridViewCheckBoxCell)) Then
            If Not CType(e.Cell, DataGridViewCheckBoxCell).Value Then
                If e.StateChanged = DataGridViewElementStates.ReadOnly Then
                    dgvShowInfo.InvalidateCell(CType(e.Cell, DataGridViewCheckBoxCell))
                End If
            End If
        End If
    End Sub
    Private Sub dgvShowInfo_RowPostPaint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dgvShowInfo.RowPostPaint
        'Unused
    End Sub

    'Delegados DataGridView
    Delegate Sub dgvShowInfoRowBackground_D(ByVal index As Integer, ByVal bc As Color)
    ''' <summary>
    ''' Changes the default background of one row. An index at or past Rows.Count is ignored.
    ''' Refresh repaints at once, which is what makes each colour visible between the sleeps in
    ''' pRowBlink.
    ''' </summary>
    Public Sub dgvShowInfoRowBackground(ByVal index As Integer, ByVal bc As Color)
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowBackground_D(AddressOf dgvShowInfoRowBackground)
            Me.Invoke(d, New Object() {index, bc})
        Else
            If index < dgvShowInfo.Rows.Count Then
                dgvShowInfo.Rows(index).DefaultCellStyle.BackColor = bc
                dgvShowInfo.Refresh()
            End If
        End If
    End Sub
    Delegate Sub dgvShowInfoRowsInsert_CDc(ByVal index As Integer, ByVal values() As Object, ByVal c As Color)
    ''' <summary>
    ''' Builds the row from the grid's column templates with CreateCells and copies values by column
    ''' position, so values must have at least one entry per column. Text and button cells take a
    ''' non-Nothing value; text cells also get fore colour c. Other cell types keep their defaults,
    ''' but the index still moves past them. Example: columns text, check box, button with values
    ''' {"A", True, "Go"} give "A" in c, a default check box, and "Go".
    ''' </summary>
    Public Sub dgvShowInfoRowsInsertC(ByVal index As Integer, ByVal values() As Object, ByVal c As Color)
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsInsert_CDc(AddressOf dgvShowInfoRowsInsertC)
            Me.Invoke(d, New Object() {index, values, c})
        Else
            Dim dr As New DataGridViewRow
            dr.CreateCells(dgvShowInfo)

            Dim indice As Integer = 0
            Dim cells() As DataGridViewCell = {}
            Dim cells2(dr.Cells.Count) As DataGridViewCell
            For Each cell As DataGridViewCell In dr.Cells
                If cell.GetType Is GetType(DataGridViewTextBoxCell) Then
                    cell.Style.ForeColor = c
                    If Not IsNothing(values(indice)) Then cell.Value = values(indice)
                End If
                If cell.GetType Is GetType(DataGridViewButtonCell) Then
                    If Not IsNothing(values(indice)) Then cell.Value = values(indice)
                End If
                indice += 1
            Next
            dgvShowInfo.Rows.Insert(index, dr)

        End If
    End Sub

    Delegate Sub dgvShowInfoRowsInsert_CD(ByVal index As Integer, ByVal values() As Object)
    Public Sub dgvShowInfoRowsInsert(ByVal index As Integer, ByVal values() As Object)
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsInsert_CD(AddressOf dgvShowInfoRowsInsert)
            Me.Invoke(d, New Object() {index, values})
        Else
            ' Inserts plain values with no styling. index is a zero-based position between 0 and
            ' Rows.Count.
            dgvShowInfo.Rows.Insert(index, values)
        End If
    End Sub


    Delegate Sub dgvShowInfoRowsAdd_CD(ByVal values() As Object)
    ''' <summary>
    ''' Overloads differ only by parameters, so each needs its own delegate type naming the exact
    ''' signature for AddressOf.
    ''' </summary>
    Public Sub dgvShowInfoRowsAdd(ByVal values() As Object)
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsAdd_CD(AddressOf dgvShowInfoRowsAdd)
            Me.Invoke(d, New Object() {values})
        Else
            dgvShowInfo.Rows.Add(values)
        End If
    End Sub

    Delegate Sub dgvShowInfoRowsAdd_CDr(ByVal row As DataGridViewRow)
    Public Sub dgvShowInfoRowsAdd(ByVal row As DataGridViewRow)
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsAdd_CDr(AddressOf dgvShowInfoRowsAdd)
            Me.Invoke(d, New Object() {row})
        Else
            dgvShowInfo.Rows.Add(row)
        End If
    End Sub

    Delegate Function dgvShowInfoRowsContains_CD(ByVal values As String) As Boolean
    ''' <summary>
    ''' Compares the first column of each row with values and stops at the first match. An empty
    ''' grid returns False. The check runs on the UI thread and its result comes back through
    ''' Invoke.
    ''' </summary>
    Public Function dgvShowInfoRowsContains(ByVal values As String) As Boolean
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsContains_CD(AddressOf dgvShowInfoRowsContains)
            Return CType(Me.Invoke(d, New Object() {values}), Boolean)
        Else
            Dim cont As Boolean = False
            For index As Integer = 0 To dgvShowInfo.Rows.Count - 1
                If dgvShowInfo.Rows(index).Cells(0).Value = values Then
                    cont = True
                    Exit For
                End If
            Next
            Return cont
        End If
    End Function

    Delegate Sub dgvShowInfoRowsAddByIndex_CD(ByVal index As Integer, ByVal values() As Object)
    ''' <summary>
    ''' Unlike dgvShowInfoRowsInsert, index here is one-based: index 1 inserts at position 0 and
    ''' index 3 at position 2. Index 0 gives position -1, which the grid rejects.
    ''' </summary>
    Public Sub dgvShowInfoRowsAdd(ByVal index As Integer, ByVal values() As Object)
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsAddByIndex_CD(AddressOf dgvShowInfoRowsAdd)
            Me.Invoke(d, New Object() {index, values})
        Else
            dgvShowInfo.Rows.Insert(index - 1, values)
        End If
    End Sub

    Delegate Sub dgvShowInfoRowsAdd_CDc(ByVal values() As Object, ByVal c As Color)
    Public Sub dgvShowInfoRowsAdd(ByVal values() As Object, ByVal c As Color)
        ' An empty array returns before any thread switch, so no blank row is ever added.
        If values.Length = 0 Then : Exit Sub : End If
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsAdd_CDc(AddressOf dgvShowInfoRowsAdd)
            Me.Invoke(d, New Object() {values, c})
        Else
            Dim dr As New DataGridViewRow
            dr.CreateCells(dgvShowInfo)

            Dim indice As Integer = 0
            Dim cells() As DataGridViewCell = {}
            Dim cells2(dr.Cells.Count) As DataGridViewCell
            For Each cell As DataGridViewCell In dr.Cells
                If cell.GetType Is GetType(DataGridViewTextBoxCell) Then
                    cell.Style.ForeColor = c
                    If Not IsNothing(values(indice)) Then cell.Value = values(indice)
                End If
                If cell.GetType Is GetType(DataGridViewButtonCell) Then
                    If Not IsNothing(values(indice)) Then cell.Value = values(indice)
                End If
                indice += 1
                ' Stopping once values run out lets callers pass fewer values than columns. With
                ' four columns and two values, only the first two cells are filled and the rest
                ' keep their defaults.
                If indice = values.Length Then Exit For
            Next
            dgvShowInfo.Rows.Add(dr)
        End If
    End Sub

    Delegate Sub dgvShowInfoRowsClear_CD()
    Public Sub dgvShowInfoRowsClear()
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsClear_CD(AddressOf dgvShowInfoRowsClear)
            Me.Invoke(d)
        Else
            dgvShowInfo.Rows.Clear()
        End If
    End Sub

    Delegate Sub dgvShowInfoRowsClearN_CD(ByVal inicio As Integer, ByVal fin As Integer)
    ''' <summary>
    ''' Removes the rows from inicio to fin inclusive. Each RemoveAt(inicio) shifts the later rows
    ''' up, so the same position is removed fin - inicio + 1 times. Example: inicio 2, fin 4 removes
    ''' the original rows 2, 3 and 4. If fin &lt; inicio, nothing is removed.
    ''' </summary>
    Public Sub dgvShowInfoRowsClearN(ByVal inicio As Integer, ByVal fin As Integer)
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsClearN_CD(AddressOf dgvShowInfoRowsClearN)
            Me.Invoke(d, New Object() {inicio, fin})
        Else
            For i As Integer = inicio To fin
                dgvShowInfo.Rows.RemoveAt(inicio)
            Next
        End If
    End Sub

    Delegate Function dgvShowInfoRowsCount_CD() As Integer
    Public Function dgvShowInfoRowsCount() As Integer
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoRowsCount_CD(AddressOf dgvShowInfoRowsCount)
            ' Invoke returns Object, so the count from the UI thread is converted back to Integer.
            Return CInt(Me.Invoke(d))
        Else
            Return dgvShowInfo.Rows.Count
        End If
    End Function

    Delegate Function dgvShowInfoColumnsCount_CD() As Integer
    Public Function dgvShowInfoColumnsCount() As Integer
        If dgvShowInfo.InvokeRequired Then
            Dim d As New dgvShowInfoColumnsCount_CD(AddressOf dgvShowInfoColumnsCount)
            Return CInt(Me.Invoke(d))
        Else
            Return dgvShowInfo.Columns.Count
        End If
    End Function

    Delegate Sub dgvShowInfoSelected_CD(ByVal row As Integer, ByVal col As Integer, ByVal selected As Boolean)
    ''' <summary>
    ''' Unlike the methods above, this one works on the grid directly with no Invoke branch. A row
    ''' or column outside the grid is ignored silently.
    ''' </summary>
    Public Sub dgvShowInfoSelected(ByVal row As Integer, ByVal col As Integer, ByVal selected As Boolean)
        If row >= 0 And col >= 0 And row < dgvShowInfo.Rows.Count And col < dgvShowInfo.Columns.Count Then _
            dgvShowInfo.Rows(row).Cells(col).Selected = selected
    End Sub

#Region "DataError"
    Public Event evDgvShowInfoDataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs)

    ''' <summary>
    ''' Because this class handles DataError, the grid never shows its default error dialog, even
    ''' when nobody subscribes to evDgvShowInfoDataError.
    ''' </summary>
    Private Sub dgvShowInfo_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvShowInfo.DataError
        RaiseEvent evDgvShowInfoDataError(sender, e)
    End Sub
#End Region

#Region "CellEndEdit"
    Public Event evDgvShowInfoCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

    Private Sub dgvShowInfo_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvShowInfo.CellEndEdit
        RaiseEvent evDgvShowInfoCellEndEdit(sender, e)
    End Sub
#End Region

#Region "Click"
    Public Event evDgvShowInfoCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    Private Sub dataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvShowInfo.CellClick
        ' A Space press on a button cell sets spaceHandled in KeyDown. The first click handler to
        ' see the flag clears it and skips that notification.
        If spaceHandled Then
            spaceHandled = False
            Exit Sub
        End If
        ' Clicks on headers arrive with a row or column index of -1. They are filtered out so
        ' subscribers can index cells without checking.
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 And e.RowIndex < dgvShowInfo.Rows.Count And e.ColumnIndex < dgvShowInfo.Columns.Count Then
            RaiseEvent evDgvShowInfoCellClick(sender, e)
        End If

    End Sub
#End Region

#Region "CellMouseDown"
    Public Event evDgvShowInfoCellMouseDown(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)
    Private Sub dataGridView1_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvShowInfo.CellMouseDown
        ' Same range filter as the click handlers, so clicks on header cells are not passed on.
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 And e.RowIndex < dgvShowInfo.Rows.Count And e.ColumnIndex < dgvShowInfo.Columns.Count Then
            RaiseEvent evDgvShowInfoCellMouseDown(sender, e)
        End If

    End Sub
#End Region

#Region "CellContentClick"
    Public Event evDgvShowInfoCellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    Private Sub dataGridView1_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvShowInfo.CellContentClick
        If spaceHandled Then
            spaceHandled = False
            Exit Sub
        End If
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 And e.RowIndex < dgvShowInfo.Rows.Count And e.ColumnIndex < dgvShowInfo.Columns.Count Then
            RaiseEvent evDgvShowInfoCellContentClick(sender, e)
        End If

    End Sub
#End Region

#Region "SelectionChanged"
    Public Event evDgvShowInfoSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Runs alongside pSelectionChanged for the same grid event but raises a separate public event,
    ''' so subscribers can use either one.
    ''' </summary>
    Private Sub dgvShowInfo_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvShowInfo.SelectionChanged
        RaiseEvent evDgvShowInfoSelectionChanged(sender, e)
    End Sub
#End Region


#Region "CellValueChanged"
    Public Event evDgvShowInfoCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

    Private Sub dgvShowInfo_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvShowInfo.CellValueChanged
        RaiseEvent evDgvShowInfoCellValueChanged(sender, e)
    End Sub
#End Region

#Region "CellDoubleClick"
    Public Event evDgvShowInfoCellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

    Private Sub dgvShowInfo_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvShowInfo.CellDoubleClick
        RaiseEvent evDgvShowInfoCellDoubleClick(sender, e)
    End Sub

#End Region

#Region "CellMouseLeave"
    Private Sub dgvShowInfo_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvShowInfo.CellMouseLeave
        ' Puts the pointer back to the normal arrow whenever it leaves a cell, so a cursor set for
        ' one cell does not carry over to the rest of the grid.
        dgvShowInfo.Cursor = Cursors.Default
    End Sub
#End Region

#Region "CurrentCellDirtyStateChanged"
    Private Sub dgvShowInfo_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgvShowInfo.CurrentCellDirtyStateChanged
        ' Check-box and custom combo cells stay dirty until they lose focus. Calling EndEdit here
        ' commits the change at once, so CellValueChanged fires as soon as the user ticks or
        ' picks.
        If dgvShowInfo.CurrentCell IsNot Nothing AndAlso (dgvShowInfo.Item(dgvShowInfo.CurrentCell.ColumnIndex, dgvShowInfo.CurrentCell.RowIndex).GetType = GetType(DataGridViewCheckBoxCell) Or dgvShowInfo.Item(dgvShowInfo.CurrentCell.ColumnIndex, dgvShowInfo.CurrentCell.RowIndex).GetType = GetType(clsCustomComboBoxDGVCell)) Then
            dgvShowInfo.EndEdit()
        End If
    End Sub
#End Region

#Region "KeyDown"
    ''' <summary>
    ''' Set only by Space on a button cell; cleared by the next CellClick or CellContentClick
    ''' handler that runs.
    ''' </summary>
    Private spaceHandled As Boolean = False
    Private Sub dgvShowInfo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvShowInfo.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' Marking Delete as handled stops the grid from acting on the key, so rows are not
            ' removed from the keyboard.
            e.Handled = True
            Exit Sub
        End If
        If e.KeyCode = Keys.Enter Then
            If dgvShowInfo.CurrentCell IsNot Nothing AndAlso (dgvShowInfo.CurrentCell.GetType = GetType(DataGridViewButtonCell) Or dgvShowInfo.CurrentCell.GetType = GetType(DataGridViewDisableButtonCell)) Then
                ' Enter on a button cell with a non-empty value is reported as a cell click.
                ' Marking the key handled stops the grid from moving to the next row.
                If dgvShowInfo.CurrentCell.Value <> "" Then
                    RaiseEvent evDgvShowInfoCellClick(sender, New DataGridViewCellEventArgs(dgvShowInfo.CurrentCell.ColumnIndex, dgvShowInfo.CurrentCell.RowIndex))
                End If
            End If
            e.Handled = True
        End If
        If e.KeyCode = Keys.Space Then
            If dgvShowInfo.CurrentCell IsNot Nothing AndAlso (dgvShowInfo.CurrentCell.GetType Is GetType(DataGridViewButtonCell) Or dgvShowInfo.CurrentCell.GetType Is GetType(DataGridViewDisableButtonCell)) Then
                spaceHandled = True
            End If
        End If
    End Sub
#End Region

#Region "Parpadear"
    ''' <summary>
    ''' Swaps the row background between color1 and color2 twice, 100 ms apart, and ends on color2,
    ''' about 400 ms in all. Sleep blocks the calling thread. From a worker thread each colour
    ''' change goes through Invoke; on the UI thread the Refresh in dgvShowInfoRowBackground paints
    ''' each colour before the sleep.
    ''' </summary>
    Public Sub pRowBlink(ByVal rowIndex As Integer, ByVal color1 As Color, ByVal color2 As Color)
        dgvShowInfoRowBackground(rowIndex, color1)
        System.Threading.Thread.Sleep(100)
        dgvShowInfoRowBackground(rowIndex, color2)
        System.Threading.Thread.Sleep(100)
        dgvShowInfoRowBackground(rowIndex, color1)
        System.Threading.Thread.Sleep(100)
        dgvShowInfoRowBackground(rowIndex, color2)
        System.Threading.Thread.Sleep(100)
    End Sub
#End Region

End Class

' Edits a space-separated multi-choice string in a DataGridView cell, using a multi-select list
' box that drops below the cell. The cell splits its Value on spaces to preselect matching items.
' The editing control reports its selection as a space-joined string, and on detach the cell
' rebuilds Value from the selected items. To let the list extend past the grid, both the cell's
' positioning code and the control's creation handler move the control onto the top-level form.
' The control commits or cancels the edit on Return, Escape or leaving focus.
Imports System.Security.Permissions


Public Class clsCustomListBoxDGVColumn
    Inherits DataGridViewColumn

    Public Sub New()
        ' The template's own list stays at the single empty item, so cells the grid makes from it
        ' have only that item unless Items are given another way.
        CellTemplate = New clsCustomListBoxDGVCell()
    End Sub
    ' Gets or sets the cellTemplate to make an instance of ListBox cell, if other cell type is applied then throws an exception
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' This accepts only Nothing, clsCustomListBoxDGVCell, or a type derived from that
            ' cell. Anything else throws.
            If value IsNot Nothing AndAlso Not GetType(clsCustomListBoxDGVCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("Must be a ListBoxCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

Public Class clsCustomListBoxDGVCell
    Inherits DataGridViewTextBoxCell
    ''declarations of our custom members

    Private _elems() As String = {""}
    ''' <summary>
    ''' Caches the grid's editing control in InitializeEditingControl; PositionEditingControl reads
    ''' it for size and placement, so it must be set before the grid positions the control.
    ''' </summary>
    Private editCtl As ListBoxEditingControl

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal elems() As String)
        ' Copies the items so later changes to the caller's array do not reach this cell; an empty
        ' array gives a zero-length list.
        ReDim _elems(elems.Length - 1)
        Array.Copy(elems, 0, _elems, 0, elems.Length)
    End Sub

    ''' <summary>
    ''' The grid copies cells through Clone, and the base copy does not carry these private fields;
    ''' unlike the array constructor, the clone shares the same item array rather than copying it.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim tClone As clsCustomListBoxDGVCell
        tClone = CType(MyBase.Clone(), clsCustomListBoxDGVCell)
        If Not tClone Is Nothing Then
            ' The copy shares the same editing control reference and item list as this cell.
            tClone.editCtl = editCtl
            tClone._elems = _elems
        End If
        Return tClone
    End Function
    ''' <summary>
    ''' Initialises the edit control for the cells in the column.
    ''' </summary>
    ''' <param name="rowIndex">Row containing the cell.</param>
    ''' <param name="initialFormattedValue"></param>
    ''' <param name="dataGridViewCellStyle">Style of the cell grid.</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object,
                        ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ''sets the value of the editing control to the current cell value 
        Dim sSel() As String = Split(Me.Value, " ")
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        editCtl = DirectCast(DataGridView.EditingControl, ListBoxEditingControl)
        editCtl.Font = CustomFont.GetInstance(9, FontStyle.Regular)

        ' The grid reuses one editing control across cells, so its items, size and selection are
        ' rebuilt on every edit.
        editCtl.BorderStyle = BorderStyle.FixedSingle
        editCtl.Items.Clear()
        editCtl.Items.AddRange(_elems)
        ' Sizes the list to show every item with no scrolling, e.g. 4 items at 13 px give 52 px.
        editCtl.Height = editCtl.ItemHeight * _elems.Length
        editCtl.Top = 20
        ' Clears any selection left over from the previous cell that used this control.
        editCtl.ClearSelected()
        If Not (Me.Value Is Nothing) Then
            ' Value "A C " splits to "A", "C" and an empty piece; "A" and "C" are selected, and
            ' the empty piece matches only when the list holds an empty item.
            For Each sel As String In sSel
                If editCtl.Items.Contains(sel) Then editCtl.SetSelected(editCtl.Items.IndexOf(sel), True)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Returns the type of the editing control.
    ''' </summary>
    ''' <value>The <see cref="EditType" /> of the editing control of the cell.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(ListBoxEditingControl)
        End Get
    End Property
    ''' <summary>
    ''' Returns the value type of the cell.
    ''' </summary>
    ''' <value>Value type of the cell. <seealso cref="ValueType" /></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return GetType([String])
        End Get
    End Property


    ''' <summary>
    ''' Returns the default value of the cell.
    ''' </summary>
    ''' <value>Default value as empty string.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return ""
        End Get
    End Property


    Public Overrides Sub DetachEditingControl()
        ' Runs the base detach first, then reads the selection from the grid's current editing
        ' control.
        MyBase.DetachEditingControl()
        Dim dgv As DataGridView = Me.DataGridView

        Dim ctl As ListBoxEditingControl = DirectCast(dgv.EditingControl, ListBoxEditingControl)
        ' With nothing selected, Value keeps its earlier content, so clearing every item does not
        ' empty the cell.
        If (Not ctl Is Nothing) AndAlso (ctl.SelectedItems.Count > 0) Then
            Me.Value = String.Empty
            For Each selItems As Object In ctl.SelectedItems
                ' Builds Value with a trailing space; "A" and "B" selected give "A B ", which the
                ' split in InitializeEditingControl reads back.
                Me.Value = Me.Value + selItems + " "
            Next
            ctl.EditingControlFormattedValue = String.Empty
        End If
    End Sub
    Public Overrides Sub PositionEditingControl(ByVal setLocation As Boolean, ByVal setSize As Boolean, ByVal cellBounds As Rectangle, ByVal cellClip As Rectangle, ByVal cellStyle As DataGridViewCellStyle, _
       ByVal singleVerticalBorderAdded As Boolean, ByVal singleHorizontalBorderAdded As Boolean, ByVal isFirstDisplayedColumn As Boolean, ByVal isFirstDisplayedRow As Boolean)
        'Position the ListBox under the Cell
        Dim tBounds As Rectangle = New Rectangle(New Point(cellBounds.Location.X, cellBounds.Location.Y + cellBounds.Height), New Size(cellBounds.Width, editCtl.ItemHeight * editCtl.Items.Count))
        MyBase.PositionEditingControl(setLocation, setSize, tBounds, tBounds, cellStyle, singleVerticalBorderAdded, singleHorizontalBorderAdded, isFirstDisplayedColumn,
                                      isFirstDisplayedRow)
        If Not editCtl Is Nothing Then
            Dim topForm As Control = Me.DataGridView.TopLevelControl
            If topForm IsNot Nothing AndAlso Not topForm.Equals(editCtl.Parent) Then
                ' Reparenting onto the form lets the list draw over areas outside the grid's
                ' bounds.
                topForm.Controls.Add(editCtl)
                editCtl.BringToFront()
            End If
            ' Converts the point under the cell from grid coordinates to top-level coordinates by
            ' adding each ancestor's Location, e.g. (10,62) in a grid at (5,100) inside a panel at
            ' (0,30) becomes (15,192).
            Dim currentLocation As Point = New Point(cellBounds.Location.X, cellBounds.Location.Y + cellBounds.Height)
            Dim parent As Control = Me.DataGridView
            Do
                currentLocation.Offset(parent.Location)
                parent = parent.Parent
            Loop While Not parent.Equals(Me.DataGridView.TopLevelControl)

            editCtl.Location = currentLocation
        End If
    End Sub

    ''' <summary>
    ''' Paints the cell.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Paint(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer,
                                  ByVal cellState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String,
                                  ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)

    End Sub

End Class

''' <summary>
''' The multi-select list used as the editing control for the cells above; it reports its selection
''' to the grid and ends the edit itself.
''' </summary>
Class ListBoxEditingControl
    Inherits ListBox
    Implements IDataGridViewEditingControl

    Private dataGridViewControl As DataGridView
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer
    Private endEdit As Boolean = False

    Public Sub New()
        MyBase.new()
        ' MultiSimple lets each click toggle an item without modifier keys.
        Me.SelectionMode = SelectionMode.MultiSimple
        Me.BorderStyle = BorderStyle.Fixed3D
    End Sub
    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' Joins selected items with single spaces and no trailing space, e.g. "A B"; an empty
            ' selection gives an empty string.
            Dim returnValue As String = String.Empty
            For i As Integer = 0 To Me.SelectedItems.Count - 1
                returnValue += Me.SelectedItems(i)
                If i < Me.SelectedItems.Count - 1 Then
                    returnValue += " "
                End If
            Next
            Return returnValue
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object _
        Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Dim returnValue As String = String.Empty
        For i As Integer = 0 To Me.SelectedItems.Count - 1
            returnValue += Me.SelectedItems(i)
            If i < Me.SelectedItems.Count - 1 Then
                returnValue += " "
            End If
        Next
        Return returnValue
    End Function

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) _
        Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackColor = dataGridViewCellStyle.BackColor
        Me.BorderStyle = BorderStyle.Fixed3D
    End Sub

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

    Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) _
        As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Masking with KeyCode drops modifiers, so Shift+Up is treated like Up.
        Select Case key And Keys.KeyCode
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.Home, Keys.[End], Keys.PageDown, Keys.PageUp,
                Keys.Enter
                ' These keys stay with the list for moving and selecting; other keys go to the
                ' grid unless it declines them.
                Return True
            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) _
        Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean _
        Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView() As DataGridView _
        Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean _
        Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    Protected Overrides Sub OnSelectedValueChanged(ByVal eventargs As EventArgs)
        valueIsChanged = True
        ' Marking the cell dirty makes the grid treat the change as an edit to commit.
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnSelectedValueChanged(eventargs)
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        'if keys RETURN and ESCAPE
        If keyData = Keys.Return Then
            valueIsChanged = True
            If dataGridViewControl.IsCurrentCellInEditMode And Not endEdit Then
                dataGridViewControl.EndEdit()
            End If
        End If
        If keyData = Keys.Escape Then
            valueIsChanged = True
            If dataGridViewControl.IsCurrentCellInEditMode And Not endEdit Then
                dataGridViewControl.CancelEdit()
            End If
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function
    'If control is added to datagridview, move it to the top level control
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        Dim topParent As Object = Me.TopLevelControl
        ' On creation inside the grid the control moves to the form, so it can hang below the
        ' cell, and gets one extra row of height beyond the cell's sizing.
        If Not topParent Is Nothing AndAlso Not (topParent.Equals(Parent)) Then
            topParent.Controls.Add(Me)
            'move focus from dgv to ListBox
            dataGridViewControl.Controls.Remove(Me)
            Me.BringToFront()
            Me.Height = Me.ItemHeight * (Me.Items.Count + 1)
        End If
    End Sub
    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        'on leaving listBox save selected items
        MyBase.OnLeave(e)
        ' Leaving the list commits the selection through EndEdit, which leads to the cell's
        ' DetachEditingControl.
        If dataGridViewControl.IsCurrentCellInEditMode And Not endEdit Then
            dataGridViewControl.EndEdit()
        End If

        Dim parentCtl As Object = Me.Parent
        If Not parentCtl Is Nothing Then
            ' Removes the control from the form so it does not stay visible once editing ends; the
            ' late-bound call needs Option Strict off.
            parentCtl.controls.remove(Me)
        End If

    End Sub
End Class

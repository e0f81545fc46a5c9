Imports System.ComponentModel
Imports System.Security.Permissions
Imports filteredComboBox

''' <summary>
''' Cells of this column edit through clsFilteredComboBox. CellTemplate is not restricted to one
''' cell type.
''' </summary>
Public Class clsCustomComboBoxDGVColumn
    Inherits DataGridViewColumn

    Public Sub New()
        CellTemplate = New clsCustomComboBoxDGVCell()
    End Sub
End Class

Public Class clsCustomComboBoxDGVCell
    Inherits DataGridViewTextBoxCell
    ''declarations of our custom members
    Private WithEvents ctl As clsFilteredComboBox
    ''' <summary>
    ''' The parameterless constructor leaves one empty entry as the item list.
    ''' </summary>
    Private _elems() As String = {""}
    Private _selectedIndex As Integer = -1

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' defVal is 1-based. For example, with {"A","B","C"} and defVal 2, Value becomes "B" and
    ''' _selectedIndex becomes 1.
    ''' </summary>
    Public Sub New(ByVal elems() As String, Optional ByVal defVal As Integer = 0)
        MyBase.New()
        ' A Nothing list becomes an empty array, so later Length and AddElems calls get an
        ' array.
        If elems Is Nothing Then elems = {}
        _elems = elems
        If defVal > 0 And defVal <= _elems.Length Then
            Me.Value = _elems(defVal - 1)
            _selectedIndex = defVal - 1
        Else
            ' With defVal 0 or out of range, Value stays unset and no index is recorded.
            _selectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Gets or sets the items.
    ''' </summary>
    ''' <value>
    ''' The items.
    ''' </value>
    Public Property Items() As String()
        Get
            Return _elems
        End Get
        Set(ByVal value As String())
            ' The array is kept by reference. Changes show up at the next edit, when
            ' InitializeEditingControl reloads the control.
            _elems = value
        End Set
    End Property

    Public ReadOnly Property DroppedDown() As Boolean
        Get
            If Not ctl Is Nothing Then
                Return ctl.DroppedDown
            Else
                Return False
            End If
        End Get
    End Property

    Public Property SelectedIndex() As Integer
        Get
            Return _selectedIndex
        End Get
        Set(ByVal value As Integer)
            ' This sets only the current editing control, not _selectedIndex. With no control
            ' attached or an index out of range, the exception is swallowed and the getter
            ' keeps the last committed index.
            Try
                ctl.SelectedIndex = value
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Initialises the edit control for the cells in the column.
    ''' </summary>
    ''' <param name="rowIndex">Row containing the cell.</param>
    ''' <param name="initialFormattedValue"></param>
    ''' <param name="dataGridViewCellStyle">Style of the cell grid.</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ''sets the value of the editing control to the current cell value
        Dim sVal As String = Me.Value
        '' call the base class method (Mono's text box cell would put its own text box in place of the combo box)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Me.Style.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        ctl = CType(DataGridView.EditingControl, clsFilteredComboBox)
        ' A handler is added at every edit. DetachEditingControl removes it, so the editing
        ' control the grid reuses does not update cells edited earlier.
        AddHandler ctl.SelectionChangeCommitted, AddressOf hCtlSelectionChangeCommitted
        ctl.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        ctl.FlatStyle = FlatStyle.Flat
        ctl.ApplyCellStyleToEditingControl(dataGridViewCellStyle)

        ' The list is rebuilt from this cell's items on each edit, because the same editing
        ' control serves cells with different lists.
        ctl.ClearElems()
        ctl.AddElems(_elems)
        ctl.refillComboList()
        ctl.pSetInitialText(initialFormattedValue)
        ctl.SelectAll()


    End Sub
    Public Overrides Sub DetachEditingControl()
        Try
            ' The handler is removed before the base detach, so later selections in the reused
            ' control no longer reach this cell.
            RemoveHandler ctl.SelectionChangeCommitted, AddressOf hCtlSelectionChangeCommitted
            MyBase.DetachEditingControl()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub hCtlSelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Not Me.DataGridView Is Nothing Then
                ' A commit happens only while the list is open, that is, on a pick from the
                ' drop-down. Selection changes with the list closed leave the edit open.
                If ctl.DroppedDown Then
                    ' Text is set from the control's formatted value first, so Value and
                    ' _selectedIndex match the picked entry before EndEdit.
                    ctl.Text = ctl.EditingControlFormattedValue
                    Me.Value = ctl.Text
                    _selectedIndex = ctl.SelectedIndex
                    Me.DataGridView.EndEdit()
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the type of the editing control.
    ''' </summary>
    ''' <value>The <see cref="EditType" /> of the editing control of the cell.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(clsFilteredComboBox)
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
            ' New rows start empty, not with the constructor's default element.
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Gets the formatted value of the cell.
    ''' </summary>
    ''' <value>Formatted Value of the ststlye.<see cref="DataGridViewCellStyle.Format" /></value>
    ''' <remarks></remarks>
    Protected Overrides Function GetFormattedValue(ByVal value As [Object], ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter,
            ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object

        Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
    End Function
End Class

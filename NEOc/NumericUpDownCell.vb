Imports System.ComponentModel

''' <summary>
''' Text cell edited through a NumericUpDown. Values are kept within _min.._max and displayed with
''' _dec decimals followed by the unit.
''' </summary>
Public Class NumericUpDownCell : Inherits System.Windows.Forms.DataGridViewTextBoxCell
    Private _min As Decimal
    Private _max As Decimal
    Private _gap As Decimal
    Private _dec As Integer
    Private _default As Decimal
    Private _unit As String
    Private _decformat As String

    Private editCtl As NumericUpDownEditingControl

#Region "members DisplayZeroAs"
    Private _DisplayZeroAs As String = String.Empty
    ''' <summary>
    ''' When not empty, a zero value is displayed as this text, followed by the unit if there is
    ''' one.
    ''' </summary>
    Public Property DisplayZeroAs() As String
        Get
            Return _DisplayZeroAs
        End Get
        Set(ByVal Value As String)
            _DisplayZeroAs = Value
        End Set
    End Property
#End Region

    ' Use the short form of the base class constructor.
    Public Sub New()
        MyBase.New()
        Me.Style.Format = "##"
        _min = 0
        _max = 10
        _gap = 1
        _default = 0
        _dec = 0
        _unit = String.Empty
    End Sub

    ' Use the long form of the constructor to specify properties.
    Public Sub New(ByVal min As Decimal, ByVal max As Decimal,
                   Optional ByVal dec As Integer = 0,
                   Optional ByVal gap As Decimal = 1,
                   Optional ByVal def As Decimal = 0,
                   Optional ByVal unit As String = "")
        MyBase.New()
        ' pSetParams orders the bounds and clamps the default, so the arguments may arrive
        ' unordered.
        pSetParams(min, max, dec, gap, def, unit)
    End Sub

    ' Override the Clone method so that the Minimum, Maximum, and Increment 
    ' properties are copied to the cloned cell type.
    Public Overrides Function Clone() As Object
        ' First call the base class and let it do the cloning.
        Dim dataGridViewCell As NumericUpDownCell = CType(MyBase.Clone(), NumericUpDownCell)

        If dataGridViewCell IsNot Nothing Then
            ' Now you can copy your properties
            dataGridViewCell.editCtl = editCtl
            dataGridViewCell.DisplayZeroAs = DisplayZeroAs
            dataGridViewCell._min = _min
            dataGridViewCell._max = _max
            dataGridViewCell._gap = _gap
            dataGridViewCell._dec = _dec
            dataGridViewCell._default = _default
            dataGridViewCell._unit = _unit
            dataGridViewCell._decformat = _decformat
        End If

        Return dataGridViewCell
    End Function

    ' Override the InitializeEditingControl method so that the Minimum, Maximum, and Increment 
    ' properties are applied to the editing control when editing begins.
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As [Object],
        ByVal dataGridViewCellStyle As DataGridViewCellStyle)

        ' Set the value of the editing control to the current cell value (Mono's text box cell would
        ' put its own text box in place of the numeric editor).
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        'Assign a reference to our edit control
        Me.editCtl = CType(Me.DataGridView.EditingControl, NumericUpDownEditingControl)

        ' Set the minimum, maximum in the numeric edit control.
        editCtl.Minimum = _min
        editCtl.Maximum = _max

        ' Set the Decimal Places in the NDe control
        editCtl.DecimalPlaces = _dec

        ' Set the Increment in the NDe control
        editCtl.Increment = _gap

        ' Set value property of the NDe control.
        If Me.Value Is Nothing Then
            ' An empty cell starts editing at the minimum.
            Me.Value = _min
        End If

        ' The value is clamped before it is assigned. NumericUpDown.Value raises
        ' ArgumentOutOfRangeException outside Minimum..Maximum; with a range of 0 to 10, a stored
        ' 15 becomes 10.
        If Me.Value > _max Then
            Me.Value = _max
        ElseIf Me.Value < _min Then
            Me.Value = _min
        End If
        editCtl.Value = CDec(Me.Value)

        Dim tb As System.Windows.Forms.TextBox = CType(editCtl.Controls(1), System.Windows.Forms.TextBox)
        If tb IsNot Nothing Then
            tb.Text = CStr(editCtl.Value)
        End If

        ' Selecting all the text lets the first keystroke replace the value instead of appending
        ' to it.
        tb.SelectAll()
    End Sub

    ' Override the EditType property so that the type of the editing control hosted 
    ' by the DataGridViewCell can be determined by design and at run time.
    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(NumericUpDownEditingControl)
        End Get
    End Property

    ' Override the ValueType property to specify a value type.
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return GetType(Decimal)
        End Get
    End Property

    ' Use the DefaultNewRowValue property to specify a default value for new rows.
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return _default
        End Get
    End Property

    ''' <summary>
    ''' Builds the display text. Numeric values are clamped, and the clamped value is written back
    ''' to the cell. The Infinito and NaN resource texts are shown as they are, without the unit.
    ''' For example, _dec = 2 with unit "ms" shows 3.5 as "3.50 ms". Any conversion failure displays
    ''' an empty cell.
    ''' </summary>
    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter, ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
        Dim ret As String = String.Empty
        Dim suffix As String = _unit
        Dim bConvert As Boolean = True

        If value Is Nothing Then
            value = String.Empty
        End If

        If value.GetType = GetType(System.String) Then
            If value = My.Resources.StringResources.Infinito _
            Or value = My.Resources.StringResources.NaN Then
                suffix = String.Empty
                bConvert = False
            End If
        End If

        If value.ToString() <> String.Empty Then
            If bConvert Then
                Try
                    If CDec(value) > _max Then
                        value = _max.ToString
                        Me.Value = value
                    End If
                    If CDec(value) < _min Then
                        value = _min.ToString
                        Me.Value = value
                    End If
                    Dim d As Decimal = CDec(value)

                    If DisplayZeroAs <> String.Empty AndAlso d = 0 Then
                        If suffix <> String.Empty Then
                            ret = DisplayZeroAs & " " & suffix
                        Else
                            ret = DisplayZeroAs
                        End If
                    Else
                        ret = d.ToString("0" & _decformat) & " " & suffix
                    End If
                Catch ex As Exception
                    ret = String.Empty
                End Try
            Else
                ret = CStr(value)
            End If
        End If

        Return MyBase.GetFormattedValue(ret, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
    End Function

    Public Sub pSetParams(ByVal min As Decimal, ByVal max As Decimal, Optional ByVal dec As Integer = 0, Optional ByVal gap As Decimal = 1, Optional ByVal def As Decimal = 0, Optional ByVal unit As String = "")
        ' Reversed bounds are swapped, so pSetParams(10, 0) gives a range of 0 to 10.
        If min <= max Then
            _min = min
            _max = max
        Else
            _min = max
            _max = min
        End If
        _dec = dec
        ' Negative decimals count as 0. A positive count builds the format suffix; for example, 2
        ' gives ".00".
        If _dec < 0 Then _dec = 0
        If _dec > 0 Then _decformat = "." & StrDup(_dec, "0") Else _decformat = String.Empty
        _gap = gap
        ' The default for new rows is clamped into the range.
        If def > _max Then
            _default = _max
        ElseIf def < _min Then
            _default = _min
        Else
            _default = def
        End If
        ' An empty unit keeps the unit already set.
        If unit <> String.Empty Then
            _unit = unit
        End If
        Me.Style.Format = _unit

        ' The existing cell value is clamped to the new range.
        If Me.Value > _max Then
            Me.Value = _max
        ElseIf Me.Value < _min Then
            Me.Value = _min
        End If
    End Sub

    Public Overrides Function KeyEntersEditMode(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        Return MyBase.KeyEntersEditMode(e)
    End Function
End Class

''' <summary>
''' NumericUpDown that takes a typed number under Mono. Mono's UpdateEditText leaves ChangingText set when it
''' writes the text already shown (no TextChanged clears it), and the next typed text is then not taken as the
''' user's: Value keeps the old number. Windows clears it each time.
''' </summary>
Public Class clsNumericUpDown : Inherits NumericUpDown
    Protected Overrides Sub UpdateEditText()
        MyBase.UpdateEditText()
        ChangingText = False
    End Sub
End Class

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' The editing control must implement the IDataGridViewEditingControl
' interface.
Class NumericUpDownEditingControl : Inherits clsNumericUpDown : Implements IDataGridViewEditingControl
    Private dataGridViewControl As DataGridView
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    Public Property EditingControlFormattedValue() As Object _
        Implements IDataGridViewEditingControl.EditingControlFormattedValue

        Get
            ' The formatted value is the plain number, without the unit.
            Return Me.Value.ToString()
        End Get
        Set(ByVal value As Object)
            ' Only Decimal values are applied; values of any other type leave the control
            ' unchanged.
            If TypeOf value Is Decimal Then
                Me.Value = Decimal.Parse(CStr(value))
            End If
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object _
        Implements IDataGridViewEditingControl.GetEditingControlFormattedValue

        Return Me.Value.ToString
    End Function

    ' Implements the IDataGridViewEditingControl.ApplyCellStyleToEditingControl
    ' method.
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As _
        DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl

        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackColor = dataGridViewCellStyle.BackColor
    End Sub

    ' Implements the IDataGridViewEditingControl.EditingControlRowIndex property.
    Public Property EditingControlRowIndex() As Integer _
        Implements IDataGridViewEditingControl.EditingControlRowIndex

        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

    ' Implements the IDataGridViewEditingControl
    ' .EditingControlWantsInputKey method.
    Public Function EditingControlWantsInputKey(
        ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) _
        As Boolean Implements _
        IDataGridViewEditingControl.EditingControlWantsInputKey

        ' Let the control handle the keys listed.
        Select Case key And Keys.KeyCode
            ' These keys are always kept by the editor instead of the grid. Any other key goes to
            ' the editor unless the grid asks for it.
            Case Keys.Enter, Keys.Space, Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home, Keys.Left, Keys.Up, Keys.Right, Keys.Down, _
                Keys.D0, Keys.D1

                Return True

            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    ' Implements the IDataGridViewEditingControl.PrepareEditingControlForEdit
    ' method.
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) _
        Implements IDataGridViewEditingControl.PrepareEditingControlForEdit

        ' No preparation needs to be done.
    End Sub

    ' Implements the IDataGridViewEditingControl
    ' .RepositionEditingControlOnValueChange property.
    Public ReadOnly Property RepositionEditingControlOnValueChange() _
        As Boolean Implements _
        IDataGridViewEditingControl.RepositionEditingControlOnValueChange

        Get
            Return False
        End Get
    End Property

    ' Implements the IDataGridViewEditingControl
    ' .EditingControlDataGridView property.
    Public Property EditingControlDataGridView() As DataGridView _
        Implements IDataGridViewEditingControl.EditingControlDataGridView

        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    ' Implements the IDataGridViewEditingControl
    ' .EditingControlValueChanged property.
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

    ' Handles the ValueChanged event of the control.
    Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
        MyBase.OnValueChanged(eventargs)

        ' Only user changes mark the cell dirty. Programmatic assignments, such as the one in
        ' InitializeEditingControl, happen while the control is unfocused.
        If Me.Focused Then
            NotifyDataGridViewOfValueChange()
        End If
    End Sub

    Protected Overrides Sub OnTextBoxTextChanged(ByVal source As Object, ByVal e As EventArgs)
        MyBase.OnTextBoxTextChanged(source, e)
    End Sub

    Protected Overrides Function ProcessKeyEventArgs(ByRef m As Message) As Boolean
        Dim tb As System.Windows.Forms.TextBox = CType(Me.Controls(1), System.Windows.Forms.TextBox)
        If tb IsNot Nothing Then
            'Send to the textbox
            If m.WParam <> CType(32, System.IntPtr) Then
                SendMessage(tb.Handle, m.Msg, m.WParam, m.LParam)
                Return True
            Else
                Return MyBase.ProcessKeyEventArgs(m)
            End If
        End If

        Return MyBase.ProcessKeyEventArgs(m)
    End Function

    ''' <summary>
    ''' Typing changes only the text, which NumericUpDown does not parse into Value until later.
    ''' Each key press therefore marks the cell dirty directly.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        'Actuar a través del mejor mecanismo de edición
        MyBase.OnKeyPress(e)

        'Update value afterwards
        NotifyDataGridViewOfValueChange()
    End Sub

    Private Sub NotifyDataGridViewOfValueChange()
        ' The grid is notified once per edit, until it resets EditingControlValueChanged.
        If Not valueIsChanged Then
            valueIsChanged = True
            Me.dataGridViewControl.NotifyCurrentCellDirty(True)
        End If
    End Sub
End Class

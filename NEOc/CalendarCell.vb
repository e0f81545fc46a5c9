Imports System.ComponentModel
Imports System.Security.Permissions

''' <summary>
''' Custom data grid view Cell.
''' </summary>
''' <remarks></remarks>
Public Class CalendarCell
    Inherits DataGridViewTextBoxCell
    ''declarations of our custom members
    Public Enum CalendarCellFormat
        ''' <summary>
        ''' Normal, Yearly and Monthly show a drop-down calendar. TimeHMS and TimeMS show an
        ''' up-down spinner. InitializeEditingControl maps each member to its display pattern.
        ''' </summary>
        Normal
        Yearly
        Monthly
        TimeHMS
        TimeMS
    End Enum

    Private _format As CalendarCellFormat
    ''' <summary>
    ''' When True, an empty cell starts at the current time. When False, it starts at midnight
    ''' of Date.MinValue.
    ''' </summary>
    Private _defaultValueNow As Boolean = True

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    ''' <remarks>Sets the default format to Normal</remarks>
    Public Sub New()
        ' This constructor leaves _defaultValueNow True, so empty cells start at the current
        ' time.
        _format = CalendarCellFormat.Normal
    End Sub
    ''' <summary>
    ''' Constructor with format used.
    ''' </summary>
    ''' <param name="format">Format used.</param>
    ''' <param name="defaultValueNow">If set to true, default value is set to now date/time</param>
    ''' <remarks>Set the <paramref name="format"/> as calendar cell format </remarks>
    Public Sub New(ByVal format As CalendarCellFormat, Optional defaultValueNow As Boolean = True)
        _format = format
        _defaultValueNow = defaultValueNow
    End Sub

    ''' <summary>
    ''' Initialises the edit control for the cells in the column.
    ''' </summary>
    ''' <param name="rowIndex">Row containing the cell.</param>
    ''' <param name="initialFormattedValue"></param>
    ''' <param name="dataGridViewCellStyle">Style of the cell grid.</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object,
        ByVal dataGridViewCellStyle As DataGridViewCellStyle)

        '' call the base class method
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        ' The grid builds the editing control from EditType, so this cast holds while EditType
        ' returns CalendarEditingControl.
        Dim ctl As CalendarEditingControl = DirectCast(DataGridView.EditingControl, CalendarEditingControl)
        ' apply the calendar settings
        ctl.Format = DateTimePickerFormat.Custom
        ctl.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        Select Case _format
            Case CalendarCellFormat.Normal
                ' The pattern is written into this cell's own Style, so the grid formats the
                ' cell with it as well.
                Me.Style.Format = DateFormat ' "dd MMM yyyy"
                ctl.ShowUpDown = False
            Case CalendarCellFormat.Yearly
                Me.Style.Format = "dd MMMM"
                ctl.ShowUpDown = False
            Case CalendarCellFormat.Monthly
                Me.Style.Format = "dd"
                ctl.ShowUpDown = False
            Case CalendarCellFormat.TimeHMS
                Me.Style.Format = "HH:mm:ss"
                ctl.ShowUpDown = True
            Case CalendarCellFormat.TimeMS
                Me.Style.Format = "mm:ss"
                ctl.ShowUpDown = True
            Case Else
                Me.Style.Format = DateFormat ' "dd MMM yyyy"
                ctl.ShowUpDown = False
        End Select

        ' The picker uses the same pattern as the cell, so the text it hands back parses with
        ' that pattern.
        ctl.CustomFormat = Me.Style.Format
        ''sets the value of the editing control to the current cell value 

        If TypeOf (Me.Value) Is String AndAlso Me.Value = String.Empty Then
            Me.Value = Nothing
        End If
        If Me.Value Is Nothing Then
            ' DefaultNewRowValue is a formatted string when _defaultValueNow is True, but a
            ' Date otherwise.
            Me.Value = DefaultNewRowValue
        End If
        Dim dt As Date
        ' The text must match Style.Format exactly under the current culture. With "HH:mm:ss",
        ' "14:05:09" parses but "14:05" does not. Any mismatch falls back to now, or to
        ' midnight of Date.MinValue.
        If Not Date.TryParseExact(Me.FormattedValue, Me.Style.Format, Nothing, Globalization.DateTimeStyles.None, dt) Then
            If _defaultValueNow Then
                dt = Now
            Else
                dt = New Date(Date.MinValue.Year, Date.MinValue.Month, Date.MinValue.Day, 0, 0, 0, 0)
            End If
        End If

        ' Time formats keep only hour, minute and second and move them onto the picker's
        ' MinDate day. For example, 14:05:09 becomes 14:05:09 on MinDate. This also keeps the
        ' Date.MinValue fallback inside the picker's allowed range.
        If _format = CalendarCellFormat.TimeHMS Or _format = CalendarCellFormat.TimeMS Then
            dt = New Date(ctl.MinDate.Year, ctl.MinDate.Month, ctl.MinDate.Day, dt.Hour, dt.Minute, dt.Second)
        ElseIf dt < ctl.MinDate Then
            dt = ctl.MinDate
        End If

        ' If this differs from the picker's current value, OnValueChanged runs and marks the
        ' cell dirty before the user changes anything.
        ctl.Value = dt


    End Sub
    ''' <summary>
    ''' Returns the type of the editing control.
    ''' </summary>
    ''' <value>The <see cref="EditType" /> of the editing control of the cell.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(CalendarEditingControl)
        End Get
    End Property
    ''' <summary>
    ''' Returns the value type of the cell.
    ''' </summary>
    ''' <value>Value type of the cell. <seealso cref="ValueType" /></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' Values are kept as formatted text, not Date, so stored text depends on the
            ' pattern in force when it was written.
            Return GetType([String])
        End Get
    End Property


    ''' <summary>
    ''' Returns the default value of the cell.
    ''' </summary>
    ''' <value>Default value as <see cref="DateTime"/>.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get

            If _defaultValueNow Then
                ' Callers must accept either type here: a string in the cell's pattern, or a
                ' Date.
                Return Date.Now.ToString(Me.Style.Format)
            Else
                Return New Date(Date.MinValue.Year, Date.MinValue.Month, Date.MinValue.Day, 0, 0, 0, 0)
            End If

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


''' <summary>
''' Custom Editing Control.
''' </summary>
''' <remarks></remarks>
Partial Class CalendarEditingControl
    Inherits DateTimePicker
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' State required by IDataGridViewEditingControl. The grid assigns the grid and row index
    ''' to the control.
    ''' </summary>
    Private dataGridViewControl As DataGridView
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    ''' <remarks>Initializes the format to custom format.</remarks>
    Public Sub New()
        Me.Format = DateTimePickerFormat.Custom
    End Sub

    ''' <summary>
    ''' The custom format of the editing control.
    ''' </summary>
    ''' <value>Formatted value of the editing control.</value>
    ''' <remarks>In case of Exception sets the current DateTime.Now value </remarks>
    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' CustomFormat is the cell's Style.Format, so the grid receives text in the cell's
            ' own pattern.
            Return Me.Value.ToString(CustomFormat)
        End Get
        Set(ByVal value As Object)
            ' Text that does not match CustomFormat exactly, including Nothing or empty text,
            ' yields the current time instead of raising.
            Try
                ' This line causes formatting of the string specified in the 'Format' property of the valueFormat
                'DataGridViewCellStyle of the cell containing this editing control
                Me.Value = Date.ParseExact(CStr(value), CustomFormat, Nothing)
            Catch ' In the AddNewRow state, DateTIme.TryParseExact returns an exception
                Me.Value = DateTime.Now
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Gets the value of the editing control.
    ''' </summary>
    ''' <param name="context">One of the <see cref="DataGridViewDataErrorContexts" /> values.</param>
    ''' <returns>A formatted string representation of the editing control.</returns>
    ''' <remarks></remarks>
    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Me.Value.ToString(CustomFormat)
    End Function

    ''' <summary>
    ''' Gets or sets the index of the editing control.
    ''' </summary>
    ''' <value>The index of the editing control.</value>
    ''' <returns>Integer - Index of the editing control.</returns>
    ''' <remarks></remarks>
    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property


    ''' <summary>
    ''' Determines whether or not the next press of a cursor key, page down,
    ''' or page up should be handled by the datagridview or the editing control
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="dataGridViewWantsInputKey"></param>
    ''' <returns>Boolean value.</returns>
    ''' <remarks></remarks>
    Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Let the DateTimePicker handle the keys listed.
        Select Case key And Keys.KeyCode
            ' These keys move between the picker's fields or open it, so the grid must not use
            ' them for cell navigation. Enter is kept by the picker too.
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.Home, Keys.[End], Keys.PageDown, Keys.PageUp,
                Keys.Enter
                Return True
            Case Else
                ' Any other key goes to the grid only when the grid asks for it.
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    ''' <summary>
    ''' Prepares the currently selected cell for editing.
    ''' </summary>
    ''' <param name="selectAll">The value which shows all the data in cell is selected or not.</param>
    ''' <remarks></remarks>
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' No preparation needs to be done.
    End Sub

    ''' <summary>
    ''' Applies the cell's font and colors to the editing control.
    ''' </summary>
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.CalendarForeColor = dataGridViewCellStyle.ForeColor
        Me.CalendarMonthBackground = dataGridViewCellStyle.BackColor
    End Sub

    ''' <summary>
    ''' Returns the infromation if the editing control's position needs to be changed.
    ''' </summary>
    ''' <returns>Boolean value.</returns>
    ''' <remarks>In case of CustomEditing Control returns always false.</remarks>
    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements _
            IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' A value change never alters the picker's bounds, so the grid need not reposition
            ' it.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Data Grid View that contains the cell.
    ''' </summary>
    ''' <value>DataGridView containing the cell.</value>
    ''' <remarks>The DataGridView that contains the cell. <seealso cref="EditingControlDataGridView"/></remarks>
    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    ''' <summary>
    ''' Once the value of the editing control changes, the value is represented 
    ''' by the EditingControlChanged property and also notifies individual cell that
    ''' the CellValue has been changed.
    ''' </summary>
    ''' <value>Boolean value.</value>
    ''' <remarks>EditingControlValueChanged indicates an individual cell that the value was changed</remarks>
    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    ''' <summary>
    ''' The cursor used when the mouse pointer is over the EditingPanel of the DataGridView.
    ''' </summary>
    ''' <value><see cref="Cursor" /> value.</value>
    ''' <remarks>Since the editing control uses only the parent panel of the DateTimePicker, Cursor should
    ''' be set according to the panel.</remarks>
    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property



    ''' <summary>
    ''' Handles the ValueChanged event of the Control.
    ''' </summary>
    ''' <param name="eventargs">Instance Containing the event data.</param>
    ''' <remarks>Notifies the DataGridView that the contents of the cell have 
    ''' changed. When Value changes, event is fired.</remarks>
    Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
        ' The flag is set before notifying, so the grid sees the control as changed when it
        ' handles the dirty notice.
        valueIsChanged = True
        ' EditingControlDataGridView must already be assigned when the value changes.
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnValueChanged(eventargs)
    End Sub
End Class

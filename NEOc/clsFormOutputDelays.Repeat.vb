' Provides a DataGridView cell that edits decimal values through a NumericUpDown, the editing
' control that cell uses, and a class that hosts a grid form listing output delays. The cell keeps
' its own range, step, decimals, default and unit. When editing starts, it pushes them into the
' grid's editing control, and for display it formats the value with the unit. The editing control
' forwards keystrokes to its inner text box and marks the grid's current cell dirty on user
' changes. clsFormOutputDelays builds a read-only grid, fills it row by row, prunes rows after a
' refresh and opens an editor window with the first four rows.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Public Class NumericUpDownCell
    Inherits DataGridViewTextBoxCell

    '' Configuración de la celda
    Private _min As Decimal
    Private _max As Decimal
    Private _gap As Decimal 'Valor del incremento o decremento
    Private _dec As Integer
    Private _default As Decimal
    Private _unit As String
    Private _decformat As String
    ''' <summary>
    ''' When not empty, a value of exactly 0 is shown as this text, followed by the unit if one is
    ''' set, instead of the number.
    ''' </summary>
    Public Property DisplayZeroAs As String = String.Empty

    '' Valores por defecto
    Public Sub New()
        ' The parameterless constructor leaves _decformat unset, so the value is formatted with
        ' the "0" pattern alone, without decimals.
        Me.Style.Format = "##"
        _min = 0
        _max = 10
        _gap = 1
        _default = 0
        _dec = 0
        _unit = String.Empty
    End Sub

    '' Para pasar parámetros directamente
    Public Sub New(min As Decimal, max As Decimal, Optional dec As Integer = 0, Optional gap As Decimal = 1, Optional def As Decimal = 0, Optional unit As String = "")
        ' The range is normalised here, so passing the bounds in either order gives the same cell.
        pSetParams(min, max, dec, gap, def, unit)
    End Sub

    ''' <summary>
    ''' DataGridView builds new cells by cloning a template, so every configuration field is copied
    ''' by hand. Without this, cloned cells would fall back to the values of the parameterless
    ''' constructor.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim dataGridViewCell = DirectCast(MyBase.Clone(), NumericUpDownCell)
        If dataGridViewCell IsNot Nothing Then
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

    '' Cuando estamos en modo de edición 
    Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)

        ' The grid shares one editing control among all cells of this type, so this cell's range,
        ' decimals and step must be loaded into it each time an edit starts.
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        ''Get the control.
        Me.editCtl = DirectCast(Me.DataGridView.EditingControl, NumericUpDownEditingControl)

        ' Se usan los valores de la columna
        Me.editCtl.Minimum = _min
        Me.editCtl.Maximum = _max
        Me.editCtl.DecimalPlaces = _dec
        Me.editCtl.Increment = _gap

        ' An empty cell starts editing at the minimum rather than at Nothing.
        If Me.Value Is Nothing Then Me.Value = _min

        ' The value is clamped before it is given to the control, because NumericUpDown.Value
        ' rejects values outside Minimum..Maximum. For example, with a range of 0..10, a stored 15
        ' becomes 10.
        If Me.Value > _max Then
            Me.Value = _max
        ElseIf Me.Value < _min Then
            Me.Value = _min
        End If
        Me.editCtl.Value = Me.Value


        ' The code treats Controls(1) of the NumericUpDown as its inner text box. Filling it and
        ' selecting all of its text makes the first typed key replace the whole number.
        Dim textBox = DirectCast(Me.editCtl.Controls(1), TextBox)
        If textBox IsNot Nothing Then
            ' Pone el valor actual de la celda en el box
            textBox.Text = editCtl.Value
        End If

        ' Se selecciona automáticamente todo el texto que contiene el cuadro de texto.
        textBox.SelectAll()

    End Sub

    '' Obtiene el tipo editcontrol de la celda, al querer añadir un nuevo usercontrol
    Public Overrides ReadOnly Property EditType() As Type
        Get
            '' Return the type of the editing contol that NumericUpDownCell uses.
            Return GetType(NumericUpDownEditingControl)
        End Get
    End Property

    '' Obtiene el tipo de dato que contiene nuestra celda
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            '' devuelve el tipo del valor retornador de esta columna

            Return GetType(Decimal)
        End Get
    End Property

    '' Se usa para establecer el 'defaultNewRowValue' de la columna 
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return _default
        End Get
    End Property

    ''' <summary>
    ''' Set each time an edit starts. Clone copies the reference, so a clone points at the same
    ''' control until its own edit begins.
    ''' </summary>
    Private editCtl As NumericUpDownEditingControl

    ''' <summary>
    ''' Builds the display text. Numeric values are clamped to the range, written back to the cell,
    ''' and printed with _dec decimals and the unit. The resource strings for infinity and NaN are
    ''' shown as they are, with no unit. For example, with _dec 2 and unit "ms", a value of 3.5
    ''' shows as "3.50 ms".
    ''' </summary>
    Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle,
                                                   valueTypeConverter As TypeConverter, formattedValueTypeConverter As TypeConverter,
                                                   context As DataGridViewDataErrorContexts) As Object
        ' Formato de la celda en visualización o normal
        Dim strValue = String.Empty
        Dim SalidaRetardoMs = _unit
        Dim blIsNumeric As Boolean = True

        ' Nothing is treated as an empty string, which falls through to an empty display.
        If value Is Nothing Then value = String.Empty

        '' Si no es una cadena (y en este caso valor numérico) , tendrá el valor establecido 'default'
        If (value.[GetType]() = GetType(String)) AndAlso (value = My.Resources.StringResources.Infinito Or value = My.Resources.StringResources.NaN) Then
            '' Si es alguna de las aquí especificadas (Infinito, NaN) se sobreescirbe con esto, sino, sera el valor de la variable
            SalidaRetardoMs = String.Empty 'Se asigna una cadena vacia para poder escribir la viusalizacion correcta
            ' Marks the value as non-numeric, so it is copied to the display as text rather than
            ' converted with CDec.
            blIsNumeric = False

        End If

        ' An empty value skips all formatting and is displayed empty.
        If value.ToString() <> String.Empty Then
            If blIsNumeric Then
                'Puede ser que nunca pase por aqui, pero por si las moscas...
                Try

                    '' Si es mayor que el maximo se pone el maximo
                    If CDec(value) > _max Then
                        ' Clamping here also stores the clamped value back in the cell, so merely
                        ' displaying an out-of-range value changes it.
                        value = _max.ToString()
                        Me.Value = value
                    End If
                    '' Si es menor que el min se pone el min
                    If CDec(value) < _min Then
                        value = _min.ToString()
                        Me.Value = value
                    End If
                    '' Le damos un valor a strValue
                    Dim nValue As Decimal = CDec(value)

                    ' The zero text applies only when DisplayZeroAs is set. Otherwise zero goes
                    ' through the normal numeric format below.
                    If DisplayZeroAs <> String.Empty AndAlso _
                        nValue = 0 Then
                        If SalidaRetardoMs <> String.Empty Then
                            strValue = DisplayZeroAs + " " + SalidaRetardoMs
                        Else
                            strValue = DisplayZeroAs
                        End If
                    Else
                        ' "0" plus _decformat gives patterns such as "0" or "0.00". The unit
                        ' always follows a space, so an empty unit leaves a trailing space.
                        strValue = nValue.ToString("0" & _decformat) & " " & SalidaRetardoMs
                    End If

                Catch ex As Exception

                    ' Any text that CDec cannot convert is displayed as empty rather than raising
                    ' an error.
                    strValue = String.Empty
                End Try
            Else
                ' Only reached for the infinity and NaN resource strings.
                strValue = CStr(value)
            End If

        End If


        ' The base class still applies the cell style's conversion to the text built here.
        Return MyBase.GetFormattedValue(strValue, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
    End Function

    '' Método para pasar una configuración en toda regla
    Public Sub pSetParams(min As Decimal, max As Decimal, Optional dec As Integer = 0, Optional gap As Decimal = 1, Optional def As Decimal = 0, Optional unit As String = "")

        ' Reversed bounds are swapped. For example, min 10 with max 2 gives a range of 2..10.
        If min <= max Then
            _min = min
            _max = max
        Else
            _min = max
            _max = min
        End If
        _dec = dec
        If _dec < 0 Then _dec = 0
        ' Builds the fractional part of the display format from the decimal count. For example, 3
        ' gives ".000" and 0 gives none.
        If _dec > 0 Then _decformat = "." + StrDup(_dec, "0") Else _decformat = String.Empty

        _gap = gap

        ' The default is clamped into the final range, so DefaultNewRowValue never lies outside
        ' it.
        If def > _max Then
            _default = _max
        ElseIf def < _min Then
            _default = _min
        Else
            _default = def
        End If
        ' El enumerador nos los guarda como texto y desde camhio de formato
        If unit <> String.Empty Then _unit = unit
        ' Style.Format is given the unit text. An empty unit argument keeps the unit set earlier.
        Me.Style.Format = _unit

        ' The stored value is re-clamped so a narrowed range takes effect on existing data.
        If Me.Value > _max Then
            Me.Value = _max
        ElseIf Me.Value < _min Then
            Me.Value = _min
        End If
    End Sub


    ''' <summary>
    ''' Keeps the base rules for which keys start editing.
    ''' </summary>
    Public Overrides Function KeyEntersEditMode(ByVal e As KeyEventArgs) As Boolean
        Return MyBase.KeyEntersEditMode(e)
    End Function
End Class    'end class

'''DATAGRIDVIEW a un numeric up down (ver: https://msdn.microsoft.com/en-us/library/7tas5c80(v=vs.110).aspx)
Class NumericUpDownEditingControl
    Inherits NumericUpDown
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' Used by ProcessKeyEventArgs to hand raw key messages straight to the inner text box's window
    ''' handle.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendMessage(hWnd As IntPtr, Msg As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Set by the grid through EditingControlDataGridView. NotifyDataGridViewOfValueChange uses it
    ''' to flag the current cell as dirty.
    ''' </summary>
    Private dataGridViewControl As DataGridView
    ''' <summary>
    ''' Guards against telling the grid more than once per edit. It stays True until the grid sets
    ''' EditingControlValueChanged back to False.
    ''' </summary>
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' The grid reads the edited value back as the invariant text of the decimal.
            Return Me.Value.ToString()
        End Get
        Set(value As Object)
            If TypeOf value Is Decimal Then
                Me.Value = Decimal.Parse(CType(value, String))
            End If
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Me.Value.ToString()
    End Function

    ''' <summary>
    ''' Only font and colours are taken from the cell style, so the control blends in with the cell
    ''' it covers.
    ''' </summary>
    Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackColor = dataGridViewCellStyle.BackColor

    End Sub

    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(value As Integer)
            rowIndexNum = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps Enter, the keys from Space to Down (Space, PageUp, PageDown, End, Home and the four
    ''' arrows), D0 and D1. It also keeps every key the grid itself does not want.
    ''' </summary>
    Public Function EditingControlWantsInputKey(key As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        Return (key And Keys.KeyCode) = Keys.Enter OrElse ((key And Keys.KeyCode) >= Keys.Space AndAlso (key And Keys.KeyCode) <= Keys.Down) OrElse ((key And Keys.KeyCode) >= Keys.D0 AndAlso (key And Keys.KeyCode) <= Keys.D1) OrElse Not dataGridViewWantsInputKey
    End Function

    ''' <summary>
    ''' Text selection is already done at the end of NumericUpDownCell.InitializeEditingControl.
    ''' </summary>
    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit

    End Sub

    ''' <summary>
    ''' The control keeps its size and position when the value changes.
    ''' </summary>
    Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    ''' <summary>
    ''' Only changes made while the control has focus are reported. Changes made while it is
    ''' unfocused do not mark the cell dirty.
    ''' </summary>
    Protected Overrides Sub OnValueChanged(eventargs As EventArgs)
        ' Notify the DataGridView that the contents of the cell has changed.
        MyBase.OnValueChanged(eventargs)
        If Me.Focused Then
            NotifyDataGridViewOfValueChange()
        End If
    End Sub

    Protected Overrides Sub OnTextBoxTextChanged(source As Object, e As EventArgs)

        MyBase.OnTextBoxTextChanged(source, e)

    End Sub

    ' Sends every key except space to the inner textbox.
    Protected Overrides Function ProcessKeyEventArgs(ByRef m As System.Windows.Forms.Message) As Boolean

        ' Cast control content to textbox type
        Dim tb = DirectCast(Me.Controls(1), TextBox)
        If tb IsNot Nothing Then
            ' A space key message goes through normal processing.
            If m.WParam = CType(&H20, IntPtr) Then '' space
                Return MyBase.ProcessKeyEventArgs(m)
            Else
                ' Let the textbox handle the key.
                SendMessage(tb.Handle, m.Msg, m.WParam, m.LParam)
                ' Returning True tells the caller the key was handled, so the base processing does
                ' not act on it again.
                Return True
            End If

        End If

        Return MyBase.ProcessKeyEventArgs(m)

    End Function

    ''' <summary>
    ''' Any key press, even one that leaves the number unchanged, marks the cell dirty.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        ' Notify the DataGridView that the contents of the cell
        ' have changed.
        NotifyDataGridViewOfValueChange()
    End Sub

    Private Sub NotifyDataGridViewOfValueChange()
        If Not valueIsChanged Then
            valueIsChanged = True
            Me.dataGridViewControl.NotifyCurrentCellDirty(True)
        End If
    End Sub
End Class 'NumericUpDownEditingControl

''' <summary>
''' Hosts an embedded grid form that shows one row per output with its ID, name, delay in ms and
''' delay in blocks, plus a filler column. A toolbar button opens the delay editor with the first
''' four rows.
''' </summary>
Public Class clsFormOutputDelays

    Implements IDisposable

    ''' <summary>
    ''' Created in the constructor as a child form (TopLevel False, docked to fill) and shown or
    ''' hidden by pShowList and pHideList.
    ''' </summary>
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate
    Private frmOutputDelaysEditor As clsFormOutputDelaysEditor

    Private _disposed As Boolean = False

    ''' <summary>
    ''' True while fresh data is expected. pShowList and pRaiseStartRefresh set it, and
    ''' pDataRefreshed clears it after pruning rows.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    Private _oldCellVal As Object = Nothing
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object
    ''' <summary>
    ''' Each column is added with CStr of its enum value as its name, so these values are also the
    ''' column indexes used throughout.
    ''' </summary>
    Private Enum COLS
        ID = 0
        NAME = 1
        DELAY_MS = 2
        BLOCKS_24MS = 3
        FILL = 4
    End Enum
    Private _showDeviceKey As String = String.Empty
    Private _showDeviceModel As String = String.Empty
    Private _showDeviceIP As String = String.Empty
    Private btnEditOutputDelays As ToolStripButton

    ''' <summary>
    ''' One slot for each of the first four grid rows, filled by pOpenOutputDelaysEditor and passed
    ''' to the editor.
    ''' </summary>
    Private _ids(3) As String
    Private _names(3) As String
    Private _delays(3) As Byte

    Public Sub New()
        frmDatagrid = Nothing
        frmOutputDelaysEditor = Nothing

        frmDatagrid = New clsFrmDatagridTemplate

        frmDatagrid.TopLevel = False
        frmDatagrid.Dock = DockStyle.Fill
        frmDatagrid.Hide()

        frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.SalidaRetardos
        frmDatagrid.pnlTopBar.Height = 25

        With frmDatagrid.dgvShowInfo

            ' All columns are made read-only below, so values change through the editor window
            ' rather than in place.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing 'don't resize row headers
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .Columns.Add(CStr(COLS.ID), My.Resources.StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .Width = 45
                .FillWeight = 45
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With

            .Columns.Add(CStr(COLS.NAME), My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With

            .Columns.Add(CStr(COLS.DELAY_MS), My.Resources.StringResources.SalidaRetardoMs)
            With .Columns(COLS.DELAY_MS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True

            End With

            .Columns.Add(CStr(COLS.BLOCKS_24MS), My.Resources.StringResources.SalidaRetardoBloques24ms)
            With .Columns(COLS.BLOCKS_24MS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With

            .Columns.Add(CStr(COLS.FILL), String.Empty)  'relleno a la derecha
            With .Columns(COLS.FILL)
                .ReadOnly = True
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            ' The initial sort state is ID ascending. pClearList later replaces it with whatever
            ' the grid is sorted by.
            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = SortOrder.Ascending

        End With

        With frmDatagrid.tsToolBar
            btnEditOutputDelays = New ToolStripButton
            With btnEditOutputDelays
                .Image = My.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .Text = My.Resources.StringResources.SalidaRetardosEditar & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(0, 0, 1, 0)
                .AutoSize = True
                .Height = 22
                ' The button opens the editor through hEditOutputDelays.
                AddHandler .Click, AddressOf hEditOutputDelays
            End With
            .Items.Add(btnEditOutputDelays)

        End With
        frmDatagrid.tsToolBar.Visible = True

        ' Lets pSortCompare order the numeric columns by value instead of by text.
        AddHandler frmDatagrid.evSortCompare, AddressOf pSortCompare

        frmDatagrid.Hide()

    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' no cambie esto
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' protegida----------------------------------------------------
    Protected Overridable Sub Dispose(disposing As Boolean)

        ' Disposal runs once. _disposed is set only on an explicit Dispose call, and only then is
        ' the grid form disposed.
        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True

                frmDatagrid.Dispose()
            End If
        End If

    End Sub


    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function
    ''' <summary>
    ''' Called after a round of pAddListEntry calls. It removes rows whose ID is not a key of idCol.
    ''' A Nothing or empty collection clears the whole list, and nothing happens unless a refresh
    ''' was pending.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)

        If _needDataRefresh Then

            _needDataRefresh = False

            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then

                    With frmDatagrid.dgvShowInfo
                        ' The loop walks backwards so that removing a row does not shift rows
                        ' still to be checked.
                        For i As Integer = .Rows.Count - 1 To 0 Step -1
                            ' The ID goes through CInt and back to text, so a cell holding "01"
                            ' matches the key "1".
                            If .Rows(i).Index >= 0 AndAlso Not idCol.Contains(CInt(.Rows(i).Cells(COLS.ID).Value).ToString) Then
                                .Rows.Remove(.Rows(i))
                            End If
                        Next

                    End With

                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If

        End If

    End Sub
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Updates the row whose ID cell equals id, or appends a new row when none matches, so repeated
    ''' refreshes do not duplicate outputs.
    ''' </summary>
    Public Sub pAddListEntry(id As String, name As String, delay As String, blocks As String)

        With frmDatagrid.dgvShowInfo

            Dim oRow As DataGridViewRow = Nothing

            Dim boNew As Boolean = True
            For Each oRowTmp As DataGridViewRow In .Rows
                If oRowTmp.Cells(COLS.ID).Value = id Then
                    oRow = oRowTmp
                    boNew = False
                    Exit For
                End If
            Next

            If boNew Then
                oRow = New DataGridViewRow

                ' CreateCells gives the new row one cell for each of the grid's columns, matching
                ' the COLS indexes.
                oRow.CreateCells(frmDatagrid.dgvShowInfo)
            End If

            With oRow
                .Cells(COLS.ID).Value = id
                .Cells(COLS.NAME).Value = name
                .Cells(COLS.DELAY_MS).Value = delay
                .Cells(COLS.BLOCKS_24MS).Value = blocks
                .Cells(COLS.FILL).Value = String.Empty

            End With

            If boNew Then frmDatagrid.dgvShowInfo.Rows.Add(oRow)

        End With

    End Sub
    ''' <summary>
    ''' Stores the device key, model and IP that the editor will need, then shows the form and asks
    ''' for a refresh.
    ''' </summary>
    Public Sub pShowList(showDeviceKey As String, showDeviceModel As String, showDeviceIP As String)

        With frmDatagrid.dgvShowInfo

            _showDeviceKey = showDeviceKey
            _showDeviceModel = showDeviceModel
            _showDeviceIP = showDeviceIP

            ' The toolbar, and with it the edit button, is enabled only while the system control
            ' status is active.
            frmDatagrid.tsToolBar.Enabled = General.Sistema.SysStatus.SysCtrlActive

            frmDatagrid.Show()

            pNeedDataRefresh()
            .ClearSelection()
            pRaiseStartRefresh()

        End With

    End Sub
    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()

    End Sub
    Public Sub pClearList()
        With frmDatagrid.dgvShowInfo

            ' The loop removes every row; the grid's current sort
            ' column and order are then kept.
            While .Rows.Count > 0
                .Rows.RemoveAt(.Rows.Count - 1)
            End While

            ' SortedColumn is kept as the sort state after the list is emptied.
            _sortingColumn = .SortedColumn
            _sortDirection = .SortOrder

        End With

    End Sub
    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function
    Public Function fsWhichDevice() As String
        Return _showDeviceKey

    End Function

    ''' <summary>
    ''' Opens the editor with the ID, name and delay of rows 0 to 3. If any of them is missing or
    ''' its delay does not convert to a Byte, the editor is not opened.
    ''' </summary>
    Public Sub pOpenOutputDelaysEditor()

        Try
            For i As Integer = 0 To 3
                _ids(i) = frmDatagrid.dgvShowInfo.Item(COLS.ID, i).Value
                _names(i) = frmDatagrid.dgvShowInfo.Item(COLS.NAME, i).Value
                _delays(i) = frmDatagrid.dgvShowInfo.Item(COLS.DELAY_MS, i).Value
            Next

        Catch ex As Exception

            ' The editor is not created, so a partial set of values is never passed on.
            Exit Sub
        End Try

        frmOutputDelaysEditor = New clsFormOutputDelaysEditor(_showDeviceKey, _ids, _names, _delays, _showDeviceModel, _showDeviceIP)
        frmOutputDelaysEditor.pShow()

    End Sub
    ''' <summary>
    ''' Closes the editor window created by the last pOpenOutputDelaysEditor call.
    ''' </summary>
    Public Sub pCloseOutputDelaysEditor()
        frmOutputDelaysEditor.pWindowClose()
    End Sub

    ' se comunica al clsMain para que llama a la consulta del dataGridView
    Private Sub pRaiseStartRefresh()
        ' Raising a start of refresh always re-arms the pending flag, so the next pDataRefreshed
        ' call prunes rows.
        _needDataRefresh = True
        clsNEOcGUI.raiseOutputDelaysStartRefresh(My.Resources.StringResources.Actualizando)
    End Sub
    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseOutputDelaysStopRefresh()

    End Sub
    ''' <summary>
    ''' Compares the ID, ms and blocks columns as integers, so "10" sorts after "9". The name and
    ''' filler columns are left to the grid's default comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As System.Windows.Forms.DataGridViewSortCompareEventArgs)

        With frmDatagrid.dgvShowInfo
            If e.Column.Index = 0 OrElse e.Column.Index = 2 OrElse e.Column.Index = 3 Then
                ' Rows/columns
                Dim val1 As Integer = .Item(e.Column.Index, e.RowIndex1).Value
                Dim val2 As Integer = .Item(e.Column.Index, e.RowIndex2).Value

                If (val1 > val2) Then
                    e.SortResult = 1
                ElseIf (val2 > val1) Then
                    e.SortResult = -1
                Else
                    e.SortResult = 0
                End If

                ' Handled stops the grid from applying its own text comparison to these columns.
                e.Handled = True
            End If

        End With


    End Sub

    ' BOTON -------------------------
    Private Sub hEditOutputDelays()
        ' Toolbar click handler, which goes straight to the editor.
        pOpenOutputDelaysEditor()
    End Sub

End Class

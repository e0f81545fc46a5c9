' Stand-in for the maker's control library filteredComboBox, which can't be had: a ComboBox
' that shows, while the user types, only the elements containing the typed text, and works as
' the editing control of a DataGridView cell (clsCustomComboBoxDGVCell). Only the members the
' program calls; see README.
Imports System.Windows.Forms

Namespace filteredComboBox

    Public Class clsFilteredComboBox
        Inherits ComboBox
        Implements IDataGridViewEditingControl

        Private _elems As New List(Of String)
        Private _initialText As String = String.Empty
        Private _grid As DataGridView
        Private _rowIndex As Integer
        Private _valueChanged As Boolean = False

        Public Sub New()
            Me.DropDownStyle = ComboBoxStyle.DropDown
        End Sub

        Public Sub ClearElems()
            _elems.Clear()
        End Sub

        Public Sub AddElems(ByVal elems() As String)
            If elems IsNot Nothing Then _elems.AddRange(elems)
        End Sub

        ''' <summary>
        ''' Muestra de nuevo todos los elementos.
        ''' </summary>
        Public Sub refillComboList()
            pFill(_elems)
        End Sub

        ''' <summary>
        ''' Texto con el que empieza la edición; se selecciona el elemento igual, si lo hay.
        ''' </summary>
        Public Sub pSetInitialText(ByVal value As Object)
            _initialText = If(value Is Nothing, String.Empty, value.ToString())
            Dim idx As Integer = Me.Items.IndexOf(_initialText)
            If idx >= 0 Then MyBase.SelectedIndex = idx Else Me.Text = _initialText
            _valueChanged = False
        End Sub

        ''' <summary>
        ''' Índice en la lista completa de elementos, aunque la lista mostrada esté filtrada.
        ''' </summary>
        Public Shadows Property SelectedIndex As Integer
            Get
                If MyBase.SelectedIndex < 0 Then Return -1
                Return _elems.IndexOf(CStr(MyBase.SelectedItem))
            End Get
            Set(value As Integer)
                If Me.Items.Count <> _elems.Count Then refillComboList()
                MyBase.SelectedIndex = value
            End Set
        End Property

        Private Sub pFill(ByVal elems As IEnumerable(Of String))
            Me.BeginUpdate()
            Me.Items.Clear()
            For Each s As String In elems
                Me.Items.Add(s)
            Next
            Me.EndUpdate()
        End Sub

        ''' <summary>
        ''' Filtra la lista con el texto escrito (sin distinguir mayúsculas) y la despliega.
        ''' </summary>
        Protected Overrides Sub OnTextUpdate(ByVal e As EventArgs)
            Dim txt As String = Me.Text
            Dim caret As Integer = Me.SelectionStart
            pFill(_elems.Where(Function(s) s IsNot Nothing AndAlso s.IndexOf(txt, StringComparison.CurrentCultureIgnoreCase) >= 0))
            Me.Text = txt
            Me.SelectionStart = caret
            Me.DroppedDown = Me.Items.Count > 0 AndAlso txt.Length > 0
            Cursor.Current = Cursors.Default
            pNotifyChange()
            MyBase.OnTextUpdate(e)
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            pNotifyChange()
            MyBase.OnSelectedIndexChanged(e)
        End Sub

        Private Sub pNotifyChange()
            _valueChanged = True
            If _grid IsNot Nothing Then _grid.NotifyCurrentCellDirty(True)
        End Sub

#Region "IDataGridViewEditingControl"

        ''' <summary>
        ''' Siempre un elemento de la lista: el elegido, el igual al texto, el primero que lo
        ''' contiene o, si ninguno, el texto inicial.
        ''' </summary>
        Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                If MyBase.SelectedIndex >= 0 Then Return CStr(MyBase.SelectedItem)
                Dim txt As String = Me.Text
                Dim found As String = _elems.Find(Function(s) String.Equals(s, txt, StringComparison.CurrentCultureIgnoreCase))
                If found Is Nothing AndAlso txt <> String.Empty Then found = _elems.Find(Function(s) s IsNot Nothing AndAlso s.IndexOf(txt, StringComparison.CurrentCultureIgnoreCase) >= 0)
                Return If(found, _initialText)
            End Get
            Set(value As Object)
                pSetInitialText(value)
            End Set
        End Property

        Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
            Return Me.EditingControlFormattedValue
        End Function

        Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            Me.Font = dataGridViewCellStyle.Font
            Me.ForeColor = dataGridViewCellStyle.ForeColor
            Me.BackColor = Drawing.Color.FromArgb(255, dataGridViewCellStyle.BackColor)
        End Sub

        Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
            Get
                Return _grid
            End Get
            Set(value As DataGridView)
                _grid = value
            End Set
        End Property

        Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
            Get
                Return _rowIndex
            End Get
            Set(value As Integer)
                _rowIndex = value
            End Set
        End Property

        Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
            Get
                Return _valueChanged
            End Get
            Set(value As Boolean)
                _valueChanged = value
            End Set
        End Property

        Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return MyBase.Cursor
            End Get
        End Property

        Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' El control se queda las teclas de edición y, con la lista desplegada, las de moverse
        ''' por ella.
        ''' </summary>
        Public Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
            Select Case keyData And Keys.KeyCode
                Case Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.Delete, Keys.Back
                    Return True
                Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Enter
                    Return Me.DroppedDown
                Case Else
                    Return Not dataGridViewWantsInputKey
            End Select
        End Function

        Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
            If selectAll Then Me.SelectAll()
        End Sub

#End Region

    End Class

End Namespace

' Provides four WinForms control subclasses: a label clipped to a rounded rectangle, a list box
' that paints its own background and raises DrawItem for each visible item, a tool strip item that
' hosts a NumericUpDown and re-raises its value changes, and a double-buffered flow layout panel.
' The classes share no state. Each one sets its styles in its constructor and does its work in
' overridden or handled paint, resize, handle and event hooks.
Imports System.ComponentModel
Imports System.Windows.Forms.Design

''' <summary>
''' CUSTOM LABEL
''' </summary>
Public Class CustomLabel
    Inherits Label

    ''' <summary>
    ''' The border settings below only store the value and request a repaint when it actually
    ''' changes, so assigning the current value does nothing.
    ''' </summary>
    <Category("Custom Label")>
    Public Property BorderSize As Integer
        Get
            Return _borderSize
        End Get
        Set(ByVal value As Integer)
            If value <> _borderSize Then
                _borderSize = value
                Invalidate()
            End If
        End Set
    End Property

    <Category("Custom Label")>
    Public Property BorderRadius As Integer
        Get
            Return _borderRadius
        End Get
        Set(value As Integer)
            _borderRadius = value
            If value > Height / 2 Then value = CInt(Height / 2)
            If value > Width / 2 Then value = CInt(Width / 2)
            _borderRadiusFinal = value
            pSetRoundRegion()
            Invalidate()
        End Set
    End Property

    <Category("Custom Label")>
    Public Property BorderColor As Color
        Get
            Return _borderColor
        End Get
        Set(ByVal value As Color)
            If value <> _borderColor Then
                _borderColor = value
                Invalidate()
            End If
        End Set
    End Property

    <Category("Custom Label")>
    Public Property BorderStyleSet As BorderStyle
        Get
            Return _borderStyle
        End Get
        Set(ByVal value As BorderStyle)
            If value <> _borderStyle Then
                _borderStyle = value
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' BackgroundColor and TextColor are aliases for BackColor and ForeColor, so changes made
    ''' through the base properties show up here as well.
    ''' </summary>
    <Category("Custom Label")>
    Public Property BackgroundColor As Color
        Get
            Return BackColor
        End Get
        Set(ByVal value As Color)
            If value <> BackColor Then
                BackColor = value
                Invalidate()
            End If
        End Set
    End Property

    <Category("Custom Label")>
    Public Property TextColor As Color
        Get
            Return ForeColor
        End Get
        Set(ByVal value As Color)
            If value <> ForeColor Then
                ForeColor = value
                Invalidate()
            End If
        End Set
    End Property

    <Category("Custom Label")>
    Public Property CustomText As String
        Get
            Return _customText
        End Get
        Set(value As String)
            If value <> _customText Then
                _customText = value
                Text = value
            End If
        End Set
    End Property

    Public Sub New()
        DoubleBuffered = True
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.Selectable, False)
        FlatStyle = FlatStyle.Flat
        BorderStyle = BorderStyle.None

        Size = New Size(150, 40)
        BackColor = Color.LightGray
        ForeColor = Color.Black

        ' Resizing must rebuild the region, because both the clamped radius and the region
        ' rectangle depend on the current size.
        AddHandler Resize, AddressOf Label_Resize

        CustomText = Name
    End Sub

    ''' <summary>
    ''' Reassigning the stored raw radius runs the clamp again against the new size. A radius that
    ''' was shrunk on a small label therefore grows back when the label is enlarged.
    ''' </summary>
    Private Sub Label_Resize()
        BorderRadius = _borderRadius
        pSetRoundRegion()
    End Sub

    ''' <summary>
    ''' Builds a native rounded-rectangle region from the client area and the clamped radius, and
    ''' copies it into a managed Region. The native handle is freed in Finally, even if the copy
    ''' fails. If anything throws, a plain rectangular region is used instead. The previous Region
    ''' is disposed only after the new one is assigned, and only when it is a different object.
    ''' </summary>
    Private Sub pSetRoundRegion()
        Dim oldRegion As Region = Region
        Try
            ' Width and height are widened by one pixel because GDI region bounds exclude the
            ' right and bottom edges.
            Dim hRgn As IntPtr = CreateRoundRectRgn(0, 0, ClientRectangle.Width + 1, ClientRectangle.Height + 1, _borderRadiusFinal, _borderRadiusFinal)
            Try
                Region = Region.FromHrgn(hRgn)
            Finally
                DeleteObject(hRgn)
            End Try
        Catch ex As Exception
            Region = New Region(ClientRectangle)
        End Try
        If oldRegion IsNot Nothing AndAlso oldRegion IsNot Region Then oldRegion.Dispose()
    End Sub

    <Runtime.InteropServices.DllImport("Gdi32.dll")>
    Private Shared Function CreateRoundRectRgn(
    ByVal nLeftRect As Integer,
    ByVal nTopRect As Integer,
    ByVal nRightRect As Integer,
    ByVal nBottomRect As Integer,
    ByVal nWidthEllipse As Integer,
    ByVal nHeightEllipse As Integer
) As IntPtr
    End Function

    <Runtime.InteropServices.DllImport("Gdi32.dll")>
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    Private _borderSize As Integer = 0
    Private _borderRadius As Integer = 5
    Private _borderRadiusFinal As Integer = 5
    Private _borderColor As Color = Color.Black
    Private _customText As String = String.Empty
    Private _borderStyle As BorderStyle = Windows.Forms.BorderStyle.None
End Class

''' <summary>
''' Flicker Free List Box
''' </summary>
Friend Class FlickerFreeListBox
    Inherits ListBox

    Public Sub New()
        MyBase.New()
        ' UserPaint routes all painting through OnPaint, and OwnerDrawFixed makes OnDrawItem raise
        ' DrawItem, so item appearance comes from DrawItem handlers.
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        DrawMode = DrawMode.OwnerDrawFixed
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' The clip area is filled with BackColor first, so space without items is cleared,
        ' including when the list is empty.
        Dim r As Region = New Region(e.ClipRectangle)
        Using backBrush As New SolidBrush(BackColor)
            e.Graphics.FillRegion(backBrush, r)
        End Using

        If Items.Count > 0 Then
            For i As Integer = 0 To Items.Count - 1
                Dim itemRectangle As Rectangle = GetItemRectangle(i)
                ' Only items that intersect the invalidated area are redrawn. An item is drawn as
                ' Selected when its index is selected under any of the three selecting modes, so
                ' with SelectionMode None every item is drawn Default.
                If e.ClipRectangle.IntersectsWith(itemRectangle) Then
                    If (SelectionMode = SelectionMode.One AndAlso SelectedIndex = i) OrElse (SelectionMode = SelectionMode.MultiSimple AndAlso SelectedIndices.Contains(i)) OrElse (SelectionMode = SelectionMode.MultiExtended AndAlso SelectedIndices.Contains(i)) Then
                        OnDrawItem(New DrawItemEventArgs(e.Graphics, Font, itemRectangle, i, DrawItemState.Selected, ForeColor, BackColor))
                    Else
                        OnDrawItem(New DrawItemEventArgs(e.Graphics, Font, itemRectangle, i, DrawItemState.Default, ForeColor, BackColor))
                    End If
                    r.Complement(itemRectangle)
                End If
            Next
        End If

        r.Dispose()
        MyBase.OnPaint(e)
    End Sub
End Class

''' <summary>
''' Valor decimal
''' </summary>
<ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.ToolStrip)>
Public Class ToolStripNumericUpDown
    Inherits ToolStripControlHost

    Public Sub New()
        MyBase.New(New NumericUpDown)
    End Sub

    ''' <summary>
    ''' Forwards the inner NumericUpDown's ValueChanged event; the handler attached here is the same
    ''' one removed in OnUnsubscribeControlEvents.
    ''' </summary>
    Protected Overrides Sub OnSubscribeControlEvents(ByVal control As Control)
        MyBase.OnSubscribeControlEvents(control)
        AddHandler CType(control, NumericUpDown).ValueChanged, AddressOf OnValueChanged
    End Sub

    Protected Overrides Sub OnUnsubscribeControlEvents(ByVal control As Control)
        MyBase.OnUnsubscribeControlEvents(control)
        RemoveHandler CType(control, NumericUpDown).ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Event ValueChanged As EventHandler
    Public ReadOnly Property NumericUpDownControl() As Control
        Get
            Return TryCast(Control, NumericUpDown)
        End Get
    End Property

    ''' <summary>
    ''' Re-raises the inner event with this host as sender, so handlers receive the tool strip item
    ''' rather than the NumericUpDown.
    ''' </summary>
    Public Sub OnValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub
End Class

Public Class clsDoubleBufferedFlowLayoutPanel
    Inherits FlowLayoutPanel
    Private Const TVM_SETEXTENDEDSTYLE As Integer = 4396
    Private Const TVM_GETEXTENDEDSTYLE As Integer = 4397
    Private Const TVS_EX_DOUBLEBUFFER As Integer = 4

    <Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
    End Function

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        UpdateStyles()
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        ' Sends the extended-style message to the panel's own window with the same flag as both
        ' mask and value, which selects only that bit and turns it on. The base handler runs
        ' afterwards.
        SendMessage(Handle, TVM_SETEXTENDEDSTYLE, CType(TVS_EX_DOUBLEBUFFER, IntPtr), CType(TVS_EX_DOUBLEBUFFER, IntPtr))
        MyBase.OnHandleCreated(e)
    End Sub
End Class

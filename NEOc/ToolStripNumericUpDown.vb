Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports System.Drawing.Imaging

''' <summary>
''' Control ToolStripNumericUpDown: Control para incorporar numericUpDown a barra de herramientas 
''' </summary>
<ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.ToolStrip)> _
Public Class ToolStripNumericUpDown
    Inherits ToolStripControlHost

    ''' <summary>
    ''' Wraps a NumericUpDown so it can sit on a ToolStrip.
    ''' </summary>
    Public Sub New()
        MyBase.New(New NumericUpDown())
        ' Disposed with its tool strip. Mono's finalizer would dispose the hosted control once the
        ' display is gone, and throw.
        GC.SuppressFinalize(Me)

    End Sub

    Protected Overrides Sub OnSubscribeControlEvents(ByVal control As Control)
        MyBase.OnSubscribeControlEvents(control)
        ' Forwards the hosted control's ValueChanged as this item's event, with the item as
        ' sender. Unsubscribe removes the same handler.
        AddHandler DirectCast(control, NumericUpDown).ValueChanged, AddressOf OnValueChanged

    End Sub

    Protected Overrides Sub OnUnsubscribeControlEvents(ByVal control As Control)
        MyBase.OnUnsubscribeControlEvents(control)
        RemoveHandler DirectCast(control, NumericUpDown).ValueChanged, AddressOf OnValueChanged

    End Sub

    Public Event ValueChanged As EventHandler

    ''' <summary>
    ''' Returns Nothing if the hosted control is not a NumericUpDown.
    ''' </summary>
    Public ReadOnly Property NumericUpDownControl() As Control
        Get
            Return TryCast(Me.Control, NumericUpDown)
        End Get
    End Property

    Public Sub OnValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub

End Class

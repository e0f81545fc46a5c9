Imports System.Windows.Forms.Design

''' <summary>
''' Control ToolStripCheckBox: Control para incorporar un CheckBox a barra de herramientas
''' (mismo esquema que ToolStripNumericUpDown).
''' </summary>
<ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.ToolStrip)> _
Public Class ToolStripCheckBox
    Inherits ToolStripControlHost

    Public Sub New()
        MyBase.New(New CheckBox())
        DirectCast(Me.Control, CheckBox).BackColor = Color.Transparent
        ' Disposed with its tool strip. Mono's finalizer would dispose the hosted control once the
        ' display is gone, and throw.
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub OnSubscribeControlEvents(ByVal control As Control)
        MyBase.OnSubscribeControlEvents(control)
        AddHandler DirectCast(control, CheckBox).CheckedChanged, AddressOf OnCheckedChanged
    End Sub

    Protected Overrides Sub OnUnsubscribeControlEvents(ByVal control As Control)
        MyBase.OnUnsubscribeControlEvents(control)
        RemoveHandler DirectCast(control, CheckBox).CheckedChanged, AddressOf OnCheckedChanged
    End Sub

    Public Event CheckedChanged As EventHandler

    Public ReadOnly Property CheckBoxControl() As CheckBox
        Get
            Return DirectCast(Me.Control, CheckBox)
        End Get
    End Property

    Public Property Checked As Boolean
        Get
            Return CheckBoxControl.Checked
        End Get
        Set(value As Boolean)
            CheckBoxControl.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' La imagen se muestra en el CheckBox, a la izquierda del texto.
    ''' </summary>
    Public Shadows Property Image As Image
        Get
            Return CheckBoxControl.Image
        End Get
        Set(value As Image)
            CheckBoxControl.Image = value
            CheckBoxControl.ImageAlign = ContentAlignment.MiddleLeft
            CheckBoxControl.TextImageRelation = TextImageRelation.ImageBeforeText
        End Set
    End Property

    Public Sub OnCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent CheckedChanged(Me, e)
    End Sub

End Class

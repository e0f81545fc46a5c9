<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsFrmTreeVAS
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tvVAS = New NEOc.clsDoubleBufferedTreeView()
        Me.SuspendLayout()
        '
        'tvVAS
        '
        Me.tvVAS.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvVAS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvVAS.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.tvVAS.Location = New System.Drawing.Point(0, 0)
        Me.tvVAS.Name = "tvVAS"
        Me.tvVAS.Size = New System.Drawing.Size(292, 273)
        Me.tvVAS.TabIndex = 2
        '
        'clsFrmTreeVAS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.tvVAS)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "clsFrmTreeVAS"
        Me.Text = "frmVASTree"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tvVAS As NEOc.clsDoubleBufferedTreeView

End Class

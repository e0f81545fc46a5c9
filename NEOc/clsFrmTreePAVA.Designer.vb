<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsFrmTreePAVA
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tvPAVA = New NEOc.clsDoubleBufferedTreeView
        Me.SuspendLayout()
        '
        'tvPAVA
        '
        Me.tvPAVA.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvPAVA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvPAVA.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.tvPAVA.Location = New System.Drawing.Point(0, 0)
        Me.tvPAVA.Name = "tvPAVA"
        Me.tvPAVA.Size = New System.Drawing.Size(292, 273)
        Me.tvPAVA.TabIndex = 2
        '
        'clsFrmTreePAVA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.tvPAVA)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "clsFrmTreePAVA"
        Me.Text = "frmPAVATree"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tvPAVA As clsDoubleBufferedTreeView
End Class

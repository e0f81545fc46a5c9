Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class clsFrmTreePAS
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tvPAS = New clsDoubleBufferedTreeView()
        Me.SuspendLayout()
        '
        'tvPAS
        '
        Me.tvPAS.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvPAS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvPAS.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.tvPAS.Location = New System.Drawing.Point(0, 0)
        Me.tvPAS.Name = "tvPAS"
        Me.tvPAS.Size = New System.Drawing.Size(292, 273)
        Me.tvPAS.TabIndex = 0
        '
        'clsFrmTreePAS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.tvPAS)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "clsFrmTreePAS"
        Me.Text = "frmPASTree"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tvPAS As clsDoubleBufferedTreeView
End Class

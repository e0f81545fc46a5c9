<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsFrmTreeEquipment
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
        Me.tvEquipment = New NEOc.clsDoubleBufferedTreeView()
        Me.SuspendLayout()
        '
        'tvEquipment
        '
        Me.tvEquipment.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvEquipment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvEquipment.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.tvEquipment.Location = New System.Drawing.Point(0, 0)
        Me.tvEquipment.Name = "tvEquipment"
        Me.tvEquipment.Size = New System.Drawing.Size(292, 273)
        Me.tvEquipment.TabIndex = 0
        '
        'clsFrmTreeEquipment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.tvEquipment)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "clsFrmTreeEquipment"
        Me.Text = "frmEquipmentTree"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tvEquipment As clsDoubleBufferedTreeView
End Class

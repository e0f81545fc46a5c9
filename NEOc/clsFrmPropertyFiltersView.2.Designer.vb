<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class clsFrmPropertyFiltersView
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tvFilters = New NEOc.clsDoubleBufferedTreeView()
        Me.SuspendLayout()
        '
        'tvFilters
        '
        Me.tvFilters.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvFilters.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.tvFilters.Location = New System.Drawing.Point(0, 0)
        Me.tvFilters.Name = "tvFilters"
        Me.tvFilters.ShowPlusMinus = False
        Me.tvFilters.Size = New System.Drawing.Size(546, 540)
        Me.tvFilters.TabIndex = 0
        '
        'clsFrmPropertyFiltersView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(546, 540)
        Me.Controls.Add(Me.tvFilters)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "clsFrmPropertyFiltersView"
        Me.Text = "frmPropertyFilter"
        Me.ResumeLayout(False)

    End Sub
End Class

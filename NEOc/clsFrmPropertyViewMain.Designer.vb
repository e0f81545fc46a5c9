<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsFrmPropertyViewMain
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
        Me.scProperties = New System.Windows.Forms.SplitContainer()
        CType(Me.scProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'scProperties
        '
        Me.scProperties.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.scProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scProperties.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scProperties.Location = New System.Drawing.Point(0, 0)
        Me.scProperties.Name = "scProperties"
        '
        'scProperties.Panel1
        '
        Me.scProperties.Panel1.BackColor = System.Drawing.Color.White
        Me.scProperties.Panel1MinSize = 200
        '
        'scProperties.Panel2
        '
        Me.scProperties.Panel2.BackColor = System.Drawing.Color.White
        Me.scProperties.Size = New System.Drawing.Size(548, 471)
        Me.scProperties.SplitterDistance = 200
        Me.scProperties.TabIndex = 0
        '
        'clsFrmPropertyViewMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(548, 471)
        Me.Controls.Add(Me.scProperties)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "clsFrmPropertyViewMain"
        Me.Text = "frmPropertyViewMain"
        CType(Me.scProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scProperties.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents scProperties As System.Windows.Forms.SplitContainer
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFlexnetVlanEditor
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblFlexnetVlanConfig = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.rbtAplicarDispositivo = New System.Windows.Forms.RadioButton()
        Me.nudVlanAudio = New clsNumericUpDown()
        Me.nudVlanDatos = New clsNumericUpDown()
        Me.rbtAplicarSistema = New System.Windows.Forms.RadioButton()
        Me.lblVlanAudio = New System.Windows.Forms.Label()
        Me.lblVlanDatos = New System.Windows.Forms.Label()
        Me.btnDefaultValues = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.nudVlanAudio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVlanDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblFlexnetVlanConfig)
        Me.Panel1.Location = New System.Drawing.Point(10, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(239, 39)
        Me.Panel1.TabIndex = 22
        '
        'lblFlexnetVlanConfig
        '
        Me.lblFlexnetVlanConfig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFlexnetVlanConfig.Location = New System.Drawing.Point(3, 8)
        Me.lblFlexnetVlanConfig.Name = "lblFlexnetVlanConfig"
        Me.lblFlexnetVlanConfig.Size = New System.Drawing.Size(234, 20)
        Me.lblFlexnetVlanConfig.TabIndex = 17
        Me.lblFlexnetVlanConfig.Text = "lblFlexnetVlanConfig"
        Me.lblFlexnetVlanConfig.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnDefaultValues)
        Me.Panel2.Controls.Add(Me.rbtAplicarDispositivo)
        Me.Panel2.Controls.Add(Me.nudVlanAudio)
        Me.Panel2.Controls.Add(Me.nudVlanDatos)
        Me.Panel2.Controls.Add(Me.rbtAplicarSistema)
        Me.Panel2.Controls.Add(Me.lblVlanAudio)
        Me.Panel2.Controls.Add(Me.lblVlanDatos)
        Me.Panel2.Location = New System.Drawing.Point(10, 51)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(239, 242)
        Me.Panel2.TabIndex = 23
        '
        'rbtAplicarDispositivo
        '
        Me.rbtAplicarDispositivo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbtAplicarDispositivo.AutoSize = True
        Me.rbtAplicarDispositivo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbtAplicarDispositivo.Location = New System.Drawing.Point(26, 205)
        Me.rbtAplicarDispositivo.Name = "rbtAplicarDispositivo"
        Me.rbtAplicarDispositivo.Size = New System.Drawing.Size(87, 17)
        Me.rbtAplicarDispositivo.TabIndex = 24
        Me.rbtAplicarDispositivo.TabStop = True
        Me.rbtAplicarDispositivo.Text = "rbtDispositivo"
        Me.rbtAplicarDispositivo.UseVisualStyleBackColor = True
        '
        'nudVlanAudio
        '
        Me.nudVlanAudio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudVlanAudio.Location = New System.Drawing.Point(70, 89)
        Me.nudVlanAudio.Name = "nudVlanAudio"
        Me.nudVlanAudio.Size = New System.Drawing.Size(96, 20)
        Me.nudVlanAudio.TabIndex = 2
        '
        'nudVlanDatos
        '
        Me.nudVlanDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudVlanDatos.Location = New System.Drawing.Point(70, 34)
        Me.nudVlanDatos.Name = "nudVlanDatos"
        Me.nudVlanDatos.Size = New System.Drawing.Size(96, 20)
        Me.nudVlanDatos.TabIndex = 1
        '
        'rbtAplicarSistema
        '
        Me.rbtAplicarSistema.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbtAplicarSistema.AutoSize = True
        Me.rbtAplicarSistema.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbtAplicarSistema.Location = New System.Drawing.Point(26, 172)
        Me.rbtAplicarSistema.Name = "rbtAplicarSistema"
        Me.rbtAplicarSistema.Size = New System.Drawing.Size(73, 17)
        Me.rbtAplicarSistema.TabIndex = 4
        Me.rbtAplicarSistema.TabStop = True
        Me.rbtAplicarSistema.Text = "rbtSistema"
        Me.rbtAplicarSistema.UseVisualStyleBackColor = True
        '
        'lblVlanAudio
        '
        Me.lblVlanAudio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVlanAudio.Location = New System.Drawing.Point(23, 66)
        Me.lblVlanAudio.Name = "lblVlanAudio"
        Me.lblVlanAudio.Size = New System.Drawing.Size(190, 20)
        Me.lblVlanAudio.TabIndex = 20
        Me.lblVlanAudio.Text = "lblVlanAudio"
        Me.lblVlanAudio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblVlanDatos
        '
        Me.lblVlanDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVlanDatos.Location = New System.Drawing.Point(23, 11)
        Me.lblVlanDatos.Name = "lblVlanDatos"
        Me.lblVlanDatos.Size = New System.Drawing.Size(190, 20)
        Me.lblVlanDatos.TabIndex = 18
        Me.lblVlanDatos.Text = "lblVlanDatos"
        Me.lblVlanDatos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnDefaultValues
        '
        Me.btnDefaultValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDefaultValues.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDefaultValues.Font = New System.Drawing.Font("Century Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDefaultValues.Location = New System.Drawing.Point(34, 127)
        Me.btnDefaultValues.Name = "btnDefaultValues"
        Me.btnDefaultValues.Size = New System.Drawing.Size(168, 23)
        Me.btnDefaultValues.TabIndex = 3
        Me.btnDefaultValues.Text = "btnDefaultValues"
        Me.btnDefaultValues.UseVisualStyleBackColor = True
        '
        'frmFlexnetVlanEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(260, 300)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmFlexnetVlanEditor"
        Me.Text = "frmMasterBackUpEditor"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.nudVlanAudio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVlanDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblFlexnetVlanConfig As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents lblVlanAudio As Label
    Friend WithEvents lblVlanDatos As Label
    Friend WithEvents rbtAplicarDispositivo As RadioButton
    Friend WithEvents nudVlanAudio As NumericUpDown
    Friend WithEvents nudVlanDatos As NumericUpDown
    Friend WithEvents rbtAplicarSistema As RadioButton
    Friend WithEvents btnDefaultValues As Button
End Class

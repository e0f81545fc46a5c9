<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOutputDelaysEditor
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
        Me.nudDelay1 = New clsNumericUpDown()
        Me.lblOutputDelay1 = New System.Windows.Forms.Label()
        Me.lblBlocks1 = New System.Windows.Forms.Label()
        Me.lblBlocks2 = New System.Windows.Forms.Label()
        Me.lblOutputDelay2 = New System.Windows.Forms.Label()
        Me.nudDelay2 = New clsNumericUpDown()
        Me.lblBlocks3 = New System.Windows.Forms.Label()
        Me.lblOutputDelay3 = New System.Windows.Forms.Label()
        Me.nudDelay3 = New clsNumericUpDown()
        Me.lblBlocks4 = New System.Windows.Forms.Label()
        Me.lblOutputDelay4 = New System.Windows.Forms.Label()
        Me.nudDelay4 = New clsNumericUpDown()
        Me.lblTotalMs = New System.Windows.Forms.Label()
        Me.lblTotalBlocks = New System.Windows.Forms.Label()
        Me.lblOutputDelays = New System.Windows.Forms.Label()
        Me.lblDevice = New System.Windows.Forms.Label()
        Me.lblDelayMs = New System.Windows.Forms.Label()
        Me.lblDelayBlocks = New System.Windows.Forms.Label()
        Me.pnlDelays = New System.Windows.Forms.Panel()
        Me.pnlTotals = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        CType(Me.nudDelay1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDelay2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDelay3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDelay4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDelays.SuspendLayout()
        Me.pnlTotals.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'nudDelay1
        '
        Me.nudDelay1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudDelay1.Location = New System.Drawing.Point(141, 34)
        Me.nudDelay1.Name = "nudDelay1"
        Me.nudDelay1.Size = New System.Drawing.Size(70, 20)
        Me.nudDelay1.TabIndex = 0
        Me.nudDelay1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblOutputDelay1
        '
        Me.lblOutputDelay1.AutoEllipsis = True
        Me.lblOutputDelay1.Location = New System.Drawing.Point(14, 34)
        Me.lblOutputDelay1.Name = "lblOutputDelay1"
        Me.lblOutputDelay1.Size = New System.Drawing.Size(118, 20)
        Me.lblOutputDelay1.TabIndex = 4
        Me.lblOutputDelay1.Text = "lblOutputDelay1"
        Me.lblOutputDelay1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBlocks1
        '
        Me.lblBlocks1.AutoSize = True
        Me.lblBlocks1.Location = New System.Drawing.Point(237, 36)
        Me.lblBlocks1.Name = "lblBlocks1"
        Me.lblBlocks1.Size = New System.Drawing.Size(55, 13)
        Me.lblBlocks1.TabIndex = 5
        Me.lblBlocks1.Text = "lblBlocks1"
        '
        'lblBlocks2
        '
        Me.lblBlocks2.AutoSize = True
        Me.lblBlocks2.Location = New System.Drawing.Point(237, 75)
        Me.lblBlocks2.Name = "lblBlocks2"
        Me.lblBlocks2.Size = New System.Drawing.Size(55, 13)
        Me.lblBlocks2.TabIndex = 8
        Me.lblBlocks2.Text = "lblBlocks2"
        '
        'lblOutputDelay2
        '
        Me.lblOutputDelay2.AutoEllipsis = True
        Me.lblOutputDelay2.Location = New System.Drawing.Point(14, 73)
        Me.lblOutputDelay2.Name = "lblOutputDelay2"
        Me.lblOutputDelay2.Size = New System.Drawing.Size(118, 20)
        Me.lblOutputDelay2.TabIndex = 7
        Me.lblOutputDelay2.Text = "lblOutputDelay2"
        Me.lblOutputDelay2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'nudDelay2
        '
        Me.nudDelay2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudDelay2.Location = New System.Drawing.Point(141, 73)
        Me.nudDelay2.Name = "nudDelay2"
        Me.nudDelay2.Size = New System.Drawing.Size(70, 20)
        Me.nudDelay2.TabIndex = 6
        Me.nudDelay2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblBlocks3
        '
        Me.lblBlocks3.AutoSize = True
        Me.lblBlocks3.Location = New System.Drawing.Point(237, 114)
        Me.lblBlocks3.Name = "lblBlocks3"
        Me.lblBlocks3.Size = New System.Drawing.Size(55, 13)
        Me.lblBlocks3.TabIndex = 11
        Me.lblBlocks3.Text = "lblBlocks3"
        '
        'lblOutputDelay3
        '
        Me.lblOutputDelay3.AutoEllipsis = True
        Me.lblOutputDelay3.Location = New System.Drawing.Point(14, 112)
        Me.lblOutputDelay3.Name = "lblOutputDelay3"
        Me.lblOutputDelay3.Size = New System.Drawing.Size(118, 20)
        Me.lblOutputDelay3.TabIndex = 10
        Me.lblOutputDelay3.Text = "lblOutputDelay3"
        Me.lblOutputDelay3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'nudDelay3
        '
        Me.nudDelay3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudDelay3.Location = New System.Drawing.Point(141, 112)
        Me.nudDelay3.Name = "nudDelay3"
        Me.nudDelay3.Size = New System.Drawing.Size(70, 20)
        Me.nudDelay3.TabIndex = 9
        Me.nudDelay3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblBlocks4
        '
        Me.lblBlocks4.AutoSize = True
        Me.lblBlocks4.Location = New System.Drawing.Point(237, 153)
        Me.lblBlocks4.Name = "lblBlocks4"
        Me.lblBlocks4.Size = New System.Drawing.Size(55, 13)
        Me.lblBlocks4.TabIndex = 14
        Me.lblBlocks4.Text = "lblBlocks4"
        '
        'lblOutputDelay4
        '
        Me.lblOutputDelay4.AutoEllipsis = True
        Me.lblOutputDelay4.Location = New System.Drawing.Point(14, 151)
        Me.lblOutputDelay4.Name = "lblOutputDelay4"
        Me.lblOutputDelay4.Size = New System.Drawing.Size(118, 20)
        Me.lblOutputDelay4.TabIndex = 13
        Me.lblOutputDelay4.Text = "lblOutputDelay4"
        Me.lblOutputDelay4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'nudDelay4
        '
        Me.nudDelay4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudDelay4.Location = New System.Drawing.Point(141, 151)
        Me.nudDelay4.Name = "nudDelay4"
        Me.nudDelay4.Size = New System.Drawing.Size(70, 20)
        Me.nudDelay4.TabIndex = 12
        Me.nudDelay4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblTotalMs
        '
        Me.lblTotalMs.Location = New System.Drawing.Point(3, 7)
        Me.lblTotalMs.Name = "lblTotalMs"
        Me.lblTotalMs.Size = New System.Drawing.Size(320, 20)
        Me.lblTotalMs.TabIndex = 15
        Me.lblTotalMs.Text = "lblTotalMs"
        Me.lblTotalMs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTotalBlocks
        '
        Me.lblTotalBlocks.Location = New System.Drawing.Point(3, 32)
        Me.lblTotalBlocks.Name = "lblTotalBlocks"
        Me.lblTotalBlocks.Size = New System.Drawing.Size(320, 20)
        Me.lblTotalBlocks.TabIndex = 16
        Me.lblTotalBlocks.Text = "lblTotalBlocks"
        Me.lblTotalBlocks.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOutputDelays
        '
        Me.lblOutputDelays.Location = New System.Drawing.Point(3, 6)
        Me.lblOutputDelays.Name = "lblOutputDelays"
        Me.lblOutputDelays.Size = New System.Drawing.Size(320, 20)
        Me.lblOutputDelays.TabIndex = 17
        Me.lblOutputDelays.Text = "lblOutputDelays"
        Me.lblOutputDelays.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDevice
        '
        Me.lblDevice.Location = New System.Drawing.Point(3, 31)
        Me.lblDevice.Name = "lblDevice"
        Me.lblDevice.Size = New System.Drawing.Size(320, 20)
        Me.lblDevice.TabIndex = 18
        Me.lblDevice.Text = "lblDevice"
        Me.lblDevice.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDelayMs
        '
        Me.lblDelayMs.AutoSize = True
        Me.lblDelayMs.Location = New System.Drawing.Point(138, 9)
        Me.lblDelayMs.Name = "lblDelayMs"
        Me.lblDelayMs.Size = New System.Drawing.Size(58, 13)
        Me.lblDelayMs.TabIndex = 19
        Me.lblDelayMs.Text = "lblDelayMs"
        '
        'lblDelayBlocks
        '
        Me.lblDelayBlocks.AutoSize = True
        Me.lblDelayBlocks.Location = New System.Drawing.Point(235, 9)
        Me.lblDelayBlocks.Name = "lblDelayBlocks"
        Me.lblDelayBlocks.Size = New System.Drawing.Size(39, 13)
        Me.lblDelayBlocks.TabIndex = 20
        Me.lblDelayBlocks.Text = "Label2"
        '
        'pnlDelays
        '
        Me.pnlDelays.BackColor = System.Drawing.Color.White
        Me.pnlDelays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDelays.Controls.Add(Me.lblOutputDelay1)
        Me.pnlDelays.Controls.Add(Me.lblDelayBlocks)
        Me.pnlDelays.Controls.Add(Me.nudDelay1)
        Me.pnlDelays.Controls.Add(Me.lblDelayMs)
        Me.pnlDelays.Controls.Add(Me.lblBlocks1)
        Me.pnlDelays.Controls.Add(Me.nudDelay2)
        Me.pnlDelays.Controls.Add(Me.lblOutputDelay2)
        Me.pnlDelays.Controls.Add(Me.lblBlocks2)
        Me.pnlDelays.Controls.Add(Me.nudDelay3)
        Me.pnlDelays.Controls.Add(Me.lblBlocks4)
        Me.pnlDelays.Controls.Add(Me.lblOutputDelay3)
        Me.pnlDelays.Controls.Add(Me.lblOutputDelay4)
        Me.pnlDelays.Controls.Add(Me.lblBlocks3)
        Me.pnlDelays.Controls.Add(Me.nudDelay4)
        Me.pnlDelays.Location = New System.Drawing.Point(11, 72)
        Me.pnlDelays.Name = "pnlDelays"
        Me.pnlDelays.Size = New System.Drawing.Size(325, 186)
        Me.pnlDelays.TabIndex = 21
        '
        'pnlTotals
        '
        Me.pnlTotals.BackColor = System.Drawing.Color.White
        Me.pnlTotals.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTotals.Controls.Add(Me.lblTotalMs)
        Me.pnlTotals.Controls.Add(Me.lblTotalBlocks)
        Me.pnlTotals.Location = New System.Drawing.Point(11, 264)
        Me.pnlTotals.Name = "pnlTotals"
        Me.pnlTotals.Size = New System.Drawing.Size(325, 60)
        Me.pnlTotals.TabIndex = 22
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblOutputDelays)
        Me.Panel1.Controls.Add(Me.lblDevice)
        Me.Panel1.Location = New System.Drawing.Point(11, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(325, 60)
        Me.Panel1.TabIndex = 21
        '
        'frmOutputDelaysEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(350, 335)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlTotals)
        Me.Controls.Add(Me.pnlDelays)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmOutputDelaysEditor"
        Me.Text = "frmOutputDelaysEditor"
        CType(Me.nudDelay1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDelay2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDelay3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDelay4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDelays.ResumeLayout(False)
        Me.pnlDelays.PerformLayout()
        Me.pnlTotals.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents nudDelay1 As NumericUpDown
    Friend WithEvents lblOutputDelay1 As Label
    Friend WithEvents lblBlocks1 As Label
    Friend WithEvents lblBlocks2 As Label
    Friend WithEvents lblOutputDelay2 As Label
    Friend WithEvents nudDelay2 As NumericUpDown
    Friend WithEvents lblBlocks3 As Label
    Friend WithEvents lblOutputDelay3 As Label
    Friend WithEvents nudDelay3 As NumericUpDown
    Friend WithEvents lblBlocks4 As Label
    Friend WithEvents lblOutputDelay4 As Label
    Friend WithEvents nudDelay4 As NumericUpDown
    Friend WithEvents lblTotalMs As Label
    Friend WithEvents lblTotalBlocks As Label
    Friend WithEvents lblOutputDelays As Label
    Friend WithEvents lblDevice As Label
    Friend WithEvents lblDelayMs As Label
    Friend WithEvents lblDelayBlocks As Label
    Friend WithEvents pnlDelays As Panel
    Friend WithEvents pnlTotals As Panel
    Friend WithEvents Panel1 As Panel
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsFrmDialog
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
        Me.pnlTopBar = New System.Windows.Forms.Panel()
        Me.pnltopBarMiddle = New System.Windows.Forms.Panel()
        Me.lblWindowTitle = New System.Windows.Forms.Label()
        Me.pnlTopBarRight = New System.Windows.Forms.Panel()
        Me.pnlTopBarLeft = New System.Windows.Forms.Panel()
        Me.pbxAppIcon = New System.Windows.Forms.PictureBox()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.lblOption = New System.Windows.Forms.Label()
        Me.lblProgressTextUnder = New System.Windows.Forms.Label()
        Me.lblProgressTextOver = New System.Windows.Forms.Label()
        Me.lblNudValue = New System.Windows.Forms.Label()
        Me.nudValue = New clsNumericUpDown()
        Me.pnlProgressBarContainer = New System.Windows.Forms.Panel()
        Me.pnlProgressBar = New System.Windows.Forms.Panel()
        Me.cbxOption = New System.Windows.Forms.CheckBox()
        Me.btn3 = New System.Windows.Forms.Button()
        Me.btn1 = New System.Windows.Forms.Button()
        Me.lblDialogText = New System.Windows.Forms.Label()
        Me.pbxDialogType = New System.Windows.Forms.PictureBox()
        Me.btn2 = New System.Windows.Forms.Button()
        Me.tbxDialogLongText = New System.Windows.Forms.TextBox()
        Me.pnlTopBar.SuspendLayout()
        Me.pnltopBarMiddle.SuspendLayout()
        Me.pnlTopBarLeft.SuspendLayout()
        CType(Me.pbxAppIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        CType(Me.nudValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlProgressBarContainer.SuspendLayout()
        CType(Me.pbxDialogType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTopBar
        '
        Me.pnlTopBar.Controls.Add(Me.pnltopBarMiddle)
        Me.pnlTopBar.Controls.Add(Me.pnlTopBarRight)
        Me.pnlTopBar.Controls.Add(Me.pnlTopBarLeft)
        Me.pnlTopBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTopBar.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopBar.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTopBar.Name = "pnlTopBar"
        Me.pnlTopBar.Size = New System.Drawing.Size(400, 24)
        Me.pnlTopBar.TabIndex = 2
        '
        'pnltopBarMiddle
        '
        Me.pnltopBarMiddle.BackColor = System.Drawing.Color.Black
        Me.pnltopBarMiddle.Controls.Add(Me.lblWindowTitle)
        Me.pnltopBarMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnltopBarMiddle.Location = New System.Drawing.Point(30, 0)
        Me.pnltopBarMiddle.Margin = New System.Windows.Forms.Padding(0)
        Me.pnltopBarMiddle.Name = "pnltopBarMiddle"
        Me.pnltopBarMiddle.Size = New System.Drawing.Size(340, 24)
        Me.pnltopBarMiddle.TabIndex = 2
        '
        'lblWindowTitle
        '
        Me.lblWindowTitle.AutoSize = True
        Me.lblWindowTitle.ForeColor = System.Drawing.Color.White
        Me.lblWindowTitle.Location = New System.Drawing.Point(0, 5)
        Me.lblWindowTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.lblWindowTitle.Name = "lblWindowTitle"
        Me.lblWindowTitle.Size = New System.Drawing.Size(94, 15)
        Me.lblWindowTitle.TabIndex = 0
        Me.lblWindowTitle.Text = "NEO Configurator"
        '
        'pnlTopBarRight
        '
        Me.pnlTopBarRight.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRight.Location = New System.Drawing.Point(370, 0)
        Me.pnlTopBarRight.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.pnlTopBarRight.Name = "pnlTopBarRight"
        Me.pnlTopBarRight.Size = New System.Drawing.Size(30, 24)
        Me.pnlTopBarRight.TabIndex = 5
        '
        'pnlTopBarLeft
        '
        Me.pnlTopBarLeft.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarLeft.Controls.Add(Me.pbxAppIcon)
        Me.pnlTopBarLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlTopBarLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopBarLeft.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.pnlTopBarLeft.Name = "pnlTopBarLeft"
        Me.pnlTopBarLeft.Size = New System.Drawing.Size(30, 24)
        Me.pnlTopBarLeft.TabIndex = 0
        '
        'pbxAppIcon
        '
        Me.pbxAppIcon.BackColor = System.Drawing.Color.Black
        Me.pbxAppIcon.InitialImage = My.Resources.Resources.iconoMELDAREL
        Me.pbxAppIcon.Location = New System.Drawing.Point(4, 3)
        Me.pbxAppIcon.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.pbxAppIcon.Name = "pbxAppIcon"
        Me.pbxAppIcon.Size = New System.Drawing.Size(16, 16)
        Me.pbxAppIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxAppIcon.TabIndex = 0
        Me.pbxAppIcon.TabStop = False
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.White
        Me.pnlMain.Controls.Add(Me.tbxDialogLongText)
        Me.pnlMain.Controls.Add(Me.lblOption)
        Me.pnlMain.Controls.Add(Me.lblProgressTextUnder)
        Me.pnlMain.Controls.Add(Me.lblProgressTextOver)
        Me.pnlMain.Controls.Add(Me.lblNudValue)
        Me.pnlMain.Controls.Add(Me.nudValue)
        Me.pnlMain.Controls.Add(Me.pnlProgressBarContainer)
        Me.pnlMain.Controls.Add(Me.cbxOption)
        Me.pnlMain.Controls.Add(Me.btn3)
        Me.pnlMain.Controls.Add(Me.btn1)
        Me.pnlMain.Controls.Add(Me.lblDialogText)
        Me.pnlMain.Controls.Add(Me.pbxDialogType)
        Me.pnlMain.Controls.Add(Me.btn2)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 24)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(400, 226)
        Me.pnlMain.TabIndex = 3
        '
        'lblOption
        '
        Me.lblOption.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOption.Location = New System.Drawing.Point(46, 121)
        Me.lblOption.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOption.Name = "lblOption"
        Me.lblOption.Size = New System.Drawing.Size(320, 39)
        Me.lblOption.TabIndex = 11
        Me.lblOption.Text = "lblOption"
        '
        'lblProgressTextUnder
        '
        Me.lblProgressTextUnder.Location = New System.Drawing.Point(93, 75)
        Me.lblProgressTextUnder.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblProgressTextUnder.Name = "lblProgressTextUnder"
        Me.lblProgressTextUnder.Size = New System.Drawing.Size(276, 23)
        Me.lblProgressTextUnder.TabIndex = 10
        Me.lblProgressTextUnder.Text = "ProgressTextBottom"
        Me.lblProgressTextUnder.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProgressTextOver
        '
        Me.lblProgressTextOver.Location = New System.Drawing.Point(93, 35)
        Me.lblProgressTextOver.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblProgressTextOver.Name = "lblProgressTextOver"
        Me.lblProgressTextOver.Size = New System.Drawing.Size(276, 23)
        Me.lblProgressTextOver.TabIndex = 9
        Me.lblProgressTextOver.Text = "ProgressTextTop"
        Me.lblProgressTextOver.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNudValue
        '
        Me.lblNudValue.AutoSize = True
        Me.lblNudValue.Location = New System.Drawing.Point(163, 35)
        Me.lblNudValue.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNudValue.Name = "lblNudValue"
        Me.lblNudValue.Size = New System.Drawing.Size(41, 15)
        Me.lblNudValue.TabIndex = 8
        Me.lblNudValue.Text = "Label1"
        '
        'nudValue
        '
        Me.nudValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudValue.Location = New System.Drawing.Point(164, 55)
        Me.nudValue.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.nudValue.Name = "nudValue"
        Me.nudValue.Size = New System.Drawing.Size(120, 20)
        Me.nudValue.TabIndex = 7
        '
        'pnlProgressBarContainer
        '
        Me.pnlProgressBarContainer.BackColor = System.Drawing.Color.White
        Me.pnlProgressBarContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlProgressBarContainer.Controls.Add(Me.pnlProgressBar)
        Me.pnlProgressBarContainer.Location = New System.Drawing.Point(155, 59)
        Me.pnlProgressBarContainer.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlProgressBarContainer.Name = "pnlProgressBarContainer"
        Me.pnlProgressBarContainer.Size = New System.Drawing.Size(150, 15)
        Me.pnlProgressBarContainer.TabIndex = 6
        Me.pnlProgressBarContainer.Visible = False
        '
        'pnlProgressBar
        '
        Me.pnlProgressBar.BackColor = System.Drawing.Color.Black
        Me.pnlProgressBar.Location = New System.Drawing.Point(1, 1)
        Me.pnlProgressBar.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlProgressBar.Name = "pnlProgressBar"
        Me.pnlProgressBar.Size = New System.Drawing.Size(146, 11)
        Me.pnlProgressBar.TabIndex = 0
        '
        'cbxOption
        '
        Me.cbxOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbxOption.AutoSize = True
        Me.cbxOption.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbxOption.Location = New System.Drawing.Point(29, 123)
        Me.cbxOption.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbxOption.Name = "cbxOption"
        Me.cbxOption.Size = New System.Drawing.Size(12, 11)
        Me.cbxOption.TabIndex = 5
        Me.cbxOption.UseVisualStyleBackColor = True
        '
        'btn3
        '
        Me.btn3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn3.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btn3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn3.Location = New System.Drawing.Point(295, 176)
        Me.btn3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btn3.Name = "btn3"
        Me.btn3.Size = New System.Drawing.Size(75, 23)
        Me.btn3.TabIndex = 4
        Me.btn3.Text = "btn3"
        Me.btn3.UseVisualStyleBackColor = True
        '
        'btn1
        '
        Me.btn1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn1.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btn1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn1.Location = New System.Drawing.Point(30, 176)
        Me.btn1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btn1.Name = "btn1"
        Me.btn1.Size = New System.Drawing.Size(75, 23)
        Me.btn1.TabIndex = 3
        Me.btn1.Text = "btn1"
        Me.btn1.UseVisualStyleBackColor = True
        '
        'lblDialogText
        '
        Me.lblDialogText.AutoEllipsis = True
        Me.lblDialogText.Location = New System.Drawing.Point(90, 14)
        Me.lblDialogText.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDialogText.Name = "lblDialogText"
        Me.lblDialogText.Size = New System.Drawing.Size(280, 108)
        Me.lblDialogText.TabIndex = 2
        Me.lblDialogText.Text = "Label1"
        Me.lblDialogText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbxDialogType
        '
        Me.pbxDialogType.Location = New System.Drawing.Point(30, 38)
        Me.pbxDialogType.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.pbxDialogType.Name = "pbxDialogType"
        Me.pbxDialogType.Size = New System.Drawing.Size(50, 50)
        Me.pbxDialogType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbxDialogType.TabIndex = 1
        Me.pbxDialogType.TabStop = False
        '
        'btn2
        '
        Me.btn2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btn2.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btn2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn2.Location = New System.Drawing.Point(161, 176)
        Me.btn2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btn2.Name = "btn2"
        Me.btn2.Size = New System.Drawing.Size(75, 23)
        Me.btn2.TabIndex = 0
        Me.btn2.Text = "btn2"
        Me.btn2.UseVisualStyleBackColor = True
        '
        'tbxDialogLongText
        '
        Me.tbxDialogLongText.BackColor = System.Drawing.Color.White
        Me.tbxDialogLongText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxDialogLongText.Location = New System.Drawing.Point(90, 14)
        Me.tbxDialogLongText.Multiline = True
        Me.tbxDialogLongText.Name = "tbxDialogLongText"
        Me.tbxDialogLongText.ReadOnly = True
        Me.tbxDialogLongText.Size = New System.Drawing.Size(280, 108)
        Me.tbxDialogLongText.TabIndex = 12
        Me.tbxDialogLongText.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'clsFrmDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(400, 250)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlTopBar)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Century Gothic", 7.5!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "clsFrmDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Form1"
        Me.pnlTopBar.ResumeLayout(False)
        Me.pnltopBarMiddle.ResumeLayout(False)
        Me.pnltopBarMiddle.PerformLayout()
        Me.pnlTopBarLeft.ResumeLayout(False)
        CType(Me.pbxAppIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        CType(Me.nudValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlProgressBarContainer.ResumeLayout(False)
        CType(Me.pbxDialogType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlTopBar As Panel
    Friend WithEvents pnlTopBarRight As Panel
    Friend WithEvents pnltopBarMiddle As Panel
    Friend WithEvents lblWindowTitle As Label
    Friend WithEvents pnlTopBarLeft As Panel
    Friend WithEvents pbxAppIcon As PictureBox
    Friend WithEvents pnlMain As Panel
    Friend WithEvents btn2 As Button
    Friend WithEvents lblDialogText As Label
    Friend WithEvents pbxDialogType As PictureBox
    Friend WithEvents btn3 As Button
    Friend WithEvents btn1 As Button
    Friend WithEvents cbxOption As CheckBox
    Friend WithEvents pnlProgressBarContainer As Panel
    Friend WithEvents pnlProgressBar As Panel
    Friend WithEvents lblNudValue As Label
    Friend WithEvents nudValue As NumericUpDown
    Friend WithEvents lblProgressTextUnder As Label
    Friend WithEvents lblProgressTextOver As Label
    Friend WithEvents lblOption As Label
    Friend WithEvents tbxDialogLongText As TextBox
End Class

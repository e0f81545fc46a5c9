<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsFrmStart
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlTopBar = New System.Windows.Forms.Panel()
        Me.pnltopBarMiddle = New System.Windows.Forms.Panel()
        Me.lblWindowTitle = New System.Windows.Forms.Label()
        Me.pnlTopBarRight = New System.Windows.Forms.Panel()
        Me.pbxWindowIcon3 = New System.Windows.Forms.PictureBox()
        Me.pnlTopBarLeft = New System.Windows.Forms.Panel()
        Me.pbxAppIcon = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.pbxCloudLogo = New System.Windows.Forms.PictureBox()
        Me.tbxPass = New System.Windows.Forms.TextBox()
        Me.tbxUser = New System.Windows.Forms.TextBox()
        Me.pbxPass = New System.Windows.Forms.PictureBox()
        Me.pbxUser = New System.Windows.Forms.PictureBox()
        Me.pbxMELDAREL = New System.Windows.Forms.PictureBox()
        Me.pbxLogo = New System.Windows.Forms.PictureBox()
        Me.pbxLogoPlus = New System.Windows.Forms.PictureBox()
        Me.pnlTopBar.SuspendLayout()
        Me.pnltopBarMiddle.SuspendLayout()
        Me.pnlTopBarRight.SuspendLayout()
        CType(Me.pbxWindowIcon3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopBarLeft.SuspendLayout()
        CType(Me.pbxAppIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        CType(Me.pbxCloudLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxPass, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxUser, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxMELDAREL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxLogoPlus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTopBar
        '
        Me.pnlTopBar.Controls.Add(Me.pnltopBarMiddle)
        Me.pnlTopBar.Controls.Add(Me.pnlTopBarRight)
        Me.pnlTopBar.Controls.Add(Me.pnlTopBarLeft)
        Me.pnlTopBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTopBar.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopBar.Name = "pnlTopBar"
        Me.pnlTopBar.Size = New System.Drawing.Size(500, 24)
        Me.pnlTopBar.TabIndex = 3
        '
        'pnltopBarMiddle
        '
        Me.pnltopBarMiddle.BackColor = System.Drawing.Color.Black
        Me.pnltopBarMiddle.Controls.Add(Me.lblWindowTitle)
        Me.pnltopBarMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnltopBarMiddle.Location = New System.Drawing.Point(30, 0)
        Me.pnltopBarMiddle.Name = "pnltopBarMiddle"
        Me.pnltopBarMiddle.Size = New System.Drawing.Size(440, 24)
        Me.pnltopBarMiddle.TabIndex = 2
        '
        'lblWindowTitle
        '
        Me.lblWindowTitle.AutoSize = True
        Me.lblWindowTitle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblWindowTitle.ForeColor = System.Drawing.Color.White
        Me.lblWindowTitle.Location = New System.Drawing.Point(0, 4)
        Me.lblWindowTitle.Name = "lblWindowTitle"
        Me.lblWindowTitle.Size = New System.Drawing.Size(90, 13)
        Me.lblWindowTitle.TabIndex = 0
        Me.lblWindowTitle.Text = "NEO Configurator"
        '
        'pnlTopBarRight
        '
        Me.pnlTopBarRight.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRight.Controls.Add(Me.pbxWindowIcon3)
        Me.pnlTopBarRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRight.Location = New System.Drawing.Point(470, 0)
        Me.pnlTopBarRight.Name = "pnlTopBarRight"
        Me.pnlTopBarRight.Size = New System.Drawing.Size(30, 24)
        Me.pnlTopBarRight.TabIndex = 5
        '
        'pbxWindowIcon3
        '
        Me.pbxWindowIcon3.BackColor = System.Drawing.Color.Black
        Me.pbxWindowIcon3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbxWindowIcon3.Image = My.Resources.Resources.exitButton
        Me.pbxWindowIcon3.InitialImage = My.Resources.Resources.iconoMELDAREL
        Me.pbxWindowIcon3.Location = New System.Drawing.Point(7, 4)
        Me.pbxWindowIcon3.Name = "pbxWindowIcon3"
        Me.pbxWindowIcon3.Size = New System.Drawing.Size(18, 18)
        Me.pbxWindowIcon3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxWindowIcon3.TabIndex = 2
        Me.pbxWindowIcon3.TabStop = False
        Me.pbxWindowIcon3.Visible = False
        '
        'pnlTopBarLeft
        '
        Me.pnlTopBarLeft.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarLeft.Controls.Add(Me.pbxAppIcon)
        Me.pnlTopBarLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlTopBarLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopBarLeft.Name = "pnlTopBarLeft"
        Me.pnlTopBarLeft.Size = New System.Drawing.Size(30, 24)
        Me.pnlTopBarLeft.TabIndex = 0
        '
        'pbxAppIcon
        '
        Me.pbxAppIcon.BackColor = System.Drawing.Color.Black
        Me.pbxAppIcon.Image = My.Resources.Resources.iconoMELDAREL
        Me.pbxAppIcon.InitialImage = My.Resources.Resources.iconoMELDAREL
        Me.pbxAppIcon.Location = New System.Drawing.Point(4, 4)
        Me.pbxAppIcon.Name = "pbxAppIcon"
        Me.pbxAppIcon.Size = New System.Drawing.Size(16, 16)
        Me.pbxAppIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxAppIcon.TabIndex = 0
        Me.pbxAppIcon.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.Color.White
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Image = My.Resources.Resources.CancelIcon
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(34, 195)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(125, 30)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnLogin
        '
        Me.btnLogin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLogin.BackColor = System.Drawing.Color.White
        Me.btnLogin.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLogin.Image = My.Resources.Resources.applyIcon
        Me.btnLogin.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnLogin.Location = New System.Drawing.Point(339, 195)
        Me.btnLogin.Margin = New System.Windows.Forms.Padding(0)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(125, 30)
        Me.btnLogin.TabIndex = 4
        Me.btnLogin.Text = "Login"
        Me.btnLogin.UseVisualStyleBackColor = False
        '
        'pnlMain
        '
        Me.pnlMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlMain.Controls.Add(Me.pbxLogoPlus)
        Me.pnlMain.Controls.Add(Me.pbxCloudLogo)
        Me.pnlMain.Controls.Add(Me.btnCancel)
        Me.pnlMain.Controls.Add(Me.tbxPass)
        Me.pnlMain.Controls.Add(Me.btnLogin)
        Me.pnlMain.Controls.Add(Me.tbxUser)
        Me.pnlMain.Controls.Add(Me.pbxPass)
        Me.pnlMain.Controls.Add(Me.pbxUser)
        Me.pnlMain.Controls.Add(Me.pbxMELDAREL)
        Me.pnlMain.Controls.Add(Me.pbxLogo)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 24)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(500, 251)
        Me.pnlMain.TabIndex = 5
        '
        'pbxCloudLogo
        '
        Me.pbxCloudLogo.Image = My.Resources.MELDAREL.CLOUD_LOGO_TRANSPARENT
        Me.pbxCloudLogo.Location = New System.Drawing.Point(40, 127)
        Me.pbxCloudLogo.Name = "pbxCloudLogo"
        Me.pbxCloudLogo.Size = New System.Drawing.Size(85, 40)
        Me.pbxCloudLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxCloudLogo.TabIndex = 5
        Me.pbxCloudLogo.TabStop = False
        '
        'tbxPass
        '
        Me.tbxPass.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxPass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxPass.Location = New System.Drawing.Point(221, 137)
        Me.tbxPass.Name = "tbxPass"
        Me.tbxPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbxPass.Size = New System.Drawing.Size(243, 20)
        Me.tbxPass.TabIndex = 2
        Me.tbxPass.UseSystemPasswordChar = True
        '
        'tbxUser
        '
        Me.tbxUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxUser.Location = New System.Drawing.Point(221, 77)
        Me.tbxUser.Name = "tbxUser"
        Me.tbxUser.Size = New System.Drawing.Size(243, 20)
        Me.tbxUser.TabIndex = 1
        '
        'pbxPass
        '
        Me.pbxPass.Image = My.Resources.Resources.PasswordBigIcon
        Me.pbxPass.Location = New System.Drawing.Point(175, 127)
        Me.pbxPass.Name = "pbxPass"
        Me.pbxPass.Size = New System.Drawing.Size(40, 40)
        Me.pbxPass.TabIndex = 3
        Me.pbxPass.TabStop = False
        '
        'pbxUser
        '
        Me.pbxUser.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbxUser.Image = My.Resources.Resources.UserBigIcon
        Me.pbxUser.Location = New System.Drawing.Point(175, 68)
        Me.pbxUser.Name = "pbxUser"
        Me.pbxUser.Size = New System.Drawing.Size(40, 40)
        Me.pbxUser.TabIndex = 2
        Me.pbxUser.TabStop = False
        '
        'pbxMELDAREL
        '
        Me.pbxMELDAREL.Image = My.Resources.MELDAREL.COMPANY_LOGO
        Me.pbxMELDAREL.Location = New System.Drawing.Point(188, 12)
        Me.pbxMELDAREL.Name = "pbxMELDAREL"
        Me.pbxMELDAREL.Size = New System.Drawing.Size(122, 42)
        Me.pbxMELDAREL.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxMELDAREL.TabIndex = 1
        Me.pbxMELDAREL.TabStop = False
        '
        'pbxLogo
        '
        Me.pbxLogo.Image = My.Resources.MELDAREL.PRODUCT_LOGO
        Me.pbxLogo.Location = New System.Drawing.Point(34, 68)
        Me.pbxLogo.Name = "pbxLogo"
        Me.pbxLogo.Size = New System.Drawing.Size(96, 40)
        Me.pbxLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxLogo.TabIndex = 0
        Me.pbxLogo.TabStop = False
        '
        'pbxLogoPlus
        '
        Me.pbxLogoPlus.Image = My.Resources.MELDAREL.PRODUCT2_LOGO
        Me.pbxLogoPlus.Location = New System.Drawing.Point(34, 24)
        Me.pbxLogoPlus.Name = "pbxLogoPlus"
        Me.pbxLogoPlus.Size = New System.Drawing.Size(96, 30)
        Me.pbxLogoPlus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxLogoPlus.TabIndex = 6
        Me.pbxLogoPlus.TabStop = False
        '
        'clsFrmStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(500, 275)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlTopBar)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "clsFrmStart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmStart"
        Me.pnlTopBar.ResumeLayout(False)
        Me.pnltopBarMiddle.ResumeLayout(False)
        Me.pnltopBarMiddle.PerformLayout()
        Me.pnlTopBarRight.ResumeLayout(False)
        CType(Me.pbxWindowIcon3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopBarLeft.ResumeLayout(False)
        CType(Me.pbxAppIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        CType(Me.pbxCloudLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxPass, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxUser, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxMELDAREL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxLogoPlus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWindowTemplate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWindowTemplate))
        Me.pnlMain = New NEOc.clsDoubleBufferedPanel()
        Me.pnlContent = New NEOc.clsDoubleBufferedPanel()
        Me.pnlToolBar = New NEOc.clsDoubleBufferedPanel()
        Me.mnuPrincipalWindow = New System.Windows.Forms.MenuStrip()
        Me.pnlBottomBar = New NEOc.clsDoubleBufferedPanel()
        Me.pnlBottomBarResize = New NEOc.clsDoubleBufferedPanel()
        Me.pbxWindowResize = New System.Windows.Forms.PictureBox()
        Me.pnlTopBar = New NEOc.clsDoubleBufferedPanel()
        Me.pnlTopBarRight = New NEOc.clsDoubleBufferedPanel()
        Me.pnlTopBarRightMin = New NEOc.clsDoubleBufferedPanel()
        Me.pbxWindowIconMin = New System.Windows.Forms.PictureBox()
        Me.pnlTopBarRightMax = New NEOc.clsDoubleBufferedPanel()
        Me.pbxWindowIconMax = New System.Windows.Forms.PictureBox()
        Me.pnlTopBarRightClose = New NEOc.clsDoubleBufferedPanel()
        Me.pbxWindowIconClose = New System.Windows.Forms.PictureBox()
        Me.pnlTopBarMiddle = New NEOc.clsDoubleBufferedPanel()
        Me.lblWindowTitle = New System.Windows.Forms.Label()
        Me.pnlTopBarLeft = New NEOc.clsDoubleBufferedPanel()
        Me.pbxAppIcon = New System.Windows.Forms.PictureBox()
        Me.pnlMain.SuspendLayout()
        Me.pnlToolBar.SuspendLayout()
        Me.pnlBottomBar.SuspendLayout()
        Me.pnlBottomBarResize.SuspendLayout()
        CType(Me.pbxWindowResize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopBar.SuspendLayout()
        Me.pnlTopBarRight.SuspendLayout()
        Me.pnlTopBarRightMin.SuspendLayout()
        CType(Me.pbxWindowIconMin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopBarRightMax.SuspendLayout()
        CType(Me.pbxWindowIconMax, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopBarRightClose.SuspendLayout()
        CType(Me.pbxWindowIconClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopBarMiddle.SuspendLayout()
        Me.pnlTopBarLeft.SuspendLayout()
        CType(Me.pbxAppIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.Black
        Me.pnlMain.Controls.Add(Me.pnlContent)
        Me.pnlMain.Controls.Add(Me.pnlToolBar)
        Me.pnlMain.Controls.Add(Me.pnlBottomBar)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.ForeColor = System.Drawing.Color.Black
        Me.pnlMain.Location = New System.Drawing.Point(1, 25)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Padding = New System.Windows.Forms.Padding(1, 0, 1, 1)
        Me.pnlMain.Size = New System.Drawing.Size(843, 547)
        Me.pnlMain.TabIndex = 4
        '
        'pnlContent
        '
        Me.pnlContent.BackColor = System.Drawing.Color.White
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(1, 28)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(841, 494)
        Me.pnlContent.TabIndex = 3
        '
        'pnlToolBar
        '
        Me.pnlToolBar.Controls.Add(Me.mnuPrincipalWindow)
        Me.pnlToolBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlToolBar.Location = New System.Drawing.Point(1, 0)
        Me.pnlToolBar.Name = "pnlToolBar"
        Me.pnlToolBar.Size = New System.Drawing.Size(841, 28)
        Me.pnlToolBar.TabIndex = 4
        '
        'mnuPrincipalWindow
        '
        Me.mnuPrincipalWindow.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.mnuPrincipalWindow.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.mnuPrincipalWindow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mnuPrincipalWindow.Location = New System.Drawing.Point(0, 0)
        Me.mnuPrincipalWindow.Name = "mnuPrincipalWindow"
        Me.mnuPrincipalWindow.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.mnuPrincipalWindow.Size = New System.Drawing.Size(841, 28)
        Me.mnuPrincipalWindow.TabIndex = 2
        Me.mnuPrincipalWindow.Text = "MenuStrip1"
        '
        'pnlBottomBar
        '
        Me.pnlBottomBar.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlBottomBar.Controls.Add(Me.pnlBottomBarResize)
        Me.pnlBottomBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomBar.Location = New System.Drawing.Point(1, 522)
        Me.pnlBottomBar.Name = "pnlBottomBar"
        Me.pnlBottomBar.Padding = New System.Windows.Forms.Padding(1)
        Me.pnlBottomBar.Size = New System.Drawing.Size(841, 24)
        Me.pnlBottomBar.TabIndex = 3
        '
        'pnlBottomBarResize
        '
        Me.pnlBottomBarResize.Controls.Add(Me.pbxWindowResize)
        Me.pnlBottomBarResize.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlBottomBarResize.Location = New System.Drawing.Point(816, 1)
        Me.pnlBottomBarResize.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlBottomBarResize.Name = "pnlBottomBarResize"
        Me.pnlBottomBarResize.Size = New System.Drawing.Size(24, 22)
        Me.pnlBottomBarResize.TabIndex = 0
        '
        'pbxWindowResize
        '
        Me.pbxWindowResize.Cursor = System.Windows.Forms.Cursors.SizeNWSE
        Me.pbxWindowResize.Image = CType(resources.GetObject("pbxWindowResize.Image"), System.Drawing.Image)
        Me.pbxWindowResize.Location = New System.Drawing.Point(5, 4)
        Me.pbxWindowResize.Name = "pbxWindowResize"
        Me.pbxWindowResize.Size = New System.Drawing.Size(20, 20)
        Me.pbxWindowResize.TabIndex = 0
        Me.pbxWindowResize.TabStop = False
        '
        'pnlTopBar
        '
        Me.pnlTopBar.Controls.Add(Me.pnlTopBarRight)
        Me.pnlTopBar.Controls.Add(Me.pnlTopBarMiddle)
        Me.pnlTopBar.Controls.Add(Me.pnlTopBarLeft)
        Me.pnlTopBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTopBar.Location = New System.Drawing.Point(1, 1)
        Me.pnlTopBar.Name = "pnlTopBar"
        Me.pnlTopBar.Size = New System.Drawing.Size(843, 24)
        Me.pnlTopBar.TabIndex = 2
        '
        'pnlTopBarRight
        '
        Me.pnlTopBarRight.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRight.Controls.Add(Me.pnlTopBarRightMin)
        Me.pnlTopBarRight.Controls.Add(Me.pnlTopBarRightMax)
        Me.pnlTopBarRight.Controls.Add(Me.pnlTopBarRightClose)
        Me.pnlTopBarRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRight.Location = New System.Drawing.Point(763, 0)
        Me.pnlTopBarRight.Name = "pnlTopBarRight"
        Me.pnlTopBarRight.Size = New System.Drawing.Size(80, 24)
        Me.pnlTopBarRight.TabIndex = 5
        '
        'pnlTopBarRightMin
        '
        Me.pnlTopBarRightMin.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRightMin.Controls.Add(Me.pbxWindowIconMin)
        Me.pnlTopBarRightMin.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRightMin.Location = New System.Drawing.Point(2, 0)
        Me.pnlTopBarRightMin.Name = "pnlTopBarRightMin"
        Me.pnlTopBarRightMin.Size = New System.Drawing.Size(26, 24)
        Me.pnlTopBarRightMin.TabIndex = 7
        '
        'pbxWindowIconMin
        '
        Me.pbxWindowIconMin.BackColor = System.Drawing.Color.Black
        Me.pbxWindowIconMin.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbxWindowIconMin.Image = My.Resources.Resources.minimizeButton
        Me.pbxWindowIconMin.InitialImage = My.Resources.Resources.iconoMELDAREL
        Me.pbxWindowIconMin.Location = New System.Drawing.Point(5, 3)
        Me.pbxWindowIconMin.Name = "pbxWindowIconMin"
        Me.pbxWindowIconMin.Size = New System.Drawing.Size(18, 18)
        Me.pbxWindowIconMin.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxWindowIconMin.TabIndex = 1
        Me.pbxWindowIconMin.TabStop = False
        '
        'pnlTopBarRightMax
        '
        Me.pnlTopBarRightMax.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRightMax.Controls.Add(Me.pbxWindowIconMax)
        Me.pnlTopBarRightMax.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRightMax.Location = New System.Drawing.Point(28, 0)
        Me.pnlTopBarRightMax.Name = "pnlTopBarRightMax"
        Me.pnlTopBarRightMax.Size = New System.Drawing.Size(26, 24)
        Me.pnlTopBarRightMax.TabIndex = 6
        '
        'pbxWindowIconMax
        '
        Me.pbxWindowIconMax.BackColor = System.Drawing.Color.Black
        Me.pbxWindowIconMax.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbxWindowIconMax.Image = My.Resources.Resources.maximizeButton
        Me.pbxWindowIconMax.InitialImage = My.Resources.Resources.iconoMELDAREL
        Me.pbxWindowIconMax.Location = New System.Drawing.Point(5, 3)
        Me.pbxWindowIconMax.Name = "pbxWindowIconMax"
        Me.pbxWindowIconMax.Size = New System.Drawing.Size(18, 18)
        Me.pbxWindowIconMax.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxWindowIconMax.TabIndex = 1
        Me.pbxWindowIconMax.TabStop = False
        '
        'pnlTopBarRightClose
        '
        Me.pnlTopBarRightClose.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRightClose.Controls.Add(Me.pbxWindowIconClose)
        Me.pnlTopBarRightClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRightClose.Location = New System.Drawing.Point(54, 0)
        Me.pnlTopBarRightClose.Name = "pnlTopBarRightClose"
        Me.pnlTopBarRightClose.Size = New System.Drawing.Size(26, 24)
        Me.pnlTopBarRightClose.TabIndex = 5
        '
        'pbxWindowIconClose
        '
        Me.pbxWindowIconClose.BackColor = System.Drawing.Color.Black
        Me.pbxWindowIconClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbxWindowIconClose.Image = My.Resources.Resources.closeButton
        Me.pbxWindowIconClose.InitialImage = My.Resources.Resources.iconoMELDAREL
        Me.pbxWindowIconClose.Location = New System.Drawing.Point(5, 3)
        Me.pbxWindowIconClose.Name = "pbxWindowIconClose"
        Me.pbxWindowIconClose.Size = New System.Drawing.Size(18, 18)
        Me.pbxWindowIconClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxWindowIconClose.TabIndex = 1
        Me.pbxWindowIconClose.TabStop = False
        '
        'pnlTopBarMiddle
        '
        Me.pnlTopBarMiddle.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarMiddle.Controls.Add(Me.lblWindowTitle)
        Me.pnlTopBarMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopBarMiddle.Location = New System.Drawing.Point(30, 0)
        Me.pnlTopBarMiddle.Name = "pnlTopBarMiddle"
        Me.pnlTopBarMiddle.Size = New System.Drawing.Size(813, 24)
        Me.pnlTopBarMiddle.TabIndex = 2
        '
        'lblWindowTitle
        '
        Me.lblWindowTitle.AutoSize = True
        Me.lblWindowTitle.ForeColor = System.Drawing.Color.White
        Me.lblWindowTitle.Location = New System.Drawing.Point(0, 4)
        Me.lblWindowTitle.Name = "lblWindowTitle"
        Me.lblWindowTitle.Size = New System.Drawing.Size(39, 13)
        Me.lblWindowTitle.TabIndex = 0
        Me.lblWindowTitle.Text = "Label1"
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
        Me.pbxAppIcon.InitialImage = My.Resources.Resources.iconoMELDAREL
        Me.pbxAppIcon.Location = New System.Drawing.Point(4, 4)
        Me.pbxAppIcon.Name = "pbxAppIcon"
        Me.pbxAppIcon.Size = New System.Drawing.Size(16, 16)
        Me.pbxAppIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxAppIcon.TabIndex = 0
        Me.pbxAppIcon.TabStop = False
        '
        'frmWindowTemplate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(845, 573)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlTopBar)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmWindowTemplate"
        Me.Padding = New System.Windows.Forms.Padding(1)
        Me.ShowInTaskbar = False
        Me.Text = "frmWindowTemplate"
        Me.pnlMain.ResumeLayout(False)
        Me.pnlToolBar.ResumeLayout(False)
        Me.pnlToolBar.PerformLayout()
        Me.pnlBottomBar.ResumeLayout(False)
        Me.pnlBottomBarResize.ResumeLayout(False)
        CType(Me.pbxWindowResize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopBar.ResumeLayout(False)
        Me.pnlTopBarRight.ResumeLayout(False)
        Me.pnlTopBarRightMin.ResumeLayout(False)
        CType(Me.pbxWindowIconMin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopBarRightMax.ResumeLayout(False)
        CType(Me.pbxWindowIconMax, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopBarRightClose.ResumeLayout(False)
        CType(Me.pbxWindowIconClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopBarMiddle.ResumeLayout(False)
        Me.pnlTopBarMiddle.PerformLayout()
        Me.pnlTopBarLeft.ResumeLayout(False)
        CType(Me.pbxAppIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlTopBar As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pnlTopBarRight As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pnlTopBarRightMin As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pbxWindowIconMin As System.Windows.Forms.PictureBox
    Friend WithEvents pnlTopBarRightMax As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pbxWindowIconMax As System.Windows.Forms.PictureBox
    Friend WithEvents pnlTopBarRightClose As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pbxWindowIconClose As System.Windows.Forms.PictureBox
    Friend WithEvents pnlTopBarMiddle As NEOc.clsDoubleBufferedPanel
    Friend WithEvents lblWindowTitle As System.Windows.Forms.Label
    Friend WithEvents pnlTopBarLeft As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pbxAppIcon As System.Windows.Forms.PictureBox
    Friend WithEvents pnlBottomBar As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pnlBottomBarResize As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pbxWindowResize As System.Windows.Forms.PictureBox
    Friend WithEvents pnlMain As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pnlContent As NEOc.clsDoubleBufferedPanel
    Friend WithEvents pnlToolBar As NEOc.clsDoubleBufferedPanel
    Friend WithEvents mnuPrincipalWindow As System.Windows.Forms.MenuStrip
End Class

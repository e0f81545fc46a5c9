<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsFrmDatagridTemplate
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
        Me.pnlTopBar = New System.Windows.Forms.Panel()
        Me.lblTopBarTitle = New System.Windows.Forms.Label()
        Me.tsToolBar = New System.Windows.Forms.ToolStrip()
        Me.pnlContent = New System.Windows.Forms.Panel()
        Me.pnlBottomBarMain = New NEOc.clsDoubleBufferedPanel()
        Me.pnlBottomBarStatus = New NEOc.clsDoubleBufferedFlowLayoutPanel()
        Me._lblExtraInfo = New System.Windows.Forms.Label()
        Me.lblBottomBarStatus = New System.Windows.Forms.Label()
        Me.dgvShowInfo = New NEOc.clsDoubleBufferedDatagrid()
        Me.pnlSpecialParameters = New System.Windows.Forms.Panel()
        Me.tsToolBar2 = New System.Windows.Forms.ToolStrip()
        Me.pnlTopBar.SuspendLayout()
        Me.pnlContent.SuspendLayout()
        Me.pnlBottomBarMain.SuspendLayout()
        Me.pnlBottomBarStatus.SuspendLayout()
        CType(Me.dgvShowInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTopBar
        '
        Me.pnlTopBar.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlTopBar.Controls.Add(Me.lblTopBarTitle)
        Me.pnlTopBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTopBar.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopBar.Name = "pnlTopBar"
        Me.pnlTopBar.Size = New System.Drawing.Size(480, 20)
        Me.pnlTopBar.TabIndex = 0
        '
        'lblTopBarTitle
        '
        Me.lblTopBarTitle.AutoSize = True
        Me.lblTopBarTitle.Location = New System.Drawing.Point(3, 4)
        Me.lblTopBarTitle.Name = "lblTopBarTitle"
        Me.lblTopBarTitle.Size = New System.Drawing.Size(39, 13)
        Me.lblTopBarTitle.TabIndex = 0
        Me.lblTopBarTitle.Text = "Label1"
        '
        'tsToolBar
        '
        Me.tsToolBar.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.tsToolBar.GripMargin = New System.Windows.Forms.Padding(0)
        Me.tsToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsToolBar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tsToolBar.Location = New System.Drawing.Point(0, 0)
        Me.tsToolBar.MinimumSize = New System.Drawing.Size(0, 25)
        Me.tsToolBar.Name = "tsToolBar"
        Me.tsToolBar.Padding = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.tsToolBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.tsToolBar.Size = New System.Drawing.Size(480, 26)
        Me.tsToolBar.TabIndex = 1
        Me.tsToolBar.Text = "ToolStrip1"
        Me.tsToolBar.Visible = False
        '
        'pnlContent
        '
        Me.pnlContent.Controls.Add(Me.dgvShowInfo)
        Me.pnlContent.Controls.Add(Me.pnlBottomBarMain)
        Me.pnlContent.Controls.Add(Me.pnlSpecialParameters)
        Me.pnlContent.Controls.Add(Me.tsToolBar)
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(0, 20)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(480, 542)
        Me.pnlContent.TabIndex = 3
        '
        'pnlBottomBarMain
        '
        Me.pnlBottomBarMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlBottomBarMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlBottomBarMain.Controls.Add(Me.pnlBottomBarStatus)
        Me.pnlBottomBarMain.Controls.Add(Me.lblBottomBarStatus)
        Me.pnlBottomBarMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomBarMain.Location = New System.Drawing.Point(0, 518)
        Me.pnlBottomBarMain.Name = "pnlBottomBarMain"
        Me.pnlBottomBarMain.Padding = New System.Windows.Forms.Padding(1)
        Me.pnlBottomBarMain.Size = New System.Drawing.Size(480, 24)
        Me.pnlBottomBarMain.TabIndex = 4
        Me.pnlBottomBarMain.Visible = False
        '
        'pnlBottomBarStatus
        '
        Me.pnlBottomBarStatus.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlBottomBarStatus.Controls.Add(Me._lblExtraInfo)
        Me.pnlBottomBarStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomBarStatus.Location = New System.Drawing.Point(1, 1)
        Me.pnlBottomBarStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlBottomBarStatus.Name = "pnlBottomBarStatus"
        Me.pnlBottomBarStatus.Size = New System.Drawing.Size(478, 22)
        Me.pnlBottomBarStatus.TabIndex = 2
        '
        '_lblExtraInfo
        '
        Me._lblExtraInfo.AutoSize = True
        Me._lblExtraInfo.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblExtraInfo.Location = New System.Drawing.Point(10, 2)
        Me._lblExtraInfo.Margin = New System.Windows.Forms.Padding(10, 2, 0, 0)
        Me._lblExtraInfo.Name = "_lblExtraInfo"
        Me._lblExtraInfo.Size = New System.Drawing.Size(17, 17)
        Me._lblExtraInfo.TabIndex = 22
        Me._lblExtraInfo.Text = "..."
        '
        'lblBottomBarStatus
        '
        Me.lblBottomBarStatus.AutoSize = True
        Me.lblBottomBarStatus.Location = New System.Drawing.Point(4, 3)
        Me.lblBottomBarStatus.Name = "lblBottomBarStatus"
        Me.lblBottomBarStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblBottomBarStatus.TabIndex = 1
        '
        'dgvShowInfo
        '
        Me.dgvShowInfo.BackgroundColor = System.Drawing.Color.White
        Me.dgvShowInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvShowInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvShowInfo.editNext = False
        Me.dgvShowInfo.Location = New System.Drawing.Point(0, 44)
        Me.dgvShowInfo.Name = "dgvShowInfo"
        Me.dgvShowInfo.rowAddPresent = False
        Me.dgvShowInfo.Size = New System.Drawing.Size(480, 474)
        Me.dgvShowInfo.TabIndex = 2
        '
        'pnlSpecialParameters
        '
        Me.pnlSpecialParameters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSpecialParameters.Location = New System.Drawing.Point(0, 0)
        Me.pnlSpecialParameters.Name = "pnlSpecialParameters"
        Me.pnlSpecialParameters.Size = New System.Drawing.Size(480, 44)
        Me.pnlSpecialParameters.TabIndex = 3
        Me.pnlSpecialParameters.Visible = False
        '
        'tsToolBar2
        '
        Me.tsToolBar2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.tsToolBar2.GripMargin = New System.Windows.Forms.Padding(0)
        Me.tsToolBar2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsToolBar2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tsToolBar2.Location = New System.Drawing.Point(0, 0)
        Me.tsToolBar2.MinimumSize = New System.Drawing.Size(0, 25)
        Me.tsToolBar2.Name = "tsToolBar2"
        Me.tsToolBar2.Padding = New System.Windows.Forms.Padding(2)
        Me.tsToolBar2.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.tsToolBar2.Size = New System.Drawing.Size(480, 25)
        Me.tsToolBar2.TabIndex = 4
        Me.tsToolBar2.Text = "ToolStrip2"
        Me.tsToolBar2.Visible = False
        '
        'clsFrmDatagridTemplate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(480, 562)
        Me.Controls.Add(Me.pnlContent)
        Me.Controls.Add(Me.pnlTopBar)
        Me.Controls.Add(Me.tsToolBar2)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "clsFrmDatagridTemplate"
        Me.Text = "frmRightTemplate"
        Me.pnlTopBar.ResumeLayout(False)
        Me.pnlTopBar.PerformLayout()
        Me.pnlContent.ResumeLayout(False)
        Me.pnlContent.PerformLayout()
        Me.pnlBottomBarMain.ResumeLayout(False)
        Me.pnlBottomBarMain.PerformLayout()
        Me.pnlBottomBarStatus.ResumeLayout(False)
        Me.pnlBottomBarStatus.PerformLayout()
        CType(Me.dgvShowInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlTopBar As System.Windows.Forms.Panel
    Friend WithEvents dgvShowInfo As clsDoubleBufferedDatagrid
    Friend WithEvents lblTopBarTitle As System.Windows.Forms.Label
    Friend WithEvents tsToolBar As System.Windows.Forms.ToolStrip
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents tsToolBar2 As System.Windows.Forms.ToolStrip
    Friend WithEvents pnlSpecialParameters As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomBarMain As clsDoubleBufferedPanel
    Friend WithEvents pnlBottomBarStatus As clsDoubleBufferedFlowLayoutPanel
    Friend WithEvents _lblExtraInfo As System.Windows.Forms.Label
    Friend WithEvents lblBottomBarStatus As System.Windows.Forms.Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWelcome
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblNewProject = New System.Windows.Forms.Label()
        Me.btnOpenDiscover = New System.Windows.Forms.Button()
        Me.ToolTipWelcome = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnBrowseFiles = New System.Windows.Forms.Button()
        Me.lblRecentProjects = New System.Windows.Forms.Label()
        Me.lbxRecentProjects = New System.Windows.Forms.ListBox()
        Me.btnOpenSelected = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblFirmwareUpdate = New System.Windows.Forms.Label()
        Me.btnOpenFirmwareUpdate = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblNewProject
        '
        Me.lblNewProject.Location = New System.Drawing.Point(66, 2)
        Me.lblNewProject.Name = "lblNewProject"
        Me.lblNewProject.Size = New System.Drawing.Size(319, 23)
        Me.lblNewProject.TabIndex = 9
        Me.lblNewProject.Text = "New Project"
        Me.lblNewProject.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnOpenDiscover
        '
        Me.btnOpenDiscover.BackColor = System.Drawing.Color.White
        Me.btnOpenDiscover.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenDiscover.Image = My.Resources.Resources.searchIcon
        Me.btnOpenDiscover.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOpenDiscover.Location = New System.Drawing.Point(115, 29)
        Me.btnOpenDiscover.Name = "btnOpenDiscover"
        Me.btnOpenDiscover.Size = New System.Drawing.Size(223, 30)
        Me.btnOpenDiscover.TabIndex = 4
        Me.btnOpenDiscover.Text = "New Discover"
        Me.btnOpenDiscover.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblNewProject)
        Me.Panel1.Controls.Add(Me.btnOpenDiscover)
        Me.Panel1.ForeColor = System.Drawing.Color.Black
        Me.Panel1.Location = New System.Drawing.Point(14, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(453, 76)
        Me.Panel1.TabIndex = 8
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnBrowseFiles)
        Me.Panel2.Controls.Add(Me.lblRecentProjects)
        Me.Panel2.Controls.Add(Me.lbxRecentProjects)
        Me.Panel2.Controls.Add(Me.btnOpenSelected)
        Me.Panel2.ForeColor = System.Drawing.Color.Black
        Me.Panel2.Location = New System.Drawing.Point(14, 107)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(453, 216)
        Me.Panel2.TabIndex = 9
        '
        'btnBrowseFiles
        '
        Me.btnBrowseFiles.BackColor = System.Drawing.Color.White
        Me.btnBrowseFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrowseFiles.Image = My.Resources.Resources.openIcon
        Me.btnBrowseFiles.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBrowseFiles.Location = New System.Drawing.Point(115, 169)
        Me.btnBrowseFiles.Name = "btnBrowseFiles"
        Me.btnBrowseFiles.Size = New System.Drawing.Size(223, 30)
        Me.btnBrowseFiles.TabIndex = 14
        Me.btnBrowseFiles.Text = "Browse Files"
        Me.btnBrowseFiles.UseVisualStyleBackColor = False
        '
        'lblRecentProjects
        '
        Me.lblRecentProjects.Location = New System.Drawing.Point(66, 3)
        Me.lblRecentProjects.Name = "lblRecentProjects"
        Me.lblRecentProjects.Size = New System.Drawing.Size(319, 23)
        Me.lblRecentProjects.TabIndex = 13
        Me.lblRecentProjects.Text = "Recent Projects"
        Me.lblRecentProjects.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbxRecentProjects
        '
        Me.lbxRecentProjects.FormattingEnabled = True
        Me.lbxRecentProjects.HorizontalScrollbar = True
        Me.lbxRecentProjects.Location = New System.Drawing.Point(15, 31)
        Me.lbxRecentProjects.Name = "lbxRecentProjects"
        Me.lbxRecentProjects.Size = New System.Drawing.Size(420, 95)
        Me.lbxRecentProjects.TabIndex = 11
        '
        'btnOpenSelected
        '
        Me.btnOpenSelected.BackColor = System.Drawing.Color.White
        Me.btnOpenSelected.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenSelected.Image = My.Resources.Resources.openIcon
        Me.btnOpenSelected.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOpenSelected.Location = New System.Drawing.Point(115, 133)
        Me.btnOpenSelected.Name = "btnOpenSelected"
        Me.btnOpenSelected.Size = New System.Drawing.Size(223, 30)
        Me.btnOpenSelected.TabIndex = 12
        Me.btnOpenSelected.Text = "Open Selected"
        Me.btnOpenSelected.UseVisualStyleBackColor = False
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.White
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.lblFirmwareUpdate)
        Me.Panel3.Controls.Add(Me.btnOpenFirmwareUpdate)
        Me.Panel3.ForeColor = System.Drawing.Color.Black
        Me.Panel3.Location = New System.Drawing.Point(14, 338)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(453, 76)
        Me.Panel3.TabIndex = 10
        '
        'lblFirmwareUpdate
        '
        Me.lblFirmwareUpdate.Location = New System.Drawing.Point(66, 2)
        Me.lblFirmwareUpdate.Name = "lblFirmwareUpdate"
        Me.lblFirmwareUpdate.Size = New System.Drawing.Size(319, 23)
        Me.lblFirmwareUpdate.TabIndex = 9
        Me.lblFirmwareUpdate.Text = "Firmware Updates"
        Me.lblFirmwareUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnOpenFirmwareUpdate
        '
        Me.btnOpenFirmwareUpdate.AutoSize = True
        Me.btnOpenFirmwareUpdate.BackColor = System.Drawing.Color.White
        Me.btnOpenFirmwareUpdate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenFirmwareUpdate.Image = My.Resources.Resources.updateFwIcon
        Me.btnOpenFirmwareUpdate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOpenFirmwareUpdate.Location = New System.Drawing.Point(75, 29)
        Me.btnOpenFirmwareUpdate.Name = "btnOpenFirmwareUpdate"
        Me.btnOpenFirmwareUpdate.Size = New System.Drawing.Size(300, 30)
        Me.btnOpenFirmwareUpdate.TabIndex = 4
        Me.btnOpenFirmwareUpdate.Text = "Update Devices Firmware"
        Me.btnOpenFirmwareUpdate.UseVisualStyleBackColor = False
        '
        'frmWelcome
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(480, 430)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmWelcome"
        Me.Text = "frmWelcome"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblNewProject As System.Windows.Forms.Label
    Friend WithEvents ToolTipWelcome As System.Windows.Forms.ToolTip
    Friend WithEvents btnOpenDiscover As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnBrowseFiles As System.Windows.Forms.Button
    Friend WithEvents lblRecentProjects As System.Windows.Forms.Label
    Friend WithEvents lbxRecentProjects As System.Windows.Forms.ListBox
    Friend WithEvents btnOpenSelected As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lblFirmwareUpdate As System.Windows.Forms.Label
    Friend WithEvents btnOpenFirmwareUpdate As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMasterBackUpEditor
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
        Me.lblMasterBackupConfig = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.tbxBackupIP = New System.Windows.Forms.TextBox()
        Me.lblBackupIP = New System.Windows.Forms.Label()
        Me.tbxMasterIP = New System.Windows.Forms.TextBox()
        Me.lblMasterIP = New System.Windows.Forms.Label()
        Me.chkEnableMasterBackup = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblMasterBackupConfig)
        Me.Panel1.Location = New System.Drawing.Point(11, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(208, 39)
        Me.Panel1.TabIndex = 22
        '
        'lblMasterBackupConfig
        '
        Me.lblMasterBackupConfig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMasterBackupConfig.Location = New System.Drawing.Point(3, 8)
        Me.lblMasterBackupConfig.Name = "lblMasterBackupConfig"
        Me.lblMasterBackupConfig.Size = New System.Drawing.Size(203, 20)
        Me.lblMasterBackupConfig.TabIndex = 17
        Me.lblMasterBackupConfig.Text = "lblMasterBackupConfig"
        Me.lblMasterBackupConfig.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.tbxBackupIP)
        Me.Panel2.Controls.Add(Me.lblBackupIP)
        Me.Panel2.Controls.Add(Me.tbxMasterIP)
        Me.Panel2.Controls.Add(Me.lblMasterIP)
        Me.Panel2.Controls.Add(Me.chkEnableMasterBackup)
        Me.Panel2.Location = New System.Drawing.Point(10, 51)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(208, 173)
        Me.Panel2.TabIndex = 23
        '
        'tbxBackupIP
        '
        Me.tbxBackupIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxBackupIP.Location = New System.Drawing.Point(26, 128)
        Me.tbxBackupIP.MaxLength = 15
        Me.tbxBackupIP.Name = "tbxBackupIP"
        Me.tbxBackupIP.Size = New System.Drawing.Size(127, 20)
        Me.tbxBackupIP.TabIndex = 2
        Me.tbxBackupIP.Text = "0.0.0.0"
        '
        'lblBackupIP
        '
        Me.lblBackupIP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBackupIP.Location = New System.Drawing.Point(23, 105)
        Me.lblBackupIP.Name = "lblBackupIP"
        Me.lblBackupIP.Size = New System.Drawing.Size(159, 20)
        Me.lblBackupIP.TabIndex = 20
        Me.lblBackupIP.Text = "lblBackupIP"
        Me.lblBackupIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbxMasterIP
        '
        Me.tbxMasterIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxMasterIP.Location = New System.Drawing.Point(26, 72)
        Me.tbxMasterIP.MaxLength = 15
        Me.tbxMasterIP.Name = "tbxMasterIP"
        Me.tbxMasterIP.Size = New System.Drawing.Size(127, 20)
        Me.tbxMasterIP.TabIndex = 1
        Me.tbxMasterIP.Text = "0.0.0.0"
        '
        'lblMasterIP
        '
        Me.lblMasterIP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMasterIP.Location = New System.Drawing.Point(23, 49)
        Me.lblMasterIP.Name = "lblMasterIP"
        Me.lblMasterIP.Size = New System.Drawing.Size(159, 20)
        Me.lblMasterIP.TabIndex = 18
        Me.lblMasterIP.Text = "lblMasterIP"
        Me.lblMasterIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEnableMasterBackup
        '
        Me.chkEnableMasterBackup.AutoSize = True
        Me.chkEnableMasterBackup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkEnableMasterBackup.Location = New System.Drawing.Point(26, 19)
        Me.chkEnableMasterBackup.Name = "chkEnableMasterBackup"
        Me.chkEnableMasterBackup.Size = New System.Drawing.Size(143, 17)
        Me.chkEnableMasterBackup.TabIndex = 0
        Me.chkEnableMasterBackup.Text = "chkEnableMasterBackup"
        Me.chkEnableMasterBackup.UseVisualStyleBackColor = True
        '
        'frmMasterBackUpEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(229, 231)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMasterBackUpEditor"
        Me.Text = "frmMasterBackUpEditor"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblMasterBackupConfig As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chkEnableMasterBackup As System.Windows.Forms.CheckBox
    Friend WithEvents tbxBackupIP As System.Windows.Forms.TextBox
    Friend WithEvents lblBackupIP As System.Windows.Forms.Label
    Friend WithEvents tbxMasterIP As System.Windows.Forms.TextBox
    Friend WithEvents lblMasterIP As System.Windows.Forms.Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmECloud
    Inherits System.Windows.Forms.Form

    'Form sobrescribe a Dispose para limpiar la lista de componentes.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmECloud))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlCloudConnectionSystems = New System.Windows.Forms.Panel()
        Me.tlpECloudUserInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.flpECloudUserAccount = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblECloudUserAccountLabel = New System.Windows.Forms.Label()
        Me.lblECloudUserAccount = New System.Windows.Forms.Label()
        Me.flpECloudUserEmail = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblECloudUserEmailLabel = New System.Windows.Forms.Label()
        Me.lblECloudUserEmail = New System.Windows.Forms.Label()
        Me.flpECloudUserProfile = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblECloudUserProfileLabel = New System.Windows.Forms.Label()
        Me.lblEcloudUserProfile = New System.Windows.Forms.Label()
        Me.flpECloudUserName = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblECloudUserNameLabel = New System.Windows.Forms.Label()
        Me.lblECloudUserName = New System.Windows.Forms.Label()
        Me.lblSystemsCount = New System.Windows.Forms.Label()
        Me.dgvAllSystems = New NEOc.clsDoubleBufferedDatagrid()
        Me.colUserSystemsUid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserSystemsPartner = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserSystemsAccount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserSystemsName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserSystemsProject = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserSystemsCountry = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserSystemsLocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserSystemsSerialNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserSystemsLastSeen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserSystemsConnected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colUserSystemsEnabled = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colUserSystemsExpired = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblCloudConnection2 = New System.Windows.Forms.Label()
        Me.pbxClearFilter = New System.Windows.Forms.PictureBox()
        Me.lblECoreSystemsList = New System.Windows.Forms.Label()
        Me.btnCloudConnect = New System.Windows.Forms.Button()
        Me.btnBackFromCloudConnectionSystems = New System.Windows.Forms.Button()
        Me.tbxSearch = New System.Windows.Forms.TextBox()
        Me.pnlCloudConnectionLogin = New System.Windows.Forms.Panel()
        Me.lblCloudConnection1 = New System.Windows.Forms.Label()
        Me.lblCloudConnectionPass = New System.Windows.Forms.Label()
        Me.lblCloudConnectionUser = New System.Windows.Forms.Label()
        Me.btnCloudLogin = New System.Windows.Forms.Button()
        Me.btnBackFromCloudConnectionLogin = New System.Windows.Forms.Button()
        Me.tbxCloudUserPassword = New System.Windows.Forms.TextBox()
        Me.tbxCloudUserName = New System.Windows.Forms.TextBox()
        Me.pnlChooseConnection = New System.Windows.Forms.Panel()
        Me.lblConnectionMode = New System.Windows.Forms.Label()
        Me.btnCloudConnection = New System.Windows.Forms.Button()
        Me.btnLocalConnection = New System.Windows.Forms.Button()
        Me.pnlCloudConnectionSystems.SuspendLayout()
        Me.tlpECloudUserInfo.SuspendLayout()
        Me.flpECloudUserAccount.SuspendLayout()
        Me.flpECloudUserEmail.SuspendLayout()
        Me.flpECloudUserProfile.SuspendLayout()
        Me.flpECloudUserName.SuspendLayout()
        CType(Me.dgvAllSystems, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxClearFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCloudConnectionLogin.SuspendLayout()
        Me.pnlChooseConnection.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCloudConnectionSystems
        '
        resources.ApplyResources(Me.pnlCloudConnectionSystems, "pnlCloudConnectionSystems")
        Me.pnlCloudConnectionSystems.BackColor = System.Drawing.Color.White
        Me.pnlCloudConnectionSystems.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCloudConnectionSystems.Controls.Add(Me.tlpECloudUserInfo)
        Me.pnlCloudConnectionSystems.Controls.Add(Me.lblSystemsCount)
        Me.pnlCloudConnectionSystems.Controls.Add(Me.dgvAllSystems)
        Me.pnlCloudConnectionSystems.Controls.Add(Me.PictureBox1)
        Me.pnlCloudConnectionSystems.Controls.Add(Me.lblCloudConnection2)
        Me.pnlCloudConnectionSystems.Controls.Add(Me.pbxClearFilter)
        Me.pnlCloudConnectionSystems.Controls.Add(Me.lblECoreSystemsList)
        Me.pnlCloudConnectionSystems.Controls.Add(Me.btnCloudConnect)
        Me.pnlCloudConnectionSystems.Controls.Add(Me.btnBackFromCloudConnectionSystems)
        Me.pnlCloudConnectionSystems.Controls.Add(Me.tbxSearch)
        Me.pnlCloudConnectionSystems.ForeColor = System.Drawing.Color.Black
        Me.pnlCloudConnectionSystems.Name = "pnlCloudConnectionSystems"
        '
        'tlpECloudUserInfo
        '
        resources.ApplyResources(Me.tlpECloudUserInfo, "tlpECloudUserInfo")
        Me.tlpECloudUserInfo.Controls.Add(Me.flpECloudUserAccount, 0, 2)
        Me.tlpECloudUserInfo.Controls.Add(Me.flpECloudUserEmail, 0, 1)
        Me.tlpECloudUserInfo.Controls.Add(Me.flpECloudUserProfile, 0, 3)
        Me.tlpECloudUserInfo.Controls.Add(Me.flpECloudUserName, 0, 0)
        Me.tlpECloudUserInfo.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.tlpECloudUserInfo.Name = "tlpECloudUserInfo"
        '
        'flpECloudUserAccount
        '
        resources.ApplyResources(Me.flpECloudUserAccount, "flpECloudUserAccount")
        Me.flpECloudUserAccount.Controls.Add(Me.lblECloudUserAccountLabel)
        Me.flpECloudUserAccount.Controls.Add(Me.lblECloudUserAccount)
        Me.flpECloudUserAccount.Name = "flpECloudUserAccount"
        '
        'lblECloudUserAccountLabel
        '
        resources.ApplyResources(Me.lblECloudUserAccountLabel, "lblECloudUserAccountLabel")
        Me.lblECloudUserAccountLabel.Name = "lblECloudUserAccountLabel"
        '
        'lblECloudUserAccount
        '
        resources.ApplyResources(Me.lblECloudUserAccount, "lblECloudUserAccount")
        Me.lblECloudUserAccount.BackColor = System.Drawing.Color.Transparent
        Me.lblECloudUserAccount.Name = "lblECloudUserAccount"
        '
        'flpECloudUserEmail
        '
        resources.ApplyResources(Me.flpECloudUserEmail, "flpECloudUserEmail")
        Me.flpECloudUserEmail.Controls.Add(Me.lblECloudUserEmailLabel)
        Me.flpECloudUserEmail.Controls.Add(Me.lblECloudUserEmail)
        Me.flpECloudUserEmail.Name = "flpECloudUserEmail"
        '
        'lblECloudUserEmailLabel
        '
        resources.ApplyResources(Me.lblECloudUserEmailLabel, "lblECloudUserEmailLabel")
        Me.lblECloudUserEmailLabel.Name = "lblECloudUserEmailLabel"
        '
        'lblECloudUserEmail
        '
        resources.ApplyResources(Me.lblECloudUserEmail, "lblECloudUserEmail")
        Me.lblECloudUserEmail.BackColor = System.Drawing.Color.Transparent
        Me.lblECloudUserEmail.Name = "lblECloudUserEmail"
        '
        'flpECloudUserProfile
        '
        resources.ApplyResources(Me.flpECloudUserProfile, "flpECloudUserProfile")
        Me.flpECloudUserProfile.Controls.Add(Me.lblECloudUserProfileLabel)
        Me.flpECloudUserProfile.Controls.Add(Me.lblEcloudUserProfile)
        Me.flpECloudUserProfile.Name = "flpECloudUserProfile"
        '
        'lblECloudUserProfileLabel
        '
        resources.ApplyResources(Me.lblECloudUserProfileLabel, "lblECloudUserProfileLabel")
        Me.lblECloudUserProfileLabel.Name = "lblECloudUserProfileLabel"
        '
        'lblEcloudUserProfile
        '
        resources.ApplyResources(Me.lblEcloudUserProfile, "lblEcloudUserProfile")
        Me.lblEcloudUserProfile.BackColor = System.Drawing.Color.Transparent
        Me.lblEcloudUserProfile.Name = "lblEcloudUserProfile"
        '
        'flpECloudUserName
        '
        resources.ApplyResources(Me.flpECloudUserName, "flpECloudUserName")
        Me.flpECloudUserName.Controls.Add(Me.lblECloudUserNameLabel)
        Me.flpECloudUserName.Controls.Add(Me.lblECloudUserName)
        Me.flpECloudUserName.Name = "flpECloudUserName"
        '
        'lblECloudUserNameLabel
        '
        resources.ApplyResources(Me.lblECloudUserNameLabel, "lblECloudUserNameLabel")
        Me.lblECloudUserNameLabel.Name = "lblECloudUserNameLabel"
        '
        'lblECloudUserName
        '
        resources.ApplyResources(Me.lblECloudUserName, "lblECloudUserName")
        Me.lblECloudUserName.BackColor = System.Drawing.Color.Transparent
        Me.lblECloudUserName.Name = "lblECloudUserName"
        '
        'lblSystemsCount
        '
        resources.ApplyResources(Me.lblSystemsCount, "lblSystemsCount")
        Me.lblSystemsCount.Name = "lblSystemsCount"
        '
        'dgvAllSystems
        '
        Me.dgvAllSystems.AllowUserToAddRows = False
        Me.dgvAllSystems.AllowUserToDeleteRows = False
        Me.dgvAllSystems.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvAllSystems.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        resources.ApplyResources(Me.dgvAllSystems, "dgvAllSystems")
        Me.dgvAllSystems.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvAllSystems.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvAllSystems.BackgroundColor = System.Drawing.Color.White
        Me.dgvAllSystems.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvAllSystems.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvAllSystems.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvAllSystems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvAllSystems.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colUserSystemsUid, Me.colUserSystemsPartner, Me.colUserSystemsAccount, Me.colUserSystemsName, Me.colUserSystemsProject, Me.colUserSystemsCountry, Me.colUserSystemsLocation, Me.colUserSystemsSerialNumber, Me.colUserSystemsLastSeen, Me.colUserSystemsConnected, Me.colUserSystemsEnabled, Me.colUserSystemsExpired})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.Padding = New System.Windows.Forms.Padding(3)
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvAllSystems.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgvAllSystems.editNext = False
        Me.dgvAllSystems.GridColor = System.Drawing.Color.White
        Me.dgvAllSystems.MultiSelect = False
        Me.dgvAllSystems.Name = "dgvAllSystems"
        Me.dgvAllSystems.ReadOnly = True
        Me.dgvAllSystems.rowAddPresent = False
        Me.dgvAllSystems.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvAllSystems.RowHeadersVisible = False
        Me.dgvAllSystems.RowTemplate.Height = 28
        Me.dgvAllSystems.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'colUserSystemsUid
        '
        Me.colUserSystemsUid.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUserSystemsUid.DataPropertyName = "uid"
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUserSystemsUid.DefaultCellStyle = DataGridViewCellStyle4
        Me.colUserSystemsUid.FillWeight = 173.0095!
        resources.ApplyResources(Me.colUserSystemsUid, "colUserSystemsUid")
        Me.colUserSystemsUid.Name = "colUserSystemsUid"
        Me.colUserSystemsUid.ReadOnly = True
        '
        'colUserSystemsPartner
        '
        Me.colUserSystemsPartner.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUserSystemsPartner.DataPropertyName = "parentName"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUserSystemsPartner.DefaultCellStyle = DataGridViewCellStyle5
        Me.colUserSystemsPartner.FillWeight = 146.3151!
        resources.ApplyResources(Me.colUserSystemsPartner, "colUserSystemsPartner")
        Me.colUserSystemsPartner.Name = "colUserSystemsPartner"
        Me.colUserSystemsPartner.ReadOnly = True
        '
        'colUserSystemsAccount
        '
        Me.colUserSystemsAccount.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUserSystemsAccount.DataPropertyName = "accountDisplay"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUserSystemsAccount.DefaultCellStyle = DataGridViewCellStyle6
        Me.colUserSystemsAccount.FillWeight = 120.565!
        resources.ApplyResources(Me.colUserSystemsAccount, "colUserSystemsAccount")
        Me.colUserSystemsAccount.Name = "colUserSystemsAccount"
        Me.colUserSystemsAccount.ReadOnly = True
        '
        'colUserSystemsName
        '
        Me.colUserSystemsName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUserSystemsName.DataPropertyName = "name"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUserSystemsName.DefaultCellStyle = DataGridViewCellStyle7
        Me.colUserSystemsName.FillWeight = 91.69726!
        resources.ApplyResources(Me.colUserSystemsName, "colUserSystemsName")
        Me.colUserSystemsName.Name = "colUserSystemsName"
        Me.colUserSystemsName.ReadOnly = True
        '
        'colUserSystemsProject
        '
        Me.colUserSystemsProject.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUserSystemsProject.DataPropertyName = "projectName"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUserSystemsProject.DefaultCellStyle = DataGridViewCellStyle8
        Me.colUserSystemsProject.FillWeight = 127.9041!
        resources.ApplyResources(Me.colUserSystemsProject, "colUserSystemsProject")
        Me.colUserSystemsProject.Name = "colUserSystemsProject"
        Me.colUserSystemsProject.ReadOnly = True
        '
        'colUserSystemsCountry
        '
        Me.colUserSystemsCountry.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUserSystemsCountry.DataPropertyName = "country"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUserSystemsCountry.DefaultCellStyle = DataGridViewCellStyle9
        Me.colUserSystemsCountry.FillWeight = 127.8607!
        resources.ApplyResources(Me.colUserSystemsCountry, "colUserSystemsCountry")
        Me.colUserSystemsCountry.Name = "colUserSystemsCountry"
        Me.colUserSystemsCountry.ReadOnly = True
        '
        'colUserSystemsLocation
        '
        Me.colUserSystemsLocation.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUserSystemsLocation.DataPropertyName = "location"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUserSystemsLocation.DefaultCellStyle = DataGridViewCellStyle10
        Me.colUserSystemsLocation.FillWeight = 127.8716!
        resources.ApplyResources(Me.colUserSystemsLocation, "colUserSystemsLocation")
        Me.colUserSystemsLocation.Name = "colUserSystemsLocation"
        Me.colUserSystemsLocation.ReadOnly = True
        '
        'colUserSystemsSerialNumber
        '
        Me.colUserSystemsSerialNumber.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUserSystemsSerialNumber.DataPropertyName = "serialNumber"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUserSystemsSerialNumber.DefaultCellStyle = DataGridViewCellStyle11
        Me.colUserSystemsSerialNumber.FillWeight = 91.69726!
        resources.ApplyResources(Me.colUserSystemsSerialNumber, "colUserSystemsSerialNumber")
        Me.colUserSystemsSerialNumber.Name = "colUserSystemsSerialNumber"
        Me.colUserSystemsSerialNumber.ReadOnly = True
        '
        'colUserSystemsLastSeen
        '
        Me.colUserSystemsLastSeen.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUserSystemsLastSeen.DataPropertyName = "lastConnectionDate"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colUserSystemsLastSeen.DefaultCellStyle = DataGridViewCellStyle12
        Me.colUserSystemsLastSeen.FillWeight = 98.41848!
        resources.ApplyResources(Me.colUserSystemsLastSeen, "colUserSystemsLastSeen")
        Me.colUserSystemsLastSeen.Name = "colUserSystemsLastSeen"
        Me.colUserSystemsLastSeen.ReadOnly = True
        '
        'colUserSystemsConnected
        '
        Me.colUserSystemsConnected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colUserSystemsConnected.DataPropertyName = "connected"
        resources.ApplyResources(Me.colUserSystemsConnected, "colUserSystemsConnected")
        Me.colUserSystemsConnected.Name = "colUserSystemsConnected"
        Me.colUserSystemsConnected.ReadOnly = True
        Me.colUserSystemsConnected.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colUserSystemsConnected.TrueValue = ""
        '
        'colUserSystemsEnabled
        '
        Me.colUserSystemsEnabled.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colUserSystemsEnabled.DataPropertyName = "enabled"
        resources.ApplyResources(Me.colUserSystemsEnabled, "colUserSystemsEnabled")
        Me.colUserSystemsEnabled.Name = "colUserSystemsEnabled"
        Me.colUserSystemsEnabled.ReadOnly = True
        Me.colUserSystemsEnabled.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colUserSystemsExpired
        '
        Me.colUserSystemsExpired.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colUserSystemsExpired.DataPropertyName = "expired"
        resources.ApplyResources(Me.colUserSystemsExpired, "colUserSystemsExpired")
        Me.colUserSystemsExpired.Name = "colUserSystemsExpired"
        Me.colUserSystemsExpired.ReadOnly = True
        Me.colUserSystemsExpired.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colUserSystemsExpired.TrueValue = ""
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.searchIcon
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'lblCloudConnection2
        '
        resources.ApplyResources(Me.lblCloudConnection2, "lblCloudConnection2")
        Me.lblCloudConnection2.BackColor = System.Drawing.Color.Transparent
        Me.lblCloudConnection2.Name = "lblCloudConnection2"
        '
        'pbxClearFilter
        '
        resources.ApplyResources(Me.pbxClearFilter, "pbxClearFilter")
        Me.pbxClearFilter.BackgroundImage = My.Resources.Resources.CancelIcon2
        Me.pbxClearFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbxClearFilter.Name = "pbxClearFilter"
        Me.pbxClearFilter.TabStop = False
        '
        'lblECoreSystemsList
        '
        resources.ApplyResources(Me.lblECoreSystemsList, "lblECoreSystemsList")
        Me.lblECoreSystemsList.Name = "lblECoreSystemsList"
        '
        'btnCloudConnect
        '
        resources.ApplyResources(Me.btnCloudConnect, "btnCloudConnect")
        Me.btnCloudConnect.BackColor = System.Drawing.Color.White
        Me.btnCloudConnect.Image = My.Resources.Resources.applyIcon2
        Me.btnCloudConnect.Name = "btnCloudConnect"
        Me.btnCloudConnect.UseVisualStyleBackColor = False
        '
        'btnBackFromCloudConnectionSystems
        '
        resources.ApplyResources(Me.btnBackFromCloudConnectionSystems, "btnBackFromCloudConnectionSystems")
        Me.btnBackFromCloudConnectionSystems.BackColor = System.Drawing.Color.White
        Me.btnBackFromCloudConnectionSystems.Name = "btnBackFromCloudConnectionSystems"
        Me.btnBackFromCloudConnectionSystems.UseVisualStyleBackColor = False
        '
        'tbxSearch
        '
        resources.ApplyResources(Me.tbxSearch, "tbxSearch")
        Me.tbxSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxSearch.Name = "tbxSearch"
        '
        'pnlCloudConnectionLogin
        '
        resources.ApplyResources(Me.pnlCloudConnectionLogin, "pnlCloudConnectionLogin")
        Me.pnlCloudConnectionLogin.BackColor = System.Drawing.Color.White
        Me.pnlCloudConnectionLogin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCloudConnectionLogin.Controls.Add(Me.lblCloudConnection1)
        Me.pnlCloudConnectionLogin.Controls.Add(Me.lblCloudConnectionPass)
        Me.pnlCloudConnectionLogin.Controls.Add(Me.lblCloudConnectionUser)
        Me.pnlCloudConnectionLogin.Controls.Add(Me.btnCloudLogin)
        Me.pnlCloudConnectionLogin.Controls.Add(Me.btnBackFromCloudConnectionLogin)
        Me.pnlCloudConnectionLogin.Controls.Add(Me.tbxCloudUserPassword)
        Me.pnlCloudConnectionLogin.Controls.Add(Me.tbxCloudUserName)
        Me.pnlCloudConnectionLogin.ForeColor = System.Drawing.Color.Black
        Me.pnlCloudConnectionLogin.Name = "pnlCloudConnectionLogin"
        '
        'lblCloudConnection1
        '
        resources.ApplyResources(Me.lblCloudConnection1, "lblCloudConnection1")
        Me.lblCloudConnection1.AutoEllipsis = True
        Me.lblCloudConnection1.Name = "lblCloudConnection1"
        '
        'lblCloudConnectionPass
        '
        resources.ApplyResources(Me.lblCloudConnectionPass, "lblCloudConnectionPass")
        Me.lblCloudConnectionPass.Name = "lblCloudConnectionPass"
        '
        'lblCloudConnectionUser
        '
        resources.ApplyResources(Me.lblCloudConnectionUser, "lblCloudConnectionUser")
        Me.lblCloudConnectionUser.Name = "lblCloudConnectionUser"
        '
        'btnCloudLogin
        '
        resources.ApplyResources(Me.btnCloudLogin, "btnCloudLogin")
        Me.btnCloudLogin.BackColor = System.Drawing.Color.White
        Me.btnCloudLogin.Image = My.Resources.Resources.applyIcon2
        Me.btnCloudLogin.Name = "btnCloudLogin"
        Me.btnCloudLogin.UseVisualStyleBackColor = False
        '
        'btnBackFromCloudConnectionLogin
        '
        resources.ApplyResources(Me.btnBackFromCloudConnectionLogin, "btnBackFromCloudConnectionLogin")
        Me.btnBackFromCloudConnectionLogin.BackColor = System.Drawing.Color.White
        Me.btnBackFromCloudConnectionLogin.Name = "btnBackFromCloudConnectionLogin"
        Me.btnBackFromCloudConnectionLogin.UseVisualStyleBackColor = False
        '
        'tbxCloudUserPassword
        '
        resources.ApplyResources(Me.tbxCloudUserPassword, "tbxCloudUserPassword")
        Me.tbxCloudUserPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxCloudUserPassword.Name = "tbxCloudUserPassword"
        '
        'tbxCloudUserName
        '
        resources.ApplyResources(Me.tbxCloudUserName, "tbxCloudUserName")
        Me.tbxCloudUserName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxCloudUserName.Name = "tbxCloudUserName"
        '
        'pnlChooseConnection
        '
        resources.ApplyResources(Me.pnlChooseConnection, "pnlChooseConnection")
        Me.pnlChooseConnection.BackColor = System.Drawing.Color.White
        Me.pnlChooseConnection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlChooseConnection.Controls.Add(Me.lblConnectionMode)
        Me.pnlChooseConnection.Controls.Add(Me.btnCloudConnection)
        Me.pnlChooseConnection.Controls.Add(Me.btnLocalConnection)
        Me.pnlChooseConnection.ForeColor = System.Drawing.Color.Black
        Me.pnlChooseConnection.Name = "pnlChooseConnection"
        '
        'lblConnectionMode
        '
        resources.ApplyResources(Me.lblConnectionMode, "lblConnectionMode")
        Me.lblConnectionMode.AutoEllipsis = True
        Me.lblConnectionMode.Name = "lblConnectionMode"
        '
        'btnCloudConnection
        '
        resources.ApplyResources(Me.btnCloudConnection, "btnCloudConnection")
        Me.btnCloudConnection.BackColor = System.Drawing.Color.White
        Me.btnCloudConnection.Image = My.Resources.Resources.applyIcon2
        Me.btnCloudConnection.Name = "btnCloudConnection"
        Me.btnCloudConnection.UseVisualStyleBackColor = False
        '
        'btnLocalConnection
        '
        resources.ApplyResources(Me.btnLocalConnection, "btnLocalConnection")
        Me.btnLocalConnection.BackColor = System.Drawing.Color.White
        Me.btnLocalConnection.Name = "btnLocalConnection"
        Me.btnLocalConnection.UseVisualStyleBackColor = False
        '
        'frmECloud
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.Controls.Add(Me.pnlCloudConnectionSystems)
        Me.Controls.Add(Me.pnlChooseConnection)
        Me.Controls.Add(Me.pnlCloudConnectionLogin)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmECloud"
        Me.pnlCloudConnectionSystems.ResumeLayout(False)
        Me.pnlCloudConnectionSystems.PerformLayout()
        Me.tlpECloudUserInfo.ResumeLayout(False)
        Me.tlpECloudUserInfo.PerformLayout()
        Me.flpECloudUserAccount.ResumeLayout(False)
        Me.flpECloudUserAccount.PerformLayout()
        Me.flpECloudUserEmail.ResumeLayout(False)
        Me.flpECloudUserEmail.PerformLayout()
        Me.flpECloudUserProfile.ResumeLayout(False)
        Me.flpECloudUserProfile.PerformLayout()
        Me.flpECloudUserName.ResumeLayout(False)
        Me.flpECloudUserName.PerformLayout()
        CType(Me.dgvAllSystems, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxClearFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCloudConnectionLogin.ResumeLayout(False)
        Me.pnlCloudConnectionLogin.PerformLayout()
        Me.pnlChooseConnection.ResumeLayout(False)
        Me.pnlChooseConnection.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class

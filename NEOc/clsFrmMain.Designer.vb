Partial Class clsFrmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(clsFrmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnuPrincipalViewVAS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalViewPAS = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrMaximized = New System.Windows.Forms.Timer(Me.components)
        Me.ttMainForm = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlMain = New clsDoubleBufferedPanel()
        Me.pnlContent = New clsDoubleBufferedPanel()
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.pnlBottomBarMain = New clsDoubleBufferedPanel()
        Me.pnlBottomBarStatus = New clsDoubleBufferedFlowLayoutPanel()
        Me._lblECloud = New System.Windows.Forms.Label()
        Me._lblECloud_State = New System.Windows.Forms.Label()
        Me._lblSysCtrl = New System.Windows.Forms.Label()
        Me._lblSysCtrl_Defined = New System.Windows.Forms.Label()
        Me._lblSysCtrl_Attached = New System.Windows.Forms.Label()
        Me._lblSysCtrl_Online = New System.Windows.Forms.Label()
        Me._lblSysLink = New System.Windows.Forms.Label()
        Me._lblSysLink_State = New System.Windows.Forms.Label()
        Me._lblSysData = New System.Windows.Forms.Label()
        Me._lblSysData_Updated = New System.Windows.Forms.Label()
        Me._lblBACKUP = New System.Windows.Forms.Label()
        Me._lblBACKUP_State = New System.Windows.Forms.Label()
        Me._lblEMG = New System.Windows.Forms.Label()
        Me._lblEMG_State = New System.Windows.Forms.Label()
        Me._lblFLT = New System.Windows.Forms.Label()
        Me._lblFLT_State = New System.Windows.Forms.Label()
        Me._lblDIS = New System.Windows.Forms.Label()
        Me._lblDIS_State = New System.Windows.Forms.Label()
        Me._lblEventsEditMode = New System.Windows.Forms.Label()
        Me._lblEventsEditMode_State = New System.Windows.Forms.Label()
        Me._lblUPDATING = New System.Windows.Forms.Label()
        Me._lblUPDATING_State = New System.Windows.Forms.Label()
        Me._lblMSGUPLOAD = New System.Windows.Forms.Label()
        Me._lblMSGUPLOAD_State = New System.Windows.Forms.Label()
        Me._lblExtraInfo = New System.Windows.Forms.Label()
        Me.lblBottomBarStatus = New System.Windows.Forms.Label()
        Me.pnlBottomBarResize = New clsDoubleBufferedPanel()
        Me.pbxWindowResize = New clsDoubleBufferedPictureBox()
        Me.pnlMenuPrincipal = New clsDoubleBufferedPanel()
        Me.pnlCurrentUser = New clsDoubleBufferedPanel()
        Me.lblUserAndProfile = New System.Windows.Forms.Label()
        Me.pbxUser = New clsDoubleBufferedPictureBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnNewPrj = New System.Windows.Forms.ToolStripButton()
        Me.btnOpenPrj = New System.Windows.Forms.ToolStripButton()
        Me.btnSavePrj = New System.Windows.Forms.ToolStripButton()
        Me.btnPrintPrj = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnDiscover = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnHideSystemTree = New System.Windows.Forms.ToolStripButton()
        Me.btnHideSelectionFilters = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnSystemDevicesView = New System.Windows.Forms.ToolStripButton()
        Me.btnPAVAview = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnGoController = New System.Windows.Forms.ToolStripButton()
        Me.btnGoExtensions = New System.Windows.Forms.ToolStripButton()
        Me.btnGoMics = New System.Windows.Forms.ToolStripButton()
        Me.btnGoPAZC = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnGoMicsVA = New System.Windows.Forms.ToolStripButton()
        Me.btnGoMicsPA = New System.Windows.Forms.ToolStripButton()
        Me.btnGoMsg = New System.Windows.Forms.ToolStripButton()
        Me.btnGoZones = New System.Windows.Forms.ToolStripButton()
        Me.btnGoEvents = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnUploadAudioFiles = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblEventsEdit = New System.Windows.Forms.ToolStripLabel()
        Me.btnEnterEditMode = New System.Windows.Forms.ToolStripButton()
        Me.btnExitEditModeConfirm = New System.Windows.Forms.ToolStripButton()
        Me.btnExitEditModeDiscard = New System.Windows.Forms.ToolStripButton()
        Me.mnuPrincipal = New System.Windows.Forms.MenuStrip()
        Me.mnuPrincipalProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalProjectNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalProjectOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalProjectClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalProjectSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalProjectSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalProjectPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalProjectPrintToFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalRecentProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalProjectChangeConnectionModeTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalProjectExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalProjectRestart = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalViewPAVA = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalViewDevices = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalViewHideShowSystemTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalViewHideShowSelectionFilters = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsImportSystem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsExportSystem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsUnlinkSystem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalToolsSearchSystemDevices = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsUpdateDevices = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalToolsExportEvents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsImportEvents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsResetEvents = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalToolsUploadProjectBackup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsUploadProjectBackupMain = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsUploadProjectBackupBackup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsDownloadProjectBackup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsDownloadProjectBackupMain = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsDownloadProjectBackupBackup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsRemoveProjectBackup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsRemoveProjectBackupMain = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsRemoveProjectBackupBackup = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalToolsPreferences = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsExportPreferences = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalToolsImportPreferences = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalHelpHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalHelpSupport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrincipalHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrincipalHelpUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlMainTopConnection = New clsDoubleBufferedPanel()
        Me.lblConnectionInfo = New System.Windows.Forms.Label()
        Me.pbxTopBarMeldarelLogo = New System.Windows.Forms.PictureBox()
        Me.pnlTopBar = New clsDoubleBufferedPanel()
        Me.pnlTopBarRight = New clsDoubleBufferedPanel()
        Me.pnlTopBarRight1 = New clsDoubleBufferedPanel()
        Me.pbxWindowIcon1 = New clsDoubleBufferedPictureBox()
        Me.pnlTopBarRight2 = New clsDoubleBufferedPanel()
        Me.pbxWindowIcon2 = New clsDoubleBufferedPictureBox()
        Me.pnlTopBarRight3 = New clsDoubleBufferedPanel()
        Me.pbxWindowIcon3 = New clsDoubleBufferedPictureBox()
        Me.pnltopBarMiddle = New clsDoubleBufferedPanel()
        Me.lblWindowTitle = New System.Windows.Forms.Label()
        Me.pnlTopBarLeft = New clsDoubleBufferedPanel()
        Me.pbxAppIcon = New clsDoubleBufferedPictureBox()
        Me.pnlMain.SuspendLayout()
        Me.pnlContent.SuspendLayout()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.SuspendLayout()
        Me.pnlBottomBarMain.SuspendLayout()
        Me.pnlBottomBarStatus.SuspendLayout()
        Me.pnlBottomBarResize.SuspendLayout()
        CType(Me.pbxWindowResize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMenuPrincipal.SuspendLayout()
        Me.pnlCurrentUser.SuspendLayout()
        CType(Me.pbxUser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.mnuPrincipal.SuspendLayout()
        Me.pnlMainTopConnection.SuspendLayout()
        CType(Me.pbxTopBarMeldarelLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopBar.SuspendLayout()
        Me.pnlTopBarRight.SuspendLayout()
        Me.pnlTopBarRight1.SuspendLayout()
        CType(Me.pbxWindowIcon1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopBarRight2.SuspendLayout()
        CType(Me.pbxWindowIcon2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopBarRight3.SuspendLayout()
        CType(Me.pbxWindowIcon3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnltopBarMiddle.SuspendLayout()
        Me.pnlTopBarLeft.SuspendLayout()
        CType(Me.pbxAppIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuPrincipalViewVAS
        '
        Me.mnuPrincipalViewVAS.Checked = True
        Me.mnuPrincipalViewVAS.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuPrincipalViewVAS.Image = CType(resources.GetObject("mnuPrincipalViewVAS.Image"), System.Drawing.Image)
        Me.mnuPrincipalViewVAS.Name = "mnuPrincipalViewVAS"
        Me.mnuPrincipalViewVAS.Size = New System.Drawing.Size(193, 22)
        Me.mnuPrincipalViewVAS.Text = "&Voice Alarm System"
        '
        'mnuPrincipalViewPAS
        '
        Me.mnuPrincipalViewPAS.Checked = True
        Me.mnuPrincipalViewPAS.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuPrincipalViewPAS.Image = CType(resources.GetObject("mnuPrincipalViewPAS.Image"), System.Drawing.Image)
        Me.mnuPrincipalViewPAS.Name = "mnuPrincipalViewPAS"
        Me.mnuPrincipalViewPAS.Size = New System.Drawing.Size(193, 22)
        Me.mnuPrincipalViewPAS.Text = "&Public Address System"
        '
        'tmrMaximized
        '
        Me.tmrMaximized.Enabled = True
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.Black
        Me.pnlMain.Controls.Add(Me.pnlContent)
        Me.pnlMain.Controls.Add(Me.pnlBottomBarMain)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.ForeColor = System.Drawing.Color.Black
        Me.pnlMain.Location = New System.Drawing.Point(1, 103)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Padding = New System.Windows.Forms.Padding(1, 0, 1, 1)
        Me.pnlMain.Size = New System.Drawing.Size(898, 496)
        Me.pnlMain.TabIndex = 3
        '
        'pnlContent
        '
        Me.pnlContent.BackColor = System.Drawing.Color.White
        Me.pnlContent.Controls.Add(Me.scMain)
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(1, 0)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(896, 471)
        Me.pnlContent.TabIndex = 3
        '
        'scMain
        '
        Me.scMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Margin = New System.Windows.Forms.Padding(0)
        Me.scMain.Name = "scMain"
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.AutoScroll = True
        Me.scMain.Panel1.BackColor = System.Drawing.Color.White
        Me.scMain.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.scMain.Panel1MinSize = 50
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.AutoScroll = True
        Me.scMain.Panel2.BackColor = System.Drawing.Color.White
        Me.scMain.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.scMain.Panel2MinSize = 300
        Me.scMain.Size = New System.Drawing.Size(896, 471)
        Me.scMain.SplitterDistance = 300
        Me.scMain.SplitterWidth = 6
        Me.scMain.TabIndex = 2
        Me.scMain.Visible = False
        '
        'pnlBottomBarMain
        '
        Me.pnlBottomBarMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlBottomBarMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlBottomBarMain.Controls.Add(Me.pnlBottomBarStatus)
        Me.pnlBottomBarMain.Controls.Add(Me.lblBottomBarStatus)
        Me.pnlBottomBarMain.Controls.Add(Me.pnlBottomBarResize)
        Me.pnlBottomBarMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomBarMain.Location = New System.Drawing.Point(1, 471)
        Me.pnlBottomBarMain.Name = "pnlBottomBarMain"
        Me.pnlBottomBarMain.Padding = New System.Windows.Forms.Padding(1)
        Me.pnlBottomBarMain.Size = New System.Drawing.Size(896, 24)
        Me.pnlBottomBarMain.TabIndex = 2
        '
        'pnlBottomBarStatus
        '
        Me.pnlBottomBarStatus.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlBottomBarStatus.Controls.Add(Me._lblECloud)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblECloud_State)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblSysCtrl)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblSysCtrl_Defined)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblSysCtrl_Attached)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblSysCtrl_Online)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblSysLink)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblSysLink_State)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblSysData)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblSysData_Updated)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblBACKUP)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblBACKUP_State)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblEMG)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblEMG_State)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblFLT)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblFLT_State)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblDIS)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblDIS_State)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblEventsEditMode)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblEventsEditMode_State)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblUPDATING)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblUPDATING_State)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblMSGUPLOAD)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblMSGUPLOAD_State)
        Me.pnlBottomBarStatus.Controls.Add(Me._lblExtraInfo)
        Me.pnlBottomBarStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomBarStatus.Location = New System.Drawing.Point(1, 1)
        Me.pnlBottomBarStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlBottomBarStatus.Name = "pnlBottomBarStatus"
        Me.pnlBottomBarStatus.Size = New System.Drawing.Size(870, 22)
        Me.pnlBottomBarStatus.TabIndex = 2
        '
        '_lblECloud
        '
        Me._lblECloud.AutoSize = True
        Me._lblECloud.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblECloud.Location = New System.Drawing.Point(3, 2)
        Me._lblECloud.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblECloud.Name = "_lblECloud"
        Me._lblECloud.Size = New System.Drawing.Size(56, 17)
        Me._lblECloud.TabIndex = 4
        Me._lblECloud.Text = "ECLOUD"
        Me._lblECloud.Visible = False
        '
        '_lblECloud_State
        '
        Me._lblECloud_State.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblECloud_State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblECloud_State.Location = New System.Drawing.Point(59, 6)
        Me._lblECloud_State.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblECloud_State.Name = "_lblECloud_State"
        Me._lblECloud_State.Size = New System.Drawing.Size(9, 9)
        Me._lblECloud_State.TabIndex = 5
        Me._lblECloud_State.Visible = False
        '
        '_lblSysCtrl
        '
        Me._lblSysCtrl.AutoSize = True
        Me._lblSysCtrl.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblSysCtrl.Location = New System.Drawing.Point(77, 2)
        Me._lblSysCtrl.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblSysCtrl.Name = "_lblSysCtrl"
        Me._lblSysCtrl.Size = New System.Drawing.Size(56, 17)
        Me._lblSysCtrl.TabIndex = 0
        Me._lblSysCtrl.Text = "SYSCTRL"
        '
        '_lblSysCtrl_Defined
        '
        Me._lblSysCtrl_Defined.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblSysCtrl_Defined.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblSysCtrl_Defined.Location = New System.Drawing.Point(133, 6)
        Me._lblSysCtrl_Defined.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me._lblSysCtrl_Defined.Name = "_lblSysCtrl_Defined"
        Me._lblSysCtrl_Defined.Size = New System.Drawing.Size(9, 9)
        Me._lblSysCtrl_Defined.TabIndex = 1
        '
        '_lblSysCtrl_Attached
        '
        Me._lblSysCtrl_Attached.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblSysCtrl_Attached.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblSysCtrl_Attached.Location = New System.Drawing.Point(145, 6)
        Me._lblSysCtrl_Attached.Margin = New System.Windows.Forms.Padding(3, 6, 0, 0)
        Me._lblSysCtrl_Attached.Name = "_lblSysCtrl_Attached"
        Me._lblSysCtrl_Attached.Size = New System.Drawing.Size(9, 9)
        Me._lblSysCtrl_Attached.TabIndex = 2
        '
        '_lblSysCtrl_Online
        '
        Me._lblSysCtrl_Online.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblSysCtrl_Online.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblSysCtrl_Online.Location = New System.Drawing.Point(157, 6)
        Me._lblSysCtrl_Online.Margin = New System.Windows.Forms.Padding(3, 6, 6, 0)
        Me._lblSysCtrl_Online.Name = "_lblSysCtrl_Online"
        Me._lblSysCtrl_Online.Size = New System.Drawing.Size(9, 9)
        Me._lblSysCtrl_Online.TabIndex = 3
        '
        '_lblSysLink
        '
        Me._lblSysLink.AutoSize = True
        Me._lblSysLink.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblSysLink.Location = New System.Drawing.Point(175, 2)
        Me._lblSysLink.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblSysLink.Name = "_lblSysLink"
        Me._lblSysLink.Size = New System.Drawing.Size(54, 17)
        Me._lblSysLink.TabIndex = 6
        Me._lblSysLink.Text = "SYSLINK"
        '
        '_lblSysLink_State
        '
        Me._lblSysLink_State.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblSysLink_State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblSysLink_State.Location = New System.Drawing.Point(229, 6)
        Me._lblSysLink_State.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblSysLink_State.Name = "_lblSysLink_State"
        Me._lblSysLink_State.Size = New System.Drawing.Size(9, 9)
        Me._lblSysLink_State.TabIndex = 7
        '
        '_lblSysData
        '
        Me._lblSysData.AutoSize = True
        Me._lblSysData.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblSysData.Location = New System.Drawing.Point(247, 2)
        Me._lblSysData.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblSysData.Name = "_lblSysData"
        Me._lblSysData.Size = New System.Drawing.Size(61, 17)
        Me._lblSysData.TabIndex = 8
        Me._lblSysData.Text = "SYSDATA"
        '
        '_lblSysData_Updated
        '
        Me._lblSysData_Updated.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblSysData_Updated.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblSysData_Updated.Location = New System.Drawing.Point(308, 6)
        Me._lblSysData_Updated.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblSysData_Updated.Name = "_lblSysData_Updated"
        Me._lblSysData_Updated.Size = New System.Drawing.Size(9, 9)
        Me._lblSysData_Updated.TabIndex = 9
        '
        '_lblBACKUP
        '
        Me._lblBACKUP.AutoSize = True
        Me._lblBACKUP.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBACKUP.Location = New System.Drawing.Point(326, 2)
        Me._lblBACKUP.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblBACKUP.Name = "_lblBACKUP"
        Me._lblBACKUP.Size = New System.Drawing.Size(55, 17)
        Me._lblBACKUP.TabIndex = 23
        Me._lblBACKUP.Text = "BACKUP"
        '
        '_lblBACKUP_State
        '
        Me._lblBACKUP_State.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblBACKUP_State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblBACKUP_State.Location = New System.Drawing.Point(381, 6)
        Me._lblBACKUP_State.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblBACKUP_State.Name = "_lblBACKUP_State"
        Me._lblBACKUP_State.Size = New System.Drawing.Size(9, 9)
        Me._lblBACKUP_State.TabIndex = 24
        '
        '_lblEMG
        '
        Me._lblEMG.AutoSize = True
        Me._lblEMG.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblEMG.Location = New System.Drawing.Point(399, 2)
        Me._lblEMG.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblEMG.Name = "_lblEMG"
        Me._lblEMG.Size = New System.Drawing.Size(35, 17)
        Me._lblEMG.TabIndex = 10
        Me._lblEMG.Text = "EMG"
        '
        '_lblEMG_State
        '
        Me._lblEMG_State.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblEMG_State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblEMG_State.Location = New System.Drawing.Point(434, 6)
        Me._lblEMG_State.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblEMG_State.Name = "_lblEMG_State"
        Me._lblEMG_State.Size = New System.Drawing.Size(9, 9)
        Me._lblEMG_State.TabIndex = 11
        '
        '_lblFLT
        '
        Me._lblFLT.AutoSize = True
        Me._lblFLT.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblFLT.Location = New System.Drawing.Point(452, 2)
        Me._lblFLT.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblFLT.Name = "_lblFLT"
        Me._lblFLT.Size = New System.Drawing.Size(25, 17)
        Me._lblFLT.TabIndex = 12
        Me._lblFLT.Text = "FLT"
        '
        '_lblFLT_State
        '
        Me._lblFLT_State.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblFLT_State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblFLT_State.Location = New System.Drawing.Point(477, 6)
        Me._lblFLT_State.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblFLT_State.Name = "_lblFLT_State"
        Me._lblFLT_State.Size = New System.Drawing.Size(9, 9)
        Me._lblFLT_State.TabIndex = 13
        '
        '_lblDIS
        '
        Me._lblDIS.AutoSize = True
        Me._lblDIS.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblDIS.Location = New System.Drawing.Point(495, 2)
        Me._lblDIS.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblDIS.Name = "_lblDIS"
        Me._lblDIS.Size = New System.Drawing.Size(27, 17)
        Me._lblDIS.TabIndex = 14
        Me._lblDIS.Text = "DIS"
        '
        '_lblDIS_State
        '
        Me._lblDIS_State.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblDIS_State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblDIS_State.Location = New System.Drawing.Point(522, 6)
        Me._lblDIS_State.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblDIS_State.Name = "_lblDIS_State"
        Me._lblDIS_State.Size = New System.Drawing.Size(9, 9)
        Me._lblDIS_State.TabIndex = 15
        '
        '_lblEventsEditMode
        '
        Me._lblEventsEditMode.AutoSize = True
        Me._lblEventsEditMode.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblEventsEditMode.Location = New System.Drawing.Point(540, 2)
        Me._lblEventsEditMode.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblEventsEditMode.Name = "_lblEventsEditMode"
        Me._lblEventsEditMode.Size = New System.Drawing.Size(76, 17)
        Me._lblEventsEditMode.TabIndex = 16
        Me._lblEventsEditMode.Text = "EVENTS EDIT"
        '
        '_lblEventsEditMode_State
        '
        Me._lblEventsEditMode_State.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblEventsEditMode_State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblEventsEditMode_State.Location = New System.Drawing.Point(616, 6)
        Me._lblEventsEditMode_State.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblEventsEditMode_State.Name = "_lblEventsEditMode_State"
        Me._lblEventsEditMode_State.Size = New System.Drawing.Size(9, 9)
        Me._lblEventsEditMode_State.TabIndex = 17
        '
        '_lblUPDATING
        '
        Me._lblUPDATING.AutoSize = True
        Me._lblUPDATING.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblUPDATING.Location = New System.Drawing.Point(634, 2)
        Me._lblUPDATING.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblUPDATING.Name = "_lblUPDATING"
        Me._lblUPDATING.Size = New System.Drawing.Size(72, 17)
        Me._lblUPDATING.TabIndex = 18
        Me._lblUPDATING.Text = "EXPORTING"
        '
        '_lblUPDATING_State
        '
        Me._lblUPDATING_State.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblUPDATING_State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblUPDATING_State.Location = New System.Drawing.Point(706, 6)
        Me._lblUPDATING_State.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblUPDATING_State.Name = "_lblUPDATING_State"
        Me._lblUPDATING_State.Size = New System.Drawing.Size(9, 9)
        Me._lblUPDATING_State.TabIndex = 19
        '
        '_lblMSGUPLOAD
        '
        Me._lblMSGUPLOAD.AutoSize = True
        Me._lblMSGUPLOAD.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblMSGUPLOAD.Location = New System.Drawing.Point(724, 2)
        Me._lblMSGUPLOAD.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me._lblMSGUPLOAD.Name = "_lblMSGUPLOAD"
        Me._lblMSGUPLOAD.Size = New System.Drawing.Size(85, 17)
        Me._lblMSGUPLOAD.TabIndex = 20
        Me._lblMSGUPLOAD.Text = "MSGUPLOAD"
        '
        '_lblMSGUPLOAD_State
        '
        Me._lblMSGUPLOAD_State.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._lblMSGUPLOAD_State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._lblMSGUPLOAD_State.Location = New System.Drawing.Point(809, 6)
        Me._lblMSGUPLOAD_State.Margin = New System.Windows.Forms.Padding(0, 6, 6, 0)
        Me._lblMSGUPLOAD_State.Name = "_lblMSGUPLOAD_State"
        Me._lblMSGUPLOAD_State.Size = New System.Drawing.Size(9, 9)
        Me._lblMSGUPLOAD_State.TabIndex = 21
        '
        '_lblExtraInfo
        '
        Me._lblExtraInfo.AutoSize = True
        Me._lblExtraInfo.Font = New System.Drawing.Font("Century Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblExtraInfo.Location = New System.Drawing.Point(834, 2)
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
        'pnlBottomBarResize
        '
        Me.pnlBottomBarResize.Controls.Add(Me.pbxWindowResize)
        Me.pnlBottomBarResize.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlBottomBarResize.Location = New System.Drawing.Point(871, 1)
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
        'pnlMenuPrincipal
        '
        Me.pnlMenuPrincipal.Controls.Add(Me.pnlCurrentUser)
        Me.pnlMenuPrincipal.Controls.Add(Me.ToolStrip1)
        Me.pnlMenuPrincipal.Controls.Add(Me.mnuPrincipal)
        Me.pnlMenuPrincipal.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMenuPrincipal.Location = New System.Drawing.Point(1, 55)
        Me.pnlMenuPrincipal.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlMenuPrincipal.Name = "pnlMenuPrincipal"
        Me.pnlMenuPrincipal.Size = New System.Drawing.Size(898, 48)
        Me.pnlMenuPrincipal.TabIndex = 2
        '
        'pnlCurrentUser
        '
        Me.pnlCurrentUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCurrentUser.AutoSize = False
        Me.pnlCurrentUser.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly
        Me.pnlCurrentUser.BackColor = System.Drawing.Color.Transparent
        Me.pnlCurrentUser.Controls.Add(Me.lblUserAndProfile)
        Me.pnlCurrentUser.Controls.Add(Me.pbxUser)
        Me.pnlCurrentUser.Location = New System.Drawing.Point(698, 0)
        Me.pnlCurrentUser.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlCurrentUser.Name = "pnlCurrentUser"
        Me.pnlCurrentUser.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.pnlCurrentUser.Size = New System.Drawing.Size(200, 48)
        Me.pnlCurrentUser.TabIndex = 3
        '
        'lblUserAndProfile
        '
        Me.lblUserAndProfile.AutoSize = True
        Me.lblUserAndProfile.Location = New System.Drawing.Point(26, 4)
        Me.lblUserAndProfile.Name = "lblUserAndProfile"
        Me.lblUserAndProfile.Size = New System.Drawing.Size(67, 13)
        Me.lblUserAndProfile.TabIndex = 1
        Me.lblUserAndProfile.Text = "User : Profile"
        '
        'pbxUser
        '
        Me.pbxUser.Image = CType(resources.GetObject("pbxUser.Image"), System.Drawing.Image)
        Me.pbxUser.Location = New System.Drawing.Point(4, 4)
        Me.pbxUser.Margin = New System.Windows.Forms.Padding(0)
        Me.pbxUser.Name = "pbxUser"
        Me.pbxUser.Size = New System.Drawing.Size(16, 16)
        Me.pbxUser.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxUser.TabIndex = 0
        Me.pbxUser.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNewPrj, Me.btnOpenPrj, Me.btnSavePrj, Me.btnPrintPrj, Me.ToolStripSeparator12, Me.btnDiscover, Me.ToolStripSeparator13, Me.btnHideSystemTree, Me.btnHideSelectionFilters, Me.ToolStripSeparator10, Me.btnSystemDevicesView, Me.btnPAVAview, Me.ToolStripSeparator11, Me.btnGoController, Me.btnGoExtensions, Me.btnGoMics, Me.btnGoPAZC, Me.ToolStripSeparator14, Me.btnGoMicsVA, Me.btnGoMicsPA, Me.btnGoMsg, Me.btnGoZones, Me.btnGoEvents, Me.ToolStripSeparator17, Me.btnUploadAudioFiles, Me.ToolStripSeparator19, Me.lblEventsEdit, Me.btnEnterEditMode, Me.btnExitEditModeConfirm, Me.btnExitEditModeDiscard})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 23)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolStrip1.Size = New System.Drawing.Size(898, 25)
        Me.ToolStrip1.TabIndex = 4
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnNewPrj
        '
        Me.btnNewPrj.AutoSize = False
        Me.btnNewPrj.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNewPrj.Enabled = False
        Me.btnNewPrj.Image = CType(resources.GetObject("btnNewPrj.Image"), System.Drawing.Image)
        Me.btnNewPrj.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNewPrj.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnNewPrj.Name = "btnNewPrj"
        Me.btnNewPrj.Size = New System.Drawing.Size(22, 22)
        Me.btnNewPrj.Text = "ToolStripButton1"
        '
        'btnOpenPrj
        '
        Me.btnOpenPrj.AutoSize = False
        Me.btnOpenPrj.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOpenPrj.Enabled = False
        Me.btnOpenPrj.Image = CType(resources.GetObject("btnOpenPrj.Image"), System.Drawing.Image)
        Me.btnOpenPrj.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOpenPrj.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnOpenPrj.Name = "btnOpenPrj"
        Me.btnOpenPrj.Size = New System.Drawing.Size(22, 22)
        Me.btnOpenPrj.Text = "ToolStripButton2"
        '
        'btnSavePrj
        '
        Me.btnSavePrj.AutoSize = False
        Me.btnSavePrj.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSavePrj.Enabled = False
        Me.btnSavePrj.Image = CType(resources.GetObject("btnSavePrj.Image"), System.Drawing.Image)
        Me.btnSavePrj.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSavePrj.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnSavePrj.Name = "btnSavePrj"
        Me.btnSavePrj.Size = New System.Drawing.Size(22, 22)
        Me.btnSavePrj.Text = "ToolStripButton3"
        '
        'btnPrintPrj
        '
        Me.btnPrintPrj.AutoSize = False
        Me.btnPrintPrj.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPrintPrj.Enabled = False
        Me.btnPrintPrj.Image = CType(resources.GetObject("btnPrintPrj.Image"), System.Drawing.Image)
        Me.btnPrintPrj.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrintPrj.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.btnPrintPrj.Name = "btnPrintPrj"
        Me.btnPrintPrj.Size = New System.Drawing.Size(22, 22)
        Me.btnPrintPrj.Text = "ToolStripButton4"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 25)
        '
        'btnDiscover
        '
        Me.btnDiscover.AutoSize = False
        Me.btnDiscover.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDiscover.Enabled = False
        Me.btnDiscover.Image = CType(resources.GetObject("btnDiscover.Image"), System.Drawing.Image)
        Me.btnDiscover.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDiscover.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.btnDiscover.Name = "btnDiscover"
        Me.btnDiscover.Size = New System.Drawing.Size(22, 22)
        Me.btnDiscover.Text = "ToolStripButton1"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(6, 25)
        '
        'btnHideSystemTree
        '
        Me.btnHideSystemTree.AutoSize = False
        Me.btnHideSystemTree.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnHideSystemTree.Enabled = False
        Me.btnHideSystemTree.Image = CType(resources.GetObject("btnHideSystemTree.Image"), System.Drawing.Image)
        Me.btnHideSystemTree.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHideSystemTree.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnHideSystemTree.Name = "btnHideSystemTree"
        Me.btnHideSystemTree.Size = New System.Drawing.Size(22, 22)
        Me.btnHideSystemTree.Text = "ToolStripButton3"
        '
        'btnHideSelectionFilters
        '
        Me.btnHideSelectionFilters.AutoSize = False
        Me.btnHideSelectionFilters.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnHideSelectionFilters.Enabled = False
        Me.btnHideSelectionFilters.Image = CType(resources.GetObject("btnHideSelectionFilters.Image"), System.Drawing.Image)
        Me.btnHideSelectionFilters.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHideSelectionFilters.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.btnHideSelectionFilters.Name = "btnHideSelectionFilters"
        Me.btnHideSelectionFilters.Size = New System.Drawing.Size(22, 22)
        Me.btnHideSelectionFilters.Text = "ToolStripButton4"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 25)
        '
        'btnSystemDevicesView
        '
        Me.btnSystemDevicesView.AutoSize = False
        Me.btnSystemDevicesView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSystemDevicesView.Enabled = False
        Me.btnSystemDevicesView.Image = CType(resources.GetObject("btnSystemDevicesView.Image"), System.Drawing.Image)
        Me.btnSystemDevicesView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSystemDevicesView.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnSystemDevicesView.Name = "btnSystemDevicesView"
        Me.btnSystemDevicesView.Size = New System.Drawing.Size(22, 22)
        Me.btnSystemDevicesView.Text = "ToolStripButton1"
        '
        'btnPAVAview
        '
        Me.btnPAVAview.AutoSize = False
        Me.btnPAVAview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPAVAview.Enabled = False
        Me.btnPAVAview.Image = CType(resources.GetObject("btnPAVAview.Image"), System.Drawing.Image)
        Me.btnPAVAview.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPAVAview.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.btnPAVAview.Name = "btnPAVAview"
        Me.btnPAVAview.Size = New System.Drawing.Size(22, 22)
        Me.btnPAVAview.Text = "ToolStripButton3"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 25)
        '
        'btnGoController
        '
        Me.btnGoController.AutoSize = False
        Me.btnGoController.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoController.Enabled = False
        Me.btnGoController.Image = CType(resources.GetObject("btnGoController.Image"), System.Drawing.Image)
        Me.btnGoController.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoController.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnGoController.Name = "btnGoController"
        Me.btnGoController.Size = New System.Drawing.Size(22, 22)
        Me.btnGoController.Text = "ToolStripButton1"
        '
        'btnGoExtensions
        '
        Me.btnGoExtensions.AutoSize = False
        Me.btnGoExtensions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoExtensions.Enabled = False
        Me.btnGoExtensions.Image = CType(resources.GetObject("btnGoExtensions.Image"), System.Drawing.Image)
        Me.btnGoExtensions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoExtensions.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnGoExtensions.Name = "btnGoExtensions"
        Me.btnGoExtensions.Size = New System.Drawing.Size(22, 22)
        Me.btnGoExtensions.Text = "btnGoExtensions"
        '
        'btnGoMics
        '
        Me.btnGoMics.AutoSize = False
        Me.btnGoMics.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoMics.Enabled = False
        Me.btnGoMics.Image = CType(resources.GetObject("btnGoMics.Image"), System.Drawing.Image)
        Me.btnGoMics.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoMics.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnGoMics.Name = "btnGoMics"
        Me.btnGoMics.Size = New System.Drawing.Size(22, 22)
        Me.btnGoMics.Text = "ToolStripButton1"
        '
        'btnGoPAZC
        '
        Me.btnGoPAZC.AutoSize = False
        Me.btnGoPAZC.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoPAZC.Enabled = False
        Me.btnGoPAZC.Image = CType(resources.GetObject("btnGoPAZC.Image"), System.Drawing.Image)
        Me.btnGoPAZC.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoPAZC.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.btnGoPAZC.Name = "btnGoPAZC"
        Me.btnGoPAZC.Size = New System.Drawing.Size(22, 22)
        Me.btnGoPAZC.Text = "btnGoPAZC"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(6, 25)
        '
        'btnGoMicsVA
        '
        Me.btnGoMicsVA.AutoSize = False
        Me.btnGoMicsVA.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoMicsVA.Enabled = False
        Me.btnGoMicsVA.Image = CType(resources.GetObject("btnGoMicsVA.Image"), System.Drawing.Image)
        Me.btnGoMicsVA.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoMicsVA.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnGoMicsVA.Name = "btnGoMicsVA"
        Me.btnGoMicsVA.Size = New System.Drawing.Size(22, 22)
        Me.btnGoMicsVA.Text = "ToolStripButton1"
        '
        'btnGoMicsPA
        '
        Me.btnGoMicsPA.AutoSize = False
        Me.btnGoMicsPA.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoMicsPA.Enabled = False
        Me.btnGoMicsPA.Image = CType(resources.GetObject("btnGoMicsPA.Image"), System.Drawing.Image)
        Me.btnGoMicsPA.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoMicsPA.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnGoMicsPA.Name = "btnGoMicsPA"
        Me.btnGoMicsPA.Size = New System.Drawing.Size(22, 22)
        Me.btnGoMicsPA.Text = "ToolStripButton1"
        '
        'btnGoMsg
        '
        Me.btnGoMsg.AutoSize = False
        Me.btnGoMsg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoMsg.Enabled = False
        Me.btnGoMsg.Image = CType(resources.GetObject("btnGoMsg.Image"), System.Drawing.Image)
        Me.btnGoMsg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoMsg.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnGoMsg.Name = "btnGoMsg"
        Me.btnGoMsg.Size = New System.Drawing.Size(22, 22)
        Me.btnGoMsg.Text = "ToolStripButton1"
        '
        'btnGoZones
        '
        Me.btnGoZones.AutoSize = False
        Me.btnGoZones.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoZones.Enabled = False
        Me.btnGoZones.Image = CType(resources.GetObject("btnGoZones.Image"), System.Drawing.Image)
        Me.btnGoZones.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoZones.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.btnGoZones.Name = "btnGoZones"
        Me.btnGoZones.Size = New System.Drawing.Size(22, 22)
        Me.btnGoZones.Text = "ToolStripButton1"
        '
        'btnGoEvents
        '
        Me.btnGoEvents.AutoSize = False
        Me.btnGoEvents.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoEvents.Enabled = False
        Me.btnGoEvents.Image = CType(resources.GetObject("btnGoEvents.Image"), System.Drawing.Image)
        Me.btnGoEvents.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoEvents.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.btnGoEvents.Name = "btnGoEvents"
        Me.btnGoEvents.Size = New System.Drawing.Size(22, 22)
        Me.btnGoEvents.Text = "ToolStripButton2"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator17.Visible = False
        '
        'btnUploadAudioFiles
        '
        Me.btnUploadAudioFiles.AutoSize = False
        Me.btnUploadAudioFiles.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUploadAudioFiles.Enabled = False
        Me.btnUploadAudioFiles.Image = CType(resources.GetObject("btnUploadAudioFiles.Image"), System.Drawing.Image)
        Me.btnUploadAudioFiles.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUploadAudioFiles.Name = "btnUploadAudioFiles"
        Me.btnUploadAudioFiles.Size = New System.Drawing.Size(22, 22)
        Me.btnUploadAudioFiles.Text = "ToolStripButton1"
        Me.btnUploadAudioFiles.Visible = False
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator19.Visible = False
        '
        'lblEventsEdit
        '
        Me.lblEventsEdit.AutoSize = False
        Me.lblEventsEdit.BackgroundImage = My.Resources.Resources.eventsIcon
        Me.lblEventsEdit.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.lblEventsEdit.Name = "lblEventsEdit"
        Me.lblEventsEdit.Size = New System.Drawing.Size(22, 22)
        Me.lblEventsEdit.Visible = False
        '
        'btnEnterEditMode
        '
        Me.btnEnterEditMode.AutoSize = False
        Me.btnEnterEditMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnEnterEditMode.Enabled = False
        Me.btnEnterEditMode.Image = My.Resources.Resources.eventsEditIcon
        Me.btnEnterEditMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnEnterEditMode.Name = "btnEnterEditMode"
        Me.btnEnterEditMode.Size = New System.Drawing.Size(22, 22)
        Me.btnEnterEditMode.Text = "ToolStripButton1"
        Me.btnEnterEditMode.Visible = False
        '
        'btnExitEditModeConfirm
        '
        Me.btnExitEditModeConfirm.AutoSize = False
        Me.btnExitEditModeConfirm.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExitEditModeConfirm.Enabled = False
        Me.btnExitEditModeConfirm.Image = My.Resources.Resources.applyIcon2
        Me.btnExitEditModeConfirm.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExitEditModeConfirm.Name = "btnExitEditModeConfirm"
        Me.btnExitEditModeConfirm.Size = New System.Drawing.Size(22, 22)
        Me.btnExitEditModeConfirm.Text = "ToolStripButton1"
        Me.btnExitEditModeConfirm.Visible = False
        '
        'btnExitEditModeDiscard
        '
        Me.btnExitEditModeDiscard.AutoSize = False
        Me.btnExitEditModeDiscard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExitEditModeDiscard.Enabled = False
        Me.btnExitEditModeDiscard.Image = My.Resources.Resources.CancelIcon2
        Me.btnExitEditModeDiscard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExitEditModeDiscard.Name = "btnExitEditModeDiscard"
        Me.btnExitEditModeDiscard.Size = New System.Drawing.Size(22, 22)
        Me.btnExitEditModeDiscard.Text = "ToolStripButton2"
        Me.btnExitEditModeDiscard.Visible = False
        '
        'mnuPrincipal
        '
        Me.mnuPrincipal.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.mnuPrincipal.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.mnuPrincipal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrincipalProject, Me.mnuPrincipalView, Me.mnuPrincipalTools, Me.mnuPrincipalHelp})
        Me.mnuPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.mnuPrincipal.Name = "mnuPrincipal"
        Me.mnuPrincipal.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.mnuPrincipal.Size = New System.Drawing.Size(898, 24)
        Me.mnuPrincipal.TabIndex = 2
        Me.mnuPrincipal.Text = "MenuStrip1"
        '
        'mnuPrincipalProject
        '
        Me.mnuPrincipalProject.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.mnuPrincipalProject.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.mnuPrincipalProject.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrincipalProjectNew, Me.mnuPrincipalProjectOpen, Me.mnuPrincipalProjectClose, Me.ToolStripSeparator1, Me.mnuPrincipalProjectSave, Me.mnuPrincipalProjectSaveAs, Me.ToolStripSeparator2, Me.mnuPrincipalProjectPrint, Me.mnuPrincipalProjectPrintToFile, Me.ToolStripSeparator3, Me.mnuPrincipalRecentProjects, Me.ToolStripSeparator16, Me.mnuPrincipalProjectChangeConnectionModeTool, Me.ToolStripSeparator15, Me.mnuPrincipalProjectExit, Me.mnuPrincipalProjectRestart})
        Me.mnuPrincipalProject.Name = "mnuPrincipalProject"
        Me.mnuPrincipalProject.Size = New System.Drawing.Size(56, 20)
        Me.mnuPrincipalProject.Text = "&Project"
        '
        'mnuPrincipalProjectNew
        '
        Me.mnuPrincipalProjectNew.BackColor = System.Drawing.SystemColors.Control
        Me.mnuPrincipalProjectNew.Image = CType(resources.GetObject("mnuPrincipalProjectNew.Image"), System.Drawing.Image)
        Me.mnuPrincipalProjectNew.Name = "mnuPrincipalProjectNew"
        Me.mnuPrincipalProjectNew.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectNew.Text = "&New"
        '
        'mnuPrincipalProjectOpen
        '
        Me.mnuPrincipalProjectOpen.BackColor = System.Drawing.SystemColors.Control
        Me.mnuPrincipalProjectOpen.Image = CType(resources.GetObject("mnuPrincipalProjectOpen.Image"), System.Drawing.Image)
        Me.mnuPrincipalProjectOpen.Name = "mnuPrincipalProjectOpen"
        Me.mnuPrincipalProjectOpen.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectOpen.Text = "&Open"
        '
        'mnuPrincipalProjectClose
        '
        Me.mnuPrincipalProjectClose.BackColor = System.Drawing.SystemColors.Control
        Me.mnuPrincipalProjectClose.Image = CType(resources.GetObject("mnuPrincipalProjectClose.Image"), System.Drawing.Image)
        Me.mnuPrincipalProjectClose.Name = "mnuPrincipalProjectClose"
        Me.mnuPrincipalProjectClose.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectClose.Text = "&Close"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ToolStripSeparator1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(211, 6)
        '
        'mnuPrincipalProjectSave
        '
        Me.mnuPrincipalProjectSave.BackColor = System.Drawing.SystemColors.Control
        Me.mnuPrincipalProjectSave.Image = CType(resources.GetObject("mnuPrincipalProjectSave.Image"), System.Drawing.Image)
        Me.mnuPrincipalProjectSave.Name = "mnuPrincipalProjectSave"
        Me.mnuPrincipalProjectSave.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectSave.Text = "&Save"
        '
        'mnuPrincipalProjectSaveAs
        '
        Me.mnuPrincipalProjectSaveAs.Image = CType(resources.GetObject("mnuPrincipalProjectSaveAs.Image"), System.Drawing.Image)
        Me.mnuPrincipalProjectSaveAs.Name = "mnuPrincipalProjectSaveAs"
        Me.mnuPrincipalProjectSaveAs.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectSaveAs.Text = "Save &as"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(211, 6)
        '
        'mnuPrincipalProjectPrint
        '
        Me.mnuPrincipalProjectPrint.Image = CType(resources.GetObject("mnuPrincipalProjectPrint.Image"), System.Drawing.Image)
        Me.mnuPrincipalProjectPrint.Name = "mnuPrincipalProjectPrint"
        Me.mnuPrincipalProjectPrint.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectPrint.Text = "&Print"
        '
        'mnuPrincipalProjectPrintToFile
        '
        Me.mnuPrincipalProjectPrintToFile.Image = CType(resources.GetObject("mnuPrincipalProjectPrintToFile.Image"), System.Drawing.Image)
        Me.mnuPrincipalProjectPrintToFile.Name = "mnuPrincipalProjectPrintToFile"
        Me.mnuPrincipalProjectPrintToFile.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectPrintToFile.Text = "Print to &file"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(211, 6)
        '
        'mnuPrincipalRecentProjects
        '
        Me.mnuPrincipalRecentProjects.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.mnuPrincipalRecentProjects.Image = CType(resources.GetObject("mnuPrincipalRecentProjects.Image"), System.Drawing.Image)
        Me.mnuPrincipalRecentProjects.Name = "mnuPrincipalRecentProjects"
        Me.mnuPrincipalRecentProjects.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalRecentProjects.Text = "&Recent Projects..."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(182, 22)
        Me.ToolStripMenuItem1.Text = "ToolStripMenuItem1"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(211, 6)
        '
        'mnuPrincipalProjectChangeConnectionModeTool
        '
        Me.mnuPrincipalProjectChangeConnectionModeTool.Enabled = False
        Me.mnuPrincipalProjectChangeConnectionModeTool.Image = My.Resources.Resources.connectIcon
        Me.mnuPrincipalProjectChangeConnectionModeTool.Name = "mnuPrincipalProjectChangeConnectionModeTool"
        Me.mnuPrincipalProjectChangeConnectionModeTool.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectChangeConnectionModeTool.Text = "Change Connection Mode"
        Me.mnuPrincipalProjectChangeConnectionModeTool.Visible = False
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(211, 6)
        Me.ToolStripSeparator15.Visible = False
        '
        'mnuPrincipalProjectExit
        '
        Me.mnuPrincipalProjectExit.Image = CType(resources.GetObject("mnuPrincipalProjectExit.Image"), System.Drawing.Image)
        Me.mnuPrincipalProjectExit.Name = "mnuPrincipalProjectExit"
        Me.mnuPrincipalProjectExit.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectExit.Text = "&Exit"
        '
        'mnuPrincipalProjectRestart
        '
        Me.mnuPrincipalProjectRestart.Image = My.Resources.Resources.LogOutIcon2
        Me.mnuPrincipalProjectRestart.Name = "mnuPrincipalProjectRestart"
        Me.mnuPrincipalProjectRestart.Size = New System.Drawing.Size(214, 22)
        Me.mnuPrincipalProjectRestart.Text = "Restar&t"
        '
        'mnuPrincipalView
        '
        Me.mnuPrincipalView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrincipalViewPAVA, Me.ToolStripSeparator4, Me.mnuPrincipalViewDevices, Me.ToolStripSeparator9, Me.mnuPrincipalViewHideShowSystemTree, Me.mnuPrincipalViewHideShowSelectionFilters})
        Me.mnuPrincipalView.Name = "mnuPrincipalView"
        Me.mnuPrincipalView.ShowShortcutKeys = False
        Me.mnuPrincipalView.Size = New System.Drawing.Size(44, 20)
        Me.mnuPrincipalView.Text = "&View"
        '
        'mnuPrincipalViewPAVA
        '
        Me.mnuPrincipalViewPAVA.Checked = True
        Me.mnuPrincipalViewPAVA.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuPrincipalViewPAVA.Image = My.Resources.Resources.VASIcon
        Me.mnuPrincipalViewPAVA.Name = "mnuPrincipalViewPAVA"
        Me.mnuPrincipalViewPAVA.Size = New System.Drawing.Size(184, 22)
        Me.mnuPrincipalViewPAVA.Text = "PA/VA System"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(181, 6)
        '
        'mnuPrincipalViewDevices
        '
        Me.mnuPrincipalViewDevices.Checked = True
        Me.mnuPrincipalViewDevices.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuPrincipalViewDevices.Image = CType(resources.GetObject("mnuPrincipalViewDevices.Image"), System.Drawing.Image)
        Me.mnuPrincipalViewDevices.Name = "mnuPrincipalViewDevices"
        Me.mnuPrincipalViewDevices.Size = New System.Drawing.Size(184, 22)
        Me.mnuPrincipalViewDevices.Text = "System Devices"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(181, 6)
        '
        'mnuPrincipalViewHideShowSystemTree
        '
        Me.mnuPrincipalViewHideShowSystemTree.Image = CType(resources.GetObject("mnuPrincipalViewHideShowSystemTree.Image"), System.Drawing.Image)
        Me.mnuPrincipalViewHideShowSystemTree.Name = "mnuPrincipalViewHideShowSystemTree"
        Me.mnuPrincipalViewHideShowSystemTree.Size = New System.Drawing.Size(184, 22)
        Me.mnuPrincipalViewHideShowSystemTree.Text = "Hide System Tree"
        '
        'mnuPrincipalViewHideShowSelectionFilters
        '
        Me.mnuPrincipalViewHideShowSelectionFilters.Image = CType(resources.GetObject("mnuPrincipalViewHideShowSelectionFilters.Image"), System.Drawing.Image)
        Me.mnuPrincipalViewHideShowSelectionFilters.Name = "mnuPrincipalViewHideShowSelectionFilters"
        Me.mnuPrincipalViewHideShowSelectionFilters.Size = New System.Drawing.Size(184, 22)
        Me.mnuPrincipalViewHideShowSelectionFilters.Text = "Hide Selection Filters"
        '
        'mnuPrincipalTools
        '
        Me.mnuPrincipalTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrincipalToolsImportSystem, Me.mnuPrincipalToolsExportSystem, Me.mnuPrincipalToolsUnlinkSystem, Me.ToolStripSeparator5, Me.mnuPrincipalToolsSearchSystemDevices, Me.mnuPrincipalToolsUpdateDevices, Me.ToolStripSeparator8, Me.mnuPrincipalToolsExportEvents, Me.mnuPrincipalToolsImportEvents, Me.mnuPrincipalToolsResetEvents, Me.ToolStripSeparator18, Me.mnuPrincipalToolsUploadProjectBackup, Me.mnuPrincipalToolsDownloadProjectBackup, Me.mnuPrincipalToolsRemoveProjectBackup, Me.ToolStripSeparator6, Me.mnuPrincipalToolsPreferences, Me.mnuPrincipalToolsExportPreferences, Me.mnuPrincipalToolsImportPreferences})
        Me.mnuPrincipalTools.Name = "mnuPrincipalTools"
        Me.mnuPrincipalTools.Size = New System.Drawing.Size(47, 20)
        Me.mnuPrincipalTools.Text = "&Tools"
        '
        'mnuPrincipalToolsImportSystem
        '
        Me.mnuPrincipalToolsImportSystem.Image = CType(resources.GetObject("mnuPrincipalToolsImportSystem.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsImportSystem.Name = "mnuPrincipalToolsImportSystem"
        Me.mnuPrincipalToolsImportSystem.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsImportSystem.Text = "&Import System"
        '
        'mnuPrincipalToolsExportSystem
        '
        Me.mnuPrincipalToolsExportSystem.Image = CType(resources.GetObject("mnuPrincipalToolsExportSystem.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsExportSystem.Name = "mnuPrincipalToolsExportSystem"
        Me.mnuPrincipalToolsExportSystem.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsExportSystem.Text = "&Export System"
        '
        'mnuPrincipalToolsUnlinkSystem
        '
        Me.mnuPrincipalToolsUnlinkSystem.Image = CType(resources.GetObject("mnuPrincipalToolsUnlinkSystem.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsUnlinkSystem.Name = "mnuPrincipalToolsUnlinkSystem"
        Me.mnuPrincipalToolsUnlinkSystem.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsUnlinkSystem.Text = "&Unlink System"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(245, 6)
        '
        'mnuPrincipalToolsSearchSystemDevices
        '
        Me.mnuPrincipalToolsSearchSystemDevices.Image = CType(resources.GetObject("mnuPrincipalToolsSearchSystemDevices.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsSearchSystemDevices.Name = "mnuPrincipalToolsSearchSystemDevices"
        Me.mnuPrincipalToolsSearchSystemDevices.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsSearchSystemDevices.Text = "Search System &Devices"
        '
        'mnuPrincipalToolsUpdateDevices
        '
        Me.mnuPrincipalToolsUpdateDevices.Image = CType(resources.GetObject("mnuPrincipalToolsUpdateDevices.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsUpdateDevices.Name = "mnuPrincipalToolsUpdateDevices"
        Me.mnuPrincipalToolsUpdateDevices.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsUpdateDevices.Text = "U&pdate Devices"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(245, 6)
        '
        'mnuPrincipalToolsExportEvents
        '
        Me.mnuPrincipalToolsExportEvents.Image = CType(resources.GetObject("mnuPrincipalToolsExportEvents.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsExportEvents.Name = "mnuPrincipalToolsExportEvents"
        Me.mnuPrincipalToolsExportEvents.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsExportEvents.Text = "E&xport Events"
        Me.mnuPrincipalToolsExportEvents.Visible = False
        '
        'mnuPrincipalToolsImportEvents
        '
        Me.mnuPrincipalToolsImportEvents.Image = CType(resources.GetObject("mnuPrincipalToolsImportEvents.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsImportEvents.Name = "mnuPrincipalToolsImportEvents"
        Me.mnuPrincipalToolsImportEvents.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsImportEvents.Text = "I&mport Events"
        Me.mnuPrincipalToolsImportEvents.Visible = False
        '
        'mnuPrincipalToolsResetEvents
        '
        Me.mnuPrincipalToolsResetEvents.Name = "mnuPrincipalToolsResetEvents"
        Me.mnuPrincipalToolsResetEvents.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsResetEvents.Text = "Events - Factory Reset"
        Me.mnuPrincipalToolsResetEvents.Visible = False
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(245, 6)
        Me.ToolStripSeparator18.Visible = False
        '
        'mnuPrincipalToolsUploadProjectBackup
        '
        Me.mnuPrincipalToolsUploadProjectBackup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrincipalToolsUploadProjectBackupMain, Me.mnuPrincipalToolsUploadProjectBackupBackup})
        Me.mnuPrincipalToolsUploadProjectBackup.Image = CType(resources.GetObject("mnuPrincipalToolsUploadProjectBackup.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsUploadProjectBackup.Name = "mnuPrincipalToolsUploadProjectBackup"
        Me.mnuPrincipalToolsUploadProjectBackup.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsUploadProjectBackup.Text = "Upload project &backup file..."
        '
        'mnuPrincipalToolsUploadProjectBackupMain
        '
        Me.mnuPrincipalToolsUploadProjectBackupMain.Name = "mnuPrincipalToolsUploadProjectBackupMain"
        Me.mnuPrincipalToolsUploadProjectBackupMain.Size = New System.Drawing.Size(169, 22)
        Me.mnuPrincipalToolsUploadProjectBackupMain.Text = "Main Controller"
        '
        'mnuPrincipalToolsUploadProjectBackupBackup
        '
        Me.mnuPrincipalToolsUploadProjectBackupBackup.Name = "mnuPrincipalToolsUploadProjectBackupBackup"
        Me.mnuPrincipalToolsUploadProjectBackupBackup.Size = New System.Drawing.Size(169, 22)
        Me.mnuPrincipalToolsUploadProjectBackupBackup.Text = "Backup Controller"
        '
        'mnuPrincipalToolsDownloadProjectBackup
        '
        Me.mnuPrincipalToolsDownloadProjectBackup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrincipalToolsDownloadProjectBackupMain, Me.mnuPrincipalToolsDownloadProjectBackupBackup})
        Me.mnuPrincipalToolsDownloadProjectBackup.Image = CType(resources.GetObject("mnuPrincipalToolsDownloadProjectBackup.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsDownloadProjectBackup.Name = "mnuPrincipalToolsDownloadProjectBackup"
        Me.mnuPrincipalToolsDownloadProjectBackup.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsDownloadProjectBackup.Text = "Download Project B&ackup from..."
        '
        'mnuPrincipalToolsDownloadProjectBackupMain
        '
        Me.mnuPrincipalToolsDownloadProjectBackupMain.Name = "mnuPrincipalToolsDownloadProjectBackupMain"
        Me.mnuPrincipalToolsDownloadProjectBackupMain.Size = New System.Drawing.Size(169, 22)
        Me.mnuPrincipalToolsDownloadProjectBackupMain.Text = "Main Controller"
        '
        'mnuPrincipalToolsDownloadProjectBackupBackup
        '
        Me.mnuPrincipalToolsDownloadProjectBackupBackup.Name = "mnuPrincipalToolsDownloadProjectBackupBackup"
        Me.mnuPrincipalToolsDownloadProjectBackupBackup.Size = New System.Drawing.Size(169, 22)
        Me.mnuPrincipalToolsDownloadProjectBackupBackup.Text = "Backup Controller"
        '
        'mnuPrincipalToolsRemoveProjectBackup
        '
        Me.mnuPrincipalToolsRemoveProjectBackup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrincipalToolsRemoveProjectBackupMain, Me.mnuPrincipalToolsRemoveProjectBackupBackup})
        Me.mnuPrincipalToolsRemoveProjectBackup.Image = My.Resources.Resources.deleteIcon
        Me.mnuPrincipalToolsRemoveProjectBackup.Name = "mnuPrincipalToolsRemoveProjectBackup"
        Me.mnuPrincipalToolsRemoveProjectBackup.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsRemoveProjectBackup.Text = "Remove Project Backup from..."
        '
        'mnuPrincipalToolsRemoveProjectBackupMain
        '
        Me.mnuPrincipalToolsRemoveProjectBackupMain.Name = "mnuPrincipalToolsRemoveProjectBackupMain"
        Me.mnuPrincipalToolsRemoveProjectBackupMain.Size = New System.Drawing.Size(169, 22)
        Me.mnuPrincipalToolsRemoveProjectBackupMain.Text = "Main Controller"
        '
        'mnuPrincipalToolsRemoveProjectBackupBackup
        '
        Me.mnuPrincipalToolsRemoveProjectBackupBackup.Name = "mnuPrincipalToolsRemoveProjectBackupBackup"
        Me.mnuPrincipalToolsRemoveProjectBackupBackup.Size = New System.Drawing.Size(169, 22)
        Me.mnuPrincipalToolsRemoveProjectBackupBackup.Text = "Backup Controller"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(245, 6)
        '
        'mnuPrincipalToolsPreferences
        '
        Me.mnuPrincipalToolsPreferences.Image = CType(resources.GetObject("mnuPrincipalToolsPreferences.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsPreferences.Name = "mnuPrincipalToolsPreferences"
        Me.mnuPrincipalToolsPreferences.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsPreferences.Text = "P&references"
        '
        'mnuPrincipalToolsExportPreferences
        '
        Me.mnuPrincipalToolsExportPreferences.Image = CType(resources.GetObject("mnuPrincipalToolsExportPreferences.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsExportPreferences.Name = "mnuPrincipalToolsExportPreferences"
        Me.mnuPrincipalToolsExportPreferences.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsExportPreferences.Text = "Exp&ort Preferences"
        '
        'mnuPrincipalToolsImportPreferences
        '
        Me.mnuPrincipalToolsImportPreferences.Image = CType(resources.GetObject("mnuPrincipalToolsImportPreferences.Image"), System.Drawing.Image)
        Me.mnuPrincipalToolsImportPreferences.Name = "mnuPrincipalToolsImportPreferences"
        Me.mnuPrincipalToolsImportPreferences.Size = New System.Drawing.Size(248, 22)
        Me.mnuPrincipalToolsImportPreferences.Text = "Impor&t Preferences"
        '
        'mnuPrincipalHelp
        '
        Me.mnuPrincipalHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrincipalHelpHelp, Me.mnuPrincipalHelpSupport, Me.ToolStripSeparator7, Me.mnuPrincipalHelpAbout, Me.mnuPrincipalHelpUpdate})
        Me.mnuPrincipalHelp.Name = "mnuPrincipalHelp"
        Me.mnuPrincipalHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuPrincipalHelp.Text = "&Help"
        '
        'mnuPrincipalHelpHelp
        '
        Me.mnuPrincipalHelpHelp.Image = CType(resources.GetObject("mnuPrincipalHelpHelp.Image"), System.Drawing.Image)
        Me.mnuPrincipalHelpHelp.Name = "mnuPrincipalHelpHelp"
        Me.mnuPrincipalHelpHelp.Size = New System.Drawing.Size(116, 22)
        Me.mnuPrincipalHelpHelp.Text = "&Help"
        Me.mnuPrincipalHelpHelp.Visible = False
        '
        'mnuPrincipalHelpSupport
        '
        Me.mnuPrincipalHelpSupport.Image = CType(resources.GetObject("mnuPrincipalHelpSupport.Image"), System.Drawing.Image)
        Me.mnuPrincipalHelpSupport.Name = "mnuPrincipalHelpSupport"
        Me.mnuPrincipalHelpSupport.Size = New System.Drawing.Size(116, 22)
        Me.mnuPrincipalHelpSupport.Text = "&Support"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(113, 6)
        '
        'mnuPrincipalHelpAbout
        '
        Me.mnuPrincipalHelpAbout.Image = CType(resources.GetObject("mnuPrincipalHelpAbout.Image"), System.Drawing.Image)
        Me.mnuPrincipalHelpAbout.Name = "mnuPrincipalHelpAbout"
        Me.mnuPrincipalHelpAbout.Size = New System.Drawing.Size(116, 22)
        Me.mnuPrincipalHelpAbout.Text = "&About"
        '
        'mnuPrincipalHelpUpdate
        '
        Me.mnuPrincipalHelpUpdate.Image = CType(resources.GetObject("mnuPrincipalHelpUpdate.Image"), System.Drawing.Image)
        Me.mnuPrincipalHelpUpdate.Name = "mnuPrincipalHelpUpdate"
        Me.mnuPrincipalHelpUpdate.Size = New System.Drawing.Size(116, 22)
        Me.mnuPrincipalHelpUpdate.Text = "&Update"
        Me.mnuPrincipalHelpUpdate.Visible = False
        '
        'pnlMainTopConnection
        '
        Me.pnlMainTopConnection.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlMainTopConnection.BackgroundImage = My.Resources.Resources.barra_superior_fondo
        Me.pnlMainTopConnection.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlMainTopConnection.Controls.Add(Me.lblConnectionInfo)
        Me.pnlMainTopConnection.Controls.Add(Me.pbxTopBarMeldarelLogo)
        Me.pnlMainTopConnection.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMainTopConnection.Location = New System.Drawing.Point(1, 25)
        Me.pnlMainTopConnection.Name = "pnlMainTopConnection"
        Me.pnlMainTopConnection.Size = New System.Drawing.Size(898, 30)
        Me.pnlMainTopConnection.TabIndex = 4
        '
        'lblConnectionInfo
        '
        Me.lblConnectionInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblConnectionInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblConnectionInfo.Font = New System.Drawing.Font("Century Gothic", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblConnectionInfo.ForeColor = System.Drawing.Color.White
        Me.lblConnectionInfo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblConnectionInfo.Location = New System.Drawing.Point(0, 0)
        Me.lblConnectionInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.lblConnectionInfo.Name = "lblConnectionInfo"
        Me.lblConnectionInfo.Padding = New System.Windows.Forms.Padding(0, 6, 0, 5)
        Me.lblConnectionInfo.Size = New System.Drawing.Size(792, 30)
        Me.lblConnectionInfo.TabIndex = 2
        Me.lblConnectionInfo.Text = "Connection Info"
        Me.lblConnectionInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbxTopBarMeldarelLogo
        '
        Me.pbxTopBarMeldarelLogo.BackColor = System.Drawing.Color.Transparent
        Me.pbxTopBarMeldarelLogo.Dock = System.Windows.Forms.DockStyle.Right
        Me.pbxTopBarMeldarelLogo.Image = My.Resources.Resources.logo_barra_sup_new
        Me.pbxTopBarMeldarelLogo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.pbxTopBarMeldarelLogo.Location = New System.Drawing.Point(792, 0)
        Me.pbxTopBarMeldarelLogo.Name = "pbxTopBarMeldarelLogo"
        Me.pbxTopBarMeldarelLogo.Size = New System.Drawing.Size(106, 30)
        Me.pbxTopBarMeldarelLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxTopBarMeldarelLogo.TabIndex = 1
        Me.pbxTopBarMeldarelLogo.TabStop = False
        '
        'pnlTopBar
        '
        Me.pnlTopBar.Controls.Add(Me.pnlTopBarRight)
        Me.pnlTopBar.Controls.Add(Me.pnltopBarMiddle)
        Me.pnlTopBar.Controls.Add(Me.pnlTopBarLeft)
        Me.pnlTopBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTopBar.Location = New System.Drawing.Point(1, 1)
        Me.pnlTopBar.Name = "pnlTopBar"
        Me.pnlTopBar.Size = New System.Drawing.Size(898, 24)
        Me.pnlTopBar.TabIndex = 1
        '
        'pnlTopBarRight
        '
        Me.pnlTopBarRight.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRight.Controls.Add(Me.pnlTopBarRight1)
        Me.pnlTopBarRight.Controls.Add(Me.pnlTopBarRight2)
        Me.pnlTopBarRight.Controls.Add(Me.pnlTopBarRight3)
        Me.pnlTopBarRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRight.Location = New System.Drawing.Point(818, 0)
        Me.pnlTopBarRight.Name = "pnlTopBarRight"
        Me.pnlTopBarRight.Size = New System.Drawing.Size(80, 24)
        Me.pnlTopBarRight.TabIndex = 5
        '
        'pnlTopBarRight1
        '
        Me.pnlTopBarRight1.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRight1.Controls.Add(Me.pbxWindowIcon1)
        Me.pnlTopBarRight1.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRight1.Location = New System.Drawing.Point(2, 0)
        Me.pnlTopBarRight1.Name = "pnlTopBarRight1"
        Me.pnlTopBarRight1.Size = New System.Drawing.Size(26, 24)
        Me.pnlTopBarRight1.TabIndex = 7
        '
        'pbxWindowIcon1
        '
        Me.pbxWindowIcon1.BackColor = System.Drawing.Color.Black
        Me.pbxWindowIcon1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbxWindowIcon1.Image = CType(resources.GetObject("pbxWindowIcon1.Image"), System.Drawing.Image)
        Me.pbxWindowIcon1.InitialImage = CType(resources.GetObject("pbxWindowIcon1.InitialImage"), System.Drawing.Image)
        Me.pbxWindowIcon1.Location = New System.Drawing.Point(5, 3)
        Me.pbxWindowIcon1.Name = "pbxWindowIcon1"
        Me.pbxWindowIcon1.Size = New System.Drawing.Size(18, 18)
        Me.pbxWindowIcon1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxWindowIcon1.TabIndex = 1
        Me.pbxWindowIcon1.TabStop = False
        '
        'pnlTopBarRight2
        '
        Me.pnlTopBarRight2.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRight2.Controls.Add(Me.pbxWindowIcon2)
        Me.pnlTopBarRight2.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRight2.Location = New System.Drawing.Point(28, 0)
        Me.pnlTopBarRight2.Name = "pnlTopBarRight2"
        Me.pnlTopBarRight2.Size = New System.Drawing.Size(26, 24)
        Me.pnlTopBarRight2.TabIndex = 6
        '
        'pbxWindowIcon2
        '
        Me.pbxWindowIcon2.BackColor = System.Drawing.Color.Black
        Me.pbxWindowIcon2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbxWindowIcon2.Image = CType(resources.GetObject("pbxWindowIcon2.Image"), System.Drawing.Image)
        Me.pbxWindowIcon2.InitialImage = CType(resources.GetObject("pbxWindowIcon2.InitialImage"), System.Drawing.Image)
        Me.pbxWindowIcon2.Location = New System.Drawing.Point(5, 3)
        Me.pbxWindowIcon2.Name = "pbxWindowIcon2"
        Me.pbxWindowIcon2.Size = New System.Drawing.Size(18, 18)
        Me.pbxWindowIcon2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxWindowIcon2.TabIndex = 1
        Me.pbxWindowIcon2.TabStop = False
        '
        'pnlTopBarRight3
        '
        Me.pnlTopBarRight3.BackColor = System.Drawing.Color.Black
        Me.pnlTopBarRight3.Controls.Add(Me.pbxWindowIcon3)
        Me.pnlTopBarRight3.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopBarRight3.Location = New System.Drawing.Point(54, 0)
        Me.pnlTopBarRight3.Name = "pnlTopBarRight3"
        Me.pnlTopBarRight3.Size = New System.Drawing.Size(26, 24)
        Me.pnlTopBarRight3.TabIndex = 5
        '
        'pbxWindowIcon3
        '
        Me.pbxWindowIcon3.BackColor = System.Drawing.Color.Black
        Me.pbxWindowIcon3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbxWindowIcon3.Image = CType(resources.GetObject("pbxWindowIcon3.Image"), System.Drawing.Image)
        Me.pbxWindowIcon3.InitialImage = CType(resources.GetObject("pbxWindowIcon3.InitialImage"), System.Drawing.Image)
        Me.pbxWindowIcon3.Location = New System.Drawing.Point(5, 3)
        Me.pbxWindowIcon3.Name = "pbxWindowIcon3"
        Me.pbxWindowIcon3.Size = New System.Drawing.Size(18, 18)
        Me.pbxWindowIcon3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxWindowIcon3.TabIndex = 1
        Me.pbxWindowIcon3.TabStop = False
        '
        'pnltopBarMiddle
        '
        Me.pnltopBarMiddle.BackColor = System.Drawing.Color.Black
        Me.pnltopBarMiddle.Controls.Add(Me.lblWindowTitle)
        Me.pnltopBarMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnltopBarMiddle.Location = New System.Drawing.Point(30, 0)
        Me.pnltopBarMiddle.Name = "pnltopBarMiddle"
        Me.pnltopBarMiddle.Size = New System.Drawing.Size(868, 24)
        Me.pnltopBarMiddle.TabIndex = 2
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
        Me.pbxAppIcon.Image = CType(resources.GetObject("pbxAppIcon.Image"), System.Drawing.Image)
        Me.pbxAppIcon.InitialImage = CType(resources.GetObject("pbxAppIcon.InitialImage"), System.Drawing.Image)
        Me.pbxAppIcon.Location = New System.Drawing.Point(4, 4)
        Me.pbxAppIcon.Name = "pbxAppIcon"
        Me.pbxAppIcon.Size = New System.Drawing.Size(16, 16)
        Me.pbxAppIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxAppIcon.TabIndex = 0
        Me.pbxAppIcon.TabStop = False
        '
        'clsFrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Gray
        Me.ClientSize = New System.Drawing.Size(900, MIN_RESOLUTION_Y)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlMenuPrincipal)
        Me.Controls.Add(Me.pnlMainTopConnection)
        Me.Controls.Add(Me.pnlTopBar)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mnuPrincipal
        Me.Name = "clsFrmMain"
        Me.Padding = New System.Windows.Forms.Padding(1)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.pnlMain.ResumeLayout(False)
        Me.pnlContent.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.pnlBottomBarMain.ResumeLayout(False)
        Me.pnlBottomBarMain.PerformLayout()
        Me.pnlBottomBarStatus.ResumeLayout(False)
        Me.pnlBottomBarStatus.PerformLayout()
        Me.pnlBottomBarResize.ResumeLayout(False)
        CType(Me.pbxWindowResize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMenuPrincipal.ResumeLayout(False)
        Me.pnlMenuPrincipal.PerformLayout()
        Me.pnlCurrentUser.ResumeLayout(False)
        Me.pnlCurrentUser.PerformLayout()
        CType(Me.pbxUser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.mnuPrincipal.ResumeLayout(False)
        Me.mnuPrincipal.PerformLayout()
        Me.pnlMainTopConnection.ResumeLayout(False)
        CType(Me.pbxTopBarMeldarelLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopBar.ResumeLayout(False)
        Me.pnlTopBarRight.ResumeLayout(False)
        Me.pnlTopBarRight1.ResumeLayout(False)
        CType(Me.pbxWindowIcon1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopBarRight2.ResumeLayout(False)
        CType(Me.pbxWindowIcon2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopBarRight3.ResumeLayout(False)
        CType(Me.pbxWindowIcon3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnltopBarMiddle.ResumeLayout(False)
        Me.pnltopBarMiddle.PerformLayout()
        Me.pnlTopBarLeft.ResumeLayout(False)
        CType(Me.pbxAppIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class

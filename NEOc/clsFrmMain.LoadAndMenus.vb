' Sets up and drives the main window. The constructor and the Load handler set fonts and
' renderers, embed the tree and property views, and pick the cloud or local-network startup path;
' that path ends with a startup dialog and the welcome window, or with a restart of the app. Menu
' and toolbar handlers mostly forward to raise… routines, and toolbar buttons reuse the menu
' handlers so both routes run the same code. Picture boxes and mouse handlers on the top panel and
' title label act as a title bar: they minimize, maximize, restore, exit and drag the window.
' CreateParams reads _enable_WS_EX_COMPOSITED, which turnOn/turnOff switch around layout changes
' and drags, and _old_left/_old_top carry the restore position from maximizing to the next
' restore.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Reflection

Partial Public Class clsFrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs InitializeComponent before anything else, because the reflection call and the font
    ''' assignment below touch designer-created members.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.GetType.GetProperty("DoubleBuffered", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Me, True, Nothing)

        lblUserAndProfile.Font = CustomFont.GetInstance(9, System.Drawing.FontStyle.Regular)

    End Sub

    ''' <summary>
    ''' WinForms reads this whenever it builds the window's styles, so the composited flag only
    ''' takes effect the next time CreateParams is read.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            ' The OR adds both bits from the comment below, 0x20000 Or 0x80000 = 0xA0000, on top
            ' of whatever style the base class returns.
            Dim cp As CreateParams = MyBase.CreateParams
            'WS_MINIMIZEBOX 0x20000 Or WS_SYSMENU 0x80000
            cp.Style = cp.Style Or &HA0000

            ' -1 is a sentinel meaning "not captured yet": the first read stores the base ExStyle,
            ' and every later read with the flag off restores exactly that value instead of OR-ing
            ' onto a style that may still carry the composited bit.
            If Me._originalExStyle = -1 Then
                Me._originalExStyle = cp.ExStyle
            End If

            If Me._enable_WS_EX_COMPOSITED Then
                'WS_EX_COMPOSITED 0x02000000
                'Draws from the bottom up And turns on double buffering
                cp.ExStyle = cp.ExStyle Or &H2000000
            Else
                cp.ExStyle = Me._originalExStyle
            End If

            Return cp
        End Get
    End Property


#Region "Private Sub Form1_Load"

    ''' <summary>
    ''' Runs the whole startup sequence. Layout is suspended from here until the ResumeLayout call
    ''' below, so the many size, font and docking changes are applied in one pass. The window-state,
    ''' connection and dialog steps come after that, once the form is laid out.
    ''' </summary>
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        Me.SuspendLayout()

        pUpdateLanguage()
        ' Sets padding, resize grip and the maximize image for the form's starting state; it also
        ' flips the composited flag on and back off.
        pUpdateWindowSate()

        ' Set the appropriate icons
        Me.Icon = IMG_APP_ICON
        pbxAppIcon.Image = IMG_WINDOW_ICON

        'Apply current tema to main form's ToolStrip
        mnuPrincipal.RenderMode = ToolStripRenderMode.Professional
        ' The menu strip gets the same renderer and colour scheme as ToolStrip1 below, so the two
        ' strips look alike.
        mnuPrincipal.Renderer = New CustomMenuStripRenderer(New clsDefaultColorScheme())


        'Initialize the extra info strings to their default values. When assigning a specific info, the relative position
        'will be updated with it
        _extraInfoTexts = New String([Enum].GetValues(GetType(extraInfoItems)).Length - 1) {}

        ' The title label gets an extra Paint handler on top of its normal drawing, added here at
        ' runtime rather than through a Handles clause.
        AddHandler lblWindowTitle.Paint, AddressOf lblWindowTitle_Paint
        lblWindowTitle.Font = CustomFontBold.GetInstance(9, System.Drawing.FontStyle.Bold)
        lblWindowTitle.ForeColor = Color.White


        ' Set the title of the window and other labels
        Me.Text = fsGetAppNameAndVersion(True)
        ' The window caption and the title label show the same name-and-version string.
        lblWindowTitle.Text = fsGetAppNameAndVersion(True)

        'Set connection indicator
        If cloudMode Then
            ' This first indicator text is provisional: near the end of Load, on the paths that do
            ' not restart, the label and its tooltip are overwritten with the login summary.
            lblConnectionInfo.Text = My.Resources.StringResources.eCloudModoECloud
        Else
            lblConnectionInfo.Text = My.Resources.StringResources.eCloudModoRedLocal
        End If
        ttMainForm.SetToolTip(lblConnectionInfo, lblConnectionInfo.Text)

        'Set minimum size for the main form
        Me.MinimumSize = New System.Drawing.Size(New System.Drawing.Point(MIN_RESOLUTION_X, MIN_RESOLUTION_Y))

        ' Set the appropiate maximize button
        If (Me.WindowState = FormWindowState.Maximized) Then
            pbxWindowIcon2.Image = My.Resources.demaximizeButton
        ElseIf (Me.WindowState = FormWindowState.Normal) Then
            pbxWindowIcon2.Image = My.Resources.maximizeButton
        End If

        'Set font to ToolStrip
        DirectCast(mnuPrincipal, ToolStrip).Font = CustomFontBold.GetInstance(9, FontStyle.Regular)

        ' Both trees are created as child forms (TopLevel False) docked into the left panel and
        ' hidden; SetMainFormView later decides which one is visible.
        viewPAVA = New clsFrmTreePAVA
        viewPAVA.TopLevel = False
        scMain.Panel1.Controls.Add(viewPAVA)
        viewPAVA.Dock = DockStyle.Fill
        viewPAVA.Hide()
        ' Expanding every node can scroll the tree, so TopNode is then set back to the first root,
        ' guarded for an empty tree.
        viewPAVA.tvPAVA.ExpandAll()
        If viewPAVA.tvPAVA.Nodes.Count > 0 Then
            viewPAVA.tvPAVA.TopNode = viewPAVA.tvPAVA.Nodes(0)
        End If

        viewEquipment = New clsFrmTreeEquipment
        viewEquipment.TopLevel = False
        scMain.Panel1.Controls.Add(viewEquipment)
        viewEquipment.Dock = DockStyle.Fill
        viewEquipment.Hide()
        viewEquipment.tvEquipment.ExpandAll()
        If viewEquipment.tvEquipment.Nodes.Count > 0 Then
            viewEquipment.tvEquipment.TopNode = viewEquipment.tvEquipment.Nodes(0)
        End If

        ' The property view is the only embedded form shown at once, filling the right panel.
        viewProps = New clsFrmPropertyViewMain
        viewProps.TopLevel = False
        scMain.Panel2.Refresh()
        scMain.Panel2.Controls.Add(viewProps)
        viewProps.Dock = DockStyle.Fill
        viewProps.Show()
        ' Mono raises Load before the child controls have handles (.NET creates them first); the views
        ' are built when viewProps gets its handle, so the handles are made here, outermost first.
        Dim noHandle As New Stack(Of Control)
        ' The loop climbs from viewProps through its parents and stops at the first control that
        ' already has a handle. A Stack is enumerated last-pushed first, so if viewProps and
        ' Panel2 lack handles but scMain has one, Panel2 is created before viewProps.
        Dim ctl As Control = viewProps
        Do While ctl IsNot Nothing AndAlso Not ctl.IsHandleCreated
            noHandle.Push(ctl)
            ctl = ctl.Parent
        Loop
        For Each ctl In noHandle
            ' Reading Handle is what creates it; the ToInt64 result is thrown away.
            ctl.Handle.ToInt64()
        Next

        _lblECloud.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblBACKUP.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblSysCtrl.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblSysLink.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblSysData.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblEMG.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblFLT.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblDIS.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblEventsEditMode.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblUPDATING.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        _lblMSGUPLOAD.Font = CustomFont.GetInstance(9, FontStyle.Regular)

        ' The text label and the state label of the upload indicator both open the file-upload
        ' form on double-click.
        AddHandler _lblMSGUPLOAD.DoubleClick, AddressOf pOpenFileUploadForm
        AddHandler _lblMSGUPLOAD_State.DoubleClick, AddressOf pOpenFileUploadForm
        _lblExtraInfo.Font = CustomFont.GetInstance(9, FontStyle.Regular)

        With ToolStrip1
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .RenderMode = ToolStripRenderMode.Professional
            .Renderer = New CustomMenuStripRenderer(New clsDefaultColorScheme())
            .BackColor = Color.FromArgb(224, 224, 224)
            .Height = 25
            ' Places the toolbar directly under the menu strip; the Top value is also what
            ' pnlCurrentUser_Paint uses to draw its matching band.
            .Top = mnuPrincipal.Height
        End With

        ' The type test guards the cast, so RoundedEdges is only switched off when the renderer
        ' derives from ToolStripProfessionalRenderer.
        If TypeOf ToolStrip1.Renderer Is ToolStripProfessionalRenderer Then
            DirectCast(ToolStrip1.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False
        End If

        'Add handlers to buttons click event in ToolStripMenu
        AddHandler btnHideSystemTree.Click, AddressOf mnuPrincipalHideShowSystemTree_Click
        ' Toolbar buttons are wired to the menu handlers, so the hide/show buttons and menu items
        ' update each other's text, check mark and image from the same collapsed state.
        AddHandler btnHideSelectionFilters.Click, AddressOf mnuPrincipalHideShowSelectionFilters_Click

        AddHandler btnNewPrj.Click, AddressOf mnuPrincipalProjectNew_Click
        AddHandler btnOpenPrj.Click, AddressOf mnuPrincipalProjectOpen_Click
        AddHandler btnSavePrj.Click, AddressOf mnuPrincipalProjectSave_Click
        AddHandler btnPrintPrj.Click, AddressOf mnuPrincipalProjectPrint_Click

        AddHandler btnDiscover.Click, AddressOf mnuPrincipalToolsSearchSystemDevices_Click


        'Set initial Main Form Status
        pUpdateMainFormStatus()

        CheckForIllegalCrossThreadCalls = False

        Me.ResumeLayout()

        ' Leaves the composited style off once the startup layout is done.
        turnOff_WS_EX_COMPOSITED()

        'Set the window as maximized
        Dim sc As Screen = Screen.FromControl(Me)
        ' Stores the position relative to the working area before maximizing, the same offset
        ' pbxWindowIcon2_Click stores, so the first restore puts the window back where it opened
        ' on the current screen.
        _old_left = Me.Left - sc.WorkingArea.Left
        _old_top = Me.Top - sc.WorkingArea.Top

        Me.WindowState = FormWindowState.Maximized
        ' Sizes the window to StartScreen's working area, not to the screen found just above.
        SetWindowPos(CInt(Me.Handle), 0, StartScreen.WorkingArea.Left, StartScreen.WorkingArea.Top, StartScreen.WorkingArea.Width, StartScreen.WorkingArea.Height, 0)

        If cloudMode Then
            ' The cloud window is shown and then the shared reference is cleared.
            clsNEOcGUI.frmECloud.pShowWindow()
            clsNEOcGUI.frmECloud = Nothing
        End If

        ' The backup indicator starts hidden with its LED off; only the cloud indicator reflects a
        ' live value here.
        frmMain.pShowECloudState(cloudConnActive)

        frmMain.pShowBackupState(False)
        frmMain.pSetBackupState(LedState.ledOff, Nothing)

        Dim fsInfoTitle As String = String.Empty
        Dim fsInfoLogin As String = String.Empty
        Dim fbGoToLoginScreen As Boolean = False

        ' Three startup paths: a live cloud connection, cloud mode without a live connection, and
        ' local network mode. Only the first and last continue to the dialog and welcome window.
        If cloudConnActive Then
            ' A core with no name is shown by serial number in angle brackets: an empty CoreName
            ' and serial "A1" give "<A1>".
            If L4ToGrpcBridge.CoreName Is Nothing OrElse L4ToGrpcBridge.CoreName = String.Empty Then
                fsInfoTitle = "<" & L4ToGrpcBridge.CoreSerialNumber & ">"
            Else
                fsInfoTitle = L4ToGrpcBridge.CoreName
            End If
            fsInfoLogin = My.Resources.StringResources.eCloudConexionECloud & " :: " & auxCoreParentName & " :: " & fsInfoTitle & " / " & auxCoreProject & " / " & auxCoreCountry & " / " & auxCoreLocation
            ' The dialog text is the cloud-mode message, two line breaks, then the core name or
            ' bracketed serial built above.
            fsInfoTitle = My.Resources.StringResources.eCloudTrabajandoEnModoConexionECloud & vbCrLf & vbCrLf & fsInfoTitle

            ' Cloud discovery results arrive through the bridge's DeviceDiscovered event; in local
            ' mode they come from a new clsDiscover instead.
            AddHandler L4ToGrpcBridge.DeviceDiscovered, AddressOf hCloudDiscover_AddDiscovered
        ElseIf cloudMode Then
            ' Cloud mode without an active connection sends the user back to login rather than
            ' opening a working session.
            fbGoToLoginScreen = True
        Else
            appDiscover = New clsDiscover

            'Show welcome message
            fsInfoLogin = My.Resources.StringResources.eCloudModoRedLocal
            fsInfoTitle = My.Resources.StringResources.eCloudTrabajandoEnModoRedLocal

            AddHandler appDiscover.addDiscovered, AddressOf hDiscover_AddDiscovered
        End If

        If fbGoToLoginScreen = True Then

            'Unsubscribe to cloud System
            FirebaseUnsubscribeToUserSystems()

            'Unsubscribe to all systems States
            FirebaseUnsubscribeToUserSystemsStateAll()

            'Unsubscribe HeartBeat Config
            FirebaseUnsubscribeToHeartBeatConfig()

            'Logout from Firebase
            FirebaseLogout()

            ' Reinicciar aplicacion
            raiseRestartAppEvent()

            ' Returning here skips the connection label, the startup dialog and the welcome
            ' window, since the app is being restarted.
            Return
        End If

        ' Replaces the provisional indicator text set earlier with the full summary of the chosen
        ' path.
        lblConnectionInfo.Text = fsInfoLogin
        ttMainForm.SetToolTip(lblConnectionInfo, fsInfoLogin)
        foShowOkDialog(fsInfoTitle, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)


        ' The welcome window comes last, after the startup dialog call.
        clsNEOcGUI.frmWelcome.pShowWindow()
    End Sub

#End Region

    ''' <summary>
    ''' The first close request is always cancelled and turned into the exit event, so the exit
    ''' logic decides what happens. While _closing stays True, a later close passes through and the
    ''' form closes.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not _closing Then
            _closing = True
            raiseExitAppEvent()
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Re-arms the interception above, so the next close request goes through the exit event again.
    ''' </summary>
    Public Sub cancelClosing()
        _closing = False
    End Sub

    ''' <summary>
    ''' Only sets the flag that CreateParams reads; MaximizeBox is assigned True in both this method
    ''' and turnOff.
    ''' </summary>
    Public Sub turnOn_WS_EX_COMPOSITED()
        _enable_WS_EX_COMPOSITED = True
        Me.MaximizeBox = True
    End Sub
    Public Sub turnOff_WS_EX_COMPOSITED()
        _enable_WS_EX_COMPOSITED = False
        Me.MaximizeBox = True
    End Sub

    Private Sub pnlBottomBar_Resize(sender As Object, e As System.EventArgs) Handles pnlBottomBarMain.Resize
        ' Refresh repaints the bar at once instead of waiting for a later paint message, so its
        ' drawing follows each size change.
        pnlBottomBarMain.Refresh()
    End Sub

#Region "Main Form Menu"

    ''' <summary>
    ''' Paints the whole menu strip with a vertical gradient from white at the top to mid grey
    ''' (128,128,128) at the bottom, then disposes the brush.
    ''' </summary>
    Private Sub mnuPrincipal_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles mnuPrincipal.Paint
        Dim CurrentGraphic As Graphics
        Dim r As New Rectangle
        Dim gradientBrush As LinearGradientBrush

        CurrentGraphic = e.Graphics

        ' sender is typed as Object, so Width, Height and Font here are resolved at run time.
        r = New Rectangle(0, 0, sender.Width, sender.Height)
        gradientBrush = New LinearGradientBrush(r, Color.White, Color.FromArgb(128, 128, 128), LinearGradientMode.Vertical)
        sender.Font = CustomFont.GetInstance(9, FontStyle.Regular)

        CurrentGraphic.FillRectangle(gradientBrush, r)

        gradientBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws three bands that line up with the strips in front: a gradient as tall as the menu
    ''' strip, a solid band at the toolbar's position, and a one-pixel divider under it.
    ''' </summary>
    Private Sub pnlCurrentUser_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles pnlCurrentUser.Paint
        Dim CurrentGraphic As Graphics
        Dim r As Rectangle
        Dim gradientBrush As LinearGradientBrush
        Dim solidBrush As SolidBrush

        CurrentGraphic = e.Graphics

        r = New Rectangle(0, 0, sender.Width, frmMain.mnuPrincipal.Height)
        gradientBrush = New LinearGradientBrush(r, Color.White, Color.FromArgb(128, 128, 128), LinearGradientMode.Vertical)
        ' Grey 224 is the same colour given to ToolStrip1's BackColor in Load, so the band blends
        ' with the toolbar.
        solidBrush = New SolidBrush(Color.FromArgb(224, 224, 224))
        sender.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        CurrentGraphic.FillRectangle(gradientBrush, r)

        r = New Rectangle(0, frmMain.ToolStrip1.Top, sender.Width, ToolStrip1.Height)
        CurrentGraphic.FillRectangle(solidBrush, r)

        ' The same brush is reused for the divider by changing its colour to 180 grey, so only two
        ' brushes need disposing.
        solidBrush.Color = Color.FromArgb(180, 180, 180)
        ' The divider sits on the toolbar's last pixel row: with a menu height of 24 and toolbar
        ' height 25, Top is 24 and the line is drawn at y = 24 + 25 - 1 = 48.
        r = New Rectangle(0, frmMain.ToolStrip1.Top + frmMain.ToolStrip1.Height - 1, sender.Width, 1)
        CurrentGraphic.FillRectangle(solidBrush, r)

        gradientBrush.Dispose()
        solidBrush.Dispose()
    End Sub

    ' Menú del sistema
    Private Sub mnuPrincipalProjectNew_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalProjectNew.Click
        raiseNewProjectEvent()
    End Sub
    Private Sub mnuPrincipalProjectOpen_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalProjectOpen.Click
        raiseOpenProjectEvent()
    End Sub
    Private Sub mnuPrincipalProjectClose_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalProjectClose.Click
        raiseCloseProjectEvent()
    End Sub
    Private Sub mnuPrincipalProjectSave_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalProjectSave.Click
        raiseSaveProjectEvent()
    End Sub
    Private Sub mnuPrincipalProjectSaveAs_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalProjectSaveAs.Click
        raiseSaveAsProjectEvent()
    End Sub
    Private Sub mnuPrincipalProjectPrint_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalProjectPrint.Click
        ' Print and print-to-file share one event; the Boolean picks printing to a file.
        raisePrintProjectEvent(False)
    End Sub
    Private Sub mnuPrincipalProjectPrintToFile_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalProjectPrintToFile.Click
        raisePrintProjectEvent(True)
    End Sub
    ''' <summary>
    ''' No Handles clause, so this only runs for items it is attached to with AddHandler; each
    ''' item's Tag is converted to a String and passed on.
    ''' </summary>
    Private Sub mnuPrincipalRecentProjectOpen_Click(sender As System.Object, e As System.EventArgs)
        Dim ciMenuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        raiseOpenRecentProjectEvent(CStr(ciMenuItem.Tag))
    End Sub
    Private Sub mnuPrincipalProjectExit_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalProjectExit.Click
        raiseExitAppEvent()
    End Sub
    Private Sub mnuPrincipalProjectRestart_Click(sender As Object, e As EventArgs) Handles mnuPrincipalProjectRestart.Click
        ' Restart goes through hGui_RestartFromMainMenu rather than a raise… routine like its
        ' neighbours.
        hGui_RestartFromMainMenu()
    End Sub
    Private Sub mnuPrincipalProjectChangeConnectionModeTool_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalProjectChangeConnectionModeTool.Click
        raiseChangeConnectionMode()
    End Sub
    ' Menú de Vista
    Private Sub mnuPrincipalViewVAS_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalViewVAS.Click
        ' The VAS, PAS and PAVA items all select the same MainFormView.PAVA view.
        SetMainFormView(MainFormView.PAVA, False)
    End Sub
    Private Sub mnuPrincipalViewPAS_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalViewPAS.Click
        SetMainFormView(MainFormView.PAVA, False)
    End Sub
    Private Sub mnuPrincipalViewPAVA_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalViewPAVA.Click
        SetMainFormView(MainFormView.PAVA, False)
    End Sub
    Private Sub mnuPrincipalViewDevices_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalViewDevices.Click
        SetMainFormView(MainFormView.Equipment, False)
    End Sub
    ''' <summary>
    ''' The labels set in each branch describe the state the tree is about to enter, because the
    ''' toggle happens only at the end; when Panel1 is collapsed now, it will be shown, so the
    ''' button is unchecked and offers ArbolDelSistemaOcultar.
    ''' </summary>
    Private Sub mnuPrincipalHideShowSystemTree_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalViewHideShowSystemTree.Click
        If (frmMain.scMain.Panel1Collapsed) Then
            mnuPrincipalViewHideShowSystemTree.Text = My.Resources.StringResources.ArbolDelSistemaOcultar
            btnHideSystemTree.Checked = False
            btnHideSystemTree.ToolTipText = My.Resources.StringResources.ArbolDelSistemaOcultar
            btnHideSystemTree.Image = My.Resources.systemTreeIcon
        Else
            mnuPrincipalViewHideShowSystemTree.Text = My.Resources.StringResources.ArbolDelSistemaMostrar
            btnHideSystemTree.Checked = True
            btnHideSystemTree.ToolTipText = My.Resources.StringResources.ArbolDelSistemaMostrar
            btnHideSystemTree.Image = My.Resources.systemTreeIconOff
        End If
        frmMain.scMain.Panel1Collapsed = Not frmMain.scMain.Panel1Collapsed
    End Sub
    ''' <summary>
    ''' Same pattern as the system tree toggle, applied to the property view's filter panel: labels
    ''' first, then Panel1Collapsed is flipped.
    ''' </summary>
    Private Sub mnuPrincipalHideShowSelectionFilters_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalViewHideShowSelectionFilters.Click
        If (viewProps.scProperties.Panel1Collapsed) Then
            mnuPrincipalViewHideShowSelectionFilters.Text = My.Resources.StringResources.FiltrosDeSeleccionOcultar
            btnHideSelectionFilters.Checked = False
            btnHideSelectionFilters.ToolTipText = My.Resources.StringResources.FiltrosDeSeleccionOcultar
            btnHideSelectionFilters.Image = My.Resources.selectionFiltersIcon
        Else
            mnuPrincipalViewHideShowSelectionFilters.Text = My.Resources.StringResources.FiltrosDeSeleccionMostrar
            btnHideSelectionFilters.Checked = True
            btnHideSelectionFilters.ToolTipText = My.Resources.StringResources.FiltrosDeSeleccionMostrar
            btnHideSelectionFilters.Image = My.Resources.selectionFiltersIconOff
        End If
        viewProps.scProperties.Panel1Collapsed = Not viewProps.scProperties.Panel1Collapsed
    End Sub

    ' Menú de Herramientas
    Private Sub mnuPrincipalToolsSearchSystemDevices_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalToolsSearchSystemDevices.Click
        raiseShowDiscoverWindow()
    End Sub
    Private Sub mnuPrincipalToolsUpdateDevices_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalToolsUpdateDevices.Click
        frmFirmware.pShowFirmwareWindow()
    End Sub
    Private Sub mnuPrincipalToolsPreferences_Click(sender As Object, e As System.EventArgs) Handles mnuPrincipalToolsPreferences.Click
        ' Each click builds a new preferences form and stores it in frmPreferences before showing
        ' it.
        frmPreferences = New clsFormPreferences
        frmPreferences.pShow()
    End Sub
    Private Sub mnuPrincipalToolsImportPreferences_Click(sender As Object, e As System.EventArgs) Handles mnuPrincipalToolsImportPreferences.Click
        raiseImportPreferences()
    End Sub
    Private Sub mnuPrincipalToolsExportPreferences_Click(sender As Object, e As System.EventArgs) Handles mnuPrincipalToolsExportPreferences.Click
        raiseExportPreferences()
    End Sub
    Private Sub mnuPrincipalToolsImportSystem_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsImportSystem.Click

        raiseImportSystemFromProject()
    End Sub
    Private Sub mnuPrincipalToolsExportSystem_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsExportSystem.Click

        raiseExportSystemFromProject()
    End Sub
    Private Sub mnuPrincipalToolsUnlinkSystem_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsUnlinkSystem.Click

        raiseUnlinkSystemFromProject()

    End Sub
    Private Sub mnuPrincipalToolsExportEvents_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsExportEvents.Click
        raiseExportEventsToFile()
    End Sub
    Private Sub mnuPrincipalToolsImportEvents_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsImportEvents.Click
        raiseImportEventsFromFile()
    End Sub
    Private Sub mnuPrincipalToolsResetEvents_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsResetEvents.Click
        raiseEventsFactoryReset()
    End Sub
    Private Sub mnuPrincipalToolsUploadProjectBackupMain_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsUploadProjectBackupMain.Click
        ' The upload, download and remove backup items come in pairs that differ only in the
        ' controller passed: MAIN_CONTROLLER or BACKUP_CONTROLLER.
        raiseUploadProjectBackup(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
    End Sub
    Private Sub mnuPrincipalToolsUploadProjectBackupBackup_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsUploadProjectBackupBackup.Click
        raiseUploadProjectBackup(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
    End Sub
    Private Sub mnuPrincipalToolsDownloadProjectBackupMain_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsDownloadProjectBackupMain.Click
        raiseDownloadProjectBackup(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
    End Sub
    Private Sub mnuPrincipalToolsDownloadProjectBackupBackup_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsDownloadProjectBackupBackup.Click
        raiseDownloadProjectBackup(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
    End Sub
    Private Sub mnuPrincipalToolsRemoveProjectBackupMain_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsRemoveProjectBackupMain.Click
        raiseRemoveUploadedProjectBackup(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
    End Sub
    Private Sub mnuPrincipalToolsRemoveProjectBackupBackup_Click(sender As Object, e As EventArgs) Handles mnuPrincipalToolsRemoveProjectBackupBackup.Click
        raiseRemoveUploadedProjectBackup(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
    End Sub

    ' Menú de Ayuda
    Private Sub mnuPrincipalHelpAbout_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalHelpAbout.Click
        ' About and Support each build a fresh form on every click.
        Dim frmAbout As New clsFormAbout
        frmAbout.pShowWindow()
    End Sub
    Private Sub mnuPrincipalHelpSupport_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalHelpSupport.Click
        Dim frmSupport As New clsFormSupport
        frmSupport.pShowWindow()
    End Sub
    Private Sub mnuPrincipalHelpUpdate_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalHelpUpdate.Click
        raiseCheckUpdate()
    End Sub
    Private Sub mnuPrincipalHelpHelp_Click(sender As System.Object, e As System.EventArgs) Handles mnuPrincipalHelpHelp.Click
        raiseShowHelp()
    End Sub

#End Region

#Region "Main Form Title Bar"

    ''' <summary>
    ''' The exit picture box goes through the same exit event as closing the form.
    ''' </summary>
    Private Sub pbxWindowIcon3_Click(sender As System.Object, e As System.EventArgs) Handles pbxWindowIcon3.MouseClick
        raiseExitAppEvent()
    End Sub
    ''' <summary>
    ''' Enter and Leave swap between the pushed and normal exit images to give hover feedback.
    ''' </summary>
    Private Sub pbxWindowIcon3_MouseEnter(sender As System.Object, e As System.EventArgs) Handles pbxWindowIcon3.MouseEnter
        pbxWindowIcon3.Image = My.Resources.exitButtonPushed
    End Sub
    Private Sub pbxWindowIcon3_MouseLeave(sender As System.Object, e As System.EventArgs) Handles pbxWindowIcon3.MouseLeave
        pbxWindowIcon3.Image = My.Resources.exitButton
    End Sub

    ''' <summary>
    ''' Window position relative to the current screen's working area, saved just before maximizing
    ''' and used to place the window on restore.
    ''' </summary>
    Private _old_left As Integer = 0
    Private _old_top As Integer = 0

    ''' <summary>
    ''' Toggles maximize and restore from the button or a double-click on the title area. Positions
    ''' are kept relative to the working area of the screen the form is on: a form at Left 1970 on a
    ''' screen whose area starts at 1920 stores 50 and is restored at 1920 + 50. A minimized form
    ''' matches neither branch and is left as it is.
    ''' </summary>
    Private Sub pbxWindowIcon2_Click(sender As System.Object, e As System.EventArgs) Handles pnltopBarMiddle.DoubleClick, lblWindowTitle.DoubleClick, pbxWindowIcon2.Click

        Dim sc As Screen = Screen.FromControl(Me)
        Me.SuspendLayout()
        If Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
            SetWindowPos(CInt(Me.Handle), 0, sc.WorkingArea.Left + _old_left, sc.WorkingArea.Top + _old_top, Me.Width, Me.Height, 0)
        ElseIf Me.WindowState = FormWindowState.Normal Then
            _old_left = Me.Left - sc.WorkingArea.Left
            _old_top = Me.Top - sc.WorkingArea.Top
            Me.WindowState = FormWindowState.Maximized
            ' Maximizing fills the working area rather than the full screen bounds.
            SetWindowPos(CInt(Me.Handle), 0, sc.WorkingArea.Left, sc.WorkingArea.Top, sc.WorkingArea.Width, sc.WorkingArea.Height, 0)
        End If

        Me.ResumeLayout()

        ' Change images accordly if the window is currently maximize or not
        pUpdateWindowSate()


    End Sub

    ''' <summary>
    ''' Adjusts chrome to the window state: a normal window gets a one-pixel padding frame on the
    ''' form and on pnlMain's left, right and bottom, plus a visible resize grip. A maximized one
    ''' has no padding and no grip, and a minimized one changes nothing. The composited flag is held
    ''' on only while these changes are made.
    ''' </summary>
    Private Sub pUpdateWindowSate()

        Me.SuspendLayout()

        turnOn_WS_EX_COMPOSITED()

        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Padding = New System.Windows.Forms.Padding(1)
            pnlMain.Padding = New System.Windows.Forms.Padding(1, 0, 1, 1)
            pbxWindowResize.Show()
            pbxWindowIcon2.Image = My.Resources.maximizeButton
        ElseIf (Me.WindowState = FormWindowState.Maximized) Then
            Me.Padding = New System.Windows.Forms.Padding(0)
            pnlMain.Padding = New System.Windows.Forms.Padding(0)
            pbxWindowResize.Hide()
            pbxWindowIcon2.Image = My.Resources.demaximizeButton
        End If

        turnOff_WS_EX_COMPOSITED()

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' The pushed image matches the current state, demaximize when maximized and maximize
    ''' otherwise, and Leave restores the unpushed one the same way.
    ''' </summary>
    Private Sub pbxWindowIcon2_MouseEnter(sender As System.Object, e As System.EventArgs) Handles pbxWindowIcon2.MouseEnter
        If (Me.WindowState = FormWindowState.Maximized) Then
            pbxWindowIcon2.Image = My.Resources.demaximizeButtonPushed
        Else
            pbxWindowIcon2.Image = My.Resources.maximizeButtonPushed
        End If
    End Sub
    Private Sub pbxWindowIcon2_MouseLeave(sender As System.Object, e As System.EventArgs) Handles pbxWindowIcon2.MouseLeave
        If (Me.WindowState = FormWindowState.Maximized) Then
            pbxWindowIcon2.Image = My.Resources.demaximizeButton
        Else
            pbxWindowIcon2.Image = My.Resources.maximizeButton
        End If
    End Sub

    Private Sub pbxWindowIcon1_Click(sender As System.Object, e As System.EventArgs) Handles pbxWindowIcon1.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub
    Private Sub pbxWindowIcon1_MouseEnter(sender As System.Object, e As System.EventArgs) Handles pbxWindowIcon1.MouseEnter
        pbxWindowIcon1.Image = My.Resources.minimizeButtonPushed
    End Sub
    Private Sub pbxWindowIcon1_MouseLeave(sender As System.Object, e As System.EventArgs) Handles pbxWindowIcon1.MouseLeave
        pbxWindowIcon1.Image = My.Resources.minimizeButton
    End Sub

    ''' <summary>
    ''' Starts a drag by storing the cursor's offset from the form's top-left corner in screen
    ''' coordinates, and holds the composited flag on until MouseUp.
    ''' </summary>
    Private Sub pnlTopBar_MouseDown(sender As Object, e As MouseEventArgs) Handles pnltopBarMiddle.MouseDown, lblWindowTitle.MouseDown
        _dragging = True
        _mousex = Windows.Forms.Cursor.Position.X - Me.Left
        _mousey = Windows.Forms.Cursor.Position.Y - Me.Top

        turnOn_WS_EX_COMPOSITED()
    End Sub
    Private Sub pnlTopBar_MouseMove(sender As Object, e As MouseEventArgs) Handles pnltopBarMiddle.MouseMove, lblWindowTitle.MouseMove
        If _dragging Then
            ' Moving the form by cursor minus offset keeps the grabbed point under the cursor:
            ' with Left 100 and cursor X 130 the offset is 30, so a cursor at 180 gives Left 150.
            Me.Top = Windows.Forms.Cursor.Position.Y - _mousey
            Me.Left = Windows.Forms.Cursor.Position.X - _mousex
            ' Both bars are repainted on every move step, not left for a later paint.
            pnlTopBar.Refresh()
            pnlBottomBarMain.Refresh()
        End If

    End Sub
    Private Sub pnlTopBar_MouseUp(sender As Object, e As MouseEventArgs) Handles pnltopBarMiddle.MouseUp, lblWindowTitle.MouseUp

        ' Ends the drag and turns the composited flag off again, pairing with the turn-on in
        ' MouseDown.
        _dragging = False
        turnOff_WS_EX_COMPOSITED()

    End Sub

#End Region

End Class

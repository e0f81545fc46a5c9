''' <summary>
''' Provides a borderless window with its own title bar, gradient painting, drag-to-move, a corner
''' grip for resizing, and minimize, maximize and close images that act as buttons. While it is
''' open, the main form is disabled: Load disables it and FormClosing enables it again. The
''' title-bar move and the corner resize share one _dragging flag and the same cursor fields, and
''' each MouseUp handler clears the flag. Every Resize event calls pUpdateWindowState, which sets
''' the padding, the grip and the maximize image to match the window state. On non-Windows
''' platforms, forms nested inside the window are enabled again once it becomes visible.
''' </summary>
Public Class frmWindowTemplate

    Private _dragging As Boolean
    ''' <summary>
    ''' During a move these hold the cursor's offset from the form's top-left corner. During a
    ''' resize they hold the cursor's screen position when the drag started.
    ''' </summary>
    Private _mousex As Integer, _mousey As Integer
    ''' <summary>
    ''' The form size when a resize drag started; the new size is this plus the cursor's travel.
    ''' </summary>
    Private _initialWidth As Integer, _initialHeight As Integer

    Public Sub New()
        InitializeComponent()

        ' Keeps a borderless form from covering the taskbar when maximized. It is read here and
        ' again before maximizing, from the screen the form is on at that time.
        MaximizedBounds = Screen.GetWorkingArea(Me)

        mnuPrincipalWindow.Font = CustomFont.GetInstance(9)
        Me.mnuPrincipalWindow.Renderer = New CustomMenuStripRenderer(New clsDefaultColorScheme())

        lblWindowTitle.Font = CustomFontBold.GetInstance(9)

        pbxAppIcon.Image = IMG_WINDOW_ICON
        Me.Icon = IMG_APP_ICON

        Me.DoubleBuffered = True
        Me.GetType().GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(Me, True, Nothing)
    End Sub

    Private Sub frmWindowTemplate_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Centers the window over the main form and disables the main form until FormClosing
        ' enables it again.
        clsNEOcGUI.pCenterForm(Me, clsNEOcGUI.frmMain)
        clsNEOcGUI.frmMain.pSetEnabled(False)
    End Sub

    ''' <summary>
    ''' Mono's ShowDialog disables every open form, the forms shown inside this window too; they are
    ''' enabled again once the window is visible.
    ''' </summary>
    Private Sub frmWindowTemplate_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' This runs only when the platform is not Win32NT, so the Mono workaround is skipped on
        ' Windows.
        If Visible AndAlso Environment.OSVersion.Platform <> PlatformID.Win32NT Then pEnableInnerForms(Me)
    End Sub

    Private Sub pEnableInnerForms(parent As Control)
        ' Recurses into every child control, because forms can sit inside panels at any depth.
        For Each c As Control In parent.Controls
            If TypeOf c Is Form Then c.Enabled = True
            pEnableInnerForms(c)
        Next
    End Sub

    Private Sub frmWindowTemplate_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        clsNEOcGUI.frmMain.pSetEnabled(True)
    End Sub

    Private Sub pnlBottomBar_Resize(sender As Object, e As EventArgs) Handles pnlBottomBar.Resize
        ' Refresh repaints the whole bar, not only the area the resize exposed.
        pnlBottomBar.Refresh()
    End Sub


    Private Sub pnlToolBar_Paint(sender As Object, e As PaintEventArgs) Handles pnlToolBar.Paint
        ' sender is typed Object, so Width and Height are read through late binding. The vertical
        ' gradient runs from white at the top to mid-gray at the bottom.
        Dim toolBarRectangle As New Rectangle(0, 0, sender.Width, sender.Height)
        Dim myBrush As New Drawing2D.LinearGradientBrush(toolBarRectangle, _
                 Color.White, Color.FromArgb(&H80, &H80, &H80), Drawing2D.LinearGradientMode.Vertical)
        sender.Font = CustomFont.GetInstance(9)
        e.Graphics.FillRectangle(myBrush, toolBarRectangle)
        myBrush.Dispose()
    End Sub

    Private Sub mnuPrincipalWindow_Paint(sender As Object, e As PaintEventArgs) Handles mnuPrincipalWindow.Paint
        Dim graphicsObj As Graphics
        graphicsObj = e.Graphics
        Dim toolBarRectangle As New Rectangle(0, 0, sender.Width, sender.Height)
        Dim myBrush As New Drawing2D.LinearGradientBrush(toolBarRectangle, _
             Color.White, Color.FromArgb(&H80, &H80, &H80), Drawing2D.LinearGradientMode.Vertical)
        sender.Font = CustomFont.GetInstance(9)
        graphicsObj.FillRectangle(myBrush, toolBarRectangle)
        myBrush.Dispose()
    End Sub

    Private Sub pbxWindowIconClose_Click(sender As Object, e As EventArgs) Handles pbxWindowIconClose.MouseClick
        Close()
    End Sub

    Private Sub pbxWindowIconMax_Click(sender As Object, e As EventArgs) Handles pbxWindowIconMax.Click, pnlTopBarMiddle.DoubleClick, lblWindowTitle.DoubleClick
        ' Double-clicks on the title also come here. If the maximize image is hidden, the window
        ' cannot be maximized or restored this way.
        If pbxWindowIconMax.Visible Then
            If Me.WindowState = FormWindowState.Maximized Then
                Me.WindowState = FormWindowState.Normal
                pUpdateWindowState()
            ElseIf Me.WindowState = FormWindowState.Normal Then
                ' Windows takes the maximized position relative to the screen the window maximizes on.
                Dim sc As Screen = Screen.FromControl(Me)
                ' For example, on a 1920x1080 screen whose bounds start at x 1920, with a 40-pixel
                ' taskbar at the bottom, this gives (0, 0, 1920, 1040).
                MaximizedBounds = New Rectangle(sc.WorkingArea.Left - sc.Bounds.Left, sc.WorkingArea.Top - sc.Bounds.Top, sc.WorkingArea.Width, sc.WorkingArea.Height)
                Me.WindowState = FormWindowState.Maximized
                pUpdateWindowState()
            End If
        End If
    End Sub

    Private Sub pUpdateWindowState()
        If Me.WindowState = FormWindowState.Normal Then
            ' In the normal state, a 1-pixel padding keeps a visible edge around the form and the
            ' resize grip is shown. When maximized, both are removed. A minimized state changes
            ' nothing here.
            Me.Padding = New Padding(1)
            pnlMain.Padding = New Padding(1, 0, 1, 1)
            pbxWindowResize.Show()
            pbxWindowIconMax.Image = My.Resources.maximizeButton
        ElseIf Me.WindowState = FormWindowState.Maximized Then
            Me.Padding = New Padding(0)
            pnlMain.Padding = New Padding(0)
            pbxWindowResize.Hide()
            pbxWindowIconMax.Image = My.Resources.demaximizeButton
        End If
    End Sub

    Private Sub pbxWindowIcon1_Click(sender As Object, e As EventArgs) Handles pbxWindowIconMin.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub pnlTopBar_MouseDown(sender As Object, e As MouseEventArgs) Handles pnlTopBarMiddle.MouseDown, lblWindowTitle.MouseDown
        _dragging = True
        ' For example, with the cursor at x 500 and Left at 300 the offset is 200. Moving the
        ' cursor to x 600 then gives Left 400.
        _mousex = Cursor.Position.X - Me.Left
        _mousey = Cursor.Position.Y - Me.Top
    End Sub

    Private Sub pnlTopBar_MouseMove(sender As Object, e As MouseEventArgs) Handles pnlTopBarMiddle.MouseMove, lblWindowTitle.MouseMove
        If _dragging Then
            Me.Top = Cursor.Position.Y - _mousey
            Me.Left = Cursor.Position.X - _mousex
            pnlTopBar.Refresh()
            pnlBottomBar.Refresh()
        End If
    End Sub

    Private Sub pnlTopBar_MouseUp(sender As Object, e As MouseEventArgs) Handles pnlTopBarMiddle.MouseUp, lblWindowTitle.MouseUp
        _dragging = False
    End Sub

    Private Sub pnlBottomBarResize_MouseDown(sender As Object, e As MouseEventArgs) Handles pbxWindowResize.MouseDown
        ' Resizing is refused unless the window is in the normal state, so a maximized window
        ' keeps its bounds.
        If WindowState = FormWindowState.Normal Then
            _dragging = True
            _mousex = Cursor.Position.X
            _mousey = Cursor.Position.Y
            _initialWidth = Me.Width
            _initialHeight = Me.Height
        End If
    End Sub

    Private Sub pnlBottomBarResize_MouseMove(sender As Object, e As MouseEventArgs) Handles pbxWindowResize.MouseMove
        If _dragging Then
            ' For example, starting at width 800 with the cursor at x 1000, a cursor at x 1050
            ' gives width 850.
            Dim w As Integer = _initialWidth + Cursor.Position.X - _mousex
            Dim h As Integer = _initialHeight + Cursor.Position.Y - _mousey
            Me.Size = New Size(w, h)
        End If
    End Sub

    Private Sub pnlBottomBarResize_MouseUp(sender As Object, e As MouseEventArgs) Handles pbxWindowResize.MouseUp
        If _dragging = True Then
            _dragging = False
        End If
    End Sub

    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        pUpdateWindowState()
    End Sub

    Private Sub frmWindowTemplate_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Escape closes the window only while the close image is enabled. The handler ignores
            ' its event args, so passing Nothing is harmless.
            If pbxWindowIconClose.Enabled Then
                pbxWindowIconClose_Click(pbxWindowIconClose, Nothing)
            End If
        End If
    End Sub
End Class

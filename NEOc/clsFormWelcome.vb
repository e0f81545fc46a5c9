Imports System.Windows.Forms

''' <summary>
''' Modal start window that hosts frmWelcome inside frmWindowTemplate. Closing it by any route
''' disposes both forms, so an instance is shown only once.
''' </summary>
Public Class clsFormWelcome : Implements IDisposable

    Private _disposed As Boolean = False

    Private _frmWindow As frmWindowTemplate = Nothing
    Private WithEvents _frmWelcome As frmWelcome = Nothing

    Public Sub New()

        ' FORM

        _frmWindow = New frmWindowTemplate

        With _frmWindow
            .pnlTopBarRightMin.Hide()
            ' Sized from the default frmWelcome instance plus the top bar so the docked content
            ' fits exactly; the minimum size stops the window shrinking below that.
            .MinimumSize = New Point(My.Forms.frmWelcome.Width, My.Forms.frmWelcome.Height + _frmWindow.pnlTopBar.Height)
            .Size = New Point(My.Forms.frmWelcome.Width, My.Forms.frmWelcome.Height + _frmWindow.pnlTopBar.Height)
            .lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.Inicio
            .pnlToolBar.Hide()
            .pnlBottomBar.Hide()
            .pbxWindowResize.Hide()
            .pbxWindowIconMax.Hide()
            .MaximizeBox = False
            .pnlContent.Margin = New Padding(0)
            .pnlContent.Padding = New Padding(0)
            AddHandler .FormClosed, AddressOf pWindowClose
        End With

        _frmWelcome = New frmWelcome
        ' A form must not be top-level when it is added to another control's Controls collection,
        ' or the add throws.
        _frmWelcome.TopLevel = False
        _frmWindow.pnlContent.Margin = New Padding(0)
        _frmWindow.pnlContent.Padding = New Padding(0)
        _frmWindow.pnlContent.Controls.Add(_frmWelcome)
        With _frmWelcome
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Enabled = True
            .Visible = True



        End With

        AddHandler _frmWelcome.btnOpenDiscover.Click, AddressOf hOpenDiscover
        AddHandler _frmWelcome.lbxRecentProjects.DoubleClick, AddressOf hOpenRecentProject
        AddHandler _frmWelcome.btnOpenSelected.Click, AddressOf hOpenRecentProject
        AddHandler _frmWelcome.btnBrowseFiles.Click, AddressOf hBrowseFiles
        AddHandler _frmWelcome.btnOpenFirmwareUpdate.Click, AddressOf hOpenFirmwareUpdate

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then

            If disposing Then

                If _frmWelcome IsNot Nothing Then
                    _frmWelcome.Close()
                    _frmWelcome.Dispose()
                End If

                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If


            End If

        End If
        _disposed = True
    End Sub

    Public Sub pShowWindow()
        ' Mono enables again the forms a modal window disabled only when it is closed, and this one is hidden.
        Dim enabledForms As Form() = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Enabled).ToArray()
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
        For Each f As Form In enabledForms : f.Enabled = True : Next
        Dispose()
    End Sub

    ''' <summary>
    ''' Hides the window; it is disposed once its modal loop is over. Mono never ends the loop of a
    ''' window disposed from its own handler when that handler then opens another modal window (an
    ''' error on Browse Files), and the main window would never show.
    ''' </summary>
    Public Sub pWindowClose()
        If Not _disposed Then _frmWindow.Hide()
    End Sub

    Private Sub hKeyUp(sender As Object, e As KeyEventArgs) Handles _frmWelcome.KeyUp

        If e.KeyCode = Keys.Escape Then
            pWindowClose()
        End If

    End Sub

    ' Buttons

    Private Sub hOpenRecentProject(sender As Object, e As EventArgs)

        ' SelectedIndex is -1 when nothing is selected, so a double-click on empty list space does
        ' nothing.
        If _frmWelcome.lbxRecentProjects.SelectedIndex >= 0 Then
            Dim prj As String = RECENT_PRJS(_frmWelcome.lbxRecentProjects.SelectedIndex)
            pWindowClose()
            clsNEOcGUI.frmMain.BeginInvoke(Sub() clsNEOcGUI.raiseOpenRecentProjectEvent(prj))
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other buttons, this leaves the welcome window open.
    ''' </summary>
    Private Sub hBrowseFiles()
        clsNEOcGUI.raiseOpenProjectEvent()
    End Sub

    Private Sub hOpenDiscover()
        ' This instance is already closed when the event is raised, so its handlers must not use
        ' it.
        pWindowClose()
        ' The next window opens once this one's modal loop has ended: Mono never ends a disposed
        ' modal window's loop when another modal window was opened from its handler.
        clsNEOcGUI.frmMain.BeginInvoke(Sub() clsNEOcGUI.raiseNewProjectEvent())
    End Sub

    Private Sub hOpenFirmwareUpdate()
        pWindowClose()
        clsNEOcGUI.frmMain.BeginInvoke(Sub() clsNEOcGUI.frmFirmware.pShowFirmwareWindow())
    End Sub

End Class

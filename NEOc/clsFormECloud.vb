''' <summary>
''' Hosts the frmECloud form inside a frmWindowTemplate shell window and ties the shell's lifetime
''' to a Firebase session. The constructor strips the shell down to a fixed-size dialog and docks
''' frmECloud into its content panel. pShowWindow shows the shell modally. When either the shell or
''' the embedded form closes, pWindowClose drops the Firebase subscriptions, logs out and disposes
''' this object.
''' </summary>
Public Class clsFormECloud
    Implements IDisposable

#Region "Private"
    Private _disposed As Boolean = False

    Private WithEvents _frmWindow As frmWindowTemplate = Nothing
    Friend WithEvents _frmECloud As frmECloud = Nothing
#End Region

#Region "Constructor"
    Public Sub New()

        _frmWindow = New frmWindowTemplate

        With _frmWindow
            .pnlTopBarRightMin.Hide()
            ' Width and height come from the frmECloud default instance, and the top bar height is
            ' added so the embedded form keeps its designed size below the bar.
            .MinimumSize = New Size(New Point(frmECloud.Width, frmECloud.Height + _frmWindow.pnlTopBar.Height))
            .Size = New Size(New Point(frmECloud.Width, frmECloud.Height + _frmWindow.pnlTopBar.Height))
            .lblWindowTitle.Text = fsGetAppNameAndVersion(True) + " - " + My.Resources.StringResources.eCloudConexion
            .pnlToolBar.Hide()
            .pnlBottomBar.Hide()
            .pbxWindowResize.Hide()
            .pbxWindowIconMax.Hide()
            .MaximizeBox = False
            .pnlContent.Margin = New Padding(0)
            .pnlContent.Padding = New Padding(0)
        End With

        _frmECloud = New frmECloud
        ' A Form needs TopLevel False before it can be added to another control's Controls
        ' collection, so this must precede the Add below.
        _frmECloud.TopLevel = False

        _frmWindow.pnlContent.Margin = New Padding(0)
        _frmWindow.pnlContent.Padding = New Padding(0)
        _frmWindow.pnlContent.Controls.Add(_frmECloud)

        With _frmECloud
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Enabled = True
            .Visible = True
        End With

    End Sub

#End Region

#Region "Public"
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then

            If disposing Then
                ' Dispose managed resources.
                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If

            ' Set whatever disposing is, so later calls skip the cleanup.
            _disposed = True
        End If
    End Sub

    Private Sub _frmWindow_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _frmWindow.FormClosed
        pWindowClose()
    End Sub
    Private Sub _frmECloud_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _frmECloud.FormClosed
        _frmECloud.Dispose()
        _frmECloud = Nothing

        pWindowClose()
    End Sub

    Public Sub pShowWindow()
        ' ShowDialog blocks until the shell closes, with the main form as owner.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    Public Sub pWindowClose()
        FirebaseUnsubscribeToUserSystems()
        FirebaseUnsubscribeToUserSystemsStateAll()
        FirebaseLogout()

        Dispose()
    End Sub

#End Region

End Class

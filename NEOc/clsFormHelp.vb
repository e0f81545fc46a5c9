''' <summary>
''' Builds a framed window with its maximize panel and toolbar hidden, an 800 by 600 minimum size,
''' and a web browser filling its content panel. Disposal releases the browser first, then closes
''' and disposes the window, and runs at most once.
''' </summary>
Public Class clsFormHelp
    Implements IDisposable

#Region "Variables"
    Private _disposed As Boolean
    Private _frmWindow As frmWindowTemplate
    Private _browser As WebBrowser
#End Region

#Region "Constructor / Destructor"
    Public Sub New()
        _disposed = False
        _frmWindow = Nothing
        _browser = Nothing

        'Initialize NEOc Form instance
        _frmWindow = New frmWindowTemplate
        _frmWindow.pnlTopBarRightMax.Hide()
        ' The point's X and Y become the minimum width and height.
        _frmWindow.MinimumSize = New Size(New Point(800, 600))
        _frmWindow.lblWindowTitle.Text = My.Resources.StringResources.Preferencias + " - " + STR_APP_NAME
        _frmWindow.pnlToolBar.Hide()

        _browser = New WebBrowser
        _browser.Dock = DockStyle.Fill
        ' Docked to fill pnlContent, the browser resizes along with the window.
        _frmWindow.pnlContent.Controls.Add(_browser)

    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        'Dispose resources
        If Not _disposed Then
            If disposing Then
                If Not _browser Is Nothing Then
                    _browser.Dispose()
                End If

                If Not _frmWindow Is Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If

        _disposed = True
    End Sub
#End Region

End Class

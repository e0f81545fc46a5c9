Imports System.Windows.Forms

''' <summary>
''' Modal window that shows a report file in an embedded browser for printing; like the editor, it
''' disposes itself when closed.
''' </summary>
Public Class clsFormReport
    Implements IDisposable

#Region "attributes"

    ''' <summary>
    ''' Set once cleanup runs, so later calls to Dispose skip the cleanup.
    ''' </summary>
    Private _disposed As Boolean = False

    Private _frmWindow As frmWindowTemplate = Nothing
    ''' <summary>
    ''' Print form shown as a child control that fills the template window's content panel.
    ''' </summary>
    Private _PDFviewer As frmPrint = Nothing

#End Region

#Region "constructor"

    Public Sub New()
        _frmWindow = New frmWindowTemplate()
        With _frmWindow
            .pnlTopBarRightMin.Hide()
            .MinimumSize = New Size(New Point(640, 480))
            .Size = New Size(New Point(640, 480))
            .lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.Imprimir
            .pnlToolBar.Hide()
        End With
        ' Closing the window disposes this object, so each instance supports only one pShowWindow
        ' call.
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose

        _PDFviewer = New frmPrint
        With _PDFviewer
            ' A form can be added to another control's Controls collection only when TopLevel is
            ' False; otherwise Add throws.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Enabled = True
            .Visible = True
        End With
        _frmWindow.pnlContent.Controls.Add(_PDFviewer)
    End Sub

#End Region

#Region "dispose"

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                ' The hosted viewer is disposed before the window that contains it.
                If _PDFviewer IsNot Nothing Then _PDFviewer.Dispose()
                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        _disposed = True
    End Sub

#End Region

#Region "interface"

    Public Sub pShowWindow(doc As String)
        _PDFviewer.Show()

        Try
            doc = "file:///" & doc.Replace("\", "/").Replace(" ", "%20")
            _PDFviewer.WebBrowser1.Navigate(doc)
        Catch ex As Exception

        End Try

        ' Navigate returns before loading ends, so the document finishes loading while the dialog
        ' is up.
        _frmWindow.ShowDialog(frmMain)

    End Sub

#End Region

#Region "form"

    ''' <summary>
    ''' FormClosed handler with no parameters, which VB's relaxed delegate conversion allows.
    ''' </summary>
    Public Sub pWindowClose()
        Dispose()
    End Sub

#End Region

End Class

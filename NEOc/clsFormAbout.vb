' Builds and shows an About window by wrapping a frmWindowTemplate rather than inheriting from
' Form. New creates the window, stacks logo pictures in a left column and text labels in a right
' column, sizes the window and wires the handlers. Each control's Top is taken from the Bottom of
' the control above it, so the construction order fixes the layout. pShowWindow shows the window
' modally. Closing it, by its frame or by the accept button, runs pWindowClose, which disposes the
' wrapper, and Dispose then closes and disposes the window it owns.
Imports NEOc.My.Resources

Partial Public Class clsFormAbout
Implements IDisposable
    '------------------------------------------------------------------------------------------------------------------------
    ' Windows Form Designer generated code 	
    '------------------------------------------------------------------------------------------------------------------------
#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Set at the end of Dispose(Boolean) so that later Dispose calls skip the release work; once
    ''' true, the window has been disposed and cannot be shown again.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' The hosting window: every control built in New goes into its pnlContent, and this class owns
    ''' it, closing and disposing it in Dispose.
    ''' </summary>
    Private _frmWindow As frmWindowTemplate = Nothing
    ' estos wrappers son para el modo "componente" (OOP)
    Private _pbxNEOlogo As PictureBox = Nothing
    Private _pbxNEOplusLogo As PictureBox = Nothing
    Private _pbxLDAlogo As PictureBox = Nothing
    Private _pbxEvacCloudlogo As PictureBox = Nothing
    ''' <summary>
    ''' Right-column labels. Each one is AutoSize, and its Bottom feeds the Top of the next, so
    ''' their creation order in New sets the vertical layout.
    ''' </summary>
    Private _lblAppName As Label = Nothing
    Private _lblAppVersion As Label = Nothing
    Private _lblCopyright As Label = Nothing
    Private _lblDir As Label = Nothing
    Private _lblMeldarelWeb As Label = Nothing
    Private _lblMeldarelEmail As Label = Nothing
    Private _btnAceptar As Button = Nothing


    '------------------------------------------------------------------------------------------------------------------------
    ' New 	
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el diseñador
        InitializeComponent()


        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        _frmWindow = New frmWindowTemplate
        With _frmWindow
            ' Only the top bar and the content panel stay visible. Size and MinimumSize are both
            ' 480 by 360, so the window starts at its minimum height.
            .pnlTopBarRightMin.Hide()
            .pnlTopBarRightMax.Hide()
            .Size = New Point(480, 360)
            .lblWindowTitle.Text = StringResources.AcercaDe & " - " & mdlMain.fsGetAppNameAndVersion(True)
            .pnlToolBar.Hide()
            .pnlBottomBar.Hide()
            .MinimumSize = New Point(480, 360)

            'left column
            _pbxLDAlogo = New PictureBox()
            With _pbxLDAlogo
                .Image = mdlOEM.IMG_COMPANY_LOGO
                .Top = 20
                .Width = 162
                .Height = 56
                ' The left column starts at x = 20, y = 20. Stretched logos fill their boxes
                ' exactly, so images with another aspect ratio are distorted.
                .Left = 20
                .SizeMode = PictureBoxSizeMode.StretchImage
            End With
            _frmWindow.pnlContent.Controls.Add(_pbxLDAlogo)

            _pbxNEOlogo = New PictureBox()
            With _pbxNEOlogo
                .Image = mdlOEM.IMG_PRODUCT_LOGO
                .Width = 162
                .Height = 68
                .Left = _pbxLDAlogo.Left
                ' Logos are stacked 20 px apart: this one sits at 20 + 56 + 20 = 96, the next at
                ' 96 + 68 + 20 = 184, and the cloud logo at 184 + 50 + 20 = 254.
                .Top = _pbxLDAlogo.Bottom + 20
                .SizeMode = PictureBoxSizeMode.StretchImage
            End With
            _frmWindow.pnlContent.Controls.Add(_pbxNEOlogo)

            _pbxNEOplusLogo = New PictureBox()
            With _pbxNEOplusLogo
                .Image = mdlOEM.IMG_PRODUCT2_LOGO
                .Width = 162
                .Height = 50
                .Left = _pbxLDAlogo.Left
                .Top = _pbxNEOlogo.Bottom + 20
                .SizeMode = PictureBoxSizeMode.StretchImage
            End With
            _frmWindow.pnlContent.Controls.Add(_pbxNEOplusLogo)

            _pbxEvacCloudlogo = New PictureBox()
            With _pbxEvacCloudlogo
                .Image = My.Resources.MELDAREL.CLOUD_LOGO_TRANSPARENT
                .Width = 85
                .Height = 40
                .Left = _pbxLDAlogo.Left
                .Top = _pbxNEOplusLogo.Bottom + 20
                .SizeMode = PictureBoxSizeMode.StretchImage
                ' The cloud logo is hidden rather than left out. It is last in the column, so no
                ' other control takes its position from it.
                .Visible = mdlOEM.BOOL_SHOW_CLOUD_LOGO
            End With
            _frmWindow.pnlContent.Controls.Add(_pbxEvacCloudlogo)

            ' half column
            _lblAppName = New Label()
            With _lblAppName
                ' The right column starts at x = 20 + 162 + 20 = 202, and every later label copies
                ' this Left.
                .Left = _pbxNEOlogo.Right + 20
                .Top = 20
                .Text = mdlOEM.STR_APP_NAME
                .Font = CustomFontBold.GetInstance(12, FontStyle.Bold)
                .AutoSize = True
            End With
            _frmWindow.pnlContent.Controls.Add(_lblAppName)

            _lblAppVersion = New Label()
            With _lblAppVersion
                ' Application.ProductVersion is read from the assembly's product version
                ' attribute.
                .Text = StringResources.Versión & " " & Application.ProductVersion
                .Left = _lblAppName.Left
                .Top = _lblAppName.Bottom
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
            End With
            _frmWindow.pnlContent.Controls.Add(_lblAppVersion)

            _lblCopyright = New Label()
            With _lblCopyright
                .Text = mdlOEM.STR_COMPANY_COPYRIGHT
                .Left = _lblAppName.Left
                .Top = _lblAppVersion.Bottom + 5
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True

                If .Text.Trim = String.Empty Then
                    With _frmWindow
                        .Height -= _lblCopyright.Height
                    End With
                End If
            End With
            _frmWindow.pnlContent.Controls.Add(_lblCopyright)


            _lblDir = New Label()
            With _lblDir
                ' Joins four address lines, a blank line, phone and fax into one multi-line label.
                ' Empty parts still contribute their line breaks, so blank lines remain in the
                ' text.
                .Text = mdlOEM.STR_COMPANY_ADDR1 + vbCrLf + mdlOEM.STR_COMPANY_ADDR2 + vbCrLf + mdlOEM.STR_COMPANY_ADDR3 + vbCrLf + mdlOEM.STR_COMPANY_ADDR4 _
                                + vbCrLf + vbCrLf + mdlOEM.STR_COMPANY_TEL + vbCrLf + mdlOEM.STR_COMPANY_FAX
                .Left = _lblAppName.Left
                .Top = _lblCopyright.Bottom + 10
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .AutoSize = True
                ' Each empty part takes the whole label's Height off the window, not a single
                ' line's. For example, with ADDR3 and FAX empty and the label h px tall, the
                ' window loses 2h before the clamp further down.
                If mdlOEM.STR_COMPANY_ADDR1.Trim = String.Empty Then
                    With _frmWindow
                        .Height -= _lblDir.Height
                    End With
                End If
                If mdlOEM.STR_COMPANY_ADDR2.Trim = String.Empty Then
                    With _frmWindow
                        .Height -= _lblDir.Height
                    End With
                End If
                If mdlOEM.STR_COMPANY_ADDR3.Trim = String.Empty Then
                    With _frmWindow
                        .Height -= _lblDir.Height
                    End With
                End If
                If mdlOEM.STR_COMPANY_ADDR4.Trim = String.Empty Then
                    With _frmWindow
                        .Height -= _lblDir.Height
                    End With
                End If
                If STR_COMPANY_TEL.Trim = String.Empty Then
                    With _frmWindow
                        .Height -= _lblDir.Height
                    End With
                End If
                If STR_COMPANY_FAX.Trim = String.Empty Then
                    With _frmWindow
                        .Height -= _lblDir.Height
                    End With
                End If
            End With
            _frmWindow.pnlContent.Controls.Add(_lblDir)

            _lblMeldarelWeb = New Label()
            With _lblMeldarelWeb
                .Left = _lblAppName.Left
                .Font = CustomFont.GetInstance(9, FontStyle.Underline)
                .ForeColor = Color.Blue
                .Cursor = Cursors.Hand
                .Text = STR_COMPANY_WEB
                ' The web and email labels follow the address block directly with no gap, unlike
                ' the 5 and 10 px gaps above them.
                .Top = _lblDir.Bottom
                .Left = _lblAppName.Left
                .AutoSize = True
            End With
            ' pOpenWeb takes no parameters. VB's relaxed delegate conversion lets it handle Click,
            ' with sender and e dropped.
            AddHandler _lblMeldarelWeb.Click, AddressOf pOpenWeb
            If _lblMeldarelWeb.Text.Trim = String.Empty Then
                With _frmWindow
                    .Height -= _lblMeldarelWeb.Height
                End With
            End If
            _frmWindow.pnlContent.Controls.Add(_lblMeldarelWeb)

            _lblMeldarelEmail = New Label()
            With _lblMeldarelEmail
                .Left = _lblAppName.Left
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .Cursor = Cursors.Hand
                .Text = STR_COMPANY_EMAIL
                .Top = _lblMeldarelWeb.Bottom
                .Left = _lblAppName.Left
                .AutoSize = True
            End With
            AddHandler _lblMeldarelEmail.Click, AddressOf pOpenEmail
            If _lblMeldarelEmail.Text.Trim = String.Empty Then
                With _frmWindow
                    .Height -= _lblMeldarelEmail.Height
                End With
            End If

            _frmWindow.pnlContent.Controls.Add(_lblMeldarelEmail)

            ' Windows keeps a form at its MinimumSize when its height is taken down; Mono doesn't.
            .Height = Math.Max(.Height, .MinimumSize.Height)

            'Aceptar button
            _btnAceptar = New Button()
            With _btnAceptar
                .Width = 125
                .Height = 30
                ' This is computed after the height clamp, so the button uses the final height: a
                ' window of 360 − 2h is raised back to 360 first. Top is the window height minus
                ' the top bar, the 30 px button and a 25 px margin, giving a position inside
                ' pnlContent. Left right-aligns the button with the same 25 px margin.
                .Top = _frmWindow.Height - _frmWindow.pnlTopBar.Height - _btnAceptar.Height - 25
                .Left = _frmWindow.pnlContent.Width - _btnAceptar.Width - 25
                .Text = StringResources.Aceptar
                .FlatStyle = FlatStyle.Flat
                .FlatAppearance.BorderSize = 1
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            End With
            ' Both the button and the window's FormClosed lead to pWindowClose, so either way of
            ' closing disposes the wrapper.
            AddHandler _btnAceptar.Click, AddressOf pWindowClose
            _frmWindow.pnlContent.Controls.Add(_btnAceptar)

            ' frmWindowTemplate eventos
            AddHandler _frmWindow.FormClosed, AddressOf pWindowClose

        End With
    End Sub

    ''' <summary>
    ''' This class is not a Form, so the designer has nothing to create here: the window and its
    ''' controls are built in code by New.
    ''' </summary>
    Private Sub InitializeComponent()
    End Sub

    ' Reemplazar: esto es para la eventual migracion a .NET
    '
    'Destrucción de clases heredadas

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Dispose(True) releases the controls and the window; SuppressFinalize follows the
        ' standard IDisposable pattern.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub 'Dispose

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then

                ' Releases the owned controls first, then the window. The window is closed before
                ' it is disposed, so an open dialog is taken down first.
                If _pbxLDAlogo IsNot Nothing Then _pbxLDAlogo.Dispose()
                If _pbxNEOlogo IsNot Nothing Then _pbxNEOlogo.Dispose()
                If _lblAppName IsNot Nothing Then _lblAppName.Dispose()
                If _lblAppVersion IsNot Nothing Then _lblAppVersion.Dispose()
                If _lblCopyright IsNot Nothing Then _lblCopyright.Dispose()
                If _lblMeldarelWeb IsNot Nothing Then _lblMeldarelWeb.Dispose()
                If _btnAceptar IsNot Nothing Then _btnAceptar.Dispose()

                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If

            End If
        End If
        ' Set outside the check, so a repeated call leaves it true and does nothing.
        _disposed = True
    End Sub

#End Region

    ' METODOS Y FUNCIONES PUBLICAS 
#Region "PUBLIC FUNCTIONS"

    Public Sub pShowWindow()
        ' ShowDialog blocks until the window closes, with clsNEOcGUI.frmMain as owner. By the time
        ' it returns, FormClosed has already run pWindowClose and disposed this object.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    Public Sub pWindowClose()
        ' Public, so callers can close the About window directly; disposal closes the window as
        ' well.
        Me.Dispose()
    End Sub

    Private Sub pOpenWeb()
        Try
            ' Prefixes the http scheme to the configured address and asks the shell to open it.
            ' Any exception is swallowed, so a click never ends in an unhandled error.
            Process.Start("http://" + mdlOEM.STR_COMPANY_WEB)
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub pOpenEmail()
        Try
            ' Uses the same pattern with the mailto scheme, which hands the address to the default
            ' mail client.
            Process.Start("mailto:" + mdlOEM.STR_COMPANY_EMAIL)
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

#End Region

End Class

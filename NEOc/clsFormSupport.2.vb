' Builds and shows a fixed-size modal support window listing contact details from the application
' configuration's Contacts section, or built-in company constants when that section is absent, of
' another type or empty. The constructor places an accept button and a read-only rich text box,
' writes the text while queueing character offsets in pairs, then bolds each queued span. The
' accept button and closing the form both call pWindowClose, which disposes the text box, the
' button and the window.
Imports System.Configuration

Public Class clsFormSupport
    Implements IDisposable
    Private _disposed As Boolean = False
    Private _frmWindow As frmWindowTemplate = Nothing
    Private _tbxContactInfo As RichTextBox = Nothing
    Private _btnAceptar As Button = Nothing
    Public Sub New()
        _frmWindow = New frmWindowTemplate()
        With _frmWindow
            .pnlTopBarRightMin.Hide()
            .pnlTopBarRightMax.Hide()
            ' The window is 480 by 360; the button and text box positions below are worked out
            ' from this size.
            .Size = New Size(New Point(480, 360))
            .lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.Soporte
            .pnlToolBar.Hide()
            .pnlBottomBar.Hide()
        End With

        ' Botón "Aceptar"
        _btnAceptar = New Button()
        With _btnAceptar
            .Width = 125
            .Height = 30
            ' Sets the button 25 pixels above the bottom of the space below the top bar: 360 minus
            ' the top bar height, minus 30, minus 25.
            .Top = _frmWindow.Height - _frmWindow.pnlTopBar.Height - .Height - 25
            .Left = _frmWindow.pnlContent.Width - .Width - 25
            .Text = My.Resources.StringResources.Aceptar
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderSize = 1
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            ' pWindowClose takes no parameters; relaxed delegate conversion lets it handle Click
            ' and FormClosed.
            AddHandler .Click, AddressOf pWindowClose
        End With
        _frmWindow.pnlContent.Controls.Add(_btnAceptar)

        ' Cuadro de texto
        _tbxContactInfo = New RichTextBox
        With _tbxContactInfo
            .Font = CustomFont.GetInstance(10, FontStyle.Regular)
            .BackColor = Color.White
            .ForeColor = Color.Black
            .ReadOnly = True
            .ScrollBars = RichTextBoxScrollBars.Vertical
            .BorderStyle = BorderStyle.None
            .Multiline = True
            .Top = 20
            .Left = 20
            .Width = _frmWindow.pnlContent.Width - 40
            ' Uses the text box's own height before this assignment changes it, so the result
            ' depends on the control's default height.
            .Height = _frmWindow.Height - _frmWindow.pnlTopBar.Height - .Height
        End With
        _frmWindow.pnlContent.Controls.Add(_tbxContactInfo)

        ' TryCast yields Nothing when the section is missing or of another type, which selects the
        ' fallback text below.
        Dim contactSection As clsContactConfig = TryCast(ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).GetSection("Contacts"), clsContactConfig)
        ' Offsets are queued in pairs: the start of a label and the start of the text after it, so
        ' each pair marks exactly one label to bold.
        Dim idxQueue As New Queue(Of Integer)
        With _tbxContactInfo
            .Text = ""
            ' The header pair spans the uppercased title and its ": "; if that title is 20
            ' characters, Select(0, 22) bolds it.
            idxQueue.Enqueue(.Text.Length)
            .AppendText(My.Resources.StringResources.InformaciónDeContacto.ToUpper + ": ")
            idxQueue.Enqueue(.Text.Length)
            .AppendText(vbCrLf + vbCrLf)
            ' Each contact adds five pairs, one per label, and the fallback adds one pair for the
            ' company name line, so the queue count always stays even.
            If contactSection IsNot Nothing AndAlso contactSection.Contacts.Count > 0 Then
                For idx = 0 To contactSection.Contacts.Count - 1
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(My.Resources.StringResources.Nombre + ": ")
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(contactSection.Contacts(idx).Name + vbCrLf)
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(My.Resources.StringResources.NombreDeLaEmpresa + ": ")
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(contactSection.Contacts(idx).Company + vbCrLf)
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(My.Resources.StringResources.Direccion + ": ")
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(contactSection.Contacts(idx).Address + vbCrLf)
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(My.Resources.StringResources.Email + ": ")
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(contactSection.Contacts(idx).eMail + vbCrLf)
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(My.Resources.StringResources.Telefono + ": ")
                    idxQueue.Enqueue(.Text.Length)
                    .AppendText(contactSection.Contacts(idx).Telephone + vbCrLf + vbCrLf)
                Next
            Else
                idxQueue.Enqueue(.Text.Length)
                .AppendText(STR_COMPANY_NAME + vbCrLf)
                idxQueue.Enqueue(.Text.Length)
                .AppendText(STR_COMPANY_ADDR1 + vbCrLf)
                .AppendText(STR_COMPANY_ADDR2 + vbCrLf)
                .AppendText(STR_COMPANY_ADDR3 + vbCrLf)
                .AppendText(STR_COMPANY_ADDR4 + vbCrLf)
                .AppendText(STR_COMPANY_EMAIL + vbCrLf)
                .AppendText(STR_COMPANY_TEL + vbCrLf)
            End If
            ' Two dequeues per pass turn a pair into start and length; an odd count would make the
            ' second Dequeue throw.
            Do While idxQueue.Count > 0
                Dim chIdx As Integer = idxQueue.Dequeue
                Dim chLen As Integer = idxQueue.Dequeue - chIdx
                .Select(chIdx, chLen)
                .SelectionFont = CustomFontBold.GetInstance(10, FontStyle.Bold)
                ' Clears the selection after each bolding so the text is not left highlighted.
                .Select(0, 0)
            Loop
        End With

        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose

    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                'Free other managed objects that implement
                ' IDisposable only
                If _tbxContactInfo IsNot Nothing Then
                    _tbxContactInfo.Dispose()
                End If
                If _btnAceptar IsNot Nothing Then
                    _btnAceptar.Dispose()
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

        ' Blocks until the window closes, owned by the main form.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)

    End Sub
    Public Sub pWindowClose()

        Call Dispose()

    End Sub
End Class

' Builds a modal support window that lists contact details. The details are read from the
' "Contacts" section of the application configuration file, or taken from fixed company constants
' when that section is missing or empty. While text is appended to a read-only rich text box, the
' start and end offsets of each label are queued in pairs, and each pair is then selected and set
' bold. pShowWindow shows the window modally over the main form and disposes this object
' afterwards, so each instance is shown once. pWindowClose ends the dialog from either the OK
' button or the window's close event.
Imports System.Configuration
Public Class clsFormSupport
    Implements IDisposable

    Private _disposed As Boolean = False
    Private _frmWindow As frmWindowTemplate = Nothing
    Private _tbxContactInfo As RichTextBox = Nothing
    Private _btnAceptar As Button = Nothing

    Public Sub New()
        _frmWindow = New frmWindowTemplate
        With _frmWindow
            .pnlTopBarRightMin.Hide()
            .pnlTopBarRightMax.Hide()
            .Size = New Size(480, 360)
            .lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.Soporte
            .pnlToolBar.Hide()
            .pnlBottomBar.Hide()
            ' btnOK
            _btnAceptar = New Button
            With _btnAceptar
                .Width = 125
                .Height = 30
                ' Places the button 25 pixels above the bottom of the content area. For example, a
                ' 30-pixel top bar gives 360 − 30 − 30 − 25 = 275.
                .Top = _frmWindow.Height - _frmWindow.pnlTopBar.Height - .Height - 25
                .Left = _frmWindow.pnlContent.Width - .Width - 25
                .Text = My.Resources.StringResources.Aceptar
                .FlatStyle = FlatStyle.Flat
                .FlatAppearance.BorderSize = 1
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                AddHandler .Click, AddressOf pWindowClose
            End With
            _frmWindow.pnlContent.Controls.Add(_btnAceptar)
            ' tbx info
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
                ' Leaves a 20-pixel margin on each side of the content panel.
                .Width = _frmWindow.pnlContent.Width - 40
                .Height = _frmWindow.Height - _frmWindow.pnlTopBar.Height - .Height
            End With
            _frmWindow.pnlContent.Controls.Add(_tbxContactInfo)
            ' get contact info data
            Dim contCfg As clsContactConfig = TryCast(System.Configuration.ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).GetSection("Contacts"), clsContactConfig)
            ' Offsets are queued in start/end pairs. Each end is taken as .Text.Length after an
            ' append, so it is measured in the control's own text indexing, which Select uses.
            Dim tStartsSizes As New Queue(Of Integer)
            With _tbxContactInfo
                .Text = ""
                ' First pair: the upper-case heading and its ": " become bold; the blank lines
                ' after it are not queued.
                tStartsSizes.Enqueue(.Text.Length)
                .AppendText(My.Resources.StringResources.InformaciónDeContacto.ToUpper() + ": ")
                tStartsSizes.Enqueue(.Text.Length)
                .AppendText(vbCrLf + vbCrLf)
                Dim nPoint As Integer
                Dim nPointLenght As Integer
                If contCfg IsNot Nothing AndAlso contCfg.Contacts.Count > 0 Then
                    For contIdx = 0 To contCfg.Contacts.Count - 1
                        ' Each contact queues five pairs, one per label. Each label's end is the
                        ' start of its value, so only labels become bold. For example, a label
                        ' starting at 40 whose text is 10 characters long gives Select(40, 10).
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(My.Resources.StringResources.Nombre + ": ")
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(contCfg.Contacts(contIdx).Name + vbCrLf)
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(My.Resources.StringResources.NombreDeLaEmpresa + ": ")
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(contCfg.Contacts(contIdx).Company + vbCrLf)
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(My.Resources.StringResources.Direccion + ": ")
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(contCfg.Contacts(contIdx).Address + vbCrLf)
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(My.Resources.StringResources.Email + ": ")
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(contCfg.Contacts(contIdx).eMail + vbCrLf)
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(My.Resources.StringResources.Telefono + ": ")
                        tStartsSizes.Enqueue(.Text.Length)
                        .AppendText(contCfg.Contacts(contIdx).Telephone + vbCrLf + vbCrLf)
                    Next
                Else
                    ' Only the company name line is bolded here; the address, e-mail and telephone
                    ' lines add no offsets.
                    tStartsSizes.Enqueue(.Text.Length)
                    .AppendText(STR_COMPANY_NAME + vbCrLf)
                    tStartsSizes.Enqueue(.Text.Length)
                    .AppendText(STR_COMPANY_ADDR1 + vbCrLf)
                    .AppendText(STR_COMPANY_ADDR2 + vbCrLf)
                    .AppendText(STR_COMPANY_ADDR3 + vbCrLf)
                    .AppendText(STR_COMPANY_ADDR4 + vbCrLf)
                    .AppendText(STR_COMPANY_EMAIL + vbCrLf)
                    .AppendText(STR_COMPANY_TEL + vbCrLf)
                End If
                ' Every enqueue is paired, so the count stays even and both dequeues always find
                ' an entry.
                While (tStartsSizes.Count > 0)
                    nPoint = tStartsSizes.Dequeue()
                    nPointLenght = tStartsSizes.Dequeue() - nPoint
                    .Select(nPoint, nPointLenght)
                    .SelectionFont = CustomFontBold.GetInstance(10, FontStyle.Bold)
                    ' Collapses the selection so the last bold range is not left highlighted.
                    .Select(0, 0)
                End While
            End With
        End With 'frmwindow
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                If _tbxContactInfo IsNot Nothing Then
                    _tbxContactInfo.Dispose()
                End If
                If _btnAceptar IsNot Nothing Then
                    _btnAceptar.Dispose()
                End If
                ' Close runs before Dispose, so a window still open is shut and its FormClosed
                ' handler runs first.
                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        _disposed = True
    End Sub
    Public Sub pShowWindow()
        ' Blocks until the dialog ends, then releases everything. A second call would reach a
        ' disposed window.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
        Dispose()
    End Sub
    Public Sub pWindowClose()
        ' The OK button and the FormClosed event both come here. Setting the result ends the
        ' modal loop, and pShowWindow releases the window once ShowDialog returns.
        If Not _disposed Then
            _frmWindow.DialogResult = DialogResult.OK
        End If
    End Sub

End Class

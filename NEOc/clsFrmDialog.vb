' Shows one reusable dialog form in several modes chosen by Type: a message with up to three
' answer buttons, a number prompt, a progress bar with a Cancel button, or a Wait notice that is
' shown without blocking. ShowDialog lays out the form on each call and then either shows it and
' returns at once (Wait) or blocks until a button closes it. btn_Click stores the pressed button's
' result in _result, and FormClosing reads it to save a "don't show again" choice under the
' appSettings key passed as showFlag. While the dialog is visible the main form is disabled, and
' VisibleChanged enables it again. The Me* setters move their work onto the UI thread, so other
' threads can update the dialog.
Imports System.ComponentModel
Imports System.Configuration

Public Class clsFrmDialog
    Private _result As DialogResult
    Private _showFlag As String
    Private _showOption As Boolean
    ''' <summary>
    ''' True only when the last ShowDialog had no showFlag, was asked for an option check, and the
    ''' box is ticked. With a showFlag the box means "don't show again", so this returns False even
    ''' when it is ticked.
    ''' </summary>
    Public ReadOnly Property OptionChecked As Boolean
        Get
            Return _showOption And cbxOption.Checked
        End Get
    End Property
    ''' <summary>
    ''' Kept after ShowDialog returns, so fbIsWaiting and the Load handler see the mode of the most
    ''' recent call.
    ''' </summary>
    Private _type As Type = Type.Yes
    ''' <summary>
    ''' Both heights come from the designer size in New. The option row is the difference: a 200 px
    ''' form with a 30 px lblOption gives 200 and 170.
    ''' </summary>
    Private _heightWithOption As Integer
    Private _heightWithoutOption As Integer
    ''' <summary>
    ''' The gap between the buttons' bottom edge and pnlMain's bottom, measured once. ShowDialog
    ''' uses it to put the buttons back after the height changes.
    ''' </summary>
    Private _btnBottom As Integer

#Region " INIT "
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Inicialice cualquier inicialización después de la llamada a InitializeComponent().
        Me.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        pbxAppIcon.Image = IMG_WINDOW_ICON
        Icon = IMG_APP_ICON

        lblOption.Text = String.Empty
        _heightWithOption = Size.Height
        _heightWithoutOption = Size.Height - lblOption.Height
        _btnBottom = pnlMain.Height - btn1.Bottom
    End Sub

#End Region

#Region " DELEGATE "
    ''' <summary>
    ''' Each delegate matches its setter's signature, so Invoke can call that same setter again on
    ''' the UI thread.
    ''' </summary>
    Public Delegate Sub MelblValue_CD(f As Font, s As String)
    Public Delegate Sub MelblDialogText_CD(f As Font, s As String)
    Public Delegate Sub MetbxDialogLongText_CD(f As Font, s As String)
    Public Delegate Sub Mebtn1_CD(visible As Boolean, text As String, f As Font, dr As DialogResult)
    Public Delegate Sub Mebtn2_CD(visible As Boolean, text As String, f As Font, dr As DialogResult)
    Public Delegate Sub Mebtn3_CD(visible As Boolean, text As String, f As Font, dr As DialogResult)
#End Region

#Region " ENUMERATIONS "
    Public Enum Type
        Yes
        YesNo
        YesNoCancel
        Wait
        Ok
        Cancel
        CustomOneButton
        CustomTwoButtons
        CustomThreeButtons
        NudValue
    End Enum

    Public Enum Image
        Warning
        Information
        Question
        Wait
    End Enum

    Public Enum ActionButton
        Yes
        No
        Cancel
    End Enum
#End Region

#Region " THREAD SAFE METHODS "
    ''' <summary>
    ''' When called from another thread, Invoke waits while the UI thread runs this method again;
    ''' that call finds InvokeRequired False and takes the Else branch.
    ''' </summary>
    Public Sub MelblValue(f As Font, s As String)
        If lblNudValue.InvokeRequired Then
            Invoke(New MelblValue_CD(AddressOf MelblValue), f, s)
        Else
            lblNudValue.Font = f
            lblNudValue.Text = s
        End If
    End Sub

    Public Sub MelblDialogText(f As Font, s As String)
        If lblDialogText.InvokeRequired Then
            Invoke(New MelblDialogText_CD(AddressOf MelblDialogText), f, s)
        Else
            lblDialogText.Font = f
            lblDialogText.Text = s
        End If
    End Sub

    Public Sub MetbxDialogLongText(f As Font, s As String)
        If tbxDialogLongText.InvokeRequired Then
            Invoke(New MetbxDialogLongText_CD(AddressOf MetbxDialogLongText), f, s)
        Else
            tbxDialogLongText.Font = f
            tbxDialogLongText.Text = s
            ' The text is measured with its new font to decide which scroll bars are needed.
            Dim textSize = TextRenderer.MeasureText(tbxDialogLongText.Text, tbxDialogLongText.Font)
            ' The font size in points is added as a margin. With a client height of 60, a text
            ' height of 55 and a 9 pt font, 60 < 64 gives tooHigh; if the width fits, only the
            ' vertical bar is shown.
            Dim tooHigh = tbxDialogLongText.ClientSize.Height < textSize.Height + tbxDialogLongText.Font.Size
            Dim tooWide = tbxDialogLongText.ClientSize.Width < textSize.Width

            If tooHigh And tooWide Then
                tbxDialogLongText.ScrollBars = ScrollBars.Both
            ElseIf Not tooHigh And Not tooWide Then
                tbxDialogLongText.ScrollBars = ScrollBars.None
            ElseIf tooHigh And Not tooWide Then
                tbxDialogLongText.ScrollBars = ScrollBars.Vertical
            Else
                tbxDialogLongText.ScrollBars = ScrollBars.Horizontal
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets whether the button is shown, its caption, and the DialogResult it gives; btn_Click
    ''' later copies that value into _result.
    ''' </summary>
    Public Sub Mebtn1(visible As Boolean, text As String, f As Font, dr As DialogResult)
        If btn1.InvokeRequired Then
            Invoke(New Mebtn1_CD(AddressOf Mebtn1), visible, text, f, dr)
        Else
            btn1.Visible = visible
            btn1.Text = text
            btn1.DialogResult = dr
        End If
    End Sub

    Public Sub Mebtn2(visible As Boolean, text As String, f As Font, dr As DialogResult)
        If btn2.InvokeRequired Then
            Invoke(New Mebtn2_CD(AddressOf Mebtn2), visible, text, f, dr)
        Else
            btn2.Visible = visible
            btn2.Text = text
            btn2.DialogResult = dr
        End If
    End Sub

    ''' <summary>
    ''' Inside this method the parameter Text hides the form's own Text property, so btn3.Text
    ''' receives the argument.
    ''' </summary>
    Public Sub Mebtn3(visible As Boolean, Text As String, f As Font, dr As DialogResult)
        If btn3.InvokeRequired Then
            Invoke(New Mebtn3_CD(AddressOf Mebtn3), visible, Text, f, dr)
        Else
            btn3.Visible = visible
            btn3.Text = Text
            btn3.DialogResult = dr
        End If
    End Sub

#End Region

#Region " PUBLIC METHODS "
    Public Overloads Function ShowDialog(txtTitle As String, txtMessage As String, [Type] As Type, [Image] As Image, Optional showFlag As String = "", Optional customTxtBtn1 As String = "", Optional customTxtBtn2 As String = "", Optional customTxtBtn3 As String = "", Optional customDefaultButton As Integer = 1, Optional showOptionCheck As Boolean = False, Optional optionDefVal As Boolean = False, Optional optionText As String = "", Optional longText As Boolean = False) As DialogResult
        ' A call made while the dialog (or a Wait notice) is still on screen changes nothing and
        ' returns OK.
        If Me.Visible Then Return DialogResult.OK

        Dim dialogHeight As Integer = _heightWithOption
        If optionText Is Nothing Then
            optionText = String.Empty
        End If

        ' A showFlag takes precedence: the checkbox then serves as "don't show again", and
        ' showOptionCheck is ignored.
        If showFlag = "" Then
            Me._showOption = showOptionCheck
        Else
            Me._showOption = False
        End If

        ' This font is given to every setter below; the message label and the long-text box apply
        ' it.
        Dim font As New Font(clsNEOcGUI.defaultFontFamily, 9)
        Dim noShowAnymore As Boolean = False
        If clsNEOcGUI.frmMain IsNot Nothing Then
            clsNEOcGUI.pCenterForm(Me, clsNEOcGUI.frmMain)
        Else
            CenterToScreen()
        End If

        Me._showFlag = showFlag
        ' Wait notices never offer "don't show again", and the box always starts unticked here.
        If Type <> Type.Wait And Me._showFlag <> "" Then
            dialogHeight = _heightWithOption
            cbxOption.Checked = False
            cbxOption.Show()
            lblOption.Show()
            lblOption.Text = My.Resources.StringResources.NoVolverAMostrar
            ' The value "1" means show. Any other value, such as the "0" written by FormClosing,
            ' sets noShowAnymore, and the Select below then returns a fixed answer without showing
            ' anything. The key must exist in appSettings, because the collection's indexer
            ' returns Nothing for an unknown key.
            If ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings(Me._showFlag).Value <> "1" Then
                noShowAnymore = True
            End If
        ElseIf Me._showOption Then
            dialogHeight = _heightWithOption
            cbxOption.Checked = optionDefVal
            cbxOption.Show()
            lblOption.Show()
            lblOption.Text = optionText
        Else
            dialogHeight = _heightWithoutOption
            cbxOption.Hide()
            lblOption.Hide()
        End If

        If clsNEOcGUI.frmMain IsNot Nothing Then
            ' The main form is disabled only when the dialog will really appear; a suppressed
            ' dialog returns before anything re-enables it.
            If Not noShowAnymore Then clsNEOcGUI.frmMain.pSetEnabled(False)
        End If

        lblWindowTitle.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblWindowTitle.Text = txtTitle

        If longText Then
            lblDialogText.Hide()
            tbxDialogLongText.Show()
            Me.MetbxDialogLongText(font, txtMessage)
        Else
            lblDialogText.Show()
            tbxDialogLongText.Hide()
            Me.MelblDialogText(font, txtMessage)
        End If
        ' Stored before any early return, so fbIsWaiting reflects this call even when the dialog
        ' is suppressed.
        Me._type = Type

        lblNudValue.Hide()
        nudValue.Hide()
        ' The suppressed answers are: Yes for Yes, YesNo, YesNoCancel and CustomOneButton; OK for
        ' Ok; Cancel for NudValue and Cancel. These returns happen before the height and the
        ' buttons change.
        Select Case Type
            Case Type.Yes
                If noShowAnymore Then Return DialogResult.Yes
                Me.Mebtn1(False, String.Empty, font, DialogResult.None)
                Me.Mebtn2(False, String.Empty, font, DialogResult.None)
                Me.Mebtn3(True, My.Resources.StringResources.Si, font, DialogResult.Yes)
                pnlProgressBarContainer.Hide()
                lblProgressTextOver.Hide()
                lblProgressTextUnder.Hide()
            Case Type.YesNo
                If noShowAnymore Then Return DialogResult.Yes
                Me.Mebtn1(False, String.Empty, font, DialogResult.None)
                Me.Mebtn2(True, My.Resources.StringResources.Si, font, DialogResult.Yes)
                Me.Mebtn3(True, My.Resources.StringResources.No, font, DialogResult.No)
                pnlProgressBarContainer.Hide()
                lblProgressTextOver.Hide()
                lblProgressTextUnder.Hide()
            Case Type.YesNoCancel
                If noShowAnymore Then Return DialogResult.Yes
                Me.Mebtn1(True, My.Resources.StringResources.Si, font, DialogResult.Yes)
                Me.Mebtn2(True, My.Resources.StringResources.No, font, DialogResult.No)
                Me.Mebtn3(True, My.Resources.StringResources.Cancelar, font, DialogResult.Cancel)
                pnlProgressBarContainer.Hide()
                lblProgressTextOver.Hide()
                lblProgressTextUnder.Hide()
            Case Type.Wait
                Me.Mebtn1(False, String.Empty, font, DialogResult.None)
                Me.Mebtn2(False, String.Empty, font, DialogResult.None)
                Me.Mebtn3(False, String.Empty, font, DialogResult.None)
                pnlProgressBarContainer.Hide()
                lblProgressTextOver.Hide()
                lblProgressTextUnder.Hide()
            Case Type.Ok
                If noShowAnymore Then Return DialogResult.OK
                Me.Mebtn1(False, String.Empty, font, DialogResult.None)
                Me.Mebtn2(False, String.Empty, font, DialogResult.None)
                Me.Mebtn3(True, My.Resources.StringResources.Ok, font, DialogResult.OK)
                pnlProgressBarContainer.Hide()
                lblProgressTextOver.Hide()
                lblProgressTextUnder.Hide()
            ' Here the message becomes the prompt beside nudValue instead of the dialog text.
            Case Type.NudValue
                If noShowAnymore Then Return DialogResult.Cancel
                lblDialogText.Hide()
                tbxDialogLongText.Hide()
                lblNudValue.Show()
                nudValue.Show()
                nudValue.Width = 125
                Me.MelblValue(font, txtMessage)
                Me.Mebtn1(False, String.Empty, font, DialogResult.None)
                Me.Mebtn2(True, My.Resources.StringResources.Ok, font, DialogResult.OK)
                Me.Mebtn3(True, My.Resources.StringResources.Cancelar, font, DialogResult.Cancel)
                pnlProgressBarContainer.Hide()
                lblProgressTextOver.Hide()
                lblProgressTextUnder.Hide()
            Case Type.Cancel
                If noShowAnymore Then Return DialogResult.Cancel
                Me.Mebtn1(False, String.Empty, font, DialogResult.None)
                Me.Mebtn2(False, String.Empty, font, DialogResult.None)
                Me.Mebtn3(True, My.Resources.StringResources.Cancelar, font, DialogResult.Cancel)
                ' Resets the bar before the dialog appears. pSetProgress also clears the message
                ' text, which the bar covers, so the message is shown above the bar instead, until
                ' the first progress update.
                Me.pSetProgress(0, txtMessage)
                pnlProgressBarContainer.Show()
                lblProgressTextOver.Show()
                lblProgressTextUnder.Show()
            ' Each custom case sets its buttons and hides the unused buttons and the progress
            ' controls.
            Case Type.CustomOneButton
                If noShowAnymore Then Return DialogResult.Yes
                Me.Mebtn1(True, customTxtBtn1, font, DialogResult.Yes)
                Me.Mebtn2(False, String.Empty, font, DialogResult.None)
                Me.Mebtn3(False, String.Empty, font, DialogResult.None)
                pnlProgressBarContainer.Hide()
                lblProgressTextOver.Hide()
                lblProgressTextUnder.Hide()
            Case Type.CustomTwoButtons
                If noShowAnymore Then
                    ' customDefaultButton chooses which button's result is the automatic answer: 1
                    ' gives Yes, and any other value gives No.
                    If customDefaultButton = 1 Then
                        Return DialogResult.Yes
                    Else
                        Return DialogResult.No
                    End If
                End If

                Me.Mebtn1(True, customTxtBtn1, font, DialogResult.Yes)
                Me.Mebtn2(True, customTxtBtn2, font, DialogResult.No)
                Me.Mebtn3(False, String.Empty, font, DialogResult.None)
                pnlProgressBarContainer.Hide()
                lblProgressTextOver.Hide()
                lblProgressTextUnder.Hide()
            Case Type.CustomThreeButtons
                If noShowAnymore Then
                    ' 1 gives Yes, 2 gives No, and any other value gives Cancel, matching btn1 to
                    ' btn3.
                    If customDefaultButton = 1 Then
                        Return DialogResult.Yes
                    ElseIf customDefaultButton = 2 Then
                        Return DialogResult.No
                    Else
                        Return DialogResult.Cancel
                    End If
                End If

                Me.Mebtn1(True, customTxtBtn1, font, DialogResult.Yes)
                Me.Mebtn2(True, customTxtBtn2, font, DialogResult.No)
                Me.Mebtn3(True, customTxtBtn3, font, DialogResult.Cancel)
                pnlProgressBarContainer.Hide()
                lblProgressTextOver.Hide()
                lblProgressTextUnder.Hide()
        End Select

        ' An Image value not listed here leaves the picture from the previous call.
        Select Case [Image]
            Case Image.Warning
                pbxDialogType.Image = My.Resources.Resources.warningSymbol
            Case Image.Information
                pbxDialogType.Image = My.Resources.Resources.infoSymbol
            Case Image.Question
                pbxDialogType.Image = My.Resources.Resources.questionSymbol
            Case Image.Wait
                pbxDialogType.Image = My.Resources.Resources.loading128x128
        End Select

        ' The height is set only after the option row has been shown or hidden, because
        ' dialogHeight depends on that choice.
        Me.Height = dialogHeight
        ' Mono does not move (Anchor) a hidden button when the height changes: they are put back at the bottom here.
        For Each b As Button In {btn1, btn2, btn3} : b.Top = pnlMain.Height - _btnBottom - b.Height : Next
        ' Nor does it shrink the hidden option text (anchored top and bottom), which then grows over the buttons.
        lblOption.Height = _heightWithOption - _heightWithoutOption

        ' A Wait notice is not modal: the call returns OK at once, and the caller ends the notice
        ' by hiding it, which re-enables the main form through VisibleChanged.
        If Type = Type.Wait Then
            ' The form is centred again after Show, as well as before it.
            MyBase.Show()

            If clsNEOcGUI.frmMain IsNot Nothing Then
                clsNEOcGUI.pCenterForm(Me, clsNEOcGUI.frmMain)
            Else
                CenterToScreen()
            End If

            Return DialogResult.OK
        Else
            If clsNEOcGUI.frmMain IsNot Nothing Then
                clsNEOcGUI.pCenterForm(Me, clsNEOcGUI.frmMain)
            Else
                CenterToScreen()
            End If

            ' Mono disables every form shown before when a modal window opens, hidden ones too (this
            ' one after a Wait), and refuses to show a disabled form modally.
            Me.Enabled = True
            ' Mono keeps the last answer here, so a dialog hidden by its job (Hide) would return it
            ' instead of Cancel.
            Me.DialogResult = DialogResult.None
            ' Mono enables again the forms it disabled only when the dialog is closed, not when its job
            ' hides it.
            Dim enabledForms As Form() = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Enabled).ToArray()
            ' Finally enables again every form that was enabled before, whether the dialog was
            ' closed, hidden by its job, or failed.
            Try
                If clsNEOcGUI.frmMain IsNot Nothing Then
                    Return MyBase.ShowDialog(clsNEOcGUI.frmMain)
                Else
                    Return MyBase.ShowDialog()
                End If
            Finally
                For Each f As Form In enabledForms : f.Enabled = True : Next
            End Try
        End If
    End Function

    ''' <summary>
    ''' Stays True after a Wait notice is hidden, until a later ShowDialog sets another type.
    ''' </summary>
    Public Function fbIsWaiting() As Boolean
        Return _type = Type.Wait
    End Function

    ''' <summary>
    ''' Unlike the Me* setters this does not use Invoke, so it must run on the UI thread.
    ''' </summary>
    Public Sub pSetLabel(text As String)
        lblDialogText.Text = text
    End Sub

    ''' <summary>
    ''' prog is a percentage. Byte rules out negative values, but nothing limits it to 100. Like
    ''' pSetLabel, this does not use Invoke.
    ''' </summary>
    Public Sub pSetProgress(prog As Byte, Optional textOver As String = "", Optional textUnder As String = "")
        lblProgressTextOver.Text = textOver
        lblProgressTextUnder.Text = textUnder

        ' The message text sits under the bar area, so it is cleared; the Cancel mode passes its
        ' message as textOver to keep it visible.
        lblDialogText.Text = String.Empty
        tbxDialogLongText.Text = String.Empty

        ' The bar gets its share of the container width minus 4. A 204 px container at 50 gives
        ' (204 - 4) * 50 / 100 = 100 px.
        pnlProgressBar.Width = CInt((pnlProgressBarContainer.Width - 4) * prog / 100)
    End Sub

#End Region

#Region " PRIVATE METHODS "
    ''' <summary>
    ''' Click is raised before a button with a DialogResult closes the modal form, so _result is
    ''' already set when FormClosing runs.
    ''' </summary>
    Private Sub btn_Click(sender As Object, e As EventArgs) Handles btn1.Click,
                                                                     btn2.Click,
                                                                     btn3.Click
        _result = CType(sender, Button).DialogResult
    End Sub

    ''' <summary>
    ''' The choice is saved only when the box is ticked and the answer is Yes, OK or No; Cancel or
    ''' closing the window never saves it.
    ''' </summary>
    Private Sub clsFrmDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me._showFlag <> "" Then
            If (_result = DialogResult.Yes And Me.cbxOption.Checked) Or
               (_result = DialogResult.OK And Me.cbxOption.Checked) Or
               (_result = DialogResult.No And Me.cbxOption.Checked) Then

                ' Save writes only the changed entries to the exe's config file. RefreshSection
                ' makes later reads through ConfigurationManager.AppSettings see the new value.
                Dim cfg = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
                cfg.AppSettings.Settings(Me._showFlag).Value = "0"
                cfg.Save(ConfigurationSaveMode.Modified)
                ConfigurationManager.RefreshSection("appSettings")
            End If
        End If
        ' Reset so that the next close without a button click does not reuse this answer.
        _result = DialogResult.None

        If Me.Visible Then Me.Hide()
        If Me.Visible Then
            If clsNEOcGUI.frmMain IsNot Nothing Then
                clsNEOcGUI.frmMain.pSetEnabled(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Load is raised only before the form is first displayed, so this setup runs on its first
    ''' showing.
    ''' </summary>
    Private Sub frmDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If clsNEOcGUI.frmMain IsNot Nothing Then
            clsNEOcGUI.pCenterForm(Me, clsNEOcGUI.frmMain)
        Else
            CenterToScreen()
        End If

        Me.Visible = True
        If Me._type = Type.NudValue Then
            nudValue.Focus()
            ' Puts the caret after the digits: a value of 125 gives "125".Length = 3.
            nudValue.Select(nudValue.Value.ToString.Length, 0)
        End If
    End Sub

    ''' <summary>
    ''' Draws a black border on the left, bottom and right only. Right and Bottom lie just outside
    ''' the client area, hence the -1.
    ''' </summary>
    Private Sub pnlMain_Paint(sender As Object, e As PaintEventArgs) Handles pnlMain.Paint
        Dim p As New Pen(Color.Black)
        Dim r As Rectangle = pnlMain.ClientRectangle
        e.Graphics.DrawLine(p, New Point(r.Left, r.Top), New Point(r.Left, r.Bottom))
        e.Graphics.DrawLine(p, New Point(r.Left, r.Bottom - 1), New Point(r.Right, r.Bottom - 1))
        e.Graphics.DrawLine(p, New Point(r.Right - 1, r.Bottom - 1), New Point(r.Right - 1, r.Top))
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Runs on every hide path: a Wait notice hidden by its caller, a modal dialog closed by a
    ''' button, or the Hide in FormClosing.
    ''' </summary>
    Private Sub clsFrmDialog_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then
            If clsNEOcGUI.frmMain IsNot Nothing Then
                clsNEOcGUI.frmMain.pSetEnabled(True)
            End If
        Else
            ' Mono's ShowDialog disables every open form, this one too once it has been shown before
            ' (a Wait notice is only hidden): the dialog must still take its answer.
            Me.Enabled = True
        End If
    End Sub
#End Region
End Class

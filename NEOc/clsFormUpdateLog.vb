' Shows a modal log window with a read-only rich text box, a Finish button and an optional Retry
' button, and reports which button closed it. Callers build an instance, append formatted lines
' with pAddTitle, pAddText and pAddUpdateLogEntry, then call pShowWindow, which blocks until the
' window closes and returns the stored close action. Every close path ends in Dispose, which frees
' the controls and the window, so an instance serves one showing.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.RichTextBoxScrollBars

Public Class clsFormUpdateLog : Implements IDisposable

    Public Enum eCloseAction
        Finish
        Retry
    End Enum

    Private _disposed As Boolean = False

    Private _frmWindow As frmWindowTemplate = Nothing
    Private _tbxUpdateLog As RichTextBox = Nothing
    Private _btnAceptar As Button = Nothing
    Private _btnReintentar As Button = Nothing

    ''' <summary>
    ''' Stays Finish unless the Retry button sets it, so closing from the title bar also yields
    ''' Finish.
    ''' </summary>
    Private _closeAction As eCloseAction = eCloseAction.Finish

    ''' <summary>
    ''' Builds the whole window in code on a frmWindowTemplate with its minimize, maximize, toolbar
    ''' and bottom bar hidden.
    ''' </summary>
    Public Sub New()

        ' FORM

        _frmWindow = New frmWindowTemplate

        With _frmWindow

            .pnlTopBarRightMin.Hide()
            .pnlTopBarRightMax.Hide()


            .Size = New Point(480, 360)
            .lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.ExportarSistema
            .pnlToolBar.Hide()
            .pnlBottomBar.Hide()

            ' ADD BUTTON
            _btnAceptar = New Button
            With _btnAceptar
                .Width = 125
                .Height = 30

                ' Places the button 25 pixels above the bottom of the content area, taking the top
                ' bar height off the window height; Left likewise keeps a 25 pixel right margin.
                .Top = _frmWindow.Height - _frmWindow.pnlTopBar.Height - .Height - 25
                .Left = _frmWindow.pnlContent.Width - .Width - 25

                .Text = My.Resources.StringResources.Finalizar
                .FlatStyle = FlatStyle.Flat
                .FlatAppearance.BorderSize = 1
                .Font = CustomFont.GetInstance(9.0F, FontStyle.Regular)

                AddHandler .Click, AddressOf pWindowCloseFinish
            End With
            _frmWindow.pnlContent.Controls.Add(_btnAceptar)

            ' ADD BUTTON RETRY

            _btnReintentar = New Button
            With _btnReintentar
                .Width = 125
                .Height = 30

                .Top = _frmWindow.Height - _frmWindow.pnlTopBar.Height - .Height - 25
                .Left = 25

                .Text = My.Resources.StringResources.Reintentar
                ' Hidden until pShowWindow decides whether retrying is offered.
                .Visible = False
                .FlatStyle = FlatStyle.Flat
                .FlatAppearance.BorderSize = 1
                .Font = CustomFont.GetInstance(9.0F, FontStyle.Regular)

                AddHandler .Click, AddressOf pWindowCloseRetry
            End With
            _frmWindow.pnlContent.Controls.Add(_btnReintentar)

            ' RICHTEXTOX
            _tbxUpdateLog = New RichTextBox
            With _tbxUpdateLog
                .Font = CustomFont.GetInstance(10.0F, FontStyle.Regular)
                .BackColor = Color.White
                .ForeColor = Color.Black
                .ReadOnly = True
                .ScrollBars = Vertical
                .BorderStyle = BorderStyle.None
                .Multiline = True
                .Top = 20
                .Left = 20

                .Width = _frmWindow.pnlContent.Width - 40
                ' Uses the box's own current height in the formula, so the result depends on the
                ' RichTextBox default size at this point.
                .Height = _frmWindow.Height - _frmWindow.pnlTopBar.Height - .Height
            End With
            _frmWindow.pnlContent.Controls.Add(_tbxUpdateLog)

            ' Closing by any route runs Dispose through pWindowClose.
            AddHandler .FormClosed, AddressOf pWindowClose

        End With


    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The _disposed flag makes repeated calls do nothing. The window is closed before it is
    ''' disposed so that an open modal loop ends.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then

            If disposing Then

                If _tbxUpdateLog IsNot Nothing Then _tbxUpdateLog.Dispose()

                If _btnAceptar IsNot Nothing Then _btnAceptar.Dispose()
                If _btnReintentar IsNot Nothing Then _btnReintentar.Dispose()

                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If

            End If

        End If
        _disposed = True
    End Sub
    ''' <summary>
    ''' ShowDialog with the main form as owner blocks until the window closes. The button handlers
    ''' set _closeAction within the click, before the modal loop returns, so the returned value
    ''' reflects the button pressed.
    ''' </summary>
    Public Function pShowWindow(enableRetry As Boolean) As eCloseAction

        _btnReintentar.Visible = enableRetry

        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)

        Return _closeAction

    End Function

    Public Sub pWindowClose()
        Dispose()
    End Sub
    ''' <summary>
    ''' Dispose closes the window, but ShowDialog only returns after this handler ends, so the
    ''' assignment after it still reaches pShowWindow.
    ''' </summary>
    Public Sub pWindowCloseFinish()
        Dispose()
        _closeAction = eCloseAction.Finish
    End Sub
    Public Sub pWindowCloseRetry()
        Dispose()
        _closeAction = eCloseAction.Retry
    End Sub

    Public Sub pAddWindowTitle(title As String)
        _frmWindow.lblWindowTitle.Text = title
    End Sub
    ''' <summary>
    ''' Appends the line, then styles the text from its start as bold black with no indent.
    ''' </summary>
    Public Sub pAddTitle(title As String)

        Dim iIniCharRichTextBox As Integer = _tbxUpdateLog.TextLength
        Dim iEndCharRichTextBox As Integer = iIniCharRichTextBox + title.Length

        _tbxUpdateLog.AppendText(title + ControlChars.CrLf)

        _tbxUpdateLog.Select(iIniCharRichTextBox, iEndCharRichTextBox)
        _tbxUpdateLog.SelectionFont = CustomFontBold.GetInstance(10.0F, FontStyle.Bold)
        _tbxUpdateLog.SelectionColor = Color.Black
        _tbxUpdateLog.SelectionIndent = 0
    End Sub

    Public Sub pAddText(text As String, textColor As Color, textStyle As FontStyle, indent As Integer)
        ' ADD DESCRIPTION
        Dim iIniCharRichTextBox As Integer = _tbxUpdateLog.TextLength
        Dim iEndCharRichTextBox As Integer = iIniCharRichTextBox + text.Length

        _tbxUpdateLog.AppendText(text + ControlChars.CrLf)

        _tbxUpdateLog.Select(iIniCharRichTextBox, iEndCharRichTextBox)

        ' Any style containing Bold, for example Bold Or Italic, takes the bold font family; other
        ' styles use the regular one.
        If (textStyle And FontStyle.Bold) <> 0 Then
            _tbxUpdateLog.SelectionFont = CustomFontBold.GetInstance(10.0F, textStyle)
        Else
            _tbxUpdateLog.SelectionFont = CustomFont.GetInstance(10.0F, textStyle)
        End If


        _tbxUpdateLog.SelectionColor = textColor
        _tbxUpdateLog.SelectionIndent = indent
    End Sub

    ''' <summary>
    ''' Appends a line break without changing any formatting.
    ''' </summary>
    Public Sub pAddCrLf()
        _tbxUpdateLog.AppendText(ControlChars.CrLf)
    End Sub

    Public Sub pClearText()
        _tbxUpdateLog.Clear()
    End Sub

    ''' <summary>
    ''' Writes a bold dim gray key indented 20, followed by the error text in regular red indented
    ''' 40.
    ''' </summary>
    Public Sub pAddUpdateLogEntry(keyText As String, errorText As String)

        ' CLEAN FOR APPEND
        keyText += " : " + ControlChars.CrLf

        ' ADD KEY
        Dim iIniCharRichTextBox As Integer = _tbxUpdateLog.TextLength
        ' For example, with an empty box and key "Port", keyText becomes "Port : " plus CrLf (9
        ' characters), so iEnd is 9. The red styling starts at 8, the line feed, and the indent of
        ' 40 starts at 9, where errorText begins.
        Dim iEndCharRichTextBox As Integer = iIniCharRichTextBox + keyText.Length

        _tbxUpdateLog.AppendText(keyText + errorText)
        _tbxUpdateLog.AppendText(ControlChars.CrLf)

        _tbxUpdateLog.Select(iIniCharRichTextBox, iEndCharRichTextBox)
        _tbxUpdateLog.SelectionFont = CustomFontBold.GetInstance(10.0F, FontStyle.Bold)
        _tbxUpdateLog.SelectionColor = Color.DimGray
        _tbxUpdateLog.SelectionIndent = 20

        ' SET COLOR
        _tbxUpdateLog.Select(iEndCharRichTextBox - 1, _tbxUpdateLog.TextLength)
        _tbxUpdateLog.SelectionFont = CustomFont.GetInstance(10.0F, FontStyle.Regular)
        _tbxUpdateLog.SelectionColor = Color.Red

        _tbxUpdateLog.Select(iEndCharRichTextBox, _tbxUpdateLog.TextLength)
        _tbxUpdateLog.SelectionIndent = 40

    End Sub

End Class

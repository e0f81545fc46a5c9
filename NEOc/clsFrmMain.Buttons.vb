' Handles the main form's navigation buttons, keyboard shortcuts, window-state tracking and custom
' title painting. Most button handlers switch the main form to the PAVA or Equipment view through
' SetMainFormView, always passing False, and then ask that view, reached through
' clsNEOcGUI.frmMain, to select one section. Each handler switches the view before making the
' selection call. The edit-mode and upload actions raise events through clsNEOcGUI instead of
' changing the view state directly. A timer compares the window state with the state it saw last,
' and when the window becomes maximized it resizes the window to the working area of its current
' screen.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel

Partial Public Class clsFrmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer


    Private Sub btnGoMicsPA_Click(sender As System.Object, e As System.EventArgs) Handles btnGoMicsPA.Click
        ' The PA and VA microphone buttons are identical, so both land on the same section of the
        ' PAVA view.
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectZALROVIO()
    End Sub
    Private Sub btnGoMicsVA_Click(sender As System.Object, e As System.EventArgs) Handles btnGoMicsVA.Click
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectZALROVIO()
    End Sub
    Private Sub btnGoMsgPA_Click(sender As System.Object, e As System.EventArgs) Handles btnGoMsg.Click
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectMsgs()
    End Sub
    Private Sub btnGoMsgVA_Click(sender As System.Object, e As System.EventArgs)
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectMsgs()
    End Sub
    Private Sub btnGoZonesPA_Click(sender As System.Object, e As System.EventArgs) Handles btnGoZones.Click
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectZones()
    End Sub
    Private Sub btnGoZonesVA_Click(sender As System.Object, e As System.EventArgs)
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectZones()
    End Sub
    Private Sub btnGoEventsPA_Click(sender As System.Object, e As System.EventArgs) Handles btnGoEvents.Click
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectEvents()
    End Sub
    Private Sub btnGoEventsVA_Click(sender As System.Object, e As System.EventArgs)
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectEvents()
    End Sub
    ''' <summary>
    ''' The matrix button opens the zones section, the same target as the zones buttons.
    ''' </summary>
    Private Sub btnGoMatrix_Click(sender As Object, e As EventArgs)
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectZones()
    End Sub

    Private Sub btnSystemDevicesView_Click(sender As System.Object, e As System.EventArgs) Handles btnSystemDevicesView.Click
        SetMainFormView(MainFormView.Equipment, False)
    End Sub
    ''' <summary>
    ''' Opens the PAVA view without selecting any section, so the view keeps whatever section it
    ''' already shows.
    ''' </summary>
    Private Sub btnPAview_Click(sender As Object, e As EventArgs)
        SetMainFormView(MainFormView.PAVA, False)
    End Sub
    Private Sub btnVAview_Click(sender As System.Object, e As System.EventArgs) Handles btnPAVAview.Click
        SetMainFormView(MainFormView.PAVA, False)
    End Sub

    Private Sub btnGoController_Click(sender As System.Object, e As System.EventArgs) Handles btnGoController.Click
        SetMainFormView(MainFormView.Equipment, False)
        clsNEOcGUI.frmMain.viewEquipment.pSelectController()
    End Sub
    Private Sub btnGoExtensions_Click(sender As System.Object, e As System.EventArgs) Handles btnGoExtensions.Click
        SetMainFormView(MainFormView.Equipment, False)
        clsNEOcGUI.frmMain.viewEquipment.pSelectExtensions()
    End Sub
    Private Sub btnGoMics_Click(sender As System.Object, e As System.EventArgs) Handles btnGoMics.Click
        SetMainFormView(MainFormView.Equipment, False)
        clsNEOcGUI.frmMain.viewEquipment.pSelectZALROVIODevices()
    End Sub
    Private Sub btnGoPAZC_Click(sender As System.Object, e As EventArgs) Handles btnGoPAZC.Click
        SetMainFormView(MainFormView.Equipment, False)
        clsNEOcGUI.frmMain.viewEquipment.pSelectPAZC()
    End Sub

#Region "Main Form Controls' Events"
    Private Sub btnUploadAudioFiles_Click(sender As Object, e As System.EventArgs) Handles btnUploadAudioFiles.Click
        pOpenFileUploadForm()
    End Sub
    ''' <summary>
    ''' Steps run in order: show the PAVA view, select messages, choose the transfer filter by its
    ''' string key, then raise the uploader event.
    ''' </summary>
    Private Sub pOpenFileUploadForm()
        SetMainFormView(MainFormView.PAVA, False)
        clsNEOcGUI.frmMain.viewPAVA.pSelectMsgs()
        clsNEOcGUI.frmMain.viewProps.viewFilters.pSelectFilter("PASsourcesMsgsTransfer")
        clsNEOcGUI.raiseAudioMsgOpenUploader()
    End Sub

    Private Sub btnEventsEnterEditMode_Click(sender As System.Object, e As System.EventArgs) Handles btnEnterEditMode.Click
        clsNEOcGUI.raiseEnterEventsEditMode()
    End Sub
    Private Sub btnExitEditModeConfirm_Click(sender As System.Object, e As System.EventArgs) Handles btnExitEditModeConfirm.Click
        ' True confirms the edits made in events edit mode, and the discard button passes False.
        clsNEOcGUI.raiseExitEventsEditMode(True)
    End Sub
    Private Sub btnExitEditModeDiscard_Click(sender As System.Object, e As System.EventArgs) Handles btnExitEditModeDiscard.Click
        clsNEOcGUI.raiseExitEventsEditMode(False)
    End Sub
    Private Sub clsFrmMain_KeyDown(sender As System.Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Ctrl+F clicks Discover only while its button is enabled and the discover form is hidden,
        ' so the shortcut never opens it a second time.
        If e.KeyCode = Keys.F AndAlso e.Control AndAlso btnDiscover.Enabled AndAlso Not clsNEOcGUI.frmDiscover.fbVisible() Then
            btnDiscover.PerformClick()
        ElseIf e.KeyCode = Keys.U AndAlso e.Control AndAlso mnuPrincipalToolsUpdateDevices.Enabled AndAlso Not clsNEOcGUI.frmFirmware.fbVisible() Then
            mnuPrincipalToolsUpdateDevices.PerformClick()
        End If
    End Sub
    Private Sub tmrMaximized_Tick(sender As System.Object, e As System.EventArgs) Handles tmrMaximized.Tick
        Dim oDisplay As Screen

        ' A Static local keeps its value between ticks. Because it starts at Normal, a form that
        ' opens maximized counts as a change on the first tick.
        Static oldWindowState As FormWindowState = FormWindowState.Normal
        Dim newWindowState As FormWindowState = WindowState

        If (newWindowState <> oldWindowState) Then
            oldWindowState = newWindowState

            ' Runs on every state change, including a change to minimized, not only on maximize.
            pUpdateWindowSate()

            If WindowState = FormWindowState.Maximized Then
                oDisplay = Screen.FromControl(Me)
                ' Sets the window to the full bounds of the working area of the screen that holds
                ' the form, so it uses that area rather than the whole screen. Zero is passed as
                ' the second and last arguments.
                SetWindowPos(Handle.ToInt32(), 0, oDisplay.WorkingArea.Left, oDisplay.WorkingArea.Top, oDisplay.WorkingArea.Width, oDisplay.WorkingArea.Height, 0)
            End If
        End If
    End Sub
    Private Sub clsFrmMain_GotFocus(sender As Object, e As System.EventArgs) Handles Me.GotFocus
        ' Passes focus straight on to pnlMain whenever the form itself receives it.
        pnlMain.Focus()
    End Sub

    'Windows Title
    Private Sub lblWindowTitle_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The sender is cast, so this painter can serve any Label. A sender that is not a Label
        ' makes DirectCast throw.
        Dim myAnsweredLabel As System.Windows.Forms.Label = DirectCast(sender, System.Windows.Forms.Label)
        e.Graphics.Clear(myAnsweredLabel.BackColor)
        Dim propColor As Color
        If myAnsweredLabel.Enabled Then
            propColor = myAnsweredLabel.ForeColor
        Else
            ' A disabled label draws in a fixed light grey instead of its ForeColor.
            propColor = Color.FromArgb(255, 200, 200, 200)
        End If

        ' Only VerticalCenter is set, so the text is centered vertically and stays at the left
        ' edge.
        TextRenderer.DrawText(e.Graphics, myAnsweredLabel.Text, myAnsweredLabel.Font, myAnsweredLabel.ClientRectangle, propColor, TextFormatFlags.VerticalCenter)
    End Sub

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The component list is released only on an explicit dispose, and the Finally block
            ' still runs the base Dispose if this step throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class

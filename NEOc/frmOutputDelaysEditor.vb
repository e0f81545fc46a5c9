''' <summary>
''' Lets the user edit four delay values with a budget: their sum may not exceed 144, and together
''' they may use at most 6 blocks, where each value takes its value divided by 24, rounded up. Every
''' value change or key release in any of the four fields goes through pCheckNudValueChange. That
''' method asks fCheckValues whether the budget still holds, puts back the last accepted value if it
''' does not, and shades the fields. fCheckValues refreshes the per-field and total labels through
''' pUpdateTotals, but only when the values pass.
''' </summary>
Public Class frmOutputDelaysEditor

    Private _total_ms As Byte = 0
    Private _total_blocks As Byte = 0
    Private _free_blocks As Byte = 6
    Private _old_vals(3) As Byte

    Sub New()
        InitializeComponent()
        For Each c As Object In Me.Controls
            ' Font is set late-bound, so every child control must expose a Font property.
            c.font = CustomFont.GetInstance(9, FontStyle.Regular)
        Next
        lblDelayMs.Text = My.Resources.StringResources.SalidaRetardoMs
        lblDelayBlocks.Text = My.Resources.StringResources.SalidaRetardosBloques
        lblBlocks1.Text = CStr(0)
        lblBlocks2.Text = CStr(0)
        lblBlocks3.Text = CStr(0)
        lblBlocks4.Text = CStr(0)
        ' The other three fields copy their range from nudDelay1, so changing these two lines
        ' changes all four.
        nudDelay1.Maximum = 144
        nudDelay2.Maximum = nudDelay1.Maximum
        nudDelay3.Maximum = nudDelay1.Maximum
        nudDelay4.Maximum = nudDelay1.Maximum
        nudDelay1.Minimum = 0
        nudDelay2.Minimum = nudDelay1.Minimum
        nudDelay3.Minimum = nudDelay1.Minimum
        nudDelay4.Minimum = nudDelay1.Minimum
    End Sub

    Friend Function fCheckValues() As Boolean
        Dim delayMs As Byte = 0
        Dim delayBlocks As Byte = 0
        Dim res As Boolean = False
        Try
            ' Each field is also checked against 144, so values that did not come through the spin
            ' range are still rejected.
            If (nudDelay1.Value <= 144) And (nudDelay2.Value <= 144) And (nudDelay3.Value <= 144) And (nudDelay4.Value <= 144) Then
                ' If the sum is over 255, the Byte conversion throws, and the Catch turns that
                ' into False.
                delayMs = nudDelay1.Value + nudDelay2.Value + nudDelay3.Value + nudDelay4.Value
                ' Blocks per field are rounded up: 30 gives 30 \ 24 = 1, plus 1 for the remainder
                ' 6, so 2 blocks, while 48 gives exactly 2.
                delayBlocks += nudDelay1.Value \ 24
                If (nudDelay1.Value Mod 24) > 0 Then
                    delayBlocks += 1
                End If
                delayBlocks += nudDelay2.Value \ 24
                If (nudDelay2.Value Mod 24) > 0 Then
                    delayBlocks += 1
                End If
                delayBlocks += nudDelay3.Value \ 24
                If (nudDelay3.Value Mod 24) > 0 Then
                    delayBlocks += 1
                End If
                delayBlocks += nudDelay4.Value \ 24
                If (nudDelay4.Value Mod 24) > 0 Then
                    delayBlocks += 1
                End If
                res = ((delayMs <= 144) And (delayBlocks <= 6))
            Else
                res = False
            End If
        Catch ex As Exception
            res = False
        End Try

        ' The totals are stored even when the check fails, and pCheckNudValueChange uses
        ' _total_blocks right after this call.
        _total_blocks = delayBlocks
        _total_ms = delayMs

        If res Then
            pUpdateTotals(delayMs, delayBlocks)
        End If

        Return res
    End Function

    Private Sub pUpdateTotals(totalMs As Byte, totalBlocks As Byte)
        ' This is the same rounded-up block count as in fCheckValues; a nonzero remainder adds one
        ' to the label.
        lblBlocks1.Text = nudDelay1.Value \ 24
        lblBlocks2.Text = nudDelay2.Value \ 24
        lblBlocks3.Text = nudDelay3.Value \ 24
        lblBlocks4.Text = nudDelay4.Value \ 24
        If nudDelay1.Value Mod 24 Then
            lblBlocks1.Text = CByte(lblBlocks1.Text) + 1
        End If
        If nudDelay2.Value Mod 24 Then
            lblBlocks2.Text = CByte(lblBlocks2.Text) + 1
        End If
        If nudDelay3.Value Mod 24 Then
            lblBlocks3.Text = CByte(lblBlocks3.Text) + 1
        End If
        If nudDelay4.Value Mod 24 Then
            lblBlocks4.Text = CByte(lblBlocks4.Text) + 1
        End If

        lblTotalMs.Text = My.Resources.StringResources.SalidaRetardosTotalMilisegundos & " " & totalMs.ToString & " / " & 144.ToString()
        lblTotalBlocks.Text = My.Resources.StringResources.SalidaRetardosTotalBloques24ms & " " & totalBlocks.ToString & " / " & 6.ToString()

    End Sub

    Private Sub pCheckNudValueChange(ByVal sender As Object)
        If Not (fCheckValues()) Then
            If sender.Equals(nudDelay1) Then
                ' Setting Value here raises ValueChanged again, so this method runs once more with
                ' the restored value.
                sender.Value = _old_vals(0)
            ElseIf sender.Equals(nudDelay2) Then
                sender.Value = _old_vals(1)
            ElseIf sender.Equals(nudDelay3) Then
                sender.Value = _old_vals(2)
            ElseIf sender.Equals(nudDelay4) Then
                sender.Value = _old_vals(3)
            End If

            ' Puts the caret after the text of sender.Controls(1), so typing goes on at the end.
            sender.Select(sender.Controls(1).Text.Length, 0)
        End If
        ' The snapshot is taken after any revert, so _old_vals always holds the last values that
        ' passed the check.
        _old_vals(0) = nudDelay1.Value
        _old_vals(1) = nudDelay2.Value
        _old_vals(2) = nudDelay3.Value
        _old_vals(3) = nudDelay4.Value
        ' When all 6 blocks are used, a field whose value is an exact multiple of 24 (0 included)
        ' turns grey, because raising it would need another block. The other fields stay white.
        If _total_blocks = 6 Then
            'check for each delay value
            If (nudDelay1.Value Mod 24) = 0 Then
                nudDelay1.BackColor = Color.LightGray
            Else
                nudDelay1.BackColor = Color.White
            End If
            If (nudDelay2.Value Mod 24) = 0 Then
                nudDelay2.BackColor = Color.LightGray
            Else
                nudDelay2.BackColor = Color.White
            End If
            If (nudDelay3.Value Mod 24) = 0 Then
                nudDelay3.BackColor = Color.LightGray
            Else
                nudDelay3.BackColor = Color.White
            End If
            If (nudDelay4.Value Mod 24) = 0 Then
                nudDelay4.BackColor = Color.LightGray
            Else
                nudDelay4.BackColor = Color.White
            End If

        Else
            nudDelay1.BackColor = Color.White
            nudDelay2.BackColor = Color.White
            nudDelay3.BackColor = Color.White
            nudDelay4.BackColor = Color.White
        End If
    End Sub

    Private Sub nudDelay_ValueChanged(sender As Object, e As EventArgs) Handles nudDelay4.ValueChanged, nudDelay3.ValueChanged, nudDelay2.ValueChanged, nudDelay1.ValueChanged
        pCheckNudValueChange(sender)
    End Sub

    Private Sub nudDelay_KeyUp(sender As Object, e As KeyEventArgs) Handles nudDelay4.KeyUp, nudDelay3.KeyUp, nudDelay2.KeyUp, nudDelay1.KeyUp
        ' Key releases are checked too, so typed input is validated without waiting for the spin
        ' buttons.
        pCheckNudValueChange(sender)
    End Sub

    Private Sub nudDelay1_LostFocus(sender As Object, e As EventArgs) Handles nudDelay4.LostFocus, nudDelay3.LostFocus, nudDelay2.LostFocus, nudDelay1.LostFocus
        ' On leaving a field, its text is rewritten from Value, so partly typed text shows the
        ' accepted number.
        sender.Controls(1).Text = sender.value
    End Sub

    Private Sub nudDelay4_GotFocus(sender As Object, e As EventArgs) Handles nudDelay4.GotFocus, nudDelay3.GotFocus, nudDelay2.GotFocus, nudDelay1.GotFocus
        ' On entering a field, all its text is selected, so typing replaces the current value.
        sender.Select(0, sender.Controls(1).Text.Length)
    End Sub

End Class

''' <summary>
''' Owner-paints a list box under double buffering. OnPaint fills the clip area with the back color,
''' then sends each item whose rectangle meets the clip to OnDrawItem, flagged Selected or Default
''' by the selection mode.
''' </summary>
Class FlickerFreeListBox
    Inherits ListBox
    Public Sub New()
        ' UserPaint routes all drawing through OnPaint, and OwnerDrawFixed gives every item the
        ' same height for GetItemRectangle.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        DrawMode = DrawMode.OwnerDrawFixed
    End Sub
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        Dim itemsRegion As Region = New Region(e.ClipRectangle)
        Dim itemRect As Rectangle

        Using backBrush As New SolidBrush(Me.BackColor)
            e.Graphics.FillRegion(backBrush, itemsRegion)
        End Using

        If (Items.Count > 0) Then
            For i As Integer = 0 To Items.Count - 1

                itemRect = GetItemRectangle(i)

                ' Items outside the repainted area are skipped, so a small invalidation redraws
                ' only the items it touches.
                If e.ClipRectangle.IntersectsWith(itemRect) Then

                    ' With SelectionMode.None no branch matches, so every item is drawn as
                    ' Default.
                    If (SelectionMode = SelectionMode.One AndAlso SelectedIndex = i) OrElse (SelectionMode = SelectionMode.MultiSimple AndAlso SelectedIndices.Contains(i)) OrElse (SelectionMode = SelectionMode.MultiExtended AndAlso SelectedIndices.Contains(i)) Then
                        OnDrawItem(New DrawItemEventArgs(e.Graphics, Me.Font, itemRect, i, DrawItemState.Selected, Me.ForeColor, Me.BackColor))
                    Else
                        OnDrawItem(New DrawItemEventArgs(e.Graphics, Me.Font, itemRect, i, DrawItemState.Default, Me.ForeColor, Me.BackColor))
                    End If

                    itemsRegion.Complement(itemRect)

                End If

            Next
        End If

        itemsRegion.Dispose()
        MyBase.OnPaint(e)
    End Sub
End Class

' Owner-draws each visible tree node by painting a row background, an optional icon, the node text
' and a grey separator line, in that order. Nodes tagged "V" or "C" get a flat grey background and
' an icon. Other nodes get a light blue fill when selected, or a vertical white-to-grey gradient
' otherwise.
Imports System.Drawing.Drawing2D

Module mdlTreeViewPropsDrawNode

    Public Sub tvFilters_DrawNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs)

        ' Hidden nodes are skipped, so nothing is painted for them.
        If Not e.Node.IsVisible Then Exit Sub

        'erstmal einen Gradientbrush für den Hintergund vorbereiten
        If e.Node.Tag.ToString() = "V" Or e.Node.Tag.ToString() = "C" Then

            Dim backGBrush As New SolidBrush(Color.FromArgb(200, 200, 200))
            e.Graphics.FillRectangle(backGBrush, e.Bounds)

            backGBrush.Dispose()

        Else

            If e.Node.IsSelected Then
                Dim backGBrush As New SolidBrush(Color.FromArgb(215, 215, 255))
                e.Graphics.FillRectangle(backGBrush, e.Bounds)

                backGBrush.Dispose()
            Else
                ' The gradient spans the node's own top and height, so it runs from white to grey
                ' within a single row.
                Dim backGRect As New Rectangle(e.Bounds.Left, e.Node.Bounds.Top, e.Bounds.Right, e.Node.Bounds.Height)
                Dim backGBrush As New LinearGradientBrush(backGRect, Color.White, Color.FromArgb(224, 224, 224), _
                                                        System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(backGBrush, backGRect)
                backGBrush.Dispose()
                backGRect = Nothing
            End If

        End If


        'das icon finden
        Dim imgPointI As New Point(e.Node.Bounds.Left - 50, e.Node.Bounds.Top + 2)
        ' The icon is 21 by 21 pixels, drawn 50 pixels left of the node bounds, while the text
        ' starts 25 pixels left. For a left edge of 100, the icon covers 50 to 71 and the text
        ' starts at 75.
        Dim imgSizeI As New Size(New Point(21, 21))
        Dim imgRectI As New Rectangle(imgPointI, imgSizeI)

        Dim img As Image = Nothing

        ' Only "V" and "C" tags map to icons. Any other tag leaves img Nothing, and no image is
        ' drawn.
        Select Case e.Node.Tag.ToString()
            Case "V"
                img = My.Resources.viewIcon
            Case "C"
                img = My.Resources.PreferencesIcon
        End Select

        If Not img Is Nothing Then
            e.Graphics.DrawImage(img, imgRectI)
        End If

        'den fontDesign für diese node holen
        Dim myFont As Font = e.Node.NodeFont
        ' Nodes without their own font fall back to a 9-point regular font.
        If myFont Is Nothing Then
            myFont = CustomFont.GetInstance(9, FontStyle.Regular)
        End If

        'den Text schreiben
        e.Graphics.DrawString(e.Node.Text, myFont, Brushes.Black, e.Node.Bounds.Left - 25, e.Node.Bounds.Top + 3)

        'Begrenzungsline unten
        Dim myPen As New Pen(Color.FromArgb(180, 180, 180))
        ' The separator sits one pixel above the bottom of the full row bounds.
        e.Graphics.DrawLine(myPen, New Point(e.Bounds.Left, e.Bounds.Bottom - 1), _
                                   New Point(e.Bounds.Right, e.Bounds.Bottom - 1))
        myPen.Dispose()

    End Sub

End Module

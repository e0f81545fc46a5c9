' Owner-draws each visible tree node. Nodes tagged "V" or "C" get a flat grey row and an icon.
' Other nodes get a light blue fill when selected, or a white-to-grey vertical gradient otherwise.
' Every visible node then gets its text and a grey divider line along the bottom of its row.
Imports System.Drawing.Drawing2D

Module mdlTreeViewPropsDrawNode
    Public Sub tvFilters_DrawNode(sender As Object, e As DrawTreeNodeEventArgs)


        If e.Node.IsVisible = True Then

            ' Every node needs a non-null Tag, because ToString is called on it here and again in
            ' the Select Case below.
            If e.Node.Tag.ToString = "V" Or e.Node.Tag.ToString = "C" Then
                Dim brush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(200, 200, 200))
                e.Graphics.FillRectangle(brush, e.Bounds)
                brush.Dispose()
            Else
                If e.Node.IsSelected = True Then
                    'Draw the background for a selected node.
                    Dim brush As System.Drawing.SolidBrush =
                            New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(215, 215, 255))
                    e.Graphics.FillRectangle(brush, e.Bounds)
                    brush.Dispose()
                Else
                    Dim nodeBorder As Rectangle =
               New Rectangle(e.Bounds.Left,
                  e.Node.Bounds.Top,
                  e.Bounds.Right,
                  e.Node.Bounds.Height)

                    ' The gradient rectangle starts at the node's own top and has its height, so
                    ' the fade restarts on each row.
                    Dim background _
                       = New LinearGradientBrush(nodeBorder,
                          Color.White,
                          Color.FromArgb(224, 224, 224),
                          LinearGradientMode.Vertical)

                    e.Graphics.FillRectangle(background, nodeBorder)

                    background.Dispose()

                    nodeBorder = Nothing
                End If
            End If
            ' The icon sits 50 pixels left of the node's text bounds and the text 25 pixels left.
            ' For example, with Bounds.Left at 100, the icon covers x 50 to 71 and the text starts
            ' at x 75, so the text clears the 21-pixel icon.
            Dim iconPosition As Point = New Point(e.Node.Bounds.Left - 50, e.Node.Bounds.Top + 2)
            Dim iconSize As Size = New Size(New Point(21, 21))
            Dim iconRectangle As Rectangle = New Rectangle(iconPosition, iconSize)
            Dim nodeIcon As Image
            nodeIcon = Nothing
            ' Only the "V" and "C" tags map to an icon. Other nodes draw no icon, but their text
            ' keeps the same offset.
            Select Case e.Node.Tag.ToString
                Case "V"
                    nodeIcon = My.Resources.viewIcon
                Case "C"
                    nodeIcon = My.Resources.PreferencesIcon
            End Select
            If nodeIcon IsNot Nothing Then
                e.Graphics.DrawImage(nodeIcon, iconRectangle)
            End If
            ' Nodes with no NodeFont of their own fall back to a 9-point regular font from
            ' CustomFont.
            Dim treeviewNodeFont As Font = e.Node.NodeFont
            If treeviewNodeFont Is Nothing Then
                treeviewNodeFont = CustomFont.GetInstance(9, FontStyle.Regular)
            End If

            e.Graphics.DrawString(e.Node.Text, treeviewNodeFont,
            System.Drawing.Brushes.Black, e.Node.Bounds.Left - 25,
            e.Node.Bounds.Top + 3)

            Dim linePen As Pen = New Pen(System.Drawing.Color.FromArgb(180, 180, 180))

            'Draw the divider line on the bottom of the drawn node.
            e.Graphics.DrawLine(linePen, New Point(e.Bounds.Left, e.Bounds.Bottom - 1),
            New Point(e.Bounds.Right, e.Bounds.Bottom - 1))
            linePen.Dispose()
        End If


    End Sub
End Module

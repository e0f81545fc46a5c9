''' <summary>
''' Builds and maintains a navigation tree. The constructor creates a fixed skeleton of category
''' nodes under one root, and the public add, rename, re-key and remove methods keep the child nodes
''' in step with the names and keys that callers pass in. Lookups go by TreeNode.Name. Zone keys get
''' a "zn" prefix and channel keys a "ch" prefix before use. Selection by the user (BeforeSelect) or
''' by code (pSelectNode) is reported through clsNEOcGUI.raiseTreeItemSelected with the node's Tag
''' and Name, and the last selected key is kept so that a node added again after a clear is selected
''' again. The file also holds a ToolStrip renderer that gives buttons, menus, separators and text a
''' gray-and-white style.
''' </summary>
Public Class clsFrmTreePAVA
    Private gPAVAimageList As Object = New ImageList
    Private gPAVA_Root As TreeNode
    Private gPAVA_Sources As TreeNode
    Private gPAVA_Sources_ZALROVIO As TreeNode
    Private gPAVA_Sources_Msgs As TreeNode
    Private gPAVA_Sources_AudioInputs As TreeNode
    Private gPAVA_Zones As TreeNode
    Private gPAVA_Events As TreeNode
    ''' <summary>
    ''' Name of the node last selected by the user or by pSelectNode. pAddNode reads it to restore
    ''' the selection when that key is inserted again, and pRemoveItem empties it when the key's
    ''' nodes are removed.
    ''' </summary>
    Private _lastSelectedKey As String = String.Empty

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' The shared drawing routine from mdlTreeViewSystemDrawNode handles this tree's DrawNode
        ' events.
        AddHandler Me.tvPAVA.DrawNode, AddressOf mdlTreeViewSystemDrawNode.tvSystem_DrawNode
        tvPAVA.Scrollable = True
        tvPAVA.ImageList = gPAVAimageList
        tvPAVA.ItemHeight = 25
        tvPAVA.Font = New Font(clsNEOcGUI.defaultFontFamily, 9)
        ' ImageSize is set through tvPAVA.ImageList after the assignment above, so it changes the
        ' same list that gPAVAimageList refers to.
        tvPAVA.ImageList.ImageSize = New Size(New Point(22, 22))

        '\\Root
        gPAVA_Root = New TreeNode() With {.Text = My.Resources.StringResources.PAVAsystem, .ImageKey = "PAVAroot", .Tag = "PAVAroot", .Name = "PAVAroot"}
        tvPAVA.Nodes.Add(gPAVA_Root)
        '\\Root\Sources
        gPAVA_Sources = New TreeNode() With {.Text = My.Resources.StringResources.Fuentes, .ImageKey = "PAVAsources", .Tag = "PAVAsources", .Name = "PAVAsources"}
        gPAVA_Root.Nodes.Add(gPAVA_Sources)
        '\\Root\Sources\Devices
        gPAVA_Sources_ZALROVIO = New TreeNode() With {.Text = My.Resources.StringResources.ACSIdispositivos, .ImageKey = "PAVAacsi", .Tag = "PAVAacsi", .Name = "PAVAacsi"}
        gPAVA_Sources.Nodes.Add(gPAVA_Sources_ZALROVIO)
        '\\Root\Sources\Messages
        gPAVA_Sources_Msgs = New TreeNode() With {.Text = My.Resources.StringResources.Mensajes, .ImageKey = "PAVAmessages", .Tag = "PAVAmessages", .Name = "PAVAmessages"}
        gPAVA_Sources.Nodes.Add(gPAVA_Sources_Msgs)
        '\\Root\Sources\AudioInputs
        gPAVA_Sources_AudioInputs = New TreeNode() With {.Text = My.Resources.StringResources.FuentesAudio, .ImageKey = "PAVAaudiosources", .Tag = "PAVAaudiosources", .Name = "PAVAaudiosources"}
        gPAVA_Sources.Nodes.Add(gPAVA_Sources_AudioInputs)
        '\\Root\Zones
        gPAVA_Zones = New TreeNode() With {.Text = My.Resources.StringResources.Zonas, .ImageKey = "PAVAzones", .Tag = "PAVAzones", .Name = "PAVAzones"}
        gPAVA_Root.Nodes.Add(gPAVA_Zones)

        gPAVA_Events = New TreeNode() With {.Text = My.Resources.StringResources.Eventos, .ImageKey = "PAVAevents", .Tag = "PAVAevents", .Name = "PAVAevents"}
        gPAVA_Root.Nodes.Add(gPAVA_Events)

        ' The skeleton is expanded before the root is selected, so every category is visible when
        ' the first selection is reported.
        tvPAVA.ExpandAll()
        pSelectNode(gPAVA_Root)
    End Sub

    Private Sub tvPAVA_VisibleChanged(sender As Object, e As EventArgs) Handles tvPAVA.VisibleChanged
        ' Showing the tree again reselects the current node (or the root if there is none) through
        ' pSelectNode. That raises the selection again even though the node has not changed, so
        ' the main view shows this tree's item when it becomes visible.
        If sender.visible Then
            If tvPAVA.SelectedNode Is Nothing = True Then
                pSelectNode(gPAVA_Root)
            Else
                pSelectNode(tvPAVA.SelectedNode)
            End If
        End If
    End Sub

    Private Sub tvPAVA_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles tvPAVA.AfterCollapse
        ' Only the root has no parent, so collapsing the root collapses the whole tree and then
        ' opens the root by itself. The root stays visible with its categories folded.
        If e.Node.Parent Is Nothing Then
            tvPAVA.CollapseAll()
            gPAVA_Root.Expand()
        End If
    End Sub

    Private Sub tvPAVA_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles tvPAVA.BeforeSelect
        ' The event is raised only when the target differs from the current selection. Setting
        ' SelectedNode to the node that is already selected therefore raises nothing here, which
        ' is the case pSelectNode covers.
        If sender.selectednode Is Nothing OrElse Not sender.selectednode.Equals(e.Node) Then
            clsNEOcGUI.raiseTreeItemSelected(e.Node.Tag, e.Node.Name, clsFrmMain.MainFormView.PAVA)
            _lastSelectedKey = e.Node.Name
        End If
    End Sub

    Private Sub tvPAVA_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvPAVA.AfterSelect

    End Sub

    Private Sub tvPAVA_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) _
        Handles tvPAVA.NodeMouseClick
        Dim clickedPoint As New Point(e.X, e.Y)
        Dim clickedNode As TreeNode
        clickedNode = tvPAVA.GetNodeAt(clickedPoint)
        If clickedNode Is Nothing = False Then
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim imgKey As String = clickedNode.ImageKey
                Select Case Strings.Left(imgKey, 4)
                End Select
            Else
                Select Case e.Button
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a child under parent, keeping siblings sorted by text, unless a node with this key
    ''' already exists anywhere in the tree. In that case only the text of the matching nodes whose
    ''' Tag equals type is updated, and nothing is moved or re-parented.
    ''' </summary>
    Private Sub pAddNode(ByVal name As String, ByVal key As String, type As String, ByVal imageKey As String, ByVal parent As TreeNode)
        Dim newNodeCOLON As TreeNode
        Dim arTNC() As TreeNode
        Dim i As Integer
        Dim itemIndex As Integer

        'populate a temp treenode collection object with all of the matching nodes from the main treeview
        arTNC = tvPAVA.Nodes.Find(key, True)

        If arTNC.Length = 0 Then
            itemIndex = 0
            ' The insert position is the first sibling whose text sorts at or after name, or the
            ' end if there is none. Example: with siblings "A" and "C" and name "B", i=0 compares
            ' after "A" (index 1), then i=1 compares before "C" and exits with index 1, so "B"
            ' lands between them.
            If parent.Nodes.Count > 0 Then
                For i = 0 To (parent.Nodes.Count - 1)
                    If String.Compare(name, parent.Nodes(i).Text) <= 0 Then
                        itemIndex = i
                        Exit For
                    Else
                        itemIndex = i + 1
                    End If
                Next
            End If
            newNodeCOLON = parent.Nodes.Insert(itemIndex, key, name)
            newNodeCOLON.Tag = type
            newNodeCOLON.Name = key
            newNodeCOLON.ImageKey = imageKey
            ' Re-adding the last selected key, for example after pClearTreePAVA and a rebuild,
            ' makes the new node selected again. Setting SelectedNode goes through BeforeSelect,
            ' so the selection is raised again.
            If _lastSelectedKey = key Then
                tvPAVA.SelectedNode = newNodeCOLON
            End If
        Else
            ' Existing nodes with a different Tag keep their text. This keeps an item of another
            ' type that happens to share the key from being renamed.
            For Each node As TreeNode In arTNC
                'make sure the node is of the same type
                If node.Tag = type Then
                    'make sure the texts are different
                    If node.Text <> name Then
                        node.Text = name
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Selects the node and raises its selection even when it is already the selected one (then
    ''' BeforeSelect does not fire), so the view is shown again. A failing step, such as n being
    ''' Nothing, does not reach the caller.
    ''' </summary>
    Public Sub pSelectNode(ByVal n As TreeNode)
        On Error Resume Next
        tvPAVA.SelectedNode = n
        _lastSelectedKey = n.Name
        clsNEOcGUI.raiseTreeItemSelected(CStr(n.Tag), n.Name, clsFrmMain.MainFormView.PAVA)
    End Sub

    Public Sub pSelectZALROVIO()
        pSelectNode(gPAVA_Sources_ZALROVIO)
    End Sub

    Public Sub pSelectMsgs()
        pSelectNode(gPAVA_Sources_Msgs)
    End Sub

    Public Sub pSelectZones()
        pSelectNode(gPAVA_Zones)
    End Sub

    Public Sub pSelectEvents()
        pSelectNode(gPAVA_Events)
    End Sub

    Public Sub pClearTreePAVA()
        gPAVA_Sources_ZALROVIO.Nodes.Clear()
        gPAVA_Sources_Msgs.Nodes.Clear()
        gPAVA_Sources_AudioInputs.Nodes.Clear()
        gPAVA_Zones.Nodes.Clear()
        gPAVA_Events.Nodes.Clear()
    End Sub

    Public Function fcPAVAZoneKeysInView() As Collection
        Dim zoneKeys As New Collection
        For Each node As TreeNode In gPAVA_Zones.Nodes
            ' Each zone's Name, including its "zn" prefix, is both the item and the Collection
            ' key. A duplicate Name among the zone nodes would make Collection.Add throw.
            zoneKeys.Add(node.Name, node.Name)
        Next
        Return zoneKeys
    End Function
    ''' <summary>
    ''' Unlike pAddNode, this renames every node with this key at any depth, whatever its Tag.
    ''' </summary>
    Public Sub pRenameItem(ByVal newName As String, ByVal key As String)
        Dim arTNC() As TreeNode
        arTNC = tvPAVA.Nodes.Find(key, True)
        For i As Integer = 0 To arTNC.Length - 1
            arTNC(i).Text = newName
        Next
    End Sub

    ''' <summary>
    ''' Removes every node with this key at any depth. Their children go with them.
    ''' </summary>
    Public Sub pRemoveItem(ByVal key As String)
        Dim arTNC() As TreeNode
        arTNC = tvPAVA.Nodes.Find(key, True)
        For i As Integer = 0 To arTNC.Length - 1
            arTNC(i).Remove()
        Next
        If _lastSelectedKey = key Then
            _lastSelectedKey = String.Empty
        End If
    End Sub 'RemoveItem

    ''' <summary>
    ''' Every node with this key is re-keyed at any depth. Later lookups must use newKey.
    ''' </summary>
    Public Sub pChangeKey(ByVal key As String, ByVal newKey As String)
        Dim arTNC() As TreeNode
        arTNC = tvPAVA.Nodes.Find(key, True)
        For i As Integer = 0 To arTNC.Length - 1
            arTNC(i).Name = newKey
        Next
    End Sub

    Public Sub pAddPAMicSource(ByVal name As String, ByVal key As String, type As String)
        pAddNode(name, key, type, "PAVApamic", gPAVA_Sources_ZALROVIO)
    End Sub
    Public Sub pAddVAMicSource(ByVal name As String, ByVal key As String, type As String)
        pAddNode(name, key, type, "PAVAvamic", gPAVA_Sources_ZALROVIO)
    End Sub

    Public Sub pRemovePAMicSource(ByVal key As String)
        ' RemoveByKey looks only at the direct children of the devices node and does nothing if
        ' the key is absent.
        gPAVA_Sources_ZALROVIO.Nodes.RemoveByKey(key)
    End Sub

    Public Sub pRemoveVAMicSource(ByVal key As String)
        gPAVA_Sources_ZALROVIO.Nodes.RemoveByKey(key)
    End Sub

    Public Sub pClearZones()
        gPAVA_Zones.Nodes.Clear()
    End Sub

    Public Sub pClearZoneChannels(ByVal zoneKey As String)
        ' The "zn" prefix must match the one pAddZone applies. Callers pass the bare key, for
        ' example "3", which becomes "zn3".
        zoneKey = "zn" & zoneKey
        Dim arTNC() As TreeNode
        ' Find with searchAllChildren False searches only the direct children of the zones node.
        arTNC = gPAVA_Zones.Nodes.Find(zoneKey, False)
        For i As Integer = 0 To arTNC.Length - 1
            arTNC(i).Nodes.Clear()
        Next
    End Sub

    Public Sub pAddZone(ByVal name As String, ByVal key As String)
        key = "zn" & key
        pAddNode(name, key, "PAVAzone", "PAVAzone", gPAVA_Zones)
    End Sub

    Public Function fiGetNumZones() As Integer
        Return gPAVA_Zones.Nodes.Count
    End Function

    ''' <summary>
    ''' Puts a channel under one zone. Any channel node with the same key anywhere under the zones
    ''' node is removed first, so a channel moves rather than appearing in two zones. Example: key
    ''' "5" and zoneKey "2" remove every "ch5" and then insert "ch5" sorted under "zn2". If no such
    ''' zone exists, the channel is only removed.
    ''' </summary>
    Public Sub pAddChannelToZone(ByVal name As String, ByVal key As String, ByVal type As String, ByVal zoneKey As String)
        key = "ch" & key
        zoneKey = "zn" & zoneKey
        'remove any channel node with this key if it is in the tree
        Dim arTNC() As TreeNode = gPAVA_Zones.Nodes.Find(key, True)
        For i As Integer = 0 To arTNC.Length - 1
            arTNC(i).Remove()
        Next
        'now add link to zone
        arTNC = gPAVA_Zones.Nodes.Find(zoneKey, False)
        For i As Integer = 0 To arTNC.Length - 1
            ' After the removal above the key is absent, so pAddNode takes its insert path, using
            ' the "chOut" image.
            pAddNode(name, key, type, "chOut", arTNC(i))
        Next
    End Sub

    Public Sub pRemoveChannelFromZone(ByVal key As String, ByVal zoneKey As String)
        key = "ch" & key
        zoneKey = "zn" & zoneKey
        Dim arTNC() As TreeNode
        arTNC = gPAVA_Zones.Nodes.Find(zoneKey, False)
        For i As Integer = 0 To arTNC.Length - 1
            ' The channel is removed only from the named zone's direct children. A "ch" node
            ' elsewhere stays.
            arTNC(i).Nodes.RemoveByKey(key)
        Next
    End Sub

    Public Sub pRemoveZone(ByVal key As String)
        key = "zn" & key
        ' Removing the zone node also removes its channel children.
        gPAVA_Zones.Nodes.RemoveByKey(key)
    End Sub

    Public Sub pRemoveChannel(ByVal key As String)
        key = "ch" & key
        Dim arTNC() As TreeNode
        ' Removes this channel from every zone, since the search covers all levels under the zones
        ' node.
        arTNC = gPAVA_Zones.Nodes.Find(key, True)
        For i As Integer = 0 To arTNC.Length - 1
            arTNC(i).Remove()
        Next
    End Sub
End Class

''' <summary>
''' Draws ToolStrip items in flat gray and white: separators, button and menu-item backgrounds, item
''' text, plus a shared Paint handler that draws a border around a combo box.
''' </summary>
Public Class CustomMenuStripRenderer
    Inherits ToolStripProfessionalRenderer
    Sub New(ByVal pct As ProfessionalColorTable)

        MyBase.New(pct)

    End Sub

    Protected Overrides Sub OnRenderSeparator(e As System.Windows.Forms.ToolStripSeparatorRenderEventArgs)
        ' Inflate with -2 shrinks the rectangle by 2 pixels at the top and at the bottom, so the
        ' separator bar is 4 pixels shorter than the item's content. Drop-down menus keep the base
        ' separator.
        Dim r As Rectangle = Rectangle.Inflate(e.Item.ContentRectangle, 0, -2)
        If e.ToolStrip.IsDropDown = False Then
            Using b As New SolidBrush(Color.FromArgb(200, 200, 200))
                If e.Item.Visible = True Then e.Graphics.FillRectangle(b, r)
                b.Dispose()
            End Using
        Else
            MyBase.OnRenderSeparator(e)
        End If
    End Sub
    ''' <summary>
    ''' On the .NET Framework this attribute lets the method catch AccessViolationException, which
    ''' the catch blocks below use to fall back to the base rendering.
    ''' </summary>
    <Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions>
    Protected Overrides Sub OnRenderButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)

        'general variables
        Dim bounds_ As Rectangle = e.Item.ContentRectangle
        Dim borders_ As Rectangle = e.Item.ContentRectangle


        'if the button has no text: center image
        If e.Item.Text <> String.Empty Then
            e.Item.ImageAlign = ContentAlignment.MiddleLeft
        Else
            e.Item.ImageAlign = ContentAlignment.MiddleCenter
            e.Item.ImageScaling = ToolStripItemImageScaling.SizeToFit
        End If

        'set the button padding
        ' Mono's ToolStripItem.Padding repaints the item even for an unchanged value, so it is set only when it differs.
        If e.Item.Padding <> New Padding(2, 1, 0, 0) Then e.Item.Padding = New Padding(2, 1, 0, 0)

        'button background and border color when selected (hover)
        If e.Item.Selected = True Then

            'define brush + pen
            Dim b As SolidBrush
            Dim p As Pen

            'define rectangle for border
            Dim border_rect_ As Rectangle = borders_

            'set brush and pen if button is selected
            If e.Item.Pressed = True And e.Item.Enabled = True Then 'if the button is pressed
                b = New SolidBrush(Color.Black)
                p = New Pen(Color.White)
            Else 'if the button is selected only
                b = New SolidBrush(Color.FromArgb(180, 180, 180))
                p = New Pen(Color.Black)
            End If

            'define border pen
            Dim bp As New Pen(Color.FromArgb(120, 120, 120))

            Try

                'format border pen
                bp.Width = 1.5F

                'draw the background + border
                If e.Item.Visible = True Then e.Graphics.FillRectangle(b, bounds_)
                If e.Item.Visible = True Then e.Graphics.DrawRectangle(bp, border_rect_)

            Finally
                'dispose objects
                b.Dispose()
                p.Dispose()
                bp.Dispose()
            End Try

        Else 'button background and border color when not selected
            'sets the background color of the button: when not selected, from transparent to a color when selected.
            Dim b_rectangle_ As New Rectangle(Point.Empty, e.ToolStrip.Size)

            Dim selected_color_ As Color
            selected_color_ = Color.FromArgb(128, 128, 128)

            Dim unselected_color_ As Color

            unselected_color_ = Color.White

            Dim p_ As New Pen(Color.Black)

            'define border pen
            Dim bp As New Pen(Color.FromArgb(128, 128, 128))

            Try
                ' The exact type must be ToolStripButton; derived types take the else branch. A
                ' checked button gets a gradient from white to white, a flat white background that
                ' sets it apart from the shaded unchecked buttons.
                If e.Item.GetType.Equals(GetType(ToolStripButton)) AndAlso CType(e.Item, ToolStripButton).Checked Then
                    Using b_ As New Drawing2D.LinearGradientBrush(b_rectangle_, unselected_color_, unselected_color_, Drawing2D.LinearGradientMode.Vertical)
                        'draw background
                        If e.Item.Visible = True Then e.Graphics.FillRectangle(b_, bounds_)
                    End Using
                Else
                    Using b_ As New Drawing2D.LinearGradientBrush(b_rectangle_, unselected_color_, selected_color_, Drawing2D.LinearGradientMode.Vertical)
                        Try
                            If e.Item.Visible = True Then e.Graphics.FillRectangle(b_, bounds_)
                        Catch ex As System.AccessViolationException
                            MyBase.OnRenderButtonBackground(e)
                            Exit Sub
                        Catch ex As Exception

                        End Try
                    End Using
                End If

                'format border pen
                bp.Width = 1.5F

                'draw border
                If e.Item.Visible = True Then e.Graphics.DrawRectangle(bp, borders_)

            Catch ex As System.AccessViolationException
                MyBase.OnRenderButtonBackground(e)
                Exit Sub
            Catch ex As Exception

            Finally
                'dispose objects
                p_.Dispose()
                bp.Dispose()

            End Try

        End If

    End Sub
    Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)

        ' In VB And binds tighter than Or, so this reads (selected and not pressed) or (pressed
        ' and not owned by "mnuPrincipal"). Both cases get a flat light-gray fill, and items in
        ' neither case get no background at all.
        If e.Item.Selected = True And e.Item.Pressed = False Or e.Item.Pressed = True And e.Item.Owner.Name <> "mnuPrincipal" Then 'if the item is selected 
            Dim b_rect_ As New Rectangle(Point.Empty, e.Item.Size)
            Dim c As Color = Color.FromArgb(180, 180, 180)
            Using b As New SolidBrush(c)
                If e.Item.Visible = True Then e.Graphics.FillRectangle(b, b_rect_)
            End Using
        ElseIf e.Item.Pressed = True And e.Item.Owner.Name = "mnuPrincipal" Then 'Main Menu item force to stay pressed
            Dim b_rect_ As New Rectangle(Point.Empty, e.Item.Size)
            Dim selected_color_ As Color = Color.FromArgb(200, 200, 200)
            Dim unselected_color_ As Color = Color.White
            Using b_ As New Drawing2D.LinearGradientBrush(b_rect_, selected_color_, unselected_color_, Drawing2D.LinearGradientMode.Vertical)
                If e.Item.Visible = True Then e.Graphics.FillRectangle(b_, b_rect_)
            End Using
            If e.Item.Visible = True Then e.Graphics.DrawRectangle(Pens.Black, New Rectangle(b_rect_.Left, b_rect_.Top, b_rect_.Width - 1, b_rect_.Height))
        End If

    End Sub
    Protected Overrides Sub OnRenderDropDownButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)

        ' Drop-down buttons get the same background, padding and image alignment as ordinary
        ' buttons.
        OnRenderButtonBackground(e)

    End Sub
    Protected Overrides Sub OnRenderItemText(ByVal e As Windows.Forms.ToolStripItemTextRenderEventArgs)

        Dim item_ As ToolStripItem = e.Item
        Dim g As Graphics = e.Graphics
        Dim color_ As Color = e.TextColor
        Dim font_ As Font = e.TextFont
        ' DrawString does not process mnemonic markers, so ampersands are stripped to keep them
        ' from being drawn literally: "&File" is drawn as "File", without an underline.
        Dim text_ As String = e.Text.Replace("&", String.Empty)
        Dim r_ As Rectangle = e.TextRectangle
        Dim b_r_ As New Rectangle(e.ToolStrip.Location, e.ToolStrip.Size)
        Dim t_f_ As TextFormatFlags = e.TextFormat

        'If the item is selected. Set the text color
        If item_.Enabled Then
            If item_.Selected = True And item_.Pressed = True Then
                If e.ToolStrip.IsDropDown = False And e.Item.Owner.Name <> "mnuPrincipal" Then
                    color_ = Color.White
                Else
                    color_ = Color.Black
                End If
            End If
        Else
            color_ = Color.Gray
        End If

        'renders the text
        Using b_ As New SolidBrush(color_)
            If e.ToolStrip.IsDropDown = True Then
                ' In drop-downs the text box is made as wide as the measured text plus 5 and moved
                ' 5 pixels left. The single-precision measured width is converted to an integer on
                ' assignment.
                r_.Width = e.Graphics.MeasureString(text_, font_).Width
                r_.Width += 5
                r_.Offset(-5, 0)
                g.DrawString(text_, font_, b_, New RectangleF(r_.Location, e.Item.ContentRectangle.Size))
            Else
                b_r_.Offset(5, 0)
                ' On top-level strips the layout box has the strip's whole size, so the text is
                ' not cut off at the item's text rectangle.
                g.DrawString(text_, font_, b_, New RectangleF(r_.Location, b_r_.Size))
            End If
        End Using

    End Sub

    ''' <summary>
    ''' A Shared Paint handler that outlines the painted area with a 1-pixel black pen when the
    ''' sender is visible. Its sender is read through late binding.
    ''' </summary>
    Public Overloads Shared Sub hToolStripComboBoxPaint(ByVal sender As Object, ByVal e As PaintEventArgs)

        'Create pen.
        Dim pen As Pen = New Pen(Drawing.Color.FromArgb(0, 0, 0))

        'Create rectangle.
        e.ClipRectangle.Inflate(1, 1)
        Dim rect As Rectangle = e.ClipRectangle

        'Draw rectangle to screen.
        If sender.visible Then
            e.Graphics.DrawRectangle(pen, rect)
        End If

        'Free pen.
        pen.Dispose()

    End Sub
    Public Overloads Shared Sub hToolStripDropDownButtonPaint(ByVal sender As Object, ByVal e As PaintEventArgs)

    End Sub
End Class

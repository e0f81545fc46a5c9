''' <summary>
''' Builds a flat list of filter choices in the tree view tvProps and shows a new emicTest object in
''' the property grid pgProps. The Filtro property of that object is driven by the tree. Load adds
''' two header nodes tagged "V" and "C" and six nodes whose Tag holds an emicTest.FilterSelect
''' member, then starts with no selection and Filtro set to none. Clicking an unselected filter node
''' copies its Tag into Filtro, while clicking the node that is already selected clears the
''' selection and resets Filtro to none. The deselecting field links these two handlers so that the
''' cleared state is kept.
''' </summary>
Public Class clsFrmPropertyView
    ''' <summary>
    ''' Set only by tvProps_NodeMouseClick, then read and cleared by the next tvProps_BeforeSelect.
    ''' </summary>
    Private deselecting As Boolean = False

    Private em As emicTest

    Private Sub frmPropertyView_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim imgList As New ImageList()
        imgList.Images.Add(My.Resources.nodeImageResizer)
        imgList.Images.Add(My.Resources.VASIcon)
        AddHandler tvProps.DrawNode, AddressOf tvFilters_DrawNode
        'Add the ImageList to the TreeView.
        tvProps.ImageList = imgList

        tvProps.ItemHeight = 25


        tvProps.Font = New Font(clsNEOcGUI.defaultFontFamily, 9)
        tvProps.ImageList.ImageSize = New Point(22, 22)

        Dim nodePropview As New TreeNode()
        nodePropview.Text = "View"
        nodePropview.Tag = "V"
        ' Every node goes into tvProps.Nodes at top level, so "View" and "Configuration" are
        ' siblings of the filter nodes rather than their parents, and only their string tags mark
        ' them as headers.
        tvProps.Nodes.Add(nodePropview)
        Dim NodeIn1 As New TreeNode()
        NodeIn1.Text = emicTest.FilterSelect.y8844.ToString()
        ' The Tag keeps the enum value itself, not its text, so the click handler can assign it
        ' straight to Filtro.
        NodeIn1.Tag = emicTest.FilterSelect.y8844
        tvProps.Nodes.Add(NodeIn1)
        Dim NodeIn2 As New TreeNode()
        NodeIn2.Text = emicTest.FilterSelect.y16087.ToString()
        NodeIn2.Tag = emicTest.FilterSelect.y16087
        tvProps.Nodes.Add(NodeIn2)

        Dim Node3 As New TreeNode()
        Node3.Text = "Configuration"
        Node3.Tag = "C"
        tvProps.Nodes.Add(Node3)

        Dim NodeIn3 As New TreeNode()
        NodeIn3.Text = emicTest.FilterSelect.y4376.ToString()
        NodeIn3.Tag = emicTest.FilterSelect.y4376
        tvProps.Nodes.Add(NodeIn3)

        Dim NodeIn4 As New TreeNode()
        NodeIn4.Text = emicTest.FilterSelect.y13653.ToString()
        NodeIn4.Tag = emicTest.FilterSelect.y13653
        tvProps.Nodes.Add(NodeIn4)

        Dim NodeIn5 As New TreeNode()
        NodeIn5.Text = emicTest.FilterSelect.y18688.ToString
        NodeIn5.Tag = emicTest.FilterSelect.y18688
        tvProps.Nodes.Add(NodeIn5)

        Dim NodeIn6 As New TreeNode()
        NodeIn6.Text = emicTest.FilterSelect.y19789.ToString
        NodeIn6.Tag = emicTest.FilterSelect.y19789
        tvProps.Nodes.Add(NodeIn6)

        tvProps.ExpandAll()

        em = New emicTest()

        tvProps.SelectedNode = Nothing
        em.Filtro = emicTest.FilterSelect.none
        pgProps.SelectedObject = em
        pgProps.Font = New Font(clsNEOcGUI.defaultFontFamily, 10)
        pgProps.LineColor = Color.FromArgb(CInt(CByte(224)), CInt(CByte(224)), CInt(CByte(224)))
        pgProps.PerformAutoScale()
        pgProps.PropertySort = PropertySort.CategorizedAlphabetical
        pgProps.Refresh()
    End Sub


    Private Sub tvProps_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles tvProps.BeforeSelect
        ' Header nodes tagged "C" or "V" can never become selected.
        If e.Node.Tag.ToString() = "C" Or e.Node.Tag.ToString() = "V" Then
            e.Cancel = True
        End If

        ' Cancels only the one selection attempt that follows a deselecting click, then clears the
        ' flag so that later selections go through.
        If deselecting Then
            e.Cancel = True
            deselecting = False
        End If


    End Sub

    Private Sub tvProps_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvProps.NodeMouseClick
        If e.Node.IsSelected Then
            tvProps.SelectedNode = Nothing
            deselecting = True
            ' SelectedObject is typed Object, so Filtro is reached through late binding and is
            ' resolved at run time on the emicTest instance set in Load.
            pgProps.SelectedObject.Filtro = emicTest.FilterSelect.none
            pgProps.Refresh()
        Else
            If e.Node.Tag.ToString() <> "C" And e.Node.Tag.ToString() <> "V" Then
                ' Header clicks are ignored here as well as in BeforeSelect, so Filtro only
                ' receives a FilterSelect value taken from a filter node's Tag.
                pgProps.SelectedObject.Filtro = e.Node.Tag
                pgProps.Refresh()
            End If
        End If

    End Sub

    Private Sub pgProps_Layout(sender As Object, e As LayoutEventArgs) Handles pgProps.Layout

    End Sub

    Private Sub pgProps_Paint(sender As Object, e As PaintEventArgs) Handles pgProps.Paint

    End Sub

    Private Sub pgProps_SelectedGridItemChanged(sender As Object, e As SelectedGridItemChangedEventArgs) Handles pgProps.SelectedGridItemChanged

    End Sub
End Class

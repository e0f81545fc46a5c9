Partial Public Class clsFrmPropertyFiltersView

    ''' <summary>
    ''' Handlers are attached here rather than with Handles, so they are in place before Load runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The tree is OwnerDrawAll, so nodes are visible only through this DrawNode handler.
        AddHandler tvFilters.DrawNode, AddressOf mdlTreeViewPropsDrawNode.tvFilters_DrawNode
        AddHandler tvFilters.AfterSelect, AddressOf tvFilters_afterSelect
        AddHandler tvFilters.NodeMouseClick, AddressOf tvFilters_NodeMouseClick
    End Sub

    ' This is the imagelist for Treenodes

    ' Load Images, treeview view parameters etc.
    Private Sub frmPropertyFiltersView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set Images to treeview.
        PropsImageList.ImageSize = New Size(New Point(22, 22))
        PropsImageList.Images.Add(My.Resources.nodeImageResizer)
        ' Add order fixes the image indices: nodeImageResizer is 0 and VASIcon is 1.
        PropsImageList.Images.Add(My.Resources.VASIcon)
        tvFilters.Scrollable = True
        tvFilters.ImageList = PropsImageList
        ' A 25px row height with 22x22 images leaves 3px between rows.
        tvFilters.ItemHeight = 25
        'Modificar el tipo de fuente
        tvFilters.Font = New Font(clsNEOcGUI.defaultFontFamily, 9)
        'ocultamos la barra de scroll horizontal de los filters
        Me.HScroll = False
        ' Clear filter list (add view/conf categories and empty categories)
        pClearFilterList()
    End Sub

    ' pAddViewFilter: agrega un filter de visualización.
    ' properties.pAddViewFilter:
    '   text = texto a mostrar en el filter
    '   tag = tag del filter (equivale al nombre de su filterLayer).
    '   properties class.
    Private Sub pAddViewFilter(ByVal text As String, ByVal tag As String)
        ' Filters are top-level siblings that follow their header, not children of it.
        Dim newFilter As New TreeNode
        newFilter.Text = text
        newFilter.Tag = tag
        newFilter.Name = tag
        ' Each insert goes directly below the header, so filters appear in reverse order of
        ' addition. Adding A and then B gives View, B, A.
        tvFilters.Nodes.Insert(Me.View_Node.Index + 1, newFilter)
        viewFiltersCount += 1
    End Sub

    ' pAddConfigurationFilter: agrega un filter de configuración, si pertoca.
    ' properties.pAddConfigurationFilter:
    '   text: texto a mostrar en el filter
    '   tag: tag del filter (equivale al nombre de su filterLayer).
    '   permCheck: indica si se debe chequear el permiso (por defecto sí).
    '   properties class.
    Private Sub pAddConfigurationFilter(ByVal text As String, ByVal tag As String, Optional ByVal permCheck As Boolean = True)
        ' Chequeamos permiso de configuración.
        If permCheck And clsNEOcGUI.frmMain.CurrentView = clsFrmMain.MainFormView.Equipment And Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then Exit Sub
        ' This point is reached when permCheck is False, the main view is not Equipment, or the
        ' profile grants DEV_Conf. And does not short-circuit, so frmMain and currentProfile are
        ' read even when permCheck is False.
        Dim newFilter As New TreeNode
        newFilter.Text = text
        newFilter.Tag = tag
        newFilter.Name = tag
        ' Filters are placed below Conf_Node in reverse order of addition, the same as view
        ' filters.
        tvFilters.Nodes.Insert(Conf_Node.Index + 1, newFilter)
        configFiltersCount += 1
    End Sub

    ' pRemoveEmptyCategories: Remueve categorias vacías.
    ' properties.pRemoveEmptyCategories:
    '   properties class.
    Private Sub pRemoveEmptyCategories()
        ' The headers are removed when nothing was added under them. This relies on the counters
        ' counting only filters added since the headers were created.
        If viewFiltersCount = 0 Then View_Node.Remove()
        If configFiltersCount = 0 Then Conf_Node.Remove()
    End Sub

    ' View filters.
    ' Configuration filters.

    ' pSetCurrentIndexNodeByCurrentTag
    ' properties.pSetCurrentIndexNodeByCurrentTag():
    '   properties class.
    Public Sub pSetCurrentIndexNodeByCurrentTag()
        ' The match is made on Text, not Tag, and the first match wins. With duplicate texts, or a
        ' header sharing a text, the topmost node is chosen.
        Dim nodeFound As Boolean = False
        'Buscamos el nodo por su tag actual en el treeview.
        For Each node As TreeNode In tvFilters.Nodes
            If node.Text = Me.currentFilterText Then
                'Si encontramos el nodo en el treeview, obtenemos su indice.
                Me.currentFilterIndex = node.Index
                nodeFound = True
                Exit For
            End If
        Next

        'Si el tag que teniamos guardado no está en el treeview, pq por ejemplo se ha eliminado la categoria, lo establecemos a la primera de la lista
        If nodeFound = False AndAlso Me.currentFilterIndex >= tvFilters.Nodes.Count Then
            currentFilterIndex = If(tvFilters.Nodes.Count > 1, 1, 0) 'lo actualizamos a la primera de la lista
            If tvFilters.Nodes.Count > 0 Then
                currentFilterText = tvFilters.Nodes(Me.currentFilterIndex).Text
            Else
                currentFilterText = String.Empty
            End If

        End If
    End Sub

    Public Function fsGetCurrentKey() As String
        Return currentKey
    End Function


    ''' <summary>
    ''' The key and its backup flag are set together here. Writing currentKey any other way would
    ''' leave the flag stale.
    ''' </summary>
    Public Sub pUpateCurrentKey(newKey As String)
        currentKey = newKey
        currentKeyIsNeoPlusBackup = General.Sistema.fbKeyIsFromNeoPlusBackup(currentKey)
    End Sub

    ''' <summary>
    ''' This clears the selection memory and the key along with its derived flag.
    ''' </summary>
    Public Sub pResetFilterIndexAndCurrentKey()
        Me.currentFilterIndex = 0
        Me.currentFilterText = String.Empty
        Me.currentKey = String.Empty
        Me.currentKeyIsNeoPlusBackup = False
    End Sub


    ''' <summary>
    ''' Returns the value cached by pUpateCurrentKey. It is not recomputed from currentKey.
    ''' </summary>
    Public Function fbCurrentKeyIsFromNeoPlusBackup() As Boolean
        Return Me.currentKeyIsNeoPlusBackup
    End Function

End Class

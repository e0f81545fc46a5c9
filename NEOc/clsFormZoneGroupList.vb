''' <summary>
''' Clase para el control de la Lista de Grupos de Zonas de NEO-c
''' </summary>
Public Class clsFormZoneGroupList
    Implements IDisposable

    ''' <summary>
    ''' Hosted grid form, created in the constructor and disposed with this object; it is embedded
    ''' rather than shown as its own window.
    ''' </summary>
    Friend WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False

    Private _needDataRefresh As Boolean = True

    Private _isConfig As Boolean = False

    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As System.ComponentModel.ListSortDirection

    Private btnEditZoneGroups As ToolStripButton

    Friend frmZoneGroupsEditor As clsFormZoneGroupEditor = Nothing

    ''' <summary>
    ''' Enum values double as column indexes, so their order must match the order in which the
    ''' columns are added below.
    ''' </summary>
    Friend Enum COLS
        ID
        TYPE
        NAME
        SELECTION
        LEVEL
    End Enum

    ''' <summary>
    ''' Creador de la Listas de grupos de zonas 
    ''' </summary>
    Public Sub New()

        frmDatagrid = New clsFrmDatagridTemplate
        ' A non-top-level form can be placed inside another container and docked to fill it.
        frmDatagrid.TopLevel = False
        frmDatagrid.Dock = DockStyle.Fill
        frmDatagrid.Hide()

        frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.GruposConfiguracion

        frmDatagrid.pnlTopBar.Height = 25

        With frmDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .Columns.Add(CType(COLS.ID, String), My.Resources.StringResources.GruposIdDeGrupo)

            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 50
                .MinimumWidth = 65
                .FillWeight = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With

            .Columns.Add(CType(COLS.TYPE, String), My.Resources.StringResources.Tipo)

            With .Columns(CType(COLS.TYPE, Integer))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 110
                .MinimumWidth = 50
                .FillWeight = 110
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With

            .Columns.Add(CType(COLS.NAME, String), My.Resources.StringResources.Nombre)

            With .Columns(CType(COLS.NAME, Integer))
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .MinimumWidth = 50
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With

            ' Limits typed names to 64 characters when the cell is edited.
            CType(.Columns(CType(COLS.NAME, Integer)), DataGridViewTextBoxColumn).MaxInputLength = 64

            .Columns.Add(CType(COLS.SELECTION, String), My.Resources.StringResources.Seleccion)

            With .Columns(COLS.SELECTION)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 100
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .ReadOnly = True
            End With

            .Columns.Add(CType(COLS.LEVEL, String), My.Resources.StringResources.GruposNivel)

            ' LEVEL stays hidden but still holds its value and is compared numerically when
            ' sorting.
            With .Columns(COLS.LEVEL)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = False
                .ReadOnly = True
            End With

            _sortingColumn = .Columns(CType(COLS.ID, Integer))
            _sortDirection = ComponentModel.ListSortDirection.Ascending

        End With

        With frmDatagrid.tsToolBar

            btnEditZoneGroups = New ToolStripButton

            With btnEditZoneGroups
                .Image = Global.NEOc.My.Resources.Resources.editIcon
                .ImageAlign = ContentAlignment.MiddleLeft

                .Text = My.Resources.StringResources.GruposEditarConfiguración & My.Resources.StringResources.PuntosSuspensivos
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(0, 0, 1, 0)
                .AutoSize = True
                .Height = 22

                AddHandler .Click, AddressOf hEditZoneGroups

            End With

            .Items.Add(btnEditZoneGroups)

        End With

        frmDatagrid.tsToolBar.Visible = True

        ' The handler must be attached before the first Sort so ID sorts numerically from the
        ' start.
        AddHandler frmDatagrid.evSortCompare, AddressOf pSortCompare

        frmDatagrid.dgvShowInfo.Sort(_sortingColumn, _sortDirection)

        frmDatagrid.Hide()

    End Sub

    ''' <summary>
    ''' Destructor de la Listas de grupos de zonas 
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only a call with disposing True sets _disposed, so repeated Dispose calls release the grid
    ''' form once.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                ' Indico ya he liberado la memoria
                _disposed = True

                ' Disposes the managed and unmanaged objects.
                frmDatagrid.Dispose()
            End If

            ' Dispose any native objects here, if any.
        End If
    End Sub

    ''' <summary>
    ''' Devuelve si necesita actualizar sus datos
    ''' </summary>
    ''' <returns></returns>
    Public Function fbNeedDataRefresh() As Boolean
        'Si necesito actualizacion, devuelvo un TRUE
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Realiza proceso de auto actualización de la información 
    ''' desplegada en la lista
    ''' </summary>
    ''' <param name="idCol"></param>
    Public Sub pDataRefreshed(idCol As Collection)

        ' Layout is suspended across row removal and re-sorting and resumed even when no refresh
        ' was pending.
        frmDatagrid.SuspendLayout()

        ' Runs once per pNeedDataRefresh mark. Rows whose ID is in idCol stay; an empty or Nothing
        ' collection clears every row.
        If _needDataRefresh Then
            'Proceso solo si es necesario
            Dim fila As Integer

            'Ya no necesito actualizacion
            _needDataRefresh = False

            ' The ID cell must hold a value convertible to Integer.
            Dim objToRemove As Integer

            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    'Todos las zonas presentes
                    For fila = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        'La ultima entrada de la tabla es la de control, no se analiza
                        If frmDatagrid.dgvShowInfo.Rows(fila).Index >= 0 Then
                            objToRemove = frmDatagrid.dgvShowInfo.Rows(fila).Cells(COLS.ID).Value

                            ' Collection.Contains looks up keys, so idCol must be keyed by the ID
                            ' as a string.
                            If Not idCol.Contains(objToRemove.ToString()) Then
                                frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(fila))
                            End If
                        End If
                    Next
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If

            pDoSort()

        End If

        frmDatagrid.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Marca la lista como necesitada de datos
    ''' </summary>
    Public Sub pNeedDataRefresh()

        _needDataRefresh = True

    End Sub

    ''' <summary>
    ''' Agrega una entrada a la Lista de Grupos de Zonas
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="type"></param>
    ''' <param name="selection"></param>
    ''' <param name="desc"></param>
    ''' <param name="level"></param>
    ''' <param name="edit"></param>
    ''' <param name="idCheck"></param>
    Public Sub pAddListEntry(ByVal id As String,
                             ByVal type As String,
                             ByVal selection As String,
                             ByVal desc As String,
                             ByVal level As String,
                             Optional ByVal edit As Boolean = False,
                             Optional ByVal idCheck As Boolean = True)

        'Agrego una nueva fila/entrada a la lista
        Dim currentEntry As DataGridViewRow = Nothing

        Dim addRow As Boolean = True

        ' With idCheck a matching ID updates that row in place. Without it a repeated ID adds a
        ' second row.
        If idCheck Then
            For Each e As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
                If e.Cells(COLS.ID).Value = id Then
                    currentEntry = e
                    addRow = False
                    Exit For
                End If
            Next
        End If

        If addRow Then
            currentEntry = New DataGridViewRow()

            currentEntry.CreateCells(frmDatagrid.dgvShowInfo)

            ' Only new rows get the type combo cell; existing rows keep theirs.
            currentEntry.Cells(COLS.TYPE) = New clsCustomComboBoxDGVCell(COMBO_ZONE_GROUP_TYPES, 0)

        End If

        With currentEntry

            .Cells(COLS.ID).Value = id
            .Cells(COLS.TYPE).Value = type
            .Cells(COLS.SELECTION).Value = selection

            ' Only zone groups and groups of groups show a selection. Other rows keep the value
            ' but draw it transparent. ReadOnly changes only when edit is True.
            If type = My.Resources.StringResources.GruposGrupoDeZonas OrElse
               type = My.Resources.StringResources.GruposGrupoDeGrupos Then
                .Cells(COLS.SELECTION).Style.ForeColor = Color.Black

                If edit Then
                    .Cells(COLS.SELECTION).ReadOnly = False
                End If

            Else
                .Cells(COLS.SELECTION).Style.ForeColor = Color.Transparent

                If edit Then
                    .Cells(COLS.SELECTION).ReadOnly = True
                End If

            End If

            .Cells(COLS.NAME).Value = desc
            .Cells(COLS.LEVEL).Value = level

        End With

        ' The row is added after it is filled, so the grid never holds it half-populated.
        If addRow Then frmDatagrid.dgvShowInfo.Rows.Add(currentEntry)

    End Sub

    ''' <summary>
    ''' Permite desplegar las entradas del Controlador NEO
    ''' </summary>
    Public Sub pShowList(ByVal isConfig As Boolean)

        _isConfig = isConfig

        ' The toolbar shows only in config mode. Editing also needs DEV_Conf permission and an
        ' active system controller.
        frmDatagrid.tsToolBar.Visible = _isConfig

        btnEditZoneGroups.Enabled = _isConfig AndAlso currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) AndAlso Sistema.SysStatus.SysCtrlActive

        With frmDatagrid.dgvShowInfo

            frmDatagrid.Show()

            ' Forces the next pDataRefreshed call to process data.
            pNeedDataRefresh()

            frmDatagrid.dgvShowInfo.ClearSelection()

            'Aviso que la refrescare la informacion
            pRaiseStartRefresh()

        End With

    End Sub

    ''' <summary>
    ''' Permite ocultar las entradas del Controlador NEO
    ''' </summary>
    Public Sub pHideList()

        frmDatagrid.Hide()

        'Aviso que dejo de refrescar la informacion
        pRaiseStopRefresh()

    End Sub

    ''' <summary>
    ''' Limpia la tabla de entradas
    ''' </summary>
    Public Sub pClearList()

        frmDatagrid.dgvShowInfoRowsClear()

        ' Saves the grid's sort column and direction after clearing. SortedColumn may be Nothing
        ' if the grid is unsorted.
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder

    End Sub

    ''' <summary>
    ''' Determina si el formulario de la lista está visible
    ''' </summary>
    ''' <returns></returns>
    Public Function fbIsVisible() As Boolean

        Return frmDatagrid.Visible

    End Function

    ''' <summary>
    ''' Muestra el editor de Grupos de Zonas
    ''' </summary>
    Public Sub pOpenZoneGroupsEditor()

        ' Each call builds a new editor from the SYSCTRL equipment groups and zones and replaces
        ' the previous reference.
        frmZoneGroupsEditor = New clsFormZoneGroupEditor(Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.groups, Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.zones)
        frmZoneGroupsEditor.pShow()

    End Sub

    ''' <summary>
    ''' Cierra el editor de Grupos de Zonas
    ''' </summary>
    Public Sub pCloseZoneGroupsEditor()
        ' pOpenZoneGroupsEditor must have been called first, or frmZoneGroupsEditor is Nothing.
        frmZoneGroupsEditor.pWindowClose()
    End Sub

    ''' <summary>
    ''' Levanta el mensaje de inicio de refresco
    ''' </summary>
    Private Sub pRaiseStartRefresh()

        ' Starting a refresh also marks data as stale, so the next pDataRefreshed call runs.
        _needDataRefresh = True

        raiseZoneGroupsStartRefresh(My.Resources.StringResources.Actualizando)

    End Sub

    ''' <summary>
    ''' Levanta el mensaje de detencion de refresco
    ''' </summary>
    Private Sub pRaiseStopRefresh()

        raiseZoneGroupsStopRefresh()

    End Sub

    Friend Sub pDoSort()
        Dim sortDirection As ComponentModel.ListSortDirection

        ' Sorting is skipped while a cell is being edited.
        If Me.frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then Return

        _sortingColumn = Me.frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = Me.frmDatagrid.dgvShowInfo.SortOrder

        If _sortingColumn Is Nothing Then
            _sortingColumn = Me.frmDatagrid.dgvShowInfo.Columns.Item(0)
        End If

        If _sortDirection = SortOrder.None Then
            _sortDirection = ComponentModel.ListSortDirection.Descending
        End If

        If _sortDirection = SortOrder.Descending Then
            sortDirection = ComponentModel.ListSortDirection.Descending
        Else
            sortDirection = ComponentModel.ListSortDirection.Ascending
        End If

        Try
            Me.frmDatagrid.dgvShowInfo.Sort(_sortingColumn, sortDirection)
        Catch ex As Exception
            'Si esta editando, no ordeno, para que no desaparezcan los combo-boxes
        End Try

    End Sub

    ''' <summary>
    ''' Permite una ordenacion de las entradas en la lista
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub pSortCompare(sender As Object, e As System.Windows.Forms.DataGridViewSortCompareEventArgs)

        ' ID and LEVEL compare as integers, so "9" sorts before "10" (SortResult -1) instead of
        ' after it as text would. Other columns use the grid's default comparison.
        If e.Column.Index = COLS.ID OrElse
           e.Column.Index = COLS.LEVEL Then

            ' Both cell values must convert to Int32.
            Dim cellValue1 As Int32 = CType(frmDatagrid.dgvShowInfo.Rows(e.RowIndex1).Cells(e.Column.Index).Value, Int32)
            Dim cellValue2 As Int32 = CType(frmDatagrid.dgvShowInfo.Rows(e.RowIndex2).Cells(e.Column.Index).Value, Int32)

            If cellValue1 > cellValue2 Then
                e.SortResult = 1
            ElseIf cellValue2 > cellValue1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            _sortingColumn = e.Column

            ' Tells the grid to use SortResult instead of its own comparison.
            e.Handled = True

        End If

    End Sub

    Private Sub hEditZoneGroups()

        pOpenZoneGroupsEditor()

    End Sub

End Class

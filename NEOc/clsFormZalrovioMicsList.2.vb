' Builds and runs an embedded grid that lists bus devices in one of three views: mics, buttons or
' profiles. The constructor creates a hosted clsFrmDatagridTemplate with a fixed set of columns
' addressed by COLS, plus a toolbar button that opens clsFormZalrovioMicsEditor. pShowList sets
' the view state, clears the rows, shows the form and raises a start-refresh through clsNEOcGUI.
' Rows are then added or updated by ID through pAddZalrovioMicListEntry. pDataRefreshed receives
' the IDs still present, prunes the rows that are gone and re-sorts. The shared _needDataRefresh
' flag is set by pShowList, pNeedDataRefresh and pRaiseStartRefresh, and cleared only by
' pDataRefreshed, so pruning runs once per refresh cycle.
Imports L4ToGrpcClient

''' <summary>
''' Owns the hosted grid form and, once opened, the editor form; Dispose releases both and unhooks
''' the sort handler.
''' </summary>
Public Class clsFormZalrovioMicsList
    Implements IDisposable

    ''' <summary>
    ''' Columnas del datagrid para organizar el orden
    ''' </summary>
    Public Enum COLS
        ''' <summary>
        ''' Each member's value is the index of its column in dgvShowInfo, because lookups such as
        ''' Columns(COLS.ID) use the enum as an integer index. The constructor adds columns in
        ''' exactly this order, and several of them are added without a name. Inserting or
        ''' reordering a member without changing the Columns.Add sequence to match sends cell values
        ''' into the wrong columns. FILL is the last column, an empty spacer.
        ''' </summary>
        ID
        ZALROVIO_DIR
        PROFILE_ID
        INSTALLED
        BOARD
        DEVICE
        NAME
        DESC
        SUPERVISION
        PA_VOL
        VA_VOL
        ZONEBUTTON
        GROUPBUTTON
        ZONE_ID
        ZALROVIO_PRIO
        CUSTOM_PRIO
        STATUS
        TOKEN
        FW
        UPDATE
        FILL
    End Enum

    ''' <summary>
    ''' Chooses the layout applied by pShowList, the default sort column in pDoSort (ZALROVIO_DIR
    ''' for Mic, ID otherwise) and the editor tab opened by hEditZalrovioConfig.
    ''' </summary>
    Public Enum ItemTypeToShow
        Mic = 0
        Button = 1
        Profile = 2
    End Enum

    ''' <summary>
    ''' Only changes the title text of the Mic view in pShowList; All is the default when the caller
    ''' passes nothing.
    ''' </summary>
    Public Enum ZalrovioModel
        All = 0
        MPS = 1
        VAP = 2
    End Enum

    Public Enum MicStatus
        Quiescence
        Emergency
        Fault
        Missing
        TypeConflict
        NotLinked
        NoController
    End Enum

    Public Enum MicToken
        Free
        Talk
        Busy
    End Enum

    ''' <summary>
    ''' Formulario con el datagrid que muestra este listado
    ''' </summary>
    ''' <remarks></remarks>
    Public WithEvents frmListDatagrid As clsFrmDatagridTemplate = Nothing

    ''' <summary>
    ''' Nothing until pOpenZalrovioMicsEditor first runs. Callers check for Nothing, except
    ''' pCloseZalrovioMicsEditor.
    ''' </summary>
    Friend frmZalrovioMicsEditor As clsFormZalrovioMicsEditor = Nothing

    ''' <summary>
    ''' Guards Dispose(Boolean) so the handler removal and the form disposal run at most once.
    ''' </summary>
    Private _disposed As Boolean = False

    'Indica que es necesario actualizar la lista de estados de equipos
    Private _needDataRefresh As Boolean = True

    Private _selectedRow As Integer = 0

    Private _oldCellVal As Object = Nothing
    ''' <summary>
    ''' Column that pDoSort sorts by; when it is Nothing, pDoSort picks the default column for the
    ''' current view.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    ''' <summary>
    ''' Holds a SortOrder value as Object; pDoSort overwrites it from the grid's current SortOrder
    ''' before using it.
    ''' </summary>
    Private _sortDirection As Object

    Dim ACTION_ADD As String = My.Resources.StringResources.Añadir
    Dim ACTION_DELETE As String = My.Resources.StringResources.Eliminar
    Dim ACTION_ZONEEDIT As String = My.Resources.StringResources.EditarZonas

    ''' <summary>
    ''' Empty when the whole list is shown; otherwise an equipment key whose Address
    ''' pOpenZalrovioMicsEditor uses to preselect the device in the editor.
    ''' </summary>
    Private _showMicKey As String = String.Empty
    ''' <summary>
    ''' Set by pShowList and read by pDoSort, hEditZalrovioConfig and fbItemShowed.
    ''' </summary>
    Private _itemTypeToShow As ItemTypeToShow = ItemTypeToShow.Mic
    Private _zalrovioModel As ZalrovioModel = ZalrovioModel.All
    ''' <summary>
    ''' Set by pShowList: True shows the toolbar and appends the configuration suffix to the title,
    ''' False hides the toolbar and appends the status suffix.
    ''' </summary>
    Private _isConfig As Boolean = False

    ''' <summary>
    ''' Created in the constructor. pShowList enables it only with the DEV_Conf permission and
    ''' rebuilds its text on each call.
    ''' </summary>
    Private btnEditZalrovioConfig As ToolStripButton
    ''' <summary>
    ''' pUpdateBusModeStatus writes its text, and pOpenZalrovioMicsEditor passes that same text to a
    ''' newly created editor.
    ''' </summary>
    Private lblZalrovioBusMode As ToolStripLabel

    ''' <summary>
    ''' Builds the hosted form and all columns once. TopLevel is False so the form can sit inside
    ''' another container, filling it. The form is shown while it is being configured and hidden
    ''' again at the end, so nothing appears until pShowList.
    ''' </summary>
    Public Sub New()

        frmListDatagrid = New clsFrmDatagridTemplate
        frmListDatagrid.TopLevel = False
        frmListDatagrid.Dock = DockStyle.Fill
        frmListDatagrid.Show()
        frmListDatagrid.lblTopBarTitle.Text = String.Empty
        frmListDatagrid.pnlTopBar.Height = 25

        'Creamos el datagrid
        With frmListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            ' While the grid itself is ReadOnly, the per-cell ReadOnly flags set in
            ' pAddZalrovioMicListEntry have no visible effect. pShowList sets this again on every
            ' call.
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders

            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'Información general y Nombre del usuario, descripción y perfil
            .Columns.Add(COLS.ID, My.Resources.StringResources.ACSIidBoton)
            ' Columns.Add receives the enum as the column name, but every later lookup indexes by
            ' position. This works only because the column is appended at the position equal to
            ' its COLS value, here 0.
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = True
            End With

            .Columns.Add(COLS.ZALROVIO_DIR, My.Resources.StringResources.ACSIdirprio)
            With .Columns(COLS.ZALROVIO_DIR)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 50
                .FillWeight = 50
                .Width = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.PROFILE_ID, My.Resources.StringResources.ZALROVIONetPerfilesColumn)
            With .Columns(COLS.PROFILE_ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .Width = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = False
            End With

            ' INSTALLED is added as an unnamed checkbox column and reached only by position, so it
            ' must be the fourth column added (index 3). It starts hidden, and pShowList keeps it
            ' hidden in every view.
            Dim colChk = New DataGridViewCheckBoxColumn
            colChk.HeaderText = My.Resources.StringResources.ACSIinstalado
            colChk.MinimumWidth = 75
            colChk.Width = 75
            colChk.FillWeight = 75
            colChk.SortMode = DataGridViewColumnSortMode.Automatic
            colChk.CellTemplate = New DataGridViewCheckBoxCell()
            DirectCast(colChk.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            DirectCast(colChk, DataGridViewColumn).Visible = False
            colChk.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns.Add(colChk)

            ' BOARD gets no explicit Width, so its starting share of the grid comes from its
            ' FillWeight of 100 under Fill sizing.
            .Columns.Add(COLS.BOARD, My.Resources.StringResources.Botonera)
            With .Columns(COLS.BOARD)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.DEVICE, My.Resources.StringResources.Equipo)
            With .Columns(COLS.DEVICE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' Rows built with CreateCells take the column's CellTemplate, so every DEVICE cell
                ' starts as a custom combo cell with an empty item list.
                .CellTemplate = New clsCustomComboBoxDGVCell(New String() {}, 0)
            End With

            .Columns.Add(COLS.NAME, My.Resources.StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 150
                .Width = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With

            .Columns.Add(COLS.DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 200
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' MaxInputLength limits typed descriptions to 32 characters; values assigned from code
            ' in pAddZalrovioMicListEntry are not cut to that length.
            DirectCast(.Columns(COLS.DESC), DataGridViewTextBoxColumn).MaxInputLength = 32

            'Otra información general
            Dim colChk1 = New DataGridViewCheckBoxColumn
            colChk1.HeaderText = My.Resources.StringResources.Supervision
            colChk1.MinimumWidth = 75
            colChk1.Width = 75
            colChk1.FillWeight = 75
            colChk1.SortMode = DataGridViewColumnSortMode.Automatic
            colChk1.CellTemplate = New DataGridViewCheckBoxCell()
            DirectCast(colChk1.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            colChk1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns.Add(colChk1)

            ' PA_VOL column, index 9, added by position like the other unnamed columns.
            Dim colNum As New NumericUpDownColumn
            colNum.HeaderText = My.Resources.StringResources.VolumenPA
            colNum.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            colNum.MinimumWidth = 50
            colNum.Width = 85
            colNum.FillWeight = 85
            colNum.SortMode = DataGridViewColumnSortMode.Automatic
            ' The column template is unbounded; the real -100 to +10 dB limits come from the
            ' per-row cells created in pAddZalrovioMicListEntry.
            colNum.CellTemplate = New NumericUpDownCell _
                (Decimal.MinValue, Decimal.MaxValue, 0, 1D, 0D, My.Resources.StringResources.DecibeliosAbr)
            .Columns.Add(colNum)

            ' VA_VOL column, index 10; its template is unbounded like PA_VOL's, and each row gets
            ' its own limited cell.
            Dim colNum1 As New NumericUpDownColumn
            colNum1.HeaderText = My.Resources.StringResources.VolumenVA
            colNum1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            colNum1.MinimumWidth = 50
            colNum1.Width = 85
            colNum1.FillWeight = 85
            colNum1.SortMode = DataGridViewColumnSortMode.Automatic
            colNum1.CellTemplate = New NumericUpDownCell _
                (Decimal.MinValue, Decimal.MaxValue, 0, 1D, 0D, My.Resources.StringResources.DecibeliosAbr)
            .Columns.Add(colNum1)

            'Asignación de los micrófonos/pie a zonas, botones o grupos de botones
            Dim colChk2 = New DataGridViewCheckBoxColumn
            ' ZONEBUTTON checkbox column at index 11, visible only in the Button view.
            colChk2.HeaderText = My.Resources.StringResources.Zona
            colChk2.MinimumWidth = 75
            colChk2.Width = 75
            colChk2.FillWeight = 75
            colChk2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            colChk2.SortMode = DataGridViewColumnSortMode.Automatic
            colChk2.CellTemplate = New DataGridViewCheckBoxCell()
            DirectCast(colChk2.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            .Columns.Add(colChk2)

            ' GROUPBUTTON checkbox column at index 12, visible only in the Button view.
            Dim colChk3 = New DataGridViewCheckBoxColumn
            colChk3.HeaderText = My.Resources.StringResources.GrupoDeZonasCorto
            colChk3.MinimumWidth = 75
            colChk3.Width = 75
            colChk3.FillWeight = 75
            colChk3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            colChk3.SortMode = DataGridViewColumnSortMode.Automatic
            colChk3.CellTemplate = New DataGridViewCheckBoxCell()
            DirectCast(colChk3.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
            .Columns.Add(colChk3)

            ' ZONE_ID is wide and wraps, so long zone or group lists grow the row height under
            ' AllCellsExceptHeaders sizing.
            .Columns.Add(COLS.ZONE_ID, My.Resources.StringResources.ACSIidZonaGrupo)
            With .Columns(COLS.ZONE_ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 300
                .Width = 300
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With

            .Columns.Add(COLS.ZALROVIO_PRIO, My.Resources.StringResources.ACSIprio)
            With .Columns(COLS.ZALROVIO_PRIO)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS.CUSTOM_PRIO, My.Resources.StringResources.ACSIcustomPrio)
            With .Columns(COLS.CUSTOM_PRIO)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With


            'Otra información general
            .Columns.Add(COLS.STATUS, My.Resources.StringResources.Estado)
            With .Columns(COLS.STATUS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.TOKEN, My.Resources.StringResources.Token)
            With .Columns(COLS.TOKEN)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.FW, My.Resources.StringResources.Firmware)
            With .Columns(COLS.FW)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.UPDATE, My.Resources.StringResources.update)
            With .Columns(COLS.UPDATE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Spacer column with an empty header; pShowList shows it in the Button and Profile
            ' views to take up the leftover width.
            .Columns.Add(COLS.FILL, String.Empty)
            .Columns(COLS.FILL).ReadOnly = True
            .Columns(COLS.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            ' Starting direction; pDoSort replaces it with the grid's own SortOrder before each
            ' sort.
            _sortDirection = SortOrder.Ascending
        End With

        With frmListDatagrid.tsToolBar
            btnEditZalrovioConfig = New ToolStripButton() With {
                                .Image = My.Resources.Resources.editIcon,
                                .ImageAlign = ContentAlignment.MiddleLeft,
                                .Text = My.Resources.StringResources.ACSIeditarConfiguracion & My.Resources.StringResources.PuntosSuspensivos,
                                .Font = CustomFont.GetInstance(9.0F, FontStyle.Regular),
                                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                                .Margin = New Padding(0, 0, 1, 0),
                                .AutoSize = True,
                                .Height = 22
                                }
            ' The handler takes no parameters; VB's relaxed delegate conversion still lets it
            ' serve as the Click handler.
            AddHandler btnEditZalrovioConfig.Click, AddressOf hEditZalrovioConfig
            lblZalrovioBusMode = New ToolStripLabel()
            With lblZalrovioBusMode
                .Font = CustomFont.GetInstance(9.0F, FontStyle.Regular)
                .Text = String.Empty
                .TextAlign = ContentAlignment.MiddleCenter
                .Padding = New Padding(0, 4, 8, 0)
            End With
            ' Added after whatever items the template toolbar already holds, so the button and
            ' label appear at its end.
            .Items.AddRange({btnEditZalrovioConfig, lblZalrovioBusMode})
        End With


        ' Routes the template's sort-compare event to pSortCompare so ID and ZALROVIO_DIR sort
        ' numerically; Dispose removes this handler.
        AddHandler frmListDatagrid.evSortCompare, AddressOf pSortCompare

        ' Stays hidden until pShowList runs.
        frmListDatagrid.Hide()
    End Sub

    ''' <summary>
    ''' Destruir forzoso
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Managed cleanup runs only on the first call and only when disposing is True. It unhooks
        ' the sort handler before disposing the grid form so the form no longer refers back to
        ' this object.
        If Not _disposed Then '-> Es la primera vez.
            If disposing Then
                RemoveHandler frmListDatagrid.evSortCompare, AddressOf pSortCompare
                ' Casting through CObj lets the call compile whatever the editor's declared type
                ' is. An editor that is still Nothing or not disposable yields Nothing, and no
                ' call is made.
                Dim editor As IDisposable = TryCast(CObj(frmZalrovioMicsEditor), IDisposable)
                If editor IsNot Nothing Then editor.Dispose()
                frmZalrovioMicsEditor = Nothing
                frmListDatagrid.Dispose()
            End If
        End If
        ' The flag is set even when disposing is False, so a later Dispose(True) skips the managed
        ' cleanup.
        _disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the managed cleanup, then tells the GC not to call a finalizer for this object.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Devuelve true si el formulario del editor se está viendo
    ''' </summary>
    ''' <remarks></remarks>
    Public Function fbEditorIsVisible()
        ' Asks the editor itself; before the first pOpenZalrovioMicsEditor the field is Nothing,
        ' and the answer is False.
        If Not frmZalrovioMicsEditor Is Nothing Then
            Return frmZalrovioMicsEditor.fbEditorIsVisible()
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Indica que la lista necesita ser repintada
    ''' </summary>
    ''' <remarks></remarks>
    Public Function fbNeedDataRefresh() As Boolean
        ' True from construction and after pShowList, pNeedDataRefresh or pRaiseStartRefresh,
        ' until pDataRefreshed consumes it.
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Cuando se ha renovado la lista
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        ' Only the first call after the flag is armed does anything. Later calls return at once
        ' until pNeedDataRefresh, pShowList or pRaiseStartRefresh sets the flag again.
        If _needDataRefresh Then
            _needDataRefresh = False

            ' Nothing and an empty collection both mean that no devices remain, so every row is
            ' cleared.
            If Not idCol Is Nothing Then
                'Limpiamos los que no tienen, si es que tiene
                If idCol.Count > 0 Then
                    ' Walks from the last row to the first, so removing a row never shifts the
                    ' index of a row still to be visited. For example, with rows 0 to 4, removing
                    ' row 3 leaves rows 0 to 2 where they were.
                    For irow = frmListDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        ' Collection.Contains looks up keys, so idCol must be keyed by ID text.
                        ' The cell value goes through CInt first, so a cell holding "05" is looked
                        ' up under the key "5".
                        If Not idCol.Contains( _
                        CInt(frmListDatagrid.dgvShowInfo.Rows(irow).Cells(COLS.ID).Value).ToString) Then
                            frmListDatagrid.dgvShowInfo.Rows.Remove( _
                            frmListDatagrid.dgvShowInfo.Rows(irow))
                        End If
                    Next
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If

            'Evitamos el ordenar por la última pulsada.
            _sortingColumn = Nothing

            ' With _sortingColumn cleared, pDoSort falls back to ZALROVIO_DIR in the Mic view and
            ' to ID otherwise.
            pDoSort()
        End If
    End Sub
    ''' <summary>
    ''' Re-sorts the grid with the remembered or default column. It takes the direction from the
    ''' grid's current SortOrder and treats None as Ascending. Example: on a fresh Mic list with
    ''' SortOrder None and no column set, it sorts ZALROVIO_DIR ascending, and pSortCompare orders
    ''' the values as numbers.
    ''' </summary>
    Private Sub pDoSort()
        ' Nothing happens while a cell is being edited, so the row being edited does not move
        ' under the user.
        If Not frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            _sortDirection = frmListDatagrid.dgvShowInfo.SortOrder
            If _sortingColumn Is Nothing Then
                If _itemTypeToShow = ItemTypeToShow.Mic Then
                    _sortingColumn = frmListDatagrid.dgvShowInfo.Columns(COLS.ZALROVIO_DIR)
                Else
                    _sortingColumn = frmListDatagrid.dgvShowInfo.Columns(COLS.ID)
                End If
            End If
            If _sortDirection = SortOrder.None Then
                _sortDirection = SortOrder.Ascending
            End If
            Dim odir As ComponentModel.ListSortDirection
            If _sortDirection = SortOrder.Descending Then
                odir = ComponentModel.ListSortDirection.Descending
            Else
                odir = ComponentModel.ListSortDirection.Ascending
            End If
            ' If Sort throws, the grid keeps its previous order and the exception is dropped.
            Try
                frmListDatagrid.dgvShowInfo.Sort(_sortingColumn, odir)
            Catch ex As Exception
                'Do nothing, just in case
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Indica que es necesario actualizar la información de la columna
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pNeedDataRefresh()
        ' Arms pDataRefreshed so the next call prunes and sorts again.
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Añade un micrófono a la lista
    ''' </summary>
    ''' <remarks></remarks>
    Public Function pAddZalrovioMicListEntry(
                              ByVal key As String,
                              ByVal id As String,
                              ByVal board As String,
                              ByVal zoneId As String,
                              ByVal name As String, ByVal desc As String, ByVal ACSIdir As String,
                              ByVal ACSIprio As String, ByVal CustomPrio As String,
                              ByVal status As String, ByVal token As String,
                              ByVal fw As String, ByVal update As String, ByVal device As String,
                              ByVal volPA As String, ByVal volVA As String,
                              Optional ByVal present As Boolean = False,
                              Optional ByVal micSuperv As Boolean = False, Optional ByVal btnZone As Boolean = False, Optional ByVal btnGroup As Boolean = False,
                              Optional ByVal installed As Boolean = False, Optional ByVal profileId As String = "") As Integer

        ' Adds a row for an ID or updates the row that already has it, and returns that row's
        ' index. The search is linear over all rows.
        Dim rowItem As DataGridViewRow = Nothing
        Dim isNewItem As Boolean = True

        ' Compares the ID cell with id by value. The first match is updated, so calling again with
        ' the same id never adds a second row.
        For Each rItem As DataGridViewRow In frmListDatagrid.dgvShowInfo.Rows
            If rItem.Cells(COLS.ID).Value = id Then
                rowItem = rItem
                isNewItem = False
                Exit For
            End If
        Next

        ' A new row is built from the grid's column templates, and then the numeric cells are
        ' replaced with bounded ones. ZALROVIO_DIR and ZALROVIO_PRIO accept 1 to 32, CUSTOM_PRIO 0
        ' to 100, and both volumes -100 to +10 dB. Existing rows keep the cells they got when they
        ' were created.
        If isNewItem Then
            'Creamos todas las celdas custom porque sino da problemas
            rowItem = New DataGridViewRow
            rowItem.CreateCells(frmListDatagrid.dgvShowInfo)
            rowItem.Cells(COLS.ZALROVIO_DIR) = New NumericUpDownCell(1D, 32D, 0, 1D, 0D, String.Empty)
            rowItem.Cells(COLS.ZALROVIO_PRIO) = New NumericUpDownCell(1D, 32D, 0, 1D, 0D, String.Empty)
            rowItem.Cells(COLS.CUSTOM_PRIO) = New NumericUpDownCell(0D, 100D, 0, 1D, 0D, String.Empty)
            rowItem.Cells(COLS.PA_VOL) = New NumericUpDownCell(-100D, 10D, 0, 1D, 0D, My.Resources.StringResources.DecibeliosAbr)
            rowItem.Cells(COLS.VA_VOL) = New NumericUpDownCell(-100D, 10D, 0, 1D, 0D, My.Resources.StringResources.DecibeliosAbr)
        End If

        With rowItem
            ' The Tag keeps the caller's key apart from the displayed ID, so both can be read back
            ' from the row.
            .Cells(COLS.ID).Tag = key
            .Cells(COLS.ID).Value = id
            .Cells(COLS.BOARD).Value = board
            .Cells(COLS.ZONE_ID).Value = zoneId
            .Cells(COLS.DEVICE).Value = device
            .Cells(COLS.NAME).Value = name
            .Cells(COLS.DESC).Value = desc
            .Cells(COLS.VA_VOL).Value = volVA
            .Cells(COLS.ZALROVIO_DIR).Value = ACSIdir
            ' The checkbox cells (INSTALLED, SUPERVISION, ZONEBUTTON, GROUPBUTTON) receive
            ' Booleans; the other cells receive the caller's strings as given.
            .Cells(COLS.INSTALLED).Value = installed
            .Cells(COLS.ZALROVIO_PRIO).Value = ACSIprio
            .Cells(COLS.CUSTOM_PRIO).Value = CustomPrio
            .Cells(COLS.STATUS).Value = status
            .Cells(COLS.TOKEN).Value = token
            .Cells(COLS.FW).Value = fw
            .Cells(COLS.UPDATE).Value = update


            .Cells(COLS.SUPERVISION).Value = micSuperv
            .Cells(COLS.ZONEBUTTON).Value = btnZone
            .Cells(COLS.GROUPBUTTON).Value = btnGroup

            .Cells(COLS.FILL).Value = ""

            .Cells(COLS.PROFILE_ID).Value = profileId
            ' Rows whose device is present are drawn in green, all others in black. This is set on
            ' every call, so an updated row can switch colour.
            If present Then
                .DefaultCellStyle.ForeColor = Color.Green
            Else
                .DefaultCellStyle.ForeColor = Color.Black
            End If

            'Controlamos el volumen a salida VA ya que es editable tanto en PA como en VA
            .Cells(COLS.VA_VOL).ReadOnly = Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)

            ' The PA volume is editable only in a NeoPlus project or for the three listed screen
            ' device strings. Otherwise the value is still stored, but the cell is locked and
            ' drawn Transparent so it does not show. FromArgb(255, ...) takes the row's current
            ' colour at full alpha, which makes a reused row's value visible again after an
            ' earlier Transparent pass.
            If General.Sistema.isNeoPlusProject OrElse (device = mdlOEM.STR_SCREEN_SYS_MIC_PA OrElse device = mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS OrElse device = mdlOEM.STR_SCREEN_SYS_NEXO) Then
                .Cells(COLS.PA_VOL).Value = volPA
                .Cells(COLS.PA_VOL).ReadOnly = False
                .Cells(COLS.PA_VOL).Style.ForeColor = Color.FromArgb(255, .DefaultCellStyle.ForeColor)
            Else
                .Cells(COLS.PA_VOL).Value = volPA
                .Cells(COLS.PA_VOL).ReadOnly = True
                .Cells(COLS.PA_VOL).Style.ForeColor = Color.Transparent
            End If

            ' Without the VAS_Conf permission, the whole row is locked for the MIC_E and VAP1FES
            ' device strings, and only the VA volume is locked for other devices.
            If device = mdlOEM.STR_SCREEN_SYS_MIC_E OrElse device = mdlOEM.STR_SCREEN_SYS_VAP1FES Then
                If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then .ReadOnly = True
            Else
                If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then .Cells(COLS.VA_VOL).ReadOnly = True
            End If
            ' Without the DEV_Conf permission, these cells are locked. Nothing in this method sets
            ' them back to False, so an updated row keeps a lock set by an earlier call.
            If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                .Cells(COLS.ZALROVIO_DIR).ReadOnly = True
                .Cells(COLS.SUPERVISION).ReadOnly = True
                .Cells(COLS.CUSTOM_PRIO).ReadOnly = True
                .Cells(COLS.DEVICE).ReadOnly = True
                .Cells(COLS.INSTALLED).ReadOnly = True
            End If

        End With

        ' A new row joins the grid only after all its cells are filled, so it is complete when it
        ' appears.
        If isNewItem Then
            frmListDatagrid.dgvShowInfo.Rows.Add(rowItem)
        End If

        ' For a new row this is its position right after Add; for an existing row it is its
        ' current position, which changes whenever the grid is sorted again.
        Return rowItem.Index

    End Function


    ''' <summary>
    ''' Muestra la lista de micrófonos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pShowList(showMicKey As String, itemType As ItemTypeToShow, isConfig As Boolean, Optional zalrovioModel As ZalrovioModel = ZalrovioModel.All)
        ' Switches the list to a view: it stores the view state, sets up the toolbar and title,
        ' and applies that view's column layout. It then clears the rows, shows the form, arms the
        ' refresh flag and raises the start-refresh for the filling pass.
        Dim tab As clsDoubleBufferedDatagrid = frmListDatagrid.dgvShowInfo
        _showMicKey = showMicKey
        _itemTypeToShow = itemType

        _isConfig = isConfig
        _zalrovioModel = zalrovioModel
        ' The button is enabled only with the DEV_Conf permission, checked again on every call.
        btnEditZalrovioConfig.Enabled = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
        If _isConfig Then
            frmListDatagrid.tsToolBar.Show()
        Else
            frmListDatagrid.tsToolBar.Hide()
        End If

        ' The text is assigned fresh and the ellipsis appended after it, so repeated calls never
        ' stack suffixes.
        If General.Sistema.isNeoPlusProject Then
            btnEditZalrovioConfig.Text = My.Resources.StringResources.ZALROVIONetEditarConfiguracionBusLocalYPerfiles
        Else
            btnEditZalrovioConfig.Text = My.Resources.StringResources.ACSIeditarConfiguracion
        End If
        btnEditZalrovioConfig.Text &= My.Resources.StringResources.PuntosSuspensivos

        ' The title is built in two parts. Example: the Mic view with model MPS and isConfig True
        ' gives the Microfono resource, then " - ", then the Configuracion resource.
        Select Case itemType
            Case ItemTypeToShow.Mic
                If _zalrovioModel = ZalrovioModel.VAP Then
                    frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.MicrofonoVA
                ElseIf _zalrovioModel = ZalrovioModel.MPS Then
                    frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Microfono
                Else
                    frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ACSIdispositivos
                End If
                ' The bus-mode label shows in the Mic and Button views and is hidden in the
                ' Profile view.
                lblZalrovioBusMode.Visible = True
            Case ItemTypeToShow.Button
                frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ACSIdispositivo + " - " + My.Resources.StringResources.Botones
                lblZalrovioBusMode.Visible = True
            Case ItemTypeToShow.Profile
                frmListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.ZALROVIONetPerfilesMic
                lblZalrovioBusMode.Visible = False
        End Select

        If _isConfig Then
            frmListDatagrid.lblTopBarTitle.Text &= " - " + My.Resources.StringResources.Configuracion
        Else
            frmListDatagrid.lblTopBarTitle.Text &= " - " + My.Resources.StringResources.Estado
        End If

        tab.ReadOnly = True

        'Qué columnas se verán o no
        Select Case itemType
            ' In the Mic view, only the device, description, supervision, volumes, ZALROVIO_DIR,
            ' custom priority, status, token, firmware and update columns are visible. Every
            ' column is set read-only here, as it is in the other two views.
            Case ItemTypeToShow.Mic
                tab.Columns(COLS.ID).Visible = False
                tab.Columns(COLS.PROFILE_ID).Visible = False
                tab.Columns(COLS.NAME).Visible = False
                tab.Columns(COLS.DEVICE).Visible = True
                tab.Columns(COLS.BOARD).Visible = False
                tab.Columns(COLS.ZONE_ID).Visible = False
                tab.Columns(COLS.DESC).Visible = True
                tab.Columns(COLS.SUPERVISION).Visible = True
                tab.Columns(COLS.PA_VOL).Visible = True
                tab.Columns(COLS.VA_VOL).Visible = True
                tab.Columns(COLS.ZALROVIO_DIR).Visible = True
                tab.Columns(COLS.INSTALLED).Visible = False
                tab.Columns(COLS.ZALROVIO_PRIO).Visible = False
                tab.Columns(COLS.CUSTOM_PRIO).Visible = True
                tab.Columns(COLS.STATUS).Visible = True
                tab.Columns(COLS.TOKEN).Visible = True
                tab.Columns(COLS.FW).Visible = True
                tab.Columns(COLS.UPDATE).Visible = True
                tab.Columns(COLS.ZONEBUTTON).Visible = False
                tab.Columns(COLS.GROUPBUTTON).Visible = False
                tab.Columns(COLS.FILL).Visible = False

                tab.Columns(COLS.BOARD).ReadOnly = True

                tab.Columns(COLS.ID).ReadOnly = True
                tab.Columns(COLS.PROFILE_ID).ReadOnly = True
                tab.Columns(COLS.ZONE_ID).ReadOnly = True
                tab.Columns(COLS.NAME).ReadOnly = True
                tab.Columns(COLS.DEVICE).ReadOnly = True
                tab.Columns(COLS.DESC).ReadOnly = True
                tab.Columns(COLS.PA_VOL).ReadOnly = True
                tab.Columns(COLS.VA_VOL).ReadOnly = True
                tab.Columns(COLS.ZALROVIO_DIR).ReadOnly = True
                tab.Columns(COLS.INSTALLED).ReadOnly = True
                tab.Columns(COLS.ZALROVIO_PRIO).ReadOnly = True
                tab.Columns(COLS.CUSTOM_PRIO).ReadOnly = True
                tab.Columns(COLS.STATUS).ReadOnly = True
                tab.Columns(COLS.TOKEN).ReadOnly = True
                tab.Columns(COLS.FW).ReadOnly = True
                tab.Columns(COLS.UPDATE).ReadOnly = True
                tab.Columns(COLS.ZONEBUTTON).ReadOnly = True
                tab.Columns(COLS.GROUPBUTTON).ReadOnly = True
                tab.Columns(COLS.FILL).ReadOnly = True

            ' In the Button view, only ID, ZONE_ID, the two button checkboxes and the spacer are
            ' visible.
            Case ItemTypeToShow.Button
                tab.Columns(COLS.ID).Visible = True
                tab.Columns(COLS.PROFILE_ID).Visible = False
                tab.Columns(COLS.NAME).Visible = False
                tab.Columns(COLS.DEVICE).Visible = False
                tab.Columns(COLS.BOARD).Visible = False
                tab.Columns(COLS.ZONE_ID).Visible = True
                tab.Columns(COLS.DESC).Visible = False
                tab.Columns(COLS.SUPERVISION).Visible = False
                tab.Columns(COLS.PA_VOL).Visible = False
                tab.Columns(COLS.VA_VOL).Visible = False
                tab.Columns(COLS.ZALROVIO_DIR).Visible = False
                tab.Columns(COLS.INSTALLED).Visible = False
                tab.Columns(COLS.ZALROVIO_PRIO).Visible = False
                tab.Columns(COLS.CUSTOM_PRIO).Visible = False
                tab.Columns(COLS.STATUS).Visible = False
                tab.Columns(COLS.TOKEN).Visible = False
                tab.Columns(COLS.FW).Visible = False
                tab.Columns(COLS.UPDATE).Visible = False
                tab.Columns(COLS.ZONEBUTTON).Visible = True
                tab.Columns(COLS.GROUPBUTTON).Visible = True
                tab.Columns(COLS.FILL).Visible = True

                'No modificar ninguna celda
                tab.Columns(COLS.ID).ReadOnly = True
                tab.Columns(COLS.PROFILE_ID).ReadOnly = True
                tab.Columns(COLS.BOARD).ReadOnly = True
                tab.Columns(COLS.ZONE_ID).ReadOnly = True
                tab.Columns(COLS.NAME).ReadOnly = True
                tab.Columns(COLS.DEVICE).ReadOnly = True
                tab.Columns(COLS.DESC).ReadOnly = True
                tab.Columns(COLS.PA_VOL).ReadOnly = True
                tab.Columns(COLS.VA_VOL).ReadOnly = True
                tab.Columns(COLS.ZALROVIO_DIR).ReadOnly = True
                tab.Columns(COLS.INSTALLED).ReadOnly = True
                tab.Columns(COLS.ZALROVIO_PRIO).ReadOnly = True
                tab.Columns(COLS.CUSTOM_PRIO).ReadOnly = True
                tab.Columns(COLS.STATUS).ReadOnly = True
                tab.Columns(COLS.TOKEN).ReadOnly = True
                tab.Columns(COLS.FW).ReadOnly = True
                tab.Columns(COLS.UPDATE).ReadOnly = True
                tab.Columns(COLS.ZONEBUTTON).ReadOnly = True
                tab.Columns(COLS.GROUPBUTTON).ReadOnly = True
                tab.Columns(COLS.FILL).ReadOnly = True


            ' In the Profile view, only PROFILE_ID, both volumes, custom priority and the spacer
            ' are visible.
            Case ItemTypeToShow.Profile
                tab.Columns(COLS.ID).Visible = False
                tab.Columns(COLS.PROFILE_ID).Visible = True
                tab.Columns(COLS.NAME).Visible = False
                tab.Columns(COLS.DEVICE).Visible = False
                tab.Columns(COLS.BOARD).Visible = False
                tab.Columns(COLS.ZONE_ID).Visible = False
                tab.Columns(COLS.DESC).Visible = False
                tab.Columns(COLS.SUPERVISION).Visible = False
                tab.Columns(COLS.PA_VOL).Visible = True
                tab.Columns(COLS.VA_VOL).Visible = True
                tab.Columns(COLS.ZALROVIO_DIR).Visible = False
                tab.Columns(COLS.INSTALLED).Visible = False
                tab.Columns(COLS.ZALROVIO_PRIO).Visible = False
                tab.Columns(COLS.CUSTOM_PRIO).Visible = True
                tab.Columns(COLS.STATUS).Visible = False
                tab.Columns(COLS.TOKEN).Visible = False
                tab.Columns(COLS.FW).Visible = False
                tab.Columns(COLS.UPDATE).Visible = False
                tab.Columns(COLS.ZONEBUTTON).Visible = False
                tab.Columns(COLS.GROUPBUTTON).Visible = False
                tab.Columns(COLS.FILL).Visible = True

                tab.Columns(COLS.ID).ReadOnly = True
                tab.Columns(COLS.PROFILE_ID).ReadOnly = True
                tab.Columns(COLS.BOARD).ReadOnly = True
                tab.Columns(COLS.ZONE_ID).ReadOnly = True
                tab.Columns(COLS.NAME).ReadOnly = True
                tab.Columns(COLS.DEVICE).ReadOnly = True
                tab.Columns(COLS.DESC).ReadOnly = True
                tab.Columns(COLS.PA_VOL).ReadOnly = True
                tab.Columns(COLS.VA_VOL).ReadOnly = True
                tab.Columns(COLS.ZALROVIO_DIR).ReadOnly = True
                tab.Columns(COLS.INSTALLED).ReadOnly = True
                tab.Columns(COLS.ZALROVIO_PRIO).ReadOnly = True
                tab.Columns(COLS.CUSTOM_PRIO).ReadOnly = True
                tab.Columns(COLS.STATUS).ReadOnly = True
                tab.Columns(COLS.TOKEN).ReadOnly = True
                tab.Columns(COLS.FW).ReadOnly = True
                tab.Columns(COLS.UPDATE).ReadOnly = True
                tab.Columns(COLS.ZONEBUTTON).ReadOnly = True
                tab.Columns(COLS.GROUPBUTTON).ReadOnly = True
                tab.Columns(COLS.FILL).ReadOnly = True

        End Select

        ' Rows left from the previous view are removed before the form is shown, so the new layout
        ' never shows stale data.
        frmListDatagrid.dgvShowInfo.Rows.Clear()
        frmListDatagrid.Show()
        pNeedDataRefresh()

        frmListDatagrid.dgvShowInfo.ClearSelection()

        ' Passes an empty wait text to clsNEOcGUI's start-refresh.
        pRaiseStartRefresh(String.Empty)
    End Sub
    ''' <summary>
    ''' Actualiza la visualizacion del Bus ZALROVIO que hay configurado
    ''' de momento ZALROVIO NET / ZALROVIO purista
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pUpdateBusModeStatus(acsimode As MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES, zalrovioBusModeIsV1 As Boolean, zalrovioBusModeStatus As String)
        ' The label is always updated. The mode, the V1 flag and the text go on to the editor only
        ' if it has been created.
        Me.lblZalrovioBusMode.Text = zalrovioBusModeStatus
        If Not Me.frmZalrovioMicsEditor Is Nothing Then
            Me.frmZalrovioMicsEditor.pUpdateZalrovioBusMode(acsimode, zalrovioBusModeIsV1, zalrovioBusModeStatus)
        End If
    End Sub

    Public Sub pClearBusModeStatus()
        ' Clears only the label; an open editor keeps the mode it was last sent.
        Me.lblZalrovioBusMode.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Esconde la lista de micrófonos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pHideList()
        ' Hides the form and then raises the stop-refresh through clsNEOcGUI, the counterpart of
        ' the start-refresh raised by pShowList.
        frmListDatagrid.Hide()

        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Borra todas las cabeceras actuales
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pClearList()
        ' Clears the rows through the template, then records the grid's current sort column and
        ' order for the next pDoSort. pDataRefreshed clears the column again right after calling
        ' this, so there pDoSort falls back to the default.
        frmListDatagrid.dgvShowInfoRowsClear()

        'Evitamos el ordenar por la última pulsada.
        _sortingColumn = frmListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmListDatagrid.dgvShowInfo.SortOrder
    End Sub

    ''' <summary>
    ''' Devuelve que se está viendo la lista
    ''' </summary>
    ''' <remarks></remarks>
    Public Function fbIsVisible() As Boolean
        Return frmListDatagrid.Visible
    End Function

    ''' <summary>
    ''' Muestra el micrófono seleccionado
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pOpenZalrovioMicsEditor(tab As clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB, Optional enableConfig As Boolean = True)
        ' Works out which device number the editor should preselect, creates a new editor with the
        ' front controller's configuration, sends it the bus mode and shows it at the requested
        ' tab. The number stays 0 when no device can be determined.
        Dim selectedZalrovioDeviceNumber As Byte = 0
        ' With no specific key, the single selected row's ZALROVIO_DIR is used. An empty value, or
        ' one that is not a byte, gives 0. For example, "12" gives 12, and "300" fails TryParse
        ' and gives 0.
        If _showMicKey = String.Empty Then
            'Buscamos el primer ID seleccionado para pasárselo al mic list en el mismo orden que está
            'en el listado para que cambie a ese mic
            If frmListDatagrid.dgvShowInfo.SelectedRows.Count() = 1 Then
                'Gets the first item on the list...
                If frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ZALROVIO_DIR).Value = String.Empty Then
                    selectedZalrovioDeviceNumber = 0
                ElseIf Byte.TryParse(frmListDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ZALROVIO_DIR).Value, selectedZalrovioDeviceNumber) = False Then
                    selectedZalrovioDeviceNumber = 0
                End If
            End If
        Else
            ' With a specific key, the number is read from the equipment's Address through late
            ' binding. Any failure gives 0, and a device that is not IsZALROVIO leaves 0 as well.
            If General.Sistema.getEquipment(_showMicKey).IsZALROVIO Then
                Dim device As Object = General.Sistema.getEquipment(_showMicKey)
                Try
                    selectedZalrovioDeviceNumber = device.Address
                Catch ex As Exception
                    selectedZalrovioDeviceNumber = 0
                End Try
            End If
        End If

        ' The field is overwritten on every call, so it always refers to the most recently opened
        ' editor. The last argument is True when SysCtrlActive is False.
        frmZalrovioMicsEditor = New clsFormZalrovioMicsEditor(General.Sistema.NEOs(Sys.SYSCTRL_SELECTION.eFront).DLLReference.NeoConfig.zalrovio.devicesV2, General.Sistema.NEOs(Sys.SYSCTRL_SELECTION.eFront).DLLReference.NeoConfig.zalrovio.busConfiguredMode, General.Sistema.NEOs(Sys.SYSCTRL_SELECTION.eFront).DLLReference.NeoConfig.zalrovio.discoverEnabled, General.Sistema.NEOs(Sys.SYSCTRL_SELECTION.eFront).DLLReference.NeoConfig.acsinetConfig, selectedZalrovioDeviceNumber, General.Sistema.isNeoPlusProject(), General.Sistema.SysStatus.SysCtrlActive = False)

        ' In VB, And binds tighter than Or, so the flag is busConfiguredMode = 1 Or
        ' (busRuntimeMode = 1 And WorkMode = WEB). Example: configured 0, runtime 1, work mode not
        ' WEB gives False; configured 1 gives True whatever the other values are.
        frmZalrovioMicsEditor.pUpdateZalrovioBusMode(General.Sistema.NEOs(Sys.SYSCTRL_SELECTION.eFront).DLLReference.NeoConfig.zalrovio.busConfiguredMode, ((General.Sistema.NEOs(Sys.SYSCTRL_SELECTION.eFront).DLLReference.NeoConfig.zalrovio.busConfiguredMode = 1) Or (General.Sistema.NEOs(Sys.SYSCTRL_SELECTION.eFront).DLLReference.NeoConfig.zalrovio.busRuntimeMode = 1) And (General.Sistema.WorkMode = Sys.WorkingMode.WEB)), Me.lblZalrovioBusMode.Text)

        ' Opens the editor at the tab chosen by the caller; hEditZalrovioConfig picks it from the
        ' current view.
        frmZalrovioMicsEditor.pShow(tab)
    End Sub

    Public Sub pCloseZalrovioMicsEditor()
        ' Only valid after pOpenZalrovioMicsEditor has created the editor; before that the field is
        ' Nothing.
        frmZalrovioMicsEditor.pWindowClose()
    End Sub

    ''' <summary>
    ''' Devuelve si el datagrid está en modo edición o no
    ''' </summary>
    ''' <remarks></remarks>
    Public Function fbIsInEditMode() As Boolean
        Return frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Devuelve el equipo del mic a mostrar si es VAP1FE/MIC_PA
    ''' </summary>
    ''' <remarks></remarks>
    Public Function fsWhichMic() As String
        ' Empty when the list shows all devices; otherwise the key stored by pShowList.
        Return _showMicKey
    End Function

    ''' <summary>
    ''' Devuelve el tipo de item que se está mostrando
    ''' </summary>
    ''' <remarks></remarks>
    Public Function fbItemShowed() As ItemTypeToShow
        Return _itemTypeToShow
    End Function

    ''' <summary>
    ''' Devuelve el modelo de ZALROVIO que se está mostrando
    ''' </summary>
    ''' <remarks></remarks>
    Public Function fiModelShowed() As ZalrovioModel
        Return _zalrovioModel
    End Function

    ''' <summary>
    ''' Arms the refresh flag before notifying clsNEOcGUI, so the next pDataRefreshed after this
    ''' start prunes and sorts.
    ''' </summary>
    Private Sub pRaiseStartRefresh(waitTxt As String)
        _needDataRefresh = True
        clsNEOcGUI.raiseZalrovioDevsStartRefresh(waitTxt)
    End Sub
    Private Sub pRaiseStopRefresh()
        ' Only forwards to clsNEOcGUI; it leaves the refresh flag as it is.
        clsNEOcGUI.raiseZalrovioDevsStopRefresh()
    End Sub

#Region "Rows actions"

    ''' <summary>
    ''' Se trata de una fila tipo ADD o DEL
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub pAddRowAdd()

    End Sub

#End Region

#Region "Events functions"

    ''' <summary>
    ''' Lanza el evento para editar una celda
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)

        ' A RowIndex of -1 is the header row, so header clicks never start an edit;
        ' BeginEdit(True) selects the cell's whole content.
        If e.RowIndex <> -1 Then
            frmListDatagrid.dgvShowInfo.BeginEdit(True)
        End If

    End Sub

    ''' <summary>
    ''' Compara dos columnas de valor numéricas para el ordenador de la columna
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pSortCompare(sender As Object, ByVal e As DataGridViewSortCompareEventArgs)

        'Cuando se ordena, es una masa negra FE... Así que la comparación hay que hacerla a mano
        If e.Column.Index = COLS.ID Or e.Column.Index = COLS.ZALROVIO_DIR Then
            'Si se ordena por Zone id y el ZALROVIO dir, ordenar por orden numérico
            Dim val1 As Integer
            ' Only ID and ZALROVIO_DIR are compared here; other columns keep the grid's default
            ' comparison because Handled stays False. Values are read as integers, and anything
            ' not numeric, an empty cell included, counts as Integer.MaxValue and goes last in
            ' ascending order. Example: "2", "10" and "" sort as 2, 10, "" rather than the text
            ' order "", "10", "2".
            If IsNumeric(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value) Then
                val1 = CInt(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value)
            Else
                val1 = Integer.MaxValue
            End If
            Dim val2 As Integer
            If IsNumeric(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value) Then
                val2 = CInt(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value)
            Else
                val2 = Integer.MaxValue
            End If

            ' The sign follows the usual comparer rule: 1 puts the first row after the second, -1
            ' before it, and 0 treats them as equal.
            If val1 > val2 Then
                e.SortResult = 1
            ElseIf val2 > val1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' The Mic view opens the editor on the local-bus tab, and the Button and Profile views open it
    ''' on the profiles tab.
    ''' </summary>
    Private Sub hEditZalrovioConfig()
        If _itemTypeToShow = ItemTypeToShow.Mic Then
            pOpenZalrovioMicsEditor(clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB.ZALROVIO_LOCAL_BUS)
        ElseIf _itemTypeToShow = ItemTypeToShow.Button OrElse _itemTypeToShow = ItemTypeToShow.Profile Then
            pOpenZalrovioMicsEditor(clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB.ACSINET_PROFILES)
        End If
    End Sub
#End Region

End Class

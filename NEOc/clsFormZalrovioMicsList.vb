' Builds an embedded grid that lists mic, button or profile items of the device bus, and opens the
' device editor form from its toolbar. The constructor creates the hosted form once, adding every
' column at the index its COLS value names. pShowList then chooses the visible columns, the title
' and the toolbar for the item type, clears the rows and raises the start-refresh notification.
' Rows are added or updated through pAddZalrovioMicListEntry, and a single pDataRefreshed call
' with the IDs still present removes stale rows and re-sorts. pHideList raises the stop
' notification, and Dispose detaches the sort handler and disposes the editor and the hosted form.
Option Explicit On
Imports System.ComponentModel
Imports MELDAREL.Device.NEO240EN
Imports NEOc.My.Resources

''' <summary>
''' Owns the hosted grid form and the last editor it created, and disposes both when it is disposed.
''' </summary>
Public Class clsFormZalrovioMicsList
    Implements IDisposable

#Region "Declarations"

    ''' <summary>
    ''' Hosted form that holds the grid, the top bar title and the toolbar. It is created in the
    ''' constructor and is used embedded, not as a separate window.
    ''' </summary>
    Public WithEvents frmListDatagrid As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Nothing until pOpenZalrovioMicsEditor first runs. Each later call replaces it with a new
    ''' editor.
    ''' </summary>
    Friend frmZalrovioMicsEditor As clsFormZalrovioMicsEditor = Nothing

#Region "Enums"

    ''' <summary>
    ''' The item type picks the visible columns and title in pShowList, the default sort column in
    ''' pDoSort and the editor tab in hEditZalrovioConfig.
    ''' </summary>
    Enum ItemTypeToShow
        Mic
        Button
        Profile
    End Enum

    'MIC DGV
    Enum MicStatus
        Quiescence
        Emergency
        Fault
        Missing
        TypeConflict
        NotLinked
        NoController
    End Enum

    ''' <summary>
    ''' Each value is the index of its grid column. The constructor adds the columns in exactly this
    ''' order, and every Columns(COLS.x) and Cells(COLS.x) lookup relies on that. Inserting a column
    ''' elsewhere, or reordering the Add calls, shifts every later index.
    ''' </summary>
    Enum COLS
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

    Enum MicToken
        Free = 0
        Talk = 1
        Busy = 2
    End Enum

    ''' <summary>
    ''' In this class the model only chooses the title of a mic list (VAP, MPS or all devices).
    ''' fiModelShowed reports it back.
    ''' </summary>
    Enum ZalrovioModel

        All = 0
        MPS = 1
        VAP = 2
        ' Bus models that hGui_ZalrovioDevAdd can add besides the two shown as list filters. A device
        ' table's type is cast to this enum, so the values are the table's codes (mdlMain.pCheckZALROVIO).
        MPSplus = 7
        v1fes = 6
    End Enum

#End Region

#Region "Properties"
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts True so that the first pDataRefreshed call prunes and sorts. pDataRefreshed clears
    ''' it; pNeedDataRefresh, pShowList and pRaiseStartRefresh set it again.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    Private _oldCellVal As Object = Nothing
    ''' <summary>
    ''' Column used by pDoSort. Nothing means pDoSort picks the default for the current item type.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    ''' <summary>
    ''' Holds a SortOrder value. pDoSort reads it fresh from the grid before each sort.
    ''' </summary>
    Private _sortDirection As Object
    Private ACTION_ADD As String = StringResources.Añadir
    Private ACTION_DELETE As String = StringResources.Eliminar
    Private ACTION_ZONEEDIT As String = StringResources.EditarZonas
    ''' <summary>
    ''' Key of the one device the list was opened for, or empty when the list shows every device.
    ''' pOpenZalrovioMicsEditor uses this to choose how it finds the address to preselect.
    ''' </summary>
    Private _showMicKey As String = String.Empty
    Private _itemTypeToShow As ItemTypeToShow = ItemTypeToShow.Mic
    Private _zalrovioModel As ZalrovioModel = ZalrovioModel.All
    ''' <summary>
    ''' Set by pShowList. When it is True the toolbar is shown and the title ends with the
    ''' configuration suffix; otherwise the toolbar is hidden and the title ends with the status
    ''' suffix.
    ''' </summary>
    Private _isConfig As Boolean = False

#Region "TOOLBAR"

    Private btnEditZalrovioConfig As ToolStripButton
    Private lblZalrovioBusMode As ToolStripLabel

#End Region

#End Region

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds the hosted form, adds all columns in COLS order and adds the edit button and bus mode
    ''' label to the toolbar. The form is then hidden until pShowList shows it.
    ''' </summary>
    Sub New()

        '''FORM
        frmListDatagrid = New clsFrmDatagridTemplate
        ' TopLevel False lets the form be placed inside another control, where Dock Fill makes it
        ' take the whole area.
        With frmListDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Show()
            .lblTopBarTitle.Text = String.Empty
            .pnlTopBar.Height = 25
        End With

        '''DATA GRIDVIEW
        With frmListDatagrid.dgvShowInfo
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            ' Starts read-only. pShowList sets the grid and every column read-only again each time
            ' a list is shown.
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            ' In Fill mode each visible column's share of the width is its FillWeight over the sum
            ' of the visible weights, with MinimumWidth as a floor. For example, DESC at 300 gets
            ' twice the width of NAME at 150 while both are above their minimums.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Columns.Add appends, so this first column ends up at index 0, which is COLS.ID. Each
            ' later Add must keep the running count equal to its COLS value.
            .Columns.Add(COLS.ID, StringResources.ACSIidBoton)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = True
            End With

            .Columns.Add(COLS.ZALROVIO_DIR, StringResources.ACSIdirprio)
            With .Columns(COLS.ZALROVIO_DIR)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 50
                .FillWeight = 50
                .Width = 50
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.PROFILE_ID, StringResources.ZALROVIONetPerfilesColumn)
            With .Columns(COLS.PROFILE_ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .Width = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
                .Visible = False
            End With

            ' Added as the fourth column, so it sits at index 3, COLS.INSTALLED, even though no
            ' COLS value is passed to it.
            Dim installed As New DataGridViewCheckBoxColumn
            With installed
                .HeaderText = StringResources.ACSIinstalado
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
            End With
            With installed
                ' CellTemplate is typed as the base cell class, so the cast is needed to reach
                ' FlatStyle. The same shared style is used for all four checkbox columns.
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            With installed
                .Visible = False
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End With
            .Columns.Add(installed)

            .Columns.Add(COLS.BOARD, StringResources.Botonera)
            With .Columns(COLS.BOARD)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.DEVICE, StringResources.Equipo)
            With .Columns(COLS.DEVICE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' The combo cell template starts with an empty item list.
                .CellTemplate = New clsCustomComboBoxDGVCell(New String() {}, 0)
            End With
            .Columns.Add(COLS.NAME, StringResources.Nombre)
            With .Columns(COLS.NAME)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 150
                .Width = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            .Columns.Add(COLS.DESC, StringResources.Descripcion)
            With .Columns(COLS.DESC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 200
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' MaxInputLength only limits typed text. Values written to the cell in code are
                ' not cut to 32 characters.
                CType(.CellTemplate, DataGridViewTextBoxCell).MaxInputLength = 32
            End With

            ' Added as the ninth column, at index 8, COLS.SUPERVISION.
            Dim supervision As New DataGridViewCheckBoxColumn
            With supervision
                .HeaderText = StringResources.Supervision
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
            End With
            With supervision
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            With supervision
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End With
            .Columns.Add(supervision)

            ' PA and VA volume columns sit at indexes 9 and 10, COLS.PA_VOL and COLS.VA_VOL, and
            ' show the decibel abbreviation with their values.
            Dim VolPA As New NumericUpDownColumn()
            With VolPA
                .HeaderText = StringResources.VolumenPA
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 50
                .Width = 85
                .FillWeight = 85
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' PA and VA volume column templates take their limits from clsPiLimits. Rows
                ' built by pAddZalrovioMicListEntry replace these cells with their own ranges.
                .CellTemplate = New NumericUpDownCell(clsPiLimits.anEQ_MIC_VPA_MIN, clsPiLimits.anEQ_MIC_VPA_MAX, 0, 1, 0, StringResources.DecibeliosAbr)
            End With
            .Columns.Add(VolPA)

            Dim VolVA As New NumericUpDownColumn()
            With VolVA
                .HeaderText = StringResources.VolumenVA
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 50
                .Width = 85
                .FillWeight = 85
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New NumericUpDownCell(clsPiLimits.anEQ_MIC_VAV_MIN, clsPiLimits.anEQ_MIC_VAV_MAX, 0, 1, 0, StringResources.DecibeliosAbr)
            End With
            .Columns.Add(VolVA)

            ' This column lands at index 11, COLS.ZONEBUTTON, and the next checkbox column lands
            ' at index 12, COLS.GROUPBUTTON.
            Dim zones As New DataGridViewCheckBoxColumn
            With zones
                .HeaderText = StringResources.Zona
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
            End With
            With zones
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(zones)

            'ZONEBUTTON_GROUPBUTTON
            Dim zoneGroupButtons As New DataGridViewCheckBoxColumn()
            With zoneGroupButtons
                .HeaderText = StringResources.GrupoDeZonasCorto
                .MinimumWidth = 75
                .Width = 75
                .FillWeight = 75
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .SortMode = DataGridViewColumnSortMode.Automatic
                .CellTemplate = New DataGridViewCheckBoxCell
            End With
            With zoneGroupButtons
                CType(.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            End With
            .Columns.Add(zoneGroupButtons)

            .Columns.Add(COLS.ZONE_ID, StringResources.ACSIidZonaGrupo)
            With .Columns(COLS.ZONE_ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 300
                .Width = 300
                .FillWeight = 300
                .SortMode = DataGridViewColumnSortMode.Automatic
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            .Columns.Add(COLS.ZALROVIO_PRIO, StringResources.ACSIprio)
            With .Columns(COLS.ZALROVIO_PRIO)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS.CUSTOM_PRIO, StringResources.ACSIcustomPrio)
            With .Columns(COLS.CUSTOM_PRIO)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.STATUS, StringResources.Estado)
            With .Columns(COLS.STATUS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            .Columns.Add(COLS.TOKEN, StringResources.Token)
            With .Columns(COLS.TOKEN)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.FW, StringResources.Firmware)
            With .Columns(COLS.FW)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(COLS.UPDATE, StringResources.update)
            With .Columns(COLS.UPDATE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .MinimumWidth = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Last column, with an empty header. Its cells are always set to an empty string.
            ' pShowList shows it only for button and profile lists.
            .Columns.Add(COLS.FILL, String.Empty)
            .Columns(COLS.FILL).ReadOnly = True
            .Columns(COLS.FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            ' Initial direction. pDoSort replaces it with the grid's own SortOrder before every
            ' sort.
            Me._sortDirection = SortOrder.Ascending
        End With

        ' The edit button and the bus mode label are appended to the hosted form's toolbar.
        ' pShowList shows or hides that toolbar and updates the button text.
        Dim toolStripActions As ToolStrip = frmListDatagrid.tsToolBar

        'EDIT BUTTON
        btnEditZalrovioConfig = New ToolStripButton With {
            .Image = My.Resources.Resources.editIcon,
            .ImageAlign = ContentAlignment.MiddleLeft,
            .Text = StringResources.ACSIeditarConfiguracion & StringResources.PuntosSuspensivos,
            .Font = CustomFont.GetInstance(),
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
            .Margin = New Padding(0, 0, 1, 0),
            .AutoSize = True,
            .Height = 22
        }
        ' The click opens the device editor on a tab chosen from the current item type.
        AddHandler btnEditZalrovioConfig.Click, AddressOf hEditZalrovioConfig

        ' Bus mode text, written by pUpdateBusModeStatus and emptied by pClearBusModeStatus. It is
        ' also passed to each new editor as its status text.
        lblZalrovioBusMode = New ToolStripLabel
        With lblZalrovioBusMode
            .Font = CustomFont.GetInstance()
            .Text = String.Empty
            .TextAlign = ContentAlignment.MiddleCenter
            .Padding = New Padding(0, 4, 8, 0)
        End With

        toolStripActions.Items.AddRange(New ToolStripItem() {btnEditZalrovioConfig, lblZalrovioBusMode})

        ' Numeric ordering for the ID and address columns is done in pSortCompare through the
        ' hosted form's sort-compare event.
        AddHandler frmListDatagrid.evSortCompare, AddressOf pSortCompare

        ' The form is shown above only so it can be set up, and stays hidden until pShowList.
        frmListDatagrid.Hide()
    End Sub

#End Region

#Region "Dispose"
    ''' <summary>
    ''' Only the first call with disposing True detaches the sort handler and disposes the editor
    ''' and the hosted form. Any later call finds _disposed set and does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                RemoveHandler frmListDatagrid.evSortCompare, AddressOf pSortCompare
                If Me.frmZalrovioMicsEditor IsNot Nothing Then Me.frmZalrovioMicsEditor.Dispose()
                Me.frmZalrovioMicsEditor = Nothing
                frmListDatagrid.Dispose()
            End If
        End If
        ' The flag is also set when disposing is False, so a later Dispose(True) does not release
        ' the managed objects.
        Me._disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Reports the editor's visibility, or False while no editor has been opened yet.
    ''' </summary>
    Function fbEditorIsVisible()
        If Me.frmZalrovioMicsEditor IsNot Nothing Then
            Return Me.frmZalrovioMicsEditor.fbEditorIsVisible()
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True while a pDataRefreshed call is still pending for the list that is shown.
    ''' </summary>
    Function fbNeedDataRefresh() As Boolean

        Return Me._needDataRefresh
    End Function

    ''' <summary>
    ''' Acts only once per armed refresh. idCol must be a Collection keyed by item ID text. Rows
    ''' whose ID is not a key are removed, an empty or Nothing collection clears every row, and the
    ''' list is then re-sorted with the default column.
    ''' </summary>
    Sub pDataRefreshed(ByVal idCol As Collection)

        If Me._needDataRefresh Then

            'if the collection is full, delete the mic from the list if does not exist
            'if is empty, delete the list
            Me._needDataRefresh = False

            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    ' Walks from the last row to the first, so removing a row does not shift the
                    ' indexes still to be visited.
                    For tmpIndex As Integer = frmListDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        ' The ID cell is turned into an integer and back into text before the key
                        ' lookup. For example, with rows whose IDs are 1, 2 and 5 and keys "1" and
                        ' "5", only the row with ID 2 is removed.
                        If idCol.Contains(CInt(Me.frmListDatagrid.dgvShowInfo.Rows().Item(tmpIndex).Cells(COLS.ID).Value).ToString()) = False Then
                            Me.frmListDatagrid.dgvShowInfo.Rows.Remove(Me.frmListDatagrid.dgvShowInfo.Rows().Item(tmpIndex))
                        End If
                    Next
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If

            ' Clearing the column makes pDoSort fall back to its default: ZALROVIO_DIR for mics,
            ' ID for buttons and profiles. The direction is still read from the grid, so a
            ' descending sort stays descending.
            Me._sortingColumn = Nothing
            Me.pDoSort()
        End If
    End Sub

    ''' <summary>
    ''' Sorts by the stored column, or by the default column for the item type when none is stored.
    ''' The direction comes from the grid's current SortOrder, and None counts as ascending.
    ''' </summary>
    Private Sub pDoSort()

        ' Skipped while a cell is being edited, so rows do not reorder under the edit. The stored
        ' column is kept for the next call.
        If Not frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            Me._sortDirection = frmListDatagrid.dgvShowInfo.SortOrder
            If Me._sortingColumn Is Nothing Then
                If _itemTypeToShow = ItemTypeToShow.Mic Then
                    Me._sortingColumn = frmListDatagrid.dgvShowInfo.Columns(COLS.ZALROVIO_DIR)
                Else
                    Me._sortingColumn = frmListDatagrid.dgvShowInfo.Columns(COLS.ID)
                End If
            End If

            If Me._sortDirection = SortOrder.None Then
                Me._sortDirection = SortOrder.Ascending
            End If

            Dim newDirection As ListSortDirection = If(Me._sortDirection = SortOrder.Descending, ListSortDirection.Descending, ListSortDirection.Ascending)
            ' Any exception from Sort is ignored, and the rows keep their current order.
            Try
                Me.frmListDatagrid.dgvShowInfo.Sort(Me._sortingColumn, newDirection)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Arms the next pDataRefreshed call so that it prunes and sorts again.
    ''' </summary>
    Sub pNeedDataRefresh()

        Me._needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Finds the row whose ID cell equals id and updates it in place, or builds and appends a new
    ''' row when none matches. Returns the row's index in the grid. Cell read-only flags follow the
    ''' current profile's VAS_Conf and DEV_Conf permissions, and the device string decides whether
    ''' PA volume can be edited.
    ''' </summary>
    Function pAddZalrovioMicListEntry(ByVal key As String, ByVal id As String, ByVal board As String, ByVal zoneId As String, ByVal name As String, ByVal desc As String, ByVal ACSIdir As String, ByVal ACSIprio As String, ByVal CustomPrio As String, ByVal status As String, ByVal token As String, ByVal fw As String, ByVal update As String, ByVal device As String, ByVal volPA As String, ByVal volVA As String, Optional ByVal present As Boolean = False, Optional ByVal micSuperv As Boolean = False, Optional ByVal btnZone As Boolean = False, Optional ByVal btnGroup As Boolean = False, Optional ByVal installed As Boolean = False, Optional ByVal profileId As String = "") As Integer

        Dim dgvMicRow As DataGridViewRow = Nothing
        Dim isNew As Boolean = True
        ' Linear search on the ID cell value. Duplicate IDs are never added by this method,
        ' because a match is always updated instead.
        For Each dgvRow As DataGridViewRow In Me.frmListDatagrid.dgvShowInfo.Rows
            If dgvRow.Cells(COLS.ID).Value = id Then
                dgvMicRow = dgvRow
                isNew = False
                Exit For
            End If
        Next

        ' Only new rows get their own numeric cells. Existing rows keep the cells they were given,
        ' so a second call with the same id only changes values and styles.
        If isNew Then
            'el mic no estaba en el datagrid
            dgvMicRow = New DataGridViewRow()
            ' CreateCells gives the row one cell per grid column, copied from each column's
            ' template. The lines below then replace five of them.
            dgvMicRow.CreateCells(Me.frmListDatagrid.dgvShowInfo)

            'INIT CUSTOM CELLS

            '   ZALROVIO DIR CELL
            dgvMicRow.Cells(COLS.ZALROVIO_DIR) = New NumericUpDownCell(1, 32, 0, 1, 0)

            '   ZALROVIO_PRIO CELL
            dgvMicRow.Cells(COLS.ZALROVIO_PRIO) = New NumericUpDownCell(1, 32, 0, 1, 0)

            ' CUSTOM PRIORITY CELL 
            dgvMicRow.Cells(COLS.CUSTOM_PRIO) = New NumericUpDownCell(0, 100, 0, 1, 0)

            ' PA VOLUME
            dgvMicRow.Cells(COLS.PA_VOL) = New NumericUpDownCell(-100, 10, 0, 1, 0, StringResources.DecibeliosAbr)

            ' VA VOLUME
            dgvMicRow.Cells(COLS.VA_VOL) = New NumericUpDownCell(-100, 10, 0, 1, 0, StringResources.DecibeliosAbr)

        End If

        With dgvMicRow

            ' The device key is kept in the ID cell's Tag, while the ID text is what shows and
            ' what matching, pruning and sorting use.
            .Cells(COLS.ID).Tag = key
            .Cells(COLS.ID).Value = id
            .Cells(COLS.BOARD).Value = board
            .Cells(COLS.ZONE_ID).Value = zoneId
            .Cells(COLS.DEVICE).Value = device
            .Cells(COLS.NAME).Value = name
            .Cells(COLS.DESC).Value = desc
            .Cells(COLS.VA_VOL).Value = volVA
            .Cells(COLS.ZALROVIO_DIR).Value = ACSIdir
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
            .Cells(COLS.FILL).Value = String.Empty
            .Cells(COLS.PROFILE_ID).Value = profileId

            ' Green text marks a present device and black an absent one. PA volume text derives
            ' its color from this row color below.
            If present Then
                .DefaultCellStyle.ForeColor = Color.Green
            Else
                .DefaultCellStyle.ForeColor = Color.Black
            End If

            'PERMISSIONS
            .Cells(COLS.VA_VOL).ReadOnly = (Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf))

            ' PA volume is editable and visible only in NeoPlus projects or for the three named PA
            ' and NEXO device strings. For any other device the value is still stored but drawn in
            ' transparent text and left read-only.
            If General.Sistema.isNeoPlusProject OrElse device = mdlOEM.STR_SCREEN_SYS_MIC_PA OrElse device = mdlOEM.STR_SCREEN_SYS_MIC_PA_PLUS OrElse device = mdlOEM.STR_SCREEN_SYS_NEXO Then
                .Cells(COLS.PA_VOL).Value = volPA
                .Cells(COLS.PA_VOL).ReadOnly = False
                ' Takes the row color at full opacity. This restores visible text on a reused row
                ' whose PA cell was made transparent by an earlier call.
                .Cells(COLS.PA_VOL).Style.ForeColor = Color.FromArgb(255, .DefaultCellStyle.ForeColor)
            Else
                .Cells(COLS.PA_VOL).Value = volPA
                .Cells(COLS.PA_VOL).ReadOnly = True
                .Cells(COLS.PA_VOL).Style.ForeColor = Color.Transparent
            End If

            ' For these two device strings a profile without VAS_Conf makes the whole row
            ' read-only. For any other device the same lack only locks the VA volume cell.
            If device = mdlOEM.STR_SCREEN_SYS_MIC_E OrElse device = mdlOEM.STR_SCREEN_SYS_VAP1FES Then
                If Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                    .ReadOnly = True
                End If
            Else
                If Not (clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)) Then
                    .Cells(COLS.VA_VOL).ReadOnly = True
                End If
            End If

            ' Without DEV_Conf the address, supervision, custom priority, device and installed
            ' cells are locked.
            If Not (clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)) Then
                .Cells(COLS.ZALROVIO_DIR).ReadOnly = True
                .Cells(COLS.SUPERVISION).ReadOnly = True
                .Cells(COLS.CUSTOM_PRIO).ReadOnly = True
                .Cells(COLS.DEVICE).ReadOnly = True
                .Cells(COLS.INSTALLED).ReadOnly = True
            End If
        End With
        ' A new row joins the grid only after all of its cells are filled, so its Index is valid
        ' for the return below.
        If isNew Then
            Me.frmListDatagrid.dgvShowInfo.Rows.Add(dgvMicRow)
        End If
        Return dgvMicRow.Index

    End Function

    ''' <summary>
    ''' Stores what is shown and prepares the toolbar, title and columns for it. It then empties the
    ''' grid, shows the form, arms the refresh and raises the start notification, so that rows
    ''' arrive through pAddZalrovioMicListEntry and pDataRefreshed.
    ''' </summary>
    Sub pShowList(showMicKey As String, itemType As ItemTypeToShow, isConfig As Boolean, Optional zalrovioModel As ZalrovioModel = ZalrovioModel.All)

        Dim dgv As clsDoubleBufferedDatagrid = Me.frmListDatagrid.dgvShowInfo

        Me._showMicKey = showMicKey
        Me._itemTypeToShow = itemType
        Me._isConfig = isConfig
        Me._zalrovioModel = zalrovioModel

        ' The edit button is enabled only for profiles with DEV_Conf, and it can only be reached
        ' when the toolbar is visible in config mode.
        btnEditZalrovioConfig.Enabled = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf)
        If _isConfig Then
            frmListDatagrid.tsToolBar.Show()
        Else
            frmListDatagrid.tsToolBar.Hide()
        End If
        If General.Sistema.isNeoPlusProject Then
            btnEditZalrovioConfig.Text = StringResources.ZALROVIONetEditarConfiguracionBusLocalYPerfiles
        Else
            btnEditZalrovioConfig.Text = StringResources.ACSIeditarConfiguracion
        End If

        btnEditZalrovioConfig.Text += StringResources.PuntosSuspensivos

        ' Mic titles depend on the model: VAP, MPS, or the generic device title for All and the
        ' other models. Profile lists hide the bus mode label.
        Select Case itemType
            Case ItemTypeToShow.Mic
                If _zalrovioModel = ZalrovioModel.VAP Then
                    frmListDatagrid.lblTopBarTitle.Text = StringResources.MicrofonoVA
                ElseIf _zalrovioModel = ZalrovioModel.MPS Then
                    frmListDatagrid.lblTopBarTitle.Text = StringResources.Microfono
                Else
                    frmListDatagrid.lblTopBarTitle.Text = StringResources.ACSIdispositivos
                End If

                lblZalrovioBusMode.Visible = True
            Case ItemTypeToShow.Button
                frmListDatagrid.lblTopBarTitle.Text = StringResources.ACSIdispositivo & " - " & StringResources.Botones
                lblZalrovioBusMode.Visible = True
            Case ItemTypeToShow.Profile
                frmListDatagrid.lblTopBarTitle.Text = StringResources.ZALROVIONetPerfilesMic
                lblZalrovioBusMode.Visible = False
        End Select

        ' For example, a button list in config mode is titled with the device and buttons text
        ' followed by " - " and the configuration text.
        If Me._isConfig Then
            Me.frmListDatagrid.lblTopBarTitle.Text &= " - " & StringResources.Configuracion

        Else
            Me.frmListDatagrid.lblTopBarTitle.Text &= " - " & StringResources.Estado

        End If

        ' The grid and every column are read-only in all three cases, so changes are made through
        ' the editor opened from the toolbar.
        dgv.ReadOnly = True
        Select Case itemType
            ' Mic lists show device, description, supervision, both volumes, address, custom
            ' priority, status, token, firmware and update.
            Case ItemTypeToShow.Mic
                dgv.Columns(COLS.ID).Visible = False
                dgv.Columns(COLS.PROFILE_ID).Visible = False
                dgv.Columns(COLS.NAME).Visible = False
                dgv.Columns(COLS.DEVICE).Visible = True
                dgv.Columns(COLS.BOARD).Visible = False
                dgv.Columns(COLS.ZONE_ID).Visible = False
                dgv.Columns(COLS.DESC).Visible = True
                dgv.Columns(COLS.SUPERVISION).Visible = True
                dgv.Columns(COLS.PA_VOL).Visible = True
                dgv.Columns(COLS.VA_VOL).Visible = True
                dgv.Columns(COLS.ZALROVIO_DIR).Visible = True
                dgv.Columns(COLS.INSTALLED).Visible = False
                dgv.Columns(COLS.ZALROVIO_PRIO).Visible = False
                dgv.Columns(COLS.CUSTOM_PRIO).Visible = True
                dgv.Columns(COLS.STATUS).Visible = True
                dgv.Columns(COLS.TOKEN).Visible = True
                dgv.Columns(COLS.FW).Visible = True
                dgv.Columns(COLS.UPDATE).Visible = True
                dgv.Columns(COLS.ZONEBUTTON).Visible = False
                dgv.Columns(COLS.GROUPBUTTON).Visible = False
                dgv.Columns(COLS.FILL).Visible = False
                dgv.Columns(COLS.BOARD).ReadOnly = True
                dgv.Columns(COLS.ID).ReadOnly = True
                dgv.Columns(COLS.PROFILE_ID).ReadOnly = True
                dgv.Columns(COLS.ZONE_ID).ReadOnly = True
                dgv.Columns(COLS.NAME).ReadOnly = True
                dgv.Columns(COLS.DEVICE).ReadOnly = True
                dgv.Columns(COLS.DESC).ReadOnly = True
                dgv.Columns(COLS.PA_VOL).ReadOnly = True
                dgv.Columns(COLS.VA_VOL).ReadOnly = True
                dgv.Columns(COLS.ZALROVIO_DIR).ReadOnly = True
                dgv.Columns(COLS.INSTALLED).ReadOnly = True
                dgv.Columns(COLS.ZALROVIO_PRIO).ReadOnly = True
                dgv.Columns(COLS.CUSTOM_PRIO).ReadOnly = True
                dgv.Columns(COLS.STATUS).ReadOnly = True
                dgv.Columns(COLS.TOKEN).ReadOnly = True
                dgv.Columns(COLS.FW).ReadOnly = True
                dgv.Columns(COLS.UPDATE).ReadOnly = True
                dgv.Columns(COLS.ZONEBUTTON).ReadOnly = True
                dgv.Columns(COLS.GROUPBUTTON).ReadOnly = True
                dgv.Columns(COLS.FILL).ReadOnly = True
            ' Button lists show ID, zone ID, the zone and group checkbox columns, and the fill
            ' column.
            Case ItemTypeToShow.Button
                dgv.Columns(COLS.ID).Visible = True
                dgv.Columns(COLS.PROFILE_ID).Visible = False
                dgv.Columns(COLS.NAME).Visible = False
                dgv.Columns(COLS.DEVICE).Visible = False
                dgv.Columns(COLS.BOARD).Visible = False
                dgv.Columns(COLS.ZONE_ID).Visible = True
                dgv.Columns(COLS.DESC).Visible = False
                dgv.Columns(COLS.SUPERVISION).Visible = False
                dgv.Columns(COLS.PA_VOL).Visible = False
                dgv.Columns(COLS.VA_VOL).Visible = False
                dgv.Columns(COLS.ZALROVIO_DIR).Visible = False
                dgv.Columns(COLS.INSTALLED).Visible = False
                dgv.Columns(COLS.ZALROVIO_PRIO).Visible = False
                dgv.Columns(COLS.CUSTOM_PRIO).Visible = False
                dgv.Columns(COLS.STATUS).Visible = False
                dgv.Columns(COLS.TOKEN).Visible = False
                dgv.Columns(COLS.FW).Visible = False
                dgv.Columns(COLS.UPDATE).Visible = False
                dgv.Columns(COLS.ZONEBUTTON).Visible = True
                dgv.Columns(COLS.GROUPBUTTON).Visible = True
                dgv.Columns(COLS.FILL).Visible = True
                dgv.Columns(COLS.ID).ReadOnly = True
                dgv.Columns(COLS.PROFILE_ID).ReadOnly = True
                dgv.Columns(COLS.BOARD).ReadOnly = True
                dgv.Columns(COLS.ZONE_ID).ReadOnly = True
                dgv.Columns(COLS.NAME).ReadOnly = True
                dgv.Columns(COLS.DEVICE).ReadOnly = True
                dgv.Columns(COLS.DESC).ReadOnly = True
                dgv.Columns(COLS.PA_VOL).ReadOnly = True
                dgv.Columns(COLS.VA_VOL).ReadOnly = True
                dgv.Columns(COLS.ZALROVIO_DIR).ReadOnly = True
                dgv.Columns(COLS.INSTALLED).ReadOnly = True
                dgv.Columns(COLS.ZALROVIO_PRIO).ReadOnly = True
                dgv.Columns(COLS.CUSTOM_PRIO).ReadOnly = True
                dgv.Columns(COLS.STATUS).ReadOnly = True
                dgv.Columns(COLS.TOKEN).ReadOnly = True
                dgv.Columns(COLS.FW).ReadOnly = True
                dgv.Columns(COLS.UPDATE).ReadOnly = True
                dgv.Columns(COLS.ZONEBUTTON).ReadOnly = True
                dgv.Columns(COLS.GROUPBUTTON).ReadOnly = True
                dgv.Columns(COLS.FILL).ReadOnly = True
            ' Profile lists show profile ID, both volumes, custom priority and the fill column.
            Case ItemTypeToShow.Profile
                dgv.Columns(COLS.ID).Visible = False
                dgv.Columns(COLS.PROFILE_ID).Visible = True
                dgv.Columns(COLS.NAME).Visible = False
                dgv.Columns(COLS.DEVICE).Visible = False
                dgv.Columns(COLS.BOARD).Visible = False
                dgv.Columns(COLS.ZONE_ID).Visible = False
                dgv.Columns(COLS.DESC).Visible = False
                dgv.Columns(COLS.SUPERVISION).Visible = False
                dgv.Columns(COLS.PA_VOL).Visible = True
                dgv.Columns(COLS.VA_VOL).Visible = True
                dgv.Columns(COLS.ZALROVIO_DIR).Visible = False
                dgv.Columns(COLS.INSTALLED).Visible = False
                dgv.Columns(COLS.ZALROVIO_PRIO).Visible = False
                dgv.Columns(COLS.CUSTOM_PRIO).Visible = True
                dgv.Columns(COLS.STATUS).Visible = False
                dgv.Columns(COLS.TOKEN).Visible = False
                dgv.Columns(COLS.FW).Visible = False
                dgv.Columns(COLS.UPDATE).Visible = False
                dgv.Columns(COLS.ZONEBUTTON).Visible = False
                dgv.Columns(COLS.GROUPBUTTON).Visible = False
                dgv.Columns(COLS.FILL).Visible = True
                dgv.Columns(COLS.ID).ReadOnly = True
                dgv.Columns(COLS.PROFILE_ID).ReadOnly = True
                dgv.Columns(COLS.BOARD).ReadOnly = True
                dgv.Columns(COLS.ZONE_ID).ReadOnly = True
                dgv.Columns(COLS.NAME).ReadOnly = True
                dgv.Columns(COLS.DEVICE).ReadOnly = True
                dgv.Columns(COLS.DESC).ReadOnly = True
                dgv.Columns(COLS.PA_VOL).ReadOnly = True
                dgv.Columns(COLS.VA_VOL).ReadOnly = True
                dgv.Columns(COLS.ZALROVIO_DIR).ReadOnly = True
                dgv.Columns(COLS.INSTALLED).ReadOnly = True
                dgv.Columns(COLS.ZALROVIO_PRIO).ReadOnly = True
                dgv.Columns(COLS.CUSTOM_PRIO).ReadOnly = True
                dgv.Columns(COLS.STATUS).ReadOnly = True
                dgv.Columns(COLS.TOKEN).ReadOnly = True
                dgv.Columns(COLS.FW).ReadOnly = True
                dgv.Columns(COLS.UPDATE).ReadOnly = True
                dgv.Columns(COLS.ZONEBUTTON).ReadOnly = True
                dgv.Columns(COLS.GROUPBUTTON).ReadOnly = True
                dgv.Columns(COLS.FILL).ReadOnly = True
        End Select

        ' Rows from the previous list are dropped before showing, so every item is added anew by
        ' the next refresh.
        Me.frmListDatagrid.dgvShowInfo.Rows.Clear()
        Me.frmListDatagrid.Show()

        Me.pNeedDataRefresh()
        Me.frmListDatagrid.dgvShowInfo.ClearSelection()
        ' Also sets _needDataRefresh. The wait text passed here is empty.
        Me.pRaiseStartRefresh("")

    End Sub

    ''' <summary>
    ''' Shows the status text in the toolbar label and passes the mode, the V1 flag and the text on
    ''' to the editor when one exists.
    ''' </summary>
    Sub pUpdateBusModeStatus(acsimode As ZALROVIO_BUS_MODES, zalrovioBusModeIsV1 As Boolean, zalrovioBusModeStatus As String)
        Me.lblZalrovioBusMode.Text = zalrovioBusModeStatus

        If frmZalrovioMicsEditor IsNot Nothing Then
            frmZalrovioMicsEditor.pUpdateZalrovioBusMode(acsimode, zalrovioBusModeIsV1, zalrovioBusModeStatus)
        End If
    End Sub

    Sub pClearBusModeStatus()
        Me.lblZalrovioBusMode.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Hides the form and raises the stop notification that pairs with the start raised by
    ''' pShowList.
    ''' </summary>
    Sub pHideList()

        Me.frmListDatagrid.Hide()
        Me.pRaiseStopRefresh()

    End Sub

    ''' <summary>
    ''' Empties the grid through the hosted form and then records the grid's current sort column and
    ''' order. pDataRefreshed replaces the recorded column with Nothing right after calling this.
    ''' </summary>
    Sub pClearList()

        Me.frmListDatagrid.dgvShowInfoRowsClear()
        _sortingColumn = frmListDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmListDatagrid.dgvShowInfo.SortOrder

    End Sub

    Function fbIsVisible() As Boolean

        Return Me.frmListDatagrid.Visible

    End Function

    ''' <summary>
    ''' Picks the bus address to preselect, builds a new editor from the active controller's
    ''' configuration, gives it the bus mode and opens it on the given tab.
    ''' </summary>
    Sub pOpenZalrovioMicsEditor(ByVal tab As clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB, Optional enableConfig As Boolean = True)

        Dim selectedZalrovioDir As Byte = 0
        ' With no specific mic chosen, the address comes from the single selected row's address
        ' cell. With no selection, several selected rows, "-", or text outside 0 to 255 such as
        ' "300", the address is 0; "12" gives 12.
        If Me._showMicKey = String.Empty Then
            If Me.frmListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
                If CStr(frmListDatagrid.dgvShowInfo.SelectedRows.Item(0).Cells(COLS.ZALROVIO_DIR).Value) = "-" Then
                    selectedZalrovioDir = 0
                ElseIf Not Byte.TryParse(CStr(frmListDatagrid.dgvShowInfo.SelectedRows.Item(0).Cells(COLS.ZALROVIO_DIR).Value), selectedZalrovioDir) Then
                    selectedZalrovioDir = 0
                End If

            End If
        Else
            ' With a specific mic chosen, its own bus address is used. If the mic is no longer in
            ' the project (deleted since it was shown) or reading the address fails, 0 is used.
            If General.Sistema.getEquipment(Me._showMicKey)?.IsZALROVIO() Then
                ' Only the ZALROVIO device classes have Address, so it is read late-bound.
                Dim mic As Object = General.Sistema.getEquipment(Me._showMicKey)
                Try
                    selectedZalrovioDir = mic.Address
                Catch ex As Exception
                    selectedZalrovioDir = 0
                End Try
            End If
        End If
        ' A new editor is built on every call from the system controller's current ZALROVIO and
        ' ZALROVIONet configuration. The last argument is true when the system controller is not
        ' active.
        Me.frmZalrovioMicsEditor = New clsFormZalrovioMicsEditor(General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zalrovio.devicesV2, General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zalrovio.busConfiguredMode, General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zalrovio.discoverEnabled, General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.acsinetConfig, selectedZalrovioDir, General.Sistema.isNeoPlusProject, Not General.Sistema.SysStatus.SysCtrlActive)
        ' The V1 flag is True when the configured bus mode is AMCP_1, or when the runtime mode is
        ' AMCP_1 while the system works online. The toolbar label text is passed as the status.
        Me.frmZalrovioMicsEditor.pUpdateZalrovioBusMode(General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zalrovio.busConfiguredMode, ((General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zalrovio.busConfiguredMode = ZALROVIO_BUS_MODES.AMCP_1) Or ((General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zalrovio.busRuntimeMode = ZALROVIO_BUS_MODES.AMCP_1) And General.Sistema.WorkMode = Sys.WorkingMode.Online)), lblZalrovioBusMode.Text)
        ' The tab passed in is the one the editor opens on.
        Me.frmZalrovioMicsEditor.pShow(tab)

    End Sub

    Sub pCloseZalrovioMicsEditor()
        ' Needs an editor opened earlier by pOpenZalrovioMicsEditor. Before that the field is
        ' Nothing and this call throws.
        Me.frmZalrovioMicsEditor.pWindowClose()

    End Sub

    ''' <summary>
    ''' True while a grid cell is being edited. pDoSort uses the same check to skip sorting.
    ''' </summary>
    Function fbIsInEditMode() As Boolean

        Return Me.frmListDatagrid.dgvShowInfo.IsCurrentCellInEditMode

    End Function

    ''' <summary>
    ''' Empty when the list covers every device rather than one mic.
    ''' </summary>
    Function fsWhichMic() As String

        Return Me._showMicKey

    End Function

    Function fbItemShowed() As ItemTypeToShow

        Return Me._itemTypeToShow

    End Function

    Function fiModelShowed() As ZalrovioModel

        Return Me._zalrovioModel

    End Function


#End Region

#Region "Subs"


    ''' <summary>
    ''' Re-arms the refresh and raises the shared start notification through clsNEOcGUI.
    ''' </summary>
    Private Sub pRaiseStartRefresh(ByVal waitTxt As String)

        Me._needDataRefresh = True
        clsNEOcGUI.raiseZalrovioDevsStartRefresh(waitTxt)
    End Sub

    ''' <summary>
    ''' Raises the shared stop notification through clsNEOcGUI and leaves the refresh flag as it is.
    ''' </summary>
    Private Sub pRaiseStopRefresh()

        clsNEOcGUI.raiseZalrovioDevsStopRefresh()
    End Sub

    Private Sub pAddRowAdd()

    End Sub

    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            frmListDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Handles the hosted form's sort-compare event, which the constructor wires up and Dispose
    ''' removes.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        ' Only ID and ZALROVIO_DIR are compared as numbers; every other column keeps the grid's
        ' default comparison. A value that is not numeric, such as "-", counts as
        ' Integer.MaxValue and sorts after every real number. Ascending, "3", "12", "-" gives
        ' 3, 12, - instead of the text order "-", "12", "3".
        If e.Column.Index = COLS.ID Or e.Column.Index = COLS.ZALROVIO_DIR Then
            Dim dev1 As Integer
            If IsNumeric(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value) Then
                dev1 = CInt(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value)
            Else
                dev1 = Integer.MaxValue
            End If

            Dim dev2 As Integer
            If IsNumeric(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value) Then
                dev2 = CInt(frmListDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value)
            Else
                dev2 = Integer.MaxValue
            End If

            If dev1 > dev2 Then
                e.SortResult = 1
            ElseIf dev1 < dev2 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            ' Handled tells the grid to use SortResult instead of its own comparison of the cell
            ' values.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Mic lists open the editor on the local bus tab. Button and profile lists open it on the
    ''' ZALROVIONet profiles tab.
    ''' </summary>
    Private Sub hEditZalrovioConfig()
        ' The item type is the one stored by the last pShowList call. Before any pShowList call it
        ' is Mic, the field's initial value.
        If _itemTypeToShow = ItemTypeToShow.Mic Then
            pOpenZalrovioMicsEditor(clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB.ZALROVIO_LOCAL_BUS)
        ElseIf _itemTypeToShow = ItemTypeToShow.Button OrElse _itemTypeToShow = ItemTypeToShow.Profile Then
            pOpenZalrovioMicsEditor(clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB.ACSINET_PROFILES)
        End If
    End Sub

#End Region

End Class

''' <summary>
''' Shows one device's master backup configuration as a read-only list of parameter and value pairs,
''' keyed by a hidden ID column, and opens an editor dialog from a toolbar button. pShowList binds a
''' device key, sets the title and the button state and raises the start-refresh event. Entries then
''' arrive through pAddMasterBackupEntry, and pDataRefreshed removes IDs missing from the received
''' set. The editor is filled from the main controller's masterBkpConfig, not from the grid rows.
''' There is no add row, so clearing and pruning cover every row.
''' </summary>
Public Class clsFormMasterBackup : Implements IDisposable

    Private Enum COLS
        ID
        PARAMETER
        VALUE
        FILL
    End Enum

    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Most recent editor dialog; it is replaced on every open and is Nothing until the first one.
    ''' </summary>
    Private frmMasterBackupEditor As clsFormMasterBackupEditor = Nothing

    Private _disposed As Boolean = False

    ''' <summary>
    ''' True until pDataRefreshed consumes it; set again by pShowList, pNeedDataRefresh and
    ''' pRaiseStartRefresh.
    ''' </summary>
    Private _needDataRefresh As Boolean = True      'If does not ANY of the working plants related to the current system (Means theres no system softly selected in GUI)
    Private _selectedRow As Integer = 0
    Private _oldCellVal As Object = Nothing
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object
    Private _showDeviceKey As String = String.Empty

    ''' <summary>
    ''' Toolbar button that opens the editor; pShowList enables or disables it.
    ''' </summary>
    Private btnEditMasterBackup As ToolStripButton
    Private disposedValue As Boolean

    ''' <summary>
    ''' Columns are added in COLS order so each enum value equals its column index; the ID column is
    ''' hidden and used only to match entries across refreshes.
    ''' </summary>
    Public Sub New()

        frmDatagrid = New clsFrmDatagridTemplate
        With frmDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()
            .lblTopBarTitle.Text = String.Empty
            .pnlTopBar.Height = 25
            With .dgvShowInfo
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                .MultiSelect = False
                .AllowUserToResizeColumns = True
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
                With .Columns(COLS.ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 75
                    .FillWeight = 75
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Visible = False
                End With
                .Columns.Add(COLS.PARAMETER, My.Resources.StringResources.Parametro)
                With .Columns(COLS.PARAMETER)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 250
                    .FillWeight = 250
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With
                .Columns.Add(COLS.VALUE, My.Resources.StringResources.Valor)
                With .Columns(COLS.VALUE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 250
                    .FillWeight = 250
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With
                .Columns.Add(COLS.FILL, String.Empty)
                With .Columns(COLS.FILL)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .Width = 150
                    .FillWeight = 150
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With
                _sortingColumn = .Columns(COLS.ID)
                _sortDirection = SortOrder.Ascending
            End With
            With .tsToolBar
                btnEditMasterBackup = New ToolStripButton
                With btnEditMasterBackup
                    .Image = My.Resources.Resources.editIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.NeoPlusMasterBackupConfiguracion & My.Resources.StringResources.PuntosSuspensivos
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular) 'calls shared new cfont
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(0, 0, 1, 0)
                    .AutoSize = True
                    .Height = 22
                    ' hEditMasterBackup takes no parameters; Visual Basic's relaxed delegate
                    ' conversion lets it handle Click.
                    AddHandler .Click, AddressOf hEditMasterBackup
                End With
                .Items.Add(btnEditMasterBackup)
            End With
            .tsToolBar.Visible = True
            ' The compare handler is attached to the grid's own SortCompare event here, not to a
            ' template event.
            AddHandler .dgvShowInfo.SortCompare, AddressOf pSortCompare
            .Hide()
        End With
    End Sub

#Region "Dispose Pattern Public Implementation"

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Dispose Pattern Private Implementation"

    Protected Overridable Sub Dispose(disposing As Boolean)

#Region "Copied from MS page at dispose pattern"
        ' The flag makes repeated Dispose calls do nothing; only the grid form is disposed, not
        ' the editor dialog.
        If Not _disposed Then
            If disposing Then   'No need to use Finalize if these are well disposed.
                _disposed = True
#End Region
                frmDatagrid.Dispose()
#Region "Copied from MS page at dispose pattern"
            End If
        End If
#End Region

    End Sub

#End Region

#Region "Engine functions/sub"

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Ends a refresh cycle once: the flag is cleared first, so later calls in the same cycle do
    ''' nothing. Nothing or an empty collection removes all rows; otherwise each row whose
    ''' CInt(ID).ToString is not a key of idCol is removed. For example, rows 1, 2 and 3 with keys
    ''' "1" and "3" lose row 2.
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        If _needDataRefresh Then
            _needDataRefresh = False
            If IsNothing(idCol) = False Then    'the collection has to be at least a new collection empty
                If idCol.Count > 0 Then
                    ' Walks backwards so removals do not shift the indices still to visit; the
                    ' Index >= 0 test holds for every row, since there is no add row to skip.
                    For index As Integer = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        If frmDatagrid.dgvShowInfo.Rows(index).Index >= 0 Then
                            If idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(index).Cells(COLS.ID).Value).ToString) = False Then  'CInt(frmDatagrid.dgvShowInfo.Rows(index).Cells(COLS.ID).Value) was working PREVIOUSLY until twoSections were handled; with sections, SECTION column was SORTABLE and therefore it was causing INVALIDCAST in the form of EXCEPTION of this CINT
                                'The user removed the participateonSection[] from the target device
                                frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(index))
                            End If
                        End If
                    Next
                Else    'List is empty
                    pClearList()
                End If
            Else
                pClearList()
            End If
        End If
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Updates the first row whose ID equals id or appends a new one, so repeated refreshes rewrite
    ''' values in place instead of duplicating parameters.
    ''' </summary>
    Public Sub pAddMasterBackupEntry(ByVal id As String, ByVal name As String, ByVal value As String)
        Dim rowEditing As DataGridViewRow = Nothing, bListingNewRow As Boolean = True
        For Each row As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            If row.Cells(COLS.ID).Value = id Then
                rowEditing = row
                bListingNewRow = False
                GoTo continueEntryCreation
            End If
        Next
continueEntryCreation:
        If bListingNewRow Then
            'The entry is not on the list... I add it
            rowEditing = New DataGridViewRow()
            rowEditing.CreateCells(frmDatagrid.dgvShowInfo)
        End If
        With rowEditing
            .Cells(COLS.ID).Value = id
            .Cells(COLS.PARAMETER).Value = name
            .Cells(COLS.VALUE).Value = value
            .Cells(COLS.FILL).Value = String.Empty
        End With
        If bListingNewRow Then frmDatagrid.dgvShowInfo.Rows.Add(rowEditing)
    End Sub

    ''' <summary>
    ''' The edit button needs system control active and a current system tree node that is not a
    ''' backup one; every column is read-only, so changes go only through the editor.
    ''' </summary>
    Public Sub pShowList(ByVal showDeviceKey As String)
        With frmDatagrid.dgvShowInfo
            _showDeviceKey = showDeviceKey
            frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NeoPlusMasterBackup & " - " & My.Resources.StringResources.Configuracion
            .Columns(COLS.ID).Visible = False
            btnEditMasterBackup.Enabled = General.Sistema.SysStatus.SysCtrlActive And (mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup = False)
            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.PARAMETER).ReadOnly = True
            .Columns(COLS.VALUE).ReadOnly = True
            .Columns(COLS.FILL).ReadOnly = True
            frmDatagrid.Show()
            pNeedDataRefresh()
            frmDatagrid.dgvShowInfo.ClearSelection()
            pRaiseStartRefresh()
        End With
    End Sub

    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Removes every row from the end, then records the grid's current sort column and order.
    ''' </summary>
    Public Sub pClearList()
        Do While frmDatagrid.dgvShowInfo.Rows.Count > 0
            frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        Loop
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    ''' <summary>
    ''' Reads the enable state and both IPs of the main controller's master backup config and joins
    ''' each IP's parts with dots, so parts a, b, c and d give "a.b.c.d". It then shows a new editor
    ''' built from these values. Any exception while reading or opening is shown in an error box
    ''' titled with the master backup text.
    ''' </summary>
    Public Sub pOpenMasterBackupEditor()
        Try
            With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.NeoConfig.deviceInfo.masterBkpConfig
                Dim mbEnable As Boolean = .enable
                Dim mainMasterIp As String = String.Join(".", .MainMasterIP)
                Dim backupMasterIp As String = String.Join(".", .BackupMasterIP)
                frmMasterBackupEditor = New clsFormMasterBackupEditor(mbEnable, mainMasterIp, backupMasterIp)
                frmMasterBackupEditor.pShow()
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.StringResources.NeoPlusMasterBackup, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Call only after pOpenMasterBackupEditor, because the editor field starts as Nothing.
    ''' </summary>
    Public Sub pCloseMasterBackupEditor()
        frmMasterBackupEditor.pWindowClose()
    End Sub

    ''' <summary>
    ''' Uses the FlexNet refresh events with the master backup progress text and sets the refresh
    ''' flag itself.
    ''' </summary>
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseFlexNetStartRefresh(My.Resources.StringResources.ActualizandoMasterBackupConfig)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseFlexNetStopRefresh()
    End Sub

    ''' <summary>
    ''' Only the hidden ID column is compared, as integers, so "9" sorts before "10"; other columns
    ''' fall through to the grid's default comparison.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        If e.Column.Index = COLS.ID Then
            Dim fVal1 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value
            Dim fVal2 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value
            If (fVal1 > fVal2) Then
                e.SortResult = 1
            ElseIf (fVal2 > fVal1) Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Handlers"

    Private Sub hEditMasterBackup()
        pOpenMasterBackupEditor()
    End Sub

#End Region

End Class

' Hosts a FlexNet settings grid inside a non-top-level template form, with one row per setting
' keyed by a numeric id: data VLAN, audio VLAN and subnet broadcast. Callers add or update rows
' through pAddNeoFlexNetConfigEntry, then call pDataRefreshed, which drops rows whose ids are
' missing from the supplied collection and clears the refresh flag. pShowList and pHideList show
' or hide the form and raise start or stop refresh events through clsNEOcGUI. An edit is a pair of
' steps: pCellBeginEdit stores the old value, and pCellEndEdit compares it and raises the event
' for that row. The toolbar button opens clsFormVlanEditor, seeded with the device's current VLAN
' ids.
Option Explicit On
Imports MELDAREL.Menu
Imports NEOc.Device.NEOc
Public Class clsFormNeoFlexNet
    Implements IDisposable

    ''' <summary>
    ''' Declared WithEvents so that DataGridView1_CellClick can handle its evDgvShowInfoCellClick
    ''' event.
    ''' </summary>
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing
    Private frmVlanEditor As clsFormVlanEditor = Nothing

    'Control de refresco automático
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Stays True until the first pDataRefreshed call after pShowList or pNeedDataRefresh. While it
    ''' is True, DataGridView1_CellClick does not start editing a checkbox.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0

    ''' <summary>
    ''' Written by pCellBeginEdit and read by pCellEndEdit to decide whether the edit changed
    ''' anything.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    
    'original sort options
    Private _sortingColumn As DataGridViewColumn
    ''' <summary>
    ''' The constructor starts this as ID ascending; pClearList overwrites it with the grid's
    ''' current sort.
    ''' </summary>
    Private _sortDirection
    ''' <summary>
    ''' Key of the device being shown, set by pShowList. pOpenVlanEditor and fsWhichDevice read it,
    ''' and an empty key makes pOpenVlanEditor do nothing.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty

    ''' <summary>
    ''' The constructor adds the columns in this order, so each value doubles as the column index.
    ''' </summary>
    Private Enum COLS
        ID = 0
        PARAMETER
        VALUE
        FILL
    End Enum

    ''' <summary>
    ''' Ids stored in the ID column start at 1. Both pAddNeoFlexNetConfigEntry and pCellEndEdit
    ''' convert the id with CByte and match it against these values.
    ''' </summary>
    Public Enum ROWS
        VLAN_DATOS = 1
        VLAN_AUDIO
        FLEXNET_SUBNET_BROADCAST
    End Enum

    Dim btnEditVlan As ToolStripButton
    Private disposedValue As Boolean

    Public Sub New()
        Dim m_oLastDataGridViewColumn As DataGridViewColumn

        'Form for FlexNet configuration
        'Form to display FlexNet configuration
        frmDatagrid = New clsFrmDatagridTemplate
        With frmDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()
            .lblTopBarTitle.Text = String.Empty
            .pnlTopBar.Height = 25

            'Datagrid configuration
            With .dgvShowInfo
                ' Typing starts an edit, and pEditCell also starts one on double-click.
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                .MultiSelect = False
                .AllowUserToResizeColumns = True
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                'Header config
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

                ' This is the only column set to Fill, so it takes the remaining width while the
                ' other columns keep fixed widths.
                .Columns.Add(COLS.FILL, String.Empty)
                With .Columns(COLS.FILL)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .Width = 150
                    .FillWeight = 150
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                'Sort options
                m_oLastDataGridViewColumn = .Columns(COLS.ID)
                _sortingColumn = m_oLastDataGridViewColumn
                _sortDirection = SortOrder.Ascending
            End With


            btnEditVlan = New ToolStripButton
            With .tsToolBar
                With btnEditVlan
                    .Image = My.Resources.editIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.VlanConfiguracion & My.Resources.StringResources.PuntosSuspensivos
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(0, 0, 1, 0)
                    .AutoSize = True
                    .Height = 22
                    ' The click goes to hEditVlan, which calls pOpenVlanEditor.
                    AddHandler .Click, AddressOf hEditVlan
                End With
                .Items.Add(btnEditVlan)
            End With

            frmDatagrid.tsToolBar.Visible = True

            ' pCellBeginEdit must run before pCellEndEdit for the old and new values to be
            ' compared.
            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit

            'custom sort
            AddHandler .dgvShowInfo.SortCompare, AddressOf pSortCompare

            'hide form
            .Hide()
        End With
    End Sub

#Region "Dispose"
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the first call with disposing True disposes frmDatagrid. A call with False changes
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmDatagrid.Dispose()
            End If
        End If
    End Sub
#End Region

    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    'Checks if the list is up to date.
    Public Sub pDataRefreshed(idCol As Collection)
        Dim indx As Integer

        ' Pruning happens only while the flag is set, so calls after the first do nothing until
        ' pNeedDataRefresh or pShowList sets it again.
        If _needDataRefresh Then
            _needDataRefresh = False

            'Analiza las listas de origen
            If idCol IsNot Nothing AndAlso idCol.Count > 0 Then
                'borrar las entradas de ID que ya han finalizado
                For indx = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                    ' The loop walks backwards so that a removal doesn't shift rows still to be
                    ' visited, and the row at index 0 is always kept. The id is normalised through
                    ' CInt and then ToString and tested as a Collection key. For example, with
                    ' keys "1" and "2", a row whose id is 3 is removed.
                    If (frmDatagrid.dgvShowInfo.Rows(indx).Index > 0) AndAlso (Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(indx).Cells(COLS.ID).Value).ToString)) Then frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(indx))
                Next
            Else
                ' A Nothing or empty collection clears the grid through pClearList, which keeps
                ' the first row.
                pClearList()
            End If
        End If
    End Sub

    'Flag that sets if the GUI has to refresh the data displayed.
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    'Adding configuration data to the datagrid view.
    Public Sub pAddNeoFlexNetConfigEntry(id As String, name As String, value As String, Optional eciComboOptions As String() = Nothing)
        Dim entryFound As Boolean = True
        Dim newRow As DataGridViewRow = Nothing
        Dim myRow As DataGridViewRow = Nothing

        'Search for the entry corresponding to the id.
        For Each myRow In frmDatagrid.dgvShowInfo.Rows()
            If myRow.Cells(COLS.ID).Value = id Then
                newRow = myRow
                entryFound = False
                Exit For
            End If
        Next

        If entryFound Then
            newRow = New DataGridViewRow
            ' CreateCells builds default cells for the grid's columns, and the VALUE cell is
            ' replaced for known ids. Ids 1 and 2 get a NumericUpDownCell limited to 1..4095, and
            ' id 3 gets a checkbox. CByte throws for a non-numeric id or one above 255.
            newRow.CreateCells(frmDatagrid.dgvShowInfo)
            Select Case CByte(id)
                Case ROWS.VLAN_DATOS, ROWS.VLAN_AUDIO
                    Dim vlanCb As NumericUpDownCell = New NumericUpDownCell(1, 4095, 0, 1, 1, "")
                    newRow.Cells(COLS.VALUE) = vlanCb
                Case ROWS.FLEXNET_SUBNET_BROADCAST
                    Dim ckBoxCell As DataGridViewCheckBoxCell = New DataGridViewCheckBoxCell() With {.FlatStyle = FlatStyle.Popup}
                    newRow.Cells(COLS.VALUE) = ckBoxCell
            End Select
        End If

        'Assign values
        With newRow
            .Cells(COLS.ID).Value = id
            .Cells(COLS.PARAMETER).Value = name
            .Cells(COLS.VALUE).Value = value
            .Cells(COLS.FILL).Value = String.Empty

            Select Case CByte(id)
                Case ROWS.VLAN_DATOS, ROWS.VLAN_AUDIO
                    .Cells(COLS.VALUE).ReadOnly = True
                Case ROWS.FLEXNET_SUBNET_BROADCAST
                    .Cells(COLS.VALUE).ReadOnly = False
            End Select
        End With

        If entryFound Then

            ' Only newly built rows are added, so the grid holds at most one row per id.
            frmDatagrid.dgvShowInfo.Rows.Add(newRow)
        End If
    End Sub

    'Displays the form UI
    Public Sub pShowList(showDeviceKey As String)
        'Pointers to the datagrid.
        Dim oIhmGridConfig As DataGridView

        _showDeviceKey = showDeviceKey
        oIhmGridConfig = frmDatagrid.dgvShowInfo

        Dim oEquip As IEquipment = Nothing
        Dim validType As Boolean = False
        Dim isBackup As Boolean = False

        Dim validMode As Boolean = True

        ' A NEO marks the type as valid and records its backup flag. A NEOExtension leaves
        ' validMode True but validType False, and any other type clears validMode.
        If _showDeviceKey IsNot Nothing AndAlso _showDeviceKey <> String.Empty Then
            oEquip = General.Sistema.getEquipment(_showDeviceKey)
            If oEquip.GetType Is GetType(NEO) Then
                validType = True
                isBackup = CType(oEquip, NEO).IsBackup
            ElseIf oEquip.GetType IsNot GetType(NEOExtension) Then
                validMode = False
            End If
        End If

        If General.Sistema.WorkMode = Sys.WorkingMode.Explorador Then
            ' In Explorador mode the button is enabled only for a non-backup NEO. For example, a
            ' NEOExtension gives True And False, which is False.
            validMode = validMode And validType And Not isBackup
        End If

        frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.FlexNet

        'Datagrid edition mismatch
        oIhmGridConfig.ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

        'VLAN button readonly
        btnEditVlan.Enabled = validMode And General.Sistema.SysStatus.SysCtrlActive

        'Normalize accessibility
        oIhmGridConfig.Columns(COLS.ID).ReadOnly = True
        oIhmGridConfig.Columns(COLS.PARAMETER).ReadOnly = True
        oIhmGridConfig.Columns(COLS.VALUE).ReadOnly = True
        oIhmGridConfig.Columns(COLS.FILL).ReadOnly = True

        'Show the form
        frmDatagrid.Show()

        'Set refresh flag
        pNeedDataRefresh()

        'Clear any selected cell
        frmDatagrid.dgvShowInfo.ClearSelection()

        'Start GUI refresh cicle
        pRaiseStartRefresh()
    End Sub

    'Dismiss form.
    Public Sub pHideList()
        frmDatagrid.Hide()

        'Stop GUI refresh cicle
        pRaiseStopRefresh()
    End Sub

    'Clear data gridview
    Public Sub pClearList()
        ' Rows are removed from the end while more than one is left, so row 0 survives.
        While frmDatagrid.dgvShowInfo.Rows.Count > 1
            frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        'Saves sort options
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
    ''' The editor opens only for NEO and NEOExtension devices. flexNetEthEditable is True only for
    ''' a non-backup NEO, so an extension or a backup gets a read-only editor. The VLAN ids are
    ''' passed as decimal strings through CUInt. If an exception is thrown, the editor is not shown.
    ''' </summary>
    Public Sub pOpenVlanEditor()
        Dim equip As IEquipment = Nothing
        Dim neo240 As MELDAREL.Device.NEO240EN = Nothing
        Dim flexNetEthEditable As Boolean = False

        If _showDeviceKey IsNot Nothing AndAlso _showDeviceKey <> String.Empty Then
            equip = General.Sistema.getEquipment(_showDeviceKey)
            If equip.GetType Is GetType(NEO) Then
                neo240 = DirectCast(equip, NEO).DLLReference
                flexNetEthEditable = Not DirectCast(equip, NEO).IsBackup
            ElseIf equip.GetType Is GetType(NEOExtension) Then
                neo240 = DirectCast(equip, NEOExtension).DLLReference
            Else
                Exit Sub
            End If
            Try
                frmVlanEditor = New clsFormVlanEditor(Not flexNetEthEditable, CUInt(neo240.NeoConfig.ethConfig.vlan_datos).ToString, CUInt(neo240.NeoConfig.ethConfig.vlan_audio).ToString)
                frmVlanEditor.pShow()
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Sub pCloseVlanEditor()
        ' Call this only after pOpenVlanEditor has created the editor; until then frmVlanEditor is
        ' Nothing.
        frmVlanEditor.pWindowClose()
    End Sub

#Region "Private"
    '-----------------------------------------------------------------------------
    ' Cycle refresh
    '-----------------------------------------------------------------------------
    Private Sub pRaiseStartRefresh()
        ' The flag is set before the event is raised, so the first data delivered afterwards
        ' prunes the list.
        _needDataRefresh = True
        clsNEOcGUI.raiseFlexNetStartRefresh(My.Resources.StringResources.ActualizandoConfiguracionVLAN)
    End Sub
    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseFlexNetStopRefresh()
    End Sub

    '-----------------------------------------------------------------------------
    ' Datagrid edition
    '-----------------------------------------------------------------------------
    'Capture the checkbox column actions
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmDatagrid.evDgvShowInfoCellClick
        Dim row As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)

        'Step 2, clicking on checkbox should be allowed to check
        If row.Cells(e.ColumnIndex).[GetType]() Is GetType(DataGridViewCheckBoxCell) AndAlso row.Cells(0).Value IsNot Nothing AndAlso Not _needDataRefresh Then
            frmDatagrid.dgvShowInfo.BeginEdit(False)
        End If
    End Sub

    'Starts edition after cell click
    Private Sub pEditCell(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        'Esta condición parece que no se daba nunca
        If e.RowIndex <> -1 Then
            frmDatagrid.dgvShowInfo.BeginEdit(True)
        End If
    End Sub

    'save old value before cell edit ends
    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        _oldCellVal = frmDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub

    'Set cell property
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim row As DataGridViewRow = frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim oldCellVal As Object = _oldCellVal
        Dim newCellVal = row.Cells(e.ColumnIndex).Value
        ' The loose <> comparison means only real changes in the value column raise an event. The
        ' data VLAN goes in the first argument and the audio VLAN in the second, and the checkbox
        ' value is converted with CBool.
        If (oldCellVal <> newCellVal) AndAlso (e.ColumnIndex = COLS.VALUE) Then
            Select Case CByte(frmDatagrid.dgvShowInfo.Rows(row.Index).Cells(COLS.ID).Value)
                Case ROWS.VLAN_DATOS
                    clsNEOcGUI.raiseVLANEditValue(CStr(frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COLS.VALUE).Value), Nothing, False)
                Case ROWS.VLAN_AUDIO
                    clsNEOcGUI.raiseVLANEditValue(Nothing, CStr(frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COLS.VALUE).Value), False)
                Case ROWS.FLEXNET_SUBNET_BROADCAST
                    clsNEOcGUI.raiseNeoEnableSubnetBroadcastMode(CBool(frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COLS.VALUE).Value))
            End Select
        End If
    End Sub

    'custom sort
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        ' Any comparison involving row 0 is marked handled with SortResult left at 0, so row 0
        ' counts as equal to every other row.
        If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then
            e.Handled = True
            Exit Sub
        End If

        ' IDs are compared as numbers: for 10 against 9, SortResult is 1, whereas a text
        ' comparison would put "10" first. Other columns fall back to the default comparison.
        If e.Column.Index = COLS.ID Then
            Dim cell1 As Integer = CInt(frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value)
            Dim cell2 As Integer = CInt(frmDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value)

            If cell1 > cell2 Then
                e.SortResult = 1
            ElseIf cell2 > cell1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            e.Handled = True
        End If
    End Sub
#End Region

#Region "Manejo de Botones"
    ''' <summary>
    ''' It handles the button's Click event even though it takes no parameters, because VB's relaxed
    ''' delegate conversion allows this.
    ''' </summary>
    Private Sub hEditVlan()
        pOpenVlanEditor()
    End Sub
#End Region

End Class

' Shows one device's FlexNet settings (data VLAN, audio VLAN and the subnet broadcast switch) as
' rows of a grid in an embedded template form, and turns user edits into events raised through
' clsNEOcGUI. pShowList binds the grid to a device key, sets the toolbar button and read-only
' state, marks a refresh as pending and raises the start-refresh event. Rows are added or updated
' by id through pAddNeoFlexNetConfigEntry. pDataRefreshed acts only while that refresh is pending:
' it clears the flag and prunes rows whose ids were not received. Edits record the cell value when
' editing begins and compare it when editing ends, and the toolbar button opens a VLAN editor for
' NEO and NEOExtension devices.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing

Imports MELDAREL.Device

Public Class clsFormNeoFlexNet
    Implements IDisposable


    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing
    Private frmVlanEditor As clsFormVlanEditor = Nothing

    ''' <summary>
    ''' Set by the first Dispose call so that later calls do nothing.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' True from construction until pDataRefreshed runs, and set again by pShowList. While it is
    ''' true, a click on a checkbox cell does not start an edit.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    ''' <summary>
    ''' Value captured in pCellBeginEdit and compared in pCellEndEdit, so it belongs to the cell
    ''' being edited.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object
    ''' <summary>
    ''' Key passed to pShowList. pOpenVlanEditor also uses it to find the equipment.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty

    ''' <summary>
    ''' Each value is a row id. The id strings are converted with CByte and matched against these
    ''' values, so an id must be a number from 0 to 255.
    ''' </summary>
    Public Enum ROWS As Integer
        VLAN_DATOS = 1
        VLAN_AUDIO = 2
        FLEXNET_SUBNET_BROADCAST = 3
    End Enum

    Private Enum COLS As Integer
        ID
        PARAMETER
        VALUE
        FILL
    End Enum


    ''' <summary>
    ''' Builds the hidden, non-top-level grid form so a parent can host it. It adds the four columns
    ''' and the toolbar button, and wires the grid events. Columns.Add takes the enum value as the
    ''' column name, so columns are also reachable by index.
    ''' </summary>
    Public Sub New()

        Me.frmDatagrid = New clsFrmDatagridTemplate
        With Me.frmDatagrid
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

                '' ID ''
                .Columns.Add(CInt(COLS.ID), StringResources.Id)
                ' The ID column stays hidden but is the only sortable column. pSortCompare gives
                ' it numeric ordering.
                With .Columns.Item(COLS.ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 75
                    .FillWeight = 75
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    .Visible = False
                End With

                '' Param ''
                .Columns.Add(CInt(COLS.PARAMETER), StringResources.Parametro)
                With .Columns.Item(COLS.PARAMETER)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 250
                    .FillWeight = 250
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                '' Value ''
                .Columns.Add(CInt(COLS.VALUE), StringResources.Valor)
                With .Columns.Item(COLS.VALUE)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 250
                    .FillWeight = 250
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                '' Fill ''
                .Columns.Add(CInt(COLS.FILL), String.Empty)
                With .Columns.Item(COLS.FILL)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .Width = 150
                    .FillWeight = 150
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                ' The default sort is ID ascending. pClearList later records the grid's actual
                ' sort state here.
                Me._sortingColumn = .Columns(COLS.ID)
                Me._sortDirection = SortOrder.Ascending

            End With

        End With

        With Me.frmDatagrid.tsToolBar
            Me.btnEditVlan = New ToolStripButton
            With Me.btnEditVlan
                .Image = My.Resources.editIcon
                .ImageAlign = System.Drawing.ContentAlignment.MiddleLeft

                .Text = String.Concat(StringResources.VlanConfiguracion, StringResources.PuntosSuspensivos)
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)

                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .Margin = New Padding(0, 0, 1, 0)
                .AutoSize = True
                .Height = 22

                AddHandler .Click, AddressOf Me.hEditVlan

            End With
            .Items.Add(Me.btnEditVlan)

            Me.frmDatagrid.tsToolBar.Visible = True

        End With


        AddHandler Me.frmDatagrid.dgvShowInfo.CellDoubleClick, AddressOf Me.pEditCell

        AddHandler Me.frmDatagrid.dgvShowInfo.CellEndEdit, AddressOf Me.pCellEndEdit
        AddHandler Me.frmDatagrid.dgvShowInfo.CellBeginEdit, AddressOf Me.pCellBeginEdit

        AddHandler Me.frmDatagrid.dgvShowInfo.SortCompare, AddressOf Me.pSortCompare

        Me.frmDatagrid.Hide()

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the grid form is disposed here.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Me._disposed = False Then
            If disposing Then
                Me._disposed = True

                Me.frmDatagrid.Dispose()

            End If

        End If
    End Sub

    Public Function fbNeedDataRefresh() As Boolean
        Return Me._needDataRefresh
    End Function

    ''' <summary>
    ''' Does nothing unless a refresh is pending. A Nothing or empty id set clears the list.
    ''' Otherwise the rows are scanned from last to first so that removals don't shift the rows
    ''' still to be visited. Row 0 is always kept. Each ID is normalised through CInt then ToString
    ''' before the key lookup, so an id cell "03" matches the key "3".
    ''' </summary>
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        If Me._needDataRefresh Then
            Me._needDataRefresh = False

            If idCol IsNot Nothing Then
                If idCol.Count > 0 Then
                    For index As Integer = Me.frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        '' no quitar el header
                        If Me.frmDatagrid.dgvShowInfo.Rows(index).Index > 0 AndAlso Not idCol.Contains(CInt(Me.frmDatagrid.dgvShowInfo.Rows(index).Cells(COLS.ID).Value).ToString) Then
                            Me.frmDatagrid.dgvShowInfo.Rows.Remove(Me.frmDatagrid.dgvShowInfo.Rows(index))
                        End If
                    Next
                Else
                    Me.pClearList()
                End If
            Else
                Me.pClearList()
            End If

        End If
    End Sub

    Public Sub pNeedDataRefresh()
        Me._needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Updates the row whose ID equals id, or builds a new one. For a new row, the value cell type
    ''' follows the id: ids 1 and 2 get a NumericUpDownCell, id 3 gets a checkbox, and any other id
    ''' keeps the default cell. Existing rows keep their cell type, and only their texts and
    ''' read-only state are rewritten.
    ''' </summary>
    Public Sub pAddNeoFlexNetConfigEntry(id As String, name As String, value As String, Optional ByVal eciComboOptions() As String = Nothing)
        Dim row As DataGridViewRow = Nothing, isNew As Boolean = True
        For Each r As DataGridViewRow In Me.frmDatagrid.dgvShowInfo.Rows
            If r.Cells(COLS.ID).Value = id Then
                row = r
                isNew = False
                Exit For
            End If
        Next

        If isNew Then
            row = New DataGridViewRow
            row.CreateCells(frmDatagrid.dgvShowInfo)

            Select Case CByte(id)
                Case ROWS.VLAN_DATOS, ROWS.VLAN_AUDIO
                    row.Cells(COLS.VALUE) = New NumericUpDownCell(1, 4095, 0, 1, 1, "")

                Case ROWS.FLEXNET_SUBNET_BROADCAST
                    row.Cells(COLS.VALUE) = New DataGridViewCheckBoxCell
                    CType(row.Cells(COLS.VALUE), DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE

            End Select

        End If

        With row
            .Cells(COLS.ID).Value = id
            .Cells(COLS.PARAMETER).Value = name
            .Cells(COLS.VALUE).Value = value
            .Cells(COLS.FILL).Value = String.Empty


            Select Case CByte(id)
                Case ROWS.VLAN_DATOS, ROWS.VLAN_AUDIO
                    ' VLAN values are read-only in the grid. They are changed through the VLAN
                    ' editor button instead.
                    .Cells(COLS.VALUE).ReadOnly = True

                Case ROWS.FLEXNET_SUBNET_BROADCAST
                    ' A checkbox cell: Mono draws the text "True" unchecked, and raises CellStateChanged on each ReadOnly
                    ' set, whose handler (clsFrmDatagridTemplate) fails on the text: the value is made a Boolean first.
                    .Cells(COLS.VALUE).Value = CBool(value)
                    .Cells(COLS.VALUE).ReadOnly = False

            End Select

        End With

        ' The row is added only after its cells are filled.
        If isNew Then
            frmDatagrid.dgvShowInfo.Rows.Add(row)
        End If
    End Sub

    ''' <summary>
    ''' The toolbar button stays enabled online for a NEO or NEOExtension, or when the key is empty.
    ''' Any other equipment type disables it. For example, an offline non-backup NEO keeps it
    ''' enabled, while an online device of another type does not.
    ''' </summary>
    Public Sub pShowList(ByVal showDeviceKey As String)
        With frmDatagrid.dgvShowInfo

            Me._showDeviceKey = showDeviceKey

            Dim equipment As IEquipment = Nothing, _
                isNEO As Boolean = False, _
                isStandAlone As Boolean = False, _
                btnEnabled As Boolean = True

            If Me._showDeviceKey IsNot Nothing _
            AndAlso Me._showDeviceKey <> String.Empty Then
                equipment = General.Sistema.getEquipment(Me._showDeviceKey)
                If equipment.GetType Is GetType(NEO) Then
                    isNEO = True
                    isStandAlone = CType(equipment, NEO).IsBackup

                ElseIf Not equipment.GetType Is GetType(NEOExtension) Then
                    btnEnabled = False

                End If

            End If

            ' Offline only a NEO that is not a backup keeps the button enabled. An
            ' extension disables it.
            If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                btnEnabled = btnEnabled And isNEO And Not isStandAlone

            End If

            Me.frmDatagrid.lblTopBarTitle.Text = StringResources.FlexNet

            ' The whole grid becomes read-only when system control is inactive or the current tree
            ' node is a NEO backup. This overrides the per-cell editable checkbox.
            .ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup

            Me.btnEditVlan.Enabled = btnEnabled And General.Sistema.SysStatus.SysCtrlActive

            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.PARAMETER).ReadOnly = True
            ' The value cells are made read-only one by one (pAddNeoFlexNetConfigEntry): Mono keeps a read-only
            ' column's cells read-only even where a cell is set editable, as the broadcast checkbox is.
            .Columns(COLS.FILL).ReadOnly = True

        End With

        Me.frmDatagrid.Show()

        ' The grid is shown first. The refresh flag and the start-refresh event then start a new
        ' fill round, which pDataRefreshed ends.
        Me.pNeedDataRefresh()

        Me.frmDatagrid.dgvShowInfo.ClearSelection()

        Me.pRaiseStartRefresh()

    End Sub

    Public Sub pHideList()
        Me.frmDatagrid.Hide()

        Me.pRaiseStopRefresh()

    End Sub

    ''' <summary>
    ''' Removes rows from the end while more than one remains, so row 0 survives, just as in
    ''' pDataRefreshed. The grid's current sort column and order are then recorded.
    ''' </summary>
    Public Sub pClearList()
        While Me.frmDatagrid.dgvShowInfo.Rows.Count > 1
            Me.frmDatagrid.dgvShowInfo.Rows.RemoveAt(Me.frmDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        Me._sortingColumn = Me.frmDatagrid.dgvShowInfo.SortedColumn
        Me._sortDirection = Me.frmDatagrid.dgvShowInfo.SortOrder

    End Sub

    Public Function fbIsVisible() As Boolean
        Return Me.frmDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return Me.frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    Public Function fsWhichDevice() As String
        Return Me._showDeviceKey
    End Function

    ''' <summary>
    ''' Does nothing for an empty key or for equipment that is neither NEO nor NEOExtension. The
    ''' first constructor argument is False only for a NEO that is not a backup, and True for a
    ''' backup NEO or an extension. Both VLAN ids are read from the device's DLLReference
    ''' configuration as strings. Errors while building or showing the editor are reported in a
    ''' message box.
    ''' </summary>
    Public Sub pOpenVlanEditor()
        Dim eq As IEquipment = Nothing,
            neoDll As NEO240EN = Nothing,
            evenEditMode As Boolean = False
        If Me._showDeviceKey IsNot Nothing _
        AndAlso Me._showDeviceKey <> String.Empty Then
            eq = General.Sistema.getEquipment(Me._showDeviceKey)
            If eq.GetType Is GetType(NEO) Then
                neoDll = CType(eq, NEO).DLLReference
                evenEditMode = Not CType(eq, NEO).IsBackup
            ElseIf eq.GetType Is GetType(NEOExtension) Then
                neoDll = CType(eq, NEOExtension).DLLReference
            Else
                Return
            End If
            Try
                Me.frmVlanEditor = New clsFormVlanEditor(Not evenEditMode, CStr(neoDll.NeoConfig.ethConfig.vlan_datos), CStr(neoDll.NeoConfig.ethConfig.vlan_audio))
                Me.frmVlanEditor.pShow()
            Catch ex As Exception
                MessageBox.Show(ex.Message, StringResources.VlanConfiguracion, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Relies on pOpenVlanEditor having already created an editor.
    ''' </summary>
    Public Sub pCloseVlanEditor()
        Me.frmVlanEditor.pWindowClose()
    End Sub

    Private Sub pRaiseStartRefresh()
        Me._needDataRefresh = True
        clsNEOcGUI.raiseFlexNetStartRefresh(StringResources.ActualizandoConfiguracionVLAN)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseFlexNetStopRefresh()
    End Sub


    ''' <summary>
    ''' Starts an edit on a single click, so the checkbox toggles at once. This happens only for
    ''' rows with an id and only when no refresh is pending, which keeps clicks on rows that are
    ''' about to be rewritten from starting an edit.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmDatagrid.evDgvShowInfoCellClick
        Dim dgvr As DataGridViewRow = Me.frmDatagrid.dgvShowInfo.Rows(e.RowIndex)

        If dgvr.Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) AndAlso dgvr.Cells(COLS.ID).Value IsNot Nothing AndAlso Not Me._needDataRefresh Then
            Me.frmDatagrid.dgvShowInfo.BeginEdit(False)
        End If
    End Sub

    Private Sub pEditCell(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' A double click on the column header (row -1) is ignored. Otherwise the edit starts with
        ' the cell's contents selected.
        If e.RowIndex = -1 Then Exit Sub

        Me.frmDatagrid.dgvShowInfo.BeginEdit(True)

    End Sub

    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)

        Me._oldCellVal = Me.frmDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value

    End Sub

    ''' <summary>
    ''' Raises an event only when the value column changed. The data VLAN sends its text in the
    ''' first argument and the audio VLAN in the second, leaving the other Nothing. For example,
    ''' ticking the broadcast checkbox from False to True raises
    ''' raiseNeoEnableSubnetBroadcastMode(True). Other ids raise nothing.
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim dgvr As DataGridViewRow = Me.frmDatagrid.dgvShowInfo.Rows(e.RowIndex)

        Dim newVal As Object = dgvr.Cells(e.ColumnIndex).Value

        If Me._oldCellVal <> newVal Then
            If e.ColumnIndex = COLS.VALUE Then
                Select Case CByte(Me.frmDatagrid.dgvShowInfo.Rows(dgvr.Index).Cells(COLS.ID).Value)
                    Case ROWS.VLAN_DATOS
                        clsNEOcGUI.raiseVLANEditValue(CStr(Me.frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COLS.VALUE).Value), Nothing, False)
                    Case ROWS.VLAN_AUDIO
                        clsNEOcGUI.raiseVLANEditValue(Nothing, CStr(Me.frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COLS.VALUE).Value), False)
                    Case ROWS.FLEXNET_SUBNET_BROADCAST
                        clsNEOcGUI.raiseNeoEnableSubnetBroadcastMode(CBool(Me.frmDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COLS.VALUE).Value))
                    Case Else
                End Select
            End If
        End If
    End Sub


    Private Sub pSortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)
        ' Any comparison involving row 0 is marked handled without setting a result, so the grid's
        ' own comparison is skipped for it.
        If e.RowIndex1 = 0 Or e.RowIndex2 = 0 Then
            e.Handled = True

        ElseIf e.Column.Index = COLS.ID Then
            ' sort the ID column by its int representation
            Dim x As Integer = CInt(Me.frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value),
                y As Integer = CInt(Me.frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value)

            ' Numeric ordering puts id 9 before id 10. A plain text comparison of "10" and "9"
            ' would put 10 first.
            If x > y Then
                e.SortResult = 1
            ElseIf y > x Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            e.Handled = True
        End If
    End Sub

    Private btnEditVlan As ToolStripButton
    ''' <summary>
    ''' The toolbar click handler takes no arguments. It just opens the VLAN editor for the device
    ''' currently shown.
    ''' </summary>
    Private Sub hEditVlan()
        Me.pOpenVlanEditor()
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean

#End Region

End Class

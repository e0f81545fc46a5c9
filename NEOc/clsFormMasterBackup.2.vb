Imports NEOc.mdlNEOc
Imports NEOc.clsNEOcGUI

Imports MELDAREL.Device.NEO240EN

''' <summary>
''' Hosts a read-only grid of primary/backup master parameters keyed by a hidden ID column. Values
''' change only through clsFormMasterBackupEditor.
''' </summary>
Public Class clsFormMasterBackup : Implements IDisposable
    ' we have to be able to reference Me.frmDatagrid from the CLASS
    ' to get rid of this error, "frmDatagrid" has to be a property.
    Public WithEvents frmDatagrid As clsFrmDatagridTemplate = Nothing

    Private frmMasterBackupEditor As clsFormMasterBackupEditor = Nothing

    Private _disposed As Boolean = False

    ' This variable marks if the content in the presentation layer has to be updated.
    ' If the datagridview has been added a new tag, set it to true.
    Private _needDataRefresh As Boolean = True

    ' variables which will be used to save state of the datagridview
    Private _selectedRow As Integer = 0
    Private Enum COLS As Integer
        ID = 0
        PARAMETER = 1
        VALUE = 2
        FILL = 3
    End Enum

    Private _oldCellVal As Object = Nothing

    Private _sortingColumn As DataGridViewColumn
    Private _sortDirection As Object

    Private _showDeviceKey As String = String.Empty
    Private btnEditMasterBackup As ToolStripButton


    Public Sub New()
        frmDatagrid = New clsFrmDatagridTemplate
        With frmDatagrid
            ' TopLevel must be False for this form to be placed inside another control.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()
            ' Form title
            .lblTopBarTitle.Text = String.Empty
            .pnlTopBar.Height = 25
            With .dgvShowInfo
                ' Settings related with edition. We allow to edit from any keystroke
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True
                ' Allow click by full row
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                ' Do not allow to add rows manually
                .AllowUserToAddRows = False
                ' Automatically resize the heigth of every new row. It will be done whenever the cell content
                ' exceeders the column size
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                ' Only a row can be selected at the display
                .MultiSelect = False
                ' Allow the resize of columns at will
                .AllowUserToResizeColumns = True
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                ' Define columns, set their content format and PADDING
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                ' Columns are read back by index through COLS, so they must be added in the order
                ' of the enum values.
                .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
                With .Columns(COLS.ID)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 75
                    .FillWeight = 75
                    .SortMode = DataGridViewColumnSortMode.Automatic
                    ' The ID column is hidden but still holds the key that pAddMasterBackupEntry
                    ' matches rows on and pSortCompare sorts by.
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

            ' Create toobar to add panel buttons
            With .tsToolBar

                '                       EDIT MASTER BACKUP CONFIGURATION BUTTON *********************************************************
                btnEditMasterBackup = New ToolStripButton
                With btnEditMasterBackup
                    .Image = My.Resources.Resources.editIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.NeoPlusMasterBackupConfiguracion & My.Resources.StringResources.PuntosSuspensivos
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(0, 0, 1, 0)
                    .AutoSize = True
                    .Height = 22
                    ' Assign event function
                    AddHandler .Click, AddressOf hEditMasterBackup
                End With
                .Items.Add(btnEditMasterBackup)
                ' The toolbar is made visible because it now holds the edit button.
                frmDatagrid.tsToolBar.Visible = True

            End With

            AddHandler .dgvShowInfo.SortCompare, AddressOf pSortCompare

            .Hide()
        End With
    End Sub
    ' CLOSE DE FORM ******************************************************************************************************************************************************
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Private disposedValue As Boolean
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the disposing path does work. _disposed is set first, so a second Dispose call does
        ' nothing.
        If Not Me._disposed Then
            If disposing Then
                ' mandamos a dispose los recursos manejados
                _disposed = True
                '--------------------------------------------------
                frmDatagrid.Dispose()
            End If
        End If
    End Sub
    ' GET DATA REFRESHED *************************************************************************************************************************************************
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function
    ' SET DATA REFRESHED *************************************************************************************************************************************************
    Public Sub pDataRefreshed(ByVal idCol As Collection)
        ' This acts once per refresh request. The flag is cleared first, and later calls do
        ' nothing until pNeedDataRefresh or pShowList sets it again.
        If _needDataRefresh Then
            _needDataRefresh = False

            ' Pasa el nuevo conjunto de datos que revienen del nivel de calculo y se lo
            ' pasa a la ventana abierta.
            ' No comprobamos si idCol está vacio ya que se le deben quitar filas.
            If Not idCol Is Nothing Then
                ' Remove rows
                If idCol.Count > 0 Then
                    ' Walking from the last row down keeps the indices of rows not yet visited
                    ' valid while rows are removed.
                    For i = frmDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        ' Every row, including the first one, is checked against the refreshed ID set.
                        If frmDatagrid.dgvShowInfo.Rows(i).Index >= 0 Then
                            ' idCol is searched by key, so it must be keyed by the ID as integer
                            ' text. CInt normalises the cell value before the lookup.
                            If Not idCol.Contains(CInt(frmDatagrid.dgvShowInfo.Rows(i).Cells(COLS.ID).Value).ToString) Then
                                frmDatagrid.dgvShowInfo.Rows.Remove(frmDatagrid.dgvShowInfo.Rows(i))
                            End If
                        End If

                    Next

                Else
                    ' If the list has to be cleared, ClearList() will preserve the ADDING row
                    ' by search it.
                    pClearList()
                End If
            Else
                ' If the list has to be cleared, ClearList() will preserve the ADDING row
                ' by search it.
                pClearList()
            End If

        End If
    End Sub
    ' FORCE DATA REFRESH *************************************************************************************************************************************************
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub
    ' ADD ENTRY TO LIST **************************************************************************************************************************************************
    Public Sub pAddMasterBackupEntry(ByVal id As String, ByVal name As String, ByVal value As String)

        ' If exists a row which ID match, it is selected (editing). Else we create a new row (adding).
        Dim existentRow As DataGridViewRow = Nothing
        Dim newRow As Boolean = True
        For Each nRow As DataGridViewRow In frmDatagrid.dgvShowInfo.Rows
            ' Rows are matched on the ID. A matching row is updated in place; otherwise a new row
            ' is appended at the end.
            If nRow.Cells(COLS.ID).Value = id Then
                existentRow = nRow
                newRow = False
                Exit For
            End If
        Next
        If newRow Then
            existentRow = New DataGridViewRow
            existentRow.CreateCells(frmDatagrid.dgvShowInfo)
        End If
        With existentRow
            .Cells(COLS.ID).Value = id
            .Cells(COLS.PARAMETER).Value = name
            .Cells(COLS.VALUE).Value = value
            .Cells(COLS.FILL).Value = String.Empty
        End With
        If newRow Then
            frmDatagrid.dgvShowInfo.Rows.Add(existentRow)
        End If
    End Sub
    ' SHOW LIST AT FORM **************************************************************************************************************************************************
    Public Sub pShowList(ByVal showDeviceKey As String)
        With frmDatagrid.dgvShowInfo
            ' Set the identifier device name to be showed, kind of sys ctrl, timer types and configuration read-only
            _showDeviceKey = showDeviceKey
            ' The title is set on every show, because the constructor leaves it empty.
            frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.NeoPlusMasterBackup & " - " & My.Resources.StringResources.Configuracion
            .Columns(COLS.ID).Visible = False
            ' Editing is offered only while system control is active and
            ' fbGetCurrentSystemTreeNodeKeyIsNeoBackup returns False.
            btnEditMasterBackup.Enabled = General.Sistema.SysStatus.SysCtrlActive And Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
            ' Every column is read-only. Values change only through the editor opened from the
            ' toolbar button.
            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.PARAMETER).ReadOnly = True
            .Columns(COLS.VALUE).ReadOnly = True
            .Columns(COLS.FILL).ReadOnly = True
            frmDatagrid.Show()
            ' Force new read of tags
            pNeedDataRefresh()
            frmDatagrid.dgvShowInfo.ClearSelection()
            pRaiseStartRefresh()
        End With

    End Sub
    ' HIDE FORM **********************************************************************************************************************************************************
    Public Sub pHideList()
        frmDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub
    ' EMPTY LIST *********************************************************************************************************************************************************
    Public Sub pClearList()
        ' resets the visible windows and saves the "state" of the sorting
        While frmDatagrid.dgvShowInfo.Rows.Count > 0
            ' Count > 0 removes every row, so an empty or Nothing idCol leaves the grid empty.
            frmDatagrid.dgvShowInfo.Rows.RemoveAt(frmDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        ' Save the dgv state
        _sortingColumn = frmDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmDatagrid.dgvShowInfo.SortOrder

    End Sub
    ' GET IF VISIBLE *****************************************************************************************************************************************************
    Public Function fbIsVisible() As Boolean
        Return frmDatagrid.Visible
    End Function
    ' GET EDITION MODE ***************************************************************************************************************************************************
    Public Function fbIsInEditMode() As Boolean
        Return frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function
    ' GET SELECTED DEVICE ************************************************************************************************************************************************
    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    ' OPEN MASTER BACKUP EDITOR FORM *************************************************************************************************************************************
    Public Sub pOpenMasterBackupEditor()
        ' A failure while reading the settings is reported to the user, and no editor is opened.
        Try
            Dim freqSubscription As Boolean
            Dim mainMasterIP As String
            Dim backupMasterIP As String

            ' The settings are always read from the NEO_PLUS equipment, whatever _showDeviceKey
            ' holds.
            With General.Sistema.getEquipmentNEO(CInt(Sys.SYSCTRL_SELECTION.NEO_PLUS)).DLLReference.NeoConfig.deviceInfo.masterBkpConfig
                freqSubscription = .enable
                mainMasterIP = String.Join(".", .MainMasterIP)                  'copy ip to be displayed
                backupMasterIP = String.Join(".", .BackupMasterIP)
            End With
            ' Each call builds a new editor and replaces the reference, so
            ' pCloseMasterBackupEditor only reaches the latest one.
            frmMasterBackupEditor = New clsFormMasterBackupEditor(freqSubscription, mainMasterIP, backupMasterIP)
            frmMasterBackupEditor.pShow()

        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.StringResources.NeoPlusMasterBackup, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ' CLOSE EDIT FORM ****************************************************************************************************************************************************
    Public Sub pCloseMasterBackupEditor()
        ' This must follow a successful pOpenMasterBackupEditor. Before that,
        ' frmMasterBackupEditor is Nothing.
        frmMasterBackupEditor.pWindowClose()
    End Sub

    ' REQUEST REFRESH ****************************************************************************************************************************************************
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseFlexNetStartRefresh(My.Resources.StringResources.ActualizandoMasterBackupConfig)
    End Sub
    ' REQUEST STOP REFRESH ***********************************************************************************************************************************************
    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseFlexNetStopRefresh()
    End Sub

    ' SORT COMPARE *******************************************************************************************************************************************************
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs)
        ' Sort based on the ID column.
        If e.Column.Index = COLS.ID Then
            ' IDs are compared as integers, so "10" sorts after "9". An empty or non-numeric ID
            ' cannot be converted here.
            Dim cadena1 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value
            Dim cadena2 As Integer = frmDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value
            '-----------------------------------------------------------------------
            If cadena1 > cadena2 Then
                e.SortResult = 1
            ElseIf cadena2 > cadena1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            ' Only the ID column is handled. The other columns are not sortable, and ID is hidden,
            ' so its header cannot be clicked to sort.
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Handles the toolbar button's Click. AddHandler accepts this parameterless signature through
    ''' relaxed delegate conversion.
    ''' </summary>
    Private Sub hEditMasterBackup()
        pOpenMasterBackupEditor()
    End Sub

End Class

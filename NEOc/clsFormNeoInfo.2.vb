' Shows device information for controllers or extensions in a grid hosted inside a child form, and
' turns toolbar and cell actions into calls on clsNEOcGUI's raise methods. pShowList sets up the
' view (info or configuration, controller or extension), rebuilds the toolbar and raises a
' start-refresh. Rows are then added or updated one at a time through pAddNeoInfoEntry, matched by
' the ID column. pDataRefreshed removes rows whose IDs are absent and re-sorts the grid. The
' _needDataRefresh flag links these steps: show, add and refresh requests set it, and
' pDataRefreshed clears it, so pruning runs once per request. Only edits to the place column are
' reported, and only when the value changed.
Option Explicit On
Option Infer Off

Public Class clsFormNeoInfo
    Implements IDisposable

    ''' <summary>
    ''' Each member's value is used as a column index through Columns(COLS.x), so the Columns.Add
    ''' calls in the constructor must follow this exact order. Adding, removing or reordering a
    ''' member without changing those calls would point every later lookup at the wrong column.
    ''' </summary>
    Private Enum COLS
        ID
        FLEXID
        DEVICE
        STATUS
        PLACE
        SN
        SO
        AP
        IP
        MAC
        GW
        OUTPUTS
        EPORT
    End Enum

    ''' <summary>
    ''' The hosted grid form. Every method here reaches the grid, toolbar and title label through
    ''' it, and Dispose disposes it.
    ''' </summary>
    Public WithEvents frmNeoInfoDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts True so that the first pDataRefreshed call after construction does its pruning and
    ''' sorting.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _selectedRow As Integer = 0
    Private _oldCellVal As Object = Nothing
    ''' <summary>
    ''' Together with _sortDirection, this holds the sort column and order. pDoSort and pClearList
    ''' reread both from the grid, and pDoSort falls back to FLEXID ascending, the same defaults the
    ''' constructor sets.
    ''' </summary>
    Private _sortingColumn As DataGridViewColumn
    ''' <summary>
    ''' Declared As Object but only ever given SortOrder values, from the constructor, from the
    ''' grid's SortOrder and from pDoSort's defaulting.
    ''' </summary>
    Private _sortDirection As Object
    ''' <summary>
    ''' Key of the device being shown. It is stored by pShowList and returned unchanged by
    ''' fsWhichDevice.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty
    ''' <summary>
    ''' _isConfig selects configuration mode over info mode, and _isExt selects extensions over
    ''' controllers. Both are set by pShowList and drive toolbar content, selection rules, and which
    ''' add or remove events are raised.
    ''' </summary>
    Private _isConfig As Boolean = False
    Private _isExt As Boolean = False
    Private _isNeoBackup As Boolean = False

    ' TOP TOOL BAR - BUTONs
    Private btnNEOAdd As ToolStripButton
    Private lblNEOmodel As ToolStripLabel
    Private cbxNEOmodel As ToolStripComboBox
    Private lblNEOip As ToolStripLabel
    Private tbxNEOip As ToolStripTextBox

    Private btnExtensionDiscover As ToolStripButton
    Private chkExtensionIPrange As ToolStripCheckBox
    Private lblExtensionIPfrom As ToolStripLabel
    Private tbxExtensionIPfrom As ToolStripTextBox
    Private lblExtensionIPto As ToolStripLabel
    Private tbxExtensionIPto As ToolStripTextBox

    Private btnNEOremove As ToolStripButton
    Private btnExtensionUnlink As ToolStripButton
    Private sepSeparatorAux1 As ToolStripSeparator

    Private sepSeparatorAux2 As ToolStripSeparator

    Private sepSeparatorAux3 As ToolStripSeparator

    ''' <summary>
    ''' Builds every toolbar item and all grid columns once and wires their handlers, but adds no
    ''' item to the toolbar. pShowList chooses and adds the items each time the view is shown.
    ''' </summary>
    Public Sub New()

        frmNeoInfoDatagrid = New clsFrmDatagridTemplate
        frmNeoInfoDatagrid.TopLevel = False
        frmNeoInfoDatagrid.Dock = DockStyle.Fill
        frmNeoInfoDatagrid.Hide()
        frmNeoInfoDatagrid.lblTopBarTitle.Text = String.Empty
        frmNeoInfoDatagrid.pnlTopBar.Height = 25
        frmNeoInfoDatagrid.Font = CustomFont.GetInstance(9, FontStyle.Regular)

        With frmNeoInfoDatagrid.tsToolBar
            ' Shared label padding and text box margin, so all labels and IP boxes line up
            ' vertically in the 25-pixel top bar.
            Dim labelPadding As Padding = New Padding(0, 4, 8, 0)
            Dim marginOffset As Integer = 4
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)

            btnNEOAdd = New ToolStripButton
            With btnNEOAdd
                .Image = My.Resources.addIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = 22
                .Text = My.Resources.StringResources.AñadirExtension
                .TextImageRelation = TextImageRelation.ImageBeforeText
            End With
            AddHandler btnNEOAdd.Click, AddressOf hAddNEO

            lblNEOmodel = New ToolStripLabel
            With lblNEOmodel
                .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                .Text = My.Resources.StringResources.ModeloDeEquipo & ":"
                .TextAlign = ContentAlignment.MiddleCenter
                .Padding = labelPadding
            End With

            cbxNEOmodel = New ToolStripComboBox
            With cbxNEOmodel
                .Padding = New Padding(0)
                .ComboBox.Padding = New Padding(0)
                .Height = 20
                .ComboBox.Height = 20
                .ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                ' Starts with the extension models. pShowList clears and refills this list each
                ' time a configuration view is shown.
                .ComboBox.Items.AddRange(COMBO_OPS_SYS_EXT_MODELS)
                .ComboBox.SelectedIndex = 0
                .FlatStyle = FlatStyle.Flat
                .ComboBox.FlatStyle = FlatStyle.Flat
            End With

            lblNEOip = New ToolStripLabel
            With lblNEOip
                .Text = My.Resources.StringResources.DireccionIP & ":"
                .TextAlign = ContentAlignment.MiddleCenter
                .Padding = labelPadding
            End With

            tbxNEOip = New ToolStripTextBox
            With tbxNEOip
                .Text = "192.168.0.3"
                .TextBoxTextAlign = HorizontalAlignment.Center
                .BorderStyle = BorderStyle.None
                .Margin = New Padding(marginOffset)
            End With
            ' Pressing Enter in this box triggers the add button (see hExtensionIPkeyUp).
            AddHandler tbxNEOip.KeyUp, AddressOf hExtensionIPkeyUp

            sepSeparatorAux1 = New ToolStripSeparator
            sepSeparatorAux1.Margin = New Padding(10, 0, 10, 0)

            btnExtensionDiscover = New ToolStripButton
            With btnExtensionDiscover
                .Image = My.Resources.searchIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = 22
                .Text = My.Resources.StringResources.Descubrir
            End With
            AddHandler btnExtensionDiscover.Click, AddressOf hLaunchFlexnetDiscover

            chkExtensionIPrange = New ToolStripCheckBox
            With chkExtensionIPrange
                .Text = My.Resources.StringResources.RangoIP & ":"
                .Checked = False
                .Margin = New Padding(10, 2, 0, 0)
            End With
            AddHandler chkExtensionIPrange.CheckedChanged, AddressOf hIPrangeCheckedChange

            ' The range labels and boxes start disabled to match the unchecked range box.
            ' hIPrangeCheckedChange keeps them in step afterwards.
            lblExtensionIPfrom = New ToolStripLabel
            With lblExtensionIPfrom
                .Text = My.Resources.StringResources.desde
                .Enabled = False
                .TextAlign = ContentAlignment.MiddleCenter
                .Padding = labelPadding
            End With

            tbxExtensionIPfrom = New ToolStripTextBox
            With tbxExtensionIPfrom
                .Text = "192.168.0.1"
                .TextBoxTextAlign = HorizontalAlignment.Center
                .Enabled = False
                .BorderStyle = BorderStyle.None
                .Margin = New Padding(marginOffset)
            End With

            lblExtensionIPto = New ToolStripLabel
            With lblExtensionIPto
                .Text = My.Resources.StringResources.hasta
                .Enabled = False
                .TextAlign = ContentAlignment.MiddleCenter
                .Padding = labelPadding
            End With

            tbxExtensionIPto = New ToolStripTextBox
            With tbxExtensionIPto
                .Text = "192.168.0.254"
                .TextBoxTextAlign = HorizontalAlignment.Center
                .Enabled = False
                .BorderStyle = BorderStyle.None
                .Margin = New Padding(marginOffset)
            End With

            sepSeparatorAux2 = New ToolStripSeparator
            sepSeparatorAux2.Margin = New Padding(10, 0, 10, 0)

            btnNEOremove = New ToolStripButton
            With btnNEOremove
                .Image = My.Resources.deleteIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = 22
                .Text = My.Resources.StringResources.EliminarSeleccionados
                ' Stays disabled until pSelectionChanged sees a selected row in configuration
                ' mode.
                .Enabled = False
            End With
            AddHandler btnNEOremove.Click, AddressOf hRemoveNEO

            sepSeparatorAux3 = New ToolStripSeparator
            sepSeparatorAux3.Margin = New Padding(10, 0, 10, 0)

            btnExtensionUnlink = New ToolStripButton
            With btnExtensionUnlink
                .Image = My.Resources.disconnectIcon
                .ImageAlign = ContentAlignment.MiddleLeft
                .AutoSize = True
                .Height = 22
                .Text = My.Resources.StringResources.LiberarExtensiones
                .Enabled = False
            End With
            AddHandler btnExtensionUnlink.Click, AddressOf hUnlinkExtensions
        End With

        With frmNeoInfoDatagrid.dgvShowInfo
            ' Editing starts on a keystroke or through pEditCell on double-click. pShowList's
            ' ReadOnly settings decide which cells can actually change.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = False
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            ' Columns use Fill mode, so each FillWeight sets its share of the width. For example,
            ' DEVICE at 150 gets twice the width of OUTPUTS at 75. ID is left out of the fill and
            ' hidden.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .Columns.Add(CStr(COLS.ID), My.Resources.StringResources.Id)
            With .Columns(COLS.ID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
                ' The hidden ID column is matched by pAddNeoInfoEntry and pDataRefreshed, and its
                ' cell Tag holds the key sent with place edits and controller removal.
                .Visible = False
            End With

            .Columns.Add(CStr(COLS.FLEXID), My.Resources.StringResources.FlexNet & " " & My.Resources.StringResources.Id)
            With .Columns(COLS.FLEXID)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.DEVICE), My.Resources.StringResources.Equipo)
            With .Columns(COLS.DEVICE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.STATUS), My.Resources.StringResources.Estado)
            With .Columns(COLS.STATUS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.PLACE), My.Resources.StringResources.Ubicación)
            With .Columns(COLS.PLACE)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 150
                .FillWeight = 150
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' Place text typed by the user is capped at 30 characters. Values set from code
            ' through pAddNeoInfoEntry are not limited by this.
            CType(.Columns(COLS.PLACE), DataGridViewTextBoxColumn).MaxInputLength = 30

            .Columns.Add(CStr(COLS.SN), My.Resources.StringResources.SN)
            With .Columns(COLS.SN)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 110
                .FillWeight = 110
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.SO), My.Resources.StringResources.SO)
            With .Columns(COLS.SO)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 110
                .FillWeight = 110
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.AP), My.Resources.StringResources.AP)
            With .Columns(COLS.AP)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 130
                .FillWeight = 130
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.IP), My.Resources.StringResources.DireccionIP)
            With .Columns(COLS.IP)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.MAC), My.Resources.StringResources.DireccionMAC)
            With .Columns(COLS.MAC)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 125
                .FillWeight = 125
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.GW), My.Resources.StringResources.PuertaEnlace)
            With .Columns(COLS.GW)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 100
                .FillWeight = 100
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.OUTPUTS), My.Resources.StringResources.Salidas)
            With .Columns(COLS.OUTPUTS)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            .Columns.Add(CStr(COLS.EPORT), My.Resources.StringResources.eCloudEPort)
            With .Columns(COLS.EPORT)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Width = 75
                .FillWeight = 75
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With

            ' Default sort of FLEXID ascending, the same fallback pDoSort applies when the grid
            ' has no sorted column.
            _sortingColumn = .Columns(COLS.FLEXID)
            _sortDirection = SortOrder.Ascending
        End With

        ' pCellBeginEdit records the old value and pCellEndEdit compares against it, so both
        ' handlers must stay attached for place-change events to be raised.
        AddHandler frmNeoInfoDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmNeoInfoDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
        AddHandler frmNeoInfoDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmNeoInfoDatagrid.evSortCompare, AddressOf pSortCompare
        AddHandler frmNeoInfoDatagrid.evSelectionChanged, AddressOf pSelectionChanged

        frmNeoInfoDatagrid.Hide()

    End Sub

    ''' <summary>
    ''' Dispose
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Dispose
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The guard makes repeated Dispose calls harmless once the form has been disposed.
        If Not _disposed Then
            If disposing Then
                ' Dispose managed resources here
                _disposed = True
                frmNeoInfoDatagrid.Dispose()

            End If

            ' Dispose unmanaged resources here
        End If
    End Sub

    ''' <summary>
    ''' Lets outside code ask whether a refresh is pending. The flag is set by pNeedDataRefresh,
    ''' pRaiseStartRefresh, pRequestItemList, pShowList and hAddNEO.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Removes rows whose ID is missing from idCol, then re-sorts. It runs only while a refresh is
    ''' pending and clears the flag first, so a second call without a new request does nothing.
    ''' idCol is searched by key with Contains, so its keys must be the IDs as integer strings. For
    ''' example, with rows holding IDs 3, 5 and 7 and keys "3" and "7", only row 5 is removed. A
    ''' Nothing or empty collection clears the whole grid.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)

        If _needDataRefresh Then
            Dim oRow As DataGridViewRow
            _needDataRefresh = False

            If (idCol IsNot Nothing) Then
                If idCol.Count > 0 Then
                    ' Iterates backwards so that removing a row does not shift rows that have not
                    ' been visited yet.
                    For i As Integer = (frmNeoInfoDatagrid.dgvShowInfo.Rows.Count - 1) To 0 Step -1
                        oRow = frmNeoInfoDatagrid.dgvShowInfo.Rows(i)
                        ' Rows with no ID value are never removed here.
                        If Not oRow.Cells(COLS.ID).Value Is Nothing Then
                            If Not (idCol.Contains(CInt(oRow.Cells(COLS.ID).Value).ToString)) Then
                                frmNeoInfoDatagrid.dgvShowInfo.Rows.Remove(oRow)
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
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Reapplies the grid's current sort after rows change, keeping the user's chosen column and
    ''' order. It is skipped while a cell is being edited, so a pending edit is not disturbed.
    ''' </summary>
    Private Sub pDoSort()
        If Not frmNeoInfoDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
            Dim direction As ComponentModel.ListSortDirection

            _sortingColumn = frmNeoInfoDatagrid.dgvShowInfo.SortedColumn
            _sortDirection = frmNeoInfoDatagrid.dgvShowInfo.SortOrder

            ' With no sorted column yet, or SortOrder.None, it falls back to FLEXID ascending.
            If _sortingColumn Is Nothing Then
                _sortingColumn = frmNeoInfoDatagrid.dgvShowInfo.Columns(COLS.FLEXID)
            End If

            If _sortDirection = SortOrder.None Then
                _sortDirection = SortOrder.Ascending
            End If

            If _sortDirection = SortOrder.Descending Then
                direction = System.ComponentModel.ListSortDirection.Descending
            Else
                direction = System.ComponentModel.ListSortDirection.Ascending
            End If
            ' Any exception thrown by Sort is caught and ignored, which leaves the rows in their
            ' current order.
            Try
                frmNeoInfoDatagrid.dgvShowInfo.Sort(_sortingColumn, direction)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Updates the row whose ID cell equals id, or builds a new row when none matches, so repeated
    ''' calls for the same device refresh it in place. key goes into the ID cell's Tag and is later
    ''' sent for place edits and controller removal. A new row is added to the grid only after all
    ''' its cells are filled.
    ''' </summary>
    Public Sub pAddNeoInfoEntry(key As String, id As String, flexnetId As String, device As String, status As String, place As String, sn As String, so As String, ap As String, ip As String, mac As String, gw As String, outs As String, eport As String)

        Dim oRow As DataGridViewRow = Nothing
        Dim add As Boolean = True

        For Each dataRow As DataGridViewRow In frmNeoInfoDatagrid.dgvShowInfo.Rows
            If (dataRow.Cells(COLS.ID).Value = id) Then
                oRow = dataRow
                add = False
                Exit For
            End If
        Next

        If add Then
            oRow = New DataGridViewRow
            oRow.CreateCells(frmNeoInfoDatagrid.dgvShowInfo)
        End If

        ' parche para corregir problema 0x00
        Dim Strip_byteArr As Byte() = New Byte(0) {0}
        Dim Strip_tag As Char = System.Text.Encoding.ASCII.GetChars(Strip_byteArr)(0)
        Dim Strip_Index As Integer = place.IndexOf(Strip_tag)
        If (Strip_Index > 0) Then
            place = place.Remove(Strip_Index)
        ElseIf (Strip_Index = 0) Then
            place = String.Empty
        End If

        With oRow
            .Cells(COLS.ID).Value = id
            .Cells(COLS.ID).Tag = key
            .Cells(COLS.FLEXID).Value = flexnetId
            .Cells(COLS.DEVICE).Value = device
            .Cells(COLS.STATUS).Value = status
            .Cells(COLS.PLACE).Value = place.TrimEnd
            .Cells(COLS.SN).Value = sn
            .Cells(COLS.SO).Value = so
            .Cells(COLS.AP).Value = ap
            .Cells(COLS.IP).Value = ip
            .Cells(COLS.MAC).Value = mac
            .Cells(COLS.GW).Value = gw
            .Cells(COLS.OUTPUTS).Value = outs
            .Cells(COLS.EPORT).Value = eport
        End With

        If (add) Then
            frmNeoInfoDatagrid.dgvShowInfo.Rows.Add(oRow)
        End If

    End Sub

    ''' <summary>
    ''' Sets the view for either info or configuration of controllers or extensions, then shows the
    ''' form and starts a refresh. The grid and toolbar are locked when system control is inactive
    ''' or the selected tree node is a backup. Every call rebuilds the toolbar items and the model
    ''' list, so toggling between modes leaves no items from the previous mode behind.
    ''' </summary>
    Public Sub pShowList(isExt As Boolean, isConfig As Boolean, showDeviceKey As String)

        With frmNeoInfoDatagrid.dgvShowInfo

            Dim wasExt As Boolean = False

            _showDeviceKey = showDeviceKey
            _isNeoBackup = appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup

            ' Grid-level ReadOnly overrides the column settings below, so even the place column
            ' cannot be edited while this is True.
            .ReadOnly = (Not General.Sistema.SysStatus.SysCtrlActive) Or _isNeoBackup
            frmNeoInfoDatagrid.tsToolBar.Enabled = General.Sistema.SysStatus.SysCtrlActive And (Not _isNeoBackup)
            frmNeoInfoDatagrid.dgvShowInfo.Columns(COLS.EPORT).Visible = False

            _isConfig = isConfig
            wasExt = _isExt
            _isExt = isExt

            If isConfig Then
                frmNeoInfoDatagrid.tsToolBar.Items.Clear()
                ' The extension toolbar adds discovery, the IP range fields and unlink. The
                ' controller toolbar has only add and remove.
                If (isExt) Then
                    frmNeoInfoDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnNEOAdd, lblNEOmodel, cbxNEOmodel, lblNEOip, tbxNEOip, sepSeparatorAux1, btnExtensionDiscover, chkExtensionIPrange, lblExtensionIPfrom, tbxExtensionIPfrom, lblExtensionIPto, tbxExtensionIPto, sepSeparatorAux2, btnNEOremove, sepSeparatorAux3, btnExtensionUnlink})
                Else
                    frmNeoInfoDatagrid.tsToolBar.Items.AddRange(New ToolStripItem() {btnNEOAdd, lblNEOmodel, cbxNEOmodel, lblNEOip, tbxNEOip, btnNEOremove})
                End If

                ' The plus models come first, so index 0 selects the first plus model, and hAddNEO
                ' checks the regular list before the plus list.
                cbxNEOmodel.Items.Clear()
                If (isExt) Then
                    btnNEOAdd.Text = My.Resources.StringResources.AñadirExtension
                    frmNeoInfoDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Extensiones & " - " & My.Resources.StringResources.Configuracion
                    cbxNEOmodel.Items.AddRange(COMBO_OPS_SYS_EXT_PLUS_MODELS)
                    cbxNEOmodel.Items.AddRange(COMBO_OPS_SYS_EXT_MODELS)
                    cbxNEOmodel.SelectedIndex = 0
                Else
                    btnNEOAdd.Text = My.Resources.StringResources.AñadirControlador
                    frmNeoInfoDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Controladores & " - " & My.Resources.StringResources.Configuracion
                    cbxNEOmodel.Items.AddRange(COMBO_OPS_SYS_CTRL_PLUS_MODELS)
                    cbxNEOmodel.Items.AddRange(COMBO_OPS_SYS_CTRL_MODELS)
                    cbxNEOmodel.SelectedIndex = 0
                End If

                If wasExt <> _isExt Then
                    cbxNEOmodel.SelectedIndex = 0
                End If

                ' Several rows can be selected only in extension configuration. hRemoveNEO's
                ' controller path acts on exactly one selected row.
                .MultiSelect = _isExt

            Else
                .MultiSelect = False
                frmNeoInfoDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Info
            End If

            frmNeoInfoDatagrid.tsToolBar.Visible = isConfig
            frmNeoInfoDatagrid.tsToolBar.Refresh()

            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.DEVICE).ReadOnly = True
            .Columns(COLS.STATUS).ReadOnly = True
            ' The status column is shown only for extensions.
            .Columns(COLS.STATUS).Visible = _isExt
            ' Place is the only column that can become editable, and only in configuration mode.
            .Columns(COLS.PLACE).ReadOnly = Not isConfig
            .Columns(COLS.SN).ReadOnly = True
            .Columns(COLS.SO).ReadOnly = True
            .Columns(COLS.AP).ReadOnly = True
            .Columns(COLS.IP).ReadOnly = True
            .Columns(COLS.MAC).ReadOnly = True
            .Columns(COLS.GW).ReadOnly = True
            .Columns(COLS.FLEXID).ReadOnly = True
            .Columns(COLS.OUTPUTS).ReadOnly = True
            .Columns(COLS.EPORT).ReadOnly = True

            frmNeoInfoDatagrid.Show()
            pNeedDataRefresh()
            frmNeoInfoDatagrid.dgvShowInfo.ClearSelection()

        End With

        ' Raises the start event, which sets the refresh flag again, so pDataRefreshed will prune
        ' once the new data arrives.
        pRaiseStartRefresh()

    End Sub

    ''' <summary>
    ''' Hides the grid and raises the stop-refresh event, the counterpart of pShowList's start.
    ''' </summary>
    Public Sub pHideList()

        frmNeoInfoDatagrid.Hide()
        pRaiseStopRefresh()

    End Sub

    ''' <summary>
    ''' Removes rows one at a time from the end until none are left, then records the grid's current
    ''' sort. That sort may be empty; pDoSort then falls back to its defaults.
    ''' </summary>
    Public Sub pClearList()

        While frmNeoInfoDatagrid.dgvShowInfo.Rows.Count > 0
            frmNeoInfoDatagrid.dgvShowInfo.Rows.RemoveAt(frmNeoInfoDatagrid.dgvShowInfo.Rows.Count - 1)
        End While

        _sortingColumn = frmNeoInfoDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmNeoInfoDatagrid.dgvShowInfo.SortOrder

    End Sub

    Public Function fbIsVisible() As Boolean
        fbIsVisible = frmNeoInfoDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return frmNeoInfoDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    ''' <summary>
    ''' True only in controller configuration mode.
    ''' </summary>
    Public Function fbIsNEOmasterConfig()
        Return (Not _isExt) And _isConfig
    End Function

    ''' <summary>
    ''' Turns on or off the controls that need an online connection. Unlink is enabled only when at
    ''' least one row is selected, and the range boxes only when the range check box is both enabled
    ''' and checked. The range labels are left unchanged.
    ''' </summary>
    Public Sub pEnableOnlineControls(enable As Boolean)

        If (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count >= 1) Then
            btnExtensionUnlink.Enabled = enable
        Else
            btnExtensionUnlink.Enabled = False
        End If

        btnExtensionDiscover.Enabled = enable
        chkExtensionIPrange.Enabled = enable
        tbxExtensionIPfrom.Enabled = chkExtensionIPrange.Enabled And chkExtensionIPrange.Checked
        tbxExtensionIPto.Enabled = chkExtensionIPrange.Enabled And chkExtensionIPrange.Checked

    End Sub

    ''' <summary>
    ''' Sets the refresh flag and raises the start event with the updating-info message.
    ''' pRequestItemList does the same through pNeedDataRefresh.
    ''' </summary>
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True
        clsNEOcGUI.raiseNeoInfoStartRefresh(My.Resources.StringResources.ActualizandoInfoEquipo)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseNeoInfoStopRefresh()
    End Sub

    Private Sub pRequestItemList()
        pNeedDataRefresh()
        clsNEOcGUI.raiseNeoInfoStartRefresh(My.Resources.StringResources.ActualizandoInfoEquipo)
    End Sub

    '********************************
    ' BASIC EVENT HANDLERS
    '********************************
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        ' RowIndex -1 is the header row, so a double-click there does not start an edit.
        If e.RowIndex <> -1 Then
            With frmNeoInfoDatagrid.dgvShowInfo
                ' True selects all of the cell's text when editing begins.
                .BeginEdit(True)
            End With
        End If
    End Sub

    Private Sub pCellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        ' Saves the value before editing so pCellEndEdit can tell whether it changed.
        _oldCellVal = frmNeoInfoDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub

    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)

        ' Raises the place-edit event with the row's key from the ID cell Tag and the new text,
        ' but only when the place value differs from the one saved at edit start. Edits to other
        ' columns raise nothing.
        With frmNeoInfoDatagrid.dgvShowInfo.Rows(e.RowIndex)
            Dim newVal As Object

            newVal = .Cells(e.ColumnIndex).Value

            If (_oldCellVal <> newVal) Then
                Select Case e.ColumnIndex
                    Case COLS.PLACE
                        clsNEOcGUI.raiseNeoInfoEditPlace(.Cells(COLS.ID).Tag, .Cells(COLS.PLACE).Value)
                    Case Else
                        ' DO NOTHING
                End Select
            End If
        End With

    End Sub

    ''' <summary>
    ''' Compares ID and FLEXID as integers so that, for example, "10" sorts after "9", not before it
    ''' as text would. Equal numbers give 0. Other columns are left to the grid's default comparison
    ''' because Handled stays False for them.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs)

        ' Try to sort based on the numeric values.
        If (e.Column.Index = COLS.ID) Or (e.Column.Index = COLS.FLEXID) Then
            Dim iA, iB As Integer

            iA = CInt(frmNeoInfoDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value)
            iB = CInt(frmNeoInfoDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value)

            If (iA > iB) Then
                e.SortResult = 1
            ElseIf (iB > iA) Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' In configuration mode, remove and unlink follow whether any row is selected. Outside
    ''' configuration mode, selection is cleared as soon as it happens, so no row stays selected in
    ''' the info view.
    ''' </summary>
    Private Sub pSelectionChanged(sender As Object, e As EventArgs)
        If (_isConfig = True) Then
            If (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count >= 1) Then
                btnNEOremove.Enabled = True
                btnExtensionUnlink.Enabled = True
            Else
                btnNEOremove.Enabled = False
                btnExtensionUnlink.Enabled = False
            End If
        Else
            frmNeoInfoDatagrid.dgvShowInfo.ClearSelection()
        End If
    End Sub

    ''' <summary>
    ''' Swaps the check box icon and enables the range boxes and labels together with the checked
    ''' state.
    ''' </summary>
    Private Sub hIPrangeCheckedChange(sender As Object, e As EventArgs)
        With chkExtensionIPrange
            If (.Checked) Then
                .Image = My.Resources.applyIcon
            Else
                .Image = My.Resources.CancelIcon
            End If

            tbxExtensionIPfrom.Enabled = .Checked
            lblExtensionIPfrom.Enabled = .Checked
            tbxExtensionIPto.Enabled = .Checked
            lblExtensionIPto.Enabled = .Checked
        End With
    End Sub

    ''' <summary>
    ''' Finds the device kind from which model list contains the combo text: regular lists give the
    ''' plain kind and plus lists give the "plus" kind. If the text is in neither list, nothing is
    ''' raised. The refresh flag is set in every case.
    ''' </summary>
    Private Sub hAddNEO()

        If (_isExt) Then
            If (Array.IndexOf(COMBO_OPS_SYS_EXT_MODELS, cbxNEOmodel.Text) >= 0) Then
                clsNEOcGUI.raiseAddNewEquipment("neoextension", tbxNEOip.Text, fsGetInnerModelNamesFromScreenModelNames(cbxNEOmodel.Text))
            ElseIf (Array.IndexOf(COMBO_OPS_SYS_EXT_PLUS_MODELS, cbxNEOmodel.Text) >= 0) Then
                clsNEOcGUI.raiseAddNewEquipment("neoextensionplus", tbxNEOip.Text, fsGetInnerModelNamesFromScreenModelNames(cbxNEOmodel.Text))
            End If
        Else
            If (Array.IndexOf(COMBO_OPS_SYS_CTRL_MODELS, cbxNEOmodel.Text) >= 0) Then
                clsNEOcGUI.raiseAddNewEquipment("neomaster", tbxNEOip.Text, fsGetInnerModelNamesFromScreenModelNames(cbxNEOmodel.Text))
            ElseIf (Array.IndexOf(COMBO_OPS_SYS_CTRL_PLUS_MODELS, cbxNEOmodel.Text) >= 0) Then
                clsNEOcGUI.raiseAddNewEquipment("neomasterplus", tbxNEOip.Text, fsGetInnerModelNamesFromScreenModelNames(cbxNEOmodel.Text))
            End If
        End If

        pNeedDataRefresh()

    End Sub

    ''' <summary>
    ''' Extensions are removed by FLEXID, and every selected row is sent in one call. A controller
    ''' is removed by its key from the ID cell Tag, and only when exactly one row is selected.
    ''' </summary>
    Private Sub hRemoveNEO()
        If (_isExt) Then
            If (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count > 0) Then
                Dim serials(frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count - 1) As String
                For i As Integer = 0 To (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count - 1)
                    serials(i) = frmNeoInfoDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.FLEXID).Value
                Next
                clsNEOcGUI.raiseRemoveNEOextensions(serials)
            End If
        Else
            If (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count = 1) Then
                clsNEOcGUI.raiseRemoveNEOmaster(frmNeoInfoDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Tag)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends the FLEXID of every selected row in one unlink call. Nothing is raised when no row is
    ''' selected.
    ''' </summary>
    Private Sub hUnlinkExtensions()
        If (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count > 0) Then
            Dim serials(frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count - 1) As String
            For i As Integer = 0 To (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count - 1)
                serials(i) = frmNeoInfoDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.FLEXID).Value
            Next
            clsNEOcGUI.raiseUnlinkNEOextensions(serials)
        End If
    End Sub

    ''' <summary>
    ''' With the range box unchecked, empty strings are sent for both ends instead of the range box
    ''' contents.
    ''' </summary>
    Private Sub hLaunchFlexnetDiscover()
        If (chkExtensionIPrange.Checked) Then
            clsNEOcGUI.raiseLaunchFlexnetDiscover(tbxExtensionIPfrom.Text, tbxExtensionIPto.Text)
        Else
            clsNEOcGUI.raiseLaunchFlexnetDiscover(String.Empty, String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Enter in the IP box acts like clicking the add button. Handled is set for every key, not
    ''' only Enter.
    ''' </summary>
    Private Sub hExtensionIPkeyUp(sender As Object, e As KeyEventArgs)
        If (e.KeyCode = Keys.Enter) Then
            btnNEOAdd.PerformClick()
        End If
        e.Handled = True
    End Sub

End Class

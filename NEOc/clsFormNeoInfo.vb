''' <summary>
''' Wraps a hidden, embeddable datagrid form that lists controllers or extensions, one row per
''' device, and in config mode adds a toolbar for adding, removing, discovering and unlinking
''' devices. pShowList sets the mode, rebuilds the toolbar, sets which columns show and can be
''' edited, flags a refresh and raises the start-refresh event. Rows are then written one at a time
''' through pAddNeoInfoEntry, and pDataRefreshed removes rows whose IDs are no longer reported and
''' sorts again. Toolbar and grid actions are not handled here; they raise clsNEOcGUI events. The
''' fields _needDataRefresh, _isExt, _isConfig, _onlineControlsEnabled and the remembered sort
''' column and direction link these steps.
''' </summary>
Public Class clsFormNeoInfo : Implements IDisposable

  Public WithEvents frmNeoInfoDatagrid As clsFrmDatagridTemplate = Nothing
  Private _disposed As Boolean = False
  ''' <summary>
  ''' The values are used as the indices in Columns(...) and Cells(...), so they must match the
  ''' order in which the constructor adds the columns.
  ''' </summary>
  Private Enum COLS
    ID = 0
    FLEXID = 1
    DEVICE = 2
    STATUS = 3
    PLACE = 4
    SN = 5
    SO = 6
    AP = 7
    IP = 8
    MAC = 9
    GW = 10
    OUTPUTS = 11
    EPORT = 12
  End Enum
  ''' <summary>
  ''' Starts True and is cleared only by pDataRefreshed, so rows are pruned once per refresh
  ''' request.
  ''' </summary>
  Private _needDataRefresh As Boolean = True
  Private _selectedRow As Integer = 0
  ''' <summary>
  ''' Holds a cell's value from pCellBeginEdit until pCellEndEdit compares it with the edited value.
  ''' </summary>
  Private _oldCellVal As Object = Nothing

  ''' <summary>
  ''' Builds the form hidden and not top-level so it can be placed inside another control. The
  ''' toolbar items are created here but not added to the toolbar; pShowList adds them according to
  ''' the mode.
  ''' </summary>
  Sub New()

    frmNeoInfoDatagrid = New clsFrmDatagridTemplate
    With frmNeoInfoDatagrid
      .TopLevel = False
      .Dock = DockStyle.Fill
      .Hide()
      .lblTopBarTitle.Text = String.Empty
      .pnlTopBar.Height = 25
      .Font = CustomFont.GetInstance(9, FontStyle.Regular)
      With .tsToolBar
        ' Padding for the toolbar labels, so they line up with the text boxes, which get a uniform
        ' margin of 4.
        Dim toolbarMargin As New Padding(0, 4, 8, 0)
        Dim toolbarTextBoxMargin As Integer = 4
        .Font = CustomFont.GetInstance(9, FontStyle.Regular)
        'Agregar eq
        btnNEOAdd = New ToolStripButton
        With btnNEOAdd
          .Image = My.Resources.addIcon
          .ImageAlign = ContentAlignment.MiddleLeft
          .AutoSize = True
          .Height = 22
          .Text = My.Resources.StringResources.AñadirExtension
          .TextImageRelation = TextImageRelation.ImageBeforeText
          AddHandler .Click, AddressOf hAddNEO
        End With

        'Model
        lblNEOmodel = New ToolStripLabel
        With lblNEOmodel
          .Font = CustomFont.GetInstance(9, FontStyle.Regular)
          .Text = My.Resources.StringResources.ModeloDeEquipo & ":"
          .TextAlign = ContentAlignment.MiddleCenter
          .Padding = toolbarMargin
        End With

        'Model combo
        cbxNEOmodel = New ToolStripComboBox
        With cbxNEOmodel
          .Padding = New Padding(0)
          .ComboBox.Padding = New Padding(0)
          .Height = 20
          .ComboBox.Height = 20
          .ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
          ' This list is temporary, because pShowList clears and refills the combo on each config
          ' show. SelectedIndex 0 needs the list to have at least one item.
          .ComboBox.Items.AddRange(COMBO_OPS_SYS_EXT_MODELS)
          .ComboBox.SelectedIndex = 0
          .FlatStyle = FlatStyle.Flat
          .ComboBox.FlatStyle = FlatStyle.Flat
        End With


        'Ip
        lblNEOip = New ToolStripLabel
        With lblNEOip
          .Text = My.Resources.StringResources.DireccionIP & ":"
          .TextAlign = ContentAlignment.MiddleCenter
          .Padding = toolbarMargin
        End With

        'Ip text box
        tbxNEOip = New ToolStripTextBox
        With tbxNEOip
          .Text = "192.168.0.3"
          .TextBoxTextAlign = HorizontalAlignment.Center
          .BorderStyle = BorderStyle.None
          .Margin = New Padding(toolbarTextBoxMargin)
          ' Pressing Enter in this box runs the add action through hExtensionIPkeyUp.
          AddHandler .KeyUp, AddressOf hExtensionIPkeyUp
        End With

        'separator
        sepSeparatorAux1 = New ToolStripSeparator
        sepSeparatorAux1.Margin = New Padding(10, 0, 10, 0)

        'descubrir eq
        btnExtensionDiscover = New ToolStripButton
        With btnExtensionDiscover
          .Image = My.Resources.searchIcon
          .ImageAlign = ContentAlignment.MiddleLeft
          .AutoSize = True
          .Height = 22
          .Text = My.Resources.StringResources.Descubrir
          AddHandler .Click, AddressOf hLaunchFlexnetDiscover
        End With


        'Checkbox
        chkExtensionIPrange = New ToolStripCheckBox

        ' The range checkbox starts unchecked, which is why the from/to labels and boxes below
        ' start disabled. hIPrangeCheckedChange keeps them in step after that.
        With chkExtensionIPrange
          .Text = My.Resources.StringResources.RangoIP & ":"
          .Checked = False
          AddHandler .CheckedChanged, AddressOf hIPrangeCheckedChange
          .Margin = New Padding(10, 2, 0, 0)
        End With


        'IP Range from
        lblExtensionIPfrom = New ToolStripLabel
        With lblExtensionIPfrom
          .Text = My.Resources.StringResources.desde
          .Enabled = False
          .TextAlign = ContentAlignment.MiddleCenter
          .Padding = toolbarMargin
        End With

        'Ip text box
        tbxExtensionIPfrom = New ToolStripTextBox
        With tbxExtensionIPfrom
          .Text = "192.168.0.1"
          .TextBoxTextAlign = HorizontalAlignment.Center
          .Enabled = False
          .BorderStyle = BorderStyle.None
          .Margin = New Padding(toolbarTextBoxMargin)
        End With

        'IP Range to
        lblExtensionIPto = New ToolStripLabel
        With lblExtensionIPto
          .Text = My.Resources.StringResources.hasta
          .Enabled = False
          .TextAlign = ContentAlignment.MiddleCenter
          .Padding = toolbarMargin
        End With

        'Ip text box
        tbxExtensionIPto = New ToolStripTextBox
        With tbxExtensionIPto
          .Text = "192.168.0.254"
          .TextBoxTextAlign = HorizontalAlignment.Center
          .Enabled = False
          .BorderStyle = BorderStyle.None
          .Margin = New Padding(toolbarTextBoxMargin)
        End With

        'separator
        sepSeparatorAux2 = New ToolStripSeparator
        sepSeparatorAux2.Margin = New Padding(10, 0, 10, 0)


        'Eliminar eq
        btnNEOremove = New ToolStripButton
        With btnNEOremove
          .Image = My.Resources.deleteIcon
          .ImageAlign = ContentAlignment.MiddleLeft
          .AutoSize = True
          .Height = 22
          .Text = My.Resources.StringResources.EliminarSeleccionados
          ' Disabled until pSelectionChanged finds a selected row in config mode.
          .Enabled = False
          AddHandler .Click, AddressOf hRemoveNEO
        End With


        'separator
        sepSeparatorAux3 = New ToolStripSeparator
        sepSeparatorAux3.Margin = New Padding(10, 0, 10, 0)

        'Unlink eq
        btnExtensionUnlink = New ToolStripButton
        With btnExtensionUnlink
          .Image = My.Resources.disconnectIcon
          .ImageAlign = ContentAlignment.MiddleLeft
          .AutoSize = True
          .Height = 22
          .Text = My.Resources.StringResources.LiberarExtensiones
          ' Disabled until a row is selected, and then enabled only if pEnableOnlineControls last
          ' allowed it.
          .Enabled = False
          AddHandler .Click, AddressOf hUnlinkExtensions
        End With

      End With


      ' Full-row selection is what lets SelectedRows drive the remove and unlink actions.
      ' MultiSelect is set per mode by pShowList.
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

        'ID
        .Columns.Add(COLS.ID, My.Resources.StringResources.Id)

        ' The hidden ID column holds the identifier that pAddNeoInfoEntry and pDataRefreshed use
        ' to match rows. Its cell Tag holds the key sent with place edits and controller removal.
        With .Columns(COLS.ID)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
          .Width = 75
          .FillWeight = 75
          .SortMode = DataGridViewColumnSortMode.Automatic
          .Visible = False
        End With

        'FLEX ID
        .Columns.Add(COLS.FLEXID, My.Resources.StringResources.FlexNet & " " & My.Resources.StringResources.Id)

        With .Columns(COLS.FLEXID)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 75
          .FillWeight = 75
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With


        'DEVICE
        .Columns.Add(COLS.DEVICE, My.Resources.StringResources.Equipo)

        With .Columns(COLS.DEVICE)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 150
          .FillWeight = 150
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        'STATUS
        .Columns.Add(COLS.STATUS, My.Resources.StringResources.Estado)
        With .Columns(COLS.STATUS)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 100
          .FillWeight = 100
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        'PLACE
        .Columns.Add(COLS.PLACE, My.Resources.StringResources.Ubicación)

        With .Columns(COLS.PLACE)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 150
          .FillWeight = 150
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With
        ' PLACE is the only column pShowList can leave editable, so this limit caps what a user
        ' can type before pCellEndEdit reports it.
        CType(.Columns(COLS.PLACE), DataGridViewTextBoxColumn).MaxInputLength = 30

        'SN
        .Columns.Add(COLS.SN, My.Resources.StringResources.SN)

        With .Columns(COLS.SN)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 110
          .FillWeight = 110
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        'SO
        .Columns.Add(COLS.SO, My.Resources.StringResources.SO)

        With .Columns(COLS.SO)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 110
          .FillWeight = 110
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        'AP
        .Columns.Add(COLS.AP, My.Resources.StringResources.AP)

        With .Columns(COLS.AP)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 130
          .FillWeight = 130
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        'IP
        .Columns.Add(COLS.IP, My.Resources.StringResources.DireccionIP)

        With .Columns(COLS.IP)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 125
          .FillWeight = 125
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        'MAC
        .Columns.Add(COLS.MAC, My.Resources.StringResources.DireccionMAC)

        With .Columns(COLS.MAC)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 125
          .FillWeight = 125
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        'GW
        .Columns.Add(COLS.GW, My.Resources.StringResources.PuertaEnlace)

        With .Columns(COLS.GW)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 100
          .FillWeight = 100
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        'OUTPUTS
        .Columns.Add(COLS.OUTPUTS, My.Resources.StringResources.Salidas)

        With .Columns(COLS.OUTPUTS)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 75
          .FillWeight = 75
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        'EPORT
        .Columns.Add(COLS.EPORT, My.Resources.StringResources.eCloudEPort)

        With .Columns(COLS.EPORT)
          .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
          .Width = 75
          .FillWeight = 75
          .SortMode = DataGridViewColumnSortMode.Automatic
        End With

        ' Default sort is FLEXID ascending. pDoSort falls back to the same pair when the grid has
        ' no sorted column.
        _sortingColumn = .Columns(COLS.FLEXID)
        _sortDirection = SortOrder.Ascending

      End With

      ' A double-click starts editing. Begin-edit and end-edit together detect whether the value
      ' really changed.
      AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
      AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
      AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit

      AddHandler .evSortCompare, AddressOf pSortCompare
      AddHandler .evSelectionChanged, AddressOf pSelectionChanged

      .Hide()
    End With

  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' Disposes the wrapped form only once, when called with disposing True. A call with False leaves
  ''' _disposed unset.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not _disposed Then
      If disposing Then
        _disposed = True
        frmNeoInfoDatagrid.Dispose()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Applies to the grid of the form passed in, which does not have to be this instance's form.
  ''' </summary>
  Public Sub pSetDoubleBufferDatagrids(ByRef form As clsFrmDatagridTemplate, val As Boolean)

    form.dgvShowInfo.DoubleBuffered(val)
  End Sub

  ''' <summary>
  ''' Lets callers check whether a refresh has been requested since the last pDataRefreshed.
  ''' </summary>
  Public Function fbNeedDataRefresh() As Boolean

    Return _needDataRefresh

  End Function

  ''' <summary>
  ''' idCol is searched with Collection.Contains, which looks up keys, so its keys must be the ID
  ''' strings. Each ID is converted to Integer and back before lookup. For example, rows with IDs 3,
  ''' 5 and 8 and keys "3" and "8" leave row 5 removed. A Nothing or empty collection clears every
  ''' row. Rows whose ID cell is Nothing are kept.
  ''' </summary>
  Public Sub pDataRefreshed(idCol As Collection)

    If _needDataRefresh Then

      _needDataRefresh = False

      If idCol IsNot Nothing Then

        If idCol.Count > 0 Then

          ' The loop runs from the last row down, so removing a row does not shift the rows not
          ' yet checked.
          For idx = frmNeoInfoDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
            Dim row = frmNeoInfoDatagrid.dgvShowInfo.Rows(idx)
            If row.Cells(COLS.ID).Value IsNot Nothing Then
              If Not idCol.Contains(CType(row.Cells(COLS.ID).Value, Integer).ToString) Then
                frmNeoInfoDatagrid.dgvShowInfo.Rows.Remove(row)
              End If
            End If
          Next
        Else
          pClearList()
        End If
      Else
        pClearList()
      End If
      ' Sorts again after pruning so rows that pAddNeoInfoEntry appended settle into the current
      ' order.
      pDoSort()
    End If

  End Sub

  Public Sub pNeedDataRefresh()

    _needDataRefresh = True

  End Sub

  ''' <summary>
  ''' Does nothing while a cell is being edited, so a pending edit is left alone. The refresh flag
  ''' is already cleared by then, so these rows are not sorted again until the next refresh.
  ''' Otherwise it reads the grid's current sort so a user's header-click order is kept.
  ''' </summary>
  Private Sub pDoSort()
    If frmNeoInfoDatagrid.dgvShowInfo.IsCurrentCellInEditMode Then
      Exit Sub
    Else
      _sortingColumn = frmNeoInfoDatagrid.dgvShowInfo.SortedColumn
      _sortDirection = frmNeoInfoDatagrid.dgvShowInfo.SortOrder
      If _sortingColumn Is Nothing Then
        _sortingColumn = frmNeoInfoDatagrid.dgvShowInfo.Columns(COLS.FLEXID)
      End If
      If _sortDirection = SortOrder.None Then
        _sortDirection = SortOrder.Ascending
      End If

      Dim direccion As System.ComponentModel.ListSortDirection
      If _sortDirection = SortOrder.Descending Then
        direccion = System.ComponentModel.ListSortDirection.Descending
      Else
        direccion = System.ComponentModel.ListSortDirection.Ascending
      End If
      ' Any exception from Sort is caught and ignored, leaving rows in their current order.
      Try
        frmNeoInfoDatagrid.dgvShowInfo.Sort(_sortingColumn, direccion)
      Catch ex As Exception

      End Try
    End If

  End Sub

  ''' <summary>
  ''' Updates a row in place when its ID cell matches id, and otherwise builds a new row and appends
  ''' it after all cells are filled. The match is a linear scan over every row. place must not be
  ''' Nothing, because IndexOf is called on it.
  ''' </summary>
  Public Sub pAddNeoInfoEntry(ByVal key As String, ByVal id As String, ByVal flexnetId As String, ByVal device As String, ByVal status As String, ByVal place As String, ByVal sn As String, ByVal so As String,
                              ByVal ap As String, ByVal ip As String, ByVal mac As String, ByVal gw As String, ByVal outs As String, ByVal eport As String)
    Dim row As DataGridViewRow = Nothing
    Dim isNewRow As Boolean = True

    For Each _row As DataGridViewRow In frmNeoInfoDatagrid.dgvShowInfo.Rows
      If _row.Cells(COLS.ID).Value = id Then
        row = _row
        isNewRow = False
        Exit For
      End If
    Next

    If isNewRow Then

      row = New DataGridViewRow
      row.CreateCells(frmNeoInfoDatagrid.dgvShowInfo)

    End If

    ' The character with code zero ends place, so anything after the first such character is
    ' dropped. For example, "Hall" followed by zero characters becomes "Hall", and a string that
    ' starts with one becomes empty. TrimEnd then removes trailing whitespace.
    Dim nulBytes As Byte() = New Byte() {0}
    Dim nulChar = System.Text.Encoding.ASCII.GetChars(nulBytes)(0)
    Dim idx = place.IndexOf(nulChar)
    If idx > 0 Then
      place = place.Remove(idx)
    ElseIf idx = 0 Then
      place = String.Empty
    End If

    With row
      .Cells(COLS.ID).Value = id
      ' The key is kept in the Tag rather than in a visible cell. Place edits and controller
      ' removal read it back from here.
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

    If isNewRow Then
      frmNeoInfoDatagrid.dgvShowInfo.Rows.Add(row)
    End If

  End Sub

  ''' <summary>
  ''' Remembered sort state. The direction is held as a SortOrder value in an Object field.
  ''' </summary>
  Private _sortingColumn As DataGridViewColumn
  Private _sortDirection As Object

  Private _showDeviceKey As String = String.Empty
  Private _isConfig As Boolean = False
  Private _isExt As Boolean = False
  Private _isNeoBackup As Boolean = False
  ''' <summary>
  ''' Remembered so pSelectionChanged can restore the unlink button correctly when the selection
  ''' changes.
  ''' </summary>
  Private _onlineControlsEnabled As Boolean = True

  ''' <summary>
  ''' Switches between info mode and config mode, and between extension and controller lists, each
  ''' time the list is shown. The grid is read-only and the toolbar disabled when system control is
  ''' inactive or the current tree node is a backup.
  ''' </summary>
  Public Sub pShowList(isExt As Boolean, isConfig As Boolean, showDeviceKey As String)

    With frmNeoInfoDatagrid.dgvShowInfo

      Dim _wasExt As Boolean = False

      _showDeviceKey = showDeviceKey

      _isNeoBackup = appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

      ' Not binds more tightly than Or, so this reads as (Not active) Or backup.
      .ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or _isNeoBackup

      frmNeoInfoDatagrid.tsToolBar.Enabled = General.Sistema.SysStatus.SysCtrlActive And Not _isNeoBackup

      frmNeoInfoDatagrid.dgvShowInfo.Columns(COLS.EPORT).Visible = False

      _isConfig = isConfig

      ' Keeps the previous extension/controller mode before it is replaced.
      _wasExt = _isExt

      _isExt = isExt

      If (isConfig) Then

        ' The toolbar is rebuilt on every show. Extension mode adds discovery, IP range and unlink
        ' controls, while controller mode gets only add, model, IP and remove. The items leave one
        ' by one: Mono's Clear lays the toolbar out while they are still in it, which leaves the
        ' hosted boxes (model, IP, IP range) out of the toolbar when they are added again.
        Do While frmNeoInfoDatagrid.tsToolBar.Items.Count > 0
          frmNeoInfoDatagrid.tsToolBar.Items.RemoveAt(0)
        Loop

        If (isExt) Then
          frmNeoInfoDatagrid.tsToolBar.Items.AddRange(
          {btnNEOAdd, lblNEOmodel, cbxNEOmodel, lblNEOip, tbxNEOip,
          sepSeparatorAux1, btnExtensionDiscover, chkExtensionIPrange, lblExtensionIPfrom, tbxExtensionIPfrom, lblExtensionIPto, tbxExtensionIPto,
          sepSeparatorAux2, btnNEOremove, sepSeparatorAux3, btnExtensionUnlink})

        Else
          frmNeoInfoDatagrid.tsToolBar.Items.AddRange(
          {btnNEOAdd, lblNEOmodel, cbxNEOmodel, lblNEOip, tbxNEOip,
          btnNEOremove})
        End If

        ' The combo is refilled with the PLUS models first, so index 0 is always the first PLUS
        ' model of the current mode.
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

        If (_wasExt <> _isExt) Then
          cbxNEOmodel.SelectedIndex = 0
        End If

        ' Multiple selection is allowed only for extensions. hRemoveNEO removes a controller only
        ' when exactly one row is selected.
        .MultiSelect = _isExt
      Else   'NOT CONFIG
        .MultiSelect = False
        frmNeoInfoDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Info
      End If

      ' The toolbar shows only in config mode. Info mode also clears any selection in
      ' pSelectionChanged.
      frmNeoInfoDatagrid.tsToolBar.Visible = isConfig
      frmNeoInfoDatagrid.tsToolBar.Refresh()


      'ID
      .Columns(COLS.ID).ReadOnly = True

      'DEVICE
      .Columns(COLS.DEVICE).ReadOnly = True

      'STATUS
      .Columns(COLS.STATUS).ReadOnly = True
      ' STATUS appears only in the extension list.
      .Columns(COLS.STATUS).Visible = isExt

      ' PLACE becomes editable only in config mode, and only while the grid itself is not
      ' read-only (see above).
      .Columns(COLS.PLACE).ReadOnly = Not isConfig

      'SN
      .Columns(COLS.SN).ReadOnly = True

      'SO
      .Columns(COLS.SO).ReadOnly = True

      'APP
      .Columns(COLS.AP).ReadOnly = True

      'IP
      .Columns(COLS.IP).ReadOnly = True

      'MAC
      .Columns(COLS.MAC).ReadOnly = True

      'GW
      .Columns(COLS.GW).ReadOnly = True

      'PORT
      .Columns(COLS.FLEXID).ReadOnly = True

      'outputs
      .Columns(COLS.OUTPUTS).ReadOnly = True

      'eCloudE Port
      .Columns(COLS.EPORT).ReadOnly = True

      ' After showing the form, it flags a refresh and clears the selection so the remove and
      ' unlink buttons start disabled. Then it raises the start-refresh event.
      frmNeoInfoDatagrid.Show()

      pNeedDataRefresh()

      frmNeoInfoDatagrid.dgvShowInfo.ClearSelection()

    End With


    pRaiseStartRefresh()

  End Sub

  ''' <summary>
  ''' Hides the form and raises the stop-refresh event.
  ''' </summary>
  Public Sub pHideList()
    frmNeoInfoDatagrid.Hide()
    pRaiseStopRefresh()
  End Sub

  ''' <summary>
  ''' Removes rows from the end one at a time and then stores the grid's current sort.
  ''' </summary>
  Public Sub pClearList()
    While frmNeoInfoDatagrid.dgvShowInfo.Rows.Count > 0
      frmNeoInfoDatagrid.dgvShowInfo.Rows.RemoveAt(frmNeoInfoDatagrid.dgvShowInfo.Rows.Count - 1)
    End While
    _sortingColumn = frmNeoInfoDatagrid.dgvShowInfo.SortedColumn
    _sortDirection = frmNeoInfoDatagrid.dgvShowInfo.SortOrder
  End Sub

  Public Function fbIsVisible() As Boolean
    Return frmNeoInfoDatagrid.Visible
  End Function

  Public Function fbIsInEditMode() As Boolean
    Return frmNeoInfoDatagrid.dgvShowInfo.IsCurrentCellInEditMode
  End Function


  Public Function fsWhichDevice() As String
    Return _showDeviceKey
  End Function

  ''' <summary>
  ''' True only for controller (non-extension) lists shown in config mode.
  ''' </summary>
  Public Function fbIsNEOmasterConfig()
    Return Not _isExt And _isConfig
  End Function

  ''' <summary>
  ''' Unlink is enabled only when a row is selected. The range boxes are enabled only when the
  ''' checkbox is both enabled and checked. The range labels are not changed here.
  ''' </summary>
  Public Sub pEnableOnlineControls(enable As Boolean)

    _onlineControlsEnabled = enable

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

  'raisers----------------------------------------------------------------
  Private Sub pRaiseStartRefresh()
    ' Sets the flag before raising the event, so the next pDataRefreshed prunes rows.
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

  'handlers----------------------------------------------------------------

  Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
    ' A header double-click has row index -1 and does not start an edit.
    If e.RowIndex = -1 Then Exit Sub

    frmNeoInfoDatagrid.dgvShowInfo.BeginEdit(True)

  End Sub

  ''' <summary>
  ''' Captures the value before editing so pCellEndEdit can tell whether the user really changed it.
  ''' </summary>
  Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
    _oldCellVal = frmNeoInfoDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
  End Sub

  Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)

    Dim row As DataGridViewRow = frmNeoInfoDatagrid.dgvShowInfo.Rows(e.RowIndex)
    Dim newVal As Object = row.Cells(e.ColumnIndex).Value

    ' Only a real change to PLACE is reported, together with the row's key from the ID cell Tag.
    ' Edits that do not change the value raise nothing.
    If (_oldCellVal <> newVal) Then

      Select Case e.ColumnIndex
        Case COLS.PLACE
          clsNEOcGUI.raiseNeoInfoEditPlace(row.Cells(COLS.ID).Tag, row.Cells(COLS.PLACE).Value)
        Case Else
      End Select
    End If

  End Sub

  ''' <summary>
  ''' ID and FLEXID are compared as integers. For example, "9" and "10" give 9 &lt; 10, so the
  ''' result is -1, where a text comparison would put "10" first. Other columns leave Handled False
  ''' and use the grid's default comparison.
  ''' </summary>
  Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)

    If (e.Column.Index = COLS.ID Or e.Column.Index = COLS.FLEXID) Then

      Dim v1 As Integer = frmNeoInfoDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex1).Value
      Dim v2 As Integer = frmNeoInfoDatagrid.dgvShowInfo(e.Column.Index, e.RowIndex2).Value

      If v1 > v2 Then
        e.SortResult = 1
      ElseIf v2 > v1 Then
        e.SortResult = -1
      Else
        e.SortResult = 0
      End If

      e.Handled = True

    End If

  End Sub

  ''' <summary>
  ''' In info mode the selection is cleared as soon as it is made. In config mode remove follows the
  ''' selection, and unlink also needs the online flag.
  ''' </summary>
  Private Sub pSelectionChanged(sender As Object, e As EventArgs)

    If _isConfig Then
      If (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count >= 1) Then
        btnNEOremove.Enabled = True
        btnExtensionUnlink.Enabled = _onlineControlsEnabled
      Else
        btnNEOremove.Enabled = False
        btnExtensionUnlink.Enabled = False
      End If
    Else
      frmNeoInfoDatagrid.dgvShowInfo.ClearSelection()
    End If

  End Sub

  ''' <summary>
  ''' The checkbox icon shows its state, and the range labels and boxes are enabled only while it is
  ''' checked.
  ''' </summary>
  Private Sub hIPrangeCheckedChange(sender As Object, e As EventArgs)
    Dim chk As ToolStripCheckBox = chkExtensionIPrange
    If chk.Checked Then
      chk.Image = My.Resources.applyIcon
    Else
      chk.Image = My.Resources.CancelIcon
    End If
    tbxExtensionIPfrom.Enabled = chk.Checked
    lblExtensionIPfrom.Enabled = chk.Checked
    tbxExtensionIPto.Enabled = chk.Checked
    lblExtensionIPto.Enabled = chk.Checked
    chk = Nothing
  End Sub

  ''' <summary>
  ''' The device type string depends on which model list holds the combo text and on the current
  ''' mode. If the text is in no list, no event is raised, but a refresh is still flagged. The
  ''' displayed model name is converted before it is sent.
  ''' </summary>
  Private Sub hAddNEO()

    If _isExt Then
      If Array.IndexOf(COMBO_OPS_SYS_EXT_MODELS, cbxNEOmodel.Text) >= 0 Then 'PRO
        clsNEOcGUI.raiseAddNewEquipment("neoextension", tbxNEOip.Text, fsGetInnerModelNamesFromScreenModelNames(cbxNEOmodel.Text))
      ElseIf Array.IndexOf(COMBO_OPS_SYS_EXT_PLUS_MODELS, cbxNEOmodel.Text) >= 0 Then 'PLUS
        clsNEOcGUI.raiseAddNewEquipment("neoextensionplus", tbxNEOip.Text, fsGetInnerModelNamesFromScreenModelNames(cbxNEOmodel.Text))
      End If
    Else
      If Array.IndexOf(COMBO_OPS_SYS_CTRL_MODELS, cbxNEOmodel.Text) >= 0 Then 'PRO
        clsNEOcGUI.raiseAddNewEquipment("neomaster", tbxNEOip.Text, fsGetInnerModelNamesFromScreenModelNames(cbxNEOmodel.Text))
      ElseIf Array.IndexOf(COMBO_OPS_SYS_CTRL_PLUS_MODELS, cbxNEOmodel.Text) >= 0 Then 'PLUS
        clsNEOcGUI.raiseAddNewEquipment("neomasterplus", tbxNEOip.Text, fsGetInnerModelNamesFromScreenModelNames(cbxNEOmodel.Text))
      End If
    End If
    pNeedDataRefresh()
  End Sub

  ''' <summary>
  ''' For extensions, the FLEXID of every selected row is sent. For controllers, removal happens
  ''' only with exactly one selected row and uses its key from the ID cell Tag.
  ''' </summary>
  Private Sub hRemoveNEO()

    If _isExt Then

      If (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count > 0) Then
        Dim idfArray As String() = New String(frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count - 1) {}
        For idx As Integer = 0 To frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count - 1
          idfArray(idx) = frmNeoInfoDatagrid.dgvShowInfo.SelectedRows(idx).Cells(COLS.FLEXID).Value
        Next
        clsNEOcGUI.raiseRemoveNEOextensions(idfArray)

      End If
    Else
      If (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count = 1) Then
        clsNEOcGUI.raiseRemoveNEOmaster(frmNeoInfoDatagrid.dgvShowInfo.SelectedRows(0).Cells(COLS.ID).Tag)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Collects the FLEXID of each selected row, the same way extension removal does.
  ''' </summary>
  Private Sub hUnlinkExtensions()

    If (frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count > 0) Then
      Dim idfArray As String() = New String(frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count - 1) {}
      For idx As Integer = 0 To frmNeoInfoDatagrid.dgvShowInfo.SelectedRows.Count - 1
        idfArray(idx) = frmNeoInfoDatagrid.dgvShowInfo.SelectedRows(idx).Cells(COLS.FLEXID).Value
      Next
      clsNEOcGUI.raiseUnlinkNEOextensions(idfArray)

    End If
  End Sub

  ''' <summary>
  ''' Empty from/to strings are sent when the IP range option is unchecked.
  ''' </summary>
  Private Sub hLaunchFlexnetDiscover()
    If (chkExtensionIPrange.Checked) Then
      clsNEOcGUI.raiseLaunchFlexnetDiscover(tbxExtensionIPfrom.Text, tbxExtensionIPto.Text)
    Else
      clsNEOcGUI.raiseLaunchFlexnetDiscover(String.Empty, String.Empty)
    End If
  End Sub

  Private Sub hExtensionIPkeyUp(sender As Object, e As KeyEventArgs)

    ' Enter clicks the add button. Every key is marked as handled.
    If e.KeyCode = Keys.Enter Then btnNEOAdd.PerformClick()
    e.Handled = True

  End Sub


#Region "Controles"


  '----------------------------------------------[cfg ctrl buttons]

  Private btnNEOAdd As System.Windows.Forms.ToolStripButton      'AGREGAR EQ

  ''' <summary>
  ''' Created in the constructor and added to the toolbar only by pShowList. The extension-only
  ''' controls stay out of the toolbar in controller mode.
  ''' </summary>
  Private lblNEOmodel As System.Windows.Forms.ToolStripLabel       'ETIQUETA MODELO EQ
  Private cbxNEOmodel As System.Windows.Forms.ToolStripComboBox    'CAJA DE TEXTO MODELO EQ

  Private lblNEOip As System.Windows.Forms.ToolStripLabel          'ETIQUETA IP EQ
  Private tbxNEOip As System.Windows.Forms.ToolStripTextBox        'CAJA DE TEXTO IP EQ

  Private btnExtensionDiscover As System.Windows.Forms.ToolStripButton
  Private chkExtensionIPrange As ToolStripCheckBox
  Private lblExtensionIPfrom As System.Windows.Forms.ToolStripLabel      'ETIQUETA IP EQ
  Private tbxExtensionIPfrom As System.Windows.Forms.ToolStripTextBox
  Private lblExtensionIPto As System.Windows.Forms.ToolStripLabel      'ETIQUETA IP EQ
  Private tbxExtensionIPto As System.Windows.Forms.ToolStripTextBox

  Private btnNEOremove As System.Windows.Forms.ToolStripButton     'ELIMINAR EQ(S)
  Private btnExtensionUnlink As System.Windows.Forms.ToolStripButton

  Private sepSeparatorAux1 As System.Windows.Forms.ToolStripSeparator
  Private sepSeparatorAux2 As System.Windows.Forms.ToolStripSeparator
  Private sepSeparatorAux3 As System.Windows.Forms.ToolStripSeparator

#End Region


End Class

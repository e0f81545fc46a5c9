' Builds and runs a modal editor for zone-group configuration records (stGROUP_CONFIG). It has
' three grids: an editable setup grid of groups, a zone list, and a read-only list of the current
' groups. The zone list and group list feed the member-list cells of the selected setup rows.
' Every edit, add, delete, load or default action rebuilds the group array from the setup grid and
' passes it to clsNEOcGUI.raiseZoneGroupsSetConfig. The result comes back through
' pNotifyZoneGroupsErrors or pClearZoneGroupsErrors, which drive the size labels and the error
' strip. A snapshot of the starting groups is compared on close to warn about unsaved changes.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports NEOc.mdlOEM
Imports NEOc.mdlProjectManagement
Imports MELDAREL.Device
Imports MELDAREL.Device.NEO240EN

Public Class clsFormZoneGroupEditor
    Implements IDisposable

#Region "Vars"
    ''' <summary>
    ''' Editable setup grid; its rows are the working copy of the configuration, and
    ''' pGetGroupsFromConfigTable reads groups back from it.
    ''' </summary>
    Public WithEvents _dgZoneGroupsConfig As clsFormZoneGroupList = Nothing
    ''' <summary>
    ''' Read-only list of the current groups, used to pick members for "group of groups" rows; it is
    ''' rebuilt from the group array after each change.
    ''' </summary>
    Public WithEvents _dgGroupsList As clsFormZoneGroupList = Nothing
    ''' <summary>
    ''' Zone list used to pick members for "group of zones" rows; it shows only the ID and name
    ''' columns.
    ''' </summary>
    Public WithEvents _dgZoneList As clsFormZoneList = Nothing
    ''' <summary>
    ''' Set once closing has been accepted, so hWindowClosing does not ask for confirmation a second
    ''' time.
    ''' </summary>
    Dim _closing As Boolean = False
    Private _disposed As Boolean = False
    Private _frmWindow As frmWindowTemplate = Nothing
    Private WithEvents _frmZoneGroupsEditor As frmZoneGroupsEditor = Nothing
    Private _btnApply As ToolStripButton = Nothing
    Private _btnAddNewGroup As ToolStripButton = Nothing
    Private _btnDeleteGroup As ToolStripButton = Nothing
    Private _btnDeleteAll As ToolStripButton = Nothing
    Private _btnLoadFromfile As ToolStripButton = Nothing
    Private _btnSaveTofile As ToolStripButton = Nothing
    Private _btnDefaultValues As ToolStripButton = Nothing
    Private _btnSelectZones As ToolStripButton = Nothing
    Private _btnSelectGroups As ToolStripButton = Nothing
    ''' <summary>
    ''' Cell value captured when editing starts, so pGroupConfigEndEdit can tell whether it changed
    ''' and restore it when the new value is rejected.
    ''' </summary>
    Private _oldCellVal As String = String.Empty
    Private _bChanged As Boolean = False
    ''' <summary>
    ''' Snapshot of the groups passed to the constructor; fbCheckChanges compares against it when
    ''' the window closes.
    ''' </summary>
    Private _oldGroups As stGROUP_CONFIG() = {}
    ''' <summary>
    ''' Working group array, rebuilt from the setup grid by pGetGroupsFromConfigTable before it is
    ''' sent or compared.
    ''' </summary>
    Private _newGroups As stGROUP_CONFIG() = {}
    ''' <summary>
    ''' Bottom strip on the setup grid showing the group count and the data-size and total-size
    ''' labels.
    ''' </summary>
    Private _configStatus As StatusStrip = Nothing
    Private _lblGroupCount As ToolStripStatusLabel = Nothing
    Private _lblDataBytesCount As ToolStripStatusLabel = Nothing
    Private _lblTotalBytesCount As ToolStripStatusLabel = Nothing
    ''' <summary>
    ''' Top strip on the setup grid holding the red error label; it is shown only while errors are
    ''' reported.
    ''' </summary>
    Private _configErrorStatus As StatusStrip = Nothing
    Private _lblError As ToolStripStatusLabel = Nothing

    ''' <summary>
    ''' Columns of the setup grid, which is a clsFormZoneGroupList: the member list sits in its
    ''' SELECTION column and the description in its NAME column.
    ''' </summary>
    Private Enum COLS
        ID = clsFormZoneGroupList.COLS.ID
        TYPE = clsFormZoneGroupList.COLS.TYPE
        DESCRIPTION = clsFormZoneGroupList.COLS.NAME
        ITEM_ID_LIST = clsFormZoneGroupList.COLS.SELECTION
    End Enum
#End Region

#Region "Proc and Func"
    ''' <summary>
    ''' Clones the incoming groups into both the snapshot and the working array, so edits never
    ''' touch the caller's array. It then builds the host window, embeds the editor form and the
    ''' three grids, wires the toolbar buttons, and fills the grids. Passing Nothing for groups or
    ''' zones just leaves the matching grid empty.
    ''' </summary>
    Sub New(groups As stGROUP_CONFIG(), zones As sT_ZONE_STATUS())

        If (groups Is Nothing) Then
            ' ReDim with upper bound -1 gives zero-length arrays, so later Length checks and loops
            ' work without null tests.
            ReDim _oldGroups(-1)
            ReDim _newGroups(-1)
        Else
            ReDim _oldGroups(groups.Length - 1)
            ReDim _newGroups(groups.Length - 1)
            For i = 0 To groups.Length - 1
                ' Each element is cloned separately, so the snapshot and the working copy do not
                ' share member lists with the caller or with each other.
                _oldGroups(i) = groups(i).Clone()
                _newGroups(i) = groups(i).Clone
            Next
        End If

        _frmWindow = New frmWindowTemplate()
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        ' The window opens at 800x600, and the same size becomes its minimum, so it can only be
        ' enlarged.
        _frmWindow.Size = New Drawing.Size(New Point(800, 600))
        _frmWindow.MinimumSize = _frmWindow.Size
        _frmWindow.pnlBottomBar.Show()

        ' Load sends the initial configuration out. FormClosing may cancel the close over unsaved
        ' changes. FormClosed marks the editor as closing and disposes it.
        AddHandler _frmWindow.Load, AddressOf hWindowLoad
        AddHandler _frmWindow.FormClosing, AddressOf hWindowClosing
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose

        _frmWindow.lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.GruposConfiguracion
        _btnApply = New ToolStripButton()
        With _btnApply
            .Image = My.Resources.applyIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Right
            .Text = My.Resources.StringResources.Aplicar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent

            ' Apply is the only path that calls raiseZoneGroupsSetConfig with False as its second
            ' argument; every other path passes True.
            AddHandler .Click, AddressOf pRaiseGroupsConfigApply
        End With
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)


        ' TopLevel must be False before a form can be added as a child control of the host
        ' window's content panel.
        _frmZoneGroupsEditor = New frmZoneGroupsEditor()
        With _frmZoneGroupsEditor
            .TopLevel = False
        End With

        With _frmWindow
            .pnlContent.Margin = New Padding(0)
            .pnlContent.Padding = New Padding(0)
            .pnlContent.Controls.Add(_frmZoneGroupsEditor)
        End With

        AddHandler _frmWindow.Shown, AddressOf pEditorShown

        With _frmZoneGroupsEditor
            .Dock = DockStyle.Fill
            .Enabled = True
            .Visible = True
        End With
        ' The left pane gets a third of the window width; for 800 pixels that is 266.67, which is
        ' converted to the integer splitter distance 267.
        _frmZoneGroupsEditor.SplitContainer2.SplitterDistance = _frmWindow.Width / 3


        ' The setup grid lets the user edit ID, type, member list and description directly, and
        ' allows multi-selection so one member list can be applied to several groups at once.
        _dgZoneGroupsConfig = New clsFormZoneGroupList

        _dgZoneGroupsConfig.frmDatagrid.TopLevel = False
        _dgZoneGroupsConfig.frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.GruposConfiguracion
        _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.ReadOnly = False
        _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Columns(COLS.ID).ReadOnly = False
        _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Columns(COLS.TYPE).ReadOnly = False
        _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Columns(COLS.ITEM_ID_LIST).ReadOnly = False
        _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Columns(COLS.DESCRIPTION).ReadOnly = False
        _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.MultiSelect = True
        _frmZoneGroupsEditor.SplitContainer1.Panel1.Controls.Add(_dgZoneGroupsConfig.frmDatagrid)
        _dgZoneGroupsConfig.frmDatagrid.Dock = DockStyle.Fill
        ' The grid's own toolbar buttons are removed and replaced below with this editor's add,
        ' delete, load, save and default buttons.
        _dgZoneGroupsConfig.frmDatagrid.tsToolBar.Items.Clear()
        _dgZoneGroupsConfig.frmDatagrid.tsToolBar2.Items.Clear()

        ' Selection changes drive button enabling. Begin/end edit validate each committed cell and
        ' roll it back if it is invalid.
        AddHandler _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectionChanged, AddressOf pGroupConfigSelectionChanged
        AddHandler _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pGroupConfigBeginEdit
        AddHandler _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.CellEndEdit, AddressOf pGroupConfigEndEdit
        _dgZoneGroupsConfig.frmDatagrid.tsToolBar.Show()

        ' Any committed cell change re-evaluates whether that row's member-list cell stays
        ' editable.
        AddHandler _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.CellValueChanged, AddressOf pGroupsConfigValueChanged

        'add status bar
        _configStatus = New StatusStrip
        With _configStatus
            .SizingGrip = False
            .Padding = New Padding(0)
            .ShowItemToolTips = True
        End With
        _dgZoneGroupsConfig.frmDatagrid.Controls.Add(_configStatus)

        ' The error strip docks above the grid and starts hidden; pNotifyZoneGroupsErrors shows it
        ' and pClearZoneGroupsErrors hides it again.
        _configErrorStatus = New StatusStrip
        With _configErrorStatus
            .SizingGrip = False
            .Padding = New Padding(0)
            .ShowItemToolTips = True
            .Dock = DockStyle.Top
            .Visible = False
        End With
        _dgZoneGroupsConfig.frmDatagrid.Controls.Add(_configErrorStatus)
        _lblGroupCount = New ToolStripStatusLabel
        With _lblGroupCount
            .Font = CustomFontBold.GetInstance(9)
            .AutoSize = True
            .Padding = New Padding(2)
            .Margin = New Padding(2)
            .BackColor = Color.Transparent
            .BorderSides = ToolStripStatusLabelBorderSides.None
            .BorderStyle = Border3DStyle.Flat
            .AutoToolTip = False
            .Spring = True
            .TextAlign = ContentAlignment.MiddleCenter
        End With

        _lblDataBytesCount = New ToolStripStatusLabel
        With _lblDataBytesCount
            .Font = CustomFontBold.GetInstance(9)
            .AutoSize = True
            .Padding = New Padding(2)
            .Margin = New Padding(2)
            .BackColor = Color.Transparent
            .BorderSides = ToolStripStatusLabelBorderSides.None
            .BorderStyle = Border3DStyle.Flat
            .AutoToolTip = False
            .Spring = True
            .TextAlign = ContentAlignment.MiddleCenter
        End With

        _lblTotalBytesCount = New ToolStripStatusLabel
        With _lblTotalBytesCount
            .Font = CustomFontBold.GetInstance(9)
            .AutoSize = True
            .Padding = New Padding(2)
            .Margin = New Padding(2)
            .BackColor = Color.Transparent
            .BorderSides = ToolStripStatusLabelBorderSides.None
            .BorderStyle = Border3DStyle.Flat
            .AutoToolTip = False
            .Spring = True
            .TextAlign = ContentAlignment.MiddleCenter
        End With


        _lblError = New ToolStripStatusLabel()
        With _lblError
            .Dock = DockStyle.Right
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
            .Text = String.Empty
            .TextAlign = ContentAlignment.MiddleCenter
            .ForeColor = Color.White
            .BackColor = Color.Red
            .Margin = New Padding(2)
            .Padding = New Padding(4, 2, 2, 2)
            .BorderSides = ToolStripStatusLabelBorderSides.None
            .BorderStyle = Border3DStyle.Flat
            .Spring = True
            .Overflow = ToolStripItemOverflow.Never
            .AutoToolTip = True
            .Visible = True
        End With


        ' Group count, data size and total size appear side by side; Spring lets each label share
        ' the strip width.
        _configStatus.Items.AddRange({_lblGroupCount, _lblDataBytesCount, _lblTotalBytesCount})
        _configErrorStatus.Items.AddRange({_lblError})

        'add buttons
        _btnAddNewGroup = New ToolStripButton
        With _btnAddNewGroup
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Añadir
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler _btnAddNewGroup.Click, AddressOf pButtonAddNewGroup


        _btnDeleteGroup = New ToolStripButton
        With _btnDeleteGroup
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Eliminar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler _btnDeleteGroup.Click, AddressOf pButtonDeleteGroup


        _btnDeleteAll = New ToolStripButton
        With _btnDeleteAll
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.EliminarTodo
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler _btnDeleteAll.Click, AddressOf pButtonDeleteAllGroups

        _btnLoadFromfile = New ToolStripButton
        With _btnLoadFromfile
            .Image = My.Resources.openIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Cargar & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler _btnLoadFromfile.Click, AddressOf pButtonLoadFromfile


        _btnSaveTofile = New ToolStripButton
        With _btnSaveTofile
            .Image = My.Resources.saveIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Guardar & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler _btnSaveTofile.Click, AddressOf pButtonSaveTofile

        _btnDefaultValues = New ToolStripButton
        With _btnDefaultValues
            .Image = My.Resources.loadIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.ConfiguraciónPorDefecto
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = True
        End With
        AddHandler _btnDefaultValues.Click, AddressOf pButtonLoadDefaults

        _dgZoneGroupsConfig.frmDatagrid.tsToolBar.Items.AddRange({_btnAddNewGroup, _btnDeleteGroup, _btnDeleteAll, _btnLoadFromfile, _btnSaveTofile, _btnDefaultValues})

        ' Read-only source list of groups: selecting rows here and pressing its Select button
        ' writes their IDs into the selected setup rows.
        _dgGroupsList = New clsFormZoneGroupList

        _dgGroupsList.frmDatagrid.TopLevel = False
        _dgGroupsList.frmDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.GruposDeZonasCorto
        _dgGroupsList.frmDatagrid.dgvShowInfo.ReadOnly = True
        _dgGroupsList.frmDatagrid.dgvShowInfo.MultiSelect = True
        _frmZoneGroupsEditor.SplitContainer2.Panel2.Controls.Add(_dgGroupsList.frmDatagrid)
        _dgGroupsList.frmDatagrid.Dock = DockStyle.Fill
        _dgGroupsList.frmDatagrid.tsToolBar.Items.Clear()


        AddHandler _dgGroupsList.frmDatagrid.dgvShowInfo.SelectionChanged, AddressOf pGroupSelectionChanged
        _dgGroupsList.frmDatagrid.tsToolBar.Show()


        _dgZoneList = New clsFormZoneList

        _dgZoneList.frmZoneListDatagrid.TopLevel = False
        _dgZoneList.frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Zonas
        _dgZoneList.frmZoneListDatagrid.dgvShowInfo.ReadOnly = True
        _dgZoneList.frmZoneListDatagrid.dgvShowInfo.MultiSelect = True
        ' The zone ID column header is relabelled to the group-editor wording for zone IDs.
        _dgZoneList.frmZoneListDatagrid.dgvShowInfo.Columns(clsFormZoneList.COLS.ID).HeaderText = My.Resources.StringResources.GruposIdDeZonas
        _frmZoneGroupsEditor.SplitContainer2.Panel1.Controls.Add(_dgZoneList.frmZoneListDatagrid)
        _dgZoneList.frmZoneListDatagrid.Dock = DockStyle.Fill
        _dgZoneList.frmZoneListDatagrid.tsToolBar.Items.Clear()

        AddHandler _dgZoneList.frmZoneListDatagrid.dgvShowInfo.SelectionChanged, AddressOf pZoneSelectionChanged
        _dgZoneList.frmZoneListDatagrid.tsToolBar.Show()

        _btnSelectZones = New ToolStripButton()
        With _btnSelectZones
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Seleccionar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            ' The Select buttons start disabled; pCheckSelectZonesEnable and
            ' pCheckSelectGroupsEnable enable them only for a suitable selection in the setup
            ' grid.
            .Enabled = False
            AddHandler .Click, AddressOf pButtonSelectZones
        End With
        _dgZoneList.frmZoneListDatagrid.tsToolBar.Items.Add(_btnSelectZones)

        _btnSelectGroups = New ToolStripButton()
        With _btnSelectGroups
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Left
            .Text = My.Resources.StringResources.Seleccionar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler .Click, AddressOf pButtonSelectGroups
        End With
        _dgGroupsList.frmDatagrid.tsToolBar.Items.Add(_btnSelectGroups)

        If (Not groups Is Nothing) Then
            For i = 0 To groups.Length - 1
                ' Member lists are shown as comma-plus-space joined IDs, the same format
                ' fbValidateSelection produces and pGetGroupsFromConfigTable parses back.
                _dgZoneGroupsConfig.pAddListEntry(groups(i).id.ToString(), fsGetZoneGroupTypeStringName(groups(i).type), String.Join(", ", groups(i).itemIdList), groups(i).desc, groups(i).recursivityLevel, True, True)
                _dgGroupsList.pAddListEntry(groups(i).id.ToString(), fsGetZoneGroupTypeStringName(groups(i).type), String.Join(", ", groups(i).itemIdList), groups(i).desc, groups(i).recursivityLevel, False, True)
            Next
            ' Both lists are sorted after filling, so row order can differ from the order of the
            ' incoming array.
            _dgZoneGroupsConfig.pDoSort()
            _dgGroupsList.pDoSort()
        End If
        ' Only the first column and the NAME column of the zone list stay visible; all the other
        ' columns are hidden.
        For Each col As clsFormZoneList.COLS In [Enum].GetValues(GetType(clsFormZoneList.COLS))
            If CInt(col) = 0 OrElse col = clsFormZoneList.COLS.NAME Then
                _dgZoneList.frmZoneListDatagrid.dgvShowInfo.Columns(CInt(col)).Visible = True
            Else
                _dgZoneList.frmZoneListDatagrid.dgvShowInfo.Columns(CInt(col)).Visible = False
            End If
        Next
        If (Not zones Is Nothing) Then
            For i = 0 To zones.Length - 1
                ' Only the zone ID and name are filled; every other column gets an empty string or
                ' False.
                _dgZoneList.pAddZoneListEntry(zones(i).id.ToString(), "", zones(i).name, "", "", False, "", "", "", "", "", False, "", False, False, "", False, False, False, False, "", "", "", "", False, False, "", "", "", "", False, False, False, False, False, False)
            Next
        End If
        pUpdateCount()
        pCheckGroupsConfigButtonsEnable()
        ' The working array is rebuilt from the filled grid, so it follows the sorted row order
        ' and the recomputed recursivity levels rather than the incoming order.
        pGetGroupsFromConfigTable(_newGroups)
        _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.ClearSelection()
        _dgZoneGroupsConfig.frmDatagrid.Show()
        _dgGroupsList.frmDatagrid.Show()
        _dgZoneList.frmZoneListDatagrid.Show()
    End Sub

    ''' <summary>
    ''' Standard dispose pattern: disposes the managed resources, then skips finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The _disposed flag makes repeated calls harmless. This matters because pWindowClose calls
    ''' Dispose from FormClosed, and this method then closes and disposes the same window.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)

        If Not Me._disposed Then

            If disposing Then

                If _btnApply IsNot Nothing Then
                    _btnApply.Dispose()
                End If

                If Not _frmWindow Is Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If

        End If
        _disposed = True

    End Sub

    ''' <summary>
    ''' Returns whether the host window is currently visible.
    ''' </summary>
    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible

    End Function

    Public Sub pShow()
        ' Shows the editor modally, owned by the main form; the call returns once the window
        ' closes.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    ''' <summary>
    ''' FormClosed handler: marks the editor as closing before disposing it.
    ''' </summary>
    Public Sub pWindowClose()
        _closing = True
        Dispose()
    End Sub

    ''' <summary>
    ''' Called after a configuration check with no errors. It refreshes the size labels, swaps the
    ''' error strip back for the grid's top bar, and resets every ID cell to black.
    ''' </summary>
    Public Sub pClearZoneGroupsErrors(cfgSize As Short, totalSize As Short)
        pSybUpdateDataSizeLabels(cfgSize, totalSize)
        _configErrorStatus.Visible = False
        _dgZoneGroupsConfig.frmDatagrid.pnlTopBar.Visible = True
        _lblError.Text = String.Empty
        _lblError.ToolTipText = _lblError.Text
        For row As Integer = 0 To _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.RowCount - 1
            _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Rows(row).Cells(COLS.ID).Style.ForeColor = Color.Black
        Next
    End Sub

    ''' <summary>
    ''' Shows errorTxt in the red strip in place of the grid's top bar and highlights offending
    ''' group IDs. For example, errorIds {3, 3, 7} produce the text "errorTxt: 3, 7" and turn the ID
    ''' cells of groups 3 and 7 red. Cells already red stay red until pClearZoneGroupsErrors runs.
    ''' </summary>
    Public Sub pNotifyZoneGroupsErrors(errorTxt As String, errorIds As UShort(), cfgSize As Short, totalSize As Short)
        pSybUpdateDataSizeLabels(cfgSize, totalSize)
        _configErrorStatus.Visible = True
        _dgZoneGroupsConfig.frmDatagrid.pnlTopBar.Visible = False
        _lblError.Text = errorTxt
        If (Not errorIds Is Nothing AndAlso errorIds.Length > 0) Then
            _lblError.Text &= ": " & String.Join(", ", errorIds.ToList.Distinct())
        End If
        _lblError.ToolTipText = _lblError.Text

        For row As Integer = 0 To _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.RowCount - 1

            ' Each row's ID cell value is converted to UShort so it can be matched against the
            ' UShort error IDs.
            If errorIds IsNot Nothing AndAlso Array.IndexOf(errorIds, CType(_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Rows(row).Cells(COLS.ID).Value, UShort)) >= 0 Then
                _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Rows(row).Cells(COLS.ID).Style.ForeColor = Color.Red
            End If

        Next

    End Sub

    ''' <summary>
    ''' Updates the two size labels against fixed limits of 1024 data bytes and 4000 total bytes.
    ''' For example, cfgSize 1100 shows "…: 1100 / 1024 Bytes" in red bold. A negative size shows "-
    ''' / -" in regular black, because negative values never exceed the limits.
    ''' </summary>
    Private Sub pSybUpdateDataSizeLabels(cfgSize As Short, totalSize As Short)
        ' Styling is chosen from the limit check before the text is set; the text below depends
        ' only on the sign of the value.
        If (cfgSize > 1024) Then
            _lblDataBytesCount.ForeColor = Color.Red
            _lblDataBytesCount.Font = CustomFont.GetInstance(_lblDataBytesCount.Font.Size, FontStyle.Bold)
        Else
            _lblDataBytesCount.ForeColor = Color.Black
            _lblDataBytesCount.Font = CustomFont.GetInstance(_lblDataBytesCount.Font.Size, FontStyle.Regular)
        End If

        If (totalSize > 4000) Then
            _lblTotalBytesCount.ForeColor = Color.Red
            _lblTotalBytesCount.Font = CustomFont.GetInstance(_lblTotalBytesCount.Font.Size, FontStyle.Bold)
        Else
            _lblTotalBytesCount.ForeColor = Color.Black
            _lblTotalBytesCount.Font = CustomFont.GetInstance(_lblTotalBytesCount.Font.Size, FontStyle.Regular)
        End If
        _lblDataBytesCount.Text = My.Resources.StringResources.GruposTamanoDatos & ": "
        If (CInt(cfgSize) >= 0) Then
            _lblDataBytesCount.Text &= cfgSize.ToString() & " / " & (CUShort(1024)).ToString() & " " & My.Resources.StringResources.Bytes

        Else
            _lblDataBytesCount.Text &= "- / -"
        End If
        _lblTotalBytesCount.Text = My.Resources.StringResources.GruposTamanoTotal & ": "
        If (CInt(totalSize) >= 0) Then
            _lblTotalBytesCount.Text &= totalSize.ToString() & " / " & (CUShort(4000)).ToString() & " " & My.Resources.StringResources.Bytes
        Else
            _lblTotalBytesCount.Text &= "- / -"
        End If

    End Sub

    ''' <summary>
    ''' Shows the row count against the 64-group maximum, the same limit used by the add button and
    ''' pButtonAddNewGroup.
    ''' </summary>
    Private Sub pUpdateCount()
        _lblGroupCount.Text = My.Resources.StringResources.GruposDeZonasCorto & ": " & _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.RowCount.ToString() & " / " & (CUShort(64)).ToString()
    End Sub

    ''' <summary>
    ''' Fires for every committed cell change; the column index is passed so that only a type-column
    ''' change re-evaluates the row.
    ''' </summary>
    Private Sub pGroupsConfigValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        pUpdateRowEditControls(_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Rows(e.RowIndex), e.ColumnIndex)
    End Sub


    ''' <summary>
    ''' For the "all zones" and "all groups" types, the member-list cell is made read-only and its
    ''' text transparent, hiding the list. Other types get an editable black cell. With col at its
    ''' default of -1 the check always runs; otherwise it runs only for column index 1.
    ''' </summary>
    Private Sub pUpdateRowEditControls(ByRef row As DataGridViewRow, Optional col As Integer = -1)
        If (col = -1 Or col = 1) Then
            Dim c As Byte = COLS.ITEM_ID_LIST
            ' The match is on the localized display string of the type, not on an enum value.
            Select Case row.Cells(COLS.TYPE).Value
                Case My.Resources.StringResources.GruposTodasLasZonas, My.Resources.StringResources.GruposTodosLosGrupos
                    row.Cells(c).ReadOnly = True
                    row.Cells(c).Style.ForeColor = Color.Transparent
                Case Else
                    row.Cells(c).ReadOnly = False
                    row.Cells(c).Style.ForeColor = Color.Black
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Apply button handler: sends the working array with False as the second argument.
    ''' </summary>
    Private Sub pRaiseGroupsConfigApply()
        ' A cell still in edit mode is committed first. This raises CellEndEdit, so the value is
        ' validated and reaches the grid before it is read.
        If (_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.IsCurrentCellInEditMode()) Then
            _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.EndEdit()
        End If

        pGetGroupsFromConfigTable(_newGroups)

        clsNEOcGUI.raiseZoneGroupsSetConfig(_newGroups, False)
    End Sub

    ''' <summary>
    ''' Writes the sorted, de-duplicated IDs of the selected zones into the member list of every
    ''' selected setup row. It then rebuilds the working array and sends it. The button is enabled
    ''' only when pCheckSelectZonesEnable found group-of-zones rows selected.
    ''' </summary>
    Private Sub pButtonSelectZones()
        Dim errTxt As String = String.Empty
        Dim nSelZones, nSelGroupSelRows As Integer
        nSelZones = _dgZoneList.frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count
        nSelGroupSelRows = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows.Count
        Dim newZones As Byte() = {}
        ' With no zone selected this gives a zero-length array, so the selected rows' member lists
        ' become empty strings.
        ReDim newZones(nSelZones - 1)
        If (nSelZones > 0) Then

            For i = 0 To nSelZones - 1
                newZones(i) = CType(_dgZoneList.frmZoneListDatagrid.dgvShowInfo.SelectedRows(i).Cells(clsFormZoneList.COLS.ID).Value, Byte)
            Next
        End If
        ' Sort and Distinct together give an ascending list without repeats; for example,
        ' selections 5, 2, 5 become "2, 5".
        Array.Sort(newZones)
        newZones = newZones.ToList().Distinct().ToArray()
        For i = 0 To nSelGroupSelRows - 1

            _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.ITEM_ID_LIST).Value = String.Join(", ", newZones)
        Next
        pGetGroupsFromConfigTable(_newGroups)
        clsNEOcGUI.raiseZoneGroupsSetConfig(_newGroups, True)
    End Sub

    ''' <summary>
    ''' Same flow as pButtonSelectZones, but the IDs are taken from the selected rows of the group
    ''' list and written into group-of-groups rows.
    ''' </summary>
    Private Sub pButtonSelectGroups()
        Dim errTxt As String = String.Empty
        Dim nSelGroups, nSelGroupSelRows As Integer
        nSelGroups = _dgGroupsList.frmDatagrid.dgvShowInfo.SelectedRows.Count
        nSelGroupSelRows = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows.Count
        Dim newGroups As Byte() = {}
        ReDim newGroups(nSelGroups - 1)
        If (nSelGroups > 0) Then

            For i = 0 To nSelGroups - 1
                newGroups(i) = CType(_dgGroupsList.frmDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.ID).Value, Byte)
            Next
        End If
        Array.Sort(newGroups)
        newGroups = newGroups.ToList().Distinct().ToArray()
        For i = 0 To nSelGroupSelRows - 1

            _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.ITEM_ID_LIST).Value = String.Join(", ", newGroups)
        Next
        pGetGroupsFromConfigTable(_newGroups)
        clsNEOcGUI.raiseZoneGroupsSetConfig(_newGroups, True)
    End Sub

    Private Sub pZoneSelectionChanged()
        pCheckSelectZonesEnable()

    End Sub
    Private Sub pGroupSelectionChanged()
        pCheckSelectGroupsEnable()
    End Sub

    ''' <summary>
    ''' A change in the setup grid's selection refreshes the add/delete buttons and both Select
    ''' buttons.
    ''' </summary>
    Private Sub pGroupConfigSelectionChanged()
        pCheckGroupsConfigButtonsEnable()
        pCheckZonesAndGroupsSelection()
    End Sub
    Private Sub pCheckZonesAndGroupsSelection()
        pCheckSelectZonesEnable()
        pCheckSelectGroupsEnable()

    End Sub

    ''' <summary>
    ''' Add is allowed only below 64 rows, delete only with a selection, and delete-all only when
    ''' rows exist.
    ''' </summary>
    Private Sub pCheckGroupsConfigButtonsEnable()
        Dim nRowsSelected As Integer = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows.Count
        Dim nRows As Integer = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Rows.Count

        _btnAddNewGroup.Enabled = (nRows < 64)
        _btnDeleteGroup.Enabled = (nRowsSelected > 0)
        _btnDeleteAll.Enabled = (nRows > 0)
    End Sub

    ''' <summary>
    ''' Enables the zone Select button only when at least one selected setup row is a ZONES group
    ''' and none is GROUPS, ALL_ZONES or ALL_GROUPS. Rows whose type string is not found in
    ''' COMBO_ZONE_GROUP_TYPES do not block it.
    ''' </summary>
    Private Sub pCheckSelectZonesEnable()
        Dim isZone As Boolean = False, isZoneGroup As Boolean = False, isZoneGroupOfZones As Boolean = False, isGroupOfGroups As Boolean = False, select_zone As Boolean = False
        For i = 0 To _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows.Count - 1
            ' The row type's position in COMBO_ZONE_GROUP_TYPES is compared with the
            ' ZM_GROUP_TYPES values, so the combo order must match the enum values.
            Select Case Array.IndexOf(COMBO_ZONE_GROUP_TYPES, _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.TYPE).Value)
                Case CType(ZM_GROUP_TYPES.ZM_GROUP_TYPE_ZONES, Integer)
                    isZoneGroup = True
                Case CType(ZM_GROUP_TYPES.ZM_GROUP_TYPE_GROUPS, Integer)
                    isGroupOfGroups = True
                Case CType(ZM_GROUP_TYPES.ZM_GROUP_TYPE_ALL_ZONES, Integer)
                    isZone = True
                Case CType(ZM_GROUP_TYPES.ZM_GROUP_TYPE_ALL_GROUPS, Integer)
                    isZoneGroupOfZones = True
            End Select
            ' Once a ZONES row and another type have both been seen, the result is false whatever
            ' remains, so the scan stops.
            If isZoneGroup And (isGroupOfGroups Or isZone Or isZoneGroupOfZones) Then Exit For
        Next
        select_zone = isZoneGroup And (Not (isGroupOfGroups Or isZone Or isZoneGroupOfZones))
        _btnSelectZones.Enabled = select_zone
    End Sub

    ''' <summary>
    ''' Mirror of pCheckSelectZonesEnable for the group Select button: enabled only when GROUPS rows
    ''' are selected and no row of the other three types is.
    ''' </summary>
    Private Sub pCheckSelectGroupsEnable()
        Dim isZone As Boolean = False, isZoneGroup As Boolean = False, isZoneGroupOfZones As Boolean = False, isGroupOfGroups As Boolean = False, select_group As Boolean = False
        For i = 0 To _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows.Count - 1
            Select Case Array.IndexOf(COMBO_ZONE_GROUP_TYPES, _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows(i).Cells(COLS.TYPE).Value)
                Case CType(ZM_GROUP_TYPES.ZM_GROUP_TYPE_ZONES, Integer)
                    isZoneGroup = True
                Case CType(ZM_GROUP_TYPES.ZM_GROUP_TYPE_GROUPS, Integer)
                    isGroupOfGroups = True
                Case CType(ZM_GROUP_TYPES.ZM_GROUP_TYPE_ALL_ZONES, Integer)
                    isZone = True
                Case CType(ZM_GROUP_TYPES.ZM_GROUP_TYPE_ALL_GROUPS, Integer)
                    isZoneGroupOfZones = True
            End Select
            If isGroupOfGroups And (isZoneGroup Or isZone Or isZoneGroupOfZones) Then Exit For
        Next

        select_group = isGroupOfGroups And (Not (isZoneGroup Or isZone Or isZoneGroupOfZones))
        _btnSelectGroups.Enabled = select_group

    End Sub

    ''' <summary>
    ''' Keeps the value held before editing, so pGroupConfigEndEdit can compare against it and
    ''' restore it.
    ''' </summary>
    Private Sub pGroupConfigBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        _oldCellVal = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Validates the committed cell. An ID must convert to a Byte of at least 1, and a member list
    ''' must pass fbValidateSelection for the row's type. Type and description changes are accepted
    ''' as they are. An invalid value is put back to the old one. A valid change rebuilds the
    ''' working array, refreshes and re-sorts both lists, and sends the configuration.
    ''' </summary>
    Private Sub pGroupConfigEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Dim row = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim newVal = row.Cells(e.ColumnIndex).Value
        Dim isZones As Boolean = False
        Dim isGroups As Boolean = False
        Dim isValid As Boolean = True

        ' An edit that leaves the value unchanged does nothing, so simply entering and leaving a
        ' cell sends nothing.
        If (_oldCellVal <> newVal) Then

            Select Case e.ColumnIndex
                Case COLS.ID

                    Try
                        ' A value outside 0..255 or one that is not numeric throws during the Byte
                        ' conversion and lands in the Catch, so in effect only 1..255 passes.
                        ' Uniqueness of IDs is not checked here.
                        If CType(newVal, Byte) < 1 _
                            Or CType(newVal, Byte) > 255 _
                            Then
                            isValid = False
                        End If
                    Catch ex As Exception

                        isValid = False
                    End Try
                    If (isValid) Then
                        pGroupConfigSelectionChanged()
                    End If

                Case COLS.ITEM_ID_LIST
                    Try
                        ' The range check in fbValidateSelection depends on the type: 1..1024 for
                        ' group-of-zones rows, 1..255 for group-of-groups rows, and none for other
                        ' types.
                        If (row.Cells(COLS.TYPE).Value = My.Resources.StringResources.GruposGrupoDeZonas) Then
                            isZones = True
                        ElseIf (row.Cells(COLS.TYPE).Value = My.Resources.StringResources.GruposGrupoDeGrupos) Then
                            isGroups = True
                        End If
                        ' newVal is passed ByRef and comes back normalized, sorted and
                        ' de-duplicated; it is written back to the cell only when valid.
                        isValid = fbValidateSelection(newVal, isZones, isGroups)
                        If (isValid) Then
                            row.Cells(e.ColumnIndex).Value = newVal
                        End If
                    Catch ex As Exception
                        isValid = False
                    End Try
                    If (isValid) Then
                        pGroupConfigSelectionChanged()
                    End If

                ' A type change may switch the member-list cell between editable and hidden.
                Case COLS.TYPE
                    pUpdateRowEditControls(row)
                    pGroupConfigSelectionChanged()
                Case COLS.DESCRIPTION
                    pGroupConfigSelectionChanged()

            End Select
            ' The old value is restored for any rejected column; only ID and member-list edits can
            ' be rejected.
            If (Not isValid) Then
                row.Cells(e.ColumnIndex).Value = _oldCellVal
            Else
                ' The rebuild happens before the lists are re-sorted, so the array follows the
                ' grid's row order at the moment of the edit.
                pGetGroupsFromConfigTable(_newGroups)
                pUpdateGroupSelectionList(_newGroups) 'update group selection list
                _dgZoneGroupsConfig.pDoSort()
                _dgGroupsList.pDoSort()
                clsNEOcGUI.raiseZoneGroupsSetConfig(_newGroups, True)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Checks a member-list string and normalizes it in place. Only digits, spaces and commas are
    ''' allowed, and an empty or Nothing value fails. Each comma-separated piece must fall in the
    ''' type's range. For example, "5, 3,3" splits into "5", " 3" and "3", converts to 5, 3, 3, and
    ''' becomes "3, 5".
    ''' </summary>
    Private Function fbValidateSelection(ByRef currentVal As String, isZones As Boolean, isGroups As Boolean) As Boolean
        Dim iRet As Boolean = True
        Dim validchars As String = "0123456789 ,"
        If (currentVal Is Nothing) Then
            iRet = False
        ElseIf (currentVal.Length <= 0) Then
            iRet = False
        Else
            For Each c As Char In currentVal
                If Not validchars.Contains(c) Then
                    iRet = False
                    Exit For
                End If
            Next
        End If

        If (iRet) Then
            Dim splitx(-1) As Integer
            Dim split1(-1) As String
            ' RemoveEmptyEntries drops the empty pieces left by doubled or trailing commas, such
            ' as "1,,2,".
            split1 = currentVal.Split({","}, StringSplitOptions.RemoveEmptyEntries)
            ReDim splitx(split1.Length - 1)
            Dim xx As Integer = -1
            For i = 0 To split1.Length - 1
                ' Leading and trailing spaces convert cleanly, but a piece such as "1 2" or " "
                ' throws here. The exception reaches the caller's Try, which treats the value as
                ' invalid.
                xx = CType(split1(i), Integer)
                If (isZones) Then
                    If xx < 1 OrElse xx > 1024 Then
                        iRet = False
                    End If
                End If
                If (isGroups) Then
                    If xx < 1 Or xx > 255 Then
                        iRet = False
                    End If
                End If
                splitx(i) = xx
            Next
            ' currentVal is rewritten only when every piece is in range, so a rejected value
            ' reaches the caller unchanged.
            If (iRet) Then
                Array.Sort(splitx)
                splitx = splitx.ToList().Distinct().ToArray()
                currentVal = String.Join(", ", splitx)
            End If
        End If

        Return iRet
    End Function

    ''' <summary>
    ''' Rebuilds the working array and compares it with the snapshot. Unless closing was already
    ''' accepted, a change prompts the user, and answering No cancels the close. Once past the
    ''' prompt, _closing is set so later closing events skip it.
    ''' </summary>
    Private Sub hWindowClosing(sender As Object, e As FormClosingEventArgs)
        pGetGroupsFromConfigTable(_newGroups)
        NEO240EN.fbUpdateGroupsRecursivityLevel(_newGroups, Nothing, Nothing)
        Dim groupCfgChanged As Boolean = fbCheckChanges(_newGroups)
        If Not _closing Then
            If (groupCfgChanged AndAlso clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoGruposPerderCambios, STR_APP_NAME,
             clsFrmDialog.Image.Question, "", False, False, "", False) = DialogResult.No) Then
                e.Cancel = True
                Exit Sub
            End If

        End If
        _closing = True

    End Sub

    ''' <summary>
    ''' Replaces grps with a new array holding one entry per setup-grid row, in row order; zero rows
    ''' give an empty array. Each type is the index of its display string in COMBO_ZONE_GROUP_TYPES,
    ''' cast to ZM_GROUP_TYPES. Recursivity levels are then computed over the whole array.
    ''' </summary>
    Private Sub pGetGroupsFromConfigTable(ByRef grps As stGROUP_CONFIG())
        Dim nrows As Integer = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.RowCount
        Dim itemsplit(-1) As String
        ReDim grps(nrows - 1)
        For i As Integer = 0 To nrows - 1
            grps(i).id = CByte(_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(COLS.ID, i).Value)
            grps(i).desc = CStr(_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(COLS.DESCRIPTION, i).Value)
            grps(i).type = CType(Array.IndexOf(COMBO_ZONE_GROUP_TYPES, _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(COLS.TYPE, i).Value), ZM_GROUP_TYPES)
            ' An empty member-list cell gives a zero-length itemIdList, such as a hidden list on
            ' an "all" type row.
            If (_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(COLS.ITEM_ID_LIST, i).Value = String.Empty) Then
                ReDim grps(i).itemIdList(-1)
            Else
                ' Splitting "3, 5" on the comma gives "3" and " 5"; CUShort accepts the leading
                ' space, so the result is {3, 5}.
                itemsplit = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(COLS.ITEM_ID_LIST, i).Value.Split(",")
                grps(i).itemIdList = itemsplit.Select(Function(x) CUShort(x)).ToArray()
            End If
        Next

        NEO240EN.fbUpdateGroupsRecursivityLevel(grps, Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Reports a change when the group count differs from the snapshot, or when any element at the
    ''' same position fails Compare. A difference in row order therefore counts as a change.
    ''' </summary>
    Private Function fbCheckChanges(grps As stGROUP_CONFIG()) As Boolean
        If (_oldGroups.Length <> grps.Length) Then
            Return True
        Else
            For igrp = 0 To _oldGroups.Length - 1
                If (Not _oldGroups(igrp).Compare(_newGroups(igrp))) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function
    ''' <summary>
    ''' Clears and refills the read-only group list from an array; Nothing just leaves it empty.
    ''' </summary>
    Private Sub pUpdateGroupSelectionList(grps As stGROUP_CONFIG())
        _dgGroupsList.pClearList()
        If Not grps Is Nothing Then
            For i = 0 To grps.Length - 1
                _dgGroupsList.pAddListEntry(grps(i).id.ToString(), fsGetZoneGroupTypeStringName(grps(i).type), String.Join(", ", grps(i).itemIdList), grps(i).desc, grps(i).recursivityLevel, False, False)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Clears and refills the editable setup grid from an array; Nothing just leaves it empty.
    ''' </summary>
    Private Sub pUpdateGroupConfigList(grps As stGROUP_CONFIG())
        _dgZoneGroupsConfig.pClearList()
        If Not grps Is Nothing Then
            For i = 0 To grps.Length - 1
                _dgZoneGroupsConfig.pAddListEntry(grps(i).id.ToString(), fsGetZoneGroupTypeStringName(grps(i).type), String.Join(", ", grps(i).itemIdList), grps(i).desc, grps(i).recursivityLevel, True, False)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the smallest ID from 1 to 255 not used by a setup row; for used IDs 1, 2, 4 it
    ''' returns 3. It returns 0 only if all 255 are taken, which the 64-row limit prevents on the
    ''' add path.
    ''' </summary>
    Private Function fbGetFirstFreeGroupId() As Byte
        Dim iRet As Byte = CByte(0) 'unconfigured
        Dim nrows = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.RowCount
        Dim listUsedIds As New List(Of Byte)
        For i = 0 To nrows - 1
            listUsedIds.Add(CByte(_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(COLS.ID, i).Value))
        Next
        For b = 1 To 255
            If Not listUsedIds.Contains(CByte(b)) Then
                iRet = CByte(b)
                Exit For
            End If
        Next
        Return iRet
    End Function

    ''' <summary>
    ''' Refreshes all button states once the window is first shown and the grids hold their final
    ''' selection.
    ''' </summary>
    Private Sub pEditorShown()

        pGroupConfigSelectionChanged()

    End Sub

    ''' <summary>
    ''' Adds a group-of-zones entry using the first free ID, a default name, and a member list
    ''' holding that same number. Both lists are rebuilt from the table plus the new entry and
    ''' sorted. The new row is then selected and scrolled into view, and the configuration is sent.
    ''' </summary>
    Private Sub pButtonAddNewGroup()
        Dim newgrp As stGROUP_CONFIG
        Dim grps(-1) As stGROUP_CONFIG

        ' Same 64-row ceiling that controls the add button's Enabled state.
        If (_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.RowCount < 64) Then

            newgrp.id = fbGetFirstFreeGroupId()
            newgrp.desc = fsGetDefaultZoneGroupName(newgrp.id)
            newgrp.type = NEO240EN.ZM_GROUP_TYPES.ZM_GROUP_TYPE_ZONES
            ' The new group's member list starts as the zone with the same number as its ID; for
            ' example, new group 3 contains zone 3.
            newgrp.itemIdList = {newgrp.id}

            pGetGroupsFromConfigTable(grps)

            'add new group
            Dim _lstgrps = grps.ToList
            _lstgrps.Add(newgrp)
            grps = _lstgrps.ToArray

            'update group config list
            pUpdateGroupConfigList(grps)
            'update group select list
            pUpdateGroupSelectionList(grps)

            ' Selection is cleared before sorting, so only the new row ends up selected after the
            ' loop below.
            _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.ClearSelection()
            _dgZoneGroupsConfig.pDoSort()
            _dgGroupsList.pDoSort()

            'Select new group
            For i = 0 To _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Rows.Count - 1
                ' The new row is found by ID because sorting may have moved it from the end of the
                ' list.
                If (CByte(_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(COLS.ID, i).Value) = newgrp.id) Then
                    _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(COLS.ID, i).Selected = True
                    _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.CurrentCell = _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Item(COLS.ID, i)
                    _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.FirstDisplayedScrollingRowIndex = i
                    Exit For
                End If
            Next

            ' The locally built array is sent; _newGroups is refreshed from the grid on later
            ' edits, Apply or close.
            clsNEOcGUI.raiseZoneGroupsSetConfig(grps, True)

            'update info and buttons
            pUpdateCount()
            pCheckGroupsConfigButtonsEnable()
        End If
    End Sub
    ''' <summary>
    ''' Removes every selected setup row, then rebuilds the group list from the remaining rows and
    ''' sends the result.
    ''' </summary>
    Private Sub pButtonDeleteGroup()
        If (_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows.Count > 0) Then
            ' The loop bound is the selection count taken once at the start. Each pass removes the
            ' current first selected row, because the SelectedRows collection shrinks after each
            ' removal.
            For i = 1 To _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows.Count
                _dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.Rows.Remove(_dgZoneGroupsConfig.frmDatagrid.dgvShowInfo.SelectedRows(0))
            Next
            Dim updGrps(-1) As stGROUP_CONFIG

            pGetGroupsFromConfigTable(updGrps)
            pUpdateGroupSelectionList(updGrps)
            clsNEOcGUI.raiseZoneGroupsSetConfig(updGrps, True)
            pUpdateCount()
            pCheckGroupsConfigButtonsEnable()
        End If
    End Sub

    ''' <summary>
    ''' Clears all groups only after the user confirms with Yes in the warning dialog.
    ''' </summary>
    Private Sub pButtonDeleteAllGroups()
        If (clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoGruposDeZonasPerderConfigActual, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes) Then
            pDeleteAllGroups()
        End If
    End Sub
    ''' <summary>
    ''' Empties both grids and sends an empty configuration directly rather than reading it from the
    ''' cleared table.
    ''' </summary>
    Private Sub pDeleteAllGroups()
        _dgZoneGroupsConfig.pClearList()
        _dgGroupsList.pClearList()
        ' A new empty array is sent, so the receiver sees zero groups.
        clsNEOcGUI.raiseZoneGroupsSetConfig(New stGROUP_CONFIG() {}, True)
        pUpdateCount()
        pCheckGroupsConfigButtonsEnable()

    End Sub

    ''' <summary>
    ''' Imports a binary group file after a second confirmation, because the import replaces the
    ''' current setup. On successful decoding it refills both grids, updates counts and buttons,
    ''' remembers the folder, reports success, and sends the configuration. A decode failure or a
    ''' read exception shows the same warning and leaves the grids untouched.
    ''' </summary>
    Private Sub pButtonLoadFromfile()
        Dim cfg As Byte() = {}
        Dim grpConfig(-1) As stGROUP_CONFIG
        Dim iRet As Boolean 'control returns true means config was done correctly
        Dim openFileDialog As New System.Windows.Forms.OpenFileDialog()
        openFileDialog.Title = My.Resources.StringResources.GruposDeZonasCorto & " - " & My.Resources.StringResources.GruposImportConfigFromFile
        openFileDialog.DefaultExt = EXTENSION_FILE_BINARY
        openFileDialog.AddExtension = False
        openFileDialog.InitialDirectory = mdlZoneGroups._groupFilesDir
        openFileDialog.Filter = My.Resources.StringResources.ArchivosBinarios + "|*." + EXTENSION_FILE_BINARY + "|" + My.Resources.StringResources.TodosLosArchivos + "|*.*"
        openFileDialog.FilterIndex = 0
        openFileDialog.RestoreDirectory = True

        If openFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoGruposDeZonasPerderConfigActual, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                Try
                    'import group config
                    iRet = NEO240EN.fbDecodeGroupsConfiguration(System.IO.File.ReadAllBytes(openFileDialog.FileName), grpConfig)
                    If iRet Then
                        ' update grid
                        pUpdateGroupConfigList(grpConfig)

                        'update group selection list
                        pUpdateGroupSelectionList(grpConfig)

                        pUpdateCount()
                        pCheckGroupsConfigButtonsEnable()
                        ' The folder is remembered only after a successful import and becomes the
                        ' starting folder for the next load or save.
                        mdlZoneGroups._groupFilesDir = System.IO.Path.GetDirectoryName(openFileDialog.FileName)
                        'inform success
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoGruposDeZonasImportacionCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
                        'send config to manager
                        clsNEOcGUI.raiseZoneGroupsSetConfig(grpConfig, True)
                    Else
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoGruposDeZonasImportacionIncorrecta, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    End If
                Catch ex As Exception
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoGruposDeZonasImportacionIncorrecta, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exports the current setup grid as an encoded binary file. Any encoding failure or write
    ''' exception shows the export warning and writes nothing.
    ''' </summary>
    Private Sub pButtonSaveTofile()

        Dim cfg As Byte() = {}
        Dim grpConfig(-1) As stGROUP_CONFIG
        Dim iRet As Boolean 'control returns true means config was done correctly
        Dim saveFileDialog As New System.Windows.Forms.SaveFileDialog()

        saveFileDialog.Title = My.Resources.StringResources.GruposDeZonasCorto & " - " & My.Resources.StringResources.GruposExportarConfigAFichero
        saveFileDialog.DefaultExt = EXTENSION_FILE_BINARY
        saveFileDialog.AddExtension = True 'add extension if not present
        saveFileDialog.InitialDirectory = mdlZoneGroups._groupFilesDir
        saveFileDialog.Filter = My.Resources.StringResources.ArchivosBinarios + " | *." + EXTENSION_FILE_BINARY
        saveFileDialog.FilterIndex = 1
        saveFileDialog.RestoreDirectory = True
        saveFileDialog.OverwritePrompt = True

        If saveFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Try
                pGetGroupsFromConfigTable(grpConfig)
                ' The file is written only when encoding reports success; cfg then holds the bytes
                ' to save.
                iRet = NEO240EN.fbEncodeGroupsConfiguration(grpConfig, cfg, CUShort(0))
                If Not iRet Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoGruposExportacionIncorrecta, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Else
                    System.IO.File.WriteAllBytes(saveFileDialog.FileName, cfg)
                    mdlZoneGroups._groupFilesDir = System.IO.Path.GetDirectoryName(saveFileDialog.FileName)
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoGruposExportacionCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
                End If
            Catch ex As Exception
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoGruposExportacionIncorrecta, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, replaces all groups with one group-of-zones entry per zone-list row.
    ''' Entry i gets ID i+1, the default name for that number, and a member list holding only zone
    ''' i+1. For example, 3 zones give groups 1, 2 and 3, each containing the zone with its own
    ''' number.
    ''' </summary>
    Private Sub pButtonLoadDefaults()
        If (clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoGruposDeZonasPerderConfigActual, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes) Then
            pDeleteAllGroups()
            ' The group count follows the number of rows in the zone list, not the zones' ID
            ' values.
            Dim param_max As Integer = _dgZoneList.frmZoneListDatagrid.dgvShowInfo.RowCount

            ReDim _newGroups(param_max - 1)
            For i = 0 To param_max - 1
                _newGroups(i).id = CByte(i + 1)
                _newGroups(i).type = NEO240EN.ZM_GROUP_TYPES.ZM_GROUP_TYPE_ZONES
                _newGroups(i).desc = NEO240EN.fsGetDefaultZoneGroupName(CUShort(i + 1))
                _newGroups(i).itemIdList = {CUShort(i + 1)}
            Next
            pUpdateGroupConfigList(_newGroups)
            pUpdateGroupSelectionList(_newGroups)
            pUpdateCount()
            pCheckGroupsConfigButtonsEnable()
            ' _newGroups is set directly here, so the array sent matches the values just built
            ' rather than the re-sorted grid order.
            clsNEOcGUI.raiseZoneGroupsSetConfig(_newGroups, True)
        End If
    End Sub

#End Region

#Region "Handlers"

    ''' <summary>
    ''' On window load, the starting working array is sent once, so the size labels and any errors
    ''' show before the first edit.
    ''' </summary>
    Private Sub hWindowLoad()
        clsNEOcGUI.raiseZoneGroupsSetConfig(_newGroups, True)
    End Sub

#End Region

End Class

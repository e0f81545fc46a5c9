' Turns a generic datagrid template form into an editable table of speaker lines for one device,
' and relays the user's edits outward as events on clsNEOcGUI. The constructor builds everything
' once: thirteen columns, a calibration toolbar button, two tolerance spinners and the grid event
' handlers. A display cycle starts with pShowList, which stores the device key, sets
' _needDataRefresh and raises the start-refresh notice. Rows are then added or updated by ID
' through pAddSpeakerLinesListEntry and pUpdateLineStatusAndImpMeas, and pDataRefreshed clears the
' flag and removes rows whose IDs were not reported. While _needDataRefresh is set, clicks and
' double-clicks do not start cell edits, and pCellBeginEdit and pCellEndEdit work as a pair to
' detect real changes.
Option Explicit On
Public Class clsFormSpeakerLinesList
    Implements IDisposable

    ''' <summary>
    ''' Public and WithEvents so that DataGridView1_CellClick can attach to its
    ''' evDgvShowInfoCellClick event with a Handles clause. This class owns the form and disposes it
    ''' in Dispose(Boolean).
    ''' </summary>
    Public WithEvents frmSpeakerLinesDatagrid As clsFrmDatagridTemplate = Nothing

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts as True, so no cell edit can begin before the first pDataRefreshed. pShowList,
    ''' pNeedDataRefresh, pRaiseStartRefresh and pRequestItemList set it to True again, and only
    ''' pDataRefreshed clears it.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    ''' <summary>
    ''' Holds the value of the cell being edited, captured by pCellBeginEdit. pCellEndEdit compares
    ''' against it, so only one edit at a time is tracked.
    ''' </summary>
    Private _oldCellVal As Object = Nothing
    Private _sortingColumn As DataGridViewColumn
    ''' <summary>
    ''' Set to ID ascending in the constructor, then replaced in pClearList by whatever column and
    ''' order the grid currently reports.
    ''' </summary>
    Private _sortDirection As Object
    ''' <summary>
    ''' The device whose lines are listed. pShowList sets it, and every event raised toward
    ''' clsNEOcGUI passes it along so the receiver knows which device the change applies to.
    ''' </summary>
    Private _showDeviceKey As String = String.Empty

    Private btnImpedanceCalibration As ToolStripButton

    Private nudImpLowerTolerance As NumericUpDown
    Private lblImpLowerTolerance As Label
    Private nudImpUpperTolerance As NumericUpDown
    Private lblImpUpperTolerance As Label

    Private disposedValue As Boolean

    ''' <summary>
    ''' Each value is used as a column index. The constructor appends the columns in exactly this
    ''' order, so inserting or reordering a column here without doing the same there would send
    ''' every lookup to the wrong column.
    ''' </summary>
    Private Enum COLS

        ID = 0
        DESC
        LINE_STATUS
        FAULT
        ENABLE_EOL_SUP
        ENABLE_IMP_SUP
        ENABLE_IMP_SUP_PROT
        NOM_IMP
        NOM_IMP_A
        NOM_IMP_B
        IMP
        IMP_DEV
        IMP_CAL_STATE
    End Enum

    Public Sub New()

        ' The form is embedded as a child control (not top level, docked to fill) and stays hidden
        ' until pShowList shows it.
        frmSpeakerLinesDatagrid = New clsFrmDatagridTemplate()
        frmSpeakerLinesDatagrid.TopLevel = False
        frmSpeakerLinesDatagrid.Dock = DockStyle.Fill
        frmSpeakerLinesDatagrid.Hide()
        frmSpeakerLinesDatagrid.lblTopBarTitle.Text = String.Empty
        frmSpeakerLinesDatagrid.pnlTopBar.Height = 25

        With frmSpeakerLinesDatagrid.dgvShowInfo

            ' Typing starts an edit here, and a double-click also starts one through pEditCell.
            ' Checkbox cells start editing on a single click in DataGridView1_CellClick instead.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            .MultiSelect = True
            .AllowUserToResizeColumns = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

            ' In Fill mode, only columns whose AutoSizeMode is Fill share the spare width by
            ' FillWeight. Here those are DESC and LINE_STATUS at weight 150 each, while ID sizes
            ' to its content and the rest keep their fixed width of 100.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Dim col As DataGridViewColumn

            'ID
            .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
            col = .Columns(COLS.ID)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            col.MinimumWidth = 40
            col.Width = 40
            col.FillWeight = 40
            col.SortMode = DataGridViewColumnSortMode.Automatic

            'Name
            .Columns.Add(COLS.DESC, My.Resources.StringResources.Nombre)
            col = .Columns(COLS.DESC)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            col.MinimumWidth = 100
            col.Width = 100
            col.FillWeight = 150
            col.SortMode = DataGridViewColumnSortMode.Automatic

            'Line Status
            .Columns.Add(COLS.LINE_STATUS, My.Resources.StringResources.EstadoDeLinea)
            col = .Columns(COLS.LINE_STATUS)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            col.Width = 100
            col.MinimumWidth = 100
            col.FillWeight = 150
            col.SortMode = DataGridViewColumnSortMode.Automatic

            'Line Fault
            .Columns.Add(COLS.FAULT, My.Resources.StringResources.Fallo)
            col = .Columns(COLS.FAULT)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.Width = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic

            'Enable EOL Sup
            .Columns.Add(COLS.ENABLE_EOL_SUP, My.Resources.StringResources.EOLinputs)
            col = .Columns(COLS.ENABLE_EOL_SUP)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.Width = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic

            'Enable IMP SUP
            .Columns.Add(COLS.ENABLE_IMP_SUP, My.Resources.StringResources.ImpMed)
            col = .Columns(COLS.ENABLE_IMP_SUP)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.Width = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic

            'Enable IMP SUP PROT
            Dim newCol As DataGridViewCheckBoxColumn
            ' This column is built by hand so that its cell template is a checkbox cell. It is
            ' added without a name, so its index comes only from its position: it is the seventh
            ' column added, which matches ENABLE_IMP_SUP_PROT = 6.
            newCol = New DataGridViewCheckBoxColumn()
            newCol.HeaderText = My.Resources.StringResources.ImpMedProt
            newCol.MinimumWidth = 100
            newCol.Width = 100
            newCol.FillWeight = 100
            newCol.SortMode = DataGridViewColumnSortMode.Automatic
            newCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            newCol.CellTemplate = New System.Windows.Forms.DataGridViewCheckBoxCell
            DirectCast(newCol.CellTemplate, System.Windows.Forms.DataGridViewCheckBoxCell).FlatStyle = CHECKBOX_CELL_FLATSTYLE
            .Columns.Add(newCol)

            'Column IMP NOMINAL 
            .Columns.Add(COLS.NOM_IMP, My.Resources.StringResources.ImpedanciaNominal)
            col = .Columns(COLS.NOM_IMP)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.Width = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic

            'Column IMP A NOMINAL 
            .Columns.Add(COLS.NOM_IMP_A, $"{My.Resources.StringResources.ImpedanciaNominal} {My.Resources.StringResources.letraA}")
            col = .Columns(COLS.NOM_IMP_A)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.Width = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic

            'Column IMP B NOMINAL 
            .Columns.Add(COLS.NOM_IMP_B, $"{My.Resources.StringResources.ImpedanciaNominal} {My.Resources.StringResources.letraB}")
            col = .Columns(COLS.NOM_IMP_B)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.Width = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic

            .Columns.Add(COLS.IMP, My.Resources.StringResources.Impedancia)
            col = .Columns(COLS.IMP)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.Width = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic

            .Columns.Add(COLS.IMP_DEV, My.Resources.StringResources.ImpDesv)
            col = .Columns(COLS.IMP_DEV)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.Width = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic

            .Columns.Add(COLS.IMP_CAL_STATE, My.Resources.StringResources.CalibracionResultado)
            col = .Columns(COLS.IMP_CAL_STATE)
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            col.Width = 100
            col.FillWeight = 100
            col.SortMode = DataGridViewColumnSortMode.Automatic

            ' Default sort state is the ID column ascending. pSortCompare handles the numeric
            ' ordering for that column.
            _sortingColumn = .Columns(COLS.ID)
            _sortDirection = SortOrder.Ascending

        End With

        With frmSpeakerLinesDatagrid

            ' This panel holds the two tolerance labels and spinners built below. pShowList
            ' enables or disables the panel as a whole.
            .pnlSpecialParameters.Height = 30
            .pnlSpecialParameters.Show()

            .tsToolBar.Show()

            With .tsToolBar.Items

                ' Asks for impedance calibration of the selected rows. pSelectionChanged keeps it
                ' enabled only while at least one row is selected.
                btnImpedanceCalibration = New ToolStripButton
                With btnImpedanceCalibration
                    .Image = My.Resources.loadPresetIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.CalibrarSeleccionadas
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New Padding(0, 0, 1, 0)
                    .AutoSize = True
                    .Height = 22
                    .Width = 120
                    AddHandler .Click, AddressOf hImpedanceCalibration
                End With
                .Add(btnImpedanceCalibration)

            End With

            With .pnlSpecialParameters

                'Impedance Lower Tolerance NumericUpDown
                lblImpLowerTolerance = New Label
                With lblImpLowerTolerance
                    .Text = $"{My.Resources.StringResources.ImpTolInf} (%) :"
                    .Left = 5
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .AutoSize = True
                    .Top = 7
                End With
                .Controls.Add(lblImpLowerTolerance)

                ' The range ends up as 0 to 1000, because the Maximum and Minimum assignments at
                ' the end of this block overwrite the earlier 12 and -100.
                nudImpLowerTolerance = New clsNumericUpDown
                With nudImpLowerTolerance
                    .Maximum = 12
                    .Minimum = -100
                    .Width = 50
                    .Height = 12
                    .BorderStyle = BorderStyle.FixedSingle
                    .Top = 5
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    ' Placed 5 pixels right of the label, which depends on the label having
                    ' already been auto-sized.
                    .Left = lblImpLowerTolerance.Right + 5
                    .Maximum = 1000
                    .Minimum = 0
                    AddHandler .ValueChanged, AddressOf hImpLowerTolerance
                End With
                .Controls.Add(nudImpLowerTolerance)

                'Impedance Upper Tolerance NumericUpDown
                lblImpUpperTolerance = New Label
                With lblImpUpperTolerance
                    .Text = $"{My.Resources.StringResources.ImpTolSup} (%) :"
                    .Left = 5
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .AutoSize = True
                    .Top = 7
                    ' This second Left assignment replaces the 5 above, putting the upper label 10
                    ' pixels right of the lower spinner.
                    .Left = nudImpLowerTolerance.Right + 10
                End With
                .Controls.Add(lblImpUpperTolerance)

                nudImpUpperTolerance = New clsNumericUpDown
                With nudImpUpperTolerance
                    .Maximum = 12
                    .Minimum = -100
                    .Width = 50
                    .Height = 12
                    .BorderStyle = BorderStyle.FixedSingle
                    .Top = 5
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .Left = lblImpUpperTolerance.Right + 5
                    .Maximum = 1000
                    .Minimum = 0
                    ' Both spinners share hImpLowerTolerance, which always sends the lower and
                    ' upper values together. A change to either one therefore reports the full
                    ' pair.
                    AddHandler .ValueChanged, AddressOf hImpLowerTolerance
                End With
                .Controls.Add(nudImpUpperTolerance)

            End With

            ' These handlers implement editing: a double-click starts an edit, begin-edit stores
            ' the old value, and end-edit raises a change event if the value differs. The sort
            ' handler makes the ID column sort numerically.
            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
            AddHandler .evSortCompare, AddressOf pSortCompare
            AddHandler .evSelectionChanged, AddressOf pSelectionChanged
            ' The form stays hidden after construction and is first shown by pShowList.
            .Hide()

        End With

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Only the disposing path does any work. The _disposed flag makes repeat calls leave the
    ''' already disposed form alone.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed AndAlso disposing Then
            Me._disposed = True
            Me.frmSpeakerLinesDatagrid.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' True from the start of a refresh cycle until pDataRefreshed ends it.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Ends a refresh cycle. idCol is expected to hold, as keys, the ID strings of every line
    ''' reported in this cycle, and grid rows whose ID is not among those keys are removed. For
    ''' example, with rows 1, 2 and 3 and keys "1" and "3", only row 2 goes. A Nothing or empty
    ''' collection clears the whole grid. When no refresh was pending, the call only repaints.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)

        Dim row As DataGridViewRow
        Dim i As Integer

        If _needDataRefresh Then
            _needDataRefresh = False
            If idCol IsNot Nothing Then
                If idCol.Count() > 0 Then
                    ' Remove any row not in the list.
                    With frmSpeakerLinesDatagrid.dgvShowInfo
                        ' Walking backwards keeps the indices of rows not yet visited valid as
                        ' rows are removed.
                        For i = .Rows.Count() - 1 To 0 Step -1
                            row = .Rows(i)
                            ' CInt followed by ToString normalises the stored ID before the key
                            ' lookup, so a cell holding "07" is looked up as "7".
                            If Not idCol.Contains(CInt(row.Cells(COLS.ID).Value).ToString()) Then
                                .Rows.Remove(row)
                            End If
                        Next i
                    End With
                Else
                    ' I didn't get any lines. Clear all.
                    pClearList()
                End If
            Else
                ' I got a null list. Clear all.
                pClearList()
            End If
        End If

        ' Repaints any invalidated area of the grid whether or not rows were pruned.
        frmSpeakerLinesDatagrid.dgvShowInfo.Update()
    End Sub

    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Adds or updates a row by ID. A linear scan finds an existing row; otherwise a new row is
    ''' created with custom combo and numeric cells. For both kinds of row, the values and per-cell
    ''' read-only flags are then rewritten from the arguments. Passing disable = True blanks and
    ''' locks every configuration cell.
    ''' </summary>
    Public Sub pAddSpeakerLinesListEntry(id As String, desc As String, impSup As String, impSupProt As Boolean,
                                      nomImp As String, nomImpA As String, nomImpB As String,
                                      eolSup As String, disable As Boolean)

        Dim row As DataGridViewRow = Nothing
        Dim newRow As Boolean = True

        ' Scan the list to see if the ID is already in.
        For Each row In frmSpeakerLinesDatagrid.dgvShowInfo.Rows
            ' With loose typing, the cell value is compared to the id string, so IDs must be
            ' passed in the same form they were first stored.
            If row.Cells(COLS.ID).Value = id Then
                newRow = False
                Exit For
            End If
        Next

        If newRow Then
            ' The id is not in the list.

            row = New DataGridViewRow()
            ' CreateCells gives the row one default cell per grid column. Selected cells are then
            ' swapped for custom cell types before the row is added to the grid.
            row.CreateCells(frmSpeakerLinesDatagrid.dgvShowInfo)

            With row

                .Cells(COLS.ENABLE_IMP_SUP) = New clsCustomComboBoxDGVCell(COMBO_OPS_SPK_LINES_IMP_SUP, 0)
                .Cells(COLS.ENABLE_IMP_SUP_PROT).Value = False
                .Cells(COLS.NOM_IMP) = New NumericUpDownCell(0, 9999, 0, 1, 1, My.Resources.StringResources.OhmAbrv)
                .Cells(COLS.NOM_IMP_A) = New NumericUpDownCell(0, 9999, 0, 1, 1, My.Resources.StringResources.OhmAbrv)
                .Cells(COLS.NOM_IMP_B) = New NumericUpDownCell(0, 9999, 0, 1, 1, My.Resources.StringResources.OhmAbrv)
                .Cells(COLS.IMP) = New NumericUpDownCell(0, 65000, 0, 1, 1, My.Resources.StringResources.OhmAbrv)
                ' The measured impedance, deviation and calibration result start blank until
                ' pUpdateLineStatusAndImpMeas supplies readings.
                .Cells(COLS.IMP).Value = String.Empty
                .Cells(COLS.IMP_DEV).Value = String.Empty
                .Cells(COLS.IMP_CAL_STATE).Value = String.Empty
                .Cells(COLS.ENABLE_EOL_SUP) = New clsCustomComboBoxDGVCell(COMBO_OPS_SPK_LINES_EOL_IN, 0)

            End With

        End If

        With row

            ' hasImp is True for any supervision choice other than the Ninguna resource string.
            ' hasImpAB is True only for the ImpMedAyB or ImpMedClaseA strings.
            Dim hasImp As Boolean = impSup <> My.Resources.StringResources.Ninguna
            Dim hasImpAB As Boolean = (impSup = My.Resources.StringResources.ImpMedAyB) Or (impSup = My.Resources.StringResources.ImpMedClaseA)

            .Cells(COLS.ENABLE_IMP_SUP_PROT).ReadOnly = disable
            .Cells(COLS.NOM_IMP).ReadOnly = disable
            .Cells(COLS.ENABLE_IMP_SUP).ReadOnly = disable
            ' The A and B nominal cells are editable only when the row is enabled and in one of
            ' the two A/B modes. For example, impSup = ImpMedAyB with disable False leaves both
            ' editable and fills them from nomImpA and nomImpB.
            .Cells(COLS.NOM_IMP_A).ReadOnly = disable OrElse Not hasImpAB
            .Cells(COLS.NOM_IMP_B).ReadOnly = disable OrElse Not hasImpAB
            .Cells(COLS.ENABLE_EOL_SUP).ReadOnly = disable

            .Cells(COLS.ID).Value = id
            .Cells(COLS.DESC).Value = desc

            If disable Then
                ' A disabled row shows no supervision option at all, rather than its last value.
                .Cells(COLS.ENABLE_IMP_SUP).Value = String.Empty
            Else
                .Cells(COLS.ENABLE_IMP_SUP).Value = impSup
            End If

            .Cells(COLS.ENABLE_IMP_SUP_PROT).Value = impSupProt

            ' A and B nominal values are shown only in the two A/B modes. In every other mode,
            ' including no supervision, both cells are blanked so no stale value remains.
            If hasImp Then
                If hasImpAB Then
                    .Cells(COLS.NOM_IMP_A).Value = nomImpA
                    .Cells(COLS.NOM_IMP_B).Value = nomImpB
                Else
                    .Cells(COLS.NOM_IMP_A).Value = String.Empty
                    .Cells(COLS.NOM_IMP_B).Value = String.Empty
                End If
            Else
                .Cells(COLS.NOM_IMP_A).Value = String.Empty
                .Cells(COLS.NOM_IMP_B).Value = String.Empty
            End If

            If disable Then
                .Cells(COLS.NOM_IMP).Value = String.Empty
            Else
                .Cells(COLS.NOM_IMP).Value = nomImp
            End If

            If disable Then
                .Cells(COLS.ENABLE_EOL_SUP).Value = String.Empty
            Else
                .Cells(COLS.ENABLE_EOL_SUP).Value = eolSup
            End If
            ' Only a row that has never received a status gets an empty string. An existing status
            ' from pUpdateLineStatusAndImpMeas survives a re-add.
            If .Cells(COLS.LINE_STATUS).Value Is Nothing Then
                .Cells(COLS.LINE_STATUS).Value = String.Empty
            End If

        End With

        ' A new row joins the grid only after it is fully populated. An existing row was edited in
        ' place.
        If newRow Then

            frmSpeakerLinesDatagrid.dgvShowInfo.Rows.Add(row)

        End If

    End Sub

    ''' <summary>
    ''' Updates the live readings for the row with this ID. Nothing happens if no row has that ID.
    ''' An empty imp or impDev keeps the previous reading. When zMeasEnabled is False, the deviation
    ''' is cleared. The status colour is always reapplied, but the status text is assigned only when
    ''' it differs.
    ''' </summary>
    Public Sub pUpdateLineStatusAndImpMeas(id As String, zMeasEnabled As Boolean, imp As String, impDev As String, lineStatus As String, colorStatus As System.Drawing.Color)

        For Each row As DataGridViewRow In frmSpeakerLinesDatagrid.dgvShowInfo.Rows
            If row.Cells(COLS.ID).Value = id Then
                ' The id is in the list. Update
                If imp <> String.Empty Then
                    row.Cells(COLS.IMP).Value = imp
                End If
                If zMeasEnabled Then
                    If impDev <> String.Empty Then
                        row.Cells(COLS.IMP_DEV).Value = impDev
                    End If
                Else
                    row.Cells(COLS.IMP_DEV).Value = String.Empty
                End If
                If row.Cells(COLS.LINE_STATUS).Value Is Nothing OrElse row.Cells(COLS.LINE_STATUS).Value <> lineStatus Then
                    row.Cells(COLS.LINE_STATUS).Value = lineStatus
                End If
                row.Cells(COLS.LINE_STATUS).Style.ForeColor = colorStatus
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Any error, such as a value above the spinners' maximum of 1000, is suppressed. Because
    ''' assigning a changed Value raises ValueChanged, hImpLowerTolerance runs and raises the
    ''' tolerance event with both current spinner values.
    ''' </summary>
    Public Sub pUpdateZTolerance(lowerZtol As UShort, upperZtol As UShort)
        On Error Resume Next
        nudImpLowerTolerance.Value = lowerZtol
        nudImpUpperTolerance.Value = upperZtol
    End Sub

    ''' <summary>
    ''' Opens the list for a device. The toolbar, tolerance panel and grid are editable only while
    ''' system control is active and the current tree node is not a backup one. The call then resets
    ''' column read-only flags, hides the fault and calibration-result columns, and starts a refresh
    ''' cycle.
    ''' </summary>
    Public Sub pShowList(showDeviceKey As String)

        frmSpeakerLinesDatagrid.tsToolBar.Enabled = General.Sistema.SysStatus.SysCtrlActive And Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()
        frmSpeakerLinesDatagrid.pnlSpecialParameters.Enabled = General.Sistema.SysStatus.SysCtrlActive And Not appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

        With frmSpeakerLinesDatagrid.dgvShowInfo

            _showDeviceKey = showDeviceKey

            ' Not binds tighter than Or, so the grid is read-only when control is inactive or a
            ' backup node is selected. This is the inverse of the condition used for the toolbar
            ' and panel above.
            .ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup

            frmSpeakerLinesDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.LineasDeAltavoces

            ' The grid-level ReadOnly above still overrides these per-column flags, so the False
            ' values here only take effect on an editable grid.
            .Columns(COLS.ID).ReadOnly = True
            .Columns(COLS.DESC).ReadOnly = True
            .Columns(COLS.LINE_STATUS).ReadOnly = True
            .Columns(COLS.FAULT).ReadOnly = True
            .Columns(COLS.FAULT).Visible = False

            .Columns(COLS.ENABLE_IMP_SUP).ReadOnly = False
            .Columns(COLS.ENABLE_IMP_SUP_PROT).ReadOnly = False
            .Columns(COLS.NOM_IMP).ReadOnly = False
            .Columns(COLS.NOM_IMP_A).ReadOnly = False
            .Columns(COLS.NOM_IMP_B).ReadOnly = False
            .Columns(COLS.IMP).ReadOnly = True
            .Columns(COLS.IMP_DEV).ReadOnly = True
            .Columns(COLS.IMP_CAL_STATE).ReadOnly = True
            .Columns(COLS.IMP_CAL_STATE).Visible = False
            .Columns(COLS.ENABLE_EOL_SUP).ReadOnly = False

            ' Showing the form comes before the refresh is requested. pRaiseStartRefresh also sets
            ' _needDataRefresh, so edits stay blocked until the data has been reloaded.
            frmSpeakerLinesDatagrid.Show()
            pNeedDataRefresh()
            .ClearSelection()
            pRaiseStartRefresh()

        End With

    End Sub

    ''' <summary>
    ''' Hides the form and raises the stop notice so the other side of clsNEOcGUI can end its
    ''' refresh.
    ''' </summary>
    Public Sub pHideList()

        frmSpeakerLinesDatagrid.Hide()
        pRaiseStopRefresh()

    End Sub

    ''' <summary>
    ''' Removes rows from the end until none remain. It then records the grid's current sort column
    ''' and order, where SortedColumn is Nothing if the grid was never sorted.
    ''' </summary>
    Public Sub pClearList()
        While frmSpeakerLinesDatagrid.dgvShowInfo.Rows.Count() > 0
            frmSpeakerLinesDatagrid.dgvShowInfo.Rows.RemoveAt(frmSpeakerLinesDatagrid.dgvShowInfo.Rows.Count() - 1)
        End While

        _sortingColumn = frmSpeakerLinesDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmSpeakerLinesDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean

        Return frmSpeakerLinesDatagrid.Visible

    End Function

    ''' <summary>
    ''' Reports whether the grid's current cell is being edited.
    ''' </summary>
    Public Function fbIsInEditMode() As Boolean
        Return frmSpeakerLinesDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    ''' <summary>
    ''' Marks data as stale and raises the start-refresh notice with the localised progress text.
    ''' </summary>
    Private Sub pRaiseStartRefresh()

        _needDataRefresh = True
        clsNEOcGUI.raiseSpeakerLinesStartRefresh(My.Resources.StringResources.ActualizandoLineasDeAltavoces)

    End Sub

    Private Sub pRaiseStopRefresh()

        clsNEOcGUI.raiseSpeakerLinesStopRefresh()

    End Sub

    ''' <summary>
    ''' Does the same two steps as pRaiseStartRefresh, setting the flag through pNeedDataRefresh.
    ''' </summary>
    Private Sub pRequestItemList()

        pNeedDataRefresh()
        clsNEOcGUI.raiseSpeakerLinesStartRefresh(My.Resources.StringResources.ActualizandoLineasDeAltavoces)

    End Sub

    ''' <summary>
    ''' A single click on a checkbox cell of a row with an ID starts an edit at once, as long as no
    ''' refresh is pending, so the box can be toggled and pCellEndEdit sees the change.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles frmSpeakerLinesDatagrid.evDgvShowInfoCellClick

        Dim r As DataGridViewRow = frmSpeakerLinesDatagrid.dgvShowInfo.Rows(e.RowIndex)

        If r.Cells(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
            If r.Cells(COLS.ID).Value IsNot Nothing Then
                If Not _needDataRefresh Then
                    frmSpeakerLinesDatagrid.dgvShowInfo.BeginEdit(False)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A double-click on a data cell that is not a checkbox enters edit mode with its content
    ''' selected. Header clicks, which have RowIndex -1, and clicks during a pending refresh are
    ''' ignored.
    ''' </summary>
    Private Sub pEditCell(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        If e.RowIndex <> -1 AndAlso frmSpeakerLinesDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).GetType() IsNot GetType(System.Windows.Forms.DataGridViewCheckBoxCell) Then
            If Not _needDataRefresh Then
                frmSpeakerLinesDatagrid.dgvShowInfo.BeginEdit(True)
            End If
        End If

    End Sub

    Private Sub pCellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        ' Saves the value before editing so that pCellEndEdit can tell whether it actually
        ' changed.
        _oldCellVal = frmSpeakerLinesDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Runs when an edit ends. If the value differs from the one saved by pCellBeginEdit, it raises
    ''' the event that matches the edited column, with the device key and row ID. Columns without a
    ''' branch raise nothing.
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        Dim row As DataGridViewRow
        Dim newCellVal As Object

        row = frmSpeakerLinesDatagrid.dgvShowInfo.Rows(e.RowIndex)

        newCellVal = row.Cells(e.ColumnIndex).Value

        ' Loose comparison of the two values. Re-entering the same value, for example 8 over 8,
        ' raises no event.
        If _oldCellVal <> newCellVal Then

            If e.ColumnIndex = COLS.ENABLE_EOL_SUP Then
                ' Enable EOL
                clsNEOcGUI.raiseSpeakerLineChangeEOL(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.ENABLE_EOL_SUP).Value)

            ElseIf e.ColumnIndex = COLS.NOM_IMP Then 'NOM IMP

                ' The last argument picks which nominal impedance changed: 0 for the single value,
                ' 1 for A and 2 for B.
                clsNEOcGUI.raiseSpeakerLineChangeNomImp(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.NOM_IMP).Value, 0)

            ElseIf e.ColumnIndex = COLS.NOM_IMP_A Then 'NOM A

                clsNEOcGUI.raiseSpeakerLineChangeNomImp(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.NOM_IMP_A).Value, 1)

            ElseIf e.ColumnIndex = COLS.NOM_IMP_B Then 'NOM B

                clsNEOcGUI.raiseSpeakerLineChangeNomImp(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.NOM_IMP_B).Value, 2)

            ElseIf e.ColumnIndex = COLS.ENABLE_IMP_SUP Then 'IMP SUP
                clsNEOcGUI.raiseSpeakerLineEnableImpSup(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.ENABLE_IMP_SUP).Value)

            ElseIf e.ColumnIndex = COLS.ENABLE_IMP_SUP_PROT Then 'IMP SUP PROT
                clsNEOcGUI.raiseSpeakerLineEnableImpSupProt(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.ENABLE_IMP_SUP_PROT).Value)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Only the ID column gets custom ordering. Its values are compared as integers, so 10 sorts
    ''' after 9 rather than before it as text would. For other columns Handled stays False and the
    ''' grid's default comparison applies.
    ''' </summary>
    Private Sub pSortCompare(sender As System.Object, e As System.Windows.Forms.DataGridViewSortCompareEventArgs)

        Dim value1 As Integer
        Dim value2 As Integer

        If e.Column.Index = COLS.ID Then
            ' The cell value is converted implicitly to Integer for the numeric comparison.
            value1 = frmSpeakerLinesDatagrid.dgvShowInfo(COLS.ID, e.RowIndex1).Value
            value2 = frmSpeakerLinesDatagrid.dgvShowInfo(COLS.ID, e.RowIndex2).Value

            If value1 > value2 Then
                e.SortResult = 1
            ElseIf value2 > value1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Keeps the calibration button enabled only while at least one row is selected. Any error is
    ''' suppressed.
    ''' </summary>
    Private Sub pSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)


        On Error Resume Next

        If frmSpeakerLinesDatagrid.dgvShowInfo.SelectedRows.Count >= 1 Then
            btnImpedanceCalibration.Enabled = True
        Else
            btnImpedanceCalibration.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Collects the IDs of the selected rows and raises one calibration request carrying all of
    ''' them. With three rows selected, the array grows to three elements. The order is that of
    ''' SelectedRows, which may differ from display order. No event is raised when nothing is
    ''' selected.
    ''' </summary>
    Private Sub hImpedanceCalibration()


        On Error Resume Next

        With frmSpeakerLinesDatagrid.dgvShowInfo

            If .SelectedRows.Count >= 1 Then

                ' An upper bound of -1 declares an empty array, which ReDim Preserve then grows by
                ' one element per selected row.
                Dim lineVect(-1) As String
                For i As Integer = 0 To .SelectedRows.Count - 1
                    ReDim Preserve lineVect(i)
                    lineVect(i) = .SelectedRows(i).Cells(COLS.ID).Value
                Next 'of each selected row

                clsNEOcGUI.raiseCalibrateSpeakerLinesImpedance(_showDeviceKey, lineVect)
            End If

        End With

    End Sub
    ''' <summary>
    ''' Sends the lower and upper tolerances together. Both spinners are limited to 0 to 1000, so
    ''' converting them to UShort stays in range.
    ''' </summary>
    Private Sub hImpLowerTolerance(sender As System.Object, e As System.EventArgs)

        On Error Resume Next

        clsNEOcGUI.raiseSpeakerLinesImpedanceTolerance(_showDeviceKey, CUShort(nudImpLowerTolerance.Value), CUShort(nudImpUpperTolerance.Value))

    End Sub
    Private Sub hImpUpperTolerance(sender As System.Object, e As System.EventArgs)


    End Sub
End Class

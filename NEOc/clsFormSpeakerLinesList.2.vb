' Builds and drives an embedded grid that lists speaker lines, one row per line ID, with editable
' supervision settings beside read-only status and impedance readings. The constructor lays out
' the template form's columns, a calibration toolbar button and two tolerance spinners. pShowList
' then sets the read-only rules, shows the form and raises a start-refresh event through
' clsNEOcGUI. Rows are filled by pAddSpeakerLinesListEntry and pUpdateLineStatusAndImpMeas, while
' pDataRefreshed, when a refresh is pending, removes rows whose IDs were not reported and clears
' the _needDataRefresh flag. User edits are bracketed by CellBeginEdit and CellEndEdit and become
' clsNEOcGUI change events carrying _showDeviceKey and the row ID.
Imports NEOc.clsNEOcGUI
Imports NEOcDataModel

Partial Public Class clsFormSpeakerLinesList
    Implements IDisposable

    ' Columns order on datagrid
    Private Enum COLS
        ''' <summary>
        ''' Members are positional, from ID = 0 to IMP_CAL_STATE = 12, and each value is used
        ''' directly as a column index into dgvShowInfo, so the constructor must add the columns in
        ''' exactly this order.
        ''' </summary>
        ID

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

    ' Datagrid refresh control

    ' Datagrid modification control

    ' Datagrid sorting control

    ' Who does this list belong to?

    Public Sub New()
        ' The template form is created with TopLevel False and docked to Fill so it can be hosted
        ' inside another container; it stays hidden until pShowList shows it.
        frmSpeakerLinesDatagrid = New clsFrmDatagridTemplate
        With frmSpeakerLinesDatagrid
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
                .MultiSelect = True
                .AllowUserToResizeColumns = True
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                ' Each column is fetched again by its enum index right after being added, which
                ' finds the right column only while the add order matches COLS.
                .Columns.Add(COLS.ID, My.Resources.StringResources.Id)
                With CType(.Columns(COLS.ID), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                    .MinimumWidth = 40
                    .Width = 40
                    .FillWeight = 40
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                ' DESC and LINE_STATUS are the only columns in Fill mode and both weigh 150, so
                ' they split the spare width equally; the other columns keep a fixed 100 px width,
                ' and ID sizes to its content with a 40 px floor.
                .Columns.Add(COLS.DESC, My.Resources.StringResources.Nombre)
                With CType(.Columns(COLS.DESC), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .MinimumWidth = 100
                    .Width = 100
                    .FillWeight = 150
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS.LINE_STATUS, My.Resources.StringResources.EstadoDeLinea)
                With CType(.Columns(COLS.LINE_STATUS), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .Width = 100
                    .MinimumWidth = 100
                    .FillWeight = 150
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                ' This column is created here but pShowList hides it and makes it read-only.
                .Columns.Add(COLS.FAULT, My.Resources.StringResources.Fallo)
                With CType(.Columns(COLS.FAULT), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS.ENABLE_EOL_SUP, My.Resources.StringResources.EOLinputs)
                With CType(.Columns(COLS.ENABLE_EOL_SUP), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS.ENABLE_IMP_SUP, My.Resources.StringResources.ImpMed)
                With CType(.Columns(COLS.ENABLE_IMP_SUP), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                ' The protection column is added without an index argument, so it lands at
                ' position 6 only because six columns precede it, which matches
                ' COLS.ENABLE_IMP_SUP_PROT.
                Dim checkCol = New DataGridViewCheckBoxColumn
                checkCol.HeaderText = My.Resources.StringResources.ImpMedProt
                checkCol.MinimumWidth = 100
                checkCol.Width = 100
                checkCol.FillWeight = 100
                checkCol.SortMode = DataGridViewColumnSortMode.Automatic
                checkCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                checkCol.CellTemplate = New DataGridViewCheckBoxCell()
                CType(checkCol.CellTemplate, DataGridViewCheckBoxCell).FlatStyle = FlatStyle.Popup
                .Columns.Add(checkCol)

                .Columns.Add(COLS.NOM_IMP, My.Resources.StringResources.ImpedanciaNominal)
                With CType(.Columns(COLS.NOM_IMP), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                ' Per-row lock rules in pAddSpeakerLinesListEntry make the A and B columns
                ' editable only for supervision modes that use them.
                .Columns.Add(COLS.NOM_IMP_A, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraA)
                With CType(.Columns(COLS.NOM_IMP_A), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With
                .Columns.Add(COLS.NOM_IMP_B, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraB)
                With CType(.Columns(COLS.NOM_IMP_B), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS.IMP, My.Resources.StringResources.Impedancia)
                With CType(.Columns(COLS.IMP), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                .Columns.Add(COLS.IMP_DEV, My.Resources.StringResources.ImpDesv)
                With CType(.Columns(COLS.IMP_DEV), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                ' pShowList hides this column and makes it read-only.
                .Columns.Add(COLS.IMP_CAL_STATE, My.Resources.StringResources.CalibracionResultado)
                With CType(.Columns(COLS.IMP_CAL_STATE), DataGridViewColumn)
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .FillWeight = 100
                    .SortMode = DataGridViewColumnSortMode.Automatic
                End With

                ' The initial sort state is ID ascending; pClearList later overwrites both values
                ' with the grid's current sort.
                _sortingColumn = .Columns(COLS.ID)
                _sortDirection = SortOrder.Ascending
            End With
            ' The special-parameters panel holds the tolerance controls built below; pShowList
            ' enables or disables it together with the toolbar.
            .pnlSpecialParameters.Height = 30
            .pnlSpecialParameters.Show()
            .tsToolBar.Show()
            With .tsToolBar
                btnImpedanceCalibration = New ToolStripButton
                With btnImpedanceCalibration
                    .Image = My.Resources.loadPresetIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Text = My.Resources.StringResources.CalibrarSeleccionadas
                    .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .Margin = New System.Windows.Forms.Padding(0, 0, 1, 0)
                    .AutoSize = True
                    .Height = 22
                    .Width = 120
                End With
                AddHandler btnImpedanceCalibration.Click, AddressOf hImpedanceCalibration
                .Items.Add(btnImpedanceCalibration)

                ' Controls are laid out left to right by chaining each Left from the previous
                ' control's Right, so the auto-sized label text widths decide where the spinners
                ' end up.
                With frmSpeakerLinesDatagrid.pnlSpecialParameters
                    lblImpLowerTolerance = New Label
                    With lblImpLowerTolerance
                        .Text = My.Resources.StringResources.ImpTolInf & " (%) :"
                        .Left = 5
                        .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                        .AutoSize = True
                        .Top = 7
                    End With
                    .Controls.Add(lblImpLowerTolerance)

                    ' The later Maximum and Minimum assignments override the first pair, leaving
                    ' an accepted range of 0 to 1000.
                    nudImpLowerTolerance = New NumericUpDown
                    With nudImpLowerTolerance
                        .Maximum = 12
                        .Minimum = -100
                        .Width = 50
                        .Height = 12
                        .BorderStyle = BorderStyle.FixedSingle
                        .Top = 5
                        .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                        .Left = lblImpLowerTolerance.Right + 5
                        .Maximum = 1000
                        .Minimum = 0
                        AddHandler .ValueChanged, AddressOf hImpLowerTolerance
                    End With
                    .Controls.Add(nudImpLowerTolerance)

                    lblImpUpperTolerance = New Label
                    With lblImpUpperTolerance
                        .Text = My.Resources.StringResources.ImpTolSup & " (%) :"
                        .Left = 5
                        .Font = CustomFont.GetInstance(9, FontStyle.Regular)
                        .AutoSize = True
                        .Top = 7
                        .Left = nudImpLowerTolerance.Right + 10
                    End With
                    .Controls.Add(lblImpUpperTolerance)

                    nudImpUpperTolerance = New NumericUpDown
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
                        AddHandler .ValueChanged, AddressOf hImpLowerTolerance
                    End With
                    .Controls.Add(nudImpUpperTolerance)

                End With

            End With

            ' Double-click opens editors on non-checkbox cells, and the begin/end edit pair lets
            ' pCellEndEdit compare the value before and after each user change.
            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit

            ' Sorting and selection events are taken from the template form rather than from the
            ' grid itself.
            AddHandler .evSortCompare, AddressOf pSortCompare
            AddHandler .evSelectionChanged, AddressOf pSelectionChanged

            .Hide()
        End With
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The _disposed flag turns later Dispose calls into no-ops once a disposing call has
        ' released the hosted form.
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmSpeakerLinesDatagrid.Dispose()
            End If
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' True while a refresh requested by pShowList, pRequestItemList or pNeedDataRefresh has not
    ''' yet been answered through pDataRefreshed.
    ''' </summary>
    Public Function fbNeedDataRefresh() As Boolean
        Return _needDataRefresh
    End Function

    ''' <summary>
    ''' Reconciles the grid with the IDs of a completed refresh: rows whose ID is not a key in idCol
    ''' are removed, and a missing or empty collection empties the grid. With no refresh pending no
    ''' rows change, but the grid is still redrawn.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)
        ' If the data refresh is done
        If _needDataRefresh Then
            ' It might happen that the request sent to GUI doesn't match the received response due to not being sent
            ' from actual "needDataRefresh" event so we have to check if it's consistent
            _needDataRefresh = False ' The datagrid has no more need to be refreshed
            ' "frmSpkList" is usually refreshed with all the items on system during program start but not always,
            '  maybe because system scan didn't find any device.
            If Not idCol Is Nothing Then
                If idCol.Count > 0 Then
                    Dim row As DataGridViewRow
                    ' Remove all empty items and not-inserted at 'idCol':
                    For i As Integer = frmSpeakerLinesDatagrid.dgvShowInfo.Rows.Count - 1 To 0 Step -1
                        ' Rows are walked from last to first so that removing one does not shift
                        ' the indexes still to be visited. The ID goes through CInt and back to
                        ' text, so idCol must be keyed by plain decimal strings; a cell holding
                        ' "05" looks up key "5". Example: rows 1, 2, 3 with keys "1" and "3" lose
                        ' only row 2.
                        row = frmSpeakerLinesDatagrid.dgvShowInfo.Rows(i)
                        ' Is this row present in "idCol"?
                        If Not idCol.Contains((CInt(row.Cells(COLS.ID).Value)).ToString) Then
                            ' No: remove it from datagrid:
                            frmSpeakerLinesDatagrid.dgvShowInfo.Rows.Remove(row)
                        End If
                    Next
                Else
                    pClearList()
                End If
            Else
                pClearList()
            End If
        End If

        ' Once here, we have a updated "frmSpkList.dgvShowInfo" datagrid
        frmSpeakerLinesDatagrid.dgvShowInfo.Update()
    End Sub

    ''' <summary>
    ''' Only raises the flag; pRequestItemList and pRaiseStartRefresh also raise the clsNEOcGUI
    ''' event that asks for data.
    ''' </summary>
    Public Sub pNeedDataRefresh()
        _needDataRefresh = True
    End Sub

    ''' <summary>
    ''' Inserts a row for id, or updates the first existing row with that ID, and builds it fully
    ''' before Rows.Add so a new line appears only once populated. disable locks the editable
    ''' settings and blanks most of them.
    ''' </summary>
    Public Sub pAddSpeakerLinesListEntry(id As String, desc As String, impSup As String, impSupProt As Boolean, nomImp As String, nomImpA As String, nomImpB As String, eolSup As String, disable As Boolean)
        Dim row As DataGridViewRow = Nothing
        Dim newRow As Boolean = True

        For Each r As DataGridViewRow In frmSpeakerLinesDatagrid.dgvShowInfo.Rows
            ' Late-bound comparison between the cell's object value and the id string.
            If (r.Cells(COLS.ID).Value = id) Then
                row = r
                newRow = False
                Exit For
            End If
        Next

        ' New rows start from the grid's default cells, after which the supervision, EOL and
        ' impedance cells are swapped for clsCustomComboBoxDGVCell and NumericUpDownCell
        ' instances; measurement cells start blank until pUpdateLineStatusAndImpMeas reports a
        ' reading.
        If newRow Then
            row = New DataGridViewRow
            row.CreateCells(frmSpeakerLinesDatagrid.dgvShowInfo)

            ' Creating new cells
            With row
                ' Cell 5
                .Cells(COLS.ENABLE_IMP_SUP) = New clsCustomComboBoxDGVCell(mdlMain.COMBO_OPS_SPK_LINES_IMP_SUP, 0)
                ' Cell 6
                .Cells(COLS.ENABLE_IMP_SUP_PROT).Value = False
                ' Cell 7
                .Cells(COLS.NOM_IMP) = New NumericUpDownCell(0, 9999, 0, 1, 1, My.Resources.StringResources.OhmAbrv)
                .Cells(COLS.NOM_IMP_A) = New NumericUpDownCell(0, 9999, 0, 1, 1, My.Resources.StringResources.OhmAbrv)
                .Cells(COLS.NOM_IMP_B) = New NumericUpDownCell(0, 9999, 0, 1, 1, My.Resources.StringResources.OhmAbrv)
                .Cells(COLS.IMP) = New NumericUpDownCell(0, 65000, 0, 1, 1, My.Resources.StringResources.OhmAbrv)
                .Cells(COLS.IMP).Value = String.Empty
                .Cells(COLS.IMP_DEV).Value = String.Empty
                .Cells(COLS.IMP_CAL_STATE).Value = String.Empty
                ' Cell 4
                .Cells(COLS.ENABLE_EOL_SUP) = New clsCustomComboBoxDGVCell(mdlMain.COMBO_OPS_SPK_LINES_EOL_IN, 0)
            End With
        End If

        ' lModImp holds for any supervision mode other than the "none" resource text, lModZR only
        ' for the A-and-B and class-A modes. Both compare against localized resource strings, so
        ' impSup must arrive as the displayed text in the current UI language.
        Dim lModImp As Boolean = (impSup <> My.Resources.StringResources.Ninguna)
        Dim lModZR As Boolean = ((impSup = My.Resources.StringResources.ImpMedAyB) Or (impSup = My.Resources.StringResources.ImpMedClaseA))

        With row
            .Cells(COLS.ENABLE_IMP_SUP_PROT).ReadOnly = disable
            .Cells(COLS.NOM_IMP).ReadOnly = disable
            .Cells(COLS.ENABLE_IMP_SUP).ReadOnly = disable
            ' A and B are editable only when the row is enabled and lModZR holds. Example: impSup
            ' equal to ImpMedAyB with disable False unlocks both and shows nomImpA and nomImpB,
            ' while any other mode locks them and shows blanks.
            .Cells(COLS.NOM_IMP_A).ReadOnly = disable OrElse Not lModZR
            .Cells(COLS.NOM_IMP_B).ReadOnly = disable OrElse Not lModZR
            .Cells(COLS.ENABLE_EOL_SUP).ReadOnly = disable
            .Cells(COLS.ID).Value = id
            .Cells(COLS.DESC).Value = desc

            ' A disabled row shows blank supervision, nominal-impedance and EOL cells, yet the
            ' protection checkbox always takes impSupProt.
            If disable Then
                .Cells(COLS.ENABLE_IMP_SUP).Value = String.Empty
            Else
                .Cells(COLS.ENABLE_IMP_SUP).Value = impSup
            End If

            .Cells(COLS.ENABLE_IMP_SUP_PROT).Value = impSupProt

            ' lModZR implies lModImp, so both else branches blank A and B; values appear only in
            ' the ZR modes, and there even when the row is disabled.
            If lModImp Then
                If lModZR Then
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
            ' Line status is written here only when it has never been set, so re-adding an
            ' existing row keeps the last status from pUpdateLineStatusAndImpMeas.
            If .Cells(COLS.LINE_STATUS).Value Is Nothing Then
                .Cells(COLS.LINE_STATUS).Value = String.Empty
            End If
        End With

        If newRow Then
            frmSpeakerLinesDatagrid.dgvShowInfo.Rows.Add(row)
        End If
    End Sub

    ''' <summary>
    ''' Updates readings and status on the first row whose ID matches; unknown IDs are ignored. An
    ''' empty imp keeps the previous reading; an empty impDev keeps the previous deviation only
    ''' while zMeasEnabled, otherwise the deviation is cleared.
    ''' </summary>
    Public Sub pUpdateLineStatusAndImpMeas(id As String, zMeasEnabled As Boolean, imp As String, impDev As String, lineStatus As String, colorStatus As Color)
        For Each row As DataGridViewRow In frmSpeakerLinesDatagrid.dgvShowInfo.Rows
            If row.Cells(COLS.ID).Value = id Then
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

                ' Status text is rewritten only when it differs, which avoids a needless cell
                ' change; the colour is applied on every call.
                If row.Cells(COLS.LINE_STATUS).Value Is Nothing OrElse row.Cells(COLS.LINE_STATUS).Value <> lineStatus Then
                    row.Cells(COLS.LINE_STATUS).Value = lineStatus
                End If
                row.Cells(COLS.LINE_STATUS).Style.ForeColor = colorStatus
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The toolbar and tolerance panel are enabled only while system control is active and the
    ''' selected tree node is not a backup unit. The method then applies column rules, shows the
    ''' form, clears any selection and raises the start-refresh event, which marks data as needed.
    ''' </summary>
    Public Sub pShowList(showDeviceKey As String)
        frmSpeakerLinesDatagrid.tsToolBar.Enabled = (General.Sistema.SysStatus.SysCtrlActive And Not mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
        frmSpeakerLinesDatagrid.pnlSpecialParameters.Enabled = (General.Sistema.SysStatus.SysCtrlActive And Not mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup())
        With frmSpeakerLinesDatagrid.dgvShowInfo
            ' Indicates what type of devices this list belongs to
            _showDeviceKey = showDeviceKey

            ' Not binds tighter than Or, so the grid is read-only when system control is inactive
            ' or a backup node is selected, the exact inverse of the toolbar condition above.
            .ReadOnly = Not General.Sistema.SysStatus.SysCtrlActive Or mdlMain.appGUI.fbGetCurrentSystemTreeNodeKeyIsNeoBackup()

            frmSpeakerLinesDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.LineasDeAltavoces

            ' The grid-wide ReadOnly flag set above overrides these column flags, and the per-cell
            ' ReadOnly set in pAddSpeakerLinesListEntry can lock cells further within editable
            ' columns.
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
        End With
        frmSpeakerLinesDatagrid.Show()
        ' pRaiseStartRefresh sets the same flag again, so the refresh is requested even if this
        ' call is removed.
        pNeedDataRefresh()
        frmSpeakerLinesDatagrid.dgvShowInfo.ClearSelection()
        pRaiseStartRefresh()
    End Sub

    ''' <summary>
    ''' Hiding the list also raises the stop-refresh event through clsNEOcGUI.
    ''' </summary>
    Public Sub pHideList()
        frmSpeakerLinesDatagrid.Hide()
        pRaiseStopRefresh()
    End Sub

    ''' <summary>
    ''' Removes rows from the end one at a time, then captures the grid's current sort column and
    ''' direction into the saved sort state.
    ''' </summary>
    Public Sub pClearList()
        Do While (frmSpeakerLinesDatagrid.dgvShowInfo.Rows.Count > 0)
            frmSpeakerLinesDatagrid.dgvShowInfo.Rows.RemoveAt(frmSpeakerLinesDatagrid.dgvShowInfo.Rows.Count - 1)
        Loop

        _sortingColumn = frmSpeakerLinesDatagrid.dgvShowInfo.SortedColumn
        _sortDirection = frmSpeakerLinesDatagrid.dgvShowInfo.SortOrder
    End Sub

    Public Function fbIsVisible() As Boolean
        fbIsVisible = frmSpeakerLinesDatagrid.Visible
    End Function

    Public Function fbIsInEditMode() As Boolean
        Return frmSpeakerLinesDatagrid.dgvShowInfo.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' Returns the key stored by the last pShowList call, which is also sent with every change
    ''' event raised from pCellEndEdit.
    ''' </summary>
    Public Function fsWhichDevice() As String
        Return _showDeviceKey
    End Function

    ''' <summary>
    ''' Marks data as needed before asking for it, so the answer passed to pDataRefreshed is applied
    ''' rather than skipped.
    ''' </summary>
    Private Sub pRaiseStartRefresh()
        _needDataRefresh = True ' Force a refresh when showing datagrid
        clsNEOcGUI.raiseSpeakerLinesStartRefresh(My.Resources.StringResources.ActualizandoLineasDeAltavoces)
    End Sub

    Private Sub pRaiseStopRefresh()
        clsNEOcGUI.raiseSpeakerLinesStopRefresh()
    End Sub

    ''' <summary>
    ''' Does the same as pRaiseStartRefresh, setting the flag through pNeedDataRefresh.
    ''' </summary>
    Private Sub pRequestItemList()
        ' Set 'needDataRefresh' flag so once get answer from GUI (data),
        '  it will fill datagrid with new data
        pNeedDataRefresh()
        clsNEOcGUI.raiseSpeakerLinesStartRefresh(My.Resources.StringResources.ActualizandoLineasDeAltavoces)
    End Sub

    ''' <summary>
    ''' Checkbox cells enter edit mode on a single click so a toggle reaches the edit events; this
    ''' needs a row with an ID and is skipped while a refresh is pending and rows may still be
    ''' replaced.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmSpeakerLinesDatagrid.evDgvShowInfoCellClick
        Dim row As DataGridViewRow = frmSpeakerLinesDatagrid.dgvShowInfo.Rows(e.RowIndex)
        If row.Cells(e.ColumnIndex).GetType() Is GetType(DataGridViewCheckBoxCell) Then
            If Not row.Cells(COLS.ID).Value Is Nothing Then
                If Not _needDataRefresh Then
                    frmSpeakerLinesDatagrid.dgvShowInfo.BeginEdit(False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Header double-clicks (row -1) are ignored and checkbox cells are left to the single-click
    ''' handler; other cells open their editor with the contents selected, unless a refresh is
    ''' pending.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex <> -1 Then
            If frmSpeakerLinesDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).GetType() Is GetType(DataGridViewCheckBoxCell) Then
            Else
                If Not _needDataRefresh Then
                    frmSpeakerLinesDatagrid.dgvShowInfo.BeginEdit(True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the value before editing for pCellEndEdit, so the two handlers must fire as a pair on
    ''' the same cell.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        _oldCellVal = frmSpeakerLinesDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Raises one clsNEOcGUI event for the edited column only when its value changed; columns not
    ''' listed raise nothing. The last argument of the nominal-impedance event picks the value: 0
    ''' for the main one, 1 for A, 2 for B. Example: changing NOM_IMP_B from 8 to 16 raises
    ''' raiseSpeakerLineChangeNomImp with 2.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Dim row As DataGridViewRow = frmSpeakerLinesDatagrid.dgvShowInfo.Rows(e.RowIndex)
        Dim newCellVal As Object = row.Cells(e.ColumnIndex).Value

        If _oldCellVal <> newCellVal Then
            If e.ColumnIndex = COLS.ENABLE_EOL_SUP Then
                clsNEOcGUI.raiseSpeakerLineChangeEOL(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.ENABLE_EOL_SUP).Value)
            ElseIf e.ColumnIndex = COLS.NOM_IMP Then
                clsNEOcGUI.raiseSpeakerLineChangeNomImp(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.NOM_IMP).Value, 0)
            ElseIf e.ColumnIndex = COLS.NOM_IMP_A Then
                clsNEOcGUI.raiseSpeakerLineChangeNomImp(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.NOM_IMP_A).Value, 1)
            ElseIf e.ColumnIndex = COLS.NOM_IMP_B Then
                clsNEOcGUI.raiseSpeakerLineChangeNomImp(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.NOM_IMP_B).Value, 2)
            ElseIf e.ColumnIndex = COLS.ENABLE_IMP_SUP Then
                clsNEOcGUI.raiseSpeakerLineEnableImpSup(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.ENABLE_IMP_SUP).Value)
            ElseIf e.ColumnIndex = COLS.ENABLE_IMP_SUP_PROT Then
                clsNEOcGUI.raiseSpeakerLineEnableImpSupProt(_showDeviceKey, row.Cells(COLS.ID).Value, row.Cells(COLS.ENABLE_IMP_SUP_PROT).Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Orders the ID column numerically instead of as text: comparing "9" with "10" gives 9 &lt;
    ''' 10, so SortResult is -1 and 9 sorts first. Other columns keep Handled False and use the
    ''' grid's default comparison.
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        If e.Column.Index = COLS.ID Then
            Dim sName1, sName2 As Integer

            sName1 = CInt(frmSpeakerLinesDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex1).Value)
            sName2 = CInt(frmSpeakerLinesDatagrid.dgvShowInfo.Item(COLS.ID, e.RowIndex2).Value)

            If sName1 > sName2 Then
                e.SortResult = 1
            ElseIf sName2 > sName1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If
    End Sub

    Private Sub hImpUpperTolerance(sender As Object, e As EventArgs)
    End Sub

End Class

' Builds an embeddable grid that lists the log categories available for a device, one row per log
' type, and turns clicks in it into log-viewer windows or download requests. pRequestLogList only
' forwards the request to clsNEOcGUI. pSetLogsList fills rows according to the device name and the
' current profile's permission and name, then shows the grid. DataGridView1_CellClick reads a
' row's type text, duration cell and action Tag back out and either builds a clsFormLogs viewer or
' raises a day-count request. The three edit handlers share _oldCellVal so that an invalid
' duration entry is rolled back to the value it had before editing.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class clsFormLogsList
    Implements IDisposable

    ''' <summary>
    ''' Column positions: these match only because the constructor adds the columns in this exact
    ''' order. The unnamed button column lands at index 5, which is what COL_ACTION points to.
    ''' </summary>
    Const COL_ID As Integer = 0
    Const COL_DEVICE As Integer = 1
    Const COL_DESC As Integer = 2
    Const COL_TYPE As Integer = 3
    Const COL_DURATION As Integer = 4
    Const COL_ACTION As Integer = 5
    Const COL_FILL As Integer = 6

    ''' <summary>
    ''' Hosted grid form: created in New, kept hidden until pSetLogsList or pShowLogsList runs, and
    ''' released in Dispose. WithEvents lets the Handles clauses below receive its custom cell-click
    ''' and selection events.
    ''' </summary>
    Public WithEvents frmLogsListDatagrid As clsFrmDatagridTemplate = Nothing

    ''' <summary>
    ''' Holds only the most recently opened viewer; each pOpenLogViewer call replaces it, and
    ''' fbLogViewerVisible reads it.
    ''' </summary>
    Public WithEvents frmLogViewer As clsFormLogs = Nothing

    ''' <summary>
    ''' Duration value captured by pCellBeginEdit and written back by pCellEndEdit when the new
    ''' entry is rejected.
    ''' </summary>
    Dim _oldCellVal As Object = Nothing
    Dim _disposed As Boolean = False

    ''' <summary>
    ''' Makes the grid form a non-top-level child that fills its container, so another window can
    ''' embed it. Each data column is named after its index as a string, so lookups by COL_
    ''' constants and by position agree.
    ''' </summary>
    Sub New()

        'inicializani el datagrid frmLogsListDatagrid
        Me.frmLogsListDatagrid = New clsFrmDatagridTemplate
        With Me.frmLogsListDatagrid
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Hide()
            ' Title bar caption and a fixed 25-pixel top bar height for the embedded form.
            .lblTopBarTitle.Text = My.Resources.StringResources.Logs
            .pnlTopBar.Height = 25
            With .dgvShowInfo
                .EditMode = DataGridViewEditMode.EditOnKeystroke
                .ShowEditingIcon = True

                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .ReadOnly = False

                ' The ID column header joins two resource strings with a space.
                .Columns.Add(CStr(COL_ID), My.Resources.StringResources.FlexNet & " " & My.Resources.StringResources.Id)
                With .Columns(COL_ID)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 45
                    .MinimumWidth = 45
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                End With

                ' Device, description and type columns are read-only, fixed-width and unsortable,
                ' so row order stays exactly as pSetLogsList adds it.
                .Columns.Add(CStr(COL_DEVICE), My.Resources.StringResources.Device)
                With .Columns(COL_DEVICE)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 200
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                .Columns.Add(CStr(COL_DESC), My.Resources.StringResources.Descripcion)
                With .Columns(COL_DESC)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 200
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                .Columns.Add(CStr(COL_TYPE), My.Resources.StringResources.TipoLog)
                With .Columns(COL_TYPE)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 180
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                ' Duration ends up as the only column editable at column level; it holds the
                ' number of days later passed to the viewer as nDays.
                .Columns.Add(CStr(COL_DURATION), My.Resources.StringResources.Duracion)
                With .Columns(COL_DURATION)
                    .ReadOnly = True
                    .ReadOnly = False
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Width = 100
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With

                ' Button column for the action; it has no COL_ name, only the name "btnView".
                Dim btnViewColumn As New DataGridViewButtonColumn
                btnViewColumn.FlatStyle = FlatStyle.Popup
                btnViewColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                btnViewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                btnViewColumn.HeaderText = ""

                ' The column-level caption depends on the profile. Clicks, however, are routed by
                ' the per-cell value that pSetLogsList writes (Ver or Descargar), not by this
                ' column text.
                If clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Fabricante Then
                    btnViewColumn.Text = My.Resources.StringResources.Ver
                Else
                    btnViewColumn.Text = My.Resources.StringResources.Descargar
                End If
                btnViewColumn.DataPropertyName = "btn1.DataPropertyName"
                btnViewColumn.Name = "btnView"
                btnViewColumn.Width = 100
                btnViewColumn.DefaultCellStyle.ForeColor = Color.Black
                btnViewColumn.DefaultCellStyle.SelectionForeColor = Color.Black
                btnViewColumn.DefaultCellStyle.BackColor = Color.White
                btnViewColumn.DefaultCellStyle.SelectionBackColor = Color.WhiteSmoke

                .Columns.Add(btnViewColumn)
                ' Read-only here only blocks editing; the grid still raises cell clicks on button
                ' cells, so DataGridView1_CellClick keeps working.
                .Columns("btnView").ReadOnly = True

                ' Trailing fill column absorbs leftover width, so the fixed-width columns keep
                ' their sizes when the form is resized.
                .Columns.Add(CStr(COL_FILL), "")
                .Columns(COL_FILL).ReadOnly = True
                .Columns(COL_FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            End With
            ' These handlers are attached to the inner grid directly. Double-click starts editing
            ' a duration cell, and begin/end edit guard and validate that value.
            AddHandler .dgvShowInfo.CellDoubleClick, AddressOf pEditCell
            AddHandler .dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
            AddHandler .dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit
            .Hide()
        End With
    End Sub

    ''' <summary>
    ''' Returns the uppercased localized name of a log type; any enum value outside the five handled
    ''' here yields String.Empty. For these five types it is the inverse of pStringToLogType.
    ''' </summary>
    Public Shared Function pLogTypeToString(l As LOG.LogType) As String
        Dim lout As String = String.Empty
        If l = LOG.LogType.LOG_TYPE_EMG Then
            lout = My.Resources.StringResources.Emergencia.ToUpper
        ElseIf LOG.LogType.LOG_TYPE_FLT = l Then
            lout = My.Resources.StringResources.Fallo.ToUpper
        ElseIf LOG.LogType.LOG_TYPE_DIS = l Then
            lout = My.Resources.StringResources.Desarmado.ToUpper
        ElseIf LOG.LogType.LOG_TYPE_PA = l Then
            lout = My.Resources.StringResources.Megafonia.ToUpper
        ElseIf LOG.LogType.LOG_TYPE_ERR = l Then
            lout = My.Resources.StringResources.Dispositivo.ToUpper
        End If
        Return lout
    End Function

    ''' <summary>
    ''' Compares case-sensitively against uppercased resources, so the input must already be
    ''' uppercase. Unmatched text falls back to LOG_TYPE_EMG, which means the result cannot signal a
    ''' failed match.
    ''' </summary>
    Public Shared Function pStringToLogType(l As String) As LOG.LogType
        Dim lout As LOG.LogType = LOG.LogType.LOG_TYPE_EMG
        If (String.Equals(l, My.Resources.StringResources.Emergencia.ToUpper)) Then
            lout = LOG.LogType.LOG_TYPE_EMG
        ElseIf (String.Equals(l, My.Resources.StringResources.Fallo.ToUpper)) Then
            lout = LOG.LogType.LOG_TYPE_FLT
        ElseIf (String.Equals(l, My.Resources.StringResources.Desarmado.ToUpper)) Then
            lout = LOG.LogType.LOG_TYPE_DIS
        ElseIf (String.Equals(l, My.Resources.StringResources.Megafonia.ToUpper)) Then
            lout = LOG.LogType.LOG_TYPE_PA
        ElseIf (String.Equals(l, My.Resources.StringResources.Dispositivo.ToUpper)) Then
            lout = LOG.LogType.LOG_TYPE_ERR
        End If
        Return lout
    End Function

    ''' <summary>
    ''' Does not touch the grid; it only raises the request through clsNEOcGUI, passing the key
    ''' unchanged.
    ''' </summary>
    Public Sub pRequestLogList(device As String, Optional key As String = "")
        pRaiseEventRequestLogList(device, key)
    End Sub

    ''' <summary>
    ''' The device name, compared case-insensitively, picks the rows. "DEVrootLogs"/"NEOMasterLog"
    ''' and "PAVArootLogs" each add emergency, fault and disarmed rows, plus a device row when
    ''' permitted. "NEOExtLog" adds only the device row, and any other name adds nothing but still
    ''' shows the grid. Every row stores key in the action cell's Tag, and the click handler hands
    ''' it back. On Error Resume Next makes a failing statement skip to the next, so later rows and
    ''' pShowLogsList still run.
    ''' </summary>
    Public Sub pSetLogsList(device As String, devModel As String, flexnetId As Byte, Optional key As String = "", Optional append As Boolean = False, Optional devModelSuffix As String = "")

        On Error Resume Next

        Dim row As New DataGridViewRow
        Dim nRows As Integer = 0
        ' With append True, existing rows are kept, so lists for several devices can be stacked in
        ' one grid.
        If append = False Then
            frmLogsListDatagrid.dgvShowInfoRowsClear()
        End If

        ' Maps the inner model name to its display name before adding any suffix; for example,
        ' suffix "B" turns a display name "M" into "M B".
        devModel = mdlOEM.fsGetScreenModelNamesFromInnerModelNames(devModel)
        If devModelSuffix <> String.Empty Then
            devModel = devModel & " " & devModelSuffix
        End If

        ' Both sides are uppercased, so "devrootlogs" matches as well.
        If (device.ToUpper = "DEVrootLogs".ToUpper) Or (device.ToUpper = "NEOMasterLog".ToUpper) Then
            nRows = 1

            row = New DataGridViewRow
            With row
                .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                ' The ID is formatted as three digits, so a flexnetId of 7 shows as "007".
                .Cells(COL_ID).Value = flexnetId.ToString("000")
                .Cells(COL_DEVICE).Value = devModel
                .Cells(COL_DESC).Value = My.Resources.StringResources.EmergenciaDesc
                .Cells(COL_TYPE).Value = My.Resources.StringResources.Emergencia
                ' Category rows start with a duration of "0" and a Ver action, which opens the
                ' viewer on click.
                .Cells(COL_DURATION).Value = "0"
                .Cells(COL_ACTION).Value = My.Resources.StringResources.Ver
                .Cells(COL_ACTION).Tag = key
            End With
            Me.frmLogsListDatagrid.dgvShowInfoRowsAdd(row)
            nRows += 1

            row = New DataGridViewRow
            With row
                .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                .Cells(COL_ID).Value = flexnetId.ToString("000")
                .Cells(COL_DEVICE).Value = devModel
                .Cells(COL_DESC).Value = My.Resources.StringResources.FalloDesc
                .Cells(COL_TYPE).Value = My.Resources.StringResources.Fallo
                .Cells(COL_DURATION).Value = "0"
                .Cells(COL_ACTION).Value = My.Resources.StringResources.Ver
                .Cells(COL_ACTION).Tag = key
            End With
            Me.frmLogsListDatagrid.dgvShowInfoRowsAdd(row)
            nRows += 1

            row = New DataGridViewRow
            With row
                .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                .Cells(COL_ID).Value = flexnetId.ToString("000")
                .Cells(COL_DEVICE).Value = devModel
                .Cells(COL_DESC).Value = My.Resources.StringResources.DesarmadoDesc
                .Cells(COL_TYPE).Value = My.Resources.StringResources.Desarmado
                .Cells(COL_DURATION).Value = "0"
                .Cells(COL_ACTION).Value = My.Resources.StringResources.Ver
                .Cells(COL_ACTION).Tag = key
            End With
            Me.frmLogsListDatagrid.dgvShowInfoRowsAdd(row)
            nRows += 1

            ' The device-log row appears only with the DEV_Logs permission. Profiles named
            ' Fabricante, Administrador or Instalador get an editable "0" duration and Ver. Any
            ' other profile gets a blank read-only duration and Descargar, which the click handler
            ' turns into a download request.
            If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Logs) Then
                row = New DataGridViewRow
                With row
                    .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                    .Cells(COL_ID).Value = flexnetId.ToString("000")
                    .Cells(COL_DEVICE).Value = devModel
                    .Cells(COL_DESC).Value = My.Resources.StringResources.DeviceDesc
                    .Cells(COL_TYPE).Value = My.Resources.StringResources.Dispositivo
                End With
                If (clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Fabricante) Or (clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Administrador) Or (clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Instalador) Then
                    With row
                        .Cells(COL_DURATION).Value = "0"
                        ' The per-cell ReadOnly set here overrides the column setting, which is
                        ' how the duration is locked for some profiles but not others.
                        .Cells(COL_DURATION).ReadOnly = False
                        .Cells(COL_ACTION).Value = My.Resources.StringResources.Ver
                    End With
                Else
                    With row
                        .Cells(COL_DURATION).Value = ""
                        .Cells(COL_DURATION).ReadOnly = True
                        .Cells(COL_ACTION).Value = My.Resources.StringResources.Descargar
                    End With
                End If
                row.Cells(COL_ACTION).Tag = key
                Me.frmLogsListDatagrid.dgvShowInfoRowsAdd(row)
            End If
        ElseIf (device.ToUpper = "PAVArootLogs".ToUpper) Then
            nRows = 0
            nRows += 1

            row = New DataGridViewRow
            With row
                .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                .Cells(COL_ID).Value = flexnetId.ToString("000")
                .Cells(COL_DEVICE).Value = devModel
                .Cells(COL_DESC).Value = My.Resources.StringResources.EmergenciaDesc
                .Cells(COL_TYPE).Value = My.Resources.StringResources.Emergencia
                .Cells(COL_DURATION).Value = "0"
                .Cells(COL_ACTION).Value = My.Resources.StringResources.Ver
                .Cells(COL_ACTION).Tag = key
            End With
            Me.frmLogsListDatagrid.dgvShowInfoRowsAdd(row)
            nRows += 1

            row = New DataGridViewRow
            With row
                .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                .Cells(COL_ID).Value = flexnetId.ToString("000")
                .Cells(COL_DEVICE).Value = devModel
                .Cells(COL_DESC).Value = My.Resources.StringResources.FalloDesc
                .Cells(COL_TYPE).Value = My.Resources.StringResources.Fallo
                .Cells(COL_DURATION).Value = "0"
                .Cells(COL_ACTION).Value = My.Resources.StringResources.Ver
                .Cells(COL_ACTION).Tag = key
            End With
            Me.frmLogsListDatagrid.dgvShowInfoRowsAdd(row)
            nRows += 1

            row = New DataGridViewRow
            With row
                .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                .Cells(COL_ID).Value = flexnetId.ToString("000")
                .Cells(COL_DEVICE).Value = devModel
                .Cells(COL_DESC).Value = My.Resources.StringResources.DesarmadoDesc
                .Cells(COL_TYPE).Value = My.Resources.StringResources.Desarmado
                .Cells(COL_DURATION).Value = "0"
                .Cells(COL_ACTION).Value = My.Resources.StringResources.Ver
                .Cells(COL_ACTION).Tag = key
            End With
            Me.frmLogsListDatagrid.dgvShowInfoRowsAdd(row)

            If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Logs) Then
                nRows += 1
                row = New DataGridViewRow
                With row
                    .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                    .Cells(COL_ID).Value = flexnetId.ToString("000")
                    .Cells(COL_DEVICE).Value = devModel
                    .Cells(COL_DESC).Value = My.Resources.StringResources.DeviceDesc
                    .Cells(COL_TYPE).Value = My.Resources.StringResources.Dispositivo
                End With
                If (clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Fabricante) Or (clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Administrador) Or (clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Instalador) Then
                    With row
                        .Cells(COL_DURATION).Value = "0"
                        .Cells(COL_DURATION).ReadOnly = False
                        .Cells(COL_ACTION).Value = My.Resources.StringResources.Ver
                    End With
                Else
                    With row
                        .Cells(COL_DURATION).Value = ""
                        .Cells(COL_DURATION).ReadOnly = True
                        .Cells(COL_ACTION).Value = My.Resources.StringResources.Descargar
                    End With
                End If
                row.Cells(COL_ACTION).Tag = key
                Me.frmLogsListDatagrid.dgvShowInfoRowsAdd(row)
            End If

        ElseIf (device.ToUpper = "NEOExtLog".ToUpper) Then
            nRows = 1

            If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Logs) Then
                row = New DataGridViewRow
                If (clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Fabricante) Or (clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Administrador) Or (clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Instalador) Then
                    With row
                        .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                        .Cells(COL_ID).Value = flexnetId.ToString("000")
                        .Cells(COL_DEVICE).Value = devModel
                        .Cells(COL_DESC).Value = My.Resources.StringResources.DeviceDesc
                        .Cells(COL_TYPE).Value = My.Resources.StringResources.Dispositivo
                        .Cells(COL_DURATION).Value = "0"
                        .Cells(COL_DURATION).ReadOnly = False
                        .Cells(COL_ACTION).Value = My.Resources.StringResources.Ver
                        .Cells(COL_ACTION).Tag = key
                    End With
                Else
                    With row
                        .CreateCells(Me.frmLogsListDatagrid.dgvShowInfo)
                        .Cells(COL_ID).Value = flexnetId.ToString("000")
                        .Cells(COL_DEVICE).Value = devModel
                        .Cells(COL_DESC).Value = My.Resources.StringResources.DeviceDesc
                        .Cells(COL_TYPE).Value = My.Resources.StringResources.Dispositivo
                        .Cells(COL_DURATION).Value = ""
                        .Cells(COL_DURATION).ReadOnly = True
                        .Cells(COL_ACTION).Value = My.Resources.StringResources.Descargar
                        .Cells(COL_ACTION).Tag = key
                    End With
                End If
                Me.frmLogsListDatagrid.dgvShowInfoRowsAdd(row)
            End If
        End If
        ' The grid is shown even when no row was added.
        pShowLogsList()
    End Sub

    Public Sub pShowLogsList()
        Me.frmLogsListDatagrid.Show()
    End Sub

    Public Sub pHideLogsList()
        Me.frmLogsListDatagrid.Hide()
    End Sub

    Public Sub pClearLogs()
        Me.frmLogsListDatagrid.dgvShowInfoRowsClear()
    End Sub

    ''' <summary>
    ''' Creates a fresh viewer on every call and opens it; nDays is the day count taken from the
    ''' row's duration cell.
    ''' </summary>
    Public Sub pOpenLogViewer(logType As LOG.LogType, nDays As Integer, device As String, Optional key As String = "")
        Me.frmLogViewer = New clsFormLogs(logType, nDays, device, key)
        Me.frmLogViewer.pShowWindowLog()
    End Sub

    ''' <summary>
    ''' Returns False until a viewer has been opened at least once.
    ''' </summary>
    Public Function fbLogViewerVisible() As Boolean
        If Me.frmLogViewer IsNot Nothing Then Return Me.frmLogViewer.fbFormLogIsVisible
        Return False
    End Function

    Private Sub pUpdateFrmtitle()
    End Sub

    '********* events DGV
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)
        ' RowIndex -1 is the header row, so header double-clicks are ignored. BeginEdit(True)
        ' selects the whole cell text, so typing replaces it.
        If e.RowIndex <> -1 Then
            If e.ColumnIndex = COL_DURATION Then
                sender.BeginEdit(True)
            End If
        End If
    End Sub
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        ' Cancels editing in every column except duration. It records the starting value before
        ' the user changes it, and pCellEndEdit depends on that value.
        If e.ColumnIndex <> COL_DURATION Then e.Cancel = True : Exit Sub
        _oldCellVal = Me.frmLogsListDatagrid.dgvShowInfo.Item(e.ColumnIndex, e.RowIndex).Value
    End Sub
    ''' <summary>
    ''' Keeps a changed duration only if it parses as a non-negative Integer. Otherwise it restores
    ''' _oldCellVal. For example, "15" and "0" are kept, while "abc" or "-3" revert to the value
    ''' held before editing. An unchanged value skips the checks.
    ''' </summary>
    Private Sub pCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        If e.ColumnIndex = COL_DURATION Then
            Dim row As DataGridViewRow = Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex)
            Dim v = row.Cells(e.ColumnIndex).Value
            Dim n As Integer = 0
            If Not Object.Equals(_oldCellVal, v) Then
                If Not Integer.TryParse(Convert.ToString(v), n) Then
                    row.Cells(e.ColumnIndex).Value = _oldCellVal
                Else
                    If n < 0 Then
                        row.Cells(e.ColumnIndex).Value = _oldCellVal
                    End If
                End If

            End If
        End If
    End Sub
    '********* events DGV

    Private Sub pRaiseEventRequestLogList(device As String, Optional key As String = "")
        ' Single point where this class hands log-list requests to clsNEOcGUI.
        clsNEOcGUI.raiseRequestLogList(device, key)
    End Sub

    ''' <summary>
    ''' Reacts only to the action column. For a Ver row, the uppercased type text picks the LogType,
    ''' and the duration cell (converted implicitly to Integer, so "0" becomes 0), the device text
    ''' and the Tag key are passed to pOpenLogViewer. For a Descargar row, only device-type rows
    ''' raise a day-count request, with 0 days, LOG_TYPE_ERR, True and the same key.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles frmLogsListDatagrid.evDgvShowInfoCellClick
        Dim row As DataGridViewRow = Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        If e.ColumnIndex = COL_ACTION Then
            If row.Cells(COL_ACTION).Value = My.Resources.StringResources.Ver Then
                ' The type cell holds the resource text as written in pSetLogsList. Uppercasing
                ' both sides makes the match independent of its case.
                If String.Equals(Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Emergencia.ToUpper) Then
                    pOpenLogViewer(LOG.LogType.LOG_TYPE_EMG, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                ElseIf String.Equals(Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Fallo.ToUpper) Then
                    pOpenLogViewer(LOG.LogType.LOG_TYPE_FLT, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                ElseIf String.Equals(Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Desarmado.ToUpper) Then
                    pOpenLogViewer(LOG.LogType.LOG_TYPE_DIS, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                ElseIf String.Equals(Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Megafonia.ToUpper) Then
                    pOpenLogViewer(LOG.LogType.LOG_TYPE_PA, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                ElseIf String.Equals(Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Dispositivo.ToUpper) Then
                    pOpenLogViewer(LOG.LogType.LOG_TYPE_ERR, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                End If
            ElseIf row.Cells(COL_ACTION).Value = My.Resources.StringResources.Descargar Then
                If String.Equals(Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Dispositivo.ToUpper) Then
                    Call clsNEOcGUI.raiseRequestLogNumDays(0, LOG.LogType.LOG_TYPE_ERR, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, True, Me.frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                End If
            End If
        End If
    End Sub

    Private Sub frmLogsListDatagrid_SelectionChanged(sender As Object, e As EventArgs) Handles frmLogsListDatagrid.evDgvShowInfoSelectionChanged
        ' Clears any selection as soon as it changes, so rows never stay highlighted despite the
        ' full-row selection mode.
        Me.frmLogsListDatagrid.dgvShowInfo.ClearSelection()
    End Sub

#Region "iDisposable "
    ''' <summary>
    ''' Runs the managed cleanup once and tells the garbage collector that no finalization is needed
    ''' for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the disposing path releases the grid form. After the first such call, _disposed makes
    ''' later calls return at once.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If _disposed Then Return

        If disposing Then
            ' Free any other managed objects here.
            _disposed = True
            Me.frmLogsListDatagrid.Dispose()
        End If
    End Sub
#End Region

End Class

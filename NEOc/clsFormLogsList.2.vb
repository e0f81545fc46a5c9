' Shows a list of available logs in a grid hosted inside a clsFrmDatagridTemplate form and turns
' clicks on each row's action button into either a log viewer window or a log download request.
' The constructor builds a fixed column layout whose positions the COL_ constants index. Only the
' duration column can be edited, and it is checked between CellBeginEdit and CellEndEdit through
' the shared _oldCellVal. Log types are shown as uppercased resource strings, and the two shared
' converters and the click handler map that text back to LOG.LogType values. Outgoing requests go
' through shared clsNEOcGUI methods, and this class itself only clears rows.
Imports NEOc.clsFormLogs

Public Class clsFormLogsList
    Implements IDisposable

#Region "Constants"
    ''' <summary>
    ''' Column positions in the order the constructor adds them; the button column named btnView is
    ''' added fifth, so COL_ACTION (5) only points at it while that order is kept.
    ''' </summary>
    Private Const COL_ID As Integer = 0
    Private Const COL_DEVICE As Integer = 1
    Private Const COL_DESC As Integer = 2
    Private Const COL_TYPE As Integer = 3
    Private Const COL_DURATION As Integer = 4
    Private Const COL_ACTION As Integer = 5
    Private Const COL_FILL As Integer = 6

#End Region

#Region "Variables"
    ''' <summary>
    ''' Hosting form, created in the constructor and disposed by Dispose; WithEvents lets the
    ''' Handles clauses below bind to its evDgvShowInfo events.
    ''' </summary>
    Public WithEvents frmLogsListDatagrid As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Most recently opened viewer, replaced on each pOpenLogViewer call and Nothing until the
    ''' first one, which fbLogViewerVisible checks.
    ''' </summary>
    Public WithEvents frmLogViewer As clsFormLogs = Nothing
    ''' <summary>
    ''' Duration cell value captured when an edit starts, restored by pCellEndEdit if the typed
    ''' value is rejected; one field serves every row because only one cell edits at a time.
    ''' </summary>
    Private _oldCellVal As Object = Nothing

    Private _disposed As Boolean = False

#End Region

#Region "Constructors"


    Public Sub New()

        'form main loader  (always first)
        frmLogsListDatagrid = New clsFrmDatagridTemplate

        'change default params
        frmLogsListDatagrid.TopLevel = False
        ' TopLevel False plus Dock Fill let the form be placed inside a parent container and fill
        ' it.
        frmLogsListDatagrid.Dock = DockStyle.Fill
        frmLogsListDatagrid.Hide()

        'ELEMENTS
        frmLogsListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.Logs
        frmLogsListDatagrid.pnlTopBar.Height = 25

        With frmLogsListDatagrid.dgvShowInfo

            ' Typing or the double-click handler starts an edit, but pCellBeginEdit cancels it
            ' anywhere outside the duration column.
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .ShowEditingIcon = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False

            ' The grid is left editable so the duration column can be edited, and every other
            ' column is made read-only one by one.
            .ReadOnly = False
            ' The Integer constant becomes the column name ("0") while .Columns(COL_ID) indexes by
            ' position, which matches only because columns are added in constant order.
            .Columns.Add(COL_ID, My.Resources.StringResources.FlexNet & " " & My.Resources.StringResources.Id)
            With .Columns(COL_ID)
                .ReadOnly = True
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 45
                .MinimumWidth = 45
                .SortMode = DataGridViewColumnSortMode.NotSortable
                ' This later assignment overrides the None set above, so the column sizes to its
                ' content but never below 45 pixels.
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End With

            .Columns.Add(COL_DEVICE, My.Resources.StringResources.Device)
            With .Columns(COL_DEVICE)
                .ReadOnly = True
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 200
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            .Columns.Add(COL_DESC, My.Resources.StringResources.Descripcion)
            With .Columns(COL_DESC)
                .ReadOnly = True
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 200
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            .Columns.Add(COL_TYPE, My.Resources.StringResources.TipoLog)
            With .Columns(COL_TYPE)
                .ReadOnly = True
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 180
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            .Columns.Add(COL_DURATION, My.Resources.StringResources.Duracion)
            With .Columns(COL_DURATION)
                .ReadOnly = True
                ' The second assignment wins, leaving duration as the only editable text column.
                .ReadOnly = False
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = 100
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With

            Dim btn1 = New DataGridViewButtonColumn
            With btn1
                .FlatStyle = FlatStyle.Popup
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .HeaderText = ""
                ' The caption is fixed once here from the current profile: the Fabricante profile
                ' gets Ver, any other gets Descargar, and the click handler chooses its branch by
                ' comparing against this text.
                If clsNEOcGUI.currentProfile.fsGetProfileName() = My.Resources.StringResources.Fabricante Then
                    .Text = My.Resources.StringResources.Ver
                Else
                    .Text = My.Resources.StringResources.Descargar
                End If
                .DataPropertyName = "btn1.DataPropertyName"
                .Name = "btnView"
                .Width = 100
                .DefaultCellStyle.ForeColor = Color.Black
                .DefaultCellStyle.SelectionForeColor = Color.Black
                .DefaultCellStyle.BackColor = Color.White
                .DefaultCellStyle.SelectionBackColor = Color.WhiteSmoke
            End With
            .Columns.Add(btn1)
            .Columns("btnView").ReadOnly = True

            ' Empty column that absorbs the remaining width so the fixed-width columns stay
            ' left-aligned.
            .Columns.Add(COL_FILL, "")
            .Columns(COL_FILL).ReadOnly = True
            .Columns(COL_FILL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End With

        AddHandler frmLogsListDatagrid.dgvShowInfo.CellDoubleClick, AddressOf pEditCell
        AddHandler frmLogsListDatagrid.dgvShowInfo.CellBeginEdit, AddressOf pCellBeginEdit
        AddHandler frmLogsListDatagrid.dgvShowInfo.CellEndEdit, AddressOf pCellEndEdit

        ' Stays hidden until pShowLogsList is called.
        frmLogsListDatagrid.Hide()

    End Sub
#End Region

#Region "Dispose"

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' _disposed is set only on the disposing path, so a finalizer-style call with False does
    ''' nothing and a second Dispose call skips the form.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _disposed = True
                frmLogsListDatagrid.Dispose()
            End If
        End If
    End Sub

#End Region

#Region "Methods"


    ''' <summary>
    ''' Unknown enum values give an empty string; for example LogType.Fail gives the Fallo resource
    ''' in upper case, which is the text matched in the grid's type column.
    ''' </summary>
    Public Shared Function pLogTypeToString(l As LOG.LogType) As String
        Dim s As String = String.Empty
        If LOG.LogType.Emergency = l Then
            s = My.Resources.StringResources.Emergencia.ToUpper
        ElseIf LOG.LogType.Fail = l Then
            s = My.Resources.StringResources.Fallo.ToUpper
        ElseIf LOG.LogType.NoAlarmEvent = l Then
            s = My.Resources.StringResources.Desarmado.ToUpper
        ElseIf LOG.LogType.DeviceAlarmInfo = l Then
            s = My.Resources.StringResources.Megafonia.ToUpper
        ElseIf LOG.LogType.DeviceEvent = l Then
            s = My.Resources.StringResources.Dispositivo.ToUpper
        End If
        Return s
    End Function
    ''' <summary>
    ''' The match is exact and case-sensitive, so the input must already be uppercase; any unmatched
    ''' or empty string falls back to Emergency, the same result as a real Emergency match.
    ''' </summary>
    Public Shared Function pStringToLogType(l As String) As LOG.LogType
        Dim s As LOG.LogType = LOG.LogType.Emergency
        If String.Equals(l, My.Resources.StringResources.Emergencia.ToUpper) Then
            s = LOG.LogType.Emergency
        ElseIf String.Equals(l, My.Resources.StringResources.Fallo.ToUpper) Then
            s = LOG.LogType.Fail
        ElseIf String.Equals(l, My.Resources.StringResources.Desarmado.ToUpper) Then
            s = LOG.LogType.NoAlarmEvent
        ElseIf String.Equals(l, My.Resources.StringResources.Megafonia.ToUpper) Then
            s = LOG.LogType.DeviceAlarmInfo
        ElseIf String.Equals(l, My.Resources.StringResources.Dispositivo.ToUpper) Then
            s = LOG.LogType.DeviceEvent
        End If
        Return s
    End Function
    ''' <summary>
    ''' Only forwards to clsNEOcGUI.raiseRequestLogList; this class adds no rows in response.
    ''' </summary>
    Public Sub pRequestLogList(device As String, Optional key As String = "")
        pRaiseEventRequestLogList(device, key)
    End Sub
    Public Sub pShowLogsList()
        frmLogsListDatagrid.Show()
    End Sub
    Public Sub pHideLogsList()
        frmLogsListDatagrid.Hide()
    End Sub
    Public Sub pClearLogs()
        frmLogsListDatagrid.dgvShowInfoRowsClear()
    End Sub
    ''' <summary>
    ''' Each call builds a new viewer for the given type, day count, device and key and stores it in
    ''' frmLogViewer.
    ''' </summary>
    Public Sub pOpenLogViewer(logType As LOG.LogType, nDays As Integer, device As String, Optional key As String = "")
        frmLogViewer = New clsFormLogs(logType, nDays, device, key)
        frmLogViewer.pShowWindowLog()
    End Sub
    ''' <summary>
    ''' Reports False when no viewer has been opened yet.
    ''' </summary>
    Public Function fbLogViewerVisible() As Boolean
        If frmLogViewer IsNot Nothing Then
            Return frmLogViewer.fbFormLogIsVisible
        Else
            Return False
        End If
    End Function

    Private Sub pUpdateFrmtitle()
    End Sub


    ''' <summary>
    ''' sender is late-bound as Object, so BeginEdit resolves at run time; True selects the cell's
    ''' whole text when editing starts.
    ''' </summary>
    Private Sub pEditCell(sender As Object, e As DataGridViewCellEventArgs)

        ' Check if the clicked row is not the column headers 
        ' and the clicked column is the desired one (index = 4).
        If e.RowIndex <> -1 AndAlso e.ColumnIndex = COL_DURATION Then

            ' Start editing current cell value.
            sender.BeginEdit(True)

        End If
    End Sub

    ''' <summary>
    ''' Cancelling here also keeps the button and other read-only columns from entering edit mode.
    ''' </summary>
    Private Sub pCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        'Dgv cell begin edit: we get the old value
        If e.ColumnIndex <> COL_DURATION Then
            e.Cancel = True
        Else
            _oldCellVal = frmLogsListDatagrid.dgvShowInfo(e.ColumnIndex, e.RowIndex).Value
        End If
    End Sub
    ''' <summary>
    ''' Keeps a changed duration only if it parses as a non-negative integer: with old value 7,
    ''' typing abc or -3 restores 7 while 12 stays; the kept value is still the typed text, not an
    ''' Integer.
    ''' </summary>
    Private Sub pCellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        If e.ColumnIndex = COL_DURATION Then
            Dim row As DataGridViewRow = frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex)
            Dim oNewVal = row.Cells(e.ColumnIndex).Value
            Dim iNewVal As Integer = 0
            ' An unchanged value skips validation entirely.
            If Not Object.Equals(_oldCellVal, oNewVal) Then
                If Integer.TryParse(Convert.ToString(oNewVal), iNewVal) Then
                    If iNewVal < 0 Then
                        row.Cells(e.ColumnIndex).Value = _oldCellVal
                    End If
                Else
                    row.Cells(e.ColumnIndex).Value = _oldCellVal
                End If
            End If
        End If

    End Sub

    Private Sub pRaiseEventRequestLogList(device As String, Optional key As String = "")
        clsNEOcGUI.raiseRequestLogList(device, key)
    End Sub

    ''' <summary>
    ''' For a click on the action column the button caption picks the branch; Ver maps the
    ''' uppercased type cell text to a LogType and opens a viewer, while Descargar acts only on
    ''' Dispositivo rows.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles frmLogsListDatagrid.evDgvShowInfoCellClick
        Dim row As DataGridViewRow = frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex)
        If e.ColumnIndex = COL_ACTION Then
            If row.Cells(COL_ACTION).Value = My.Resources.StringResources.Ver Then
                If String.Equals(frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Emergencia.ToUpper) Then
                    ' The duration cell is converted implicitly to Integer for nDays, which is why
                    ' pCellEndEdit only keeps integer text; the action cell's Tag is passed as the
                    ' key.
                    pOpenLogViewer(LOG.LogType.Emergency, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                ElseIf String.Equals(frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Fallo.ToUpper) Then
                    pOpenLogViewer(LOG.LogType.Fail, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                ElseIf String.Equals(frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Desarmado.ToUpper) Then
                    pOpenLogViewer(LOG.LogType.NoAlarmEvent, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                ElseIf String.Equals(frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Megafonia.ToUpper) Then
                    pOpenLogViewer(LOG.LogType.DeviceAlarmInfo, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                ElseIf String.Equals(frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Dispositivo.ToUpper) Then
                    pOpenLogViewer(LOG.LogType.DeviceEvent, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DURATION).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                End If
            ElseIf row.Cells(COL_ACTION).Value = My.Resources.StringResources.Descargar Then
                If String.Equals(frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_TYPE).Value.ToString.ToUpper, My.Resources.StringResources.Dispositivo.ToUpper) Then
                    ' Download request with 0 days and LogType.DeviceEvent for this row's device,
                    ' with True as the fourth argument and the action cell's Tag as the key.
                    clsNEOcGUI.raiseRequestLogNumDays(0, LOG.LogType.DeviceEvent, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_DEVICE).Value, True, frmLogsListDatagrid.dgvShowInfo.Rows(e.RowIndex).Cells(COL_ACTION).Tag)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every selection change is undone at once, so no row stays highlighted despite FullRowSelect.
    ''' </summary>
    Private Sub frmLogsListDatagrid_SelectionChanged(sender As Object, e As EventArgs) Handles frmLogsListDatagrid.evDgvShowInfoSelectionChanged
        frmLogsListDatagrid.dgvShowInfo.ClearSelection()
    End Sub

#End Region

End Class

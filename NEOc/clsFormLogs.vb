' Shows one unit's log in a modal window split into two grids. The top grid lists records
' requested for the last N days. The bottom grid lists the log files found in a folder, parsed
' into LOG.JsonLogFile objects kept in listLogFiles. The constructor builds both grids and their
' toolbar buttons, scans the default log folder, and hooks the window's Shown event and the
' refresh button to pRequestLog; the records then come back through pAddLogEntries or
' pAddLogEntriesCollection. Load matches the selected file row's Id cell against listLogFiles and
' refills the top grid. Closing the window disposes the viewer's controls.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports NEOc.clsNEOcGUI

Public Class clsFormLogs
    Implements IDisposable

#Region "Constantes"

    ''' <summary>
    ''' Column positions in the records grid.
    ''' </summary>
    Private Const COL_ID1 As Integer = 0
    Private Const COL_DEV1 As Integer = 1
    Private Const COL_DESC1 As Integer = 2
    Private Const COL_INPUT As Integer = 3
    Private Const COL_IP1 As Integer = 4
    Private Const COL_DATE1 As Integer = 5
    ''' <summary>
    ''' The second set indexes the saved-files grid, which has extra log type and duration columns,
    ''' so its IP and date columns sit one place later than in the records grid.
    ''' </summary>
    Private Const COL_ID2 As Integer = 0
    Private Const COL_DEV2 As Integer = 1
    Private Const COL_DESC2 As Integer = 2
    Private Const COL_LOGTYPE As Integer = 3
    Private Const COL_DUR As Integer = 4
    Private Const COL_IP2 As Integer = 5
    Private Const COL_DATE2 As Integer = 6

#End Region
#Region "Miembros"
    ''' <summary>
    ''' Lets Dispose release the controls only on its first run.
    ''' </summary>
    Private _disposed As Boolean
    Private _logType As LOG.LogType
    Private _device As String
    Private _frmLogs As clsFrmDatagridTemplate
    Private _frmLogInFiles As clsFrmDatagridTemplate
    Private _frmWindow As frmWindowTemplate
    Private _tbxPAlog As TextBox
    Private btnBrowse As ToolStripButton
    Private btnView As ToolStripButton
    Private btnSave As ToolStripButton
    Private btnLoad As ToolStripButton
    Private _btnGetNumDaysLog As Button
    Private _tbxNumDays As TextBox
    Private _lblDays As Label
    Private _isOpen As Object
    ''' <summary>
    ''' Runs parallel to the bottom grid. Each file's id is the list count plus one when it was
    ''' read, and that id, shown in the Id cell, is the only link Load uses to find a row's file.
    ''' </summary>
    Private listLogFiles As List(Of LOG.JsonLogFile)
#End Region

    Private _scLogs As SplitContainer
    ''' <summary>
    ''' Folder that pUpdateLogFiles scans. It is replaced by Browse and by a Save to another folder.
    ''' </summary>
    Private _logDir As String
    ''' <summary>
    ''' Passed unchanged with every request raised by pRequestLog.
    ''' </summary>
    Private _dev_key As String
    ''' <summary>
    ''' Builds the log viewer of one unit: the downloaded records on top, with the number of days
    ''' to fetch, and the log files saved in the logs folder below. The records of the last nDays
    ''' days are requested when the window is shown.
    ''' </summary>
    Public Sub New(logType As LOG.LogType, nDays As Integer, device As String, Optional key As String = "")
        _logType = logType
        _device = device
        _dev_key = key
        _logDir = mdlProjectManagement.DEFAULT_LOG_FILES_FULLPATH
        listLogFiles = New List(Of LOG.JsonLogFile)

        _frmWindow = New frmWindowTemplate
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Size(900, 600)
        _frmWindow.Size = _frmWindow.MinimumSize
        pUpdateLogTitle(logType, , device)

        _scLogs = New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal, .SplitterWidth = 5,
                                           .BackColor = Color.FromArgb(224, 224, 224)}
        _frmWindow.pnlContent.Controls.Add(_scLogs)
        ' Gives the records grid two thirds of the container height, e.g. 300 of 450 pixels, and
        ' leaves the rest to the files grid.
        _scLogs.SplitterDistance = CInt(_scLogs.Height * 2 / 3)

        ' Records grid, columns in the order of the COL_*1 constants.
        _frmLogs = foNewGrid(_scLogs.Panel1, My.Resources.StringResources.Log,
                             {My.Resources.StringResources.Id, My.Resources.StringResources.Dispositivo, My.Resources.StringResources.Descripcion,
                              My.Resources.StringResources.Entrada, My.Resources.StringResources.DireccionIP, My.Resources.StringResources.Fecha})
        AddHandler _frmLogs.evSortCompare, AddressOf pSortCompare
        btnSave = foNewButton(_frmLogs, My.Resources.saveIcon, My.Resources.StringResources.Guardar, AddressOf mnuSaveMouseClick)
        _lblDays = New Label With {.Text = My.Resources.StringResources.dias, .AutoSize = True, .Margin = New Padding(10, 6, 3, 3)}
        _tbxNumDays = New TextBox With {.Text = nDays.ToString, .Width = 50}
        _btnGetNumDaysLog = New Button With {.Text = My.Resources.StringResources.Actualizar, .AutoSize = True, .FlatStyle = FlatStyle.Flat}
        AddHandler _btnGetNumDaysLog.Click, AddressOf pRequestLog
        Dim pnlDays As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .BackColor = Color.White}
        pnlDays.Controls.AddRange({_lblDays, _tbxNumDays, _btnGetNumDaysLog})
        _scLogs.Panel1.Controls.Add(pnlDays)

        ' Saved files grid, columns in the order of the COL_*2 constants.
        _frmLogInFiles = foNewGrid(_scLogs.Panel2, _logDir,
                                   {My.Resources.StringResources.Id, My.Resources.StringResources.Dispositivo, My.Resources.StringResources.Descripcion,
                                    My.Resources.StringResources.TipoLog, My.Resources.StringResources.DuracionDias, My.Resources.StringResources.DireccionIP,
                                    My.Resources.StringResources.Fecha})
        btnBrowse = foNewButton(_frmLogInFiles, My.Resources.openIcon, My.Resources.StringResources.Examinar, AddressOf mnuBrowseMouseClick)
        btnLoad = foNewButton(_frmLogInFiles, My.Resources.loadIcon, My.Resources.StringResources.Cargar, AddressOf mnuLoadMouseClick)
        ' Reads the folder now, so the file list is filled before the window appears.
        pUpdateLogFiles()

        ' The first request is raised only once the window is shown. Closing the window runs
        ' Dispose through pWindowClose.
        AddHandler _frmWindow.Shown, AddressOf pRequestLog
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose
    End Sub

    ''' <summary>
    ''' Embeds a grid form inside a panel. Its columns are named "0", "1", … and are always reached
    ''' by the index constants. Single full-row selection lets Load rely on SelectedRows(0).
    ''' </summary>
    Private Function foNewGrid(parent As Control, title As String, headers As String()) As clsFrmDatagridTemplate
        ' TopLevel must be False for a form to be added to another control's Controls collection.
        Dim grid As New clsFrmDatagridTemplate With {.TopLevel = False, .Dock = DockStyle.Fill}
        grid.pnlTopBar.Height = 25
        grid.lblTopBarTitle.Text = title
        grid.tsToolBar.Show()
        With grid.dgvShowInfo
            .ReadOnly = True
            .AllowUserToAddRows = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            For i As Integer = 0 To headers.Length - 1
                .Columns.Add(i.ToString, headers(i))
            Next
        End With
        parent.Controls.Add(grid)
        grid.Show()
        Return grid
    End Function

    ''' <summary>
    ''' Returns the button so Dispose can release it later.
    ''' </summary>
    Private Function foNewButton(grid As clsFrmDatagridTemplate, image As Image, text As String, handler As EventHandler) As ToolStripButton
        Dim btn As New ToolStripButton With {.Image = image, .ImageAlign = ContentAlignment.MiddleLeft, .AutoSize = True,
                                             .Text = text, .Margin = New Padding(0, 0, 5, 0), .BackColor = Color.Transparent}
        AddHandler btn.Click, handler
        grid.tsToolBar.Items.Add(btn)
        Return btn
    End Function

    ''' <summary>
    ''' Asks for the records of the last days typed (at first, those the viewer was opened with);
    ''' hGui_LogRequestLogNumDays downloads them and fills this viewer.
    ''' </summary>
    Private Sub pRequestLog(sender As Object, e As EventArgs)
        Dim n As Integer
        ' Text that is not a whole number, e.g. "7d", raises nothing and shows no message. Zero or
        ' negative numbers are passed on as typed.
        If Integer.TryParse(_tbxNumDays.Text, n) Then
            clsNEOcGUI.raiseRequestLogNumDays(n, _logType, _device, False, _dev_key)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Only managed controls are released, and only when disposing is True. _disposed is set in
    ''' both cases.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                If (_frmLogs IsNot Nothing) Then
                    _frmLogs.Dispose()
                End If
                If (_btnGetNumDaysLog IsNot Nothing) Then
                    _btnGetNumDaysLog.Dispose()
                End If
                If (_tbxNumDays IsNot Nothing) Then
                    _tbxNumDays.Dispose()
                End If
                If (btnBrowse IsNot Nothing) Then
                    btnBrowse.Dispose()
                End If
                If (btnLoad IsNot Nothing) Then
                    btnLoad.Dispose()
                End If
                If (btnSave IsNot Nothing) Then
                    btnSave.Dispose()
                End If
                If (btnView IsNot Nothing) Then
                    btnView.Dispose()
                End If
                ' Once the list is Nothing, only pClearLogFiles creates a new one.
                listLogFiles.Clear()
                listLogFiles = Nothing
                If (_scLogs IsNot Nothing) Then
                    _scLogs.Dispose()
                End If
                If (_frmWindow IsNot Nothing) Then
                    ' The window is closed before it is disposed, so its close events run on a
                    ' live form.
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If

        End If

        _disposed = True
    End Sub
    Public Function fbFormLogIsVisible()
        Return _frmWindow.Visible
    End Function

    Public Sub pSetEnable(ByVal en As Boolean)

        _frmWindow.Enabled = en

    End Sub

    Public Sub pShowWindowLog()
        ' Blocks the caller until the window closes, with frmMain as owner. Closing also disposes
        ' this viewer.
        _frmWindow.ShowDialog(frmMain)

    End Sub

    Public Sub pWindowClose()
        Me.Dispose()
    End Sub

    Public Sub pShowLog()

        ' Empties both grids and resets the file list without rescanning the folder, so the files
        ' grid stays empty until Browse, Save or a new instance.
        pClearLog()
        Call pClearLogFiles()
        _frmLogs.Show()

    End Sub

    Public Sub pHideLog()
        _frmLogs.Hide()
    End Sub

    ''' <summary>
    ''' Only changes what the next request and title use. The title is rebuilt when records are
    ''' added.
    ''' </summary>
    Public Sub pSetLogType(ByVal logT As LOG.LogType)
        _logType = logT
    End Sub
    Public Sub pSetDevice(ByVal device As String)
        _device = device
    End Sub
    Public Sub pClearLog()
        If (_frmLogs IsNot Nothing) Then
            _frmLogs.dgvShowInfoRowsClear()
        End If
    End Sub
    Public Sub pClearLogFiles()
        If (_frmLogInFiles IsNot Nothing) Then
            _frmLogInFiles.dgvShowInfoRowsClear()
        End If
        ' The fresh list makes ids restart at 1 for the files read next.
        listLogFiles = Nothing
        listLogFiles = New List(Of LOG.JsonLogFile)
    End Sub
    Public Sub pAddLogEntry(ByVal logE As LOG.LogRecord)
        Dim newRow As DataGridViewRow
        newRow = Nothing
        newRow = New DataGridViewRow()

        With newRow
            ' Creating the cells from the grid makes the row's cell count match the grid's
            ' columns.
            .CreateCells(Me._frmLogs.dgvShowInfo)
            ' The index is padded to four digits, e.g. 7 becomes "0007". Larger values keep all
            ' their digits, e.g. 12345 stays "12345".
            .Cells(COL_ID1).Value = logE.index.ToString("0000")
            .Cells(COL_DEV1).Value = mdlOEM.fsGetScreenModelNamesFromInnerModelNames(logE.device.ToString)
            .Cells(COL_DESC1).Value = logE.text
            .Cells(COL_INPUT).Value = logE.code.ToString()
            .Cells(COL_IP1).Value = logE.netAddress.ToString()
            ' A date with zero ticks is the DateTime default and is shown as an empty cell.
            If (logE.fecha.Ticks > 0) Then
                .Cells(COL_DATE1).Value = logE.fecha.ToString(DateFormat & " - HH:mm:ss", currentCulture)
            Else
                .Cells(COL_DATE1).Value = String.Empty
            End If

        End With

        Me._frmLogs.dgvShowInfoRowsAdd(newRow)
    End Sub

    ''' <summary>
    ''' Adds one files-grid row with values in the COL_*2 order. Unlike pAddLogEntry, the date is
    ''' always formatted.
    ''' </summary>
    Public Sub pAddLogFileEntry(ByVal logE As LOG.JsonLogFile)
        Try

            Dim tyLog As String = clsFormLogsList.pLogTypeToString(logE.logType)
            Dim entradas() As String = {logE.id.ToString("0000"), mdlOEM.fsGetScreenModelNamesFromInnerModelNames(logE.device.ToString), logE.description.ToString, tyLog, _
                                        logE.numberOfDays.ToString, logE.netAddress.ToString, logE.fecha.ToString(DateFormat & " - HH:mm:ss", currentCulture)}
            ' If building the row fails, the file is taken out of listLogFiles and the error
            ' is shown.
            Me._frmLogInFiles.dgvShowInfoRowsAdd(entradas)
        Catch ex As Exception
            ' Because ids are count plus one, the next file takes the removed file's id. For
            ' example, if file 2 fails after file 1, the third file gets id 2, so each Id cell
            ' still matches one list entry.
            listLogFiles.Remove(logE)
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Appends to the rows already shown, then sorts by Id with the highest index at the top. The
    ''' title is refreshed without an IP.
    ''' </summary>
    Public Sub pAddLogEntries(ByVal logEs() As LOG.LogRecord, Optional ByVal isPA As Boolean = False)
        setLogPAcolumns(isPA)
        For Each logE As LOG.LogRecord In logEs
            pAddLogEntry(logE)
        Next
        _frmLogs.dgvShowInfo.Sort(_frmLogs.dgvShowInfo.Columns(COL_ID1), ListSortDirection.Descending)
        Me.pUpdateLogTitle(_logType, , _device)
    End Sub

    Public Sub pAddLogEntriesCollection(ByVal logEs As Collection, ByVal n As Integer, Optional ByVal isPA As Boolean = False, Optional ByVal ip As String = "")
        ' ResumeLayout is in Finally so the grid lays out again even if a record fails. Rows added
        ' before the failure stay, and the error is passed on to the caller.
        Me._frmLogs.SuspendLayout()
        Try
            setLogPAcolumns(isPA)
            ' Copies n into the days box, so the box shows the span these records answer.
            Me._tbxNumDays.Text = n.ToString()
            ' Each item of the collection is cast to LOG.LogRecord; any other item type throws and
            ' ends the loop.
            For Each logE As LOG.LogRecord In logEs
                pAddLogEntry(logE)
            Next
            _frmLogs.dgvShowInfo.Sort(_frmLogs.dgvShowInfo.Columns(COL_ID1), ListSortDirection.Descending)
            Me.pUpdateLogTitle(_logType, , _device, ip)
        Catch ex As Exception
            Throw
        Finally
            Me._frmLogs.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a title such as "App - Log : Type[ device @ ip ] [ file ]". The IP and file parts
    ''' appear only when they are non-empty, and no space is put between the type text and the first
    ''' bracket.
    ''' </summary>
    Private Sub pUpdateLogTitle(ByVal lType As LOG.LogType, Optional ByVal filename As String = "", Optional ByVal device As String = "", Optional ByVal ip As String = "")
        _frmWindow.lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.Log + " : "
        _frmWindow.lblWindowTitle.Text += clsFormLogsList.pLogTypeToString(lType)
        _frmWindow.lblWindowTitle.Text += "[ " + device
        If ip <> "" Then
            _frmWindow.lblWindowTitle.Text += " @ " + ip
        End If
        _frmWindow.lblWindowTitle.Text += " ]"

        If filename <> "" Then
            _frmWindow.lblWindowTitle.Text += " [ " + filename + " ]"
        End If

    End Sub

    Private Sub leeYMuestra(ByVal f As String)
        ' Errors from reading the file are not caught here and go on to pUpdateLogFiles and its
        ' caller.
        Dim logFile As LOG.JsonLogFile = mdlLogs.neoLog.Json2Log(f)

        ' The id is taken before the Contains check, so it is the row's position counted from 1 at
        ' read time.
        Dim id As Integer = listLogFiles.Count + 1
        logFile.id = id
        If IsNothing(logFile.description) Then
            ' Without a description, the file name is used, e.g. "C:\logs\a.log" gives "a.log".
            logFile.description = IO.Path.GetFileName(f)
        End If
        ' The list entry is added before the row, so pAddLogFileEntry can take it out again if the
        ' row fails.
        If Not listLogFiles.Contains(logFile) Then
            listLogFiles.Add(logFile)
            pAddLogFileEntry(logFile)
        End If

    End Sub

    ''' <summary>
    ''' Reads a file through Logfile2list instead of as JSON. Any exception while reading is treated
    ''' as "nothing to show", and no row is added.
    ''' </summary>
    Private Sub leeYMuestraBin(ByVal f As String)
        Dim logF As Collection = Nothing
        Dim binLogFile As New LOG.JsonLogFile
        Dim id As Integer = listLogFiles.Count + 1
        Try
            logF = mdlLogs.neoLog.Logfile2list(f)
        Catch ex As Exception
            logF = Nothing
        End Try
        If logF IsNot Nothing Then
            Dim i = -1
            binLogFile.data = {}
            For Each entry As LOG.LogRecord In logF
                i += 1
                ' The data array grows by one slot per record, so it ends with exactly as many
                ' items as the collection.
                ReDim Preserve binLogFile.data(i)
                ' Empty strings replace missing device and address values because pAddLogEntry and
                ' pAddLogFileEntry call ToString on them, which would fail on Nothing.
                If entry.device Is Nothing Then
                    entry.device = String.Empty
                End If
                If entry.netAddress Is Nothing Then
                    entry.netAddress = String.Empty
                End If
                binLogFile.data(i) = entry
            Next
            ' With no metadata in the file, its name and last write time stand in for description
            ' and date. The type is set to -2 and the span to zero days.
            binLogFile.description = IO.Path.GetFileName(f)
            binLogFile.device = String.Empty
            binLogFile.fecha = IO.File.GetLastWriteTime(f)
            binLogFile.id = id
            binLogFile.logType = -2
            binLogFile.netAddress = String.Empty
            binLogFile.numberOfDays = 0
            If Not listLogFiles.Contains(binLogFile) Then
                listLogFiles.Add(binLogFile)
                pAddLogFileEntry(binLogFile)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only files in the folder itself with the log extension are read, in the order GetFiles
    ''' returns them. The grid and list are emptied first, so the ids restart at 1.
    ''' </summary>
    Private Sub pUpdateLogFiles()
        Dim d As New IO.DirectoryInfo(_logDir)
        Dim f() As IO.FileInfo = d.GetFiles("*." + mdlProjectManagement.EXTENSION_FILE_LOG)
        _frmLogInFiles.dgvShowInfo.Rows.Clear()
        listLogFiles.Clear()
        _frmLogInFiles.lblTopBarTitle.Text = _logDir
        For Each fichero As IO.FileInfo In f
            leeYMuestra(fichero.FullName)
        Next
    End Sub
    Private Sub mnuBrowseMouseClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim fbd = New FolderBrowserDialog()
        fbd.SelectedPath = _logDir
        Dim resultado As DialogResult = fbd.ShowDialog()
        ' On cancel, the folder and both grids stay as they were.
        If (resultado = DialogResult.OK) Then
            _logDir = fbd.SelectedPath
            pUpdateLogFiles()
        End If
        fbd.Dispose()

    End Sub

    Private Sub mnuSaveMouseClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim sfd As New SaveFileDialog()
        ' Combine with a single part returns that path.
        sfd.InitialDirectory = IO.Path.Combine({_logDir})
        sfd.Filter = My.Resources.StringResources.FicheroDeTexto + "|*.txt|" + STR_APP_NAME + " " + _
                                        My.Resources.StringResources.Log + "|*." + mdlProjectManagement.EXTENSION_FILE_LOG
        Dim resultado As DialogResult = sfd.ShowDialog()
        If (resultado = DialogResult.OK) Then
            Dim f As String = sfd.FileName
            ' FilterIndex counts from 1 in the order of the filter string: 1 is the text format
            ' and 2 is the application log format. Only the second matches the extension that
            ' pUpdateLogFiles scans for.
            If (sfd.FilterIndex = 2) Then
                _logDir = IO.Path.GetDirectoryName(sfd.FileName)
                neoLog.Log2Json(f)
            ElseIf (sfd.FilterIndex = 1) Then
                _logDir = IO.Path.GetDirectoryName(sfd.FileName)
                neoLog.Log2Txt(f)
            End If

        End If
        ' The folder is rescanned even when the dialog was cancelled.
        pUpdateLogFiles()

    End Sub

    Private Sub mnuLoadMouseClick(ByVal sender As Object, ByVal e As EventArgs)
        If Me._frmLogInFiles.dgvShowInfo.SelectedRows.Count > 0 Then
            Me._frmLogs.dgvShowInfoRowsClear()
            ' The Id cell holds padded text, e.g. "0003", which CInt turns into 3 to match the
            ' list entry's id.
            Dim id = CInt(Me._frmLogInFiles.dgvShowInfo.SelectedRows(0).Cells(COL_ID2).Value)
            For Each LOGFile As LOG.JsonLogFile In listLogFiles
                If LOGFile.id = id Then
                    Me._frmLogs.dgvShowInfoRowsClear()
                    ' Records of PA-type files use the narrower column layout.
                    If LOGFile.logType = LOG.LogType.LOG_TYPE_PA Then
                        setLogPAcolumns(True)
                    Else
                        setLogPAcolumns(False)
                    End If
                    For Each logE As LOG.LogRecord In LOGFile.data
                        pAddLogEntry(logE)
                    Next
                    _frmLogs.dgvShowInfo.Sort(_frmLogs.dgvShowInfo.Columns(COL_ID1), ListSortDirection.Descending)
                    ' The title shows the loaded file's own type, device and address instead of
                    ' those of the unit being viewed.
                    Me.pUpdateLogTitle(LOGFile.logType, LOGFile.description, LOGFile.device, LOGFile.netAddress)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' PA records hide the input column and let the IP column fill the remaining width. Other
    ''' records show the input column again with fixed widths.
    ''' </summary>
    Private Sub setLogPAcolumns(ByVal isPa As Boolean)
        With _frmLogs.dgvShowInfo
            If isPa Then
                .Columns(COL_INPUT).Visible = False
                .Columns(COL_IP1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Columns(COL_DESC1).Width = 350
            Else
                .Columns(COL_INPUT).Visible = True
                .Columns(COL_IP1).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Columns(COL_DESC1).Width = 300
            End If
        End With
    End Sub



    ''' <summary>
    ''' Handles the grid's evSortCompare so Id cells sort by number. As text, "10000" would come
    ''' before "9999"; as integers it sorts after it. Cells that are not numeric keep the default
    ''' comparison.
    ''' </summary>
    Private Sub pSortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs)

        ' Try to sort based on the cells in the ID column.
        If e.Column.Index = COL_ID1 _
            AndAlso (IsNumeric(_frmLogs.dgvShowInfo(COL_ID1, e.RowIndex1).Value) _
            And IsNumeric(_frmLogs.dgvShowInfo(COL_ID1, e.RowIndex2).Value)) Then
            Dim value1 As Integer = CInt(_frmLogs.dgvShowInfo(COL_ID1, e.RowIndex1).Value)
            Dim value2 As Integer = CInt(_frmLogs.dgvShowInfo(COL_ID1, e.RowIndex2).Value)

            If value1 > value2 Then
                e.SortResult = 1
            ElseIf value2 > value1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            ' Stop the event from bubbling up to other handlers.
            e.Handled = True

        End If
    End Sub


End Class

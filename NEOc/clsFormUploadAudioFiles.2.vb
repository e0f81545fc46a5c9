' Builds and runs a dialog that lists audio files queued for sending to a master or backup
' controller, with toolbar actions to add, abort, retry, remove and filter entries. The
' constructor embeds a datagrid template form inside a window template, defines seven columns
' indexed by COLS, wires the toolbar handlers, and puts a progress bar (a bordered panel holding a
' black label) in the bottom bar. pAddFileEntry creates or updates rows, keyed by the uid and
' target kept in the Tags of the first two cells, and shows or hides each row by whether its
' status starts with _viewFilter. Selection changes enable abort or retry from the selected rows'
' statuses, and the queue column sorts with rows being sent ranked first. pShowWindow shows the
' window modally, and Dispose closes and disposes it.
Partial Public Class clsFormUploadAudioFiles
    Implements IDisposable

    ''' <summary>
    ''' Guards Dispose(Boolean) so the hosting window is closed and disposed at most once.
    ''' </summary>
    Private _disposed As Boolean = False
    '################################################################################
    'Funcionalidad del menu de envio de ficheros

    '################################################################################
    Private _viewFilter As String = My.Resources.Todos


    '################################################################################
    Public Sub New()
        MyBase.New
        ' The window template hosts everything; its minimize/maximize panels and its own toolbar
        ' are hidden, so the only toolbar is the one on the embedded grid form.
        _frmWindow = New frmWindowTemplate()
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Size(New Point(800, 600))
        _frmWindow.pnlToolBar.Hide()
        _frmWindow.lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.EnvioDeFicherosDeAudio
        '################################################################################
        _frmUploadFileList = New clsFrmDatagridTemplate()
        With _frmUploadFileList
            ' The grid form must be non-top-level to be added as a child of pnlContent at the end
            ' of the constructor; with Dock Fill it takes the whole content area.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .lblTopBarTitle.Text = My.Resources.Mensajes
            .Show()
            .pnlTopBar.Height = 25
            .pnlTopBar.Show()
            With .dgvShowInfo
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .MultiSelect = True
                .ClearSelection()
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .AllowUserToAddRows = False
                .ReadOnly = True
                With .Columns
                    ' Columns must be added in COLS order: Add names each column with the enum
                    ' number as text, while Item looks it up by position, so any other order would
                    ' make the two disagree.
                    Dim ordercol As Integer = COLS.UID
                    .Add(ordercol, My.Resources.StringResources.Cola)
                    With .Item(ordercol)
                        .MinimumWidth = 40
                        ' Under Fill mode the widths split by FillWeight: 40+50+100+200+50+100+75
                        ' = 615, so the path column gets about 200/615, roughly a third of the
                        ' grid.
                        .FillWeight = 40
                        .Visible = True
                        .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    End With
                    Dim targetcol As Integer = COLS.TARGET
                    .Add(targetcol, My.Resources.StringResources.FicheroAudioDestino)
                    With .Item(targetcol)
                        .MinimumWidth = 50
                        .FillWeight = 50
                        .Visible = True
                        .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    End With
                    Dim filenamecol As Integer = COLS.LOCAL_FILENAME
                    .Add(filenamecol, My.Resources.Archivo)
                    With .Item(filenamecol)
                        .MinimumWidth = 100
                        .FillWeight = 100
                        .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                    End With
                    Dim filepathcol As Integer = COLS.LOCAL_FILEPATH
                    .Add(filepathcol, My.Resources.RutaDelFichero)
                    With .Item(filepathcol)
                        .MinimumWidth = 200
                        .FillWeight = 200
                        .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                    End With
                    'Tamaño
                    Dim filesizecol As Integer = COLS.FILESIZE
                    .Add(filesizecol, My.Resources.Tamaño)
                    With .Item(filesizecol)
                        .MinimumWidth = 50
                        .FillWeight = 50
                    End With
                    'Nombre en el dispositivo
                    Dim devicefilenamecol As Integer = COLS.DEVICE_FILENAME
                    .Add(devicefilenamecol, My.Resources.StringResources.Nombre)
                    With .Item(devicefilenamecol)
                        .MinimumWidth = 100
                        .FillWeight = 100
                        .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                    End With
                    Dim statuscol As Integer = COLS.STATUS
                    .Add(statuscol, My.Resources.Estado)
                    With .Item(statuscol)
                        .MinimumWidth = 75
                        .FillWeight = 75
                        .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                    End With
                End With
            End With
            ' Custom ordering for the queue column is done in pSortCompare.
            AddHandler .evSortCompare, AddressOf pSortCompare
        End With
        '################################################################################
        btnAddFiles = New ToolStripButton
        With btnAddFiles
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.Añadir & My.Resources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
            AddHandler .Click, AddressOf hAddAudiofiles
        End With
        ddbAddFiles = New ToolStripDropDownButton
        With ddbAddFiles
            .Enabled = True
            .Text = My.Resources.EnviarFicherosA & My.Resources.PuntosSuspensivos
            .ShowDropDownArrow = False
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Margin = New Padding(3, 0, 3, 0)
            Dim itm As ToolStripItem
            ' Each item's Tag holds the target that pDdbAddFilesClick reads back; the backup and
            ' both items must stay at indexes 1 and 2, because pDdbAddFilesUpdate toggles those
            ' positions.
            itm = .DropDownItems.Add(My.Resources.ControladorPrincipal & My.Resources.PuntosSuspensivos)
            itm.Tag = Sys.SYSCTRL_TARGET.MASTER_CONTROL
            itm = .DropDownItems.Add(My.Resources.ControladorBackup & My.Resources.PuntosSuspensivos)
            itm.Tag = Sys.SYSCTRL_TARGET.BACKUP_CONTROL
            itm = .DropDownItems.Add(My.Resources.Ambos & My.Resources.PuntosSuspensivos)
            itm.Tag = Sys.SYSCTRL_TARGET.BOTH_CONTROLS
            AddHandler .DropDownItemClicked, AddressOf pDdbAddFilesClick
            ' Visibility of the backup options is recomputed every time the menu opens, so it
            ' follows the current Sistema state.
            AddHandler .DropDownOpened, AddressOf pDdbAddFilesUpdate
            AddHandler .Paint, AddressOf Global.NEOc.CustomMenuStripRenderer.hToolStripDropDownButtonPaint
        End With
        '################################################################################
        btnAbortFiles = New ToolStripButton
        With btnAbortFiles
            .Image = My.Resources.CancelIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.Abortar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            ' Abort and retry start disabled; the selection handler turns them on only when
            ' selected rows are in a suitable state.
            .Enabled = False
            AddHandler .Click, AddressOf hAbortAudiofiles
        End With
        '################################################################################
        btnRetryAbortedAndFailed = New ToolStripButton
        With btnRetryAbortedAndFailed
            .Image = My.Resources.loadPresetIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.Reintentar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            AddHandler .Click, AddressOf hRetryAbortedAndFailed
        End With
        '################################################################################
        ddbClear = New ToolStripDropDownButton
        With ddbClear
            .ShowDropDownArrow = False
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.Quitar & My.Resources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
            ' Unlike the view menu, these items carry no Tag.
            .DropDownItems.Add(My.Resources.Seleccionados)
            .DropDownItems.Add(My.Resources.Completados)
            .DropDownItems.Add(My.Resources.Abortados)
            .DropDownItems.Add(My.Resources.Fallidos)
            .DropDownItems.Add(My.Resources.NoEnviados)
            .DropDownItems.Add(My.Resources.NoValidos)
            AddHandler .DropDownItemClicked, AddressOf hDdbClearItemClick
        End With
        '################################################################################
        ddbView = New ToolStripDropDownButton
        With ddbView
            .ShowDropDownArrow = False
            .Image = My.Resources.viewIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.Ver & My.Resources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
            .DropDownItems.Add(My.Resources.Todos).Tag = My.Resources.Todos
            .DropDownItems.Item(0).Image = My.Resources.applyIcon
            .DropDownItems.Add(My.Resources.Enviando).Tag = My.Resources.Enviando
            .DropDownItems.Add(My.Resources.EnEspera).Tag = My.Resources.EnEspera
            .DropDownItems.Add(My.Resources.Completados).Tag = My.Resources.Completado
            .DropDownItems.Add(My.Resources.Abortados).Tag = My.Resources.Abortado
            .DropDownItems.Add(My.Resources.Fallidos).Tag = My.Resources.ErrorDesconocido
            .DropDownItems.Add(My.Resources.NoEnviados).Tag = My.Resources.NoEnviado
            .DropDownItems.Add(My.Resources.NoValidos).Tag = My.Resources.NoValido
            AddHandler .DropDownItemClicked, AddressOf hDdbViewItemsClick
        End With
        Call pSetViewButtonText(My.Resources.Todos)
        '################################################################################
        btnAbortAndClearAll = New ToolStripButton
        With btnAbortAndClearAll
            .Image = My.Resources.CancelIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.AbortarYQuitarTodos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True
            AddHandler .Click, AddressOf hAbortAndClearAll
        End With
        With _frmUploadFileList.tsToolBar
            ' Toolbar order left to right.
            .Items.AddRange({ddbAddFiles, btnAbortFiles, btnRetryAbortedAndFailed, ddbClear, btnAbortAndClearAll, ddbView})
            .Show()
        End With
        '################################################################################
        _lblProcessingFiles = New Label
        With _lblProcessingFiles
            .AutoSize = True
            .Top = 5
        End With
        _pnlPrgBarBorder = New Panel
        With _pnlPrgBarBorder
            .Top = 5
            .Height = 15
            .Width = 150
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.White
            .ForeColor = Color.Black
            .Left = 5
        End With
        _lblPrgBar = New Label
        With _lblPrgBar
            .AutoSize = False
            ' Tag stores the inner width a full bar may reach, 150 - 4 = 146 pixels, while Width
            ' starts at 0 so the bar begins empty; height is 15 - 4 = 11.
            .Tag = _pnlPrgBarBorder.Width - 4
            .Width = 0
            .Height = _pnlPrgBarBorder.Height - 4
            .BackColor = Color.Black
            .ForeColor = Color.White
        End With
        ' Once the label is inside the border panel, Top and Left below are relative to that
        ' panel, giving a 1-pixel inset.
        _pnlPrgBarBorder.Controls.Add(_lblPrgBar)
        With _lblPrgBar
            .Top = 1
            .Left = 1
        End With
        _frmWindow.pnlBottomBar.Controls.AddRange({_pnlPrgBarBorder, _lblProcessingFiles})
        ' Set after the panel is positioned: Right is 5 + 150 = 155, so the text label starts at
        ' 165.
        _lblProcessingFiles.Left = (_pnlPrgBarBorder.Right + 10)
        '################################################################################
        _frmWindow.pnlContent.Controls.Add(_frmUploadFileList)
    End Sub

    '################################################################################
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            ' Only the managed window is released, and only when called from Dispose() rather than
            ' from a finalizer path.
            If disposing AndAlso _frmWindow IsNot Nothing Then
                _frmWindow.Close()
                _frmWindow.Dispose()
            End If
        End If

        ' Set even when disposing is False, so a later Dispose(True) does nothing.
        _disposed = True
    End Sub

    '################################################################################
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Nothing remains for a finalizer to release once Dispose has run.
        GC.SuppressFinalize(Me)
    End Sub
    '################################################################################
    Public Function fbVisible() As Boolean
        Return _frmWindow.Visible
    End Function
    '################################################################################
    Public Sub pShowWindow()
        ' ShowDialog blocks the caller until the window closes, with frmMain as owner.
        _frmWindow.ShowDialog(frmMain)
    End Sub
    '################################################################################
    Public Sub pClearList()
        If _frmUploadFileList IsNot Nothing Then
            _frmUploadFileList.dgvShowInfoRowsClear()
        End If
    End Sub
    '################################################################################
    Private Enum COLS As Integer
        UID = 0
        TARGET = 1
        LOCAL_FILENAME = 2
        LOCAL_FILEPATH = 3
        FILESIZE = 4
        DEVICE_FILENAME = 5
        STATUS = 6
    End Enum
    '################################################################################
    Public Sub pAddFileEntry(target As Sys.SYSCTRL_TARGET, uid As String, queueOrder As String, fileName As String, filePath As String, filesize As String, name As String, status As String, c As Color)
        Dim r As DataGridViewRow = Nothing
        Dim isNewRow As Boolean = True
        Dim targetText As String = String.Empty
        ' Only master and backup produce a row; BOTH_CONTROLS or any other value returns without a
        ' change, so a file sent to both needs one call per controller.
        Select Case target
            Case Sys.SYSCTRL_TARGET.MASTER_CONTROL
                targetText = My.Resources.ControladorPrincipal
            Case Sys.SYSCTRL_TARGET.BACKUP_CONTROL
                targetText = My.Resources.ControladorBackup
            Case Else
                Return
        End Select

        ' Linear scan for an existing row with the same uid and target. An empty uid never
        ' matches, so each such call appends a new row.
        For Each row As DataGridViewRow In _frmUploadFileList.dgvShowInfo.Rows
            If uid <> String.Empty AndAlso row.Cells(COLS.UID).Tag = uid AndAlso row.Cells(COLS.TARGET).Tag = target Then
                r = row
                isNewRow = False
                Exit For
            End If
        Next

        If isNewRow Then
            r = New DataGridViewRow
            ' Cell values are passed in COLS order; uid and target are kept in Tags so later calls
            ' can find the row even though the visible text differs.
            r.CreateCells(_frmUploadFileList.dgvShowInfo, queueOrder, targetText, fileName, filePath, filesize, name, status)
            r.Cells(COLS.UID).Tag = uid
            r.Cells(COLS.TARGET).Tag = target
        Else
            ' For an existing row only queue order and status are refreshed; file name, path, size
            ' and device name keep their first values.
            r.Cells(COLS.UID).Value = queueOrder
            r.Cells(COLS.STATUS).Value = status
        End If
        ' Same colour for normal and selected text, so the row keeps its colour while highlighted.
        r.DefaultCellStyle.ForeColor = c
        r.DefaultCellStyle.SelectionForeColor = c
        ' Adding happens after styling so the row enters the grid already coloured.
        If isNewRow Then _frmUploadFileList.dgvShowInfoRowsAdd(r)
        If _viewFilter <> My.Resources.Todos Then
            ' A row stays visible only if its status starts with the filter text; a hidden row is
            ' also deselected so toolbar actions do not act on rows the user cannot see.
            r.Visible = r.Cells(COLS.STATUS).Value.ToString.StartsWith(_viewFilter)
            If r.Selected Then r.Selected = r.Visible
        Else
            r.Visible = True
        End If
    End Sub

    '################################################################################
    Private Sub _frmUploadFileList_SelectionChanged(sender As Object, e As EventArgs) Handles _frmUploadFileList.evDgvShowInfoSelectionChanged
        ' With nothing selected both actions are disabled and the scan is skipped.
        If _frmUploadFileList.dgvShowInfo.SelectedRows.Count = 0 Then
            btnAbortFiles.Enabled = False
            btnRetryAbortedAndFailed.Enabled = False
            Return
        End If

        Dim canBeAborted As Boolean = False
        Dim canBeRetried As Boolean = False
        ' One qualifying row is enough to enable a button. Waiting or sending rows allow abort;
        ' aborted, not-sent or unknown-error rows allow retry; a row in any other status, such as
        ' completed, enables neither.
        For i = 0 To _frmUploadFileList.dgvShowInfo.SelectedRows.Count - 1
            If _frmUploadFileList.dgvShowInfo.SelectedRows.Item(i).Cells(COLS.STATUS).Value = My.Resources.EnEspera Or
                _frmUploadFileList.dgvShowInfo.SelectedRows.Item(i).Cells(COLS.STATUS).Value.ToString.StartsWith(My.Resources.Enviando) Then
                canBeAborted = True
            ElseIf _frmUploadFileList.dgvShowInfo.SelectedRows.Item(i).Cells(COLS.STATUS).Value = My.Resources.Abortado Or
            _frmUploadFileList.dgvShowInfo.SelectedRows.Item(i).Cells(COLS.STATUS).Value.ToString.StartsWith(My.Resources.NoEnviado) Or
            _frmUploadFileList.dgvShowInfo.SelectedRows.Item(i).Cells(COLS.STATUS).Value = My.Resources.ErrorDesconocido Then
                canBeRetried = True
            End If
        Next
        btnAbortFiles.Enabled = canBeAborted
        btnRetryAbortedAndFailed.Enabled = canBeRetried
    End Sub
    '################################################################################
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
        ' Only the queue column is handled here; for other columns Handled stays False and the
        ' grid's default comparison applies.
        If e.Column.Index = COLS.UID Then
            Dim a As Integer
            ' Rank: a row being sent is 0, a numeric queue value is that number, anything else is
            ' Integer.MaxValue. For example, statuses sending, queue "3" and queue "" rank 0, 3
            ' and MaxValue, in that order when ascending.
            If _frmUploadFileList.dgvShowInfo.Item(COLS.STATUS, e.RowIndex1).Value.ToString.StartsWith(My.Resources.Enviando) Then
                a = 0
            ElseIf IsNumeric(_frmUploadFileList.dgvShowInfo.Item(e.Column.Index, e.RowIndex1).Value) Then
                a = CType(_frmUploadFileList.dgvShowInfo.Item(e.Column.Index, e.RowIndex1).Value, Integer)
            Else
                a = Integer.MaxValue
            End If
            Dim b As Integer
            If _frmUploadFileList.dgvShowInfo.Item(COLS.STATUS, e.RowIndex2).Value.ToString.StartsWith(My.Resources.Enviando) Then
                b = 0
            ElseIf IsNumeric(_frmUploadFileList.dgvShowInfo.Item(e.Column.Index, e.RowIndex2).Value) Then
                b = CType(_frmUploadFileList.dgvShowInfo.Item(e.Column.Index, e.RowIndex2).Value, Integer)
            Else
                b = Integer.MaxValue
            End If

            ' Integers are compared explicitly rather than subtracted, so MaxValue against 0
            ' cannot overflow.
            If a > b Then
                e.SortResult = 1
            ElseIf b > a Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            ' Marks the comparison as done so the grid uses SortResult instead of its own.
            e.Handled = True
        End If
    End Sub
    '################################################################################
    Private Sub pDdbAddFilesClick(sender As Object, e As ToolStripItemClickedEventArgs)
        Dim target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.MASTER_CONTROL
        ' The Tag set in the constructor replaces the master default; the menu items are the only
        ' callers of this handler.
        target = CType(e.ClickedItem.Tag, Integer)

        ' The dialog is created once and reused; its filter, start folder and file name are reset
        ' on every use.
        If ofd Is Nothing Then ofd = New OpenFileDialog
        With ofd
            .Filter = My.Resources.ArchivosDeAudio & " (*.wav *.mp3)|*.wav;*.mp3"
            .InitialDirectory = lastUserPath
            .FileName = ""
            .Multiselect = True
        End With
        ' The drop-down is closed before the modal file dialog opens, so it does not stay showing
        ' behind it.
        ddbAddFiles.DropDown.Hide()
        If ofd.ShowDialog() = DialogResult.OK Then
            ' The folder of the first selected file becomes the start folder for the next time.
            lastUserPath = System.IO.Path.GetFullPath(System.IO.Path.GetDirectoryName(ofd.FileName))
            ' All chosen paths go out together with the single selected target.
            raiseAudioMsgUploadList(ofd.FileNames, target)
        End If
    End Sub
    '################################################################################
    Private Sub pDdbAddFilesUpdate(sender As Object, e As EventArgs)
        Try
            ' The sender is ddbAddFiles; items 1 and 2 (backup and both) are shown only when
            ' Sistema exists and has master/backup enabled, leaving only the master option
            ' otherwise.
            Dim item As ToolStripDropDownItem = CType(sender, ToolStripDropDownItem)
            If Sistema Is Nothing Then
                item.DropDownItems.Item(1).Visible = False
                item.DropDownItems.Item(2).Visible = False
            Else
                item.DropDownItems.Item(1).Visible = Sistema.MasterBackupEnabled
                item.DropDownItems.Item(2).Visible = Sistema.MasterBackupEnabled
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class

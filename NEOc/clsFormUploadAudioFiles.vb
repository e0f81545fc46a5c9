' Shows a window that lists the audio files queued for upload to the main and backup system
' controllers, with each row's queue order, target, file details and status. The constructor
' builds the host window, embeds a grid form whose seven columns follow COLS, and wires the
' toolbar. The toolbar handlers read the selected rows and pass their UID and target tags to
' clsNEOcGUI raise calls; the grid changes directly only for local rows, which have an empty UID.
' Outside code feeds results back through pAddFileEntry, which inserts or updates a row,
' pDataRefreshed, which drops rows a controller no longer reports, and the progress and label
' setters. _viewFilter, a status-prefix filter, is applied to each row pAddFileEntry touches and
' to every row whenever the view choice changes.
Option Explicit On
Option Strict Off
Option Infer Off

Imports System.IO

Imports NEOc.clsNEOcGUI
Imports frmDiag = NEOc.clsFrmDialog
Imports C = System.Drawing.Color

''' <summary>
''' Owns the host window; disposing this object closes and disposes that window.
''' </summary>
Public Class clsFormUploadAudioFiles : Implements IDisposable

    ''' <summary>
    ''' Makes a second Dispose call do nothing.
    ''' </summary>
    Private _disposed As Boolean ' To detect redundant calls
    Private _frmWindow As frmWindowTemplate = Nothing
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _frmUploadFileList_SelectionChanged can bind to
    ''' the grid form's selection event.
    ''' </summary>
    Private WithEvents _frmUploadFileList As clsFrmDatagridTemplate = Nothing
    ''' <summary>
    ''' Created on first use and then reused by both add-file paths, which reset its filter, folder
    ''' and file name each time.
    ''' </summary>
    Private ofd As OpenFileDialog = Nothing

    Private btnAddFiles As ToolStripButton
    Private ddbAddFiles As ToolStripDropDownButton
    Private btnAbortFiles As ToolStripButton
    Private btnRetryAbortedAndFailed As ToolStripButton
    Private ddbClear As ToolStripDropDownButton
    Private ddbView As ToolStripDropDownButton
    Private btnAbortAndClearAll As ToolStripButton
    ''' <summary>
    ''' Bottom-bar text set by pWriteProcessingFilesInfo.
    ''' </summary>
    Private _lblProcessingFiles As Label
    ''' <summary>
    ''' Progress bar made of two controls: this bordered panel, and _lblPrgBar inside it, a black
    ''' label whose width is the filled part.
    ''' </summary>
    Private _pnlPrgBarBorder As Panel
    Private _lblPrgBar As Label

    ''' <summary>
    ''' Updated after every accepted file selection and used as the dialog's starting folder the
    ''' next time.
    ''' </summary>
    Private lastUserPath As String = DEFAULT_AUDIO_MSG_FULLPATH

    ''' <summary>
    ''' Grid column positions. Each value must equal the index at which the constructor adds that
    ''' column and the argument position in CreateCells, because every cell access uses these values
    ''' as indices.
    ''' </summary>
    Private Enum COLS As Integer
        UID = 0
        TARGET = 1
        LOCAL_FILENAME = 2
        LOCAL_FILEPATH = 3
        FILESIZE = 4
        DEVICE_FILENAME = 5
        STATUS = 6
    End Enum

    Private _viewFilter As String = My.Resources.StringResources.Todos

    ''' <summary>
    ''' Builds the window, grid, toolbar and progress bar once. pShowWindow then shows the result.
    ''' </summary>
    Public Sub New()
        _frmWindow = New frmWindowTemplate

        With _frmWindow

            .pnlTopBarRightMin.Hide()
            .pnlTopBarRightMax.Hide()

            ' Keeps the window at 800 by 600 pixels or larger so the seven fill columns keep
            ' usable widths.
            .MinimumSize = New Drawing.Size(800, 600)
            .pnlToolBar.Hide()
            .lblWindowTitle.Text = STR_APP_NAME + " - " + My.Resources.StringResources.EnvioDeFicherosDeAudio
        End With

        ' The grid form is made non-top-level so it can be placed inside the window's content
        ' panel at the end of the constructor.
        _frmUploadFileList = New clsFrmDatagridTemplate
        _frmUploadFileList.TopLevel = False
        _frmUploadFileList.Dock = DockStyle.Fill
        _frmUploadFileList.lblTopBarTitle.Text = My.Resources.StringResources.Mensajes
        _frmUploadFileList.Show()
        _frmUploadFileList.pnlTopBar.Height = 25
        _frmUploadFileList.pnlTopBar.Show()

        With _frmUploadFileList.dgvShowInfo
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = True
            .ClearSelection() 'Prevent auto-select when loading form
            ' In Fill mode the FillWeight values below share the width in proportion. The total is
            ' 40+50+100+200+50+100+75 = 615, so the path column gets about 200/615, or a third.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True

            With .Columns
                ' Each Add appends at the next index, so .Item(COLS.x) right after it refers to
                ' the column just added. Reordering these blocks would break every COLS lookup.
                .Add(COLS.UID, My.Resources.StringResources.Cola)
                With .Item(COLS.UID)
                    .MinimumWidth = 40
                    .FillWeight = 40
                    .Visible = True
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With

                .Add(COLS.TARGET, My.Resources.StringResources.FicheroAudioDestino)
                With .Item(COLS.TARGET)
                    .MinimumWidth = 50
                    .FillWeight = 50
                    .Visible = True
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With

                .Add(COLS.LOCAL_FILENAME, My.Resources.StringResources.Archivo)
                With .Item(COLS.LOCAL_FILENAME)
                    .MinimumWidth = 100
                    .FillWeight = 100
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With

                .Add(COLS.LOCAL_FILEPATH, My.Resources.StringResources.RutaDelFichero)
                With .Item(COLS.LOCAL_FILEPATH)
                    .MinimumWidth = 200
                    .FillWeight = 200
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With

                .Add(COLS.FILESIZE, My.Resources.StringResources.Tamaño)
                With .Item(COLS.FILESIZE)
                    .MinimumWidth = 50
                    .FillWeight = 50
                End With

                .Add(COLS.DEVICE_FILENAME, My.Resources.StringResources.Nombre)
                With .Item(COLS.DEVICE_FILENAME)
                    .MinimumWidth = 100
                    .FillWeight = 100
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With

                .Add(COLS.STATUS, My.Resources.StringResources.Estado)
                With .Item(COLS.STATUS)
                    .MinimumWidth = 75
                    .FillWeight = 75
                    .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                End With
            End With
        End With

        ' Sends the grid's sort comparisons to pSortCompare, which orders the queue column by
        ' number.
        AddHandler _frmUploadFileList.evSortCompare, AddressOf pSortCompare

        btnAddFiles = New ToolStripButton()
        With btnAddFiles
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Añadir & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent

            .Enabled = True

            ' hAddAudiofiles always uploads to both targets. Choosing a target is done through
            ' ddbAddFiles below.
            AddHandler .Click, AddressOf hAddAudiofiles
        End With

        ddbAddFiles = New ToolStripDropDownButton
        With ddbAddFiles
            .Enabled = True
            .Text = My.Resources.StringResources.EnviarFicherosA & My.Resources.StringResources.PuntosSuspensivos
            .ShowDropDownArrow = False
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT

            .Margin = New Padding(3, 0, 3, 0)
            ' Each item's Tag carries the target that pDdbAddFilesClick reads. The order is main
            ' at 0, backup at 1, both at 2. pDdbAddFilesUpdate hides items 1 and 2 by position, so
            ' this order must stay.
            .DropDownItems.Add(My.Resources.StringResources.ControladorPrincipal & My.Resources.StringResources.PuntosSuspensivos).Tag = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER
            .DropDownItems.Add(My.Resources.StringResources.ControladorBackup & My.Resources.StringResources.PuntosSuspensivos).Tag = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER
            .DropDownItems.Add(My.Resources.StringResources.Ambos & My.Resources.StringResources.PuntosSuspensivos).Tag = Sys.SYSCTRL_TARGET.BOTH

            AddHandler .DropDownItemClicked, AddressOf pDdbAddFilesClick
            ' Re-checks which targets to offer each time the menu opens, rather than once at
            ' construction.
            AddHandler .DropDownOpened, AddressOf pDdbAddFilesUpdate
            AddHandler .Paint, AddressOf CustomMenuStripRenderer.hToolStripDropDownButtonPaint
        End With

        btnAbortFiles = New ToolStripButton()
        With btnAbortFiles
            .Image = My.Resources.CancelIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Abortar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            ' Abort and Retry start disabled. _frmUploadFileList_SelectionChanged enables them
            ' only when the selection holds rows those actions apply to.
            .Enabled = False

            AddHandler .Click, AddressOf hAbortAudiofiles
        End With

        btnRetryAbortedAndFailed = New ToolStripButton()
        With btnRetryAbortedAndFailed
            .Image = My.Resources.loadPresetIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Reintentar
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False

            AddHandler .Click, AddressOf hRetryAbortedAndFailed
        End With

        ddbClear = New ToolStripDropDownButton()
        With ddbClear
            .ShowDropDownArrow = False
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Quitar & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent

            .Enabled = True

            ' These items carry no Tag. hDdbClearItemClick picks the action by comparing the
            ' clicked item's Text with these same resource strings, so the texts must match
            ' exactly.
            .DropDownItems.Add(My.Resources.StringResources.Seleccionados)
            .DropDownItems.Add(My.Resources.StringResources.Completados)
            .DropDownItems.Add(My.Resources.StringResources.Abortados)
            .DropDownItems.Add(My.Resources.StringResources.Fallidos)
            .DropDownItems.Add(My.Resources.StringResources.NoEnviados)
            .DropDownItems.Add(My.Resources.StringResources.NoValidos)

            AddHandler .DropDownItemClicked, AddressOf hDdbClearItemClick
        End With

        ddbView = New ToolStripDropDownButton()
        With ddbView
            .ShowDropDownArrow = False
            .Image = My.Resources.viewIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.Ver & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent

            .Enabled = True

            ' Each item's Tag is the status prefix used as _viewFilter, and its Text is the label
            ' shown on the button.
            .DropDownItems.Add(My.Resources.StringResources.Todos).Tag = My.Resources.StringResources.Todos
            ' Marks All as checked so the icon agrees with the initial _viewFilter value.
            .DropDownItems(0).Image = My.Resources.applyIcon
            .DropDownItems.Add(My.Resources.StringResources.Enviando).Tag = My.Resources.StringResources.Enviando
            .DropDownItems.Add(My.Resources.StringResources.EnEspera).Tag = My.Resources.StringResources.EnEspera
            .DropDownItems.Add(My.Resources.StringResources.Completados).Tag = My.Resources.StringResources.Completado
            .DropDownItems.Add(My.Resources.StringResources.Abortados).Tag = My.Resources.StringResources.Abortado
            .DropDownItems.Add(My.Resources.StringResources.Fallidos).Tag = My.Resources.StringResources.ErrorDesconocido
            .DropDownItems.Add(My.Resources.StringResources.NoEnviados).Tag = My.Resources.StringResources.NoEnviado
            .DropDownItems.Add(My.Resources.StringResources.NoValidos).Tag = My.Resources.StringResources.NoValido

            AddHandler .DropDownItemClicked, AddressOf hDdbViewItemsClick

            ' Sets the button caption to show the active view from the start.
            pSetViewButtonText(My.Resources.StringResources.Todos)
        End With

        btnAbortAndClearAll = New ToolStripButton()
        With btnAbortAndClearAll
            .Image = My.Resources.CancelIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.AbortarYQuitarTodos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = True

            AddHandler .Click, AddressOf hAbortAndClearAll
        End With

        ' The order here is the left-to-right order of the toolbar.
        _frmUploadFileList.tsToolBar.Items.AddRange(New ToolStripItem() {
                                                    ddbAddFiles,
                                                    btnAbortFiles,
                                                    btnRetryAbortedAndFailed,
                                                    ddbClear,
                                                    btnAbortAndClearAll,
                                                    ddbView
                                                    })
        _frmUploadFileList.tsToolBar.Show()

        _lblProcessingFiles = New Label()
        With _lblProcessingFiles
            .AutoSize = True
            .Top = 5
        End With

        _pnlPrgBarBorder = New Panel()
        With _pnlPrgBarBorder
            .Top = 5
            .Height = 15
            .Width = 150
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = C.White
            .ForeColor = C.Black
            .Left = 5

        End With

        _lblPrgBar = New Label()
        With _lblPrgBar
            .AutoSize = False
            ' Tag stores the bar width at 100%: the panel is 150 wide, minus 4 for border and
            ' margins, which gives 146. pSetProgressBarValue scales against it.
            .Tag = _pnlPrgBarBorder.Width - 4
            ' Starts empty. Width grows with the percentage passed to pSetProgressBarValue.
            .Width = 0
            .Height = _pnlPrgBarBorder.Height - 4
            .BackColor = C.Black
            .ForeColor = C.White
        End With

        _pnlPrgBarBorder.Controls.Add(_lblPrgBar)
        ' Offsets the fill by one pixel inside the border on top and left.
        _lblPrgBar.Top = 1
        _lblPrgBar.Left = 1

        _frmWindow.pnlBottomBar.Controls.AddRange(
        {
            _pnlPrgBarBorder,
            _lblProcessingFiles
        })

        ' Set after the panel has its position: Right is 5 + 150 = 155, so the label starts at
        ' 165.
        _lblProcessingFiles.Left = _pnlPrgBarBorder.Right + 10

        ' Adding the grid form last puts it in the content area only after it is fully set up.
        _frmWindow.pnlContent.Controls.Add(_frmUploadFileList)
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Acts once. The flag is set even when disposing is False, so a later call with True will
        ' not close the window.
        If Not Me._disposed Then
            If disposing Then
                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        Me._disposed = True

    End Sub
#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector that finalization is no longer needed once cleanup has run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Function fbVisible() As Boolean
        Return _frmWindow.Visible
    End Function

    Public Sub pShowWindow()
        ' Modal: the call returns only when the user closes the window.
        _frmWindow.ShowDialog(frmMain)
    End Sub

    Public Sub pClearList()
        If _frmUploadFileList IsNot Nothing Then
            _frmUploadFileList.dgvShowInfoRowsClear()
        End If
    End Sub

    ''' <summary>
    ''' Inserts or updates one grid row keyed by the pair (uid, target). Only MAIN_CONTROLLER and
    ''' BACKUP_CONTROLLER are accepted; any other target, BOTH included, returns at once without a
    ''' change. An empty uid never matches, so each such call adds a new local row. pClearNotValid
    ''' and pClearNotSent later remove only rows of that kind.
    ''' </summary>
    Public Sub pAddFileEntry(ByVal target As Sys.SYSCTRL_TARGET,
                             ByVal uid As String,
                             ByVal queueOrder As String,
                             ByVal fileName As String,
                             ByVal filePath As String,
                             ByVal filesize As String,
                             ByVal name As String,
                             ByVal status As String,
                             ByVal c As Color)

        Dim dgvRowToChange As DataGridViewRow = Nothing
        Dim bAddToDgv As Boolean = True

        Dim targetString As String = String.Empty
        If target = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER Then
            targetString = My.Resources.StringResources.ControladorPrincipal
        ElseIf target = Sys.SYSCTRL_TARGET.BACKUP_CONTROLLER Then
            targetString = My.Resources.StringResources.ControladorBackup
        Else
            Exit Sub
        End If

        For Each rowItem As DataGridViewRow In _frmUploadFileList.dgvShowInfo.Rows
            ' Identity lives in the cell Tags, not the shown text. The UID Tag holds the uid
            ' string and the TARGET Tag holds the enum, so the same uid on the other controller is
            ' a separate row.
            If uid <> String.Empty AndAlso rowItem.Cells(COLS.UID).Tag = uid AndAlso rowItem.Cells(COLS.TARGET).Tag = target Then
                dgvRowToChange = rowItem
                bAddToDgv = False
                Exit For
            End If
        Next

        If bAddToDgv = True Then
            dgvRowToChange = New DataGridViewRow
            ' The values must follow the COLS order, because later code reads the cells by their
            ' COLS position.
            dgvRowToChange.CreateCells(_frmUploadFileList.dgvShowInfo, queueOrder, targetString, fileName, filePath, filesize, name, status)
            dgvRowToChange.Cells(COLS.UID).Tag = uid
            dgvRowToChange.Cells(COLS.TARGET).Tag = target

        Else
            dgvRowToChange.Cells(COLS.UID).Value = queueOrder
            dgvRowToChange.Cells(COLS.STATUS).Value = status
        End If

        ' Setting the selection colour too keeps the status colour visible while a row is
        ' highlighted.
        dgvRowToChange.DefaultCellStyle.ForeColor = c
        dgvRowToChange.DefaultCellStyle.SelectionForeColor = c

        If bAddToDgv Then _frmUploadFileList.dgvShowInfoRowsAdd(dgvRowToChange)

        ' Applies the current filter to this row only. Prefix matching means a status whose text
        ' starts with the filter and goes on further still matches. A hidden row is also
        ' deselected so Abort and Retry don't act on rows the user can't see.
        If _viewFilter <> My.Resources.StringResources.Todos Then
            dgvRowToChange.Visible = dgvRowToChange.Cells(COLS.STATUS).Value.ToString.StartsWith(_viewFilter)
            If dgvRowToChange.Selected = True Then _
                dgvRowToChange.Selected = dgvRowToChange.Visible
        Else
            dgvRowToChange.Visible = True
        End If


    End Sub

    ''' <summary>
    ''' Drops rows for one target whose uid is not in coIdCol. The uids are looked up as Collection
    ''' keys. Rows of the other target and local rows with an empty uid are kept. A Nothing
    ''' collection is treated as empty, which removes every uid row of that target.
    ''' </summary>
    Public Sub pDataRefreshed(
                             ByVal target As Sys.SYSCTRL_TARGET,
                             ByVal coIdCol As Collection)

        On Error Resume Next

        If coIdCol Is Nothing Then coIdCol = New Collection
        Dim dgvRow As DataGridViewRow

        ' Runs backwards so removing a row doesn't shift the indices of rows not yet visited.
        For i As Integer = _frmUploadFileList.dgvShowInfo.RowCount - 1 To 0 Step -1
            dgvRow = _frmUploadFileList.dgvShowInfo.Rows(i)

            If dgvRow.Cells(COLS.TARGET).Tag <> target Then
                Continue For
            ElseIf dgvRow.Cells(COLS.UID).Tag = String.Empty Then
                Continue For

            ElseIf coIdCol.Contains(CType(dgvRow.Cells(COLS.UID).Tag, Integer).ToString) Then
                Continue For
            End If

            _frmUploadFileList.dgvShowInfo.Rows.Remove(dgvRow)
        Next

        ' Recomputes the Abort and Retry buttons, because rows that were selected may just have
        ' been removed.
        _frmUploadFileList_SelectionChanged(Nothing, Nothing)
    End Sub

    Public Sub pWriteProcessingFilesInfo(ByVal txt As String)
        On Error Resume Next
        _lblProcessingFiles.Text = txt
    End Sub

    ''' <summary>
    ''' v is a percentage of the stored full width. For v = 50 the width is 50*146/100 = 73; for v =
    ''' 33 it is 48.18, which becomes 48 when assigned. show = False hides the bar and leaves the
    ''' width unchanged.
    ''' </summary>
    Public Sub pSetProgressBarValue(ByVal v As Integer, Optional show As Boolean = True)
        On Error Resume Next

        If show Then
            _pnlPrgBarBorder.Show()
            _lblPrgBar.Width = v * CInt(_lblPrgBar.Tag) / 100

        Else
            _pnlPrgBarBorder.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Also called directly with Nothing arguments from pDataRefreshed. Abort is enabled if any
    ''' selected row is waiting or sending. Retry is enabled if any selected row is aborted, not
    ''' sent or an unknown error. A mixed selection can enable both.
    ''' </summary>
    Private Sub _frmUploadFileList_SelectionChanged(sender As Object, e As EventArgs) Handles _frmUploadFileList.evDgvShowInfoSelectionChanged
        If _frmUploadFileList.dgvShowInfo.SelectedRows.Count = 0 Then
            btnAbortFiles.Enabled = False
            btnRetryAbortedAndFailed.Enabled = False
            Exit Sub
        End If

        Dim bAbort As Boolean = False
        Dim bRetry As Boolean = False
        For i As Integer = 0 To _frmUploadFileList.dgvShowInfo.SelectedRows.Count - 1
            If _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value = My.Resources.StringResources.EnEspera Or _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value.ToString.StartsWith(My.Resources.StringResources.Enviando) Then
                bAbort = True
            ElseIf _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value = My.Resources.StringResources.Abortado Or _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value.ToString.StartsWith(My.Resources.StringResources.NoEnviado) Or _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value = My.Resources.StringResources.ErrorDesconocido Then
                bRetry = True
            End If
        Next

        btnAbortFiles.Enabled = bAbort
        btnRetryAbortedAndFailed.Enabled = bRetry

    End Sub

    Private Sub hAddAudiofiles()
        On Error Resume Next

        ' Uploading needs a controller that is both linked and online; otherwise the user gets a
        ' warning dialog.
        If General.Sistema.SysStatus.SysCtrlLinked And General.Sistema.SysStatus.SysCtrlOnline Then
            If ofd Is Nothing Then ofd = New OpenFileDialog()

            ofd.Filter = My.Resources.StringResources.ArchivosDeAudio & " (*.wav *.mp3)|*.wav;*.mp3"
            ofd.InitialDirectory = lastUserPath
            ' Prefills a default name in the dialog's file box.
            ofd.FileName = "message.wav"
            ofd.Multiselect = True

            If Not ofd.ShowDialog = DialogResult.OK Then
                Exit Sub
            End If

            ' FileName is the first selected file, so its folder becomes the next starting folder.
            lastUserPath = Path.GetFullPath(Path.GetDirectoryName(ofd.FileName))
            ' Requests the upload for BOTH targets. The rows appear later, when results come back
            ' through pAddFileEntry.
            clsNEOcGUI.raiseAudioMsgUploadList(ofd.FileNames, Sys.SYSCTRL_TARGET.BOTH)

        Else
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoEnlazado, STR_APP_NAME, frmDiag.Image.Warning, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Collects the waiting or sending selected rows into two parallel arrays, one uid and one
    ''' target per row, and asks the controllers to abort them.
    ''' </summary>
    Private Sub hAbortAudiofiles()
        On Error Resume Next

        If General.Sistema.SysStatus.SysCtrlLinked And General.Sistema.SysStatus.SysCtrlOnline Then

            Dim aUIDs As UInteger() = New UInteger() {}
            Dim aTargets As Sys.SYSCTRL_TARGET() = New Sys.SYSCTRL_TARGET() {}

            For i As Integer = 0 To _frmUploadFileList.dgvShowInfo.SelectedRows.Count - 1

                If _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value = My.Resources.StringResources.EnEspera Or _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value.ToString.StartsWith(My.Resources.StringResources.Enviando) Then

                    ' Local rows have no uid on any controller, so only rows with a uid are sent.
                    If _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.UID).Tag <> String.Empty Then

                        ' Each match grows both arrays by one and writes the last slot. Length n
                        ' becomes n+1, and index n is filled. For example, waiting rows "3" on
                        ' main and "5" on backup give aUIDs {3, 5} and aTargets {MAIN, BACKUP}.
                        ReDim Preserve aUIDs(aUIDs.Length)
                        ReDim Preserve aTargets(aTargets.Length)
                        ' The string tag is converted to UInteger implicitly under Option Strict
                        ' Off.
                        aUIDs(aUIDs.Length - 1) = _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.UID).Tag
                        aTargets(aTargets.Length - 1) = DirectCast(_frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.TARGET).Tag, Sys.SYSCTRL_TARGET)
                    End If
                End If
            Next

            If aUIDs.Length > 0 Then _
                clsNEOcGUI.raiseAudioMsgAbortList(aUIDs, aTargets)

        Else
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoEnlazado, STR_APP_NAME, frmDiag.Image.Warning, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Same collection pattern as hAbortAudiofiles. The status test matches the Retry rule in
    ''' _frmUploadFileList_SelectionChanged, so the button's enabled state and its action agree.
    ''' </summary>
    Private Sub hRetryAbortedAndFailed()
        On Error Resume Next
        If General.Sistema.SysStatus.SysCtrlLinked And General.Sistema.SysStatus.SysCtrlOnline Then
            Dim aUIDs As UInteger() = New UInteger() {}
            Dim aTargets As Sys.SYSCTRL_TARGET() = New Sys.SYSCTRL_TARGET() {}

            For i As Integer = 0 To _frmUploadFileList.dgvShowInfo.SelectedRows.Count - 1

                If _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value = My.Resources.StringResources.Abortado Or _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value.ToString.StartsWith(My.Resources.StringResources.NoEnviado) Or _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.STATUS).Value = My.Resources.StringResources.ErrorDesconocido Then

                    If _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.UID).Tag <> String.Empty Then

                        ReDim Preserve aUIDs(aUIDs.Length)
                        ReDim Preserve aTargets(aTargets.Length)
                        aUIDs(aUIDs.Length - 1) = _frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.UID).Tag
                        ' Indexing by aUIDs.Length is the same as by aTargets.Length, because both
                        ' arrays grow together.
                        aTargets(aUIDs.Length - 1) = DirectCast(_frmUploadFileList.dgvShowInfo.SelectedRows(i).Cells(COLS.TARGET).Tag, Sys.SYSCTRL_TARGET)

                    End If
                End If
            Next

            If aUIDs.Length > 0 Then _
                    clsNEOcGUI.raiseAudioMsgRetryList(aUIDs, aTargets)

        Else

            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoEnlazado, STR_APP_NAME, frmDiag.Image.Warning, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Removes not-valid local rows across the whole list, selected or not.
    ''' </summary>
    Private Sub hClearNotValid()
        On Error Resume Next
        pClearNotValid(False)
    End Sub

    ''' <summary>
    ''' Removes rows that exist only locally, with an empty uid, whose status starts with NoValido.
    ''' When onlySelected is True, only selected rows are considered.
    ''' </summary>
    Private Sub pClearNotValid(Optional onlySelected As Boolean = False)
        On Error Resume Next

        ' Runs backwards because RemoveAt shifts the later indices down.
        For i As Integer = _frmUploadFileList.dgvShowInfo.Rows.Count - 1 To 0 Step -1

            ' And binds tighter than Or, so this reads as: not onlySelected, or (onlySelected and
            ' the row is selected).
            If Not onlySelected Or onlySelected And _frmUploadFileList.dgvShowInfo.Rows(i).Selected Then

                If _frmUploadFileList.dgvShowInfo.Rows(i).Cells(COLS.UID).Tag = String.Empty AndAlso
                _frmUploadFileList.dgvShowInfo.Rows(i).Cells(COLS.STATUS).Value.ToString.StartsWith(My.Resources.StringResources.NoValido) Then

                    _frmUploadFileList.dgvShowInfo.Rows.RemoveAt(i)
                    Continue For

                End If

            End If

        Next
    End Sub

    Private Sub hClearNotSent()
        On Error Resume Next
        pClearNotSent(False)
    End Sub

    ''' <summary>
    ''' Same as pClearNotValid but for local rows whose status starts with NoEnviado.
    ''' </summary>
    Private Sub pClearNotSent(Optional onlySelected As Boolean = False)
        On Error Resume Next

        For i As Integer = _frmUploadFileList.dgvShowInfo.Rows.Count - 1 To 0 Step -1

            If Not onlySelected Or onlySelected And _frmUploadFileList.dgvShowInfo.Rows(i).Selected Then

                If _frmUploadFileList.dgvShowInfo.Rows(i).Cells(COLS.UID).Tag = String.Empty AndAlso
                _frmUploadFileList.dgvShowInfo.Rows(i).Cells(COLS.STATUS).Value.ToString.StartsWith(My.Resources.StringResources.NoEnviado) Then

                    _frmUploadFileList.dgvShowInfo.Rows.RemoveAt(i)
                    Continue For

                End If

            End If

        Next
    End Sub

    ''' <summary>
    ''' Custom order for the queue column only; other columns are left alone because Handled stays
    ''' False. Rows being sent get 0 and sort first in ascending order. Numeric queue values compare
    ''' as numbers, and anything else gets Integer.MaxValue and sorts last. For example, a sending
    ''' row and queues "2", "10" and "" sort as sending, 2, 10, blank, where text order would put
    ''' "10" before "2".
    ''' </summary>
    Private Sub pSortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)

        If e.Column.Index = COLS.UID Then
            ' Try to sort based on the numeric cell values.
            Dim iVal1, iVal2 As Integer
            If _frmUploadFileList.dgvShowInfo(COLS.STATUS, e.RowIndex1).Value.ToString.StartsWith(My.Resources.StringResources.Enviando) Then
                iVal1 = 0
            ElseIf IsNumeric(_frmUploadFileList.dgvShowInfo(e.Column.Index, e.RowIndex1).Value) Then
                iVal1 = CInt(_frmUploadFileList.dgvShowInfo(e.Column.Index, e.RowIndex1).Value)
            Else
                iVal1 = Integer.MaxValue
            End If

            If _frmUploadFileList.dgvShowInfo(COLS.STATUS, e.RowIndex2).Value.ToString.StartsWith(My.Resources.StringResources.Enviando) Then
                iVal2 = 0
            ElseIf IsNumeric(_frmUploadFileList.dgvShowInfo(e.Column.Index, e.RowIndex2).Value) Then
                iVal2 = CInt(_frmUploadFileList.dgvShowInfo(e.Column.Index, e.RowIndex2).Value)
            Else
                iVal2 = Integer.MaxValue
            End If

            ' Compare the numbers.
            If iVal1 > iVal2 Then
                e.SortResult = 1
            ElseIf iVal2 > iVal1 Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            e.Handled = True
        End If
    End Sub

    Private Sub hAbortAndClearAll(sender As Object, e As EventArgs)
        On Error Resume Next
        ' Nothing happens unless the user answers Yes.
        If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AbortarYQuitarTodosAviso, STR_APP_NAME, frmDiag.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then

            ' Local rows are removed here, because the controllers don't know about them.
            pClearNotValid()
            pClearNotSent()
            ' The fourth flag is set here. The menu entries in hDdbClearItemClick set the first
            ' three one at a time. No uid lists are passed.
            clsNEOcGUI.raiseAudioMsgClearFromQueue(Sys.SYSCTRL_TARGET.BOTH, False, False, False, True, New UInteger() {}, New Sys.SYSCTRL_TARGET() {})
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked item's Text, which must equal the resource strings used when the
    ''' items were added.
    ''' </summary>
    Private Sub hDdbClearItemClick(sender As Object, e As ToolStripItemClickedEventArgs)
        On Error Resume Next
        Select Case e.ClickedItem.Text

            Case My.Resources.StringResources.Seleccionados
                Dim aUIDs As UInteger() = New UInteger() {}
                Dim aTargets As Sys.SYSCTRL_TARGET() = New Sys.SYSCTRL_TARGET() {}
                ' Takes every selected row with a uid, whatever its status, and sends the uids and
                ' targets to the controllers to clear.
                For Each row As DataGridViewRow In _frmUploadFileList.dgvShowInfo.SelectedRows

                    If row.Cells(COLS.UID).Tag <> String.Empty Then
                        ReDim Preserve aUIDs(aUIDs.Length)
                        ReDim Preserve aTargets(aTargets.Length)
                        aUIDs(aUIDs.Length - 1) = row.Cells(COLS.UID).Tag
                        aTargets(aUIDs.Length - 1) = DirectCast(row.Cells(COLS.TARGET).Tag, Sys.SYSCTRL_TARGET)
                    End If
                Next

                ' Local selected rows are removed directly. Their empty uids were skipped in the
                ' loop above.
                pClearNotValid(True)
                pClearNotSent(True)
                clsNEOcGUI.raiseAudioMsgClearFromQueue(Sys.SYSCTRL_TARGET.BOTH, False, False, False, False, aUIDs, aTargets)
            Case My.Resources.StringResources.Completados
                ' Completados, Abortados and Fallidos each set a different one of the first three
                ' flags and send no uid lists.
                clsNEOcGUI.raiseAudioMsgClearFromQueue(Sys.SYSCTRL_TARGET.BOTH, False, False, True, False, New UInteger() {}, New Sys.SYSCTRL_TARGET() {})
            Case My.Resources.StringResources.Abortados
                clsNEOcGUI.raiseAudioMsgClearFromQueue(Sys.SYSCTRL_TARGET.BOTH, False, True, False, False, New UInteger() {}, New Sys.SYSCTRL_TARGET() {})
            Case My.Resources.StringResources.Fallidos
                clsNEOcGUI.raiseAudioMsgClearFromQueue(Sys.SYSCTRL_TARGET.BOTH, True, False, False, False, New UInteger() {}, New Sys.SYSCTRL_TARGET() {})
            ' Not-sent and not-valid rows exist only locally, so no controller call is made.
            Case My.Resources.StringResources.NoEnviados
                pClearNotSent()
            Case My.Resources.StringResources.NoValidos
                pClearNotValid()
        End Select
    End Sub

    Private Sub hDdbViewItemsClick(sender As Object, e As ToolStripItemClickedEventArgs)
        On Error Resume Next
        ' Takes the Tag, not the Text, as the filter, so the view label and the status prefix can
        ' differ.
        _viewFilter = e.ClickedItem.Tag
        pSetViewButtonText(e.ClickedItem.Text)

        ' Clears all check icons, then marks only the clicked item.
        For Each item As ToolStripItem In ddbView.DropDownItems
            item.Image = Nothing
        Next
        e.ClickedItem.Image = My.Resources.applyIcon

        pCheckViewFilter()
    End Sub

    ''' <summary>
    ''' Re-applies _viewFilter to every row, using the same prefix rule as pAddFileEntry. A selected
    ''' row that becomes hidden is deselected.
    ''' </summary>
    Private Sub pCheckViewFilter()
        On Error Resume Next
        For Each rowItem As DataGridViewRow In _frmUploadFileList.dgvShowInfo.Rows
            If _viewFilter = My.Resources.StringResources.Todos Then
                rowItem.Visible = True
            Else
                rowItem.Visible = rowItem.Cells(COLS.STATUS).Value.ToString.StartsWith(_viewFilter)
                If rowItem.Selected = True Then _
                    rowItem.Selected = rowItem.Visible
            End If
        Next
    End Sub

    Private Sub pSetViewButtonText(txt As String)
        On Error Resume Next
        If txt = String.Empty Then
            ddbView.Text = My.Resources.StringResources.Ver & My.Resources.StringResources.PuntosSuspensivos
        Else
            ddbView.Text = My.Resources.StringResources.Ver & " [" & txt & "]" & My.Resources.StringResources.PuntosSuspensivos
        End If
    End Sub

    ''' <summary>
    ''' Uploads the chosen files to the target stored in the clicked item's Tag.
    ''' </summary>
    Private Sub pDdbAddFilesClick(sender As Object, e As ToolStripItemClickedEventArgs)
        Dim target As Sys.SYSCTRL_TARGET = Sys.SYSCTRL_TARGET.MAIN_CONTROLLER
        ' The Object Tag is converted to the enum implicitly, so the initial MAIN_CONTROLLER value
        ' is always replaced.
        target = e.ClickedItem.Tag

        If ofd Is Nothing Then ofd = New OpenFileDialog()

        ofd.Filter = My.Resources.StringResources.ArchivosDeAudio & " (*.wav *.mp3)|*.wav;*.mp3"
        ofd.InitialDirectory = lastUserPath
        ' Starts with an empty name box, unlike hAddAudiofiles, which prefills a name.
        ofd.FileName = ""
        ofd.Multiselect = True

        ' Closes the menu before the modal dialog opens so it doesn't stay shown behind it.
        ddbAddFiles.DropDown.Hide()

        If ofd.ShowDialog = DialogResult.OK Then
            lastUserPath = Path.GetFullPath(Path.GetDirectoryName(ofd.FileName))
            clsNEOcGUI.raiseAudioMsgUploadList(ofd.FileNames, target)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every menu open. Items 1 (backup) and 2 (both) are shown only when
    ''' MasterBackupEnabled is set, and hidden when General.Sistema is Nothing.
    ''' </summary>
    Private Sub pDdbAddFilesUpdate(sender As Object, e As EventArgs)
        Try
            Dim ctrl As ToolStripDropDownItem = CType(sender, ToolStripDropDownItem)
            If General.Sistema Is Nothing Then
                ctrl.DropDownItems(1).Visible = False
                ctrl.DropDownItems(2).Visible = False
            Else
                ctrl.DropDownItems(1).Visible = General.Sistema.MasterBackupEnabled
                ctrl.DropDownItems(2).Visible = General.Sistema.MasterBackupEnabled
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class

' Builds a modal export window for one zone, identified by the IP passed to New, from a
' frmWindowTemplate that this class owns. New adds three toolbar buttons to the window's menu
' strip and a horizontal SplitContainer holding two clsFrmDatagridTemplate forms embedded as child
' controls. The upper grid lists devices with progress and result columns; the lower one lists
' per-parameter results. Column positions in both grids are addressed through the COLS_DEVICES and
' COLS_RESULTS enums, whose values must match the order in which the columns are added. pShow
' displays the window modally, and Dispose releases the buttons, grids, splitter and finally the
' window.
Imports NEOc.My.Resources

Public Class clsFormExportSystem
Implements IDisposable
    '------------------------------------------------------------------------------------------------------------------------
    ' Variables 3GEN 	
    '------------------------------------------------------------------------------------------------------------------------
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Embedded grid forms: _frmDevices fills the top split panel and _frmResults the bottom one.
    ''' </summary>
    Private _frmDevices As clsFrmDatagridTemplate = Nothing
    Private _frmResults As clsFrmDatagridTemplate = Nothing
    Private _frmWindow As frmWindowTemplate = Nothing
    Private _btnExportAll As ToolStripButton = Nothing
    Private _btnExportSelected As ToolStripButton = Nothing
    Private _btnCancelExport As ToolStripButton = Nothing

    Private _scContainer As New SplitContainer

    '------------------------------------------------------------------------------------------------------------------------
    ' Variables CUSTOM	
    '------------------------------------------------------------------------------------------------------------------------
    Private _exporting As Boolean = False
    ''' <summary>
    ''' Zone IP given to New. It appears in the window title and in the devices grid's top bar.
    ''' </summary>
    Private _ipMaster As String

#Region "ENUMERADORES PRIVADOS" 'Para acceder a las columnas indexadas de los datagridview quede claro por nombre y no levante la cabeza

    ''' <summary>
    ''' Values 0 to 5 equal both the index and the name (CStr of the index) of each column added to
    ''' _frmDevices.dgvShowInfo in New. Inserting or reordering a column there shifts every later
    ''' member.
    ''' </summary>
    Friend Enum COLS_DEVICES As Integer 'DataGridControl 0
        ID
        FLEXID
        DEVICE
        IP
        PROGRESS
        RESULT
    End Enum
    ''' <summary>
    ''' Same scheme for the three columns of _frmResults.dgvShowInfo: ID 0, ITEM 1, ERRORCODE 2.
    ''' </summary>
    Friend Enum COLS_RESULTS As Integer 'DataGridControl 1
        ID
        ITEM
        ERRORCODE
    End Enum

#End Region

#Region "Windows Form Designer generated code "

    '------------------------------------------------------------------------------------------------------------------------
    ' Constructor 3GEN	
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub New(ByVal ipMaster As String)

        MyBase.New()

        _ipMaster = ipMaster

        _frmWindow = New frmWindowTemplate
        ' Hides the minimize and maximize panels of the title bar. The window cannot be shrunk
        ' below 800 by 600.
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()

        _frmWindow.MinimumSize = New Point(800, 600)
        _frmWindow.lblWindowTitle.Text = STR_APP_NAME + " - " + StringResources.ExportarSistema + " : " + StringResources.Zona + " " + _ipMaster

        'ADD MENU ITEMS
        _btnExportAll = New ToolStripButton()
        With _btnExportAll
            .Image = My.Resources.loadIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = 20
            ' This button is right-aligned on the menu strip, while the other two align left.
            ' AutoSize is off so that Width 100 and Height 20 hold whatever the caption length.
            .Alignment = ToolStripItemAlignment.Right
            .Text = StringResources.ExportarTodo
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler _btnExportAll.Click, AddressOf pRaiseExportAll
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnExportAll)

        _btnExportSelected = New ToolStripButton()
        With _btnExportSelected
            .Image = My.Resources.loadIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = 20
            .Alignment = ToolStripItemAlignment.Left
            .Text = StringResources.ExportarSeleccionados
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler _btnExportSelected.Click, AddressOf pButtonExportSelected
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnExportSelected)

        _btnCancelExport = New ToolStripButton()
        With _btnCancelExport
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = 20
            .Alignment = ToolStripItemAlignment.Left
            .Text = StringResources.Eliminar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler _btnCancelExport.Click, AddressOf pButtonCancelExport
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnCancelExport)

        'SPLITTER CONTAINER
        _scContainer = New SplitContainer
        With _scContainer
            .Dock = DockStyle.Fill
            .Orientation = Orientation.Horizontal
            .SplitterWidth = 5
            .BackColor = Color.FromArgb(224, 224, 224)
        End With
        _frmWindow.pnlContent.Controls.Add(_scContainer)
        ' Set after the container is docked into pnlContent, so Height is taken after docking.
        ' Height / 2 is a Double, which VB rounds to even on assignment to the Integer property:
        ' 401 gives 200.5 and then 200.
        _scContainer.SplitterDistance = _scContainer.Height / 2
        ' Each panel is kept at least 100 px tall when the splitter is dragged.
        _scContainer.Panel1MinSize = 100
        _scContainer.Panel2MinSize = 100
        _scContainer.BorderStyle = BorderStyle.None

        'DEVICES 
        _frmDevices = New clsFrmDatagridTemplate
        With _frmDevices
            ' TopLevel must be False before a Form can be added to another control's Controls
            ' collection. Show is needed because a child form starts hidden.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .pnlTopBar.Height = 25
            .pnlTopBar.Show()
            .Show()

        End With
        _scContainer.Panel1.Controls.Add(_frmDevices)

        'RESULTS
        _frmResults = New clsFrmDatagridTemplate
        With _frmResults
            ' Same embedding as the devices grid, but its top bar is not resized or shown here.
            .TopLevel = False
            .Dock = DockStyle.Fill
            .Show()
        End With
        _scContainer.Panel2.Controls.Add(_frmResults)

        'DataGridControl config.
        With _frmDevices.dgvShowInfo
            ' Read-only, whole-row multi-selection. AllowUserToAddRows is off, so no blank new-row
            ' appears and the row count matches the data.
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = True
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True

            'Cargo las columnas según el Modelo InternalDevice
            .Columns.Add(CStr(0), StringResources.Id)
            .Columns.Item(0).MinimumWidth = 50
            .Columns.Item(0).FillWeight = 50
            .Columns.Item(0).SortMode = DataGridViewColumnSortMode.Automatic
            .Columns.Add(CStr(1), StringResources.FlexNet & " " & StringResources.Id)
            .Columns.Item(1).MinimumWidth = 150
            .Columns.Item(1).FillWeight = 150
            .Columns.Item(1).SortMode = DataGridViewColumnSortMode.Automatic
            .Columns.Add(CStr(2), StringResources.Dispositivo)
            .Columns.Item(2).MinimumWidth = 150
            .Columns.Item(2).FillWeight = 150
            .Columns.Item(2).SortMode = DataGridViewColumnSortMode.Automatic
            .Columns.Add(CStr(3), StringResources.DireccionIP)
            .Columns.Item(3).MinimumWidth = 100
            .Columns.Item(3).FillWeight = 100
            .Columns.Item(3).SortMode = DataGridViewColumnSortMode.Automatic
            .Columns.Add(CStr(4), StringResources.Progreso)
            .Columns.Item(4).MinimumWidth = 100
            .Columns.Item(4).FillWeight = 100
            .Columns.Item(4).SortMode = DataGridViewColumnSortMode.Automatic
            .Columns.Add(CStr(5), StringResources.Resultado)
            .Columns.Item(5).MinimumWidth = 100
            .Columns.Item(5).FillWeight = 100
            .Columns.Item(5).SortMode = DataGridViewColumnSortMode.Automatic

        End With

        'DataGridControl config.
        With _frmResults.dgvShowInfo
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = True
            .ClearSelection()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AllowUserToAddRows = False
            .ReadOnly = True

            'Cargo las columnas según el Modelo InternalDevice
            .Columns.Add(CStr(0), StringResources.Id)
            .Columns.Item(0).MinimumWidth = 50
            .Columns.Item(0).FillWeight = 50
            .Columns.Item(0).SortMode = DataGridViewColumnSortMode.Automatic
            .Columns.Add(CStr(1), StringResources.Parametro)
            .Columns.Item(1).MinimumWidth = 150
            .Columns.Item(1).FillWeight = 150
            .Columns.Item(1).SortMode = DataGridViewColumnSortMode.Automatic
            .Columns.Add(CStr(2), StringResources.Resultado)
            .Columns.Item(2).MinimumWidth = 150
            .Columns.Item(2).FillWeight = 150
            .Columns.Item(2).SortMode = DataGridViewColumnSortMode.Automatic

        End With

        'Set strings del control a las traducciones
        _frmDevices.lblTopBarTitle.Text = StringResources.ExportarSistema & ": " & _ipMaster
        _frmResults.lblTopBarTitle.Text = StringResources.Resultado & ": "

        'EVENTOS 
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose

    End Sub
    'Destrucción de clases heredadas //@Reemplazar: esto es para la eventual migracion a .NET
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub 'Dispose
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then

            If disposing Then

                ' Disposes the toolbar buttons, the embedded grids and the splitter, then closes
                ' the window before disposing it. _disposed then makes further calls do nothing.
                If _btnExportAll IsNot Nothing Then
                    _btnExportAll.Dispose()
                End If
                If _btnExportSelected IsNot Nothing Then
                    _btnExportSelected.Dispose()
                End If
                If _btnCancelExport IsNot Nothing Then
                    _btnCancelExport.Dispose()
                End If
                If _frmDevices IsNot Nothing Then
                    _frmDevices.Dispose()
                End If
                If _frmResults IsNot Nothing Then
                    _frmResults.Dispose()
                End If
                If _scContainer IsNot Nothing Then
                    _scContainer.Dispose()
                End If
                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        _disposed = True
    End Sub

#End Region

    Public Function fbEditorIsVisible()
        ' Reads the window's Visible flag, which is true while the dialog opened by pShow is on
        ' screen.
        Return _frmWindow.Visible
    End Function

#Region "PUBLIC FUNCTIONS"

    Public Sub pShow()
        ' Modal, with clsNEOcGUI.frmMain as owner; returns once the window is closed.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    ''' <summary>
    ''' Attached to the window's FormClosed in New. Relaxed delegate conversion lets it omit sender
    ''' and e.
    ''' </summary>
    Public Sub pWindowClose() ' handles formWindow.formClosed
    End Sub

#End Region

    ''' <summary>
    ''' Click handler attached to _btnExportAll in New.
    ''' </summary>
    Private Sub pRaiseExportAll()
    End Sub

    ''' <summary>
    ''' Click handler attached to _btnExportSelected in New.
    ''' </summary>
    Private Sub pButtonExportSelected()

    End Sub

    ''' <summary>
    ''' Click handler attached in New to _btnCancelExport, whose caption comes from the Eliminar
    ''' resource.
    ''' </summary>
    Private Sub pButtonCancelExport()

    End Sub

End Class

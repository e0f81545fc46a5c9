''' <summary>
''' Builds a modal window with two stacked grids: the upper one shows the message assigned to one VA
''' entry, and the lower one lists all PA messages to choose from. Picking a lower row with Add or a
''' double-click copies its id and a few cells into row 1 of the upper grid and keeps the id in
''' _newId; Remove clears them. pShowWindow must be called to fill both grids and open the window.
''' Refresh requests pass through to the lower list, and pDataRefreshed keeps or drops the pick.
''' Apply sends the pick to the main controller, and closing the window disposes everything.
''' </summary>
Public Class clsFormVaMsgEditor
    Implements IDisposable

    Public frmVaMsgList As clsFormZoneList = Nothing
    Public frmPaMsgsList As clsFormZoneList = Nothing

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Starts True so the first pDataRefreshed call is processed; pDataRefreshed clears it and
    ''' pNeedDataRefresh sets it again.
    ''' </summary>
    Private _needDataRefresh As Boolean = True
    Private _frmWindow As frmWindowTemplate = Nothing
    ''' <summary>
    ''' Set by pShowWindow; used in the titles, written into upper cell 0, and decides which raise
    ''' call Apply makes.
    ''' </summary>
    Private _VaId As String = String.Empty
    ''' <summary>
    ''' Id of the currently picked message; empty means nothing is picked. Only pAddMsg sets it and
    ''' only pRemoveMsg clears it.
    ''' </summary>
    Private _newId as string = string.Empty


    Private btnAdd As ToolStripButton
    Private btnRemove As ToolStripButton
    Private btnApply As ToolStripButton

    Private scVaMsgs As SplitContainer

    Public Sub New()

        _frmWindow = New frmWindowTemplate()
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Size(New Point(800, 600))
        _frmWindow.lblWindowTitle.Text = mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.MensajesVA

        scVaMsgs = New SplitContainer()
        With scVaMsgs
            .Dock = DockStyle.Fill
            .Orientation = Orientation.Horizontal
            .SplitterWidth = 5
            .BackColor = Color.FromArgb(224, 224, 224)
            _frmWindow.pnlContent.Controls.Add(scVaMsgs)
            .SplitterDistance = scVaMsgs.Height / 2
            .Panel1MinSize = 100
            ' The top pane ends at 150 pixels, and each pane keeps at least 100 pixels.
            .SplitterDistance = 150
            .Panel2MinSize = 100
            .BorderStyle = BorderStyle.None
        End With

        'Cabecera con el mensaje asignado
        frmVaMsgList = New clsFormZoneList()
        With frmVaMsgList.frmZoneListDatagrid
            ' A form must have TopLevel False before it can be added to a control's Controls
            ' collection, so both list forms can be hosted inside the splitter panels.
            .TopLevel = False
            .dgvShowInfo.ReadOnly = True
            scVaMsgs.Panel1.Controls.add(frmVaMsgList.frmZoneListDatagrid)
            .Dock = DockStyle.Fill
        End With

        'lista con todos los mensajes
        frmPaMsgsList = New clsFormZoneList()
        With frmPaMsgsList.frmZoneListDatagrid
            .TopLevel = False
            .dgvShowInfo.ReadOnly = True
            scVaMsgs.Panel2.Controls.add(frmPaMsgsList.frmZoneListDatagrid)
            .Dock = DockStyle.Fill
        End With

        With frmPaMsgsList.frmZoneListDatagrid
            ' Widens columns 3, 5, 6 and 7 of the lower list to 125 pixels.
            .dgvShowInfo.Columns(3).Width = 125
            .dgvShowInfo.Columns(5).Width = 125
            .dgvShowInfo.Columns(6).Width = 125
            .dgvShowInfo.Columns(7).Width = 125
        End With

        btnAdd = New ToolStripButton
        With btnAdd
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 125
            .Height = 20
            .Text = My.Resources.StringResources.Añadir
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler btnAdd.Click, AddressOf pAddMsg

        btnRemove = New ToolStripButton
        With btnRemove
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = 20
            .Text = My.Resources.StringResources.Eliminar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler btnRemove.Click, AddressOf pRemoveMsg

        btnApply = New ToolStripButton
        With btnApply
            .Image = My.Resources.applyIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = 20
            ' Right alignment places Apply at the far end of the menu strip, away from Add and
            ' Remove.
            .Alignment = ToolStripItemAlignment.Right
            .Text = My.Resources.StringResources.Aplicar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler btnApply.Click, AddressOf pRaiseSetAsVaMsg

        _frmWindow.mnuPrincipalWindow.Items.Add(btnAdd)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnRemove)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnApply)
        _frmWindow.mnuPrincipalWindow.Renderer = New CustomMenuStripRenderer(New clsDefaultColorScheme())

        'doble click en la pantalla de todos los mensajes también hace añadir
        AddHandler frmPaMsgsList.frmZoneListDatagrid.dgvShowInfo.DoubleClick, AddressOf pAddMsg

        ' Closing the window by any means disposes this editor, so an instance serves one showing
        ' only.
        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose

    End Sub

#Region "IDisposable Support"

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not Me._disposed Then

            If disposing Then

                ' Child list forms and toolbar buttons are released before the host window is
                ' closed and disposed.
                If frmVaMsgList IsNot Nothing Then frmVaMsgList.Dispose
                If frmPaMsgsList IsNot Nothing Then frmPaMsgsList.Dispose
                If btnAdd IsNot Nothing Then btnAdd.Dispose
                If btnRemove IsNot Nothing Then btnRemove.Dispose
                If btnApply IsNot Nothing Then btnApply.Dispose

                If scVaMsgs IsNot Nothing Then scVaMsgs.Dispose

                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close
                    _frmWindow.Dispose
                End If

            End If

        End If
        _disposed = True

    End Sub

#End Region

    Public Sub pWindowClose()

        Me.Dispose()

    End Sub


    ''' <summary>
    ''' No return type is declared, so the window's Visible flag comes back as Object.
    ''' </summary>
    Public Function fbEditorIsVisible()

        Return _frmWindow.Visible()

    End Function

    ''' <summary>
    ''' The call resets both grids to Message items and puts a single entry for the VA id (with
    ''' name, desc and size) in the upper grid. It marks the lower list as stale, then blocks in
    ''' ShowDialog, owned by the main form, until the window closes.
    ''' </summary>
    Public Sub pShowWindow(id As String, name As String, desc As String, size As String)

        _VaId = id
        _frmWindow.lblWindowTitle.Text = mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.MensajesVA + " - " + _VaId

        frmVaMsgList.pShowList(String.Empty, False, False, clsFormZoneList.ItemTypeToShow.Message)
        ' The arguments are positional, so their order must match pAddZoneListEntry. pAddMsg and
        ' pRemoveMsg later edit row index 1 of this grid.
        frmVaMsgList.pAddZoneListEntry(id, "", name, desc, "", False, "", "", "", "", "", False, "", False, False, "", False, False, False, False, "", "", size, "", False, False, "", "", "", "", False, False, False, False, False, False)
        frmVaMsgList.frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.MensajesVA + " - " + _VaId

        frmPaMsgsList.pShowList(String.Empty, False, False, clsFormZoneList.ItemTypeToShow.Message)
        frmPaMsgsList.frmZoneListDatagrid.lblTopBarTitle.Text = My.Resources.StringResources.MensajesPA

        frmPaMsgsList.pNeedDataRefresh()

        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)

    End Sub

    ''' <summary>
    ''' Marks this editor and the lower list as stale. The caller then checks fbNeedDataRefresh and
    ''' answers with pDataRefreshed.
    ''' </summary>
    Public Sub pNeedDataRefresh()

        _needDataRefresh = True
        frmPaMsgsList.pNeedDataRefresh()

    End Sub

    Public Function fbNeedDataRefresh() As Boolean

        Return _needDataRefresh

    End Function

    ''' <summary>
    ''' Runs once per refresh request. It passes the ids to the lower list and then checks any
    ''' picked message against idCol. The id goes through CInt first, so "007" is looked up as "7".
    ''' pAddMsg copies the lower grid's current selection, not _newId, so without exactly one
    ''' selected row the old pick stays as it is.
    ''' </summary>
    Public Sub pDataRefreshed(idCol As Collection)

        If _needDataRefresh Then

            _needDataRefresh = False
            frmPaMsgsList.pDataRefreshed(idCol)

            If _newId <> String.Empty Then
                ' Si hemos seleccionado algo...
                If idCol IsNot Nothing Then
                    If idCol.Count > 0 Then
                        ' ...y el mensaje sigue en la lista...
                        If idCol.Contains(CInt(_newId).ToString()) Then
                            ' ...lo volvemos a añadir...
                            pAddMsg()
                        Else
                            ' ...o lo quitamos
                            pRemoveMsg()
                        End If
                    Else
                        ' An empty id collection means the picked message is gone, so the
                        ' assignment is cleared.
                        pRemoveMsg()
                    End If
                Else
                    pRemoveMsg()
                End If
            End If

        End If

    End Sub

    Private Sub pRaiseSetAsVaMsg()

        ' Only "ALERT" and "EVAC" raise anything; any other _VaId makes Apply do nothing. _newId
        ' is sent as it stands, even when empty.
        Select Case _VaId
            Case "ALERT"
                clsNEOcGUI.raiseAudioMsgSetAsALERT(Sys.SYSCTRL_TARGET.MAIN_CONTROLLER, _newId)
            Case "EVAC"
                clsNEOcGUI.raiseAudioMsgSetAsEVAC(Sys.SYSCTRL_TARGET.MAIN_CONTROLLER, _newId)
        End Select

    End Sub

    Private Sub pAddMsg()
        If (frmPaMsgsList.frmZoneListDatagrid.dgvShowInfo.SelectedRows.Count = 1) Then

            Dim vRow As DataGridViewRow = frmPaMsgsList.frmZoneListDatagrid.dgvShowInfo.SelectedRows(0)
            ' Cell 0 of the lower row holds the message id, which is stored in _newId as a String.
            _newId = vRow.Cells(0).Value
            ' Row 1 of the upper grid gets the VA id in column 0, and cells 4, 5 and 28 are copied
            ' from the picked row.
            frmVaMsgList.frmZoneListDatagrid.dgvShowInfo.Rows(1).Cells(0).Value = _VaId
            frmVaMsgList.frmZoneListDatagrid.dgvShowInfo.Rows(1).Cells(4).Value = vRow.Cells(4).Value
            frmVaMsgList.frmZoneListDatagrid.dgvShowInfo.Rows(1).Cells(5).Value = vRow.Cells(5).Value
            frmVaMsgList.frmZoneListDatagrid.dgvShowInfo.Rows(1).Cells(28).Value = vRow.Cells(28).Value

        End If
    End Sub

    Private Sub pRemoveMsg()

        ' Clears the same four cells that pAddMsg fills, so the upper grid shows no assigned
        ' message.
        _newId = String.Empty
        frmVaMsgList.frmZoneListDatagrid.dgvShowInfo.Rows(1).Cells(0).Value = Nothing
        frmVaMsgList.frmZoneListDatagrid.dgvShowInfo.Rows(1).Cells(4).Value = Nothing
        frmVaMsgList.frmZoneListDatagrid.dgvShowInfo.Rows(1).Cells(5).Value = Nothing
        frmVaMsgList.frmZoneListDatagrid.dgvShowInfo.Rows(1).Cells(28).Value = Nothing

    End Sub

End Class

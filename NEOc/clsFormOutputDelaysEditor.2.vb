''' <summary>
''' Builds and shows a fixed-size modal window for editing four output delay values of one device.
''' The constructor wraps a frmOutputDelaysEditor inside a frmWindowTemplate frame, adds an apply
''' button to the frame's menu strip, and fills the editor's labels and spinners from the first four
''' entries of the parallel ids and delays arrays. pShow opens the frame modally, and each apply
''' click sends the current spinner values with the stored device key through
''' clsNEOcGUI.raiseSetOutputDelays. pWindowClose and Dispose close the frame and free the button
''' and frame.
''' </summary>
Public Class clsFormOutputDelaysEditor
    Implements IDisposable

    Private _disposed As Boolean = False
    Private _frmWindow As frmWindowTemplate = Nothing
    Private WithEvents _frmOutputDelaysEditor As frmOutputDelaysEditor = Nothing
    Private _btnApply As ToolStripButton = Nothing
    ''' <summary>
    ''' Device key captured in the constructor and sent back unchanged with every apply.
    ''' </summary>
    Private _devKey As String = String.Empty


    Public Sub New(ByVal devKey As String, ByVal ids As String(), ByVal names As String(), ByVal delays As Byte(), devModel As String, devIP As String)
        _devKey = devKey

        _frmWindow = New frmWindowTemplate

        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        ' The content area matches the editor form's size: the frame gets the editor's width, and
        ' the editor's height plus the frame's top bar and menu strip heights. Equal minimum and
        ' maximum sizes stop the user from resizing it.
        _frmWindow.Size = New Size(New Point(frmOutputDelaysEditor.Width, frmOutputDelaysEditor.Height + _frmWindow.pnlTopBar.Height + _frmWindow.mnuPrincipalWindow.Height))
        _frmWindow.MinimumSize = _frmWindow.Size
        _frmWindow.MaximumSize = _frmWindow.Size

        _frmWindow.pnlBottomBar.Hide()


        _frmWindow.lblWindowTitle.Text = STR_APP_NAME


        _btnApply = Nothing
        _btnApply = New ToolStripButton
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
            AddHandler _btnApply.Click, AddressOf pRaiseOutputDelaysApply
        End With
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)

        _frmOutputDelaysEditor = New frmOutputDelaysEditor

        _frmOutputDelaysEditor.lblOutputDelays.Text = My.Resources.StringResources.SalidaRetardosEditar

        ' If ids or delays hold fewer than four entries, or a delay lies outside a spinner's
        ' range, the exception is swallowed, the remaining fields keep their designer values and
        ' apply is disabled.
        Try

            Dim equipmentid As String = String.Empty
            Try
                ' If the equipment lookup or the cast to NEOExtension fails, the id stays empty
                ' and the label reads like "Model () - IP".
                equipmentid = CType(Sistema.getEquipment(devKey), NEOExtension).FlexnetId.ToString()
            Catch ex As Exception
                equipmentid = String.Empty
            End Try

            _frmOutputDelaysEditor.lblDevice.Text = devModel & " (" & equipmentid & ") - " & devIP

            ' Each label joins a localized output word with its id, so ids(0) = "3" gives a label
            ' ending in " #3".
            _frmOutputDelaysEditor.lblOutputDelay1.Text = My.Resources.StringResources.Salida & " #" & ids(0)
            _frmOutputDelaysEditor.lblOutputDelay2.Text = My.Resources.StringResources.Salida & " #" & ids(1)
            _frmOutputDelaysEditor.lblOutputDelay3.Text = My.Resources.StringResources.Salida & " #" & ids(2)
            _frmOutputDelaysEditor.lblOutputDelay4.Text = My.Resources.StringResources.Salida & " #" & ids(3)

            _frmOutputDelaysEditor.nudDelay1.Value = delays(0)
            _frmOutputDelaysEditor.nudDelay2.Value = delays(1)
            _frmOutputDelaysEditor.nudDelay3.Value = delays(2)
            _frmOutputDelaysEditor.nudDelay4.Value = delays(3)

            _frmOutputDelaysEditor.fCheckValues()

        Catch ex As Exception
            _btnApply.Enabled = False

        End Try

        ' A form must stop being top-level before it can be added to another control's Controls
        ' collection, or WinForms throws an ArgumentException.
        _frmOutputDelaysEditor.TopLevel = False

        _frmWindow.pnlContent.Margin = New Padding(0)
        _frmWindow.pnlContent.Padding = New Padding(0)
        _frmWindow.pnlContent.Controls.Add(_frmOutputDelaysEditor)

        With _frmOutputDelaysEditor
            .Dock = DockStyle.Fill
            .Enabled = True
            .Visible = True
        End With

    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The _disposed flag makes repeated calls do nothing. The editor form is a child control of
    ''' the frame's content panel, so disposing the frame also disposes the editor.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                If Not _btnApply Is Nothing Then
                    _btnApply.Dispose()
                End If
                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        _disposed = True
    End Sub

    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible
    End Function

    ''' <summary>
    ''' Blocks the caller until the frame closes, with the main form as its owner.
    ''' </summary>
    Public Sub pShow()
        Me._frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    ''' <summary>
    ''' Closing goes through Dispose, so the instance cannot be shown again afterwards.
    ''' </summary>
    Public Sub pWindowClose()
        Dispose()
    End Sub

    ''' <summary>
    ''' Spinner values are converted to strings and sent in output order 1 to 4, and the window
    ''' stays open after applying.
    ''' </summary>
    Private Sub pRaiseOutputDelaysApply()
        clsNEOcGUI.raiseSetOutputDelays(
            _devKey,
            New String() {
                _frmOutputDelaysEditor.nudDelay1.Value,
                _frmOutputDelaysEditor.nudDelay2.Value,
                _frmOutputDelaysEditor.nudDelay3.Value,
                _frmOutputDelaysEditor.nudDelay4.Value
            }
        )
    End Sub
End Class

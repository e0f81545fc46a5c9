''' <summary>
''' Editor window for one action of the events page, opened by clsFormActionList.pOpenActionEditor.
''' The upper bar holds the action's value (level, state, message, command or route source); the list
''' below, for the types that act on items, holds the zones, sources, GPIOs, overrides or actions to
''' tick. Apply hands the result to raiseEditActionApply, with args in the order that
''' hGui_EventsEditActionApply reads them.
''' </summary>
Public Class clsActionEditor : Implements IDisposable

    Private _disposed As Boolean = False
    Private _frmWindow As frmWindowTemplate = Nothing
    Private _btnApply As ToolStripButton = Nothing
    Private _pnlValues As FlowLayoutPanel = Nothing
    Private _clbItems As CheckedListBox = Nothing
    Private _nudValue As NumericUpDown = Nothing
    Private _chkValue As CheckBox = Nothing
    Private _cbxValue As ComboBox = Nothing
    Private _cbxSlot As ComboBox = Nothing
    Private _tbxIp As TextBox = Nothing
    Private _tbxPort As TextBox = Nothing
    Private _tbxText As TextBox = Nothing

    ''' <summary>
    ''' Ids of the rows of _clbItems, in row order.
    ''' </summary>
    Private _itemIds As New List(Of UShort)
    ''' <summary>
    ''' Message ids ("EM", "AL", "03"...) of the rows of the message combo, in row order.
    ''' </summary>
    Private _msgIds As New List(Of String)

    Private _id As Byte = 0
    Private _type As String = String.Empty
    Private _subtype As String = String.Empty
    ''' <summary>
    ''' The action being edited, read late-bound. It goes back unchanged on Apply, because the
    ''' apply handler takes the name and description from it.
    ''' </summary>
    Private _action As Object = Nothing

    Public Sub New(id As Byte, type As String, subtype As String, action As Object, args As Object())
        _id = id
        _type = type
        _subtype = subtype
        _action = action

        _frmWindow = New frmWindowTemplate
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Size(600, 450)
        _frmWindow.Size = _frmWindow.MinimumSize
        _frmWindow.lblWindowTitle.Text = STR_APP_NAME & " - " & My.Resources.StringResources.EditorAcciones & " : " & type
        If subtype <> String.Empty Then _frmWindow.lblWindowTitle.Text &= " (" & subtype & ")"
        ' Id 0 is the add row of the action list.
        If id = 0 Then
            _frmWindow.lblWindowTitle.Text &= " - " & My.Resources.StringResources.NuevaAccion
        Else
            _frmWindow.lblWindowTitle.Text &= " - " & My.Resources.StringResources.Accion & " " & id.ToString("00")
        End If

        _btnApply = New ToolStripButton With {
                                             .Image = My.Resources.applyIcon,
                                             .ImageAlign = ContentAlignment.MiddleLeft,
                                             .AutoSize = True,
                                             .Height = 20,
                                             .Alignment = ToolStripItemAlignment.Right,
                                             .Text = My.Resources.StringResources.Aplicar,
                                             .Margin = New Padding(0, 0, 5, 0),
                                             .BackColor = Color.Transparent
                                         }
        AddHandler _btnApply.Click, AddressOf pRaiseEditActionApply
        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)

        _pnlValues = New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(10),
                                               .BackColor = Color.White, .Font = CustomFont.GetInstance(9, FontStyle.Regular)}
        _clbItems = New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .IntegralHeight = False,
                                             .BorderStyle = BorderStyle.None, .Font = CustomFont.GetInstance(9, FontStyle.Regular)}
        ' The list is added first, so the top bar docks first and the list fills what is left.
        _frmWindow.pnlContent.Controls.Add(_clbItems)
        _frmWindow.pnlContent.Controls.Add(_pnlValues)

        Dim minGain As Integer = -100
        Dim maxGain As Integer = 10
        Select Case type
            Case My.Resources.StringResources.NivelDeVolumen, My.Resources.StringResources.CambioDeVolumen, My.Resources.StringResources.Mute
                ' args: {zones} for the zone subtype, {sources, sources_cn} otherwise.
                If subtype = My.Resources.StringResources.Zona Then
                    pAddItems(args(0))
                    clsNEOcGUI.raiseRequestMinMaxGain(clsFormZoneList.ItemTypeToShow.Zone, minGain, maxGain)
                Else
                    pAddItems(args(0))
                    pAddItems(args(1), True)
                    clsNEOcGUI.raiseRequestMinMaxGain(clsFormZoneList.ItemTypeToShow.AudioSource, minGain, maxGain)
                End If
                If type = My.Resources.StringResources.NivelDeVolumen Then
                    _nudValue = foAddNumeric(My.Resources.StringResources.VolumenAbsoluto, minGain, maxGain)
                ElseIf type = My.Resources.StringResources.CambioDeVolumen Then
                    ' A change may move a level from one end of the range to the other.
                    _nudValue = foAddNumeric(My.Resources.StringResources.VolumenRelativo, minGain - maxGain, maxGain - minGain)
                Else
                    _chkValue = foAddCheck(My.Resources.StringResources.Mute)
                End If

            Case My.Resources.StringResources.AccionEVACzonal, My.Resources.StringResources.AccionALERTzonal, My.Resources.StringResources.AccionEMGzonal
                ' args: {zones}
                _chkValue = foAddCheck(My.Resources.StringResources.Activar)
                pAddItems(args(0))

            Case My.Resources.StringResources.AccionErrorExterno
                ' No list comes with this type: the fault numbers are typed, separated by commas.
                _chkValue = foAddCheck(My.Resources.StringResources.Activar)
                _tbxText = foAddText(My.Resources.StringResources.Fallo, 200)
                _clbItems.Hide()

            Case My.Resources.StringResources.GPIO, My.Resources.StringResources.Override
                ' args: {stGPIO_INFO()} or {stOVERRIDE_INFO()}
                _chkValue = foAddCheck(My.Resources.StringResources.Activar)
                If args IsNot Nothing Then
                    For Each item As Object In args(0)
                        _itemIds.Add(CUShort(item.id))
                        If type = My.Resources.StringResources.GPIO Then
                            _clbItems.Items.Add(item.label & " - " & item.device & " - " & item.direction & " " & item.usedBy)
                        Else
                            _clbItems.Items.Add(item.label & " - " & item.device & " - " & item.zone & " " & item.usedBy)
                        End If
                    Next
                End If

            Case My.Resources.StringResources.Mensaje
                ' args: {sT_AUDIO_RECORD()}, Nothing offline when the unit has sent none.
                _cbxValue = foAddCombo(My.Resources.StringResources.Mensaje, 200)
                If args IsNot Nothing AndAlso args(0) IsNot Nothing Then
                    For Each rec As Object In args(0)
                        _msgIds.Add(CStr(rec.id))
                        _cbxValue.Items.Add(rec.id & " - " & rec.name)
                    Next
                End If
                _nudValue = foAddNumeric(My.Resources.StringResources.Repeticiones, 1, 255)
                _chkValue = foAddCheck(My.Resources.StringResources.ModoBucle)
                AddHandler _chkValue.CheckedChanged, AddressOf pLoopModeChange
                _cbxSlot = foAddCombo(My.Resources.StringResources.Reproductor, 50)
                _cbxSlot.Items.AddRange({"1", "2"})
                _cbxSlot.SelectedIndex = 0
                _clbItems.Hide()

            Case My.Resources.StringResources.Rutar
                ' args: {Dictionary(Of Byte, String) of sources, zones}. The source goes back as
                ' "id:name", or Ninguna to remove the route.
                _cbxValue = foAddCombo(My.Resources.StringResources.Fuente, 200)
                _cbxValue.Items.Add(My.Resources.StringResources.Ninguna)
                For Each src As KeyValuePair(Of Byte, String) In CType(args(0), Dictionary(Of Byte, String))
                    _cbxValue.Items.Add(src.Key.ToString & ":" & src.Value)
                Next
                _cbxValue.SelectedIndex = 0
                pAddItems(args(1))

            Case My.Resources.StringResources.EjecutarAcciones
                ' args: {types(), subtypes(), arguments(), sT_ACTION()} in parallel, or Nothing
                ' when no action is installed.
                If args IsNot Nothing Then
                    For i As Integer = 0 To args(3).Length - 1
                        _itemIds.Add(CUShort(args(3)(i).id))
                        _clbItems.Items.Add(CUShort(args(3)(i).id).ToString("00") & " - " & args(3)(i).name & " - " &
                                            args(0)(i) & " " & args(1)(i) & " " & args(2)(i))
                    Next
                End If

            Case My.Resources.StringResources.Comando
                _cbxValue = foAddCombo(My.Resources.StringResources.Formato, 100)
                If COMBO_OPS_COMMAND_FORMAT IsNot Nothing Then _cbxValue.Items.AddRange(COMBO_OPS_COMMAND_FORMAT)
                If subtype = My.Resources.StringResources.UDP Then
                    _tbxIp = foAddText(My.Resources.StringResources.DireccionIP, 120)
                    _tbxPort = foAddText(My.Resources.StringResources.Puerto, 60)
                End If
                ' 128 hex characters encode the same 64 bytes as 64 plain characters.
                _tbxText = foAddText(My.Resources.StringResources.Comando, 400)
                _tbxText.MaxLength = 128
                _clbItems.Hide()
        End Select

        pLoadValues()

        AddHandler _frmWindow.FormClosed, AddressOf pWindowClose
    End Sub

    ''' <summary>
    ''' Adds one list row per element (id and name). With onlyVisible, elements marked hidden are
    ''' left out, as the CobraNet/AES67 sources are elsewhere.
    ''' </summary>
    Private Sub pAddItems(items As Object, Optional onlyVisible As Boolean = False)
        If items Is Nothing Then Exit Sub
        For Each item As Object In items
            If onlyVisible AndAlso item.hidden Then Continue For
            _itemIds.Add(CUShort(item.id))
            _clbItems.Items.Add(CUShort(item.id).ToString("0000") & " - " & item.name)
        Next
    End Sub

    Private Function foAddLabel(text As String) As Label
        Dim lbl As New Label With {.Text = text, .AutoSize = True, .Margin = New Padding(10, 6, 3, 3)}
        _pnlValues.Controls.Add(lbl)
        Return lbl
    End Function

    Private Function foAddNumeric(text As String, min As Integer, max As Integer) As NumericUpDown
        foAddLabel(text)
        Dim nud As New clsNumericUpDown With {.Minimum = min, .Maximum = max, .Width = 70}
        _pnlValues.Controls.Add(nud)
        Return nud
    End Function

    Private Function foAddCheck(text As String) As CheckBox
        Dim chk As New CheckBox With {.Text = text, .AutoSize = True, .Margin = New Padding(10, 5, 3, 3)}
        _pnlValues.Controls.Add(chk)
        Return chk
    End Function

    Private Function foAddCombo(text As String, width As Integer) As ComboBox
        foAddLabel(text)
        Dim cbx As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = width}
        _pnlValues.Controls.Add(cbx)
        Return cbx
    End Function

    Private Function foAddText(text As String, width As Integer) As TextBox
        foAddLabel(text)
        Dim tbx As New TextBox With {.Width = width}
        _pnlValues.Controls.Add(tbx)
        Return tbx
    End Function

    ''' <summary>
    ''' Shows the current values of the action. A new action has most members unset (Nothing), and
    ''' each line that cannot be read is skipped, leaving the control at its default.
    ''' </summary>
    Private Sub pLoadValues()
        On Error Resume Next

        Select Case _type
            Case My.Resources.StringResources.NivelDeVolumen, My.Resources.StringResources.CambioDeVolumen, My.Resources.StringResources.Mute
                If _type = My.Resources.StringResources.NivelDeVolumen Then _nudValue.Value = _action.vol
                If _type = My.Resources.StringResources.CambioDeVolumen Then _nudValue.Value = _action.vol_incr
                If _type = My.Resources.StringResources.Mute Then _chkValue.Checked = _action.mute
                If _subtype = My.Resources.StringResources.Zona Then
                    pCheckIds(_action.zones)
                Else
                    pCheckIds(_action.sources)
                End If
            Case My.Resources.StringResources.AccionEVACzonal, My.Resources.StringResources.AccionALERTzonal, My.Resources.StringResources.AccionEMGzonal
                _chkValue.Checked = _action.enable
                pCheckIds(_action.zones)
            Case My.Resources.StringResources.AccionErrorExterno
                _chkValue.Checked = _action.enable
                _tbxText.Text = String.Join(", ", _action.errors)
            Case My.Resources.StringResources.GPIO
                _chkValue.Checked = _action.value
                pCheckIds(_action.gpio)
            Case My.Resources.StringResources.Override
                _chkValue.Checked = _action.value
                pCheckIds(_action.override)
            Case My.Resources.StringResources.Mensaje
                _cbxValue.SelectedIndex = _msgIds.IndexOf(CStr(_action.msgId))
                _nudValue.Value = _action.repetitions
                _chkValue.Checked = _action.loopMode
                _cbxSlot.SelectedIndex = CInt(_action.playerSlot) - 1
            Case My.Resources.StringResources.Rutar
                For i As Integer = 1 To _cbxValue.Items.Count - 1
                    If CStr(_cbxValue.Items(i)).StartsWith(CStr(_action.source) & ":") Then _cbxValue.SelectedIndex = i
                Next
                pCheckIds(_action.zones)
            Case My.Resources.StringResources.EjecutarAcciones
                pCheckIds(_action.actions)
            Case My.Resources.StringResources.Comando
                If _action.is_text_cmd Then
                    _tbxText.Text = _action.cmd_text
                    ' The first format that is not HEX is the text one.
                    For i As Integer = 0 To _cbxValue.Items.Count - 1
                        If CStr(_cbxValue.Items(i)) <> My.Resources.StringResources.HEX Then _cbxValue.SelectedIndex = i : Exit For
                    Next
                Else
                    _cbxValue.SelectedItem = My.Resources.StringResources.HEX
                    _tbxText.Text = BitConverter.ToString(_action.cmd_bin).Replace("-", " ")
                End If
                _tbxIp.Text = _action.ip
                _tbxPort.Text = _action.port.ToString
        End Select
    End Sub

    Private Sub pCheckIds(ids As Object)
        If ids Is Nothing Then Exit Sub
        For Each v As Object In ids
            Dim idx As Integer = _itemIds.IndexOf(CUShort(v))
            If idx >= 0 Then _clbItems.SetItemChecked(idx, True)
        Next
    End Sub

    Private Function fusCheckedIds() As UShort()
        Dim ids As New List(Of UShort)
        For Each idx As Integer In _clbItems.CheckedIndices
            ids.Add(_itemIds(idx))
        Next
        Return ids.ToArray
    End Function

    Private Sub pLoopModeChange()
        ' In loop mode the repeat count is not used.
        _nudValue.Enabled = Not _chkValue.Checked
    End Sub

    Private Sub pRaiseEditActionApply()
        Dim args As Object() = Nothing

        Select Case _type
            Case My.Resources.StringResources.NivelDeVolumen, My.Resources.StringResources.CambioDeVolumen,
                 My.Resources.StringResources.Mute,
                 My.Resources.StringResources.AccionEVACzonal, My.Resources.StringResources.AccionALERTzonal, My.Resources.StringResources.AccionEMGzonal,
                 My.Resources.StringResources.GPIO, My.Resources.StringResources.Override,
                 My.Resources.StringResources.Rutar, My.Resources.StringResources.EjecutarAcciones
                Dim ids As UShort() = fusCheckedIds()
                If ids.Length = 0 Then
                    foShowOkDialog(My.Resources.StringResources.ErrorNoHaSeleccionadoNingunElemento, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If
                If _nudValue IsNot Nothing Then
                    args = {CShort(_nudValue.Value), ids}
                ElseIf _chkValue IsNot Nothing Then
                    args = {_chkValue.Checked, ids}
                ElseIf _cbxValue IsNot Nothing Then
                    args = {_cbxValue.Text, ids}
                Else
                    args = {ids}
                End If

            Case My.Resources.StringResources.AccionErrorExterno
                Dim faults As New List(Of UShort)
                For Each s As String In _tbxText.Text.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim n As UShort
                    If Not UShort.TryParse(s.Trim, n) Then
                        foShowOkDialog(My.Resources.StringResources.ErrorParametros, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If
                    faults.Add(n)
                Next
                args = {_chkValue.Checked, faults.ToArray}

            Case My.Resources.StringResources.Mensaje
                If _cbxValue.SelectedIndex < 0 Then
                    foShowOkDialog(My.Resources.StringResources.ErrorMensajeVaNoSelec, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If
                ' {repetitions, loop mode, message id, player slot}
                args = {_nudValue.Value, _chkValue.Checked, _msgIds(_cbxValue.SelectedIndex), CByte(_cbxSlot.SelectedIndex + 1)}

            Case My.Resources.StringResources.Comando
                If _tbxText.Text = String.Empty Then
                    foShowOkDialog(My.Resources.StringResources.ErrorAccionComandoVacio, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If
                If _cbxValue.Text = My.Resources.StringResources.HEX AndAlso Not clsNEOcGUI.fbIsValidHEX(_tbxText.Text) Then
                    foShowOkDialog(My.Resources.StringResources.ErrorExpresionNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If
                ' {format, IP, port, command}; IP and port are read for UDP only.
                If _tbxIp IsNot Nothing Then
                    Dim port As UShort
                    If Not UShort.TryParse(_tbxPort.Text, port) Then
                        foShowOkDialog(My.Resources.StringResources.ErrorParametros, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If
                    args = {_cbxValue.Text, _tbxIp.Text, port, _tbxText.Text}
                Else
                    args = {_cbxValue.Text, String.Empty, 0, _tbxText.Text}
                End If
        End Select

        clsNEOcGUI.raiseEditActionApply(_id.ToString, _type, _subtype, _action, args)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            ' Set first: closing the window below raises FormClosed, which calls back here.
            _disposed = True
            If disposing Then
                If _btnApply IsNot Nothing Then _btnApply.Dispose()
                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    ' Disposing the window disposes the controls placed in it.
                    _frmWindow.Dispose()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the window's Visible value as a boxed Boolean.
    ''' </summary>
    Public Function fbEditorIsVisible() As Object
        Return _frmWindow.Visible
    End Function

    Public Sub pShow()
        ' Modal: returns when the window closes, and FormClosed then disposes this object.
        _frmWindow.ShowDialog(frmMain)
    End Sub

    ''' <summary>
    ''' Closes the window, as the apply handler does once the action is stored. Does nothing once
    ''' the editor is disposed.
    ''' </summary>
    Public Sub hWindowClose()
        If Not _disposed Then _frmWindow.Close()
    End Sub

    Private Sub pWindowClose()
        Dispose()
    End Sub

End Class

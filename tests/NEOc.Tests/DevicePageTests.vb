Imports NEOc
Imports MELDAREL.Device
Imports Txt = NEOc.My.Resources.StringResources

''' <summary>Project of the device page tests (this file and DevicePage2Tests): a controller and an extension
''' on this helper's loopback block; pages opened from the Equipment tree; save and reopen; linking to the units.</summary>
Friend Module DevicePages
    ''' <summary>
    ''' These addresses serve as the IPs of the project's equipment and also as the addresses the
    ''' started units listen on. That lets ReadBack reach the same unit the project links to. They
    ''' differ from the 127.0.12.x addresses that DeviceTests and DiscoverTests use.
    ''' </summary>
    Friend Const CtrlIp As String = "127.0.18.6", ExtIp As String = "127.0.18.7"

    ''' <summary>
    ''' Adds a controller and then an extension to a fresh project. When plus is set, both type
    ''' names and the controller model switch to their Plus forms. A given extModel replaces
    ''' STR_SYS_EXT_8250 even in a plus system, so a plus test passes the plus extension model
    ''' itself.
    ''' </summary>
    Friend Function NewSystem(Optional extModel As String = Nothing, Optional plus As Boolean = False) As NEO
        TestApp.Start()
        hGui_NewProject()
        hGui_AddNewEquipment(If(plus, "neomasterplus", "neomaster"), CtrlIp, If(plus, STR_SYS_CTRL_8060_PLUS, STR_SYS_CTRL_8060))
        hGui_AddNewEquipment(If(plus, "neoextensionplus", "neoextension"), ExtIp, If(extModel, STR_SYS_EXT_8250))
        ' Drains the messages the setup raised, so a later Said call sees only messages from the
        ' test's own steps.
        TestApp.Answered()
        Return Ctrl()
    End Function

    Friend Function Ctrl() As NEO
        Return General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
    End Function

    Friend Function Ext() As NEOExtension
        ' Throws if the project holds no extension; every system that NewSystem builds has exactly
        ' one.
        Return General.Sistema.Equipment.OfType(Of NEOExtension).First()
    End Function

    ''' <summary>Selects the device in the Equipment tree, then the page in the filter list.</summary>
    Friend Sub OpenPage(key As String, filter As String)
        Dim tree = clsNEOcGUI.frmMain.viewEquipment
        ' Find searches every level of the tree. Indexing with 0 throws when no node has this key,
        ' which stops the test at once.
        tree.pSelectNode(tree.tvEquipment.Nodes.Find(key, True)(0))
        clsNEOcGUI.frmMain.viewProps.viewFilters.pSelectFilter(filter)
        TestApp.Pump(1200)
        Dim t = Date.Now.AddSeconds(5)      ' the page's wait notice is gone (a message is not shown over it)
        ' The loop ends at the deadline even if the notice is still up; the caller's next
        ' assertion then fails instead.
        Do While clsNEOcGUI.frmDialog.Visible AndAlso Date.Now < t
            TestApp.Pump(100)
        Loop
    End Sub

    ''' <summary>Saves the project to a file, closes it and opens the file again.</summary>
    Friend Sub Reopen()
        ' A fresh file name on each call keeps repeated or parallel runs from sharing a file.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "h18-" & Guid.NewGuid.ToString("N") & ".neoc")
        appModel.fbSaveAs(file)
        hGui_CloseProject(False)
        hGui_OpenProject(file)
        ' The file is removed once it has been opened, so later checks read only the reloaded
        ' project in memory.
        IO.File.Delete(file)
    End Sub

    ''' <summary>Starts the units, marks them assigned (as the discovery window does) and links the project to
    ''' them: without upload the program reads the units' values (the controller's then has no extension),
    ''' with upload it exports the project to them first. Returns the units to stop.</summary>
    Friend Function GoOnline(Optional upload As Boolean = False, Optional extModel As Integer = 3) As Process()
        ' The 0 or 1 is added to both model indexes. For a plus project with the default extModel
        ' of 3, the controller unit starts as model 1 and the extension unit as model 4.
        Dim plus = If(General.Sistema.isNeoPlusProject, 1, 0)    ' units' models: NEO8060(+), extension NEO8250(+) by default
        Dim units = {TestApp.StartUnit(CtrlIp, plus, "C"), TestApp.StartUnit(ExtIp, extModel + plus, "E")}
        Try
            ' Only controllers and extensions are marked; other equipment, such as microphones,
            ' keeps its state.
            For Each eq In General.Sistema.Equipment
                If TypeOf eq Is NEO OrElse TypeOf eq Is NEOExtension Then eq.Linked = True
            Next
            TestApp.Pump(1500)
            If upload Then TestApp.Answer(DialogResult.No)     ' an export asks whether to keep a project backup on the unit
            hGui_ChangeSystemLinkState(upload, False)
            TestApp.Pump(1500)
            TestApp.Answered()
            ' The assertion sits inside the Try, so a link that does not reach Online also stops
            ' the units.
            Assert.Equal(Sys.WorkingMode.Online, General.Sistema.WorkMode)
            Return units
        Catch
            For Each u In units : u.Kill() : Next
            Throw
        End Try
    End Function

    ''' <summary>The folder (SD card) of a unit stand-in.</summary>
    Friend Function UnitDir(unit As Process) As String
        ' Takes the quoted path after --dir in the unit's start arguments. When the pattern is
        ' absent the group value is an empty string.
        Return Text.RegularExpressions.Regex.Match(unit.StartInfo.Arguments, "--dir ""([^""]+)""").Groups(1).Value
    End Function

    ''' <summary>The configuration a unit keeps, read with a device library of its own.</summary>
    Friend Function ReadBack(ip As String) As NEO240EN.sNEO240EN_NEO_CONFIG
        ' Uses a separate NEO230EN-style library object of its own, NEO240EN, rather than the
        ' project's, so the values come from the unit itself. The Using block disposes it.
        Using d As New NEO240EN()
            d.foConnect(ip, 60000, False, "test")
            d.pSetOnline(False)
            ' Waits up to five seconds for the connection and OnDate. After a timeout it still
            ' returns NeoConfig, and the test's assertion fails on whatever values it holds.
            Dim t = Date.Now.AddSeconds(5)
            Do While Not (d.Connected AndAlso d.OnDate) AndAlso Date.Now < t
                Threading.Thread.Sleep(50)
            Loop
            Return d.NeoConfig
        End Using
    End Function

    ''' <summary>The texts the visible grids of the page panel show.</summary>
    Friend Function Shown() As String()
        ' Flattens every cell of every visible grid into one array of trimmed texts.
        ' Assert.Contains then needs a cell whose whole text matches.
        Return Grids(clsNEOcGUI.frmMain.viewProps).SelectMany(Function(g) g.Rows.Cast(Of DataGridViewRow)) _
            .SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)).Select(Function(c) CStr(c.FormattedValue).Trim()).ToArray()
    End Function

    ''' <summary>The texts of the shown row that has a cell with this text.</summary>
    Friend Function Row(label As String) As String()
        ' Contains here tests the row's cell texts for an exact, whole-cell match.
        ' Row(Txt.PuertoSeriePA & " " & Txt.BaudRate) needs one cell equal to that joined text.
        ' First throws when no row has such a cell.
        Return Grids(clsNEOcGUI.frmMain.viewProps).SelectMany(Function(g) g.Rows.Cast(Of DataGridViewRow)) _
            .Select(Function(r) r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.FormattedValue).Trim()).ToArray()) _
            .First(Function(t) t.Contains(label))
    End Function

    ''' <summary>Opens a page's editor (a modal window), fills it in and presses its Apply button once.</summary>
    Friend Sub InEditor(open As Action, fill As Action(Of Form))
        ' The flag limits the handler to the first window that opens. Windows raised later, such
        ' as a warning shown on Apply, go to TestApp's usual handling.
        Dim done As Boolean
        TestApp.OnWindow = Sub(f)
                               If done Then Return
                               done = True
                               fill(f)
                               ' The Apply button is searched for in every tool strip nested in
                               ' the editor; First throws if none has that text.
                               Controls(f).OfType(Of ToolStrip).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = Txt.Aplicar).PerformClick()
                               ' Closes the editor only if Apply left it open, so the modal open()
                               ' call returns.
                               If Not f.IsDisposed AndAlso f.Visible Then f.Close()
                           End Sub
        Try
            open()
        Finally
            TestApp.OnWindow = Nothing
        End Try
    End Sub

    Friend Function Controls(c As Control) As IEnumerable(Of Control)
        ' Returns a depth-first walk, each control followed by all its descendants, hidden ones
        ' included.
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    Friend Function Ctl(Of T As Control)(f As Control, name As String) As T
        ' First throws when no control of type T has this name.
        Return Controls(f).OfType(Of T).First(Function(c) c.Name = name)
    End Function

    Private Function Grids(c As Control) As IEnumerable(Of DataGridView)
        ' Unlike Controls, this walk skips hidden controls and everything under them. It does not
        ' look inside a DataGridView it has found.
        Return c.Controls.Cast(Of Control).Where(Function(x) x.Visible).SelectMany(Function(x) If(TypeOf x Is DataGridView, {CType(x, DataGridView)}, Grids(x)))
    End Function

    ''' <summary>A left click on a grid cell, as the grid's window gets it: button down, then up, at its centre.</summary>
    Friend Sub ClickCell(g As DataGridView, col As Integer, row As Integer)
        ' WndProc is protected, so reflection is used to call it directly. The grid then handles
        ' the messages at once, without real mouse input. Passing False returns the whole cell
        ' rectangle even when part of it is scrolled out.
        Dim r = g.GetCellDisplayRectangle(col, row, False), wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each msg In {&H201, &H202}      ' WM_LBUTTONDOWN, WM_LBUTTONUP
            ' wParam 1 marks the left button held on the down message and 0 on the up message.
            ' lParam packs y in the high word and x in the low word. For a cell at X=100, W=50,
            ' Y=40, H=20, the point is (125, 50), giving (50 << 16) Or 125 = 3276925.
            wndProc.Invoke(g, {Message.Create(g.Handle, msg, New IntPtr(If(msg = &H201, 1, 0)), New IntPtr((r.Y + r.Height \ 2) << 16 Or (r.X + r.Width \ 2)))})
        Next
        TestApp.Pump(1500)
    End Sub

    ''' <summary>True when a message that starts with this text was shown since the last check.</summary>
    Friend Function Said(text As String) As Boolean
        ' Answered drains the messages, so a second Said for the same message returns False. A
        ' message matches if it only starts with the text.
        Return TestApp.Answered().Any(Function(a) a.StartsWith(text))
    End Function

    Friend Sub Close(units As Process())
        ' The project is closed before the units are killed. units is Nothing when a test failed
        ' before going online.
        hGui_CloseProject(False)
        If units IsNot Nothing Then
            For Each u In units : u.Kill() : Next
        End If
    End Sub
End Module

Public Class DevicePageTests
    <Fact>
    Public Sub InfoPagePlaceShowsIsSavedAndReachesTheUnit()
        Dim units As Process() = Nothing
        Try
            ' The controller's key names its tree node in OpenPage and its device in the hGui edit
            ' calls.
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_CONFIG)
            hGui_NeoInfoEditPlace(key, "Hall A")
            TestApp.Pump(1200)
            Assert.Contains("Hall A", Shown())
            Reopen()
            ' Reading the reopened controller's configuration shows that the value was saved to
            ' the file.
            Assert.Equal("Hall A", Ctrl().DLLReference.NeoConfig.deviceInfo.place)
            units = GoOnline()
            hGui_NeoInfoEditPlace(key, "Hall B")
            ' Once linked, the edit is sent straight to the unit, and ReadBack reads it from
            ' there.
            Assert.Equal("Hall B", ReadBack(CtrlIp).deviceInfo.place)
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub AdvancedPageBusModeAndActionsOnlyOnline()
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_ADVANCED)
            ' The hGui call takes the parameter as the text of its enum's integer value.
            hGui_NeoAdvancedEditParameter(CInt(ADVANCED_PARAMS.ZALROVIO_BUS_MODE).ToString, Txt.ACSIbusModeVersion1, key)
            TestApp.Pump(1200)
            Assert.Contains(Txt.ACSIbusModeVersion1, Row(Txt.ACSIbusMode))
            hGui_NeoAdvancedDoAction(CInt(ADVANCED_PARAMS.SCREEN_CALIBRATION).ToString, Nothing, Txt.Ejecutar, key)
            ' Offline, the action is refused with the not-linked message instead of being run.
            Assert.True(Said(Txt.SistemaNoEnlazado))
            Reopen()
            ' The Version1 choice shown on the page is stored as AMCP_1.
            Assert.Equal(NEO240EN.ZALROVIO_BUS_MODES.AMCP_1, Ctrl().DLLReference.NeoConfig.zalrovio.busConfiguredMode)
            units = GoOnline()
            hGui_NeoAdvancedEditParameter(CInt(ADVANCED_PARAMS.ZALROVIO_BUS_MODE).ToString, Txt.ACSIbusModeVersion2, key)
            hGui_NeoAdvancedDoAction(CInt(ADVANCED_PARAMS.SCREEN_CALIBRATION).ToString, Nothing, Txt.Ejecutar, key)
            ' Once linked, the same action runs without the not-linked message.
            Assert.False(Said(Txt.SistemaNoEnlazado))
            ' The Version2 choice reaches the unit as ZALROVIO_BUS_MODE_ACSINET.
            Assert.Equal(NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_ACSINET, ReadBack(CtrlIp).zalrovio.busConfiguredMode)
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub PttPageDingDongShowsIsSavedAndReachesTheUnit()
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_PTTCFG)
            hGui_NeoPttConfigEditValue("1", Txt.Si)
            TestApp.Pump(1200)
            Assert.Contains(Txt.Si, Row(Txt.HabilitarDingDongPA))
            Reopen()
            ' Row 1 of the PTT page is stored in Ptt_ding_dong_in_PA.
            Assert.True(Ctrl().DLLReference.NeoConfig.deviceInfo.Ptt_ding_dong_in_PA)
            units = GoOnline()
            hGui_NeoPttConfigEditValue("5", Txt.Si)
            ' Row 5 goes to the unit's enableAllCallPttVa.
            Assert.True(ReadBack(CtrlIp).deviceInfo.enableAllCallPttVa)
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub AccessPagePinShowsIsSavedReachesTheUnitAndAShortPinIsRefused()
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_ACCTRL)
            ' Level 2 is switched to PIN access before its PIN is set.
            hGui_NeoAccessEditAccess("2", Txt.Pin)
            hGui_NeoAccessEditPin("2", "4321")
            TestApp.Pump(1200)
            Assert.Contains("4321", Row(Txt.NivelDeAcceso & " 2"))
            ' A three-digit PIN is refused with the four-digit error.
            hGui_NeoAccessEditPin("2", "123")
            Assert.True(Said(Txt.ErrorNumeroPin4digitos))
            Reopen()
            ' After the refused edit, the saved PIN is still the earlier four digits.
            Assert.Equal("4321", Ctrl().DLLReference.NeoConfig.deviceInfo.passL2)
            units = GoOnline()
            hGui_NeoAccessEditAccess("3", Txt.Pin)
            hGui_NeoAccessEditPin("3", "9876")
            Assert.Equal("9876", ReadBack(CtrlIp).deviceInfo.passL3)
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub FlexNetPageVlanShowsIsSavedReachesTheUnitAndEqualIdsAreRefused()
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_FLEXNET)
            Vlan(10, 20)
            TestApp.Pump(1200)
            Assert.Contains("10", Row(Txt.VLANdatos))
            ' The audio VLAN set on the controller's page also appears in the extension's
            ' configuration.
            Assert.Equal(20, Ext().DLLReference.NeoConfig.ethConfig.vlan_audio)
            Vlan(5, 5)
            ' Equal data and audio VLANs are refused with the API's own error text.
            Assert.True(Said(fsGetErrorText(New Collection From {{API_RESULT.ERROR_VLAN_AUDIO_AND_DATA_CANT_BE_EQUAL, "state"}})))
            Reopen()
            ' The data VLAN is still 10 after the refused edit, so the refusal changed nothing.
            Assert.Equal(10, Ctrl().DLLReference.NeoConfig.ethConfig.vlan_datos)
            units = GoOnline()
            ' The page is opened again after linking before its editor is used.
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_FLEXNET)
            Vlan(30, 40)
            Assert.Equal(30, ReadBack(CtrlIp).ethConfig.vlan_datos)
            Dim g = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.frmDatagrid.dgvShowInfo        ' clicks on the subnet broadcast box
            ' The row whose first cell is "03" holds the broadcast box in its third column.
            Dim box = g.Rows.Cast(Of DataGridViewRow).First(Function(x) CStr(x.Cells(0).Value) = "03").Cells(2)
            ClickCell(g, 2, box.RowIndex)
            Assert.True(ReadBack(CtrlIp).deviceInfo.enableFlexnetSubnetBroadcast)
            ClickCell(g, 2, box.RowIndex)
            Assert.False(ReadBack(CtrlIp).deviceInfo.enableFlexnetSubnetBroadcast)
            ClickCell(g, 1, box.RowIndex)       ' leaving the cell sends nothing more
            ' Each of the two toggles writes one line to the controller unit's log. Leaving the
            ' cell writes none, so the count is exactly 2.
            Assert.Equal(2, IO.File.ReadAllLines(IO.Path.Combine(UnitDir(units(0)), "user.log")).Count(Function(l) l.Contains("flexnet subnet broadcast")))
        Finally
            Close(units)
        End Try
    End Sub

    ''' <summary>The VLAN editor of the FlexNet page: values, Apply (its data-VLAN warning answered Yes).</summary>
    Private Shared Sub Vlan(data As Integer, audio As Integer)
        InEditor(AddressOf clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pOpenVlanEditor,
                 Sub(f)
                     Ctl(Of NumericUpDown)(f, "nudVlanDatos").Value = data
                     Ctl(Of NumericUpDown)(f, "nudVlanAudio").Value = audio
                 End Sub)
    End Sub

    Private Shared Sub MasterBackup(enable As Boolean, backupIp As String)
        InEditor(AddressOf clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pOpenMasterBackupEditor,
                 Sub(f)
                     Ctl(Of CheckBox)(f, "chkEnableMasterBackup").Checked = enable
                     ' The master IP is always the controller's own address; only the backup
                     ' address varies between calls.
                     Ctl(Of TextBox)(f, "tbxMasterIP").Text = CtrlIp
                     Ctl(Of TextBox)(f, "tbxBackupIP").Text = backupIp
                 End Sub)
    End Sub

    <Fact>
    Public Sub MasterBackupPageAddsTheBackupOfflineChecksIpsAndIsRefusedOnline()
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem(STR_SYS_EXT_8250_PLUS, True).Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_MASTER_BACKUP)
            MasterBackup(True, CtrlIp)
            ' A backup IP equal to the master's is refused.
            Assert.True(Said(fsGetErrorText(New Collection From {{API_RESULT.ERROR_MASTER_BACKUP_IPS_EQUAL, "state"}})))
            MasterBackup(True, "127.0.18.8")
            TestApp.Pump(1200)
            Assert.Contains("127.0.18.8", Row(Txt.NeoPlusMasterBackupBackupIp))
            ' An accepted backup IP adds a backup controller at that address to the project.
            Assert.Equal("127.0.18.8", General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER).IP)
            Reopen()
            Assert.True(Ctrl().DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable)
            units = GoOnline()
            MasterBackup(False, "127.0.18.8")
            ' Online, the change is refused with the offline-only notice, and the backup
            ' controller stays in the project.
            Assert.True(Said(Txt.AvisoConfiguracionMasterBackupSoloOffline))
            Assert.NotNull(General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER))
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub SerialPortsPageBaudShowsIsSavedReachesTheUnitAndAnUnknownBaudIsNotSent()
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_SERIAL_PORTS)
            ' The False call edits the PA port, as the row label shows; the True call further down
            ' edits VA.
            hGui_NeoSerialPortsEditParameter(False, Txt.RS485, "19200", Txt.Par, "2")
            TestApp.Pump(1200)
            Assert.Contains("19200", Row(Txt.PuertoSeriePA & " " & Txt.BaudRate))
            Assert.Contains("2", Row(Txt.PuertoSeriePA & " " & Txt.BitsDeParada))
            ' 1234 is not a known baud rate. After the reopen, the saved rate is still 19200.
            hGui_NeoSerialPortsEditParameter(False, Txt.RS485, "1234", Txt.Par, "2")
            Reopen()
            Assert.Equal(NEO240EN.SERIAL_BAUD_RATES.BR_19200, Ctrl().DLLReference.NeoConfig.serialPorts.PA.baud_rate)
            units = GoOnline()
            hGui_NeoSerialPortsEditParameter(True, Txt.RS232, "57600", Txt.Impar, "1")
            Dim va = ReadBack(CtrlIp).serialPorts.VA
            ' Boxing into Object arrays lets values of three different enum types be compared in
            ' one assertion.
            Assert.Equal({NEO240EN.SERIAL_BAUD_RATES.BR_57600, NEO240EN.SERIAL_PARITY.ODD, NEO240EN.SERIAL_STOP_BITS.ONE}, New Object() {va.baud_rate, va.parity, va.stopBits})
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub GpioPageFunctionShowsIsSavedAndReachesTheUnit()
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_GPIO)
            hGui_GpioEditFunction("3", Txt.Salida)
            TestApp.Pump(1200)
            Assert.Contains(Txt.Salida, Row("G03"))
            Reopen()
            ' GPIO id 3, shown as G03, is stored at index 2: ids start at 1 and the array starts
            ' at 0.
            Assert.True(Ctrl().DLLReference.NeoConfig.ioPins.gpio(2).dirOutput)
            units = GoOnline()
            hGui_GpioEditFunction("4", Txt.Salida)
            Assert.True(ReadBack(CtrlIp).ioPins.gpio(3).dirOutput)
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub StatusInputsPageOfTheExtensionZoneInputShowsIsSavedAndReachesTheUnit()
        Dim units As Process() = Nothing
        Try
            NewSystem()
            Dim key = Ext().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_STATUS_INPUTS)
            hGui_StatusInputEnable(key, Txt.Zona.ToUpper & " 8", True)
            hGui_SetNeoStatusOutConfig(True, Txt.SalidaMonitorDeEstadoConfigDISsteadyFLTblink)
            TestApp.Pump(1200)
            Assert.Equal({"False", "True"}, {Row(Txt.Zona.ToUpper & " 7"), Row(Txt.Zona.ToUpper & " 8")}.Select(Function(r) CStr(r.Contains("True"))))
            Reopen()
            ' Zone 8 is stored at index 7 of zonalEnable.
            Assert.True(Ext().DLLReference.NeoConfig.eci.zonalEnable(7))
            Assert.Equal(NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.DIS_steady_FLT_blink, Ext().DLLReference.NeoConfig.eci.statusOutFLTDISMode)
            ' The upload exports the project to the units first, so the extension unit holds the
            ' offline edits.
            units = GoOnline(True)
            OpenPage(Ext().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_STATUS_INPUTS)
            Dim g = clsNEOcGUI.frmMain.viewProps.viewStatusInputList.frmStatusInputsListDatagrid.dgvShowInfo     ' a click on ZONA 1's box
            ' Column 1 holds the zone name; the box clicked is in column 4 of the same row.
            Dim zone1 = g.Rows.Cast(Of DataGridViewRow).First(Function(x) CStr(x.Cells(1).Value) = Txt.Zona.ToUpper & " 1").Index
            ClickCell(g, 4, zone1)
            Assert.True(ReadBack(ExtIp).eci.zonalEnable(0))
            ClickCell(g, 1, zone1)      ' leaving the cell sends nothing more
            ' The extension unit's log, units(1), records the one enable, and leaving the cell
            ' adds none.
            Assert.Equal(1, IO.File.ReadAllLines(IO.Path.Combine(UnitDir(units(1)), "user.log")).Count(Function(l) l.Contains("in_eci_zonal enable 1")))
        Finally
            Close(units)
        End Try
    End Sub
End Class

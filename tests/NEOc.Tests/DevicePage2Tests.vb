Imports NEOc
Imports MELDAREL.Device
Imports Txt = NEOc.My.Resources.StringResources

''' <summary>Device pages, part 2 (helpers in DevicePageTests.vb).</summary>
Public Class DevicePage2Tests
    <Fact>
    Public Sub SpeakerLinesPageNominalImpedanceIsSavedAndCalibrationOnlineShowsTheUnitsImpedances()
        ' Stays Nothing until GoOnline runs, so the Finally block is handed Nothing whenever the
        ' test ends before any unit was started.
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_SPKLN)
            ' Line "1" gets 40 Ω, and after Reopen the value is checked at zNominal(0), so the
            ' page's line numbers are one-based while the array is zero-based.
            hGui_SpeakerLineChangeNomImp(key, "1", "40", 0)
            hGui_CalibrateSpeakerLinesImpedance(key, {"1"})
            ' Offline, the calibration only brings up the not-linked message, yet the nominal 40
            ' set just before must still appear in row 0001.
            Assert.True(Said(Txt.SistemaNoEnlazado))
            TestApp.Pump(1200)
            Assert.Contains("40 Ω", Row("0001"))
            Reopen()
            Assert.Equal(40US, Ctrl().DLLReference.NeoConfig.ampSupervisionConfig.zNominal(0))
            units = GoOnline()
            ' One impedance per line, newline separated: the file's first value (50) is expected
            ' on row 0001 and its second (8) on row 0002 once the online calibration has run. It
            ' is written before the calibration starts, so the unit's side can read it.
            IO.File.WriteAllText(IO.Path.Combine(UnitDir(units(0)), "lines.txt"), "50" & vbLf & "8" & vbLf)
            OpenPage(Ctrl().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_SPKLN)
            hGui_CalibrateSpeakerLinesImpedance(Ctrl().Key, {"1"})
            ' A longer pump than the offline steps, leaving time for the online calibration to
            ' come back before the rows are read.
            TestApp.Pump(2500)
            Assert.Contains("50 Ω", Row("0001"))
            Assert.Contains(Txt.CalibracionResultado & ":" & vbCrLf & Txt.CalibracionLineaOK, Row("0001"))
            Assert.Contains("8 Ω", Row("0002"))
            ' Read back from the unit at the controller's address, so the calibrated 50 is checked
            ' on the device and not only in the program's own configuration.
            Assert.Equal(50US, ReadBack(CtrlIp).ampSupervisionConfig.zNominal(0))
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub CobranetSourcesPageAddEditRemoveIsSavedReachesTheUnitAndAMissingBundleIsRefused()
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_COBRANET_SOURCES)
            ' With the bundle passed as Nothing the add is refused. Nothing may be stored, because
            ' the two adds below must become sources 0 and 1 and a single source must remain after
            ' the removal.
            hGui_NeoCobranetAddSource("Radio", "", Nothing, "1", "", "")
            Assert.True(Said(Txt.ErrorBundleNoEspecificado))
            hGui_NeoCobranetAddSource("Radio", "", "100", "1", "", "")
            hGui_NeoCobranetAddSource("Music", "", "101", "2", "", "")
            ' Taken after both adds. Index 0 is Radio and index 1 is Music. The edit and the
            ' removal below address them by id, and the checks that Radio stays and Music goes
            ' rely on that order.
            Dim src = Ctrl().DLLReference.NeoConfig.zm.sources_cn
            hGui_NeoCobranetEditSource(src(0).id.ToString, "120", "3", False)
            hGui_NeoCobranetRemoveSource(src(1).id.ToString)
            TestApp.Pump(1200)
            Assert.Contains("Radio", Shown())
            Assert.DoesNotContain("Music", Shown())
            Reopen()
            ' The edit moved Radio from bundle 100 to 120 and Music was removed, so exactly one
            ' source must remain, with bundle 120. Single throws if the count differs.
            Assert.Equal(120, Ctrl().DLLReference.NeoConfig.zm.sources_cn.Single().cn_bundle)
            units = GoOnline()
            hGui_NeoCobranetAddSource("Live", "", "130", "1", "", "")
            Assert.Equal(130, ReadBack(CtrlIp).zm.sources_cn.Single().cn_bundle)
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub Aes67SourcesPageTakesAStreamByItsMulticastAddressAndRefusesAnotherAddress()
        Try
            Dim key = NewSystem(STR_SYS_EXT_8250_PLUS, True).Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_AES67_SOURCES)
            hGui_NeoCobranetAddSource("Stream", "", "-1", "1", "10.0.0.1", "5004")
            Assert.True(Said(Txt.ErrorDireccionIpNoValida))
            hGui_NeoCobranetAddSource("Stream", "", "-1", "1", "239.1.1.1", "5004")
            Assert.True(Said(Txt.ErrorDireccionIpNoValida))
            hGui_NeoCobranetAddSource("Stream", "", "-1", "1", "239.69.0.10", "5004")
            ' The id passed was -1, yet the one stored source must carry 10 as its bundle, the
            ' value the page gives to address 239.69.0.10.
            Assert.Equal(10, Ctrl().DLLReference.NeoConfig.zm.sources_cn.Single().cn_bundle)
            Dim info As String = Nothing
            ' Looks the stream up by that id, 10, and expects its description to carry the
            ' multicast address back.
            hGui_GetAES67StreamInfo(10, info)
            Assert.Contains("239.69.0.10", info)
            TestApp.Pump(1200)
            Assert.Contains("Stream", Shown())
        Finally
            ' No unit was started, so Close gets Nothing.
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub CobranetBroadcastPageIsSavedAndReachesTheUnit()
        Dim units As Process() = Nothing
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_COBRANET_BROADCAST)
            hGui_NeoCobranetEditBroadcastValues(key, Txt.HabilitacionPermanente, "200", Txt.Habilitado, {Txt.Deshabilitado, Txt.Habilitado}, Nothing, Nothing)
            TestApp.Pump(1200)
            Assert.Contains("200", Shown())
            Reopen()
            With Ctrl().DLLReference.NeoConfig.zm.cnBroadcast
                ' Compared as strings so that one Equal covers Booleans, a number and a list.
                ' Permanent enabling must be stored as enable True with dinamic False. The
                ' per-source list whose first entry is disabled must be stored as disabledSources
                ' "1".
                Assert.Equal({"True", "False", "200", "1"}, {CStr(.enable), CStr(.dinamic), CStr(.bundle), String.Join(",", .disabledSources)})
            End With
            units = GoOnline()
            ' Only the enabling changes, to disabled. The unit must then report enable False when
            ' read back.
            hGui_NeoCobranetEditBroadcastValues(key, Txt.Deshabilitado, "200", Txt.Habilitado, Nothing, Nothing, Nothing)
            Assert.False(ReadBack(CtrlIp).zm.cnBroadcast.enable)
        Finally
            Close(units)
        End Try
    End Sub

    ''' <summary>The output delays editor: four delays, Apply.</summary>
    Private Shared Sub Delays(ParamArray ms As Integer())
        ' InEditor gets the page method that opens the editor and the action that fills the open
        ' form. ms needs at least four values, since indexes 0 to 3 are read; any values past the
        ' fourth are ignored.
        InEditor(AddressOf clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pOpenOutputDelaysEditor,
                 Sub(f)
                     For i As Integer = 0 To 3
                         ' NumericUpDown.Value throws when a number lies outside the box's range.
                         ' The 100 passed by the test below therefore gets into its box and is
                         ' kept out of the configuration only afterwards.
                         Ctl(Of NumericUpDown)(f, "nudDelay" & (i + 1)).Value = ms(i)
                     Next
                 End Sub)
    End Sub

    <Fact>
    Public Sub OutputDelaysPageOfA4CNExtensionIsSavedReachesTheUnitAndTooLongADelayIsRefused()
        Dim units As Process() = Nothing
        Try
            NewSystem(STR_SYS_EXT_4500_L)
            OpenPage(Ext().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_OUTCH_DELAYS)
            ' The third delay, 100, is too long. The asserted configuration keeps it at 0 while 24
            ' and 48 are stored, so one refused value does not block the others.
            Delays(24, 48, 100, 0)
            TestApp.Pump(1200)
            ' valueMs holds bytes. Select widens them to Integer so that the sequence compares
            ' with the Integer array.
            Assert.Equal({24, 48, 0, 0}, Ext().DLLReference.NeoConfig.adau.outputDelay.valueMs.Select(Function(b) CInt(b)))
            Assert.Contains("48", Row("0010"))
            Reopen()
            Assert.Equal(48, Ext().DLLReference.NeoConfig.adau.outputDelay.valueMs(1))
            units = GoOnline(True, 9)
            OpenPage(Ext().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_OUTCH_DELAYS)
            Delays(0, 0, 0, 72)
            ' Only the fourth delay changes, and it must read back as 72 from the extension's
            ' address.
            Assert.Equal(72, ReadBack(ExtIp).adau.outputDelay.valueMs(3))
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub OutputDelaysEditorTakesADelayTypedAsOneKey()
        Try
            NewSystem(STR_SYS_EXT_4500_L)
            OpenPage(Ext().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_OUTCH_DELAYS)
            InEditor(AddressOf clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pOpenOutputDelaysEditor,
                     Sub(f)
                         Dim nud = Ctl(Of NumericUpDown)(f, "nudDelay1")
                         ' Selecting the inner TextBox's text lets the typed key replace the
                         ' current 0 rather than being inserted next to it.
                         nud.Controls.OfType(Of TextBox).First().SelectAll()
                         TypeKeys(nud, "5")         ' the delay at 0 becomes 5
                     End Sub)
            ' Checked after the editor has run to its end, so the single key alone must have
            ' reached the configuration.
            Assert.Equal(5, Ext().DLLReference.NeoConfig.adau.outputDelay.valueMs(0))
        Finally
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PriorityAndLiveSourcesPagesOfA4CNExtensionAreSavedAndReachTheUnit()
        Dim units As Process() = Nothing
        Try
            NewSystem(STR_SYS_EXT_4500_L)
            Dim key = Ext().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_PRIO_INPUT)
            hGui_NeoSetInputPrioGain(key, -6)
            ' The first output channel gets -10 dB. Its row is looked up with its id padded to
            ' four digits, as in "0010" for channel 10.
            hGui_NeoSetOutChPrioConfig(key, Ext().FirstOutputChannelId.ToString, "-10", True, False, False)
            TestApp.Pump(1200)
            Assert.Contains("-10 dB", Row(Ext().FirstOutputChannelId.ToString("0000")))
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_LIVE_SOURCES)
            ' Live source "2" gets level 3 and gain -5. The stored level is checked at
            ' liveSources(1), so source numbers are one-based.
            hGui_SetLiveSourceConfiguration(key, "2", "3", True, "-5")
            TestApp.Pump(1200)
            Assert.Contains("-5 dB", Row("0002"))
            Reopen()
            With Ext().DLLReference.NeoConfig.zm_ex
                ' One reload covers values set on two pages: -6 input gain, -10 on output 0 and
                ' level 3 on live source 2.
                Assert.Equal({-6, -10, 3}, {CInt(.prioInVol), CInt(.outputs(0).prio_gain), CInt(.liveSources(1).prioLevel)})
            End With
            units = GoOnline(True, 9)
            hGui_SetLiveSourceConfiguration(Ext().Key, "1", "4", False, "0")
            hGui_NeoSetInputPrioGain(Ext().Key, -3)
            With ReadBack(ExtIp).zm_ex
                ' Online, live source "1" lands at index 0 with level 4, and the input gain
                ' becomes -3; both are read from the unit.
                Assert.Equal({4, -3}, {CInt(.liveSources(0).prioLevel), CInt(.prioInVol)})
            End With
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub ZalrovioDevicesPageAddsAndDeletesMicsChecksAddressesIsSavedAndReachesTheUnit()
        Dim units As Process() = Nothing
        Try
            NewSystem()
            OpenPage("DEVacsi", clsFrmPropertyFiltersView.FILTER_DEV_MICS_GENERAL)
            ' "x" is not a number and must be refused as a wrong address. Addresses 3 and 5 are
            ' then added, and 3 again is refused as taken, which leaves 3 and 5 until 5 is
            ' deleted.
            hGui_ZalrovioDevAdd("x", clsFormZalrovioMicsList.ZalrovioModel.MPS)
            Assert.True(Said(Txt.ErrorDireccionACSIincorrecta))
            hGui_ZalrovioDevAdd("3", clsFormZalrovioMicsList.ZalrovioModel.MPS)
            hGui_ZalrovioDevAdd("5", clsFormZalrovioMicsList.ZalrovioModel.MPS)
            hGui_ZalrovioDevAdd("3", clsFormZalrovioMicsList.ZalrovioModel.MPS)
            Assert.True(Said(Txt.DireccionACSIocupada))
            hGui_Zalrovio2DevDelete(5)
            TestApp.Pump(1200)
            ' Single throws unless exactly one MPS remains in the system's equipment after the
            ' deletion.
            Dim mic = General.Sistema.Equipment.OfType(Of MPS).Single()
            Assert.Contains(mic.Name, Shown())
            Reopen()
            Assert.Equal({"3"}, {General.Sistema.Equipment.OfType(Of MPS).Single().Address})
            ' The same device must be the only entry in the controller's bus table, at address 3,
            ' so the equipment list and the configuration agree.
            Assert.Equal(3, Ctrl().DLLReference.NeoConfig.zalrovio.devicesV2.Single().addr)
            units = GoOnline()
            hGui_ZalrovioDevAdd("4", clsFormZalrovioMicsList.ZalrovioModel.MPS)
            ' Added while online; the unit's table is read back and must hold address 4 among its
            ' devices.
            Assert.Contains(4, ReadBack(CtrlIp).zalrovio.devicesV2.Select(Function(d) CInt(d.addr)))
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub EachCellOfTheMicsListStandsInItsColumnForTheBusEditor()
        Try
            NewSystem()
            Dim l As New clsFormZalrovioMicsList
            ' pAddZalrovioMicListEntry returns the index of the new row, which is used here to
            ' fetch the row itself. installed is passed by name.
            Dim r = l.frmListDatagrid.dgvShowInfo.Rows(l.pAddZalrovioMicListEntry("", 0, "", "", "", "d", 3, "", 0, "", "", "", "", STR_SCREEN_SYS_MIC_PA, 0, 0, installed:=True))
            Assert.IsType(Of clsCustomComboBoxDGVCell)(r.Cells(clsFormZalrovioMicsList.COLS.DEVICE))     ' the editor's device list
            Assert.IsType(Of NumericUpDownCell)(r.Cells(clsFormZalrovioMicsList.COLS.VA_VOL))
            Assert.IsType(Of DataGridViewCheckBoxCell)(r.Cells(clsFormZalrovioMicsList.COLS.INSTALLED))
        Finally
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SpeakerLinesPageSupervisionModeAndProtectionStandInTheirColumns()
        Try
            OpenPage(NewSystem().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_SPKLN)
            Dim r = clsNEOcGUI.frmMain.viewProps.viewSpeakerLinesList.frmSpeakerLinesDatagrid.dgvShowInfo.Rows(0)
            Assert.IsType(Of clsCustomComboBoxDGVCell)(r.Cells(5))          ' supervision mode
            Assert.IsType(Of DataGridViewCheckBoxCell)(r.Cells(6))          ' protection
        Finally
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub CobranetSourcesPagePreLinkIsACheckBox()
        Try
            OpenPage(NewSystem(STR_SYS_EXT_8250_PLUS, True).Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_AES67_SOURCES)
            hGui_NeoCobranetAddSource("Radio", "", "100", "1", "", "")
            TestApp.Pump(1200)
            Dim page = clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList
            Assert.IsType(Of DataGridViewCheckBoxCell)(page.frmListDatagrid.dgvShowInfo.Rows(0).Cells(5))      ' pre-link
            Assert.IsType(Of NumericUpDownCell)(page.frmEditDatagrid.dgvShowInfo.Rows(0).Cells(3))             ' the new source's port
        Finally
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ZalrovioNetDomainPageNameAndLockingAreSavedAndReachTheUnit()
        Dim units As Process() = Nothing
        Try
            NewSystem(STR_SYS_EXT_8250_PLUS, True)
            OpenPage("DEVacsi", clsFrmPropertyFiltersView.FILTER_DEV_ACSINET_DOMAIN_GENERAL)
            ' The domain name is set on the result of Clone and handed to the page's setter. The
            ' setter must store it for "Planta1" to be shown and saved.
            Dim cfg = Ctrl().DLLReference.NeoConfig.acsinetConfig.Clone()
            cfg.domainName = "Planta1"
            hGui_Zalrovio2SetConfig(Nothing, NEO240EN.ZALROVIO_BUS_MODES.AUTO_DETECTION, False, cfg)
            ' Slot 2 gets the UID text "00A1B2C3". After reload, senderUIDList(1) must hold hex
            ' A1B2C3, so slots are one-based and the text is read as hexadecimal, leading zeros
            ' included.
            hGui_ZALROVIONetDeviceLocking(True, {2}, {"00A1B2C3"})
            TestApp.Pump(1200)
            Assert.Contains("Planta1", Shown())
            Reopen()
            Assert.Equal(&HA1B2C3UI, Ctrl().DLLReference.NeoConfig.acsinetConfig.senderUIDList(1))
            units = GoOnline()
            hGui_ZALROVIONetDeviceLocking(True, {3}, {"0000BEEF"})
            ' On the unit, slot 3 lands at index 2, and "0000BEEF" reads back as hex BEEF.
            Assert.Equal(&HBEEFUI, ReadBack(CtrlIp).acsinetConfig.senderUIDList(2))
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub DomainEditorOpensAfterTheMicShownLastIsDeleted()
        Dim opened As Boolean
        Try
            NewSystem(STR_SYS_EXT_8250_PLUS, True)
            hGui_ZalrovioDevAdd("3", clsFormZalrovioMicsList.ZalrovioModel.MPS)
            ' The views are rebuilt so that the new mic's page can be opened. That page is the one
            ' on show when the mic is deleted just after.
            pSys2GUIviews()
            OpenPage(General.Sistema.Equipment.OfType(Of MPS).Single().Key, clsFrmPropertyFiltersView.FILTER_PAVA_MPS_CONFIG)
            hGui_Zalrovio2DevDelete(3)
            OpenPage("DEVacsi", clsFrmPropertyFiltersView.FILTER_DEV_ACSINET_DOMAIN_GENERAL)
            ' Acts for the user: records that a window opened and closes it, so the modal call
            ' below returns.
            TestApp.OnWindow = Sub(f)
                                   opened = True
                                   f.Close()
                               End Sub
            clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.pOpenZalrovioMicsEditor(clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB.ACSINET_DOMAIN)
            Assert.True(opened)
        Finally
            ' Cleared in Finally so the handler cannot act on windows opened by later tests.
            TestApp.OnWindow = Nothing
            Close(Nothing)
        End Try
    End Sub

    ''' <summary>The bus editor opened on the controller's table and applied as it is.</summary>
    Private Shared Sub ApplyMicsEditor(fill As Action(Of Form))
        ' Opens the editor on its local bus tab and runs fill on the open form.
        InEditor(Sub() clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.pOpenZalrovioMicsEditor(clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB.ZALROVIO_LOCAL_BUS), fill)
    End Sub

    ''' <summary>A new system whose controller's bus table holds one installed device, on the microphones page.</summary>
    Private Shared Sub OpenMicsPageWith(addr As Byte, type As NEO240EN.ZALROVIO_DEVICE_TYPES, description As String)
        NewSystem()
        TestApp.Wait(Function() General.Sistema.SysStatus.SysCtrlActive)      ' the editor opens editable
        ' One installed device at the given address and type. btnInGroupMode gets 64 entries, all
        ' False, and btnAssignation is empty, so the copy test below starts with every button out
        ' of group mode.
        hGui_Zalrovio2SetConfig({New NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO With {.addr = addr, .type = type, .installed = True,
                                .description = description, .btnAssignation = {}, .btnInGroupMode = New Boolean(63) {}}}, NEO240EN.ZALROVIO_BUS_MODES.AUTO_DETECTION, False, Nothing)
        OpenPage("DEVacsi", clsFrmPropertyFiltersView.FILTER_DEV_MICS_GENERAL)
    End Sub

    <Fact>
    Public Sub MicsEditorAppliesAnInstalledNex0WithItsType()
        Try
            OpenMicsPageWith(3, NEO240EN.ZALROVIO_DEVICE_TYPES.NEX0, "Nexo")
            ' Read once before the editor runs, so the emptiness check afterwards covers only what
            ' the editor asked.
            TestApp.Answered()
            Dim paCount As String = Nothing
            ApplyMicsEditor(Sub(f)
                                Dim g = clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.frmZalrovioMicsEditor._dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo
                                ' Column 7 holds the description. Retyping it gives the editor a
                                ' change to apply.
                                g.CurrentCell = g.Rows(0).Cells(7)      ' the description, typed again
                                g.BeginEdit(True)
                                g.EditingControl.Text = "Nexo 3"
                                g.EndEdit()
                                ' Takes the status strip item whose text starts with the total PA
                                ' devices label. With the installed Nex0 counted, its whole text
                                ' must be that label followed by ": 1 / 1".
                                paCount = Controls(f).OfType(Of StatusStrip).SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text.StartsWith(Txt.ACSItotalPAdevices)).Text
                            End Sub)
            Assert.Equal(Txt.ACSItotalPAdevices & ": 1 / 1", paCount)
            Assert.Empty(TestApp.Answered())           ' no wrong model refused, no change left to lose
            ' Single requires the table to keep one device. Its description must be the retyped
            ' one, and its type must still be NEX0.
            Assert.Equal({"Nexo 3", "NEX0"}, Ctrl().DLLReference.NeoConfig.zalrovio.devicesV2.Select(Function(d) {d.description, d.type.ToString()}).Single())
        Finally
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MicsEditorCopyOfAMicKeepsItsOwnButtonModes()
        Try
            OpenMicsPageWith(1, NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA, "")
            ApplyMicsEditor(Sub(f)
                                Dim g = clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.frmZalrovioMicsEditor._dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo
                                Dim tool = Function(text As String) Controls(f).OfType(Of ToolStrip).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = text)
                                ClickCell(g, 1, 0)
                                ' Queued before the click, so the dialog that Duplicar opens is
                                ' answered OK, giving one copy.
                                TestApp.Answer(DialogResult.OK)         ' one copy
                                tool(Txt.Duplicar).PerformClick()
                                ' Row 1 is the copy. BeginEdit(True) selects the cell's text, so
                                ' the typed 2 replaces it.
                                g.CurrentCell = g.Rows(1).Cells(1)      ' the copy's address, typed: 2
                                g.BeginEdit(True)
                                TypeKeys(g.EditingControl, "2")
                                ' Back on row 0, the original at address 1, before all its buttons
                                ' are set to group mode.
                                ClickCell(g, 1, 0)                      ' the mic copied
                                tool(Txt.ACSIbotonesTodosGrupo).PerformClick()
                            End Sub)
            ' Ordered by address, 1 then 2. Distinct().Single() requires all 64 modes of each
            ' device to agree and throws otherwise. The original must end True and the copy False,
            ' so the copy does not share the original's modes.
            Dim modes = Ctrl().DLLReference.NeoConfig.zalrovio.devicesV2.OrderBy(Function(d) d.addr).Select(Function(d) d.btnInGroupMode.Distinct().Single()).ToArray()
            Assert.Equal({True, False}, modes)
        Finally
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MicsEditorClosedWithItsChangesLostLeavesTheButtonModesOfTheTable()
        Dim done As Boolean
        Try
            OpenMicsPageWith(1, NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA, "")
            TestApp.Answered()
            ' The editor opens modally, so this handler does the user's work inside it.
            TestApp.OnWindow = Sub(f)
                                   ' done limits the handler to the first window, so the warning
                                   ' dialog or any later window is not driven again.
                                   If done Then Return
                                   done = True
                                   ClickCell(clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.frmZalrovioMicsEditor._dgZalrovioDevsConfig.frmListDatagrid.dgvShowInfo, 1, 0)
                                   Controls(f).OfType(Of ToolStrip).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = Txt.ACSIbotonesTodosGrupo).PerformClick()
                                   ' Queued so that the lose-changes warning brought up by closing
                                   ' is answered Yes.
                                   TestApp.Answer(DialogResult.Yes)      ' close and lose the changes
                                   f.Close()
                               End Sub
            clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.pOpenZalrovioMicsEditor(clsFormZalrovioMicsEditor.ACSINET_ZALROVIO_EDITOR_TAB.ZALROVIO_LOCAL_BUS)
            Assert.True(Said(Txt.AvisoZalrovioPerderCambios))
            ' The group mode set inside the editor was discarded, so the table's 64 modes stay all
            ' False.
            Assert.Equal({False}, Ctrl().DLLReference.NeoConfig.zalrovio.devicesV2.Single().btnInGroupMode.Distinct())
        Finally
            TestApp.OnWindow = Nothing
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub NeoInfoToolbarKeepsItsBoxesEachTimeItIsShown()
        Try
            NewSystem()
            OpenPage("DEVext", clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_CONFIG)
            OpenPage("DEVctrl", clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_CONFIG)
            ' The extension's page is shown a second time after the controller's, which is the
            ' case the box checks below cover.
            OpenPage("DEVext", clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_CONFIG)
            Dim bar = clsNEOcGUI.frmMain.viewProps.viewNeoInfo.frmNeoInfoDatagrid.tsToolBar
            Dim boxes = bar.Items.OfType(Of ToolStripControlHost).ToArray()
            Assert.Equal(5, boxes.Length)      ' model, IP, range check box, range from and to
            ' Every hosted box's control must still sit in this bar after the page has been shown
            ' again.
            Assert.All(boxes, Sub(b) Assert.Same(bar, b.Control.Parent))
        Finally
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PazcPageAddsEditsControllersChecksAddressesIsSavedAndReachesTheUnit()
        Dim units As Process() = Nothing
        Try
            NewSystem()
            OpenPage("DEVaccPAZC", clsFrmPropertyFiltersView.FILTER_DEV_PAZC_CONFIG)
            ' "x" is refused as a wrong address. Address 0 in zone 3 is then added, and address 0
            ' again in zone 4 is refused as taken.
            hGui_PAZCconfig("x", "1", "Hall", True)
            Assert.True(Said(Txt.ErrorDireccionVCCincorrecta))
            hGui_PAZCconfig("0", "3", "Hall", True)
            hGui_PAZCconfig("0", "4", "Hall", True)
            Assert.True(Said(Txt.ErrorDireccionVCCocupada))
            TestApp.Pump(1200)
            Assert.Contains("Hall", Shown())
            ' The same address 0 with Lobby in zone 2 updates the existing controller rather than
            ' adding a second one, as the Single check after Reopen requires.
            hGui_PAZCconfig("0", "2", "Lobby", False)
            TestApp.Pump(1200)
            Assert.Contains("Lobby", Shown())       ' the list shows the updated controller
            Reopen()
            With Ctrl().DLLReference.NeoConfig.vcc.Single()
                Assert.Equal({"0", "2", "Lobby"}, {CStr(.addr), CStr(.zoneId), .info})
            End With
            units = GoOnline()
            hGui_PAZCconfig("5", "1", "Bar", True)
            ' Added while online; the unit's table must hold address 5 among its controllers.
            Assert.Contains(5, ReadBack(CtrlIp).vcc.Select(Function(v) CInt(v.addr)))
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub Aes67TransmissionPageOfTheControllerTakesAClickAndAnEditAfterTheExtensionsPage()
        Try
            NewSystem(STR_SYS_EXT_4500_L_PLUS, True)
            OpenPage(Ext().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOEXT_AES67_TRANSMISSION)
            ' Opening the controller's page after the extension's must replace the extension's
            ' rows in the shared grid, or the row indexes below would point elsewhere.
            OpenPage(Ctrl().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_AES67_TRANSMISSION)   ' the extension's rows go
            Dim g = clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.frmDatagrid.dgvShowInfo
            g.CurrentCell = g.Rows(2).Cells(2)      ' a click on private mode's value
            g.BeginEdit(True)
            CType(g.EditingControl, ComboBox).SelectedIndex = 0     ' Habilitado
            ' Moving the current cell ends the edit and commits it. The configuration is checked
            ' straight after, with no pump.
            g.CurrentCell = g.Rows(6).Cells(1)      ' a click elsewhere
            Assert.True(Ctrl().DLLReference.NeoConfig.zm.cnBroadcast.privateMode)
        Finally
            Close(Nothing)
        End Try
    End Sub

    ''' <summary>Keys typed into a numeric box (a cell's editor or a window's), as its text box gets them from the window system.</summary>
    Private Shared Sub TypeKeys(nud As Control, text As String)
        ' WndProc is protected on Control, so it is reached by reflection and invoked on the inner
        ' TextBox directly. A control with no TextBox child makes First throw.
        Dim tb = nud.Controls.OfType(Of TextBox).First(), wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each ch In text
            For Each msg In {&H100, &H102, &H101}      ' WM_KEYDOWN, WM_CHAR, WM_KEYUP
                ' The character code goes in WParam for all three messages. For digits it equals
                ' the key code, so "5" serves as both key and character. Reading tb.Handle creates
                ' the window handle if it does not exist yet.
                wndProc.Invoke(tb, {Message.Create(tb.Handle, msg, New IntPtr(AscW(ch)), IntPtr.Zero)})
            Next
        Next
    End Sub

    <Fact>
    Public Sub Aes67TransmissionPageOfTheControllerTakesATypedStreamId()
        Try
            NewSystem(STR_SYS_EXT_4500_L_PLUS, True)
            TestApp.Wait(Function() General.Sistema.SysStatus.SysCtrlActive)      ' the page opens editable
            OpenPage(Ctrl().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_AES67_TRANSMISSION)
            Dim g = clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.frmDatagrid.dgvShowInfo
            g.CurrentCell = g.Rows(3).Cells(2)      ' a double click on the stream id's value (1, the least)
            ' BeginEdit(True) selects the current 1, so the typed 7 replaces it rather than giving
            ' 17.
            g.BeginEdit(True)
            TypeKeys(g.EditingControl, "7")
            ClickCell(g, 1, 6)                      ' a click elsewhere
            Assert.Equal(7US, Ctrl().DLLReference.NeoConfig.zm.cnBroadcast.bundle)
            ' The row titled with the stream id label must show the new value as well.
            Assert.Contains("7", Row(Txt.AES67IdStreamTransmision))
        Finally
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub CobranetSourcesPageDropsTheRemovedSourceOfTheFirstRow()
        Try
            OpenPage(NewSystem().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_COBRANET_SOURCES)
            hGui_NeoCobranetAddSource("Radio", "", "100", "1", "", "")
            hGui_NeoCobranetAddSource("Music", "", "101", "2", "", "")
            TestApp.Pump(1200)
            Assert.Contains("Radio", Shown())
            ' Radio's id is looked up by name. Radio fills the first row, and its removal must
            ' take that row off the list while Music stays.
            hGui_NeoCobranetRemoveSource(Ctrl().DLLReference.NeoConfig.zm.sources_cn.First(Function(s) s.name = "Radio").id.ToString)
            TestApp.Pump(1200)
            Assert.DoesNotContain("Radio", Shown())
            Assert.Contains("Music", Shown())
        Finally
            Close(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub Aes67SourcesPageRefusesAMissingStreamIdOutsideTheAdvancedMode()
        Try
            OpenPage(NewSystem(STR_SYS_EXT_8250_PLUS, True).Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_AES67_SOURCES)
            ' Both a missing id and an empty one are tried, and each must be refused with the
            ' bundle message.
            For Each streamId In {Nothing, ""}        ' the add row's identifier left empty; its hidden address and port are sent along
                hGui_NeoCobranetAddSource("Stream", "", streamId, "1", "239.69.0.10", "5004")
                Assert.True(Said(Txt.ErrorBundleNoEspecificado))
            Next
            ' Neither refused attempt may leave a source behind.
            Assert.Empty(Ctrl().DLLReference.NeoConfig.zm.sources_cn)
        Finally
            Close(Nothing)
        End Try
    End Sub
End Class

Imports NEOc
Imports R = NEOc.My.Resources.StringResources
Imports C = NEOc.clsFormZoneList.COLS
Imports T = NEOc.clsFormZoneList.ItemTypeToShow

''' <summary>Helpers of the zone and message tests: a project with a controller on a unit stand-in, the PA/VA list, windows.</summary>
Public MustInherit Class PageHelp
    ''' <summary>New project with one controller at ip; online: linked, reading the unit's values.</summary>
    Friend Shared Function NewProject(ip As String, online As Boolean) As NEO
        hGui_CloseProject(False)        ' left open by a test that failed
        hGui_NewProject()
        hGui_AddNewEquipment("neomaster", ip, STR_SYS_CTRL_8060)
        TestApp.Pump(1000)      ' the page shown refreshes; its wait notice would refuse the link's question
        ' Waits, 15 s at most by Wait's default, until the program's shared dialog is hidden.
        TestApp.Wait(Function() Not clsNEOcGUI.frmDialog.Visible)
        Dim ctrl = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        ' When online, the controller is marked linked and hGui_ImportSystemFromProject runs. The
        ' test waits for the Online work mode, then pumps so the unit's values come in.
        If online Then
            ctrl.Linked = True
            hGui_ImportSystemFromProject()
            TestApp.Wait(Function() General.Sistema.WorkMode = Sys.WorkingMode.Online)
            TestApp.Pump(1500)
        End If
        ' Setup dialogs are dropped, so each test's Answered sees only its own.
        TestApp.Answered()
        Return ctrl
    End Function

    Friend Shared Sub ShowList(type As T, Optional key As String = "")
        ' Shows the Zones item list filtered to the given item type and key; the pump lets the
        ' grid fill.
        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, key, False, True, type)
        TestApp.Pump(1500)
    End Sub

    ''' <summary>Texts of cells of the PA/VA list row with this id ("0009", "EMIC"), once the list is refreshed; Nothing when there is no such row.</summary>
    Friend Shared Function Cells(id As String, ParamArray cols As C()) As String()
        TestApp.Pump(1500)
        ' The id is in the first cell. FormattedValue gives the text as displayed, for example
        ' "-10 dB" rather than the number.
        Dim r = clsNEOcGUI.frmMain.viewProps.viewZoneList.frmZoneListDatagrid.dgvShowInfo.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(x) CStr(x.Cells(0).Value) = id)
        Return If(r Is Nothing, Nothing, cols.Select(Function(c) CStr(r.Cells(c).FormattedValue)).ToArray())
    End Function

    ''' <summary>The unit's values, read as another program would read them.</summary>
    Friend Shared Function ReadBack(ip As String) As MELDAREL.Device.NEO240EN.sNEO240EN_NEO_CONFIG
        Using d As New MELDAREL.Device.NEO240EN()
            ' A second, offline connection to the unit's port waits for OnDate before reading
            ' NeoConfig. The device is disposed on leaving Using.
            d.foConnect(ip, 60000, False, "test")
            d.pSetOnline(False)
            TestApp.Wait(Function() d.OnDate)
            Return d.NeoConfig
        End Using
    End Function

    ''' <summary>Saves the project to a file, closes it and opens it again; returns its controller.</summary>
    Friend Shared Function SaveAndReopen() As NEO
        ' Saves under a unique temp name through fbSaveAs, with no dialog, then closes without a
        ' question and reopens. The controller returned is the reopened one, so its values come
        ' from the file.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "h14-" & Guid.NewGuid.ToString("N") & ".neoc")
        appModel.fbSaveAs(file)
        hGui_CloseProject(False)
        hGui_OpenProject(file)
        IO.File.Delete(file)
        Return General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
    End Function

    ''' <summary>
    ''' Depth first, each control before its children, keeping those of type TC.
    ''' </summary>
    Friend Shared Function Ctls(Of TC As Control)(c As Control) As List(Of TC)
        Dim l As New List(Of TC)
        For Each x As Control In c.Controls
            If TypeOf x Is TC Then l.Add(CType(x, TC))
            l.AddRange(Ctls(Of TC)(x))
        Next
        Return l
    End Function

    ''' <summary>Clicks the tool bar button of a window with this text.</summary>
    Friend Shared Sub Click(f As Control, text As String)
        Ctls(Of ToolStrip)(f).SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = text).PerformClick()
    End Sub

    ''' <summary>Answers a file dialog (Mono's) with this path.</summary>
    Friend Shared Sub AnswerFileDialog(f As Form, path As String)
        ' The second ComboBox found depth first is used as the file-name box.
        Ctls(Of ComboBox)(f)(1).Text = path
        Ctls(Of Button)(f).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
    End Sub

    ''' <summary>Runs open (which shows modal windows); each window is handed once to act.</summary>
    Friend Shared Sub WithWindows(open As Action, act As Action(Of Form))
        ' The answering thread hands a modal window on every pass while it stays open. The set
        ' makes act run only on each window's first pass.
        Dim seen As New HashSet(Of Form)
        TestApp.OnWindow = Sub(f) If seen.Add(f) Then act(f)
        Try
            open()
        Finally
            TestApp.OnWindow = Nothing
        End Try
    End Sub
End Class

Public Class ZoneTests
    Inherits PageHelp
    <Fact>
    Public Sub ZonesEditedOnlineShowInTheListReadBackFromTheUnitAndStayInTheProject()
        TestApp.Start()
        ' The unit listens at the same address NewProject gives the controller. It is killed in
        ' Finally even when an assertion fails, and NewProject closes any project left open.
        Dim unit = TestApp.StartUnit("127.0.14.1")
        Try
            NewProject("127.0.14.1", True)
            ShowList(T.Zone)
            hGui_AddZone()
            ' The zone added gets id 0009 and the name Z09.
            Assert.Equal("Z09", Cells("0009", C.NAME)(0))
            hGui_ZoneEditNameDesc("0009", "Hall", "Main hall")
            hGui_ZoneEditVolume("0009", "-10 " & R.DecibeliosAbr)
            hGui_ZoneEditVolumeVA("0009", True, "-20")
            hGui_ZoneEditMute("0009", True)
            hGui_ZoneEditDisarm("0009", True)
            hGui_MultiZoneEditRouting({"0001", "0009"}, "2:S02")
            hGui_DeleteZones({"0008"})
            ' The disarmed state appears only with the unit's next status, hence the wait.
            TestApp.Wait(Function() Cells("0009", C.STATUS)(0) = R.Desarmada)     ' the state comes with the unit's next status
            Assert.Equal({"Hall", "Main hall", "-10 dB", "True", "-20 dB", "True", R.Desarmada, "2:S02"},
                         Cells("0009", C.NAME, C.DESC, C.GAIN, C.USE_GAIN_VA, C.GAIN_VA, C.MUTE, C.STATUS, C.SOURCE))
            Assert.Equal("2:S02", Cells("0001", C.SOURCE)(0))
            Assert.Null(Cells("0008", C.NAME))
            ' Read from the unit: name Hall, gain -10, mute and disarmed True, and source 2 from
            ' the routing "2:S02".
            Dim z = ReadBack("127.0.14.1").zm.zones.Single(Function(x) x.id = 9)
            Assert.Equal({"Hall", "-10", "True", "True", "2"}, {z.name, CStr(z.gain), CStr(z.mute), CStr(z.disarmed), CStr(z.source)})
            ' After saving and reopening, the VA gain of -20 is also kept in the project.
            z = SaveAndReopen().DLLReference.NeoConfig.zm.zones.Single(Function(x) x.id = 9)
            Assert.Equal({"Hall", "-10", "-20"}, {z.name, CStr(z.gain), CStr(z.gainVA)})
            ' None of these edits may show a dialog.
            Assert.Empty(TestApp.Answered())
            hGui_CloseProject(False)
        Finally
            unit.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ZoneEditorGivesTheZoneOutputChannelsAndOverrides()
        TestApp.Start()
        Dim ctrl = NewProject("127.0.14.1", False)
        ShowList(T.Zone)
        hGui_AddZone()
        ' The same zone editor opens twice, once for channels and once for overrides. Each time
        ' the first two rows of its first grid are added and applied.
        For Each kind In {R.Canales, R.Override}
            WithWindows(Sub() clsNEOcGUI.frmMain.viewProps.viewZoneList.pOpenZoneEditor("0009", kind),
                        Sub(f)
                            Dim system = Ctls(Of DataGridView)(f)(0)
                            system.ClearSelection()
                            system.Rows(0).Selected = True : system.Rows(1).Selected = True
                            Click(f, R.Añadir)
                            Click(f, R.Aplicar)
                        End Sub)
        Next
        ' Zone 9 now lists channels 0001 and 0002, and zone 1 has lost them. The first two
        ' overrides point to zone 9, and the third keeps zone 3.
        Assert.Equal("0001 0002", Cells("0009", C.NUM_CHS)(0))
        Assert.Equal("", Cells("0001", C.NUM_CHS)(0))
        Assert.Equal({9, 9, 3}, ctrl.DLLReference.NeoConfig.ioPins.ov.Take(3).Select(Function(o) CInt(o.zoneId)))
        ' Restoring the default zone configuration removes zone 9 and shows exactly one warning.
        hGui_SetDefaultZoneConfig()
        Assert.Null(Cells("0009", C.NAME))
        Assert.Equal(R.AvisoConfiguracionZonasPorDefecto, TestApp.Answered().Single())
        hGui_CloseProject(False)
    End Sub

    <Fact>
    Public Sub ZoneGroupsAreSentFromTheEditorAndListedAGroupWithNoZonesToo()
        TestApp.Start()
        Dim ctrl = NewProject("127.0.14.1", False)
        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZoneGroups, True)
        ' The second group has an empty item list, to prove that a group with no zones is still
        ' listed and saved.
        Dim groups = {New MELDAREL.Device.NEO240EN.stGROUP_CONFIG With {.id = 1, .desc = "Floor", .itemIdList = {1, 2}},
                      New MELDAREL.Device.NEO240EN.stGROUP_CONFIG With {.id = 2, .desc = "Empty", .itemIdList = {}}}
        WithWindows(Sub() clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pOpenZoneGroupsEditor(),
                    Sub(f) clsNEOcGUI.raiseZoneGroupsSetConfig(groups, False))
        TestApp.Pump(1500)
        ' The group list is the visible grid with five columns: id in cell 0, description in cell
        ' 2 and the zones, joined by ", ", in cell 3.
        Dim list = Ctls(Of DataGridView)(clsNEOcGUI.frmMain).First(Function(g) g.Visible AndAlso g.ColumnCount = 5)
        Assert.Equal({"1|Floor|1, 2", "2|Empty|"}, list.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & "|" & r.Cells(2).Value & "|" & r.Cells(3).Value))
        Assert.Equal(2, SaveAndReopen().DLLReference.NeoConfig.zm.groups.Length)
        hGui_CloseProject(False)
    End Sub

    <Fact>
    Public Sub AudioSourcesAndChannelsEditedShowInTheirLists()
        TestApp.Start()
        Dim ctrl = NewProject("127.0.14.1", False)
        ShowList(T.AudioSource)
        hGui_AudioSourceEditNameDesc("0002", "CD", "player")
        hGui_AudioSourceEditVolume("0002", "-6")
        hGui_AudioSourceEditMute("0002", True)
        Assert.Equal({"CD", "-6 dB", "True"}, Cells("0002", C.NAME, C.GAIN, C.MUTE))
        ' Channel lists are keyed by the controller, and the microphone input's id is the EMIC
        ' resource text.
        ShowList(T.ChIn, ctrl.Key)
        hGui_ChEditNameDesc(R.EMIC, T.ChIn, "Desk", "")
        hGui_ChEditVolumeVA(R.EMIC, T.ChIn, True, "-3")
        hGui_ChInEditLSE(R.EMIC, True)
        hGui_ChEditMultiMute({"0001", R.EMIC}, T.ChIn, True)
        Assert.Equal({"Desk", "True", "-3 dB", "True", "True"}, Cells(R.EMIC, C.NAME, C.USE_GAIN_VA, C.GAIN_VA, C.LSE, C.MUTE))
        ShowList(T.ChOut, ctrl.Key)
        hGui_ChEditVolume("0004", T.ChOut, "-12")
        hGui_ChOutEditLoud("0004", "True")
        hGui_ChEditEq("0004", T.ChOut, True)
        hGui_ChOutEnableAmpChSup(ctrl.Key, "0004", True)
        ' Output 8 is first made a spare, so that "Canal 8" can then be chosen as the spare of
        ' output 4.
        hGui_ChOutEditSetAsSpareChannel("0008", True, ctrl.Key)
        hGui_ChOutEditSpareChannel("0004", R.Canal & " 8", ctrl.Key)
        Assert.Equal({"-12 dB", "True", "True", "True", R.Canal & " 8"}, Cells("0004", C.GAIN, C.LOUD, C.EQ, C.ENABLE_AMP_CH_SUP, C.SPARE_CH))
        Assert.Equal("True", Cells("0008", C.IS_SPARE_CH)(0))
        ' Exactly one warning is expected: the channel-assigned-to-zone text with 8 in both
        ' places.
        Assert.Equal(String.Format(R.AvisoCanalAsignadoZona, 8, 8), TestApp.Answered().Single())
        hGui_CloseProject(False)
    End Sub

    ''' <summary>Opens the EQ editor of an output and hands its window to act.</summary>
    Private Shared Sub EqEditor(ch As String, act As Action(Of Form))
        WithWindows(Sub() clsNEOcGUI.frmMain.viewProps.viewZoneList.pOpenEqEditor(ch, T.ChOut), act)
    End Sub

    ''' <summary>Selects the EQ file of that name in the editor's file list, loads it and applies.</summary>
    Private Shared Sub LoadEqFile(f As Form, name As String)
        ' The file list is the grid with three columns, with names in cell 1.
        Dim files = Ctls(Of DataGridView)(f).First(Function(x) x.ColumnCount = 3)
        files.ClearSelection()
        files.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(1).Value) = name).Selected = True
        Click(f, R.Cargar)
        Click(f, R.Aplicar)
    End Sub

    Private Shared Function Bands(ch As String) As String()
        ' Each band comes back as an object array, joined with ";" so that whole bands compare as
        ' strings.
        Dim c As New Collection
        hGui_RequestChEqBands(ch, T.ChOut, c)
        Return c.Cast(Of Object()).Select(Function(b) String.Join(";", b)).ToArray()
    End Function

    <Fact>
    Public Sub AnEqCurveSavedToAFileAndLoadedOnAnotherChannelGivesTheSameBands()
        TestApp.Start()
        NewProject("127.0.14.1", False)
        ShowList(T.ChOut)
        Dim name = "h14eq" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Try
            EqEditor("0004", Sub(f)
                                 ' The Save As dialog is answered with the bare name. The editor
                                 ' window sets band 1 to peaking, 1000 Hz, Q 2, gain 6 and band 2
                                 ' to high pass, then saves and applies.
                                 If TypeOf f IsNot frmWindowTemplate Then AnswerFileDialog(f, name) : Return
                                 Dim g = Ctls(Of DataGridView)(f).First(Function(x) x.ColumnCount = 10)
                                 g.Rows(0).Cells(1).Value = R.EqFilterPeaking
                                 g.Rows(0).Cells(2).Value = 1000D : g.Rows(0).Cells(3).Value = 2D : g.Rows(0).Cells(4).Value = 6D
                                 g.Rows(1).Cells(1).Value = R.EqFilterHighPass
                                 Click(f, R.GuardarComo & R.PuntosSuspensivos)
                                 Click(f, R.Aplicar)
                             End Sub)
            ' Loading the saved file on output 5 must give it the same bands as output 4.
            EqEditor("0005", Sub(f) LoadEqFile(f, name))
            Assert.StartsWith("1;" & R.EqFilterPeaking & ";1000;2;6;", Bands("0004")(0))
            Assert.StartsWith("2;" & R.EqFilterHighPass & ";", Bands("0004")(1))
            Assert.Equal(Bands("0004"), Bands("0005"))
            Assert.Empty(TestApp.Answered())
        Finally
            ' The file is written in DEFAULT_EQ_FILES_FULLPATH under the name given, with the .eq
            ' extension.
            IO.File.Delete(IO.Path.Combine(DEFAULT_EQ_FILES_FULLPATH, name & ".eq"))
        End Try
        hGui_CloseProject(False)
    End Sub

    <Fact>
    Public Sub EqFilesOfTheTextFormatLoadAsPeakBandsAndOtherFilesAreRefused()
        TestApp.Start()
        NewProject("127.0.14.1", False)
        ShowList(T.ChOut)
        Dim good = "h14eqt" & Guid.NewGuid.ToString("N").Substring(0, 8), bad = good & "x"
        ' Seven text lines of frequency|Q|gain: i=1 gives "100|150|-3" and i=7 gives "700|150|3".
        ' The bad file has one line with only two fields.
        IO.File.WriteAllLines(IO.Path.Combine(DEFAULT_EQ_FILES_FULLPATH, good & ".eq"), Enumerable.Range(1, 7).Select(Function(i) (i * 100) & "|150|" & (i - 4)))
        IO.File.WriteAllText(IO.Path.Combine(DEFAULT_EQ_FILES_FULLPATH, bad & ".eq"), "100|150")
        Try
            For Each file In {bad, good}
                ' The bad file is loaded first and refused with one error; a new editor then loads
                ' the good one.
                EqEditor("0003", Sub(f) LoadEqFile(f, file))
            Next
            Assert.Equal(R.ErrorFicheroNoValido, TestApp.Answered().Single())
            ' A Q of 150 in the file reads back as 1,5 in the program's culture. Band 1 is
            ' expected as "1;peaking;100;1,5;-3", and only the first five fields are compared.
            Assert.Equal(Enumerable.Range(1, 7).Select(Function(i) i & ";" & R.EqFilterPeaking & ";" & (i * 100) & ";1,5;" & (i - 4)),
                         Bands("0003").Select(Function(b) String.Join(";", b.Split(";"c).Take(5))))
        Finally
            For Each file In {good, bad} : IO.File.Delete(IO.Path.Combine(DEFAULT_EQ_FILES_FULLPATH, file & ".eq")) : Next
        End Try
        hGui_CloseProject(False)
    End Sub

    <Fact>
    Public Sub GainCellsAreEditedWithinTheLimitsOfTheirKindAndTheUnitRefusesAVolumeBeyondItsOwn()
        TestApp.Start()
        Dim ctrl = NewProject("127.0.14.1", False)
        ' Edits the gain of a row as a user does (after a text cell) and gives the editor's range.
        Dim edit = Function(id As String, v As Decimal)
                       ' The name cell is entered and left before the gain is edited, as a user
                       ' does. The NumericUpDown editor's range is returned as "min..max".
                       Dim g = clsNEOcGUI.frmMain.viewProps.viewZoneList.frmZoneListDatagrid.dgvShowInfo
                       Dim r = g.Rows.Cast(Of DataGridViewRow).First(Function(x) CStr(x.Cells(0).Value) = id)
                       g.CurrentCell = r.Cells(C.NAME) : g.BeginEdit(True) : g.EndEdit()
                       g.CurrentCell = r.Cells(C.GAIN) : g.BeginEdit(True)
                       Dim n = CType(g.EditingControl, NumericUpDown)
                       n.Value = v : g.NotifyCurrentCellDirty(True) : g.EndEdit()
                       Return n.Minimum & ".." & n.Maximum
                   End Function
        ShowList(T.ChIn, ctrl.Key)
        ' Each kind has its own range: inputs -100..10, outputs -100..0 and zones -100..100.
        Assert.Equal("-100..10", edit("0001", -3))
        ShowList(T.ChOut)
        Assert.Equal("-100..0", edit("0001", -4))
        ShowList(T.Zone)
        Assert.Equal("-100..100", edit("0001", -12))
        ' output 1 is in zone 1: its level is its own plus the zone's
        Assert.Equal({-3, -4, -16, -12}, {CInt(ctrl.DLLReference.NeoConfig.zm.sources(0).gain), CInt(ctrl.DLLReference.NeoConfig.zm.outputs(0).localGain), CInt(ctrl.DLLReference.NeoConfig.zm.outputs(0).gain), CInt(ctrl.DLLReference.NeoConfig.zm.zones(0).gain)})
        ' 50 lies inside the zone editor's range, but the unit refuses it. The error is shown, and
        ' the gain stays -12 in both the configuration and the list.
        edit("0001", 50)
        Assert.Equal(R.ErrorOperandosInvalidos, TestApp.Answered().Single())
        Assert.Equal(-12, ctrl.DLLReference.NeoConfig.zm.zones(0).gain)
        Assert.Equal("-12 dB", Cells("0001", C.GAIN)(0))
        hGui_CloseProject(False)
    End Sub

    <Fact>
    Public Sub RoutingOffersNoneAndTheLocalSourcesAndDecodesTheChosenOne()
        TestApp.Start()
        Dim ctrl = NewProject("127.0.14.1", False)
        ' Offered as "n:name", with none first. Collection is 1-based, so inputs(5) is "4:S04" and
        ' inputs(1) is "0:" followed by the none text.
        Dim inputs As New Collection
        hGui_RequestAvailableAudioInputs(inputs)
        Assert.Equal({"0:" & R.Ninguna, "1:S01", "2:S02", "3:S03", "4:S04", "5:S05"}, inputs.Cast(Of String))
        ShowList(T.Zone)
        hGui_ZoneEditRouting("0003", inputs(5))
        ' zones is 0-based, so zones(2) is zone 0003.
        Assert.Equal(4, ctrl.DLLReference.NeoConfig.zm.zones(2).source)
        Assert.Equal("4:S04", Cells("0003", C.SOURCE)(0))
        hGui_ZoneEditRouting("0003", inputs(1))
        Assert.Equal("0:" & R.Ninguna, Cells("0003", C.SOURCE)(0))
        hGui_CloseProject(False)
    End Sub

    <Fact>
    Public Sub AnEqFileCutShortIsRefusedAndTheChannelKeepsItsBands()
        TestApp.Start()
        NewProject("127.0.14.1", False)
        ShowList(T.ChOut)
        Dim name = "h14eqc" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' only the first of the seven 31-byte bands of the binary format: peaking, 1000 Hz, Q 2, 6 dB
        Dim band = {CByte(160)}.Concat(BitConverter.GetBytes(1000UI)).Concat(BitConverter.GetBytes(2.0F)).Concat(BitConverter.GetBytes(CShort(6))).Concat(New Byte(19) {})
        IO.File.WriteAllBytes(IO.Path.Combine(DEFAULT_EQ_FILES_FULLPATH, name & ".eq"), band.ToArray())
        ' The bands are read before loading, so the refusal can be shown to leave them unchanged.
        Dim before = Bands("0006")
        Try
            EqEditor("0006", Sub(f) LoadEqFile(f, name))
            Assert.Equal(R.ErrorFicheroNoValido, TestApp.Answered().Single())
            Assert.Equal(before, Bands("0006"))
        Finally
            IO.File.Delete(IO.Path.Combine(DEFAULT_EQ_FILES_FULLPATH, name & ".eq"))
        End Try
        hGui_CloseProject(False)
    End Sub

    <Fact>
    Public Sub AnOutputVolumeTakesTheGainOfItsOwnZoneOnceAnEarlierZoneIsDeleted()
        TestApp.Start()
        Dim ctrl = NewProject("127.0.14.1", False)
        ShowList(T.ChOut, ctrl.Key)
        hGui_DeleteZones({"0001"})
        ' Zones 3 and 4 get different gains. Output 3 taking zone 4's -20 by position would give
        ' -30 instead of the -16 expected.
        hGui_ZoneEditVolume("0003", "-6")
        hGui_ZoneEditVolume("0004", "-20")
        hGui_ChOutEditOutputVolume("0003", "-10 " & R.DecibeliosAbr)
        ' output 3 is in zone 3, now second in the unit's zone list: -10 of its own, -16 with the zone's -6
        Dim o = ctrl.DLLReference.NeoConfig.zm.outputs(2)
        Assert.Equal({-10, -16}, {CInt(o.localGain), CInt(o.gain)})
        Assert.Empty(TestApp.Answered())
        hGui_CloseProject(False)
    End Sub
End Class

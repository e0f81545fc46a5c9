Imports NEOc
Imports Txt = NEOc.My.Resources.StringResources

''' <summary>Linking the project with the units (export, import, unlink, backup file, live state), on 127.0.13.x.</summary>
Public Class LinkTests

    ''' <summary>A new project with a controller the discovery window has added from its unit (linked).</summary>
    Private Shared Function NewProject(ip As String) As NEO
        TestApp.Start()
        hGui_NewProject()
        ' The final True adds the controller as the discovery window finds it, so the project
        ' counts it as linked to its unit. LinkingNeedsAControllerLinkedToItsUnit adds one without
        ' it, and import and export are then refused.
        hGui_AddNewEquipment("neomaster", ip, STR_SYS_CTRL_8060, True)
        Dim main = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        ' Waits for both the library connection and the closing of the wait notice, because the
        ' main window ignores clicks while that notice is up.
        Wait(Function() main.DLLReference.Connected AndAlso Ready())
        ' Drains the messages shown during setup, so the test's first Answered call returns only
        ' the messages of its own steps.
        TestApp.Answered()
        Return main
    End Function

    Private Shared Sub CloseProject(ParamArray units As Process())
        ' Unlinks only while still Online, so the unit is left unlinked before the project closes.
        ' A test that already went Offline, or that has no project, skips this step.
        If General.Sistema IsNot Nothing AndAlso General.Sistema.WorkMode = Sys.WorkingMode.Online Then hGui_UnlinkSystemFromProject()
        hGui_CloseProject(False)
        ' Drops any window handler a test installed, so it cannot act on the windows of the next
        ' test.
        TestApp.OnWindow = Nothing
        TestApp.Answered()
        For Each u In units
            If Not u.HasExited Then u.Kill()
        Next
    End Sub

    ''' <summary>No wait notice of the pages up (the main window takes no clicks while there is).</summary>
    Private Shared Function Ready() As Boolean
        Return Not clsNEOcGUI.frmDialog.Visible
    End Function

    <Fact>
    Public Sub ExportUploadsTheProjectToEveryUnitAndLogsEachResult()
        Dim units = {TestApp.StartUnit("127.0.13.1"), TestApp.StartUnit("127.0.13.2", 3)}
        Try
            Dim main = NewProject("127.0.13.1")
            ' The extension is added by hand at the second unit's address. The export log must
            ' still end with Ok for it.
            hGui_AddNewEquipment("neoextension", "127.0.13.2", COMBO_OPS_SYS_EXT_MODELS(1))
            ' The place is changed only in the project before the export, so reading it back from
            ' the unit shows that the export wrote it.
            hGui_NeoInfoEditPlace(main.Key, "Hall")
            Dim log As String = Nothing
            ' The export result window is caught when it opens: the texts of its rich text boxes
            ' are joined by line feeds, then the window is closed so the export call can return.
            TestApp.OnWindow = Sub(f)
                                   log = String.Join(vbLf, DevicePages.Controls(f).OfType(Of RichTextBox).Select(Function(r) r.Text))
                                   f.Close()
                               End Sub
            TestApp.Answer(DialogResult.Yes, DialogResult.No)   ' export (with factory reset); no backup file
            hGui_ExportSystemFromProject()

            Assert.Equal(Sys.WorkingMode.Online, General.Sistema.WorkMode)
            Assert.Equal("Hall", DevicePages.ReadBack("127.0.13.1").deviceInfo.place)
            Dim lines = log.Split(CChar(vbLf)).Select(Function(l) l.Trim()).ToList()
            For Each ip In {"127.0.13.1", "127.0.13.2"}
                Assert.Equal(Txt.Ok, lines(lines.FindIndex(Function(l) l.StartsWith("- " & ip)) + 1))
            Next
            Assert.Contains(Txt.VlanConfiguracionEstablecidaCorrectamente, log)
        Finally
            CloseProject(units)
        End Try
    End Sub

    <Fact>
    Public Sub ImportShowsTheUnitsValues()
        Dim unit = TestApp.StartUnit("127.0.13.3")
        Try
            ' A second connection, acting as another console, sets the unit's place to Lobby
            ' before the project exists, so the unit and the project start out different.
            Using other As New MELDAREL.Device.NEO240EN()   ' the unit as another console left it
                other.foConnect("127.0.13.3", 60000, False, "other")
                other.pSetOnline()
                Wait(Function() other.OnDate())
                other.foSetPlace("Lobby", True)
            End Using
            Dim main = NewProject("127.0.13.3")
            ' The project is given Hall. After the import, the page must show Lobby and no Hall,
            ' which proves the unit's values replaced the project's.
            hGui_NeoInfoEditPlace(main.Key, "Hall")

            hGui_ImportSystemFromProject()

            Assert.Equal(Sys.WorkingMode.Online, General.Sistema.WorkMode)
            DevicePages.OpenPage(main.Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_CONFIG)
            Assert.Contains("Lobby", DevicePages.Shown())
            Assert.DoesNotContain("Hall", DevicePages.Shown())
        Finally
            CloseProject(unit)
        End Try
    End Sub

    <Fact>
    Public Sub UnlinkKeepsTheValuesOnDateAndLaterEditsStayInTheProjectOnly()
        Dim unit = TestApp.StartUnit("127.0.13.4")
        Try
            Dim main = NewProject("127.0.13.4")
            hGui_ImportSystemFromProject()
            hGui_NeoInfoEditPlace(main.Key, "Hall")
            ' While still linked, this gives the Hall edit time to reach the unit before the
            ' unlink.
            TestApp.Pump(1500)

            hGui_UnlinkSystemFromProject()
            Assert.Equal("Hall", main.DLLReference.NeoConfig.deviceInfo.place)
            ' This edit comes after the unlink. The asserts below expect it in the project's
            ' configuration only, while the unit still reads back Hall.
            hGui_NeoInfoEditPlace(main.Key, "Stage")

            Assert.Equal(Sys.WorkingMode.Offline, General.Sistema.WorkMode)
            Assert.Equal("Stage", main.DLLReference.NeoConfig.deviceInfo.place)
            Assert.Equal("Hall", DevicePages.ReadBack("127.0.13.4").deviceInfo.place)
        Finally
            CloseProject(unit)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectBackupUploadedThenDownloadedIsTheSameFileAndCanBeRemoved()
        Dim unit = TestApp.StartUnit("127.0.13.5")
        ' The file name is unique per run, so a leftover or parallel file cannot match the byte
        ' comparison by chance.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "h13-" & Guid.NewGuid.ToString("N") & ".neoc")
        Try
            Dim main = NewProject("127.0.13.5")
            hGui_UploadProjectBackup()
            Assert.Contains(Txt.TransferenciaArchivoCorrecta, TestApp.Answered())

            ' The save dialog is answered by typing the path into its editable combo box (the one
            ' that is not DropDownList) and clicking Save.
            TestApp.OnWindow = Sub(f)
                                   Dim all = DevicePages.Controls(f).ToList()
                                   all.OfType(Of ComboBox).First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = file
                                   all.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                               End Sub
            hGui_DownloadProjectBackup()
            Assert.Contains(Txt.TransferenciaArchivoCorrecta, TestApp.Answered())
            ' The downloaded file must equal, byte for byte, the local prjcfg.bkp in the program's
            ' temp files folder.
            Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(DEFAULT_TEMP_FILES_FULLPATH, "prjcfg.bkp")), IO.File.ReadAllBytes(file))

            hGui_RemoveProjectBackup()
            Assert.Contains(Txt.FicheroEliminadoCorrectamente, TestApp.Answered())
            ' After the removal, the device library's own check on the unit's card must report
            ' API_RESULT_NO_FILE.
            Assert.Equal(MELDAREL.Device.NEO240EN.NEO_RESULT.API_RESULT_NO_FILE, CType(main.DLLReference.foCheckFileExistsOnEtx("prjcfg.bkp")("state"), MELDAREL.Device.NEO240EN.NEO_RESULT))
        Finally
            CloseProject(unit)
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub StoppedUnitTurnsItsLedsAndMarkOfflineWithinTheProgramsTimeout()
        Dim unit = TestApp.StartUnit("127.0.13.6")
        Try
            Dim main = NewProject("127.0.13.6")
            hGui_ImportSystemFromProject()
            Dim f = clsNEOcGUI.frmMain
            Dim node = f.viewEquipment.tvEquipment.Nodes.Find(main.Key, True).Single()
            ' All three LEDs are checked only after the data-updated LED turns on. A "+" suffix on
            ' the tree node's image key marks the unit as online.
            Wait(Function() f._lblSysData_Updated.BackColor = f.COLOR_LED_ON)
            Assert.Equal({f.COLOR_LED_ON, f.COLOR_LED_ON}, {f._lblSysCtrl_Online.BackColor, f._lblSysLink_State.BackColor})
            Assert.EndsWith("+", node.ImageKey)

            ' Killing the process makes the unit stop answering without any unlink from the
            ' project.
            unit.Kill()
            Wait(Function() f._lblSysCtrl_Online.BackColor = f.COLOR_LED_OFF)   ' discovery forgets a unit after 10 s

            ' The online and data LEDs go off, but the link-state LED stays on because the project
            ' itself was never unlinked. The node turns "-", and the availability check now
            ' reports no controller connection.
            Assert.Equal({f.COLOR_LED_OFF, f.COLOR_LED_OFF, f.COLOR_LED_ON}, {f._lblSysCtrl_Online.BackColor, f._lblSysData_Updated.BackColor, f._lblSysLink_State.BackColor})
            Assert.EndsWith("-", node.ImageKey)
            Assert.Equal(API_RESULT.NO_SYSTEM_CONTROLLER_CONNECTION, CType(fcCheckNeoMasterAvailable()("state"), API_RESULT))
        Finally
            CloseProject(unit)
        End Try
    End Sub

    <Fact>
    Public Sub LinkingNeedsAControllerLinkedToItsUnit()
        TestApp.Start()
        hGui_NewProject()
        Wait(AddressOf Ready)
        TestApp.Answered()
        Try
            ' With no controller at all, the check reports not installed. After a hand-added
            ' controller it reports OK even though that controller is not linked, and SysUpdating
            ' turns the result into updating.
            Assert.Equal(API_RESULT.NO_SYSTEM_CONTROLLER_INSTALLED, CType(fcCheckNeoMasterAvailable()("state"), API_RESULT))
            hGui_ExportSystemFromProject()
            Assert.Equal({Txt.NoHayNeoMaster}, TestApp.Answered())

            hGui_AddNewEquipment("neomaster", "127.0.13.7", STR_SYS_CTRL_8060)   ' added by hand: not linked
            hGui_ImportSystemFromProject()
            hGui_ExportSystemFromProject()
            ' Import and export each give the same not-linked message, and neither changes the
            ' mode from Offline.
            Assert.Equal({Txt.ControladorDelSistemaNoVinculado, Txt.ControladorDelSistemaNoVinculado}, TestApp.Answered())
            Assert.Equal(Sys.WorkingMode.Offline, General.Sistema.WorkMode)
            Assert.Equal(API_RESULT.OK, CType(fcCheckNeoMasterAvailable()("state"), API_RESULT))
            General.Sistema.SysStatus.SysUpdating = True
            Assert.Equal(API_RESULT.SYSTEM_CONTROLLER_UPDATING, CType(fcCheckNeoMasterAvailable()("state"), API_RESULT))
        Finally
            ' The flag is reset in Finally, so a failed assert cannot leave it set.
            General.Sistema.SysStatus.SysUpdating = False
            CloseProject()
        End Try
    End Sub

    <Fact>
    Public Sub ExportRefusesFirmwareBelow140AndAsksAbove304()
        Dim unit = TestApp.StartUnit("127.0.13.8")
        Dim fw = IO.Path.GetTempFileName()
        Try
            Dim main = NewProject("127.0.13.8")
            For Each version In {"1.39", "3.05"}
                ' Each pass writes a one-line firmware file with the 8060 model and the version
                ' under test. The wait on ApVer confirms that the unit reports "8060-<version>"
                ' before the export.
                IO.File.WriteAllText(fw, "NEOFW 8060 " & version & vbLf)
                main.DLLReference.foSetNEOFirmwareUpdate(fw)
                Wait(Function() main.DLLReference.ApVer = "8060-" & version AndAlso Ready())
                ' The 1.39 run gets one queued answer, and the 3.05 run gets a second answer for
                ' the warning about a firmware higher than expected.
                If version = "1.39" Then TestApp.Answer(DialogResult.Yes) Else TestApp.Answer(DialogResult.Yes, DialogResult.No)
                hGui_ExportSystemFromProject()
                ' Neither run ends linked: 1.39 is refused, and 3.05 stops at the answered
                ' warning.
                Assert.Equal(Sys.WorkingMode.Offline, General.Sistema.WorkMode)
                Dim shown = TestApp.Answered()
                Assert.Equal(version = "1.39", shown.Any(Function(t) t.Contains(Txt.ErrorVersionDeFirmwareNoCompatible & ": 8060-1.39")))
                Assert.Equal(version = "3.05", shown.Any(Function(t) t.Contains(Txt.AvisoVersionFirmwareMayorQueEsperada)))
            Next
            ' The version is passed as an integer with the dot removed: "1.39" becomes 139 and is
            ' refused, 140 passes, and 0 also passes.
            Assert.False(fbCheckCompatibleEtxFirmware(139))
            Assert.True(fbCheckCompatibleEtxFirmware(140) AndAlso fbCheckCompatibleEtxFirmware(0))
        Finally
            CloseProject(unit)
            IO.File.Delete(fw)
        End Try
    End Sub

    <Fact>
    Public Sub LinkingOffersToSetTheUnitsClockFrom60SecondsOfDrift()
        Dim unit = TestApp.StartUnit("127.0.13.9")
        Try
            Dim main = NewProject("127.0.13.9")
            ' Only the part of the message before its first "{" placeholder is kept, so the match
            ' does not depend on the date values filled in.
            Dim prompt = Txt.AvisoCambioFechaHoraNEO.Substring(0, Txt.AvisoCambioFechaHoraNEO.IndexOf("{"c))
            For Each drift In {55, 65}
                ' The unit's clock is set behind by the drift: 55 s stays under the 60 s
                ' threshold, and 65 s goes over it, so only the second import asks.
                main.DLLReference.foSetTime(Date.Now.AddSeconds(-drift))
                Wait(AddressOf Ready)
                hGui_ImportSystemFromProject()   ' every answer Yes
                Assert.Equal(drift >= 60, TestApp.Answered().Any(Function(t) t.Contains(prompt)))
                Wait(AddressOf Ready)
                ' Unlinking after each pass lets the next import link and check the clock again.
                hGui_UnlinkSystemFromProject()
            Next
            Dim unitTime As Date
            main.DLLReference.foGetDeviceTime(unitTime, 1000)
            ' The 65 s pass was answered Yes, so the unit's clock must now be within 5 s of the
            ' PC's.
            Assert.InRange((Date.Now - unitTime).TotalSeconds, -5, 5)
        Finally
            CloseProject(unit)
        End Try
    End Sub
End Class

Imports NEOc
Imports Txt = NEOc.My.Resources.StringResources

''' <summary>Search System Devices (C4) on 127.0.12.x: the program's own search, whose DataArrival parses each unit
''' stand-in's reply, and what the discovery window does with a found unit.</summary>
Public Class DiscoverTests
    Private Const Ctrl As String = "127.0.12.1", Ext As String = "127.0.12.2"

    ''' <summary>The last reply of each unit that the search parsed (clsDiscover.addDiscovered, also handled by
    ''' the program; the MELDAREL poll's sightings, which carry no key, left out).</summary>
    Private Shared ReadOnly replies As New Concurrent.ConcurrentDictionary(Of String, clsDiscover.sDISCOVERED_DEVICE)

    Private Shared Sub Replied(d As clsDiscover.sDISCOVERED_DEVICE)
        If Not d.ldadisc Then replies(d.ip) = d
    End Sub

    ''' <summary>A new project; the replies of the search are listened to.</summary>
    Private Shared Sub NewProject()
        TestApp.Start()
        hGui_NewProject()
        AddHandler appDiscover.addDiscovered, AddressOf Replied
    End Sub

    ''' <summary>The last reply of the unit at ip (ip Nothing when none came in time).</summary>
    Private Shared Function Seen(ip As String, Optional secs As Integer = 8, Optional notKey As String = Nothing) As clsDiscover.sDISCOVERED_DEVICE
        Dim t = Date.Now.AddSeconds(secs), d As clsDiscover.sDISCOVERED_DEVICE
        Do Until replies.TryGetValue(ip, d) AndAlso d.key <> notKey
            If Date.Now > t Then Return Nothing
            TestApp.Pump(100)
        Loop
        Return d
    End Function

    Friend Shared Function UnitLog(unit As Process) As String
        Dim a = unit.StartInfo.Arguments
        Return IO.File.ReadAllText(IO.Path.Combine(a.Substring(a.IndexOf("--dir """) + 7).Split(""""c)(0), "user.log"))
    End Function

    Friend Shared Sub Close(ParamArray units As Process())
        RemoveHandler appDiscover.addDiscovered, AddressOf Replied
        replies.Clear()
        If General.Sistema IsNot Nothing AndAlso General.Sistema.WorkMode = Sys.WorkingMode.Online Then hGui_UnlinkSystemFromProject()
        hGui_DeviceDiscoverStop()
        hGui_CloseProject(False)
        TestApp.Answered()
        For Each u In units
            u.Kill()
        Next
    End Sub

    <Fact>
    Public Sub FindsUnitsByOneAddressByRangeAndAllWithWhatEachReports()
        Dim units = {TestApp.StartUnit(Ctrl, 0, "Hall"), TestApp.StartUnit(Ext, 3), TestApp.StartUnit("127.0.12.4")}
        Try
            NewProject()
            hGui_DiscoverThis(Ctrl)
            replies.Clear()
            Dim d = Seen(Ctrl)
            Assert.Equal({"neomaster", STR_SYS_CTRL_8060, "00:1E:C0:00:0C:01", "NEO012001", "8060-3.04", "Hall"}, {d.type, d.model, d.mac, d.serial, d.versionFW, d.location})
            Assert.Matches("^[0-9a-f]{8}-[0-9a-f-]{27}$", d.key)        ' the unit had none: the program gave it one
            Assert.Equal(Ctrl, ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("DiscoverRemoteIp2").Value)
            Assert.Null(Seen(Ext, 3).ip)

            hGui_DiscoverFromHereToThere("127.0.12.3", Ctrl)
            replies.Clear()
            Assert.Equal({"neoextension", STR_SYS_EXT_8250}, {Seen(Ext).type, Seen(Ext).model})
            Assert.Null(Seen("127.0.12.4", 3).ip)

            hGui_DiscoverAll()
            Assert.Equal(STR_SYS_CTRL_8060, Seen("127.0.12.4").model)
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub IdentifiesMovesAndFactoryResetsAFoundUnit()
        Dim unit = TestApp.StartUnit("127.0.12.5", 3)
        Try
            NewProject()
            hGui_DiscoverFromHereToThere("127.0.12.5", "127.0.12.6")
            Dim d = Seen("127.0.12.5")
            hGui_IdentifyDevice(d.mac, d.ip)
            Dim said = unit.StandardOutput.ReadLineAsync()      ' what the unit stand-in prints
            Do While said.Wait(5000) AndAlso Not said.Result.StartsWith("IDENTIFY")
                said = unit.StandardOutput.ReadLineAsync()
            Loop
            Assert.True(said.IsCompleted)
            TestApp.Answered()

            TestApp.Answer(DialogResult.Yes)
            hGui_ChangeDeviceIP(d.mac, d.ip, "127.0.12.6")
            Assert.Contains(String.Format(Txt.AvisoDiscoverCambiarIP, d.ip, "127.0.12.6"), TestApp.Answered())
            Assert.Equal(d.mac, Seen("127.0.12.6").mac)

            TestApp.Answer(DialogResult.Yes)
            hGui_DiscoverFactoryReset(d.mac, "127.0.12.6")
            Assert.Equal(d.mac, Seen("127.0.12.6", notKey:=d.key).mac)  ' without a key after the reset: given a new one
        Finally
            Close(unit)
        End Try
    End Sub

    <Fact>
    Public Sub ImportsAControllerAddsAnExtensionAndAssignsUnitsToTheProject()
        Dim units = {TestApp.StartUnit(Ctrl), TestApp.StartUnit(Ext, 3)}
        Try
            NewProject()
            hGui_DiscoverFromHereToThere(Ctrl, Ext)
            Dim dc = Seen(Ctrl), de = Seen(Ext)
            TestApp.Answered()
            ' a unit found is the project's device of its kind, whose words are the program's language (the window's "Link")
            Assert.True(fvCheckNeoDescriptions(dc.description, Txt.Controller) AndAlso fvCheckNeoDescriptions(de.description, Txt.Extension))
            Assert.False(fvCheckNeoDescriptions(dc.description, Txt.Extension))
            hGui_ImportSystemFromDevice(dc)                 ' joins the project, which is then linked to read its unit
            Dim main = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            Assert.Equal({Ctrl, dc.key, dc.serial}, {main.IP, main.Key, main.DLLReference.NeoConfig.deviceInfo.serial})
            Assert.Equal(Sys.WorkingMode.Online, General.Sistema.WorkMode)

            hGui_AddNewLiveEquipment(de)
            Dim extension = General.Sistema.Equipment.OfType(Of NEOExtension).Single()
            Assert.Equal(de.key, extension.Key)
            Assert.NotEmpty(clsNEOcGUI.frmMain.viewEquipment.tvEquipment.Nodes.Find(extension.Key, True))
            Assert.Equal(Ext, String.Join(".", DevicePages.ReadBack(Ctrl).flexnetSlaves.Single().IP))

            hGui_UnassignLiveEquipment(main.Key)
            Assert.False(main.Linked)
            Assert.Equal(Ctrl, String.Join(".", main.DLLReference.NeoConfig.ethConfig.ip))   ' set when it was added
            TestApp.Pump(1500)                              ' the wait notice of going off line goes
            TestApp.Answer(DialogResult.Yes)
            hGui_AssignLiveEquipment(dc, main.Key)
            Assert.Equal({dc.key, dc.serial}, {main.Key, main.DLLReference.NeoConfig.deviceInfo.serial})    ' the serial: set by the assignment
            Assert.True(main.Linked)

            hGui_UnlinkExtension(Ext)
            Assert.Contains("flexnet unlink from controller", UnitLog(units(1)))
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub ImportsANeoPlusSystemWithItsPlusExtension()
        Dim units = {TestApp.StartUnit("127.0.12.10", 1), TestApp.StartUnit("127.0.12.11", 4)}     ' NEO8060+, NEO8250+
        Try
            NewProject()
            hGui_DiscoverFromHereToThere("127.0.12.10", "127.0.12.11")
            Dim dc = Seen("127.0.12.10"), de = Seen("127.0.12.11")
            hGui_ImportSystemFromDevice(dc)
            hGui_AddNewLiveEquipment(de)                    ' the controller's FlexNet table takes it
            hGui_CloseProject(False)
            hGui_NewProject()                               ' a new project imports the system again: with its extension
            replies.Clear()
            hGui_DiscoverThis("127.0.12.10")
            hGui_ImportSystemFromDevice(Seen("127.0.12.10"))
            TestApp.Wait(Function() General.Sistema.Equipment.OfType(Of NEOExtension).Any())
            Assert.Equal({"127.0.12.11", "neoextensionplus"}, General.Sistema.Equipment.OfType(Of NEOExtension).Select(Function(x) {x.IP, x.Type}).Single())
        Finally
            Close(units)
        End Try
    End Sub

    ''' <summary>Opens the discovery window, does act in it once, then closes it.</summary>
    Private Shared Sub InWindow(act As Action(Of Form))
        Dim done As Boolean
        TestApp.OnWindow = Sub(f)
                               If done Then Return
                               done = True
                               Try
                                   act(f)
                               Finally
                                   f.Close()
                               End Try
                           End Sub
        Try
            hGui_DeviceDiscoverShowWindow()
        Finally
            TestApp.OnWindow = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub ProjectListOfTheWindowShowsABusAddressAndPriorityOnlyForTheMicrophone()
        Try
            NewProject()
            hGui_AddNewEquipment("neomaster", "127.0.12.20", STR_SYS_CTRL_8060)
            hGui_AddNewEquipment("mpsmic", "", "")                     ' a microphone, then an extension
            hGui_AddNewEquipment("neoextension", "127.0.12.21", STR_SYS_EXT_8250)
            TestApp.Answered()
            Dim keys = General.Sistema.Equipment.Cast(Of IEquipment).Select(Function(x) x.Key).ToList()
            Dim rows As New Dictionary(Of String, String())             ' type: bus address and priority shown
            InWindow(Sub(f)
                         For Each r In DevicePages.Controls(f).OfType(Of DataGridView).SelectMany(Function(g) g.Rows.Cast(Of DataGridViewRow))
                             If keys.Contains(CStr(r.Cells(1).Value)) Then rows(CStr(r.Cells(0).Value)) = {CStr(r.Cells(2).Value), CStr(r.Cells(3).Value)}
                         Next
                     End Sub)
            Assert.Equal({"0", "0"}, rows("mpsmic"))
            Assert.Equal({"", ""}, rows("neoextension"))
            Assert.Equal({"", ""}, rows("neomaster"))
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub AModelTypedInTheWindowIsAddedToTheProject()
        Try
            NewProject()
            hGui_AddNewEquipment("neomaster", "127.0.12.20", STR_SYS_CTRL_8060)
            TestApp.Answered()
            InWindow(Sub(f)
                         Dim add = DevicePages.Controls(f).OfType(Of ToolStrip).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = Txt.AñadirEquipo & ":")
                         Dim model = add.Owner.Items.OfType(Of ToolStripComboBox).Single()
                         add.Owner.Items.OfType(Of ToolStripTextBox).Single().Text = "127.0.12.21"
                         model.SelectedIndex = -1                               ' the model is typed: no item of the list is chosen
                         model.ComboBox.SelectedText = COMBO_OPS_SYS_EXT_MODELS(0)
                         Assert.Equal(-1, model.SelectedIndex)
                         add.PerformClick()
                     End Sub)
            Assert.Equal("127.0.12.21", General.Sistema.Equipment.OfType(Of NEOExtension).Single().IP)
        Finally
            Close()
        End Try
    End Sub
End Class

Imports NEOc
Imports MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES
Imports Txt = NEOc.My.Resources.StringResources

''' <summary>Equipment added and removed by hand from the Equipment tree's context menu (C5), and the reset of a
''' unit's software (C6), on 127.0.12.x.</summary>
Public Class DeviceTests
    ''' <summary>
    ''' These flags reach the non-public instance members used below: the tree's click handler and
    ''' the menu field.
    ''' </summary>
    Private Const Flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    ''' <summary>Right-clicks the tree node with this name: the items of the menu the program shows.</summary>
    Private Shared Function Menu(name As String) As ToolStripItemCollection
        Dim tree = clsNEOcGUI.frmMain.viewEquipment
        Dim node = tree.tvEquipment.Nodes.Find(name, True)(0)
        ' Calling the protected OnNodeMouseClick with the right button runs the tree's own
        ' handler, which shows the menu. The point lies 5 pixels inside the node's bounds.
        GetType(TreeView).GetMethod("OnNodeMouseClick", Flags).Invoke(tree.tvEquipment, {New TreeNodeMouseClickEventArgs(node, MouseButtons.Right, 1, node.Bounds.X + 5, node.Bounds.Y + 5)})
        TestApp.Pump(300)
        ' Every node opens the same cmsDevices strip, read here from its private field.
        Dim menuStrip = CType(GetType(clsFrmTreeEquipment).GetField("cmsDevices", Flags).GetValue(tree), ContextMenuStrip)
        Assert.True(menuStrip.Visible)
        Return menuStrip.Items
    End Function

    Private Shared Function All(items As ToolStripItemCollection) As IEnumerable(Of ToolStripItem)
        ' Lists each item followed by all the items under it, at every depth.
        Return items.Cast(Of ToolStripItem).SelectMany(Function(i) {i}.Concat(If(TypeOf i Is ToolStripMenuItem, All(CType(i, ToolStripMenuItem).DropDownItems), {})))
    End Function

    ''' <summary>Clicks the command (not a sub-menu) with this text.</summary>
    Private Shared Sub Click(items As ToolStripItemCollection, text As String)
        ' A sub-menu and its command can share a text. Since an item comes before its drop-down
        ' items, Last picks the command.
        All(items).Last(Function(i) i.Text = text).PerformClick()
    End Sub

    Private Shared Sub TypeIp(text As String)
        ' The address box sits in the shared menu strip, so an address typed here is used by the
        ' next add from any node's menu.
        Menu("DEVext").OfType(Of ToolStripTextBox).Single().Text = text
    End Sub

    <Fact>
    Public Sub TreeMenuAddsAndRemovesEquipmentWithTheProgramsChecks()
        TestApp.Start()
        hGui_NewProject()
        ' Drains the messages of project creation, so each check below sees only its own step's
        ' messages.
        TestApp.Answered()
        Try
            Click(Menu("DEVext"), Txt.AñadirExtension)
            ' An extension cannot be added before a controller exists.
            Assert.Contains(Txt.ErrorExtensionSinControlador, TestApp.Answered())
            TypeIp("127.0.12.9")
            Click(Menu("DEVroot"), Txt.AñadirControlador)
            Dim main = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            Assert.Equal("127.0.12.9", main.IP)
            TypeIp("127.0.12.8")
            Click(Menu("DEVroot"), Txt.AñadirControlador)
            ' A second controller is refused with the maximum-controllers message.
            Assert.Contains(Txt.NMaxNEOMaster, TestApp.Answered())
            ' 300 is out of range for an address part, so the add is refused as an invalid
            ' address.
            TypeIp("127.0.12.300")
            Click(Menu("DEVext"), Txt.AñadirExtension)
            Assert.Contains(Txt.ErrorDireccionIpNoValida, TestApp.Answered())

            TypeIp("127.0.12.7")
            Click(Menu("DEVext"), Txt.AñadirExtension)
            Click(Menu("DEVroot"), Txt.AñadirMicrofonoPA)
            Assert.Empty(TestApp.Answered())
            Dim ext = General.Sistema.Equipment.OfType(Of NEOExtension).Single(), mic = General.Sistema.Equipment.OfType(Of MPS).Single()
            ' Adding the extension puts its address into the controller's FlexNet slave list as
            ' separate parts, joined here for comparison.
            Assert.Equal("127.0.12.7", String.Join(".", main.DLLReference.NeoConfig.flexnetSlaves.Single().IP))

            Click(Menu(ext.Key), Txt.EliminarEquipo)
            ' Removing the extension also clears it from the controller's FlexNet slave list.
            Assert.Empty(main.DLLReference.NeoConfig.flexnetSlaves)
            Assert.Empty(General.Sistema.Equipment.OfType(Of NEOExtension))
            hGui_RemoveEquipment(mic.Key)                   ' a microphone's node has no menu
            ' The queued Yes answers the warning shown when the controller is removed next.
            TestApp.Answer(DialogResult.Yes)
            Click(Menu(main.Key), Txt.EliminarEquipo)
            Assert.Contains(Txt.AvisoEliminarControladorDelSistema, TestApp.Answered())
            ' With the extension and microphone already gone, removing the controller leaves the
            ' project empty.
            Assert.Empty(General.Sistema.Equipment)
            For Each key In {ext.Key, mic.Key, main.Key}
                Assert.Empty(clsNEOcGUI.frmMain.viewEquipment.tvEquipment.Nodes.Find(key, True))
            Next
            TypeIp("127.0.12.9")
            Click(Menu("DEVroot"), Txt.AñadirControlador)        ' the removed controller's address is free again
            Assert.Single(General.Sistema.Equipment)
        Finally
            hGui_CloseProject(False)
        End Try
    End Sub

    <Fact>
    Public Sub BusMicrophonesKeepTheirTypeWhenTheTableIsMadeAgainOrReadBack()
        Dim units As Process() = Nothing
        Try
            NewSystem(plus:=True)
            ' The table gives the bus addresses 1 to 4 one device type each, in the order of the
            ' array.
            Dim table = {MICROPHONE_PA, MICROPHONE_PA_PLUS, MICROPHONE_E, NEO_VIRTUAL_C2}.Select(Function(t, i) New MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO With {
                .addr = CByte(i + 1), .type = t, .installed = True, .description = "", .btnAssignation = {}, .btnInGroupMode = {}}).ToArray()
            ' Resolves each bus address to its equipment and returns that equipment's class, in
            ' address order.
            Dim types = Function() Enumerable.Range(1, 4).Select(Function(a) General.Sistema.getEquipment(Ctrl().GetZALROVIOKeyByAddress(CByte(a))).GetType()).ToArray()
            hGui_Zalrovio2SetConfig(table, Nothing, False, Nothing)        ' as the bus editor applies it: the mics are made again from the table
            Assert.Equal({GetType(MPS), GetType(MPSplus), GetType(FPMic), GetType(VAP1DE)}, types())
            units = GoOnline(True)
            For Each a In {1, 2, 3, 4} : hGui_RemoveEquipment(Ctrl().GetZALROVIOKeyByAddress(CByte(a)), True) : Next
            pCheckZALROVIO(True)                                            ' the unit's table read back
            ' Microphones rebuilt from the table read back from the unit get the same classes as
            ' those made from the local table.
            Assert.Equal({GetType(MPS), GetType(MPSplus), GetType(FPMic), GetType(VAP1DE)}, types())
        Finally
            Close(units)
        End Try
    End Sub

    <Fact>
    Public Sub ResetsTheSoftwareOfAUnitOnlyOnline()
        TestApp.Start()
        ' A single controller unit, started with the default model.
        Dim unit = TestApp.StartUnit("127.0.12.3")
        Try
            hGui_NewProject()
            hGui_AddNewEquipment("neomaster", "127.0.12.3", STR_SYS_CTRL_8060, True)     ' as the discovery window adds a unit
            Dim main = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            Dim t = Date.Now.AddSeconds(10)
            ' Waits up to ten seconds for the unit to connect. The check below does not depend on
            ' the wait succeeding.
            Do Until main.DLLReference.Connected OrElse Date.Now > t
                TestApp.Pump(100)
            Loop
            TestApp.Answered()
            ' While the system is not linked, the menu's reset command is disabled.
            Assert.False(All(Menu(main.Key)).First(Function(i) i.Text = Txt.ResetSoftware).Enabled)
            hGui_ResetNEOdevice(main.Key)
            ' Calling the reset directly is refused as well, with the not-linked message.
            Assert.Contains(Txt.ErrorControladorSistemaNoEnlazado, TestApp.Answered())

            ' Links without uploading the project, and the reset then runs with no message.
            hGui_ChangeSystemLinkState(False, False)
            Click(Menu(main.Key), Txt.ResetSoftware)
            Assert.Empty(TestApp.Answered())
            Assert.Contains("software reset", DiscoverTests.UnitLog(unit))
        Finally
            DiscoverTests.Close(unit)
        End Try
    End Sub

    ''' <summary>Results shown through fsGetErrorText: a stopped unit in the export log and at its reset, a name too long,
    ''' an events file in a format the unit does not take.</summary>
    <Fact>
    Public Sub ResultsTheProgramMeetsShowTheirOwnTextsNotTheUnknownError()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.12.5"), events = IO.Path.GetTempFileName(), log As String = Nothing
        ' The dialog form holds the wait notice; a message is checked only after it has gone.
        Dim ready = Function() Not clsNEOcGUI.frmDialog.Visible      ' no wait notice up (it would take the message's place)
        Try
            hGui_NewProject()
            hGui_AddNewEquipment("neomaster", "127.0.12.5", STR_SYS_CTRL_8060, True)
            hGui_AddNewEquipment("neoextension", "127.0.12.6", COMBO_OPS_SYS_EXT_MODELS(0))      ' its unit is stopped
            TestApp.Wait(Function() General.Sistema.getEquipmentNEO().DLLReference.Connected AndAlso ready())
            ' Copies the text of every rich text box in the export log window and closes the
            ' window, so the export can finish.
            TestApp.OnWindow = Sub(f)
                                   log = String.Join(vbLf, DevicePages.Controls(f).OfType(Of RichTextBox).Select(Function(r) r.Text))
                                   f.Close()
                               End Sub
            TestApp.Answer(DialogResult.Yes, DialogResult.Yes, DialogResult.Yes)   ' export (with factory reset) though a unit is off; stay online after the error
            hGui_ExportSystemFromProject()
            Dim lines = log.Split(CChar(vbLf)).Select(Function(l) l.Trim()).ToList()
            ' The error text is expected on the line right after the stopped unit's entry in the
            ' log.
            Assert.Equal(Txt.ErrorEquipoNoConexion, lines(lines.FindIndex(Function(l) l.StartsWith("- 127.0.12.6")) + 1))
            TestApp.Wait(ready)
            TestApp.Answered()
            hGui_ResetNEOdevice(General.Sistema.Equipment.OfType(Of NEOExtension).Single().Key)
            ' Resetting the stopped extension shows the no-connection text.
            Assert.Contains(Txt.ErrorEquipoNoConexion, TestApp.Answered())
            TestApp.Wait(ready)
            ' A 40-character zone name is refused as too long.
            hGui_ZoneEditNameDesc("1", New String("Z"c, 40), "")
            Assert.Contains(Txt.ErrorNombreMuyLargo, TestApp.Answered())
            IO.File.WriteAllText(events, "not an events file")
            ' The file dialog that the import opens is answered with the invalid events file.
            TestApp.OnWindow = Sub(f) PageHelp.AnswerFileDialog(f, events)
            TestApp.Wait(ready)
            mdlEvents.hGui_EventsImportFromFile()
            Assert.Contains(Txt.ErrorFicheroNoValido, TestApp.Answered())
        Finally
            ' Clearing the handler and deleting the temp file run even when an assertion fails.
            TestApp.OnWindow = Nothing
            DiscoverTests.Close(unit)
            IO.File.Delete(events)
        End Try
    End Sub
End Class

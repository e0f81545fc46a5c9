Imports NEOc
Imports MELDAREL.Device
Imports R = NEOc.My.Resources.StringResources
Imports F = NEOc.clsFrmPropertyFiltersView

''' <summary>Event manager (triggers, conditions, actions, events, edit mode, export and import) and the VA general page.</summary>
Public Class EventTests
    ''' <summary>
    ''' Fetched anew on each call from the active controller, so after a project is closed and
    ''' reopened the assertions read the reopened controller's configuration and not an object kept
    ''' from before.
    ''' </summary>
    Private Shared Function Dll() As NEO240EN
        Return General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference
    End Function

    ''' <summary>New project with one controller at ip; online: linked, reading the unit's values.</summary>
    Private Shared Sub NewProject(ip As String, Optional online As Boolean = False)
        ZoneTests.NewProject(ip, online)
    End Sub

    ''' <summary>The unit's events, read as another program would read them.</summary>
    Private Shared Function OnUnit(ip As String) As NEO240EN.sNEO240EN_EVENTS_STATUS
        ' Reads the unit at ip back independently of the project, so assertions on it show what
        ' the edits really sent to the unit rather than what the program holds locally.
        Return ZoneTests.ReadBack(ip).events
    End Function

    ''' <summary>Runs a job that asks for a file in Mono's file dialog, answering it with path.</summary>
    Private Shared Sub WithFile(job As Action, path As String)
        ' The handler fills the first editable combo (the only one not in DropDownList style,
        ' taken as the file name box) and clicks whichever of Save or Open the dialog shows; First
        ' throws if the dialog has neither, which fails the job.
        TestApp.OnWindow = Sub(f)
                               Dim all = Ctls(f).ToList()
                               all.OfType(Of ComboBox).First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = path
                               all.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                           End Sub
        ' The Finally clears the handler even when the job throws, so a later window in the same
        ' test is not answered with this path.
        Try
            job()
        Finally
            TestApp.OnWindow = Nothing
        End Try
    End Sub
    Private Shared Function Ctls(c As Control) As IEnumerable(Of Control)
        ' Flattens the whole control tree depth first, each control before its children, lazily,
        ' so the window handlers can find a control nested at any depth.
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Ctls(x)))
    End Function

    ''' <summary>Shows a page of the PA/VA events item (a FILTER_VAS_EVENTS_* tag) and lets the timer fill it.</summary>
    Private Shared Function Page(tag As String) As DataGridView
        clsNEOcGUI.frmMain.SetMainFormView(clsFrmMain.MainFormView.PAVA, False)
        ' Selecting the events item first and pumping briefly lets the item's filters exist before
        ' one of them is picked.
        clsNEOcGUI.frmMain.viewPAVA.pSelectEvents()
        TestApp.Pump(300)
        clsNEOcGUI.frmMain.viewProps.viewFilters.pSelectFilter(tag)
        ' The longer pump lets the refresh timer fill the grid before it is returned.
        TestApp.Pump(1500)
        With clsNEOcGUI.frmMain.viewProps
            ' Only triggers, conditions and actions have their own grid; any other tag, such as
            ' FILTER_VAS_EVENTS_CONFIG, falls through to the event list grid.
            Select Case tag
                Case F.FILTER_VAS_EVENTS_TRIGGERS : Return .viewTriggerList.frmTriggerListDatagrid.dgvShowInfo
                Case F.FILTER_VAS_EVENTS_CONDITIONS : Return .viewConditionList.frmConditionListDatagrid.dgvShowInfo
                Case F.FILTER_VAS_EVENTS_ACTIONS : Return .viewActionList.frmActionListDatagrid.dgvShowInfo
            End Select
            Return .viewEventList.frmEventStatusListDatagrid.dgvShowInfo
        End With
    End Function

    ''' <summary>Shows the VA general page of the system's node and lets the timer fill it.</summary>
    Private Shared Sub GeneralPage()
        clsNEOcGUI.frmMain.SetMainFormView(clsFrmMain.MainFormView.PAVA, False)
        ' Node 0 is the tree's root, taken here as the system's node.
        clsNEOcGUI.frmMain.viewPAVA.pSelectNode(clsNEOcGUI.frmMain.viewPAVA.tvPAVA.Nodes(0))
        clsNEOcGUI.frmMain.viewProps.viewFilters.pSelectFilter(F.FILTER_VAS_CONFIG_GENERAL)
        TestApp.Pump(1500)
    End Sub

    ''' <summary>In edit mode: trigger I1 (any input), condition 1 "I1", actions 1 (volume) and 2 (EMG), enabled event 1 with both.</summary>
    Private Shared Sub AddEvent()
        ' Each following item refers to the ones before by id: condition 1 uses trigger code I1,
        ' and event 1 takes condition 1 as entry and actions 1 and 2, so the order of these calls
        ' must stay as is.
        hGui_EventsAddTrigger("", "t1", "d1", R.NivelEntrada, R.Cualquiera, -10, Nothing)
        hGui_EventsAddCondition("I1", "c1", "")
        hGui_EventsAddAction("0", "a1", "ad", R.NivelDeVolumen, R.Zona, New NEO240EN.sT_Action_Volume With {.vol = -10, .zones = {1US, 2US}})
        hGui_EventsAddAction("0", "a2", "", R.IniciarEmergencia, "", New NEO240EN.sT_Action_Enter_EMG)
        ' The timeout "00:30" is what later reads back as to_sec = 30 after the project is saved
        ' and reopened.
        hGui_EventsAddEvent("0", "e1", "ed", True, "50", R.Completo, False, "00:30", False, False, New NEO240EN.sT_EVENT With {.cond_in = 1, .ret = 1, .actions = {1, 2}})
    End Sub

    ''' <summary>Enters edit mode; the page shown again hides its wait message on the next refresh.</summary>
    Private Shared Sub EnterEdit()
        hGui_EnterEventsEditMode()
        TestApp.Pump(1500)
    End Sub

    ''' <summary>On line, waits until the values changed are read back from the unit (a delete needs them on date).</summary>
    Private Shared Sub Settle()
        Dim t0 = Date.Now
        ' Pumps in 100 ms steps and gives up after 5 seconds without failing; if the values never
        ' come on date, the delete that follows shows the outcome.
        Do : TestApp.Pump(100) : Loop Until Dll().OnDate OrElse Date.Now - t0 > TimeSpan.FromSeconds(5)
    End Sub

    Private Shared Sub Close()
        ' Checks Sistema for Nothing because a test can fail before its project exists; False
        ' leaves edit mode discarding unconfirmed edits, so no edit leaks into the project being
        ' closed.
        If General.Sistema IsNot Nothing AndAlso General.Sistema.EventEditActive Then hGui_ExitEventsEditMode(False)
        hGui_CloseProject(False)
        ' Draining the collected answers keeps this test's messages out of the next test's
        ' assertions.
        TestApp.Answered()
    End Sub

    <Fact>
    Public Sub EventConfirmedOfflineStaysInTheProjectAndDiscardedEditsAreThrownAway()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            Page(F.FILTER_VAS_EVENTS_CONFIG)
            EnterEdit()
            Assert.True(General.Sistema.EventEditActive)
            AddEvent()
            ' The event editor (actions page) sends the event back with "undo changes" ticked, and closes.
            Dim shown = 0
            ' Counts each showing of the editor: the first ticks the last check box and clicks
            ' Aplicar, any later one is closed at once, so shown = 1 proves the editor closed
            ' after applying.
            TestApp.OnWindow = Sub(f)
                                   shown += 1
                                   If shown > 1 Then f.Close() : Return
                                   Ctls(f).OfType(Of CheckBox).Last().Checked = True
                                   Ctls(f).OfType(Of ToolStrip).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = R.Aplicar).PerformClick()
                               End Sub
            hGui_EventsEditEventStart(R.Acciones, "1", "e1", "ed", True, False, False, "50", R.Completo, False, "00:30", Dll().NeoConfig.events.eInstalled(0))
            TestApp.OnWindow = Nothing
            Assert.Equal(1, shown)
            ' Applying writes the ticked option onto the installed event itself, before edit mode
            ' is confirmed.
            Assert.True(Dll().NeoConfig.events.eInstalled(0).undoChanges)
            hGui_ExitEventsEditMode(True)
            Assert.False(General.Sistema.EventEditActive)
            ' Confirming offline must raise no message at all.
            Assert.Empty(TestApp.Answered())

            EnterEdit()
            hGui_EventsAddTrigger("", "t2", "", R.GPIOentrada, "G02", Nothing, Nothing)
            hGui_EventsEnableEvent("1", False)
            ' Inside edit mode the new G02 trigger is already installed beside I1.
            Assert.Equal(2, Dll().NeoConfig.events.tInstalled.Length)
            ' Offline, without a connection to the unit, nothing is deleted (the code's message).
            hGui_EventsDeleteTrigger({"G2"})
            Assert.Contains(R.ErrorControladorSistemaNoConexion, TestApp.Answered())
            ' Leaving with False throws away both the added G2 trigger and the disabling of event
            ' 1, as the two assertions after it show.
            hGui_ExitEventsEditMode(False)
            Assert.Equal({"I1"}, Dll().NeoConfig.events.tInstalled.Select(Function(t) t.code))
            Assert.True(Dll().NeoConfig.events.eInstalled(0).enabled)

            ' A unique temporary name keeps parallel or repeated runs from sharing the saved
            ' project.
            Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "h16-" & Guid.NewGuid.ToString("N") & ".neoc")
            appModel.fbSaveAs(file)
            hGui_CloseProject(False)
            hGui_OpenProject(file)
            ' The file is deleted right after it is opened, so everything checked below comes from
            ' the reopened project.
            IO.File.Delete(file)
            Dim ev = Dll().NeoConfig.events
            Assert.Equal("I1", ev.cInstalled.Single().expr)
            Assert.Equal({"a1", "a2"}, ev.aInstalled.Select(Function(a) a.name))
            Assert.Equal(New Byte() {1, 2}, ev.eInstalled.Single().actions)
            Assert.Equal(30, ev.eInstalled(0).to_sec)
            Assert.True(ev.eInstalled(0).undoChanges)
            Dim row = Page(F.FILTER_VAS_EVENTS_CONFIG).Rows(0)
            ' Reads the event row's id, name, entry condition, exit and action list from columns
            ' 0, 2, 7, 8 and 9; FormattedValue checks the text as shown, such as actions 1 and 2
            ' shown as "01 02".
            Assert.Equal({"01", "e1", "01", "V1", "01 02"}, {0, 2, 7, 8, 9}.Select(Function(c) CStr(row.Cells(c).FormattedValue)))
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub EventEditToolbarIsShownWhenTheEventsPageIsOpenedFromTheGeneralPage()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            GeneralPage()
            Dim toolbar = clsNEOcGUI.frmMain.viewProps.tsEventEditMode.tsEventsEditMode
            ' On the general page the event edit toolbar is hidden.
            Assert.False(toolbar.Visible)
            ' As the page appears, before any timer shows the list again.
            clsNEOcGUI.frmMain.viewPAVA.pSelectEvents()
            clsNEOcGUI.frmMain.viewProps.viewFilters.pSelectFilter(F.FILTER_VAS_EVENTS_CONFIG)
            ' There is no pump between the selection and this check, so the toolbar must be made
            ' visible by the selection itself and not by a later timer refresh.
            Assert.True(toolbar.Visible)
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub SelectingAnEventRowEnablesItsButtons()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            Page(F.FILTER_VAS_EVENTS_CONFIG)
            EnterEdit()
            AddEvent()
            ' Showing the page again makes the grid list the event that was just added.
            Dim grid = Page(F.FILTER_VAS_EVENTS_CONFIG)
            grid.ClearSelection()
            grid.Rows(0).Selected = True
            Dim l = clsNEOcGUI.frmMain.viewProps.viewEventList
            Assert.Equal(1, grid.Rows.Count)
            ' All five buttons must be enabled by the selection of a single row.
            Assert.True(l.btnDeleteSelectedEvent.Enabled AndAlso l.btnDuplicateSelectedEvent.Enabled AndAlso l.ddbEnableEvents.Enabled AndAlso
                        l.btnEditSelectedEventConditions.Enabled AndAlso l.btnEditSelectedEventActions.Enabled)
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub EventConfirmedOnlineIsKeptOnTheUnitATriggerInUseIsNotDeletedAndAnEventNotRunningIs()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.16.2")
        Try
            ' True links the project to the running unit, so edits reach it and its values are
            ' read back.
            NewProject("127.0.16.2", True)
            Page(F.FILTER_VAS_EVENTS_TRIGGERS)
            EnterEdit()
            AddEvent()
            hGui_EventsAddTrigger("", "t2", "", R.Tiempo, R.Unico, "08:30:00", Nothing)
            ' The delete needs the values read back on date, so the test waits for that first.
            Settle()
            ' I1 is the entry of enabled event 1, while T2 is used by nothing; the request mixes
            ' both to test a partial delete.
            hGui_EventsDeleteTrigger({"I1", "T2"})
            ' I1 is used by the condition of the enabled event: only T2 goes, once the user agrees.
            Assert.Contains(TestApp.Answered(), Function(t) t.StartsWith(R.AvisoEventosDisparadoresEnUso) AndAlso t.Contains("I1"))
            ' Once the in-use warning is answered, only the unused T2 is removed.
            Assert.Equal({"I1"}, Dll().NeoConfig.events.tInstalled.Select(Function(t) t.code))
            Settle()
            ' Asking again for the in-use trigger alone deletes nothing and ends with the message
            ' that the selected items cannot be deleted.
            hGui_EventsDeleteTrigger({"I1"})
            Assert.Contains(R.AvisoEventosNoSePuedenBorrarElementosSeleccionados, TestApp.Answered())
            hGui_ExitEventsEditMode(True)

            Dim unitEv = OnUnit("127.0.16.2")
            Assert.Equal({"I1"}, unitEv.tInstalled.Select(Function(t) t.code))
            Assert.Equal("e1", unitEv.eInstalled.Single().name)
            Assert.Equal(New Byte() {1, 2}, unitEv.eInstalled(0).actions)

            EnterEdit()
            hGui_EventsAddTrigger("", "t3", "", R.ECIentrada, 4, Nothing, Nothing)
            hGui_ExitEventsEditMode(False)
            ' The ECI trigger added and then discarded never reaches the unit, which keeps only
            ' I1.
            Assert.Single(OnUnit("127.0.16.2").tInstalled)

            ' An event that is not running (in use) is deleted.
            EnterEdit()
            Settle()
            ' Event 1 is enabled but not running, so unlike an in-use trigger it can be deleted.
            hGui_EventsDeleteEvent({"1"})
            hGui_ExitEventsEditMode(True)
            Assert.Empty(OnUnit("127.0.16.2").eInstalled)
        Finally
            Close()
            unit.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub EventsExportedAndImportedIntoAnEmptyProjectGiveTheSameTablesAndFactoryResetEmptiesThem()
        TestApp.Start()
        Dim file1 = IO.Path.Combine(IO.Path.GetTempPath(), "h16-" & Guid.NewGuid.ToString("N") & ".evt")
        ' Appending "2" gives a second name beside the first without another Guid.
        Dim file2 = file1 & "2"
        NewProject("127.0.16.1")
        Try
            Page(F.FILTER_VAS_EVENTS_CONFIG)
            EnterEdit()
            AddEvent()
            ' The export runs in edit mode with the event still unconfirmed, so the file holds the
            ' tables as edited.
            WithFile(AddressOf hGui_EventsExportToFile, file1)
            hGui_ExitEventsEditMode(True)
            Assert.Contains(R.EventosExportadosOk, TestApp.Answered())
            ' Closing here lets the import below start from a new, empty project.
            Close()

            NewProject("127.0.16.1")
            Page(F.FILTER_VAS_EVENTS_CONFIG)
            WithFile(AddressOf hGui_EventsImportFromFile, file1)
            Assert.Contains(R.EventosImportadosOk, TestApp.Answered())
            WithFile(AddressOf hGui_EventsExportToFile, file2)
            ' Equal export texts show that import followed by export reproduces the tables
            ' exactly.
            Assert.Equal(IO.File.ReadAllText(file1), IO.File.ReadAllText(file2))
            Assert.Equal("e1", Page(F.FILTER_VAS_EVENTS_CONFIG).Rows(0).Cells(2).Value)

            hGui_EventsFactoryReset()
            Dim ev = Dll().NeoConfig.events
            ' A factory reset must leave all four tables empty and not merely disabled.
            Assert.Equal({0, 0, 0, 0}, {ev.tInstalled.Length, ev.cInstalled.Length, ev.aInstalled.Length, ev.eInstalled.Length})
        Finally
            Close()
            ' Both files are removed even on failure; File.Delete does not throw when a file is
            ' missing.
            IO.File.Delete(file1) : IO.File.Delete(file2)
        End Try
    End Sub

    <Fact>
    Public Sub ConditionExpressionThatDoesNotParseIsRefusedWithTheProgramsMessage()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            EnterEdit()
            hGui_EventsAddTrigger("", "t1", "", R.NivelEntrada, R.Cualquiera, -10, Nothing)
            hGui_EventsAddTrigger("", "t2", "", R.GPIOentrada, "G02", Nothing, Nothing)
            hGui_EventsAddCondition("I1", "c1", "")
            ' The bad inputs are a trailing operator, an unclosed parenthesis, two codes with no
            ' operator, a code that none of the triggers added here has, and a lone negation.
            For Each bad In {"I1&", "(I1|G2", "I1 G2", "I9", "!"}
                hGui_EventsConditionExpression("1", bad, "c1", "")
                ' Answered drains the messages on each pass, so each bad expression must give
                ' exactly one message on its own.
                Assert.Equal({R.ErrorExpresionNoValida}, TestApp.Answered())
            Next
            hGui_EventsConditionExpression("1", "!(I1|G2)&G2", "c1", "")
            Assert.Empty(TestApp.Answered())
            ' The accepted expression is stored verbatim, negations and parentheses included.
            Assert.Equal("!(I1|G2)&G2", Dll().NeoConfig.events.cInstalled.Single().expr)
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub EachTriggerKindIsBuiltWithItsCodeAndListedWithTheValuesItWasGiven()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            EnterEdit()
            Dim days = COMBO_OPS_WEEKDAYS(1) & " " & COMBO_OPS_WEEKDAYS(3)
            Dim anual = "05 " & clsNEOcGUI.currentCulture.DateTimeFormat.GetMonthName(3)
            ' type, arguments, code, what the list shows (an input above G14 is an ECI input) (an input above G14 is an ECI input)
            Dim kinds As Object()() = {
                New Object() {R.NivelEntrada, R.Cualquiera, -10, Nothing, "I1", New String() {R.Cualquiera, "-10", ""}},
                New Object() {R.Comando, R.UDP, R.ASCII, "hello", "U2", New String() {R.UDP, R.ASCII, "hello"}},
                New Object() {R.Comando, R.RS4851puertoVA, R.HEX, "0A0B", "r3", New String() {R.RS4851puertoVA, R.HEX, "0A0B"}},
                New Object() {R.Fecha, R.Semanal, days, Nothing, "D4", New String() {R.Semanal, days, ""}},
                New Object() {R.Fecha, R.Anual, anual, Nothing, "D5", New String() {R.Anual, anual, ""}},
                New Object() {R.Tiempo, R.Periodo, "10:00:00", "11:30:00", "T6", New String() {R.Periodo, "10:00:00", "11:30:00"}},
                New Object() {R.GPIOentrada, "G03", Nothing, Nothing, "G7", New String() {"G03", "", ""}},
                New Object() {R.GPIOentrada, COMBO_OPS_TRIGGER_GPIO(14), Nothing, Nothing, "e8", New String() {"1", "", ""}, R.ECIentrada},
                New Object() {R.ECIentrada, 3, Nothing, Nothing, "e9", New String() {"3", "", ""}},
                New Object() {R.Evento, "", R.FinalizaEjecución, Nothing, "E10", New String() {"0", R.FinalizaEjecución, ""}},
                New Object() {R.Evento, "", R.EnEjecución, Nothing, "V11", New String() {"0", R.EnEjecución, ""}},
                New Object() {R.ZALROVIO, STR_SCREEN_SYS_MIC_PA, 2, 3, "A12", New String() {STR_SCREEN_SYS_MIC_PA, "2", "3"}},
                New Object() {R.EstadoDelSistema, R.VA, R.Salir, Nothing, "S13", New String() {R.VA, R.Salir, ""}}}
            ' Triggers are added in table order, so the number in each expected code is the table
            ' position plus one, from I1 to S13.
            For Each k In kinds
                hGui_EventsAddTrigger("", "", "", k(0), k(1), k(2), k(3))
            Next
            ' Condition 1 exists before the condition trigger is added, since that trigger names
            ' it as "1:c1".
            hGui_EventsAddCondition("I1", "c1", "")
            hGui_EventsAddTrigger("", "", "", R.Condicion, "1:c1", Nothing, Nothing)
            Assert.Empty(TestApp.Answered())
            ' Sorting by the numeric id in column 0 makes rows(i) the trigger added from kinds(i),
            ' whatever order the grid shows.
            Dim rows = Page(F.FILTER_VAS_EVENTS_TRIGGERS).Rows.Cast(Of DataGridViewRow).OrderBy(Function(r) CInt(r.Cells(0).Value)).ToArray()
            For i = 0 To kinds.Length - 1
                Assert.Equal(kinds(i)(4), rows(i).Cells(1).Value)
                ' Column 4 shows the type; the optional seventh entry gives the type the list
                ' shows when it differs from the type requested.
                Assert.Equal(If(kinds(i).Length > 6, kinds(i)(6), kinds(i)(0)), rows(i).Cells(4).Value)
                ' Cells 5 to 7 are trimmed because shorter values may be padded in the grid.
                Assert.Equal(CType(kinds(i)(5), String()), {5, 6, 7}.Select(Function(c) CStr(rows(i).Cells(c).Value).Trim()))
            Next
            ' The fourteenth trigger, built from condition 1, gets code C14.
            Assert.Equal({"C14", R.Condicion, "1:c1"}, {1, 4, 5}.Select(Function(c) CStr(rows(13).Cells(c).Value)))
            ' A week day that is no day's name leaves nothing to build: the program's message.
            hGui_EventsAddTrigger("", "", "", R.Fecha, R.Semanal, "xx", Nothing)
            Assert.Equal({R.ErrorParametros}, TestApp.Answered())
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub TriggerUsedByEnabledEventsFollowsTheTriggerThroughItsConditionsToTheEnabledEventsOnly()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            EnterEdit()
            AddEvent()
            hGui_EventsAddTrigger("", "t2", "", R.GPIOentrada, "G02", Nothing, Nothing)
            hGui_EventsAddCondition("G2|I1", "c2", "")
            hGui_EventsAddEvent("0", "e2", "", True, "50", R.Completo, False, "00:00", False, False, New NEO240EN.sT_EVENT With {.cond_in = 2, .cond_out = 1, .ret = 2, .actions = {1}})
            ' Calls the private shared function through reflection and turns the Collection it
            ' returns into the ids of the events, as bytes.
            Dim used = Function(id As String) CType(GetType(mdlEvents).GetMethod("fcTriggerUsedByEnabledEvents", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {id}), Collection).Cast(Of Byte)().ToArray()
            ' Trigger 1 (I1) is in condition 1, the entry of event 1 and exit of event 2, and in
            ' condition 2 "G2|I1", the entry of event 2, so both events count: {1, 2}.
            Assert.Equal(New Byte() {1, 2}, used("1"))
            ' Trigger 2 (G2) appears only in condition 2, which only event 2 uses, so only {2}.
            Assert.Equal(New Byte() {2}, used("2"))
            ' Disabling event 2 removes it from both results, leaving {1} for trigger 1 and
            ' nothing for trigger 2.
            hGui_EventsEnableEvent("2", False)
            Assert.Equal(New Byte() {1}, used("1"))
            Assert.Empty(used("2"))
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub ActionEditorApplyRebuildsTheActionAndKeepsItsNameAndDescription()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            EnterEdit()
            AddEvent()
            Page(F.FILTER_VAS_EVENTS_ACTIONS)
            ' The stored action is decoded into its typed structure, which the editor receives as
            ' the action to rebuild.
            Dim act = NEO240EN.fDecodeAction(Dll().NeoConfig.events.aInstalled(0))
            ' The new parameters, True and sources {3, 4}, turn action 1 from a volume change into
            ' a mute by source.
            hGui_EventsEditActionApply("1", R.Mute, R.Fuente, act, New Object() {True, New UShort() {3, 4}})
            Dim a = Dll().NeoConfig.events.aInstalled(0)
            Dim mute As NEO240EN.sT_Action_Mute = NEO240EN.fDecodeAction(a)
            Assert.Equal({"a1", "ad"}, {a.name, a.desc})
            Assert.True(mute.mute)
            Assert.Equal({3US, 4US}, mute.sources)
            ' Rebuilt by source, the mute keeps no zones, even though the old volume action had
            ' zones {1, 2}.
            Assert.Null(mute.zones)
            ' Id 0 is the add row: the action is only built and shown there.
            hGui_EventsEditActionApply("0", R.Retardo, "", New NEO240EN.sT_Action_Delay, {0, 1, 5})
            ' The built delay travels in the Tag of cell (4, 0) of the edit grid, not in the
            ' installed tables.
            Dim delay As NEO240EN.sT_Action_Delay = clsNEOcGUI.frmMain.viewProps.viewActionList.frmActionEditDatagrid.dgvShowInfo(4, 0).Tag
            Assert.Equal({0, 1, 5}, {delay.hours, delay.minutes, delay.seconds}.Select(Function(b) CInt(b)))
            ' The count is still two, so applying on id 0 installed nothing.
            Assert.Equal(2, Dll().NeoConfig.events.aInstalled.Length)
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub VAGeneralOptionsAreSetOnTheControllerAndShownOnThePage()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            GeneralPage()
            ' Key "0001" gets the text of True and key "0005" the Habilitar text; the pump lets
            ' the page refresh before the checks.
            hGui_VAConfigGeneralChange("0001", True.ToString)
            hGui_VAConfigGeneralChange("0005", R.Habilitar)
            TestApp.Pump(1500)
            With Dll().NeoConfig.deviceInfo
                ' Only the two flags that were set are True; the other three keep False.
                Assert.Equal({True, False, False, False, True}, {.PA_MIC_in_VA_Enable, .PA_SRC_in_VA_Enable, .PA_SRC_in_Batt_Enable, .enablePortXAudioOnEMG, .enablePortXDataOnEMG})
            End With
            Dim g = clsNEOcGUI.frmMain.viewProps.viewVAConfigGeneral.frmDatagrid.dgvShowInfo
            ' Rows sorted by column 0 show the same five values, as text, in column 2.
            Assert.Equal({"True", "False", "False", "False", "True"}, g.Rows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Cells(0).Value).Select(Function(r) CStr(r.Cells(2).Value)))
        Finally
            Close()
        End Try
    End Sub

    ''' <summary>Opens event 1 in the conditions editor, picks condition 02 as the entry or exit (button), applies;
    ''' returns how often the editor was shown (a window that stays open is shown again and closed).</summary>
    Private Shared Function ChooseConditionAndApply(ev As NEO240EN.sT_EVENT, button As String) As Integer
        Dim shown = 0
        ' The first showing picks, in the grid whose first row starts with "V1", the row "02",
        ' then clicks the entry or exit button and Aplicar; any later showing is closed, so a
        ' count above 1 means the editor stayed open.
        TestApp.OnWindow = Sub(f)
                               shown += 1
                               If shown > 1 Then f.Close() : Return
                               Dim sys = Ctls(f).OfType(Of DataGridView).First(Function(g) g.Rows.Count > 0 AndAlso CStr(g.Rows(0).Cells(0).Value) = "V1")
                               sys.ClearSelection()
                               sys.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "02").Selected = True
                               Dim items = Ctls(f).OfType(Of ToolStrip).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)).ToList()
                               items.First(Function(i) i.Text = button).PerformClick()
                               items.First(Function(i) i.Text = R.Aplicar).PerformClick()
                           End Sub
        ' The event passed in, and not the installed one, is what the editor opens with.
        hGui_EventsEditEventStart(R.Condiciones, "1", "e1", "ed", True, False, False, "50", R.Completo, False, "00:30", ev)
        TestApp.OnWindow = Nothing
        Return shown
    End Function

    <Fact>
    Public Sub ConditionsEditorPutsTheChosenEntryOverTheUnknownOneOfAnEventAndApplies()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            EnterEdit()
            AddEvent()
            hGui_EventsAddCondition("I1", "c2", "")
            ' Event 1 as stored with entry id 0: the editor shows a "?" entry row and the exit V1.
            Dim ev = Dll().NeoConfig.events.eInstalled(0)
            ' An entry id of 0 matches no condition, so the editor starts with an unknown entry
            ' row.
            ev.cond_in = 0
            Assert.Equal(1, ChooseConditionAndApply(ev, R.CondicionInicio))
            Assert.Empty(TestApp.Answered())
            ' After applying, condition 2 replaces the unknown entry while ret keeps the value 1
            ' set by AddEvent.
            Assert.Equal({2, 1}, {CInt(Dll().NeoConfig.events.eInstalled(0).cond_in), CInt(Dll().NeoConfig.events.eInstalled(0).ret)})
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub ConditionsEditorAddsTheChosenExitWhenTheStoredExitIsUnknownAndApplies()
        TestApp.Start()
        NewProject("127.0.16.1")
        Try
            EnterEdit()
            AddEvent()
            hGui_EventsAddCondition("I1", "c2", "")
            ' Event 1 as stored with exit condition 9, which is not installed: the editor shows the entry row only.
            Dim ev = Dll().NeoConfig.events.eInstalled(0)
            ev.ret = 2
            ' Condition 9 is not installed, so the exit is unknown and the editor lists only the
            ' entry row.
            ev.cond_out = 9
            Assert.Equal(1, ChooseConditionAndApply(ev, R.CondicionFin))
            Assert.Empty(TestApp.Answered())
            With Dll().NeoConfig.events.eInstalled(0)
                ' The entry stays 1, and choosing condition 2 as exit sets ret to 2 and cond_out
                ' to 2.
                Assert.Equal({1, 2, 2}, {CInt(.cond_in), CInt(.ret), CInt(.cond_out)})
            End With
        Finally
            Close()
        End Try
    End Sub
End Class

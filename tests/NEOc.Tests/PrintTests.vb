Imports NEOc
Imports R = NEOc.My.Resources.StringResources
Imports MELDAREL.Device

' Project report (job B5): Project > Print to file, read back with pdftotext (poppler-utils).
Public Class PrintTests

    <Fact>
    Public Sub PrintToFileWritesTheDevicesZonesAndEventsOfTheSavedProject()
        TestApp.Start()
        ' Unique temporary project name, so runs never share a file.
        Dim prj = IO.Path.Combine(IO.Path.GetTempPath(), "informe" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".neoc")
        Try
            hGui_NewProject()
            ' A controller and an extension, each with the first model of its list.
            hGui_AddNewEquipment("neomaster", "127.0.10.3", COMBO_OPS_SYS_CTRL_MODELS(0))
            hGui_AddNewEquipment("neoextension", "127.0.10.4", COMBO_OPS_SYS_EXT_MODELS(0))
            hGui_ZoneEditNameDesc("1", "Vestibulo", "Entrada")
            mdlEvents.hGui_EnterEventsEditMode()
            ' Trigger, condition, action and event are added in that order; the event links the
            ' condition and action added before it.
            mdlEvents.hGui_EventsAddTrigger("", "Disparo1", "", R.NivelEntrada, R.Cualquiera, -10, Nothing)
            mdlEvents.hGui_EventsAddCondition("I1", "Condicion1", "")
            mdlEvents.hGui_EventsAddAction("0", "Accion1", "", R.NivelDeVolumen, R.Zona, New NEO240EN.sT_Action_Volume With {.vol = -10, .zones = {1US}})
            mdlEvents.hGui_EventsAddEvent("0", "Aviso1", "", True, "50", R.Completo, False, "00:00", False, False, New NEO240EN.sT_EVENT With {.cond_in = 1, .ret = 1, .actions = {1}})
            mdlEvents.hGui_ExitEventsEditMode(True)
            ' The Save As dialog is answered with the temporary path, so the report can show the
            ' project's file name.
            TestApp.OnWindow = Sub(f) ProjectTests.SaveAs(f, prj)
            hGui_SaveAsProject()
            Dim text = PrintedText()
            Assert.Contains(IO.Path.GetFileName(prj), text)
            ' The report lists each device as model, a dash and its address.
            Assert.Contains("NEO8060 - 127.0.10.3", text)
            Assert.Contains("NEO8120 - 127.0.10.4", text)
            Assert.Contains("Vestibulo", text)
            Assert.Contains("Aviso1", text)
        Finally
            TestApp.OnWindow = Nothing
            hGui_CloseProject(False)
            IO.File.Delete(prj)
        End Try
    End Sub

    <Fact>
    Public Sub PrintingToFileOverTheProjectsOwnFileThenSavingKeepsTheProjectSaved()
        TestApp.Start()
        Dim prj = IO.Path.Combine(IO.Path.GetTempPath(), "informe" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".neoc")
        Try
            hGui_NewProject()
            hGui_AddNewEquipment("neomaster", "127.0.10.5", COMBO_OPS_SYS_CTRL_MODELS(0))
            TestApp.OnWindow = Sub(f) ProjectTests.SaveAs(f, prj)
            hGui_SaveAsProject()
            ' The overwrite question gets OK; every other window is the save dialog, answered with
            ' the project's own path.
            TestApp.OnWindow = Sub(f) If f.GetType().Name = "MessageBoxForm" Then f.DialogResult = DialogResult.OK Else ProjectTests.SaveAs(f, prj)
            mdlPrintProject.hGui_PrintProject(True)         ' over the project's own file (Mono's question: overwrite)
            TestApp.OnWindow = Nothing
            hGui_SaveProject()
            hGui_CloseProject(False)
            ' Reopening shows the file still holds the project: the controller's address survives
            ' the report written over it.
            hGui_OpenProject(prj)
            Assert.Equal("127.0.10.5", General.Sistema.getEquipmentNEO().IP)
        Finally
            TestApp.OnWindow = Nothing
            hGui_CloseProject(False)
            IO.File.Delete(prj)
        End Try
    End Sub

    <Fact>
    Public Sub PrintingAProjectWithoutControllerGivesTheProgramsMessage()
        TestApp.Start()
        hGui_NewProject()
        TestApp.Answered()
        mdlPrintProject.hGui_PrintProject(True)
        ' Printing with no controller ends in the program's message, not an exception.
        Assert.Contains(R.ErrorControladorSistemaNoInstalado, TestApp.Answered())
        hGui_CloseProject(False)
    End Sub

    ''' <summary>Prints the open project to a pdf file, with no message, and gives the report's text.</summary>
    Private Shared Function PrintedText() As String
        ' Unique temporary report name, deleted in the Finally.
        Dim pdf = IO.Path.Combine(IO.Path.GetTempPath(), "informe" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".pdf")
        Try
            TestApp.OnWindow = Sub(f) ProjectTests.SaveAs(f, pdf)
            TestApp.Answered()
            mdlPrintProject.hGui_PrintProject(True)
            ' No message may be shown by a print that succeeds.
            Assert.Empty(TestApp.Answered())
            ' The trailing "-" has pdftotext write the text to standard output, read back here.
            Dim p = Process.Start(New ProcessStartInfo("pdftotext", "-enc UTF-8 """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8})   ' not the locale's encoding (none under the runner: "Ω" came back as "??")
            Return p.StandardOutput.ReadToEnd()
        Finally
            TestApp.OnWindow = Nothing
            IO.File.Delete(pdf)
        End Try
    End Function

    <Fact>
    Public Sub ReportListsTheBusMicrophoneWithItsAssignedButtonsBesideAMicrophoneOnlyInTheProject()
        TestApp.Start()
        Try
            hGui_NewProject()
            hGui_AddNewEquipment("neomaster", "127.0.10.6", COMBO_OPS_SYS_CTRL_MODELS(0))
            hGui_ZalrovioDevAdd("3", clsFormZalrovioMicsList.ZalrovioModel.MPS)
            Dim neo = General.Sistema.getEquipmentNEO()
            ' Clones the bus devices, so the changes below reach the project only through the
            ' set-config call.
            Dim mics = neo.DLLReference.NeoConfig.zalrovio.devicesV2.Select(Function(d) d.Clone()).ToArray()
            mics(0).description = "Conserjeria"
            ' Index i holds the zone of button i+1, where 0 means not assigned.
            mics(0).btnAssignation = {0, 7}             ' button 1 not assigned, button 2 to zone 7 (as the mic editor keeps them)
            ' 64 entries, all False: no button is in group mode.
            mics(0).btnInGroupMode = New Boolean(63) {}
            ' The bus mode and discovery flag are passed back unchanged.
            hGui_Zalrovio2SetConfig(mics, neo.DLLReference.NeoConfig.zalrovio.busConfiguredMode, neo.DLLReference.NeoConfig.zalrovio.discoverEnabled, Nothing)
            hGui_AddNewEquipment("mpsmic", "", "")      ' a PA microphone of the project that is not on the bus table yet
            Dim text = PrintedText()
            Assert.Contains("Conserjeria", text)
            ' Whitespace between the cells is matched loosely, so column spacing from pdftotext
            ' does not matter; button 2 must read zone 7 as set above.
            Assert.Matches("\s2\s+7\s+" & R.Zona & "\s+3\s+3\s+" & R.Zona & "\s", text)     ' the rows of buttons 2 and 3
        Finally
            hGui_CloseProject(False)
        End Try
    End Sub

    <Fact>
    Public Sub ReportShowsTheNominalImpedanceOfEachLegOfALineMeasuredInAAndBMode()
        Try
            Dim key = NewSystem().Key
            OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_SPKLN)
            hGui_SpeakerLineEnableImpSup(key, "1", R.ImpMedAyB)
            ' Different values per leg (47 for A, 93 for B), so the report must show each one,
            ' with the ohm sign, rather than one value twice.
            hGui_SpeakerLineChangeNomImp(key, "1", "47", IMP_VALUE_PARAM.A)
            hGui_SpeakerLineChangeNomImp(key, "1", "93", IMP_VALUE_PARAM.B)
            Dim text = PrintedText()
            Assert.Contains("47 Ω", text)
            Assert.Contains("93 Ω", text)
        Finally
            hGui_CloseProject(False)
        End Try
    End Sub
End Class

Imports NEOc
Imports R = NEOc.My.Resources.StringResources
Imports MELDAREL.Device

' Project report (job B5): Project > Print to file, read back with pdftotext (poppler-utils).
Public Class PrintTests

    <Fact>
    Public Sub PrintToFileWritesTheDevicesZonesAndEventsOfTheSavedProject()
        TestApp.Start()
        Dim prj = IO.Path.Combine(IO.Path.GetTempPath(), "informe" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".neoc")
        Dim pdf = IO.Path.ChangeExtension(prj, "pdf")
        Try
            hGui_NewProject()
            hGui_AddNewEquipment("neomaster", "127.0.10.3", COMBO_OPS_SYS_CTRL_MODELS(0))
            hGui_AddNewEquipment("neoextension", "127.0.10.4", COMBO_OPS_SYS_EXT_MODELS(0))
            hGui_ZoneEditNameDesc("1", "Vestibulo", "Entrada")
            mdlEvents.hGui_EnterEventsEditMode()
            mdlEvents.hGui_EventsAddTrigger("", "Disparo1", "", R.NivelEntrada, R.Cualquiera, -10, Nothing)
            mdlEvents.hGui_EventsAddCondition("I1", "Condicion1", "")
            mdlEvents.hGui_EventsAddAction("0", "Accion1", "", R.NivelDeVolumen, R.Zona, New NEO240EN.sT_Action_Volume With {.vol = -10, .zones = {1US}})
            mdlEvents.hGui_EventsAddEvent("0", "Aviso1", "", True, "50", R.Completo, False, "00:00", False, False, New NEO240EN.sT_EVENT With {.cond_in = 1, .ret = 1, .actions = {1}})
            mdlEvents.hGui_ExitEventsEditMode(True)
            TestApp.OnWindow = Sub(f) ProjectTests.SaveAs(f, prj)
            hGui_SaveAsProject()
            TestApp.OnWindow = Sub(f) ProjectTests.SaveAs(f, pdf)
            TestApp.Answered()
            mdlPrintProject.hGui_PrintProject(True)
            Assert.Empty(TestApp.Answered())
            Dim p = Process.Start(New ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim text = p.StandardOutput.ReadToEnd()
            Assert.Contains(IO.Path.GetFileName(prj), text)
            Assert.Contains("NEO8060 - 127.0.10.3", text)
            Assert.Contains("NEO8120 - 127.0.10.4", text)
            Assert.Contains("Vestibulo", text)
            Assert.Contains("Aviso1", text)
        Finally
            TestApp.OnWindow = Nothing
            hGui_CloseProject(False)
            IO.File.Delete(prj)
            IO.File.Delete(pdf)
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
            TestApp.OnWindow = Sub(f) If f.GetType().Name = "MessageBoxForm" Then f.DialogResult = DialogResult.OK Else ProjectTests.SaveAs(f, prj)
            mdlPrintProject.hGui_PrintProject(True)         ' over the project's own file (Mono's question: overwrite)
            TestApp.OnWindow = Nothing
            hGui_SaveProject()
            hGui_CloseProject(False)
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
        Assert.Contains(R.ErrorControladorSistemaNoInstalado, TestApp.Answered())
        hGui_CloseProject(False)
    End Sub
End Class

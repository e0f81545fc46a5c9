Imports NEOc
Imports R = NEOc.My.Resources.StringResources

' Project files (jobs B1-B4, A4-A6): new, save as, save, close, open, recent projects, exit, restart, welcome.
Public Class ProjectTests

    ''' <summary>
    ''' Builds a project with three devices and saves it through the Save As dialog. It then closes
    ''' the project and reopens it from the recent list. The device tree, flattened depth first by
    ''' Nodes, must read the same before and after.
    ''' </summary>
    <Fact>
    Public Sub ASavedProjectReopensFromRecentProjectsWithTheSameDevices()
        TestApp.Start()
        ' NewFile gives a fresh temp path each run, so the test never meets a file left by an
        ' earlier run.
        Dim file = NewFile()
        Try
            hGui_NewProject()
            hGui_AddNewEquipment("neomaster", "127.0.10.1", COMBO_OPS_SYS_CTRL_MODELS(0))
            hGui_AddNewEquipment("neoextension", "127.0.10.2", COMBO_OPS_SYS_EXT_MODELS(0))
            hGui_AddNewEquipment("mpsmic", "", "")
            ' ToList takes the snapshot now. The lazy sequence would otherwise be read only after
            ' reopening and would be compared with itself.
            Dim devices = Nodes(clsNEOcGUI.frmMain.viewEquipment.tvEquipment.Nodes).ToList()
            ' The answering thread hands the modal Save As dialog to this handler, which types the
            ' path and clicks Save. Resetting OnWindow straight after means later windows get the
            ' default close.
            TestApp.OnWindow = Sub(f) SaveAs(f, file)
            hGui_SaveAsProject()
            TestApp.OnWindow = Nothing
            Assert.Equal(file, RECENT_PRJS(0))
            Assert.Equal(file, clsNEOcGUI.frmMain.mnuPrincipalRecentProjects.DropDownItems(0).Tag)
            ' Drops the dialog texts gathered so far, so the next assertion sees only what closing
            ' asked.
            TestApp.Answered()
            hGui_CloseProject()                 ' just saved: closes without a question
            Assert.Empty(TestApp.Answered())
            Assert.False(appModel.fbIsProjectOpen)
            hGui_OpenRecentProject(file)
            Assert.Equal(3, General.Sistema.Equipment.Count)
            Assert.Equal(devices, Nodes(clsNEOcGUI.frmMain.viewEquipment.tvEquipment.Nodes))
        Finally
            TestApp.OnWindow = Nothing
            ' Closing without saving, even after a failed assertion, keeps the next test from
            ' finding this project open in the shared program state.
            hGui_CloseProject(False)
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' A rename after saving leaves unsaved changes. The queued Yes answers the save question, and
    ''' reopening the file proves the new name was written.
    ''' </summary>
    <Fact>
    Public Sub ClosingWithChangesAsksToSaveAndYesSavesThem()
        TestApp.Start()
        Dim file = NewSavedProject()
        Try
            General.Sistema.getEquipmentNEO().Name = "Sala"
            TestApp.Answered()
            ' The queue is read by the answering thread; without it the dialog's first button
            ' would be pressed.
            TestApp.Answer(DialogResult.Yes)
            hGui_CloseProject()
            ' Single fails if closing asked more than once. StartsWith allows text after the part
            ' built by Question.
            Assert.StartsWith(Question(file), TestApp.Answered().Single())
            hGui_OpenProject(file)
            Assert.Equal("Sala", General.Sistema.getEquipmentNEO().Name)
        Finally
            hGui_CloseProject(False)
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' Exit and restart must each ask the save question. The two queued Cancels answer them in
    ''' order, and the project and main window must both stay.
    ''' </summary>
    <Fact>
    Public Sub ExitAndRestartAskToSaveChangesAndCancelKeepsTheProject()
        TestApp.Start()
        Dim file = NewSavedProject()
        Try
            General.Sistema.getEquipmentNEO().Name = "Sala"
            TestApp.Answered()
            ' One Cancel for each question; a third dialog would fall back to its first button.
            TestApp.Answer(DialogResult.Cancel, DialogResult.Cancel)
            clsNEOcGUI.raiseExitAppEvent()
            hGui_RestartFromMainMenu()
            Dim asked = TestApp.Answered()
            Assert.Equal(2, asked.Length)
            Assert.All(asked, Sub(t) Assert.StartsWith(Question(file), t))
            Assert.True(appModel.fbIsProjectOpen)
            Assert.True(clsNEOcGUI.frmMain.Visible)
        Finally
            hGui_CloseProject(False)
            IO.File.Delete(file)
        End Try
    End Sub

    ' Welcome > Browse Files with a file that is not a project: the program's message, then the welcome
    ' closes and the program goes on (under Mono its loop never ended when it was disposed from the handler).
    <Fact>
    Public Sub WelcomeBrowseFilesWithAFileThatIsNotAProjectGivesTheProgramsMessage()
        ' The welcome window is itself a frmWindowTemplate and is handed to OnWindow on each pass
        ' while it stays open. The first pass clicks its Browse Files button, and browsed keeps
        ' later passes from clicking again. The file dialog that follows is not a
        ' frmWindowTemplate, so it gets the path of the file that holds only text. The program
        ' must then show its wrong-project message and open no project.
        TestApp.Start()
        Dim file = NewFile()
        IO.File.WriteAllText(file, "no es un proyecto")
        Dim browsed = False
        clsNEOcGUI.frmWelcome = New clsFormWelcome
        TestApp.Answered()
        Try
            TestApp.OnWindow = Sub(f)
                                   If TypeOf f IsNot frmWindowTemplate Then
                                       SaveAs(f, file)
                                   ElseIf Not browsed Then
                                       browsed = True
                                       Controls(f).OfType(Of Button).First(Function(b) b.Name = "btnBrowseFiles").PerformClick()
                                   End If
                               End Sub
            clsNEOcGUI.frmWelcome.pShowWindow()
            Assert.StartsWith(R.AbrirProyectoIncorrecto, TestApp.Answered().Single())
            Assert.False(appModel.fbIsProjectOpen)
        Finally
            TestApp.OnWindow = Nothing
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' Eleven distinct paths followed by a repeat of 5. After the loop the list reads 11 down to 2,
    ''' with 1 dropped as the oldest beyond ten. Adding 5 again moves it to the front instead of
    ''' repeating it: 5, 11, 10, 9, 8, 7, 6, 4, 3, 2.
    ''' </summary>
    <Fact>
    Public Sub RecentProjectsPutTheLastOneFirstWithoutRepeatsAndKeepTen()
        TestApp.Start()
        For i = 1 To 11
            pAddRecentPrj("/p/" & i & ".neoc")
        Next
        pAddRecentPrj("/p/5.neoc")
        Dim expected = {5, 11, 10, 9, 8, 7, 6, 4, 3, 2}.Select(Function(i) "/p/" & i & ".neoc").ToArray()
        Assert.Equal(expected, RECENT_PRJS)
        ' The same order must be stored in the exe config as RecentPrj1 to RecentPrj10 and shown
        ' in the menu, with each item's Tag holding its path.
        Dim saved = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings
        Assert.Equal(expected, Enumerable.Range(1, 10).Select(Function(i) saved("RecentPrj" & i).Value))
        Assert.Equal(expected, clsNEOcGUI.frmMain.mnuPrincipalRecentProjects.DropDownItems.Cast(Of ToolStripItem).Select(Function(m) CStr(m.Tag)))
    End Sub

    ' One project at a time; a new project is saved through Save as; a missing file or one written by a
    ' newer version is refused.
    <Fact>
    Public Sub ProjectFileRules()
        TestApp.Start()
        Dim p As New clsProject(IO.Path.GetTempPath(), "neoc")
        Dim file = NewFile()
        Try
            ' Only one project at a time: a second New returns False, and Open is refused with
            ' PROJECT_ALREADY_OPEN while one is open.
            Assert.True(p.fbNew())
            Assert.False(p.fbNew())
            Assert.Equal(clsProject.PROJECT_ALREADY_OPEN, p.fbOpen(file))
            ' A new project has no file yet, so Save returns False; only Save As gives it one.
            Assert.False(p.fbSave())
            ' The file is written with version 99.0.0.0.0, above the program's, so opening it
            ' after Close returns PROJECT_OPEN_FILE_GREATER_VERSION.
            General.Sistema.AppVer = "99.0.0.0.0"
            Assert.True(p.fbSaveAs(file))
            p.fbClose()
            Assert.Equal(clsProject.PROJECT_OPEN_FILE_GREATER_VERSION, p.fbOpen(file))
            Assert.Equal(clsProject.PROJECT_OPEN_FILE_NOT_FOUND, p.fbOpen(file & ".x"))
            Assert.False(p.fbIsProjectOpen())
        Finally
            p.fbClose()
            ' Clears the shared system this project object left behind, so the next test starts
            ' without it.
            General.Sistema = Nothing
            IO.File.Delete(file)
        End Try
    End Sub

    ' A project file holds a Sys: a file with an object of another type is refused as a wrong project
    ' before that object is read.
    <Fact>
    Public Sub AFileWithAnObjectOfAnotherTypeIsRefusedAsAWrongProject()
        TestApp.Start()
        Dim p As New clsProject(IO.Path.GetTempPath(), "neoc")
        Dim file = NewFile()
        Try
            ' Writes a BinaryFormatter stream whose root object is a StringBuilder. fbOpen must
            ' refuse it with PROJECT_OPEN_WRONG_SERIALIZATION and leave no project open.
            Using s = IO.File.Create(file)
                Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(s, New Text.StringBuilder("no es un proyecto"))
            End Using
            Assert.Equal(clsProject.PROJECT_OPEN_WRONG_SERIALIZATION, p.fbOpen(file))
            Assert.False(p.fbIsProjectOpen())
        Finally
            p.fbClose()
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' Eight hex characters of a new GUID, placed in the temp folder with the .neoc extension.
    ''' </summary>
    Private Shared Function NewFile() As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "prj" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".neoc")
    End Function

    ' A project with a controller, saved in a new file (the file's path).
    Private Shared Function NewSavedProject() As String
        Dim file = NewFile()
        hGui_NewProject()
        hGui_AddNewEquipment("neomaster", "127.0.10.5", COMBO_OPS_SYS_CTRL_MODELS(0))
        ' The Save As dialog is answered the same way as in the first test.
        TestApp.OnWindow = Sub(f) SaveAs(f, file)
        hGui_SaveAsProject()
        TestApp.OnWindow = Nothing
        Return file
    End Function

    ''' <summary>
    ''' Builds the start of the program's save question: the first resource part, a space, the file
    ''' name without its folder, then the second part.
    ''' </summary>
    Private Shared Function Question(file As String) As String
        Return R.ProyectoCambiosSinGuardar1 & " " & IO.Path.GetFileName(file) & R.ProyectoCambiosSinGuardar2
    End Function

    ''' <summary>
    ''' Depth first: each node's text is followed by the texts of its children, recursively.
    ''' </summary>
    Private Shared Function Nodes(c As TreeNodeCollection) As IEnumerable(Of String)
        Return c.Cast(Of TreeNode).SelectMany(Function(n) {n.Text}.Concat(Nodes(n.Nodes)))
    End Function

    ' Fills Mono's file dialog (Save As / Open) with the path and accepts it.
    Friend Shared Sub SaveAs(f As Form, file As String)
        ' The path goes in the first editable combo box, skipping combos styled as drop-down
        ' lists. One button search covers both the Save and the Open dialog.
        Dim all = Controls(f).ToList()
        all.OfType(Of ComboBox).First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = file
        all.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
    End Sub

    ''' <summary>
    ''' Every descendant control, each parent before its children.
    ''' </summary>
    Private Shared Function Controls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function
End Class

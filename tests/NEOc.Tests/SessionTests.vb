Imports NEOc
Imports FireBaseClient
Imports SR = NEOc.My.Resources.StringResources

' eCloud sign-in and systems (cloud stand-ins), the connection mode, views and navigation.
Public Class SessionTests

    ''' <summary>
    ''' Every descendant control, each parent before its children.
    ''' </summary>
    Private Shared Function Controls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    ''' <summary>Runs a test on a copy of the cloud stand-in's accounts file; the administrator is signed in again after it.</summary>
    Private Shared Sub WithCloud(test As Action)
        TestApp.Start()
        ' The config file's bytes are kept so that settings written during the test are put back
        ' in Finally.
        Dim settings = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).FilePath
        Dim saved = IO.File.ReadAllBytes(settings)
        ' A unique copy of the accounts file, named by ECLOUD_ACCOUNTS, is what the test works on.
        Dim accounts = IO.Path.Combine(IO.Path.GetTempPath(), "h21-" & Guid.NewGuid().ToString("N") & ".xml")
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "eCloudAccounts.xml"), accounts)
        Environment.SetEnvironmentVariable("ECLOUD_ACCOUNTS", accounts)
        Try
            TestApp.Answered()
            test()
        Finally
            TestApp.OnWindow = Nothing
            ' Finally logs out, clears the variable and deletes the copy. It then restores the
            ' settings and signs the built-in administrator in again, so later tests keep the
            ' principal TestApp.Start set.
            mdlMain.FirebaseLogout()
            Environment.SetEnvironmentVariable("ECLOUD_ACCOUNTS", Nothing)
            IO.File.Delete(accounts)
            IO.File.WriteAllBytes(settings, saved)
            My.User.CurrentPrincipal = New clsIPrincipal(ConfigurationManager.AppSettings("adnm"), "neoc1234")
        End Try
    End Sub

    ''' <summary>Signs in at the program's login window.</summary>
    Private Shared Function SignIn(user As String, password As String) As clsFrmStart
        ' Fills the login window and clicks login. If the window is still visible after the click,
        ' it is closed so the test goes on. The caller reads the outcome from DialogResult and
        ' CloudModeOn.
        Dim f As New clsFrmStart
        f.Show()
        f.tbxUser.Text = user
        f.tbxPass.Text = password
        f.btnLogin.PerformClick()
        If f.Visible Then f.Close()
        Return f
    End Function

    <Fact>
    Public Sub AnECloudAccountSignsInListsAndSearchesItsSystemsAndConnectingStopsAtTheWindows11Check()
        ' The answering thread hands the same open window to the handler on every pass, so stage
        ' tracks progress. At stage 0 the grid's names are recorded and PARK is searched. At stage
        ' 1 the single remaining row is chosen and connect is clicked. At stage 2 the handler does
        ' nothing more.
        WithCloud(Sub()
                      Dim listed As New List(Of String), found As String = Nothing, stage = 0
                      TestApp.OnWindow = Sub(f)
                                             Dim picker = TryCast(f, frmUserAccountSelect)
                                             If picker IsNot Nothing Then      ' two accounts: the operator one
                                                 picker.dgvAccounts.ClearSelection()
                                                 picker.dgvAccounts.Rows.Cast(Of DataGridViewRow).First(Function(r) CType(r.DataBoundItem, UserAuth).userProfile = "operator").Selected = True
                                                 picker.btnSelect.PerformClick()
                                                 Return
                                             End If
                                             ' The systems window can be handed before its grid
                                             ' fills. An empty names list simply waits for the
                                             ' next pass.
                                             Dim grid = Controls(f).OfType(Of DataGridView).First()
                                             Dim names = grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CType(r.DataBoundItem, UserCoreSystem).name).ToList()
                                             If stage = 0 AndAlso names.Count > 0 Then
                                                 listed.AddRange(names)
                                                 Controls(f).First(Function(c) c.Name = "tbxSearch").Text = "PARK"
                                                 stage = 1
                                             ElseIf stage = 1 AndAlso names.Count = 1 Then
                                                 stage = 2
                                                 found = names(0)
                                                 grid.ClearSelection()
                                                 grid.Rows(0).Selected = True
                                                 Controls(f).OfType(Of Button).First(Function(b) b.Name = "btnCloudConnect").PerformClick()
                                                 ' Closing the window ends pShowWindow. The connect
                                                 ' click must have shown the Windows 11 message
                                                 ' checked below.
                                                 f.Close()
                                             End If
                                         End Sub
                      Dim login = SignIn("tech@example.com", "neo1234")
                      Assert.Equal(DialogResult.OK, login.DialogResult)
                      Assert.True(login.CloudModeOn)
                      ' The role level is the operator's, because the picker chose the operator
                      ' account.
                      Assert.Equal(clsUserProfile.appUserProfiles.OperatorProfile, CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole().Level)
                      Using systems As New clsFormECloud
                          systems.pShowWindow()
                      End Using
                      ' Sorted before comparing, so the grid's row order does not matter.
                      Assert.Equal({"Office building", "Parking"}, listed.OrderBy(Function(n) n))
                      Assert.Equal("Parking", found)
                      Assert.Contains(SR.ErrorConexiónCloudRequiereWindows11, TestApp.Answered())
                  End Sub)
    End Sub

    <Fact>
    Public Sub ASignInIsRefusedForAWrongPasswordAndForARoleTheProgramDoesNotServe()
        WithCloud(Sub()
                      ' The installer account with a wrong password gets the authentication error.
                      ' The distributor account, with a right password, gets access denied because
                      ' its role is not served.
                      Assert.NotEqual(DialogResult.OK, SignIn("installer@example.com", "neo12345").DialogResult)
                      Assert.Contains(SR.eCloudErrorAutenticacionECloud, TestApp.Answered())
                      Assert.NotEqual(DialogResult.OK, SignIn("distributor@example.com", "neo1234").DialogResult)
                      Assert.Contains(SR.eCloudConexionAccesoDenegado, TestApp.Answered())
                  End Sub)
    End Sub

    <Fact>
    Public Sub TheAccountPickerKeepsOnlyTheRolesTheProgramServes()
        ' The filter keeps "Operator" in another case and drops other roles, the empty profile and
        ' Nothing. It returns a new list and leaves the caller's six entries, and a Nothing
        ' argument gives Nothing.
        Dim entries = {"installer", "Operator", "distributor", "customer", "", Nothing}.Select(Function(p) New UserAuth With {.userProfile = p}).ToList()
        Dim kept = mdlMain.fbFilterUserAuthEntriesForECloudSelector(entries)
        Assert.Equal({"installer", "Operator"}, kept.Select(Function(a) a.userProfile))
        Assert.Equal(6, entries.Count)      ' the caller's list stays whole
        Assert.Null(mdlMain.fbFilterUserAuthEntriesForECloudSelector(Nothing))
    End Sub

    <Fact>
    Public Sub TheSystemsSearchMatchesAnyShownFieldInAnyCaseButNotAcrossTwoFields()
        ' "main STREET" matches the office's address in another case, and "core0002" matches the
        ' parking's id. "buildingDemo" joins the end of one field to the start of another and
        ' matches nothing. A query of one space shows both systems.
        Dim store As New ECloudSystemsStore
        store.Upsert(New FireBaseClient.System("CORE0001", "p-inst", "Demo Installations", "Office building", "sys-office", False, "NEO", Nothing, "core", "1.0.0", "Office PA/VA", "Spain", "Main street 1", "", "2030-12-31", False, "Demo Installations"))
        store.Upsert(New FireBaseClient.System("CORE0002", "p-main", "Demo Maintenance", "Parking", "sys-parking", False, "NEO", Nothing, "core", "1.0.0", "Parking PA", "Spain", "Ring road 5", "", "2030-12-31", False, "Demo Maintenance"))
        Dim shown = Function(query As String) As String()
                        store.ApplyFilter(query)
                        Return store.VisibleItems.Select(Function(s) s.uid).ToArray()
                    End Function
        Assert.Equal({"sys-office"}, shown("main STREET"))
        Assert.Equal({"sys-parking"}, shown("core0002"))
        Assert.Empty(shown("buildingDemo"))
        Assert.Equal(2, shown(" ").Length)
    End Sub

    <Fact>
    Public Sub ChangingTheConnectionModeOffersTheECloudSystemsThenWorksOnTheLocalNetworkAgain()
        ' The handler records each window's title and closes it. Closing the eCloud connection
        ' window puts the program back on the local network: it announces this, sets the
        ' connection label and creates a new discovery object.
        TestApp.Start()
        Dim before = mdlMain.appDiscover
        Dim windows As New List(Of String)
        TestApp.OnWindow = Sub(f)
                               windows.Add(CType(f, frmWindowTemplate).lblWindowTitle.Text)
                               f.Close()
                           End Sub
        TestApp.Answered()
        clsNEOcGUI.raiseChangeConnectionMode()
        TestApp.OnWindow = Nothing
        Assert.EndsWith(SR.eCloudConexion, windows.First())
        Assert.Contains(SR.eCloudTrabajandoEnModoRedLocal, TestApp.Answered())
        Assert.Equal(SR.eCloudConexionLocal, clsNEOcGUI.frmMain.lblConnectionInfo.Text)
        ' NotSame proves the discovery object was replaced, not reused.
        Assert.NotSame(before, mdlMain.appDiscover)
    End Sub

    <Fact>
    Public Sub EachJumpButtonSelectsItsNodeAndShowsItsPagesAndTheViewMenuSwitchesTheViews()
        TestApp.Start()
        mdlProjectManagement.hGui_NewProject()
        mdlMain.hGui_AddNewEquipment("neomaster", "127.0.21.1", mdlMain.COMBO_OPS_SYS_CTRL_MODELS(0))
        Try
            With clsNEOcGUI.frmMain
                Dim pages = .viewProps.viewFilters.tvFilters
                ' Not btnGoPAZC: once the PAZC page is painted, Mono fails to finalize its NumericUpDown
                ' hosts when the test domain unloads, and the run ends without its summary.
                For Each jump In {(.btnGoController, "DEVctrl", "NEOMasterCONFIG"), (.btnGoExtensions, "DEVext", "NEOExtConfig"),
                                  (.btnGoMics, "DEVacsi", "DEVMicsGeneral"),
                                  (.btnGoMicsVA, "PAVAacsi", "DEVMicsGeneral"), (.btnGoMicsPA, "PAVAacsi", "DEVMicsGeneral"),
                                  (.btnGoMsg, "PAVAmessages", "VASsourcesMsgsTransfer"), (.btnGoZones, "PAVAzones", "VASzonesZones"),
                                  (.btnGoEvents, "PAVAevents", "VASeventsConfig")}
                    ' The pump lets the page paint before the selected nodes are read.
                    jump.Item1.PerformClick()
                    TestApp.Pump(100)       ' the page is painted
                    ' Node names starting with DEV belong to the equipment tree; the rest belong
                    ' to the PA/VA tree.
                    Dim tree = If(jump.Item2.StartsWith("DEV"), .viewEquipment.tvEquipment, .viewPAVA.tvPAVA)
                    Assert.True(tree.Visible, jump.Item1.Name)
                    Assert.Equal(jump.Item2, tree.SelectedNode.Name)
                    ' The Tag of the filters tree's selected node names the page shown.
                    Assert.Equal(jump.Item3, pages.SelectedNode.Tag)
                Next
                .mnuPrincipalViewDevices.PerformClick()
                Assert.True(.viewEquipment.Visible)
                ' Selecting the controller, the first child of DEVctrl, must fill the pages tree
                ' with more than three pages. On failure the message lists their tags.
                .viewEquipment.tvEquipment.SelectedNode = .viewEquipment.tvEquipment.Nodes.Find("DEVctrl", True)(0).Nodes(0)     ' the controller
                Assert.True(pages.Nodes.Count > 3, String.Join(",", pages.Nodes.Cast(Of TreeNode).Select(Function(n) n.Tag)))
                .btnPAVAview.PerformClick()
                Assert.True(.viewPAVA.Visible)
                ' The button and the menu item for each panel toggle the same state. Hiding by one
                ' and showing by the other collapses both panels and then opens them again.
                .btnHideSystemTree.PerformClick()
                .mnuPrincipalViewHideShowSelectionFilters.PerformClick()
                Assert.True(.scMain.Panel1Collapsed)
                Assert.True(.viewProps.scProperties.Panel1Collapsed)
                .mnuPrincipalViewHideShowSystemTree.PerformClick()
                .btnHideSelectionFilters.PerformClick()
                Assert.False(.scMain.Panel1Collapsed)
                Assert.False(.viewProps.scProperties.Panel1Collapsed)
            End With
        Finally
            mdlProjectManagement.hGui_CloseProject(False)
        End Try
    End Sub

    <Fact>
    Public Sub TheSystemsSortedByLastConnectionComeInTimeOrder()
        ' Under es-ES dates are shown day first. Compared as that text, 05/01/2026 would sort
        ' before 20/12/2025 and reverse the expected order.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")      ' dates shown day first
        Try
            Dim store As New ECloudSystemsStore
            store.Upsert(New FireBaseClient.System("CORE0001", "p-inst", "Demo Installations", "Office building", "sys-office", False, "NEO", Nothing, "core", "1.0.0", "Office PA/VA", "Spain", "Main street 1", "", "2030-12-31", False, "Demo Installations"))
            store.Upsert(New FireBaseClient.System("CORE0002", "p-main", "Demo Maintenance", "Parking", "sys-parking", False, "NEO", Nothing, "core", "1.0.0", "Parking PA", "Spain", "Ring road 5", "", "2030-12-31", False, "Demo Maintenance"))
            store.ApplyState("sys-office", "2025-12-20T10:00:00Z", 16, Date.UtcNow)
            store.ApplyState("sys-parking", "2026-01-05T10:00:00Z", 16, Date.UtcNow)
            ' Each sort is followed by an empty filter before VisibleItems is read.
            store.SortBy("lastConnectionDate", ComponentModel.ListSortDirection.Ascending)
            store.ApplyFilter(String.Empty)
            Assert.Equal({"sys-office", "sys-parking"}, store.VisibleItems.Select(Function(s) s.uid))
            store.SortBy("lastConnectionDate", ComponentModel.ListSortDirection.Descending)
            store.ApplyFilter(String.Empty)
            Assert.Equal({"sys-parking", "sys-office"}, store.VisibleItems.Select(Function(s) s.uid))
        Finally
            ' The thread's culture is restored, because later tests run on shared threads.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Class

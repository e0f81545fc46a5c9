Imports NEOc
Imports SR = NEOc.My.Resources.StringResources

' Preferences (users, contacts, language, date format), their export and import, the command line,
' and Help > Support / About / Update.
Public Class PreferencesTests
    ''' <summary>
    ''' Path of the running executable's own configuration file, computed once and used by
    ''' WithSettings to snapshot and restore the whole file around each settings-changing test.
    ''' </summary>
    Private Shared ReadOnly ConfigFile As String = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).FilePath

    ''' <summary>Runs a test that changes the program's settings file, and puts the file back after it.</summary>
    Private Shared Sub WithSettings(test As Action)
        ' Started before the snapshot, so the bytes saved are the file as it stands with the
        ' program running.
        TestApp.Start()
        ' Whole-file snapshot, written back in the Finally even when an assertion fails, so users,
        ' contacts, language and flags added by one test never reach the next.
        Dim saved = IO.File.ReadAllBytes(ConfigFile)
        Try
            ' Drains the messages recorded so far, so the test's own Answered() calls see only the
            ' messages it caused.
            TestApp.Answered()
            test()
        Finally
            ' A window handler left by the test would otherwise answer windows opened by later
            ' tests.
            TestApp.OnWindow = Nothing
            ' Disposes the form created by PreferencesView, if any, before the settings file is
            ' put back.
            If clsNEOcGUI.frmMain.frmPreferences IsNot Nothing Then clsNEOcGUI.frmMain.frmPreferences.Dispose()
            IO.File.WriteAllBytes(ConfigFile, saved)
        End Try
    End Sub

    ''' <summary>Tools > Preferences on this view (the node's text), as a click on its node shows it.</summary>
    Private Shared Sub PreferencesView(view As String)
        ' A fresh form on each call; the non-public instance flags reach the private tree property
        ' and its selection handler.
        Dim p As New clsFormPreferences, hidden = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' Any earlier preferences form is disposed before its reference is overwritten.
        If clsNEOcGUI.frmMain.frmPreferences IsNot Nothing Then clsNEOcGUI.frmMain.frmPreferences.Dispose()
        ' Registered on the main form, where the sorted-list test reads it back after adding
        ' users.
        clsNEOcGUI.frmMain.frmPreferences = p
        ' The filter tree is read through a non-public property, so GetProperty is used, not
        ' GetField.
        Dim tree = CType(GetType(clsFormPreferences).GetProperty("_tvFilter", hidden).GetValue(p), TreeView)
        ' Calls the node handler directly with the node whose text equals the view; First throws
        ' when no node has that text, so a misspelled view fails the test at once.
        GetType(clsFormPreferences).GetMethod("tvFilter_SelectedNode", hidden).Invoke(p, {tree.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = view)})
    End Sub

    ''' <summary>
    ''' Reopens the file on each call, unlike the cached ConfigurationManager.AppSettings, so values
    ''' the program has just written to disk are the ones read.
    ''' </summary>
    Private Shared Function Settings() As KeyValueConfigurationCollection
        Return ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings
    End Function

    ''' <summary>
    ''' Recursive flattening: each child is followed by all its descendants, so controls nested in
    ''' panels or group boxes are found too.
    ''' </summary>
    Private Shared Function Controls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    ''' <summary>Answers a file dialog with this file.</summary>
    Private Shared Sub ChooseFile(f As Form, file As String)
        ' The only editable combo box of a file dialog is the file-name entry; the file-type list
        ' is a DropDownList, so it is skipped.
        Controls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = file
        ' Matches both the save and the open dialog, so the same helper answers export and import.
        Controls(f).OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
    End Sub

    <Fact>
    Public Sub AnOperatorAddedInPreferencesSignsInAfterARestartWithOnlyItsPermissions()
        WithSettings(Sub()
                         PreferencesView(SR.Usuarios)
                         ' Name, profile, then the password twice as entered and confirmed.
                         clsNEOcGUI.raisePrefsAddUser("oper1", SR.Operador, "op123", "op123")
                         mdlUserManagement.appUsersInit()        ' as the next start does
                         Dim op As New clsIPrincipal("oper1", "op123")
                         Assert.True(op.Identity.IsAuthenticated)
                         ' The default password of the first account must not open the new
                         ' operator's account.
                         Assert.False(New clsIPrincipal("oper1", "neoc1234").Identity.IsAuthenticated)
                         ' Kept to restore the administrator profile in the Finally, since later
                         ' tests rely on it.
                         Dim admin = clsNEOcGUI.currentProfile
                         ' Sign-in as the operator: its role becomes the profile the menus are
                         ' built from.
                         clsNEOcGUI.currentProfile = op.GetRole()
                         Try
                             ' A new project applies the current profile to the menus, so the
                             ' asserts below see the operator's permissions.
                             mdlProjectManagement.hGui_NewProject()
                             With clsNEOcGUI.frmMain
                                 ' The operator may print but neither open Preferences nor save.
                                 Assert.False(.mnuPrincipalToolsPreferences.Enabled)
                                 Assert.False(.mnuPrincipalProjectSave.Enabled)
                                 Assert.True(.mnuPrincipalProjectPrint.Enabled)
                             End With
                         Finally
                             ' Closed before the profile is restored, so the next project picks up
                             ' the administrator's menus.
                             mdlProjectManagement.hGui_CloseProject(False)
                             clsNEOcGUI.currentProfile = admin
                             mdlProjectManagement.hGui_NewProject()        ' the menus follow the profile again
                             mdlProjectManagement.hGui_CloseProject(False)
                         End Try
                     End Sub)
    End Sub

    <Fact>
    Public Sub AUserWithAnEmptyOrATakenNameIsRefusedWithTheProgramsMessageAndADeletedUserNoLongerSignsIn()
        WithSettings(Sub()
                         PreferencesView(SR.Usuarios)
                         ' An empty name is refused with the program's message, not a thrown
                         ' exception.
                         clsNEOcGUI.raisePrefsAddUser("", SR.Operador, "a", "a")
                         Assert.Contains(SR.ErrorNombreUsuarioVacio, TestApp.Answered())
                         clsNEOcGUI.raisePrefsAddUser("oper1", SR.Operador, "a", "a")
                         ' Same name with another profile and password: it must be refused, and
                         ' the first user's password kept.
                         clsNEOcGUI.raisePrefsAddUser("oper1", SR.Informador, "b", "b")
                         Assert.Contains(SR.ErrorNombreUsuarioYaExiste, TestApp.Answered())
                         Assert.Equal("a", mdlUserManagement.appUserGetPassword("oper1"))
                         ' Queued before the delete, whose confirmation question it answers.
                         TestApp.Answer(DialogResult.Yes)
                         clsNEOcGUI.raisePrefsDeleteUser("oper1")
                         mdlUserManagement.appUsersInit()        ' as the next start does
                         ' After the reload the deleted name no longer authenticates, even with
                         ' its old password.
                         Assert.False(New clsIPrincipal("oper1", "a").Identity.IsAuthenticated)
                     End Sub)
    End Sub

    ''' <summary>The contacts text of Help ▸ Support.</summary>
    Private Shared Function SupportText() As String
        ' Stays empty if Support opens no window, so the Contains asserts then fail.
        Dim shown = ""
        ' Reads the first rich text box, then closes the window so the modal PerformClick returns.
        TestApp.OnWindow = Sub(f)
                               shown = Controls(f).OfType(Of RichTextBox).First().Text
                               f.Close()
                           End Sub
        clsNEOcGUI.frmMain.mnuPrincipalHelpSupport.PerformClick()
        Return shown
    End Function

    <Fact>
    Public Sub AContactAddedInPreferencesIsShownByHelpSupport()
        WithSettings(Sub()
                         PreferencesView(SR.InformaciónDeContacto)
                         clsNEOcGUI.raisePrefsAddContactInfo("Juan Tecnico", "Instalaciones SL", "Calle Mayor 1", "juan@example.com", "600123456")
                         ' Contacts are reloaded from the file, so the text shown comes from what
                         ' was saved, not from memory.
                         mdlContactManagement.appContactsInit()  ' as the next start does
                         Dim shown = SupportText()
                         Assert.Contains("Juan Tecnico", shown)
                         Assert.Contains("juan@example.com", shown)
                         Assert.Contains("600123456", shown)
                     End Sub)
    End Sub

    <Fact>
    Public Sub TheChosenLanguageAndDateFormatAreSavedForTheNextStartAfterTheRestartQuestion()
        WithSettings(Sub()
                         ' With the neutral texts alone, each entry of the list reads "name (name)".
                         Dim names = {SR.Ingles, SR.Frances, SR.Aleman, SR.Italiano, SR.Turco, SR.Eslovaco, SR.Ruso, SR.Español}
                         ' Index-aligned with names: the i-th name must store the i-th culture
                         ' code.
                         Dim cultures = {"en-US", "fr-FR", "de-DE", "it-IT", "tr-TR", "sk-SK", "ru-RU", "es-ES"}
                         For i = 0 To names.Length - 1
                             ' Queued before each change because the restart question is asked
                             ' inside the call; No keeps the test host running.
                             TestApp.Answer(DialogResult.No)     ' restart later
                             clsNEOcGUI.raisePrefsSetLanguage(names(i) & " (" & names(i) & ")")
                             ' The setting holds the culture code, not the displayed name.
                             Assert.Equal(cultures(i), Settings()("Language").Value)
                             Assert.Contains(SR.AvisoCambioIdioma, TestApp.Answered())
                         Next
                         TestApp.Answer(DialogResult.No)
                         clsNEOcGUI.raisePrefsSetDateFormat("yyyy/mm/dd")
                         ' The lowercase mm entered is stored as MM, which in .NET format strings
                         ' means month (mm means minutes): "yyyy/mm/dd" becomes "yyyy/MM/dd".
                         Assert.Equal("yyyy/MM/dd", Settings()("DateFormat").Value)
                         Assert.Contains(SR.AvisoCambioFormatoFecha, TestApp.Answered())
                     End Sub)
    End Sub

    <Fact>
    Public Sub ExportedPreferencesImportedOnACleanConfigurationGiveBackTheUsersAndContacts()
        ' Unique temporary name, so parallel or repeated runs never share an export file.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "h21-" & Guid.NewGuid().ToString("N") & ".prefs")
        WithSettings(Sub()
                         ' The file as WithSettings left it, before this test adds anything.
                         Dim clean = IO.File.ReadAllBytes(ConfigFile)
                         PreferencesView(SR.Usuarios)
                         clsNEOcGUI.raisePrefsAddUser("oper1", SR.Operador, "op123", "op123")
                         PreferencesView(SR.InformaciónDeContacto)
                         clsNEOcGUI.raisePrefsAddContactInfo("Juan Tecnico", "Instalaciones SL", "Calle Mayor 1", "juan@example.com", "600123456")
                         ' The save dialog of the export and the open dialog of the import both
                         ' get this file.
                         TestApp.OnWindow = Sub(f) ChooseFile(f, file)
                         clsNEOcGUI.frmMain.mnuPrincipalToolsExportPreferences.PerformClick()
                         ' Back to the clean configuration, so the user and contact can only come
                         ' back from the exported file.
                         IO.File.WriteAllBytes(ConfigFile, clean)
                         ' Yes to the import's question.
                         TestApp.Answer(DialogResult.Yes)
                         clsNEOcGUI.frmMain.mnuPrincipalToolsImportPreferences.PerformClick()
                         TestApp.Pump(1500)     ' then the restart, which a test host refuses
                         ' The imported user keeps its operator profile as well as its password.
                         Assert.Equal(clsUserProfile.appUserProfiles.OperatorProfile, mdlUserManagement.appUserGetProfile("oper1"))
                         Assert.True(New clsIPrincipal("oper1", "op123").Identity.IsAuthenticated)
                         Assert.True(mdlContactManagement.appContactExists("Juan Tecnico"))
                         ' The adnm entry still reads "admin" after the import.
                         Assert.Equal("admin", Settings()("adnm").Value)
                     End Sub)
        ' Runs after WithSettings has restored the configuration file.
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub PreferencesFilesAreReadOnlyWithTheKeyTheyWereWrittenWith()
        Dim data = Text.Encoding.UTF8.GetBytes("users and contacts")
        ' Same adslt value as the program, for both encryption and decryption.
        Dim sealed = New clsCrypt(ConfigurationManager.AppSettings("adslt")).EncryptDataBytes(data)
        ' The sealed bytes must differ from the plain text.
        Assert.NotEqual(data, sealed)
        Assert.Equal(data, New clsCrypt(ConfigurationManager.AppSettings("adslt")).DecryptDataBytes(sealed))
        Dim other As Byte() = Nothing
        Try
            ' With another key, decryption either throws CryptographicException (caught, leaving
            ' other as Nothing) or yields other bytes; either way it is not the data.
            other = New clsCrypt("another").DecryptDataBytes(sealed)
        Catch ex As Security.Cryptography.CryptographicException
        End Try
        Assert.NotEqual(data, other)
    End Sub

    <Fact>
    Public Sub TheFakeFirstRunSwitchMarksTheFirstRun()
        WithSettings(Sub()
                         ' The switch is passed as the program receives its arguments, a read-only
                         ' collection of strings.
                         mdlCommandLineOptions.pProcessCommandLineArguments(New ObjectModel.ReadOnlyCollection(Of String)({"FakeFirstRun"}))
                         ' The first-run flag is written as "1", and adnm holds "admin".
                         Assert.Equal("1", Settings()("FirstRun").Value)
                         Assert.Equal("admin", Settings()("adnm").Value)
                     End Sub)
    End Sub

    <Fact>
    Public Sub EachProfileGrantsItsOwnPermissions()
        ' Builds a profile object and asks it for one permission, so each assert below reads as
        ' one cell of the profile/permission table.
        Dim P = Function(profile As clsUserProfile.appUserProfiles, permission As clsUserProfile.appPermissions) New clsUserProfile(profile).fbGetPermission(permission)
        For Each profile As clsUserProfile.appUserProfiles In [Enum].GetValues(GetType(clsUserProfile.appUserProfiles))
            ' Name and value must map back to each other for every profile but Undefined.
            If profile <> clsUserProfile.appUserProfiles.Undefined Then Assert.Equal(profile, clsUserProfile.fsGetProfileValue(clsUserProfile.fsGetProfileName(profile)))
        Next
        ' The manufacturer permission belongs to the manufacturer profile and not the installer.
        Assert.True(P(clsUserProfile.appUserProfiles.ManufacturerProfile, clsUserProfile.appPermissions.NEO_Manufacturer))
        Assert.False(P(clsUserProfile.appUserProfiles.InstallerProfile, clsUserProfile.appPermissions.NEO_Manufacturer))
        Assert.True(P(clsUserProfile.appUserProfiles.InstallerProfile, clsUserProfile.appPermissions.PRJ_Save))
        Assert.False(P(clsUserProfile.appUserProfiles.MaintainerProfile, clsUserProfile.appPermissions.VAS_Conf))
        Assert.True(P(clsUserProfile.appUserProfiles.MaintainerProfile, clsUserProfile.appPermissions.Preferences))
        Assert.True(P(clsUserProfile.appUserProfiles.OperatorProfile, clsUserProfile.appPermissions.PAS_Conf))
        Assert.False(P(clsUserProfile.appUserProfiles.OperatorProfile, clsUserProfile.appPermissions.Preferences))
        Assert.False(P(clsUserProfile.appUserProfiles.ReporterProfile, clsUserProfile.appPermissions.DEV_Logs))
        Assert.True(P(clsUserProfile.appUserProfiles.ReporterProfile, clsUserProfile.appPermissions.VAS_View))
        ' Undefined is not granted even the device view.
        Assert.False(P(clsUserProfile.appUserProfiles.Undefined, clsUserProfile.appPermissions.DEV_View))
    End Sub

    <Fact>
    Public Sub TheLoginCheckTellsAnUnknownNameFromAWrongPassword()
        TestApp.Start()
        ' Cast to clsIIdentity to reach IsNameOk and IsPassOk, which tell the two failures apart.
        Dim unknown = CType(New clsIPrincipal("nobody@example.com", "neoc1234").Identity, clsIIdentity)
        Assert.False(unknown.IsAuthenticated)
        Assert.False(unknown.IsNameOk)      ' the login window then tries eCloud
        ' A known name with a wrong password: the name passes, the password fails.
        Dim wrong = CType(New clsIPrincipal("admin", "neoc").Identity, clsIIdentity)
        Assert.True(wrong.IsNameOk)
        Assert.False(wrong.IsPassOk)
    End Sub

    ''' <summary>The version the program reads as its own (Application.ProductVersion in the program).</summary>
    Private Shared Function ProgramVersion() As String
        ' Single throws unless exactly one informational-version attribute exists, so a build
        ' without it fails here, not in a later assert.
        Return GetType(clsFormAbout).Assembly.GetCustomAttributes(GetType(Reflection.AssemblyInformationalVersionAttribute), False).
               Cast(Of Reflection.AssemblyInformationalVersionAttribute).Single().InformationalVersion
    End Function

    <Fact>
    Public Sub AboutShowsTheVersionOfTheBuild()
        TestApp.Start()
        Dim version = ProgramVersion()
        ' Filled by the window handler while About is open.
        Dim texts As New List(Of String), height = 0
        TestApp.OnWindow = Sub(f)
                               ' Label texts are collected before the window is closed, so the
                               ' modal click returns.
                               texts.AddRange(Controls(f).OfType(Of Label).Select(Function(l) l.Text))
                               height = f.Height
                               f.Close()
                           End Sub
        clsNEOcGUI.frmMain.mnuPrincipalHelpAbout.PerformClick()
        TestApp.OnWindow = Nothing
        Assert.DoesNotContain("+", version)     ' no source revision
        ' Contains on a list needs an exact element: one label must be exactly the translated
        ' word, a space and the version.
        Assert.Contains(SR.Versión & " " & version, texts)
        ' A minimum height, so the About window is not cut short.
        Assert.True(height >= 360, "About window height " & height)
    End Sub

    ''' <summary>Serves the version file on the address of appSettings neocvUrl until the listener is closed.</summary>
    Private Shared Function VersionServer(version As String) As Net.HttpListener
        Dim server As New Net.HttpListener
        ' Scheme, host and port of neocvUrl plus "/", so the listener answers any path under it,
        ' the file path of the URL included.
        server.Prefixes.Add(New Uri(ConfigurationManager.AppSettings("neocvUrl")).GetLeftPart(UriPartial.Authority) & "/")
        server.Start()
        ' Background loop: each request gets the version as an ASCII body.
        Task.Run(Sub()
                     Try
                         Do
                             ' Throws once the listener is closed; the empty Catch then ends the
                             ' loop.
                             Dim c = server.GetContext()
                             Dim body = Text.Encoding.ASCII.GetBytes(version)
                             c.Response.OutputStream.Write(body, 0, body.Length)
                             ' Closing the response ends each reply, so the program's download
                             ' completes.
                             c.Response.Close()
                         Loop
                     Catch ex As Exception
                     End Try
                 End Sub)
        Return server
    End Function

    ''' <summary>Help > Update against a version server (Nothing: none listening); the messages it showed.</summary>
    Private Shared Function CheckUpdate(version As String) As String()
        ' Nothing starts no listener, so the program's request finds nothing on the address.
        Dim server = If(version Is Nothing, Nothing, VersionServer(version))
        Try
            ' Drains earlier messages, so the returned array holds only this check's messages.
            TestApp.Answered()
            TestApp.Answer(DialogResult.No)     ' not to the download page
            clsNEOcGUI.raiseCheckUpdate()
            Return TestApp.Answered()
        Finally
            ' Closed in the Finally, so the next call can bind the same address again.
            If server IsNot Nothing Then server.Close()
        End Try
    End Function

    <Fact>
    Public Sub UpdateReportsANewerVersionOfTheVersionFile()
        TestApp.Start()
        Dim newer = (New Version(ProgramVersion()).Major + 1) & ".0.0.0"
        ' The new-version message must start with the program's text immediately followed by the
        ' served version.
        Assert.Contains(CheckUpdate(newer), Function(t) t.StartsWith(SR.UpdateNuevaVersion & newer))
    End Sub

    <Fact>
    Public Sub UpdateSaysUpToDateForTheSameOrAnOlderVersionAndWhenTheServerCantBeReached()
        TestApp.Start()
        Assert.Contains(SR.UpdateNoHayNuevaVersión, CheckUpdate(ProgramVersion()))
        Assert.Contains(SR.UpdateNoHayNuevaVersión, CheckUpdate((New Version(ProgramVersion()).Major - 1) & ".99.99.99"))
        Assert.Contains(SR.UpdateNoConexion, CheckUpdate(Nothing))
    End Sub

    <Fact>
    Public Sub AContactEditedInPreferencesKeepsItsNameAndShowsTheNewDetails()
        WithSettings(Sub()
                         PreferencesView(SR.InformaciónDeContacto)
                         clsNEOcGUI.raisePrefsAddContactInfo("Juan Tecnico", "Instalaciones SL", "Calle Mayor 1", "juan@example.com", "600123456")
                         ' Old name, new name (the same), then the new company and phone.
                         clsNEOcGUI.raisePrefsEditContactInfo("Juan Tecnico", "Juan Tecnico", "Sonido SA", "Calle Mayor 1", "juan@example.com", "600999888")
                         mdlContactManagement.appContactsInit()  ' as the next start does
                         Dim shown = SupportText()
                         Assert.Contains("Sonido SA", shown)
                         Assert.Contains("600999888", shown)
                         ' The old company no longer appears after the reload.
                         Assert.DoesNotContain("Instalaciones SL", shown)
                     End Sub)
    End Sub

    <Fact>
    Public Sub AUserEditedAfterTheListIsSortedIsTheOneThatWasPicked()
        WithSettings(Sub()
                         PreferencesView(SR.Usuarios)
                         clsNEOcGUI.raisePrefsAddUser("ana", SR.Operador, "a1", "a1")
                         clsNEOcGUI.raisePrefsAddUser("zoe", SR.Operador, "z1", "z1")
                         Dim p = clsNEOcGUI.frmMain.frmPreferences, hidden = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                         ' Reads a private grid field of the form and returns the DataGridView it
                         ' holds.
                         Dim Grid = Function(name As String) CType(GetType(clsFormPreferences).GetField(name, hidden).GetValue(p), clsFrmDatagridTemplate).dgvShowInfo
                         ' The bottom grid lists the users, with the name in column 1.
                         Dim users = Grid("_dgvBottom")
                         users.ClearSelection()
                         ' Picks ana by name rather than by row index, so the pick holds whatever
                         ' the order.
                         users.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(1).Value) = "ana").Selected = True
                         ' Edit is chosen while ana's row is selected.
                         GetType(clsFormPreferences).GetMethod("pMenuEdit", hidden).Invoke(p, Nothing)
                         ' Sorted by name, the other way round, before Save.
                         users.Sort(users.Columns(1), ComponentModel.ListSortDirection.Descending)
                         ' Columns 3 and 4 of the edit row take the new password and its
                         ' confirmation.
                         Grid("_dgvTop").Item(3, 0).Value = "a2"
                         Grid("_dgvTop").Item(4, 0).Value = "a2"
                         ' After the descending sort the first row is zoe, so Save must still
                         ' apply the edit to ana.
                         GetType(clsFormPreferences).GetMethod("pMenuSave", hidden).Invoke(p, Nothing)
                         mdlUserManagement.appUsersInit()        ' as the next start does
                         Assert.True(New clsIPrincipal("ana", "a2").Identity.IsAuthenticated)
                         ' zoe keeps the old password, so the edit reached no other user.
                         Assert.True(New clsIPrincipal("zoe", "z1").Identity.IsAuthenticated)
                     End Sub)
    End Sub
End Class

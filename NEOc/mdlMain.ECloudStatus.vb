' Keeps the main window and the systems panel in step with the cloud account that is logged in.
' pSyncCloudAccountToMainFormUserUiAsync reads the selected account's profile and user name and
' shows them on the main form. hGui_ECloudBackFromSystemsListAsync lets the user pick between
' several linked accounts, switches to the chosen one, and then calls that sync and reloads the
' systems list; with fewer than two accounts, or on Abort, it logs out and restarts.
' thCheckECloudStatus polls the bridge connection once a second, drives the cloud LED and
' connection flags, and restarts any stopped UDP streams of NEO and NEOExtension devices.
#Region "SYSTEM Imports"
Imports System.Reflection
Imports System.Threading
Imports System.Net.Sockets
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Logging
Imports System.Reflection.Emit
Imports System.Security.Cryptography
Imports FireBaseClient

#End Region

Partial Module mdlMain

#Region "CLOUD STUFF"

    ''' <summary>
    ''' <para>dopo aver fatto la login in Cloud sincronizzo i dati dello User verso l'interfaccia</para>
    ''' </summary>
    ''' <remarks></remarks>
    Friend Async Function pSyncCloudAccountToMainFormUserUiAsync() As Task

        ' The global is read once into a local, so every later step works on the same instance
        ' even if dbEvacCloud is replaced meanwhile.
        Dim _EvacClouddb = dbEvacCloud
        If cloudMode Then
            If _EvacClouddb IsNot Nothing AndAlso _EvacClouddb.Logged Then
                If clsNEOcGUI.frmMain IsNot Nothing Then
                    ' The stamp is taken once and IsCurrent is checked again after each awaited
                    ' call, so data fetched for a session that has since been replaced never
                    ' reaches the form.
                    Dim _sessionStamp = ECloudSessionCoordinator.Capture(_EvacClouddb)
                    If Not _sessionStamp Is Nothing AndAlso ECloudSessionCoordinator.IsCurrent(_sessionStamp) Then 'dalla login vede se rimane la stessa login o si riferisce a questa appunto
                        Dim _selectedUserAuth As UserAuth = Nothing
                        Dim _userAuthEntries As List(Of UserAuth) = Nothing
                        If _EvacClouddb.UserAuthEntriesByAuthUser IsNot Nothing Then
                            ' The entries are copied into a list first, so the search below runs
                            ' over a snapshot.
                            _userAuthEntries = _EvacClouddb.UserAuthEntriesByAuthUser.ToList
                        End If
                        If _userAuthEntries IsNot Nothing AndAlso _
                            Not String.IsNullOrEmpty(_sessionStamp.SelectedUserUid) Then
                            For Each _entry As UserAuth In _userAuthEntries
                                ' The match is ordinal, so it is case-sensitive, and the first
                                ' matching entry wins.
                                If String.Equals(_entry.userUid, _sessionStamp.SelectedUserUid, StringComparison.Ordinal) Then
                                    _selectedUserAuth = _entry
                                    Exit For
                                End If
                            Next
                        End If

                        ' The profile fetched here is only the default; a readable profile on the
                        ' selected entry replaces it.
                        Dim _profile As UserProfile = Await ECloudSessionCoordinator.RunAsync(_sessionStamp, Function(db) db.GetUserProfile(), Nothing).ConfigureAwait(False)
                        If ECloudSessionCoordinator.IsCurrent(_sessionStamp) Then
                            If Not _selectedUserAuth Is Nothing AndAlso Not String.IsNullOrEmpty(_selectedUserAuth.userProfile) Then
                                Try
                                    ' The parse ignores case, so "installer" gives
                                    ' UserProfile.Installer; a text that matches no member throws,
                                    ' is swallowed, and the fetched profile stays.
                                    _profile = DirectCast([Enum].Parse(GetType(UserProfile), _selectedUserAuth.userProfile, True), UserProfile)
                                Catch ex As Exception
                                End Try
                            End If
                            ' Any profile not handled below leaves the GUI profile as Undefined.
                            Dim _profileGUI As clsUserProfile.appUserProfiles = clsUserProfile.appUserProfiles.Undefined
                            Select Case _profile
                                Case UserProfile.Manufacturer
                                    _profileGUI = clsUserProfile.appUserProfiles.ManufacturerProfile
                                Case UserProfile.Superadmin
                                    _profileGUI = clsUserProfile.appUserProfiles.SuperadminProfile
                                Case UserProfile.Administrator
                                    _profileGUI = clsUserProfile.appUserProfiles.AdministratorProfile
                                Case UserProfile.Installer
                                    _profileGUI = clsUserProfile.appUserProfiles.InstallerProfile
                                Case UserProfile.Maintainer
                                    _profileGUI = clsUserProfile.appUserProfiles.MaintainerProfile
                                Case UserProfile.Operator
                                    _profileGUI = clsUserProfile.appUserProfiles.OperatorProfile
                                Case UserProfile.Reporter
                                    _profileGUI = clsUserProfile.appUserProfiles.ReporterProfile
                            End Select
                            Dim _user As User = Await ECloudSessionCoordinator.RunAsync(_sessionStamp, Function(db) db.GetUser(), Nothing).ConfigureAwait(False)
                            If ECloudSessionCoordinator.IsCurrent(_sessionStamp) Then
                                Dim sCompanyName As String = String.Empty
                                Dim _userName As String = String.Empty
                                If Not _user Is Nothing Then
                                    ' Missing company or user names become empty strings, so the
                                    ' form always gets text and never Nothing.
                                    sCompanyName = If(_user.parentName, String.Empty)
                                    _userName = If(_user.name, String.Empty)
                                End If
                                Dim _frmMain As clsFrmMain = clsNEOcGUI.frmMain
                                ' The profile is copied into a local that the lambda captures.
                                Dim _profileGUICopy As clsUserProfile.appUserProfiles = _profileGUI
                                Dim _showUser As Action = Sub()
                                                              ' The stamp is checked again inside the delegate,
                                                              ' because the session may change before the
                                                              ' marshalled call runs on the UI thread.
                                                              If Not ECloudSessionCoordinator.IsCurrent(_sessionStamp) Then Return
                                                              appGUI.ShowCurrentUserAndProfile(_userName, clsUserProfile.fsGetProfileName(_profileGUICopy), sCompanyName)
                                                          End Sub
                                If Not _frmMain Is Nothing Then
                                    ' The form is updated on its own thread; Invoke blocks until
                                    ' the delegate has run.
                                    If _frmMain.InvokeRequired Then
                                        _frmMain.Invoke(_showUser)
                                    Else
                                        _showUser.Invoke()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' prova recuperare l'accesso alle info cliente
    ''' </summary>
    Friend Async Function hGui_ECloudBackFromSystemsListAsync() As Task
        ' The trimmed name of the current Windows user is handed to the selector dialog.
        Dim sUserName As String = My.User.Name.Trim
        ' The cached entries are used first; only when the cache is empty or missing is a load
        ' awaited, and the cache is read again.
        Dim _Users As List(Of UserAuth) = FirebaseGetUserAuthEntriesByAuthUser()
        If _Users Is Nothing OrElse _Users.Count = 0 Then
            Await FirebaseLoadUserAuthEntriesByAuthUserAsync()
            _Users = FirebaseGetUserAuthEntriesByAuthUser()
        End If
        ' The selector opens only for more than one filtered account; zero or one account falls
        ' through to the logout and restart at the end.
        _Users = fbFilterUserAuthEntriesForECloudSelector(_Users)
        If _Users IsNot Nothing AndAlso _Users.Count > 1 Then
            Dim _DefaultUserUid As String = Nothing
            Try
                ' A failed lookup of the stored default is ignored; the account remembered from
                ' the last switch is then used as the preselection.
                _DefaultUserUid = Await FirebaseGetDefaultUserUidAsync()
            Catch ex As Exception
            End Try
            If String.IsNullOrEmpty(_DefaultUserUid) AndAlso Not String.IsNullOrEmpty(lastECloudFirebaseUserUid) Then
                _DefaultUserUid = lastECloudFirebaseUserUid
            End If
            If Not clsNEOcGUI.frmECloud Is Nothing AndAlso _
                Not clsNEOcGUI.frmECloud._frmECloud Is Nothing Then
                ' The systems panel is hidden and the user display cleared before the dialog
                ' opens, so nothing from the old account stays on screen during the choice.
                Await clsNEOcGUI.frmECloud._frmECloud.pHideSystemsPanelForAccountSwitchAsync()
            End If
            If Not clsNEOcGUI.frmMain Is Nothing Then
                appGUI.ShowCurrentUserAndProfile("", "", "", "")
            End If
            Using _frmSelect As New frmUserAccountSelect
                _frmSelect.SetAccounts(_Users, _DefaultUserUid, sUserName)
                ' The dialog is modal and owned by the main form.
                Dim _result As DialogResult = _frmSelect.ShowDialog(clsNEOcGUI.frmMain)
                If _result = DialogResult.OK AndAlso _
                    Not _frmSelect.SelectedAccount Is Nothing AndAlso _
                    Not String.IsNullOrEmpty(_frmSelect.SelectedAccount.userUid) Then
                    Try
                        ' The new default is stored only when the current Firebase uid is known,
                        ' and an error here does not stop the switch.
                        Dim _currentFirebaseUserUid As String = If(dbEvacCloud?.UserUid, String.Empty)
                        If Not String.IsNullOrEmpty(_currentFirebaseUserUid) Then
                            Await FirebaseUpdateDefaultUserUidAsync(_currentFirebaseUserUid, _frmSelect.SelectedAccount.userUid)
                        End If
                    Catch ex As Exception
                    End Try
                    Dim _newSessionStamp = Await FirebaseSelectUserAccountAsync(_frmSelect.SelectedAccount.userUid)
                    ' A Nothing stamp means the switch did not take. The systems are then reloaded
                    ' under the account that is still active, which makes its session current
                    ' again, then the UI follows, and the method returns.
                    If Not _newSessionStamp Is Nothing Then
                        ' On success the chosen uid is remembered, and the user display is
                        ' refreshed before the systems are reloaded under the new account.
                        pRememberLastECloudFirebaseUserUid(_frmSelect.SelectedAccount.userUid)
                        Await pSyncCloudAccountToMainFormUserUiAsync()
                        If Not clsNEOcGUI.frmECloud Is Nothing AndAlso _
                            Not clsNEOcGUI.frmECloud._frmECloud Is Nothing Then
                            Await clsNEOcGUI.frmECloud._frmECloud.pReloadSystemsAfterAccountChangeAsync()
                        End If
                    Else
                        If Not clsNEOcGUI.frmECloud Is Nothing AndAlso _
                            Not clsNEOcGUI.frmECloud._frmECloud Is Nothing Then
                            Await clsNEOcGUI.frmECloud._frmECloud.pReloadSystemsAfterAccountChangeAsync()
                        End If
                        Await pSyncCloudAccountToMainFormUserUiAsync()
                    End If
                    Return
                Else
                    ' Abort, and any outcome of OK without a selected account uid, skips this
                    ' inner branch and falls through to the logout and restart.
                    If _result = DialogResult.Abort Then
                        'User has preferred to relogin to another identity
                    Else
                        ' Cancel or any other result keeps the current account and only reloads
                        ' its systems.
                        If Not clsNEOcGUI.frmECloud Is Nothing AndAlso _
                            Not clsNEOcGUI.frmECloud._frmECloud Is Nothing Then
                            Await clsNEOcGUI.frmECloud._frmECloud.pReloadSystemsAfterAccountChangeAsync()
                        End If
                        Return
                    End If
                End If
            End Using
        End If
        ' The remembered uid is cleared before logout, so after the restart no stale default is
        ' suggested.
        lastECloudFirebaseUserUid = String.Empty
        FirebaseLogout()
        clsNEOcGUI.raiseRestartAppEvent()
    End Function

    ''' <summary>
    ''' It runs as Async Sub until the token is cancelled; exceptions inside each cycle are
    ''' swallowed, so one failing cycle does not end the loop.
    ''' </summary>
    Private Async Sub thCheckECloudStatus(ByVal ct As Threading.CancellationToken)

        Dim destinationIp As String = String.Empty
        Dim destinationPort As Integer

        Do While Not ct.IsCancellationRequested
            If cloudConnActive Then
                Try
                    ' When the bridge is connected, the flags and the LED are set on every cycle,
                    ' not only on a change.
                    If Not L4ToGrpcBridge Is Nothing AndAlso L4ToGrpcBridge.Connected Then

                        cloudConnEstablished = True
                        cloudConnLost = False

                        clsNEOcGUI.frmMain.pSetECloudState(clsFrmMain.LedState.ledOn)

                        If Not General.Sistema Is Nothing AndAlso Not General.Sistema.Equipment Is Nothing Then
                            For Each Dev In General.Sistema.Equipment
                                Dim bIsUdpStreamingActive As Boolean
                                ' The types are compared exactly, so only objects whose runtime
                                ' type is NEO or NEOExtension are handled; every other device is
                                ' skipped.
                                If Dev.GetType = GetType(NEO) Then
                                    destinationIp = DirectCast(Dev, NEO).IP
                                    destinationPort = NEO_DLL_PORT_UDP
                                ElseIf Dev.GetType = GetType(NEOExtension) Then
                                    destinationIp = DirectCast(Dev, NEOExtension).IP
                                    destinationPort = NEO_DLL_PORT_UDP
                                Else
                                    Continue For
                                End If
                                ' A start is tried only when the status query succeeds and reports
                                ' no active stream, so each stopped stream is restarted within
                                ' about one polling cycle.
                                If L4ToGrpcBridge.GetUdpDataStreamStatus(destinationIp, destinationPort, bIsUdpStreamingActive) Then
                                    If Not bIsUdpStreamingActive Then
                                        'ho un valore legale ma indica che non è un canale streaming attivo per il selezionato
                                        L4ToGrpcBridge.StartUdpDataStream(destinationIp, destinationPort)
                                    End If
                                End If
                            Next
                        End If

                    Else
                        ' The LED goes off on every cycle while disconnected.
                        clsNEOcGUI.frmMain.pSetECloudState(clsFrmMain.LedState.ledOff)
                        ' cloudConnLost is set only on the change from established to
                        ' disconnected, so it marks a dropped connection, not one that was never
                        ' made.
                        If cloudConnEstablished Then
                            cloudConnEstablished = False
                            cloudConnLost = True
                        End If
                    End If

                Catch ex As Exception

                End Try

            End If
            ' The delay does not take the token, so a cancellation is noticed only after the
            ' current second has passed.
            Await Task.Delay(1000)
        Loop

    End Sub

#End Region

End Module

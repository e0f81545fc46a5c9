Imports Firebase.Database.Streaming
Imports FireBaseClient
Imports System.Threading

Partial Module mdlMain

#Region "FireBase client NEO instances functions"

    ''' <summary>
    ''' Opens the shown account on the login command.
    ''' </summary>
    ''' <param name="fbUser"></param>
    ''' <param name="fbPass"></param>
    ''' <returns></returns>
    Public Async Function FirebaseLoginCurrentUserAsync(fbUser As String, fbPass As String) As Task(Of Boolean)

        Dim result As Boolean

        ' Every login starts from a fresh client, so the previous instance is disposed first and
        ' none of its session or subscriptions carry over to the new account.
        If dbEvacCloud IsNot Nothing Then
            dbEvacCloud.Dispose()
        End If

        ' allways create a new user
        dbEvacCloud = New FireBaseClient.FireBaseRealTimeDataBase

        result = Await dbEvacCloud.LoginAsyncUser(fbUser, fbPass)

        Return result

    End Function

    Public Async Function FirebaseSubscribeToUserSystems(onChildUpdated As Action(Of String, FireBaseClient.System, FirebaseEventType)) As Task(Of Boolean)

        ' Without a logged-in client no subscription is attempted and False is returned.
        If dbEvacCloud Is Nothing Then Return False

        If Not dbEvacCloud.Logged Then Return False

        Return Await dbEvacCloud.SubscribeToUserSystems(onChildUpdated)

    End Function

    Public Async Function FirebaseSubscribeToUserSystemsStateAll(onStateChildUpdated As Action(Of String, String, Object, FirebaseEventType)) As Task(Of Boolean)

        ' Update the system state (equipment) coming from the firebase DB

        If dbEvacCloud Is Nothing Then Return False

        If Not dbEvacCloud.Logged Then Return False

        Return Await dbEvacCloud.SubscribeToUserSystemsStateAll(onStateChildUpdated)

    End Function

    ''' <summary>
    ''' Makes a copy of the cloud collection of systems for this installation
    ''' </summary>
    ''' <returns></returns>
    Public Async Function FirebaseGetSystemsEntriesAsync() As Task(Of List(Of FireBaseClient.System))

        'Make a copy of the cloud collection of systems for this installation
        If dbEvacCloud Is Nothing Then Return Nothing

        ' Returns Nothing when there is no client or no login. Callers must check for Nothing.
        If Not dbEvacCloud.Logged Then Return Nothing

        Return Await dbEvacCloud.GetSystemsAsync()

    End Function

    ''' <summary>
    ''' Makes a copy of the cloud collection of partners for this installation
    ''' </summary>
    ''' <returns></returns>
    Public Async Function FirebaseGetPartnersEntriesAsync() As Task(Of List(Of FireBaseClient.Partner))

        'Make a copy of the cloud collection of partners for this installation
        If dbEvacCloud Is Nothing Then Return New List(Of FireBaseClient.Partner)

        ' Partners are never Nothing. No client, no login and a Nothing result all give an empty
        ' list.
        If Not dbEvacCloud.Logged Then Return New List(Of FireBaseClient.Partner)

        Dim partners As List(Of FireBaseClient.Partner) = Await dbEvacCloud.GetPartnersAsync()
        If partners Is Nothing Then
            partners = New List(Of FireBaseClient.Partner)
        End If

        Return partners

    End Function

    ''' <summary>
    ''' Loads all user auth entries for the authuser (main account) and
    ''' returns a copy of them.
    ''' </summary>
    ''' <returns></returns>
    Public Async Function FirebaseLoadUserAuthEntriesByAuthUserAsync() As Task(Of List(Of UserAuth))

        If dbEvacCloud Is Nothing Then Return Nothing

        If Not dbEvacCloud.Logged Then Return Nothing

        'Load all users for the given authuser
        Await dbEvacCloud.LoadUserAuthEntriesByAuthUserAsync()

        Dim userAuthEntries As IReadOnlyList(Of UserAuth) = dbEvacCloud.UserAuthEntriesByAuthUser
        ' Nothing means no entries were loaded. It does not mean an empty account.
        If userAuthEntries Is Nothing Then Return Nothing

        ' ToList returns a new list, so callers can change it without touching the client's
        ' read-only collection.
        Return userAuthEntries.ToList()

    End Function

#End Region

#Region "Account selection and change"

    ''' <summary>
    ''' Switches the active cloud account. Tries to keep systems panel hidden
    ''' until systems have been freshly loaded for the newly selected user.
    ''' </summary>
    ''' <returns></returns>
    Public Async Function ChangeAccountAsync() As Task

        Dim fbCurrentEntries As System.Collections.Generic.List(Of FireBaseClient.UserAuth)

        Dim fbCurrentUser As String = My.User.Name.Trim

        ' Here we allways get the refreshed result
        fbCurrentEntries = FirebaseGetUserAuthEntriesByAuthUser()

        ' Cached entries are used when present. The cloud is queried only when the cache is empty
        ' or missing.
        If fbCurrentEntries Is Nothing OrElse fbCurrentEntries.Count = 0 Then
            Await FirebaseLoadUserAuthEntriesByAuthUserAsync()
            fbCurrentEntries = FirebaseGetUserAuthEntriesByAuthUser()
        End If

        fbCurrentEntries = mdlMain.fbFilterUserAuthEntriesForECloudSelector(fbCurrentEntries)

        ' The selector opens only when two or more entries remain after filtering. With one or
        ' none, execution drops to the logout and restart path.
        If fbCurrentEntries IsNot Nothing AndAlso fbCurrentEntries.Count > 1 Then

            Dim fbCurrentUserUid As String = Nothing

            ' Also prefer the selected account from the currently opened DB, if available.
            Try
                ' A failed read of the stored default is ignored, and the last remembered uid
                ' below is used instead.
                fbCurrentUserUid = Await FirebaseGetDefaultUserUidAsync()
            Catch ex As Exception
            End Try

            If String.IsNullOrEmpty(fbCurrentUserUid) AndAlso Not String.IsNullOrEmpty(lastECloudFirebaseUserUid) Then
                fbCurrentUserUid = lastECloudFirebaseUserUid
            End If

            ' The panel is hidden before the dialog opens, so systems of the old account are not
            ' shown while another is chosen.
            If clsNEOcGUI.frmECloud IsNot Nothing AndAlso clsNEOcGUI.frmECloud._frmECloud IsNot Nothing Then
                ' Prevent systems panel "flash" during account switching.
                Await clsNEOcGUI.frmECloud._frmECloud.pHideSystemsPanelForAccountSwitchAsync()
            End If

            ' While we are switching account,
            ' update user info in the top right part of main application screen
            ' This will only allow disply, no dropdoen choose wil be allowed
            If clsNEOcGUI.frmMain IsNot Nothing Then
                ' Empty values clear the user display for the duration of the switch.
                appGUI.ShowCurrentUserAndProfile("", "", "", "")
            End If

            ' Here we select and change IF needed
            Using fbuserselect As New frmUserAccountSelect()
                fbuserselect.SetAccounts(fbCurrentEntries, fbCurrentUserUid, fbCurrentUser)
                Dim changeResult As DialogResult = fbuserselect.ShowDialog(clsNEOcGUI.frmMain)

                If changeResult = DialogResult.OK AndAlso fbuserselect.SelectedAccount IsNot Nothing AndAlso Not String.IsNullOrEmpty(fbuserselect.SelectedAccount.userUid) Then
                    Try
                        ' The stored default is updated only when a previous uid exists. Failures
                        ' are swallowed so the switch still completes.
                        Dim oldUserUid As String = If(dbEvacCloud?.UserUid, String.Empty)
                        If Not String.IsNullOrEmpty(oldUserUid) Then
                            Await FirebaseUpdateDefaultUserUidAsync(oldUserUid, fbuserselect.SelectedAccount.userUid)
                        End If
                    Catch ex As Exception
                    End Try

                    ' The selected uid is applied and remembered before the main form sync and the
                    ' systems reload, because both run for the newly selected user.
                    If dbEvacCloud IsNot Nothing Then
                        dbEvacCloud.SelectedUserUid = fbuserselect.SelectedAccount.userUid
                    End If

                    pRememberLastECloudFirebaseUserUid(fbuserselect.SelectedAccount.userUid)

                    ' Important: ensure main form user dropdown/UI is synchronized with selected DB user
                    ' before systems section is rebuilt.
                    Await pSyncCloudAccountToMainFormUserUiAsync()

                    If clsNEOcGUI.frmECloud IsNot Nothing AndAlso clsNEOcGUI.frmECloud._frmECloud IsNot Nothing Then
                        Await clsNEOcGUI.frmECloud._frmECloud.pReloadSystemsAfterAccountChangeAsync()
                    End If
                    Return
                Else
                    ' Abort falls through to the logout and restart path below. Cancel, or OK
                    ' without a usable selection, keeps the current account and only reloads its
                    ' systems.
                    If changeResult <> DialogResult.Abort Then
                        If clsNEOcGUI.frmECloud IsNot Nothing AndAlso clsNEOcGUI.frmECloud._frmECloud IsNot Nothing Then
                            Await clsNEOcGUI.frmECloud._frmECloud.pReloadSystemsAfterAccountChangeAsync()
                        End If
                        Return
                    End If
                End If
            End Using

        End If

        'This is case there is just the main account

        ' Default statet to no User and reset inits
        lastECloudFirebaseUserUid = String.Empty
        ' unsubscribe from the user auth tables
        FirebaseUnsubscribeToUserSystems()
        ' unsubscribe form the system state tables
        FirebaseUnsubscribeToUserSystemsStateAll()
        ' unsubscribe from the heartbeat 
        FirebaseUnsubscribeToHeartBeatConfig()
        ' prepare to login
        FirebaseLogout()
        ' will re-initiate the bot and logins
        clsNEOcGUI.raiseRestartAppEvent()

    End Function

#End Region

    ''' <summary>
    ''' Cancellation is checked once per pass, and the delay does not take the token, so stopping
    ''' can lag by up to one second.
    ''' </summary>
    Public Async Sub MyLoopCloudSTatusAsyn(ct As CancellationToken)

        Dim udpStreamActive As Boolean
        Dim ip As String = String.Empty
        Dim port As Integer

        Do Until ct.IsCancellationRequested
            ' While cloudConnActive is False the loop keeps ticking but leaves the LED and flags
            ' unchanged.
            If cloudConnActive Then
                Try
                    ' Check cloud connection status and update UI indicator for indication only.
                    If L4ToGrpcBridge IsNot Nothing AndAlso L4ToGrpcBridge.Connected Then

                        cloudConnEstablished = True
                        cloudConnLost = False
                        clsNEOcGUI.frmMain.pSetECloudState(clsFrmMain.LedState.ledOn)

                        ' UDP streaming for WAN IPs must follow the current cloud connection state.
                        ' If cloud is connected, ensure stream is active on WAN systems.
                        If General.Sistema IsNot Nothing AndAlso General.Sistema.Equipment IsNot Nothing Then
                            For Each mt As Object In General.Sistema.Equipment

                                ' NEO and NEOExtension units both stream on NEO_DLL_PORT_UDP.
                                If mt.GetType = GetType(NEO) Then
                                    ip = DirectCast(mt, NEO).IP
                                    port = NEO_DLL_PORT_UDP
                                ElseIf mt.GetType = GetType(NEOExtension) Then
                                    ip = DirectCast(mt, NEOExtension).IP
                                    port = NEO_DLL_PORT_UDP
                                Else
                                    Continue For
                                End If

                                ' A stream is started only when the status query succeeds and
                                ' reports it inactive, so running streams are not restarted every
                                ' second.
                                If L4ToGrpcBridge.GetUdpDataStreamStatus(ip, port, udpStreamActive) AndAlso Not udpStreamActive Then
                                    L4ToGrpcBridge.StartUdpDataStream(ip, port)
                                End If

                            Next
                        End If

                    Else

                        clsNEOcGUI.frmMain.pSetECloudState(clsFrmMain.LedState.ledOff)
                        ' cloudConnLost is raised only on the change from established to down, so
                        ' it marks a dropped link and not a link that never came up.
                        If cloudConnEstablished Then
                            cloudConnEstablished = False
                            cloudConnLost = True
                        End If

                    End If
                Catch ex As Exception
                    ' Errors in status check are silently ignored
                End Try
            End If

            'Scan every second in async way
            Await Task.Delay(1000)
        Loop

    End Sub

End Module

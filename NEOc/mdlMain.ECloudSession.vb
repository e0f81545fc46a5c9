' Manages the eCloud session. It makes sure there is a Firebase login and a chosen account before
' cloud work, switches the application between eCloud and local-network connection modes, and
' connects to a core through L4ToGrpcBridge. It also wraps the Firebase database's subscriptions
' in calls that first check for a session. All of it works through module-wide state: dbEvacCloud
' holds the Firebase session, cloudConnActive marks the mode, and cloudCred and
' lastECloudFirebaseUserUid drive login and account choice. Blocking async calls are run with
' Task.Run and then Task.WaitAll. Logout clears dbEvacCloud at once, and it chains each cleanup
' after the previous one so teardowns run one at a time.
Imports MELDAREL.eCloud.L4ToGrpc
Imports Core
Imports FireBaseClient
Imports MELDAREL.Const
Imports MELDAREL.Comm.LIS
Imports NEO
Imports NEOc.Entities
Imports System.Net.Mail
Imports System.Globalization.CultureInfo
Imports System.Reflection
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.Drawing


Partial Module mdlMain

#Region " Declarations "

#End Region

#Region " Methods "

        ''' <summary>
        ''' Nos indicará si tenemos el Firebase correctamente logeado
        ''' </summary>
        Friend Function fbEnsureFirebaseSessionForECloud() As Boolean

            Try
                ' A session that is already logged in is reused straight away, with no wait dialog
                ' and no account selection.
                If dbEvacCloud IsNot Nothing AndAlso dbEvacCloud.Logged Then Return True
                ' Without cloud mode or a stored credential there is nothing to log in with, so
                ' the method fails before contacting Firebase.
                If Not cloudMode OrElse String.IsNullOrEmpty(cloudCred) Then Return False

                Dim currentAppUser As String = My.User.Name.Trim()

                pShowWaitDialog(String.Format(
                    My.Resources.StringResources.eCloudAutenticandoUsuario,
                    currentAppUser),
                    STR_APP_NAME)

                Dim isFBAuth As Boolean = False
                ' Task.Run runs the async login on a pool thread with no UI synchronization
                ' context. Blocking with WaitAll therefore cannot deadlock against continuations
                ' that need the UI thread. isFBAuth is read only after the wait returns, so the
                ' check sees whatever the authentication call left in it.
                Dim authTask = Task.Run(Function()
                                            Return FirebaseAuth(cloudCred, isFBAuth)
                                        End Function)
                Task.WaitAll({authTask})
                pHideWaitDialog()


                If Not isFBAuth Then Return False

                ' The cached entries are tried first. They are loaded from Firebase and the cache
                ' is read again only when the cache is missing or empty.
                Dim userEntries = FirebaseGetUserAuthEntriesByAuthUser()
                If userEntries Is Nothing OrElse userEntries.Count = 0 Then
                    Dim fetchTask = Task.Run(Function() FirebaseLoadUserAuthEntriesByAuthUserAsync())
                    Task.WaitAll({fetchTask})
                    userEntries = FirebaseGetUserAuthEntriesByAuthUser()
                End If
                ' Filtering can remove every entry. An account list that ends up empty means the
                ' login cannot continue, so the method reports failure.
                userEntries = fbFilterUserAuthEntriesForECloudSelector(userEntries)
                If userEntries Is Nothing OrElse userEntries.Count = 0 Then Return False

                ' A remembered account is matched case-insensitively, but the entry's own spelling
                ' of the uid is used for the handshake. If the remembered uid is not among the
                ' entries, or there is no database, the code falls through to normal selection
                ' below.
                If Not String.IsNullOrEmpty(lastECloudFirebaseUserUid) Then
                    Dim resolvedUserUid As String = Nothing
                    For Each i As UserAuth In userEntries
                        If String.Equals(i.userUid, lastECloudFirebaseUserUid, StringComparison.OrdinalIgnoreCase) Then
                            resolvedUserUid = i.userUid
                            Exit For
                        End If
                    Next

                    If Not String.IsNullOrEmpty(resolvedUserUid) AndAlso dbEvacCloud IsNot Nothing Then
                        Dim restoreSessionTask = Task.Run(
                            Function()
                                Return FirebaseSelectUserAccountAsync(resolvedUserUid)
                            End Function
                        )
                        Task.WaitAll({restoreSessionTask})

                        ' A null result from the account handshake means the session could not be
                        ' restored. The uid is not remembered again here because it is already the
                        ' remembered one.
                        If restoreSessionTask.Result Is Nothing Then Return False
                        pRunSyncCloudAccountToMainFormUserUi()
                        Return True
                    End If
                End If

                ' With several accounts the user must choose one, and the stored default account
                ' is offered as the preselection. With exactly one account it is selected
                ' automatically in the ElseIf branch.
                If userEntries.Count > 1 Then
                    Dim lastAccountUid As String = Nothing
                    ' Failing to fetch the default account is not fatal. lastAccountUid stays
                    ' Nothing and the dialog simply opens without a preselected account.
                    Try
                        Dim lastAccountTask = Task.Run(
                            Function()
                                Return FirebaseGetDefaultUserUidAsync()
                            End Function
                        )
                        Task.WaitAll({lastAccountTask})
                        lastAccountUid = lastAccountTask.Result
                    Catch

                    End Try

                    Using frm As New frmUserAccountSelect()
                        frm.SetAccounts(userEntries, lastAccountUid, currentAppUser)
                        ' Cancelling the dialog, or closing it without choosing an account, ends
                        ' the login with False.
                        If frm.ShowDialog(clsNEOcGUI.frmMain) = DialogResult.OK AndAlso frm.SelectedAccount IsNot Nothing Then
                            If Not String.IsNullOrEmpty(frm.SelectedAccount.userUid) Then
                                Try
                                    ' Before switching accounts, the session bound to the Firebase
                                    ' user currently held is invalidated through the coordinator.
                                    ' Any error there is ignored so the switch still goes ahead.
                                    Dim previousFirebaseUserUid As String = If(dbEvacCloud?.UserUid, String.Empty)
                                    If Not String.IsNullOrEmpty(previousFirebaseUserUid) Then
                                        Dim invalidateTask = Task.Run(
                                            Function()
                                                Return ECloudSessionCoordinator.InvalidateSessionForFirebaseUserUidAsync(previousFirebaseUserUid, cloudCred)
                                            End Function
                                        )
                                        Task.WaitAll({invalidateTask})
                                    End If
                                Catch

                                End Try

                            End If

                            ' Only after a successful handshake is the chosen uid remembered. The
                            ' next call can then restore the same account without showing the
                            ' dialog.
                            If dbEvacCloud IsNot Nothing AndAlso Not String.IsNullOrEmpty(frm.SelectedAccount.userUid) Then
                                Dim handshakeTask = Task.Run(Function()
                                                                 Return FirebaseSelectUserAccountAsync(frm.SelectedAccount.userUid)
                                                             End Function)
                                Task.WaitAll({handshakeTask})

                                If handshakeTask.Result Is Nothing Then Return False
                                pRememberLastECloudFirebaseUserUid(frm.SelectedAccount.userUid)
                            End If
                        Else
                            Return False
                        End If
                    End Using
                ElseIf dbEvacCloud IsNot Nothing AndAlso Not String.IsNullOrEmpty(userEntries.Item(0).userUid) Then
                    Dim handShakeTask = Task.Run(Function()
                                                     Return FirebaseSelectUserAccountAsync(userEntries.Item(0).userUid)
                                                 End Function)
                    Task.WaitAll({handShakeTask})
                    If handShakeTask.Result Is Nothing Then Return False
                    pRememberLastECloudFirebaseUserUid(userEntries.Item(0).userUid)
                End If

                ' Every successful path ends by copying the selected cloud account into the main
                ' form's user display.
                pRunSyncCloudAccountToMainFormUserUi()
                Return True

            Catch ex As Exception
                ' Any exception, including an AggregateException from a failed WaitAll, is
                ' reported only as a failed login.
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Rebuilds the connection label, its tooltip and the eCloud indicator for the core chosen
        ''' through the bridge, then tells the user which core is in use. Nothing happens unless
        ''' eCloud mode is active and the bridge exists.
        ''' </summary>
        Friend Sub pRefreshMainFormUiAfterECloudCoreSelection()

            If Not cloudConnActive OrElse L4ToGrpcBridge Is Nothing Then Return

            Dim coreName As String
            ' A core without a name is shown by its serial number in angle brackets. For example,
            ' serial 12345 gives "<12345>".
            If L4ToGrpcBridge.CoreName Is Nothing OrElse L4ToGrpcBridge.CoreName = String.Empty Then
                coreName = "<" & L4ToGrpcBridge.CoreSerialNumber & ">"
            Else
                coreName = L4ToGrpcBridge.CoreName
            End If

            Dim lblInfo As String
            ' The label reads eCloud text :: parent :: core / project / country / location, using
            ' the aux fields the main form holds for the selected core.
            lblInfo = My.Resources.StringResources.eCloudConexionECloud _
                   & " :: " _
                   & clsNEOcGUI.frmMain.auxCoreParentName _
                   & " :: " _
                   & coreName _
                   & " / " _
                   & clsNEOcGUI.frmMain.auxCoreProject _
                   & " / " _
                   & clsNEOcGUI.frmMain.auxCoreCountry _
                   & " / " _
                   & clsNEOcGUI.frmMain.auxCoreLocation

            Dim dialogText As String
            dialogText = My.Resources.StringResources.eCloudTrabajandoEnModoConexionECloud _
                   & vbCrLf _
                   & vbCrLf _
                   & coreName

            ' Devices discovered through the bridge are sent to the discovery module's cloud
            ' handler.
            AddHandler L4ToGrpcBridge.DeviceDiscovered, AddressOf mdlDiscover.hCloudDiscover_AddDiscovered

            clsNEOcGUI.frmMain.lblConnectionInfo.Text = lblInfo
            clsNEOcGUI.frmMain.ttMainForm.SetToolTip(clsNEOcGUI.frmMain.lblConnectionInfo, lblInfo)
            clsNEOcGUI.frmMain.pShowECloudState(cloudConnActive)

            foShowOkDialog(dialogText, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)

        End Sub

        ''' <summary>
        ''' The eCloud teardown in pFinishECloud runs first. cloudConnActive is cleared only after
        ''' it returns.
        ''' </summary>
        Public Sub pDisableECloud()
            pFinishECloud()
            cloudConnActive = False
        End Sub

        ''' <summary>
        ''' The timer is stopped while the flag is checked. When the connection is lost, the warning
        ''' is shown once and the timer stays stopped. Otherwise the timer is restarted, so the
        ''' check repeats on every interval until a loss is seen.
        ''' </summary>
        Private Sub hTmrCheckCloudConnLost()

            tmrCheckCloudConnLost.Stop()

            If cloudConnLost Then
                foShowOkCloudDialog(My.Resources.StringResources.eCloudConexionPerdida _
                                  & vbCrLf _
                                  & vbCrLf _
                                  & My.Resources.StringResources.eCloudConexionPerdida2,
                                  STR_APP_NAME, clsFrmDialog.Image.Warning, "", True)
            Else
                tmrCheckCloudConnLost.Start()
            End If

        End Sub

        ''' <summary>
        ''' Turns a bridge connection result into a localized message. The socket and connection
        ''' results of the same side share one message. Success has its own text, and unlisted
        ''' values or an exception give the unknown-error text.
        ''' </summary>
        Public Function fbGetEcloudErrorString(eCloudErr As L4ToGrpcClient.TConnectionResult) As String

            Try
                Select Case eCloudErr
                    Case L4ToGrpcClient.TConnectionResult.Unknown : Return My.Resources.StringResources.eCloudErrorDesconocido
                    Case L4ToGrpcClient.TConnectionResult.Connection : Return My.Resources.StringResources.eCloudErrorConexion
                    Case L4ToGrpcClient.TConnectionResult.Validation : Return My.Resources.StringResources.eCloudErrorValidacion

                    Case L4ToGrpcClient.TConnectionResult.ECloudAuthentication : Return My.Resources.StringResources.eCloudErrorAutenticacionECloud
                    Case L4ToGrpcClient.TConnectionResult.ECloudConnection : Return My.Resources.StringResources.eCloudErrorConexionECloud
                    Case L4ToGrpcClient.TConnectionResult.ECloudSocket : Return My.Resources.StringResources.eCloudErrorConexionECloud
                    Case L4ToGrpcClient.TConnectionResult.ECloudParams : Return My.Resources.StringResources.eCloudErrorParametrosECloud

                    Case L4ToGrpcClient.TConnectionResult.ECoreAuthentication : Return My.Resources.StringResources.eCloudErrorAutenticacionECore
                    Case L4ToGrpcClient.TConnectionResult.ECoreConnection : Return My.Resources.StringResources.eCloudErrorConexionECore
                    Case L4ToGrpcClient.TConnectionResult.ECoreSocket : Return My.Resources.StringResources.eCloudErrorConexionECore
                    Case L4ToGrpcClient.TConnectionResult.ECoreParams : Return My.Resources.StringResources.eCloudErrorParametrosECore
                    Case L4ToGrpcClient.TConnectionResult.ECorePerfilNotCompatibleVersion : Return My.Resources.StringResources.eCloudErrorPerfilNoCompatibleVersion

                    Case L4ToGrpcClient.TConnectionResult.Success : Return My.Resources.StringResources.eCloudConexionCorrecta
                    Case Else
                        Return My.Resources.StringResources.eCloudErrorDesconocido
                End Select

            Catch ex As Exception
            End Try

            Return My.Resources.StringResources.eCloudErrorDesconocido

        End Function

        ''' <summary>
        ''' Función que llamará a la desubscripción de Firebase
        ''' </summary>
        Friend Function FirebaseUnsubscribeToUserSystems() As Boolean

            ' Each of these wrappers returns False when there is no Firebase session or it is not
            ' logged in. The unsubscribe wrappers return True once the call has been made, without
            ' checking its outcome.
            If dbEvacCloud Is Nothing Then Return False
            If Not dbEvacCloud.Logged Then Return False

            dbEvacCloud.UnsubscribeToUserSystems()
            Return True

        End Function

        ''' <summary>
        ''' Función que llamará a la desubscripción de todos los estados de Firebase
        ''' </summary>
        Friend Function FirebaseUnsubscribeToUserSystemsStateAll() As Boolean

            If dbEvacCloud Is Nothing Then Return False
            If Not dbEvacCloud.Logged Then Return False

            dbEvacCloud.UnsubscribeToUserSystemsStateAll()
            Return True

        End Function

        ''' <summary>
        ''' Función que llamará a la suscripción del estado de un sistema de Firebase
        ''' </summary>
        Friend Function FirebaseSubscribeToUserSystemState(sysId As String, userSystemStateAction As Action(Of String, String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Boolean

            If dbEvacCloud Is Nothing Then Return False
            If Not dbEvacCloud.Logged Then Return False

            ' The database's own result is passed back, so False can also mean that the
            ' subscription itself failed.
            Return dbEvacCloud.SubscribeToUserSystemState(sysId, userSystemStateAction)

        End Function

        ''' <summary>
        ''' Función que llamará a la desubscripción del estado de un sistema de Firebase
        ''' </summary>
        Friend Function FirebaseUnsubscribeToUserSystemState(sysId As String) As Boolean

            If dbEvacCloud Is Nothing Then Return False
            If Not dbEvacCloud.Logged Then Return False

            dbEvacCloud.UnsubscribeToUserSystemState(sysId)
            Return True

        End Function

        ''' <summary>
        ''' Función que devolverá las entradas UserAuth cargadas para el 
        ''' usuario autenticado.
        ''' </summary>
        Friend Function FirebaseGetUserAuthEntriesByAuthUser() As List(Of UserAuth)

            ' Nothing means either that there is no logged-in session or that no entries are
            ' loaded. Callers such as the login routine treat both the same as an empty list.
            If dbEvacCloud Is Nothing Then Return Nothing
            If Not dbEvacCloud.Logged Then Return Nothing

            Dim tmpList = dbEvacCloud.UserAuthEntriesByAuthUser
            If tmpList Is Nothing Then Return Nothing

            ' ToList builds a new list, so callers that filter or replace the result do not change
            ' the database's own collection.
            Return tmpList.ToList

        End Function

        ''' <summary>
        ''' Función que llamará a la suscripción para obtener para el 
        ''' user/sysId/Status los cambios que vayan surgiendo
        ''' </summary>
        Friend Function FirebaseSubscribeToHeartBeatConfig(heartBeatCfgAction As Action(Of String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Boolean

            If dbEvacCloud Is Nothing Then Return False
            If Not dbEvacCloud.Logged Then Return False

            ' The database's own result is passed back, so False can also mean the subscription
            ' could not be set up, not only that there is no session.
            Return dbEvacCloud.SubscriptionToHeartBeatConfig(heartBeatCfgAction)

        End Function

        ''' <summary>
        ''' Función que llamará a la desuscripción para obtener para el 
        ''' user/sysId/Status los cambios que vayan surgiendo
        ''' </summary>
        Friend Function FirebaseUnsubscribeToHeartBeatConfig() As Boolean

            If dbEvacCloud Is Nothing Then Return False
            If Not dbEvacCloud.Logged Then Return False

            dbEvacCloud.UnsubcriptionToHeartBeatConfig()
            Return True

        End Function

        Friend Sub FirebaseLogout()

            Dim dbAuth As FireBaseRealTimeDataBase

            ' The lock makes counter increments and session hand-off atomic. Raising the counter
            ' makes pIsFirebaseLifecycleCurrent return False for every request id taken before
            ' this logout. The counter is raised even when there is no session.
            SyncLock _firebaseLifecycleSync
                _firebaseLifecycleRequest += 1
                dbAuth = dbEvacCloud
                ' dbEvacCloud is cleared at once, so the rest of the module sees no session while
                ' the real teardown runs in the background on the detached reference.
                dbEvacCloud = Nothing
                If dbAuth Is Nothing Then Return
                ECloudSessionCoordinator.Invalidate(dbAuth)

                Dim previousCleanupTask = _firebaseCleanupTask
                ' Each cleanup awaits the one before it. Repeated logouts therefore unsubscribe
                ' and unauthenticate one after another rather than overlapping. The stored task is
                ' always the latest one in the chain.
                _firebaseCleanupTask = Task.Run(
                    Async Function()
                        If previousCleanupTask IsNot Nothing Then
                            Await previousCleanupTask
                        End If
                        Await dbAuth.UnsubscribeToUserSystemsNowAsync()
                        dbAuth.Unauthenticate()
                    End Function
                )
            End SyncLock

        End Sub

        ''' <summary>
        ''' A caller records the counter before a long Firebase operation and calls this afterwards.
        ''' The operation is still current only if no logout has happened in between. For example,
        ''' id 3 checked after one logout, when the counter is 4, gives False.
        ''' </summary>
        Private Function pIsFirebaseLifecycleCurrent(requestId As Long) As Boolean
            SyncLock _firebaseLifecycleSync
                Return requestId = _firebaseLifecycleRequest
            End SyncLock
        End Function

        Friend Function fbCheckSOVersionLessThanWindows11() As Boolean

            Dim rtnWinBlock As Boolean = False
            Dim _tmpOSVersion As Version
            _tmpOSVersion = Environment.OSVersion.Version
            ' Because And binds tighter than OrElse, the test reads Major < 10 OrElse (Major = 10
            ' And Build < 22000). Version 10.0.19045 or 6.3 gives True, and 10.0.22631 gives
            ' False.
            If _tmpOSVersion.Major < 10 OrElse _tmpOSVersion.Major = 10 And _tmpOSVersion.Build < 22000 Then
                'windows 11 have the build 22000
                'windows 10 nxt build is 19045
                'Code 	                Description
                'Major=10, Build>=22000 	All Windows 11 versions 	    Major = 10, Minor = 0
                'Major=10, Build<22000 	Last version of Windows 10      Major = 10, Minor = 0
                '                           First version of Windows 10 	Major = 10, Minor = 0
                'Major<10 	            Windows 8.1 and earlier     
                'SO version below Windows 11 - 10.0.22000
                rtnWinBlock = True
            End If
            Return rtnWinBlock
        End Function

        Private Async Sub hGui_ChangeConnectionMode() Handles appGUI.evChangeConnectionMode

            ' The project must be closed before the mode changes. If it is still open afterwards,
            ' for example because the user declined to close it, the switch is abandoned.
            mdlProjectManagement.hGui_CloseProject(True)
            If appModel.fbIsProjectOpen Then
                'no ha cerrado proyecto
                Exit Sub
            End If

            ' Leaving eCloud mode means first awaiting the disconnect from the core while the wait
            ' dialog names it, then disabling eCloud and showing local-network mode.
            If cloudConnActive Then

                Dim msg As String
                If L4ToGrpcBridge.CoreName Is Nothing OrElse L4ToGrpcBridge.CoreName = String.Empty Then
                    msg = "<" & L4ToGrpcBridge.CoreSerialNumber & ">"
                Else
                    msg = L4ToGrpcBridge.CoreName
                End If
                msg = My.Resources.StringResources.eCloudCerrandoConexionCon2 _
                    & vbCrLf _
                    & vbCrLf _
                    & msg

                pShowWaitDialog(msg, STR_APP_NAME)
                Await L4ToGrpcBridge.DisconnectFromCoreService

                pDisableECloud()

                clsNEOcGUI.frmMain.lblConnectionInfo.Text = My.Resources.StringResources.eCloudModoRedLocal
                clsNEOcGUI.frmMain.ttMainForm.SetToolTip(clsNEOcGUI.frmMain.lblConnectionInfo, clsNEOcGUI.frmMain.lblConnectionInfo.Text)

                pHideWaitDialog()

            End If

            clsNEOcGUI.frmMain.pShowECloudState(cloudConnActive)


            ' The eCloud window is always a fresh instance. The field is cleared again once
            ' pShowWindow returns, so later code finds no old window.
            If clsNEOcGUI.frmECloud IsNot Nothing Then
                clsNEOcGUI.frmECloud.Dispose()
                clsNEOcGUI.frmECloud = Nothing
            End If
            clsNEOcGUI.frmECloud = New clsFormECloud()
            clsNEOcGUI.frmECloud.pShowWindow()
            clsNEOcGUI.frmECloud = Nothing

            ' cloudConnActive may have changed while the eCloud window was open, so the indicator
            ' and the texts below are built from its current value.
            clsNEOcGUI.frmMain.pShowECloudState(cloudConnActive)

            Dim dialogText As String
            Dim labelText As String
            If cloudConnActive Then

                If L4ToGrpcBridge.CoreName Is Nothing OrElse L4ToGrpcBridge.CoreName = String.Empty Then
                    dialogText = "<" & L4ToGrpcBridge.CoreSerialNumber & ">"
                Else
                    dialogText = L4ToGrpcBridge.CoreName
                End If


                ' In eCloud mode the label shows the core name or bracketed serial, plus the core
                ' user. The dialog names only the core.
                labelText = My.Resources.StringResources.eCloudConexionECloud _
                       & " :: " _
                       & dialogText _
                       & " / " _
                       & L4ToGrpcBridge.CoreUser

                dialogText = My.Resources.StringResources.eCloudTrabajandoEnModoConexionECloud _
                       & vbCrLf _
                       & vbCrLf _
                       & dialogText

                AddHandler L4ToGrpcBridge.DeviceDiscovered, AddressOf mdlDiscover.hCloudDiscover_AddDiscovered

            Else

                ' Local mode creates a new discovery object and routes its discoveries to the
                ' local handler. eCloud mode instead subscribes to the bridge's discovery event.
                appDiscover = New clsDiscover()

                labelText = My.Resources.StringResources.eCloudConexionLocal

                dialogText = My.Resources.StringResources.eCloudTrabajandoEnModoRedLocal

                AddHandler appDiscover.addDiscovered, AddressOf mdlDiscover.hDiscover_AddDiscovered
            End If

            ' labelText goes to the label and its tooltip, while dialogText is the text of the dialog.
            clsNEOcGUI.frmMain.lblConnectionInfo.Text = labelText
            clsNEOcGUI.frmMain.ttMainForm.SetToolTip(clsNEOcGUI.frmMain.lblConnectionInfo, labelText)
            foShowOkDialog(dialogText, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)

            ' The welcome window is rebuilt after every mode change, so it opens for the newly
            ' chosen mode.
            If clsNEOcGUI.frmWelcome IsNot Nothing Then
                clsNEOcGUI.frmWelcome.Dispose()
                clsNEOcGUI.frmWelcome = Nothing
            End If
            clsNEOcGUI.frmWelcome = New clsFormWelcome()
            clsNEOcGUI.frmWelcome.pShowWindow()

        End Sub

        Public Async Function pStartECloud(user As String, pass As String, userId As String, coreSN As String, coreId As String, coreVer As String) As Task(Of L4ToGrpcClient.TConnectionResult)

            ' Unknown is returned without trying to connect when eCloud mode is not active.
            ' Callers must set cloudConnActive before calling.
            Dim connectionResult As L4ToGrpcClient.TConnectionResult = L4ToGrpcClient.TConnectionResult.Unknown

            If Not cloudConnActive Then Return connectionResult

            ' The connection always asks for the technical application level and passes Nothing as
            ' the last argument. The result is returned unchanged, so fbGetEcloudErrorString can
            ' turn it into a message.
            connectionResult = Await L4ToGrpcBridge.ConnectToCoreService(user,
                                                                        pass,
                                                                        userId,
                                                                        coreSN,
                                                                        coreId,
                                                                        coreVer,
                                                                        Core.tAppLevel.AppLevel_Technical,
                                                                        Nothing)

            Return connectionResult

        End Function

#End Region
    End Module

' Handles the program's background coordination and its cloud connection. It raises update-request
' flags under their mutexes, sets up the master/backup pairing on controller devices, and checks
' the system controller's clock against the PC clock. It also compares device descriptions and
' keeps a ten-slot recent-project list in the exe configuration. The cloud part follows a fixed
' life cycle: pInitECloud creates the bridge client, a cancellable status task and a one-second
' lost-connection timer; pStartECloud connects; pFinishECloud and pDisableECloud tear these down.
' fbEnsureFirebaseSessionForECloud signs in, picks a user account and then refreshes the main
' form's user display. All of this works through shared module state such as cloudConnActive,
' cloudConnLost, L4ToGrpcBridge, dbEvacCloud and lastECloudFirebaseUserUid.
Imports System.Configuration

Partial Module mdlMain

    'constantes de puerto del socket


    'lista de los últimos proyectos abiertos


    Friend Sub pSystemOnDate()
        ' Sets every update-request flag, but does nothing while the system is updating. Each flag
        ' except neoUpdatePresets is written while its paired mutex is held, so code that reads
        ' the flag under the same mutex never sees it change halfway through its own work.
        If Sistema.SysStatus.SysUpdating Then Exit Sub
        mutexProcessingEvents.WaitOne()
        neoUpdateEvents = True
        mutexProcessingEvents.ReleaseMutex()

        mutProcessingZones.WaitOne()
        neoUpdateZones = True
        mutProcessingZones.ReleaseMutex()

        neoUpdatePresets = True

        mutProcessingPaMics.WaitOne()
        neoUpdateZALROVIOMics = True
        mutProcessingPaMics.ReleaseMutex()

        mutProcessingOther.WaitOne()
        neoUpdateOther = True
        mutProcessingOther.ReleaseMutex()
    End Sub

    Friend Sub pUpdateMasterBackupConfig()
        ' In BACKUP work mode no device is touched. When Sistema is Nothing the whole method does
        ' nothing.
        If Not Sistema Is Nothing AndAlso Sistema.WorkMode = Sys.WorkingMode.BACKUP Then Exit Sub
        If Not Sistema Is Nothing Then
            Dim equipoController = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MASTER)
            Dim equipoBackup = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP)
            If Not equipoController Is Nothing Then
                If equipoBackup Is Nothing Then
                    equipoController.DLLReference.foSetMasterBackupModeConfig(False, "0.0.0.0", "0.0.0.0")
                Else
                    Dim ipBackup As String = equipoBackup.IP
                    Dim ipMaster As String = equipoController.IP
                    ' Both devices receive the same (master IP, backup IP) pair, so each holds an
                    ' identical view of the roles. The controller is configured first.
                    equipoController.DLLReference.foSetMasterBackupModeConfig(True, ipMaster, ipBackup)
                    equipoBackup.DLLReference.foSetMasterBackupModeConfig(True, ipMaster, ipBackup)
                End If
            End If
        End If
    End Sub
    Friend Sub pCheckSysctrlDateTime()
        ' Static keeps its value between calls. Once a drift has been handled, no further prompt
        ' appears until MASTER mode or a missing system controller resets the flag.
        Static bTimeDiffDetected As Boolean = False
        Dim equipoSysCtrl As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL)
        If Not equipoSysCtrl Is Nothing Then
            If Sistema.WorkMode = Sys.WorkingMode.MASTER Then
                bTimeDiffDetected = False
                ' In MASTER mode the device's automatic time update is switched off on every call,
                ' and the drift check is skipped.
                equipoSysCtrl.DLLReference.foSetTimeAutoUpdateEnable(False)
            Else
                If Not bTimeDiffDetected Then
                    Dim neoDateTime As Date
                    ' Reads the device clock into neoDateTime, passing 1000 as the second
                    ' argument. The returned object is indexed by "state" to learn whether the
                    ' read succeeded.
                    Dim timeDiffval = equipoSysCtrl.DLLReference.foGetDeviceTime(neoDateTime, 1000)
                    If timeDiffval("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_OK Then
                        ' The drift threshold is 60 seconds in either direction. For example,
                        ' device 10:00:00 against PC 10:01:05 gives 65, which prompts; a gap of 59
                        ' seconds does not.
                        If Math.Abs(DateDiff(DateInterval.Second, neoDateTime, Now())) >= 60 Then
                            ' If another dialog is already showing, the prompt is skipped and the
                            ' flag stays False, so the next call tries again.
                            If Not clsNEOcGUI.frmDialog.Visible Then
                                Dim dlgResult As DialogResult = clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.AvisoCambioFechaHoraNEO, ControlChars.NewLine + (neoDateTime.ToShortDateString + " - " + neoDateTime.ToString("HH:mm:ss")) + ControlChars.NewLine, ControlChars.NewLine + (Now.ToShortDateString + " - " + Now.ToString("HH:mm:ss")) + ControlChars.NewLine), STR_APP_NAME, clsFrmDialog.Image.Question, "", False, False, "", False)
                                If dlgResult = DialogResult.Yes Then
                                    ' A Yes answer writes the time to the device and then turns
                                    ' automatic updating on. A No answer only turns it off. Either
                                    ' way the flag is set, so the user is asked once.
                                    equipoSysCtrl.DLLReference.foSetTime()
                                    equipoSysCtrl.DLLReference.foSetTimeAutoUpdateEnable(True)
                                Else
                                    equipoSysCtrl.DLLReference.foSetTimeAutoUpdateEnable(False)
                                End If
                                bTimeDiffDetected = True
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' Losing the system controller re-arms the check for when one appears again.
            bTimeDiffDetected = False
        End If
    End Sub
    ''' <summary>
    ''' Two Nothing values match, and one Nothing against text does not. Otherwise the texts match
    ''' if they are identical, or if, after the same normalisation, both are found by IndexOf in the
    ''' same description group (extension, controller or standalone).
    ''' </summary>
    Friend Function fvCheckNeoDescriptions(desc1 As String, desc2 As String) As Boolean
        If desc1 Is Nothing And desc2 Is Nothing Then
            Return True
        ElseIf desc1 Is Nothing And Not desc2 Is Nothing Then
            Return False
        ElseIf Not desc1 Is Nothing And desc2 Is Nothing Then
            Return False
        ElseIf desc1 = desc2 Then
            Return True
        Else
            ' The "+" is removed before "NEO " so that plus variants also lose their prefix. For
            ' example, "NEO+ X" becomes "NEO X" and then "X".
            desc1 = desc1.Replace("+", "")
            desc2 = desc2.Replace("+", "")

            desc1 = desc1.Replace("NEO ", String.Empty).Trim
            desc2 = desc2.Replace("NEO ", String.Empty).Trim

            ' The localized main and backup-controller words are removed and the text trimmed
            ' again. This makes role-labelled descriptions compare equal to plain ones.
            desc1 = desc1.Replace(My.Resources.StringResources.Principal, String.Empty).Trim
            desc2 = desc2.Replace(My.Resources.StringResources.Principal, String.Empty).Trim

            desc1 = desc1.Replace(My.Resources.StringResources.EquipoControladorBackup, String.Empty).Trim
            desc2 = desc2.Replace(My.Resources.StringResources.EquipoControladorBackup, String.Empty).Trim

            If (NEO_EXTENSION_LANG_DESCRIPTIONS.IndexOf(desc1) >= 0) And (NEO_EXTENSION_LANG_DESCRIPTIONS.IndexOf(desc2) >= 0) Then
                Return True
            ElseIf (NEO_CONTROLLER_LANG_DESCRIPTIONS.IndexOf(desc1) >= 0) And (NEO_CONTROLLER_LANG_DESCRIPTIONS.IndexOf(desc2) >= 0) Then
                Return True
            ElseIf (NEO_STANDALONE_LANG_DESCRIPTIONS.IndexOf(desc1) >= 0) And (NEO_STANDALONE_LANG_DESCRIPTIONS.IndexOf(desc2) >= 0) Then
                Return True
            Else
                Return False
            End If

        End If
    End Function

    'añade un proyecto a la lista de los últimos abiertos
    Public Sub pAddRecentPrj(prj As String)
        ' RECENT_PRJS holds ten slots with slot 0 the most recent. A project not in the list
        ' starts from 9, so slots 0 to 8 shift down and the old slot 9 is dropped.
        Dim iExists As Integer = 9
        Dim strNewRecentProject As String = String.Empty
        For index As Integer = 0 To 9
            If RECENT_PRJS(index) = prj Then
                iExists = index
                Exit For
            End If
        Next
        ' For a project found at slot 3, slots 2, 1 and 0 move to 3, 2 and 1, and the project goes
        ' to slot 0. A project already at slot 0 saves nothing.
        If iExists > 0 Then
            Dim objConfig As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            For index As Integer = iExists - 1 To 0 Step -1
                RECENT_PRJS(index + 1) = RECENT_PRJS(index)
                ' Configuration keys are one-based, so slot i is stored as "RecentPrj(i+1)". The
                ' keys RecentPrj1 to RecentPrj10 must already exist, because .Value is set
                ' directly on the indexer's result.
                objConfig.AppSettings.Settings("RecentPrj" + (index + 2).ToString).Value = RECENT_PRJS(index + 1)
            Next
            RECENT_PRJS(0) = prj
            objConfig.AppSettings.Settings("RecentPrj1").Value = RECENT_PRJS(0)
            objConfig.Save(ConfigurationSaveMode.Modified)
            ' The refresh makes later reads of ConfigurationManager.AppSettings return the saved
            ' values instead of the cached ones.
            ConfigurationManager.RefreshSection("appSettings")
        End If
        ' The main form's list is refreshed on every call, even when nothing moved.
        clsNEOcGUI.frmMain.pUpdateRecentProjects(RECENT_PRJS)
    End Sub

    ''' <summary>
    ''' Only runs when the cloud flag, the bridge and the system all exist. It drops the UDP stream
    ''' on NEO_DLL_PORT_UDP for the IP of every master or extension device (plain or plus); other
    ''' device types leave ipAddress empty and are skipped.
    ''' </summary>
    Friend Sub pRemoveProjectECloudDeviceLinks()
        If (cloudConnActive) Then
            If Not L4ToGrpcBridge Is Nothing Then
                If Not Sistema Is Nothing Then
                    Dim ipAddress As String = String.Empty
                    For Each equipo As IEquipment In Sistema.Equipment
                        ipAddress = String.Empty
                        If equipo.Type = "neomaster" OrElse equipo.Type = "neomasterplus" Then
                            Dim controller As NEO = DirectCast(equipo, NEO)
                            ipAddress = controller.IP
                        ElseIf equipo.Type = "neoextension" OrElse equipo.Type = "neoextensionplus" Then
                            Dim extension = DirectCast(equipo, NEOExtension)
                            ipAddress = extension.IP
                        End If
                        If ipAddress <> String.Empty Then
                            L4ToGrpcBridge.RemoveUdpDataStream(ipAddress, NEO_DLL_PORT_UDP, False)
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An active session is torn down first, so at most one bridge, status task and timer exist at
    ''' a time. The new cancellation token is what pFinishECloud later cancels to stop
    ''' thCheckECloudStatus.
    ''' </summary>
    Public Sub pInitECloud()
        If cloudConnActive Then pDisableECloud()
        'Variable activación
        cloudConnActive = True
        'Flags de estado
        cloudConnEstablished = False
        cloudConnLost = False
        'Cliente L4ToGrpc
        L4ToGrpcBridge = New MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient
        cloudCancellationSource = New Threading.CancellationTokenSource
        Task.Run(Sub() thCheckECloudStatus(cloudCancellationSource.Token))

        'Create Timer for Check CloudConnLost Event
        If Not tmrCheckCloudConnLost Is Nothing Then
            tmrCheckCloudConnLost.Stop()
            tmrCheckCloudConnLost.Dispose()
            tmrCheckCloudConnLost = Nothing
        End If
        tmrCheckCloudConnLost = New Timer
        ' The timer polls cloudConnLost once per second (1000 ms).
        tmrCheckCloudConnLost.Interval = 1000
        AddHandler tmrCheckCloudConnLost.Tick, AddressOf hTmrCheckCloudConnLost
        tmrCheckCloudConnLost.Start()
    End Sub
    ''' <summary>
    ''' Requires pInitECloud to have created L4ToGrpcBridge, and passes 15000 as the final argument.
    ''' fbGetEcloudErrorString turns the returned result into display text.
    ''' </summary>
    Public Async Function pStartECloud(user As String, pass As String, userId As String, coreSN As String, coreId As String, coreVer As String) As Task(Of MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult)
        Dim eCloudResult As MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult
        eCloudResult = Await L4ToGrpcBridge.ConnectToCloud(user, pass, userId, coreSN, coreId, coreVer, 15000)
        Return eCloudResult
    End Function
    Friend Sub pRememberLastECloudFirebaseUserUid(ByVal uid As String)
        ' Null or empty values are ignored, so a failed lookup never clears the remembered
        ' account.
        If Not String.IsNullOrEmpty(uid) Then
            lastECloudFirebaseUserUid = uid
        End If
    End Sub
    ''' <summary>
    ''' Runs the async refresh to completion while pumping messages with DoEvents. When called on
    ''' the UI thread, this lets continuations posted back to that thread run instead of blocking on
    ''' them. GetResult rethrows any failure, and the Catch swallows it.
    ''' </summary>
    Friend Sub pRunSyncCloudAccountToMainFormUserUi()
        Try
            Dim t = pSyncCloudAccountToMainFormUserUiAsync()

            While Not t.IsCompleted
                Application.DoEvents()
                Threading.Thread.Yield()
            End While

            t.GetAwaiter().GetResult()
        Catch ex As Exception
            'Just ignore
        End Try
    End Sub
    Friend Async Function pSyncCloudAccountToMainFormUserUiAsync() As Task
        Try
            ' Returns quietly unless cloud mode is on and the cloud database reports a logged-in
            ' user with a uid.
            If Not cloudMode Then Exit Function
            If dbEvacCloud Is Nothing OrElse Not dbEvacCloud.Logged OrElse String.IsNullOrEmpty(dbEvacCloud.UserUid) Then
                Exit Function
            End If

            Dim userUid As String = dbEvacCloud.UserUid
            'running on cloud thread, and then invoking on GUI thread
            'so we can safely Get/Set TextBox text value
            Dim ecloudEmail As String = Await FirebaseGetUserEmail(userUid)
            If Not String.IsNullOrEmpty(ecloudEmail) Then
                ecloudEmail = ecloudEmail.Trim
            End If
            ' In VB a Nothing string compares equal to "". So a missing email matches an empty
            ' user name, and then no re-login is attempted.
            If ecloudEmail <> My.User.Name.Trim Then
                'Only if username is empty or user email matches username, else hide user info and prompt for credentials!
                clsNEOcGUI.pHideUserData()
                clsNEOcGUI.pShowWaitDialog(String.Format(My.Resources.StringResources.eCloudAutenticandoUsuario, My.User.Name), STR_APP_NAME)
                Dim fbSignInResult As Boolean = Await FirebaseLoginUser(My.User.Name, cloudCred)
                clsNEOcGUI.pHideWaitDialog()
                If Not fbSignInResult Then
                    Exit Function
                End If
                userUid = dbEvacCloud.UserUid
            End If

            clsNEOcGUI.pShowUserData()
        Catch ex As Exception
            'Ignore failed UI refresh
        End Try
    End Function
    ''' <summary>
    ''' Nothing passes through as Nothing. Otherwise it returns a new list with the null entries
    ''' removed, and the caller's list is left unchanged.
    ''' </summary>
    Friend Function fbFilterUserAuthEntriesForECloudSelector(entries As List(Of FireBaseClient.UserAuth)) As List(Of FireBaseClient.UserAuth)
        If entries Is Nothing Then
            Return Nothing
        End If
        Dim filteredEntries As New List(Of FireBaseClient.UserAuth)(entries)
        filteredEntries.RemoveAll(Function(userEntry) userEntry Is Nothing)
        Return filteredEntries
    End Function
    ''' <summary>
    ''' Returns True when already logged in. Otherwise it signs in, loads the auth entries and
    ''' selects an account: the remembered one, a dialog choice when there are several, or the only
    ''' entry. It then refreshes the user UI. Any exception gives False.
    ''' </summary>
    Friend Function fbEnsureFirebaseSessionForECloud() As Boolean
        Try
            If Not dbEvacCloud Is Nothing AndAlso dbEvacCloud.Logged Then
                Return True
            End If

            ' Signing in requires cloud mode and a non-empty stored credential.
            If cloudMode = False OrElse String.IsNullOrEmpty(cloudCred) Then
                Return False
            End If

            Dim traceName As String = My.User.Name.Trim
            clsNEOcGUI.pShowWaitDialog(String.Format(My.Resources.StringResources.eCloudAutenticandoUsuario, traceName), STR_APP_NAME)
            Dim fbSignInResult As Boolean = False
            ' The login runs on the thread pool while this thread blocks in WaitAll, so its
            ' continuations never need the blocked thread. A fault surfaces as an exception that
            ' the outer Catch turns into False.
            Dim taskFBLoginUser = Task.Run(Async Function()
                                               fbSignInResult = Await FirebaseLoginUser(traceName, cloudCred)
                                               Return fbSignInResult
                                           End Function)
            Task.WaitAll(taskFBLoginUser)
            clsNEOcGUI.pHideWaitDialog()
            If Not fbSignInResult Then Return False

            ' Entries already held locally are tried first. Only when there are none are they
            ' fetched from the database and read again.
            Dim authEntriesForUser As List(Of FireBaseClient.UserAuth) = FirebaseGetUserAuthEntriesByAuthUser()
            If authEntriesForUser Is Nothing OrElse authEntriesForUser.Count = 0 Then
                'Go to Fire DB and Get all userAuth entries for authUser
                Dim taskGetUserAuthEntries = Task.Run(Async Function() Await FirebaseGetUserAuthEntries())
                Task.WaitAll(taskGetUserAuthEntries)
                authEntriesForUser = FirebaseGetUserAuthEntriesByAuthUser()
            End If

            authEntriesForUser = fbFilterUserAuthEntriesForECloudSelector(authEntriesForUser)
            If authEntriesForUser Is Nothing OrElse authEntriesForUser.Count = 0 Then
                Return False
            End If

            If Not String.IsNullOrEmpty(lastECloudFirebaseUserUid) Then
                Dim sameLastUid As String = Nothing
                For Each userEntry In authEntriesForUser
                    ' The remembered uid is matched case-insensitively, but the uid stored is the
                    ' entry's own spelling. A match selects that account without showing any
                    ' dialog.
                    If String.Equals(userEntry.userUid, lastECloudFirebaseUserUid, StringComparison.OrdinalIgnoreCase) Then
                        sameLastUid = userEntry.userUid
                        Exit For
                    End If
                Next

                If Not String.IsNullOrEmpty(sameLastUid) AndAlso Not dbEvacCloud Is Nothing Then
                    dbEvacCloud.SelectedUserUid = sameLastUid
                    pRunSyncCloudAccountToMainFormUserUi()
                    Return True
                End If
            End If

            If authEntriesForUser.Count > 1 Then
                Dim prevSelUid As String = Nothing
                Try
                    ' Whatever FirebaseGetUserEmail returns for the logged-in uid becomes the
                    ' dialog's preselection. Any failure leaves it Nothing.
                    Dim taskGetUidFromEmail = Task.Run(Async Function() Await FirebaseGetUserEmail(dbEvacCloud?.UserUid))
                    Task.WaitAll(taskGetUidFromEmail)
                    prevSelUid = taskGetUidFromEmail.Result
                Catch ex As Exception
                    'Ignore
                End Try
                Using dlgSel As New frmUserAccountSelect
                    dlgSel.SetAccounts(authEntriesForUser, prevSelUid, traceName)
                    ' Cancelling the dialog returns False, although the sign-in above has already
                    ' completed.
                    If dlgSel.ShowDialog(clsNEOcGUI.frmMain) <> DialogResult.OK Then
                        Return False
                    End If

                    If Not dlgSel.SelectedAccount Is Nothing Then
                        If Not String.IsNullOrEmpty(dlgSel.SelectedAccount.userUid) Then
                            Try
                                Dim authUserUid = If(dbEvacCloud?.UserUid, String.Empty)
                                If Not String.IsNullOrEmpty(authUserUid) Then
                                    ' Subscribes using the logged-in user's uid, not the selected
                                    ' account's. Failures are ignored, so the selection still goes
                                    ' ahead.
                                    Dim taskSubscribeUser = Task.Run(Async Function() Await FirebaseSubscribeToUser(authUserUid))
                                    Task.WaitAll(taskSubscribeUser)
                                End If
                            Catch ex As Exception
                                'Ignore and select anyway
                            End Try
                        End If

                        If Not dbEvacCloud Is Nothing AndAlso Not String.IsNullOrEmpty(dlgSel.SelectedAccount.userUid) Then
                            dbEvacCloud.SelectedUserUid = dlgSel.SelectedAccount.userUid
                            pRememberLastECloudFirebaseUserUid(dlgSel.SelectedAccount.userUid)
                        End If
                    Else
                        Return False
                    End If
                End Using
            Else
                ' With exactly one entry it is selected directly. An empty uid leaves the
                ' selection unchanged, but the method still returns True.
                If Not dbEvacCloud Is Nothing AndAlso Not String.IsNullOrEmpty(authEntriesForUser(0).userUid) Then
                    dbEvacCloud.SelectedUserUid = authEntriesForUser(0).userUid
                    pRememberLastECloudFirebaseUserUid(authEntriesForUser(0).userUid)
                End If
            End If

            pRunSyncCloudAccountToMainFormUserUi()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Sub pRefreshMainFormUiAfterECloudCoreSelection()
        If cloudConnActive AndAlso Not L4ToGrpcBridge Is Nothing Then
            Dim coreNmOrSN As String
            ' A missing core name falls back to the serial number in angle brackets. For example,
            ' serial 1234 with no name shows "<1234>".
            If L4ToGrpcBridge.CoreName Is Nothing OrElse L4ToGrpcBridge.CoreName = String.Empty Then
                coreNmOrSN = "<" & L4ToGrpcBridge.CoreSerialNumber & ">"
            Else
                coreNmOrSN = L4ToGrpcBridge.CoreName
            End If
            Dim _infoText As String = My.Resources.StringResources.eCloudConexionECloud + " :: " + clsNEOcGUI.frmMain.auxCoreParentName + " :: " + coreNmOrSN + " / " + clsNEOcGUI.frmMain.auxCoreProject + " / " + clsNEOcGUI.frmMain.auxCoreCountry + " / " + clsNEOcGUI.frmMain.auxCoreLocation
            ' The label text is already built here, so the variable is reused as the confirmation
            ' dialog's message.
            coreNmOrSN = My.Resources.StringResources.eCloudTrabajandoEnModoConexionECloud + ControlChars.NewLine + ControlChars.NewLine + coreNmOrSN
            ' Each call adds another subscription, so this should run once per bridge. Otherwise
            ' hCloudDiscover_AddDiscovered runs once for each time the handler was added.
            AddHandler L4ToGrpcBridge.DeviceDiscovered, AddressOf hCloudDiscover_AddDiscovered
            clsNEOcGUI.frmMain.lblConnectionInfo.Text = _infoText
            clsNEOcGUI.frmMain.ttMainForm.SetToolTip(clsNEOcGUI.frmMain.lblConnectionInfo, _infoText)
            clsNEOcGUI.frmMain.pShowECloudState(cloudConnActive)
            clsNEOcGUI.foShowOkDialog(coreNmOrSN, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
        End If
    End Sub

    Public Sub pDisableECloud()
        ' pFinishECloud exits early unless cloudConnActive is True, so the teardown has to run
        ' before the flag is cleared.
        pFinishECloud()
        cloudConnActive = False
    End Sub

    Public Sub pFinishECloud()
        If Not cloudConnActive Then Exit Sub
        ' The timer is stopped first so that no lost-connection dialog can appear during shutdown.
        ' Next the status task is cancelled, and only then is the bridge disconnected.
        If Not tmrCheckCloudConnLost Is Nothing Then
            tmrCheckCloudConnLost.Stop()
            tmrCheckCloudConnLost.Dispose()
            tmrCheckCloudConnLost = Nothing
        End If
        If Not cloudCancellationSource Is Nothing Then
            cloudCancellationSource.Cancel()
            cloudCancellationSource.Dispose()
            cloudCancellationSource = Nothing
        End If
        If Not L4ToGrpcBridge Is Nothing Then
            ' Blocks until the disconnect finishes. A failure propagates to the caller and the
            ' bridge reference is then not cleared.
            Dim taskDisconnect = Task.Run(Async Function() Await L4ToGrpcBridge.DisconnectFromCloud())
            Task.WaitAll(taskDisconnect)
            L4ToGrpcBridge = Nothing
        End If
    End Sub

    Private Sub hTmrCheckCloudConnLost()
        ' The timer is stopped on every tick and restarted only while the connection is intact.
        ' Once a loss is seen, the warning appears once and polling ends.
        tmrCheckCloudConnLost.Stop()
        'Timer triggered as Notification, doble conn check to minimize notify misfires
        If cloudConnLost Then
            clsNEOcGUI.foShowOkCloudDialog(My.Resources.StringResources.eCloudConexionPerdida + ControlChars.NewLine + ControlChars.NewLine + My.Resources.StringResources.eCloudConexionPerdida2, STR_APP_NAME, clsFrmDialog.Image.Warning, "", True)
        Else
            tmrCheckCloudConnLost.Start()
        End If
    End Sub

    Public Function fbGetEcloudErrorString(eCloudErr As MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult) As String
        Dim ErrorDescription As String
        Try
            ' Both read-timeout results reuse their network-failure text. OK maps to the success
            ' text, and any value not listed falls back to the unknown-error text.
            Select Case eCloudErr
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.UNKNOWN
                    ErrorDescription = My.Resources.StringResources.eCloudErrorDesconocido
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.CONNECTING
                    ErrorDescription = My.Resources.StringResources.eCloudErrorConexion
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.WRONG_DATA_ERROR
                    ErrorDescription = My.Resources.StringResources.eCloudErrorValidacion
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.AUTHENTICATION_FAILED_ECLOUD
                    ErrorDescription = My.Resources.StringResources.eCloudErrorAutenticacionECloud
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.NETWORK_FAILED_ECLOUD
                    ErrorDescription = My.Resources.StringResources.eCloudErrorConexionECloud
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.READTIMEOUT_FAILED_ECLOUD
                    ErrorDescription = My.Resources.StringResources.eCloudErrorConexionECloud
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.ECLOUD_WRONGS_PARAMETERS
                    ErrorDescription = My.Resources.StringResources.eCloudErrorParametrosECloud
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.AUTHENTICATION_FAILED_ECORE
                    ErrorDescription = My.Resources.StringResources.eCloudErrorAutenticacionECore
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.NETWORK_FAILED_ECORE
                    ErrorDescription = My.Resources.StringResources.eCloudErrorConexionECore
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.READTIMEOUT_FAILED_ECORE
                    ErrorDescription = My.Resources.StringResources.eCloudErrorConexionECore
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.ECORE_WRONGS_PARAMETERS
                    ErrorDescription = My.Resources.StringResources.eCloudErrorParametrosECore
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.ECORE_PROFILE_UNSUPPORTED
                    ErrorDescription = My.Resources.StringResources.eCloudErrorPerfilNoCompatibleVersion
                Case MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult.OK
                    ErrorDescription = My.Resources.StringResources.eCloudConexionCorrecta
                Case Else
                    ErrorDescription = My.Resources.StringResources.eCloudErrorDesconocido
            End Select
        Catch
            ErrorDescription = My.Resources.StringResources.eCloudErrorDesconocido
        End Try
        Return ErrorDescription
    End Function

    Friend Function FirebaseUnsubscribeToUserSystems() As Boolean
        ' Unsubscribes only when the cloud client exists and is logged in. The return value tells
        ' whether the call was made.
        If dbEvacCloud Is Nothing Then
            Return False
        ElseIf Not dbEvacCloud.Logged Then
            Return False
        Else
            dbEvacCloud.UnsubscribeToUserSystems()
            Return True
        End If
    End Function


End Module

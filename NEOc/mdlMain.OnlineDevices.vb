' Updates the on-screen status of the configured equipment, the main form's status LEDs and the
' property-view message from the live connection state of the controllers, the extension units and
' the ZALROVIO bus devices. The routine first drops stale discovery entries. It then resolves the
' active, main and backup controllers and derives three found flags from them. Those flags drive
' the per-equipment pass and are then written into General.Sistema.SysStatus, which the LED and
' message logic reads afterwards. The whole run holds mutOnlineDevices, waiting at most 100 ms for
' it and releasing it on both the normal and the error path, and it ends by calling the upload,
' ZALROVIO, VCC and FlexNet checks with False.
Imports System.Net.Mail
Imports log4net
Imports MELDAREL.Device.NEO240EN
Imports MELDAREL.Device.NEO240EN.flexnet.Command


Partial Module mdlMain
    ''' <summary>
    ''' Uses unstructured error handling: any runtime error jumps straight to Err_Handler, which
    ''' logs it and releases the mutex, so every later step of that run is skipped, including the
    ''' status writes into SysStatus and the four trailing checks.
    ''' </summary>
    Private Sub hAPI_CheckOnlineDevices()
        On Error GoTo Err_Handler

        Dim discoverTime As Date
        ' FoundMain tracks the active controller, FoundState the main one and FoundHotState the
        ' backup one. Each is set only when that controller's DLL reference is connected and
        ' reports the same model string as the configured Model.
        Dim FoundMain As Boolean = False
        Dim FoundState As Boolean = False
        Dim FoundHotState As Boolean = False
        Dim sysCtrl As NEO
        Dim sysCtrl_Backup As NEO
        Dim sysState As NEO

        ' A run that cannot take the mutex within 100 ms returns here, before Err_Handler. This
        ' matters because Mutex.ReleaseMutex throws when the calling thread does not own the
        ' mutex, so the handler's release must only run after WaitOne has succeeded.
        If mutOnlineDevices.WaitOne(100) = False Then
            Exit Sub
        End If

        ' Ages out discovery entries that have not been seen for more than 10 seconds, so
        ' colOnlineDevices keeps only recently heard devices.
        For Each itm As clsDiscover.sDISCOVERED_DEVICE In colOnlineDevices
            discoverTime = New Date()
            ' lastSeen must match DateFormat followed by " HH:mm:ss" in clsNEOcGUI.currentCulture.
            ' ParseExact throws FormatException on any other text, which sends the run to
            ' Err_Handler and skips everything below.
            discoverTime = Date.ParseExact(itm.lastSeen, DateFormat & " HH:mm:ss", clsNEOcGUI.currentCulture)
            ' For example, an entry last seen at 12:00:00 and checked at 12:00:11 gives 11 > 10
            ' and is removed, while one checked at 12:00:10 gives exactly 10 and is kept.
            If DateDiff(DateInterval.Second, discoverTime, Now) > 10 Then
                ' The collection is keyed by MAC address, so the entry is removed by its mac
                ' rather than by the item itself.
                colOnlineDevices.Remove(itm.mac)
            End If
        Next

        ' sysState is the source for FoundMain, SIMEcontrol, the ZALROVIO bus lists and the extension
        ' master IP checks below.
        sysState = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        ' The main and backup controllers are looked up separately from the active one. They feed
        ' FoundState and FoundHotState and the per-controller tree status, while sysState feeds
        ' FoundMain.
        sysCtrl = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        sysCtrl_Backup = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)

        FoundState = False
        FoundHotState = False
        If Not sysState Is Nothing Then
            ' Uses And rather than AndAlso, so RemoteModelString is read even when Connected is
            ' False. A controller that is connected but reports a different model does not count
            ' as found.
            If sysState.DLLReference.Connected And (sysState.DLLReference.RemoteModelString = sysState.Model) Then
                ' FoundMain is the only guard for the sysState reads in the ZALROVIO branch and for
                ' SIMEcontrol.
                FoundMain = True
            End If
        End If
        'Actualiza el estado de los equipos en pantalla
        If Not sysCtrl Is Nothing Then
            ' The same connected-and-model-matches rule as for sysState. A controller that fails
            ' it is shown with the not-found pattern in Online mode below.
            If sysCtrl.DLLReference.Connected And (sysCtrl.DLLReference.RemoteModelString = sysCtrl.Model) Then
                'device online in IP
                FoundState = True
                'device online in IP
                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                    ' The first matching branch wins. Each master/backup disagreement case (device
                    ' and system disagree on enable, IP mismatch, or the main device claiming to
                    ' be the backup) gives the same pattern: the controller's Linked value
                    ' followed by True, False, True, False.
                    If sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso Not General.Sistema.MasterBackupEnabled Then
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl.Key, sysCtrl.Linked, True, False, True, False)
                    ElseIf sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = False AndAlso General.Sistema.MasterBackupEnabled Then
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl.Key, sysCtrl.Linked, True, False, True, False)
                    ElseIf sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso (sysCtrl.IP <> (String.Join(".", sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP))) Then
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl.Key, sysCtrl.Linked, True, False, True, False)
                    ElseIf sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso (sysCtrl_Backup.IP <> (String.Join(".", sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP))) Then
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl.Key, sysCtrl.Linked, True, False, True, False)
                    ElseIf sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.iAmBackup Then
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl.Key, sysCtrl.Linked, True, False, True, False)

                    ElseIf sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive Then
                        ' Hibernation is only checked once none of the disagreement cases hold. It
                        ' sets the last flag instead of the fourth one, and a fully consistent,
                        ' non-hibernating main controller gets the remaining flags all False.
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl.Key, sysCtrl.Linked, True, False, False, True)
                    Else
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl.Key, sysCtrl.Linked, True, False, False, False)
                    End If
                Else
                    ' In any work mode other than Online, even a connected and model-matching
                    ' controller is shown offline.
                    appGUI.pEquipment_SetOfflineStatus(sysCtrl.Key)
                End If

            Else
                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                    ' Not connected, or connected with a different model: in Online mode it gets
                    ' True in the second argument and False in all others. This is the same
                    ' pattern the ZALROVIO pass uses for items missing from the bus.
                    appGUI.pEquipment_SetOnlineStatus(sysCtrl.Key, True, False, False, False, False)
                Else
                    appGUI.pEquipment_SetOfflineStatus(sysCtrl.Key)
                End If

            End If
        End If
        If Not sysCtrl_Backup Is Nothing Then
            If sysCtrl_Backup.DLLReference.Connected And (sysCtrl_Backup.DLLReference.RemoteModelString = sysCtrl_Backup.Model) Then
                ' FoundHotState is set before the work-mode check, so SysCtrlBackupOnline later
                ' reflects the connection even outside Online mode.
                FoundHotState = True
                'device online in IP
                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                    If sysCtrl_Backup.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = False Then
                        ' A backup with master/backup disabled on the device gets the fourth flag
                        ' set, but True is passed where the disagreement branches below pass the
                        ' backup's Linked value.
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl_Backup.Key, True, True, False, True, False)
                    ElseIf sysCtrl_Backup.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso sysCtrl.IP <> String.Join(".", sysCtrl_Backup.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP) Then
                        ' These disagreement branches pass the backup's own Linked value; the
                        ' other branches pass True.
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl_Backup.Key, sysCtrl_Backup.Linked, True, False, True, False)
                    ElseIf sysCtrl_Backup.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso sysCtrl_Backup.IP <> String.Join(".", sysCtrl_Backup.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP) Then
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl_Backup.Key, sysCtrl_Backup.Linked, True, False, True, False)
                    ElseIf sysCtrl_Backup.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso sysCtrl_Backup.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.iAmBackup = False Then
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl_Backup.Key, sysCtrl_Backup.Linked, True, False, True, False)

                    ElseIf sysCtrl_Backup.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive = False AndAlso sysCtrl.DLLReference.Connected AndAlso sysCtrl.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive = False Then
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl_Backup.Key, True, True, False, True, False)
                    ElseIf sysCtrl_Backup.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive Then
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl_Backup.Key, True, True, False, False, True)
                    Else
                        appGUI.pEquipment_SetOnlineStatus(sysCtrl_Backup.Key, True, True, False, False, False)
                    End If
                Else
                    appGUI.pEquipment_SetOfflineStatus(sysCtrl_Backup.Key)
                End If
            Else
                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                    appGUI.pEquipment_SetOnlineStatus(sysCtrl_Backup.Key, True, False, False, False, False)
                Else
                    appGUI.pEquipment_SetOfflineStatus(sysCtrl_Backup.Key)
                End If
            End If
        End If


        ' The backup LED is only lit, in yellow, in Online mode while
        ' SysStatus.SysCtrlBackupActive is set. Every other case turns it off.
        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
            If General.Sistema.SysStatus.SysCtrlBackupActive Then
                clsNEOcGUI.frmMain.pSetBackupState(clsFrmMain.LedState.ledOn, Color.Yellow)
            Else
                clsNEOcGUI.frmMain.pSetBackupState(clsFrmMain.LedState.ledOff)
            End If
        Else
            clsNEOcGUI.frmMain.pSetBackupState(clsFrmMain.LedState.ledOff)
        End If

        ' Controllers were handled above, so this pass skips items whose runtime type is exactly
        ' NEO. All type tests in this loop compare exact types, so a subclass of any listed type
        ' would match none of the branches.
        For Each eq In General.Sistema.Equipment
            If (eq.GetType IsNot GetType(NEO)) Then


                ' Offline mode is tested first, so every non-NEO item, including ZALROVIO, VCC and
                ' extension items, is shown offline. In Online mode VCC items fall into an empty
                ' branch and their status is not changed by this routine.
                If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                    appGUI.pEquipment_SetOfflineStatus(eq.Key)
                ElseIf eq.IsZALROVIO Then
                    ' Without a found sysState, ZALROVIO items get every flag but the first cleared,
                    ' the same as an item missing from the bus.
                    If FoundMain = True Then
                        ' Looks the device's Address up in both the devicesV2 and discovered lists
                        ' of the active controller's ZALROVIO config. For example, with Address 5,
                        ' devicesV2 = {addr 3 type A, addr 5 type B} and discovered = {addr 5 type
                        ' C}, i = 1 and i2 = 0 match and B differs from C, so foundAddr and
                        ' changedType are both True and the call gets True, True, True, False,
                        ' False.
                        If eq.GetType Is GetType(MPS) Then
                            If sysState.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                                Dim foundAddr As Boolean = False
                                Dim changedType As Boolean = False
                                If sysState.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                                    ' An address that appears in only one of the two lists leaves
                                    ' foundAddr False. If discovered is Nothing the scan is
                                    ' skipped entirely, and the item is treated as not found.
                                    For i As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                        If CType(eq, MPS).Address = sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                            For i2 As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                                If CType(eq, MPS).Address = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                    foundAddr = True
                                                    If sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                        Exit For
                                                    Else
                                                        changedType = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' Stops at the first devicesV2 entry whose address is also
                                        ' present in discovered. Later entries with the same
                                        ' address are never compared.
                                        If foundAddr Then Exit For
                                    Next
                                End If

                                ' Three outcomes, each applied only in Online mode: same type
                                ' gives True, True, False, False, False; changed type also sets
                                ' the third flag; not found gives True followed by four Falses.
                                If foundAddr Then
                                    If changedType Then
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, True, False, False)
                                        End If
                                    Else
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, False, False, False)
                                        End If
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                        appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                    End If
                                End If
                            Else
                                ' With no devicesV2 list at all, the item is shown as not found.
                                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                    appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                End If
                            End If
                        ElseIf eq.GetType Is GetType(MPSplus) Then
                            If sysState.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                                Dim foundAddr As Boolean = False
                                Dim changedType As Boolean = False
                                If sysState.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                                    For i As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                        If CType(eq, MPSplus).Address = sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                            For i2 As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                                If CType(eq, MPSplus).Address = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                    foundAddr = True
                                                    If sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                        Exit For
                                                    Else
                                                        changedType = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                        If foundAddr Then Exit For
                                    Next
                                End If

                                If foundAddr Then
                                    If changedType Then
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, True, False, False)
                                        End If
                                    Else
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, False, False, False)
                                        End If
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                        appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                    End If
                                End If
                            Else
                                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                    appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                End If
                            End If
                        ElseIf eq.GetType Is GetType(FPMic) Then
                            If sysState.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                                Dim foundAddr As Boolean = False
                                Dim changedType As Boolean = False
                                If sysState.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                                    For i As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                        If CType(eq, FPMic).Address = sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                            For i2 As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                                If CType(eq, FPMic).Address = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                    foundAddr = True
                                                    If sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                        Exit For
                                                    Else
                                                        changedType = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                        If foundAddr Then Exit For
                                    Next
                                End If

                                If foundAddr Then
                                    If changedType Then
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, True, False, False)
                                        End If
                                    Else
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, False, False, False)
                                        End If
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                        appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                    End If
                                End If
                            Else
                                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                    appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                End If
                            End If
                        ElseIf eq.GetType Is GetType(VAP1DE) Then
                            If sysState.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                                Dim foundAddr As Boolean = False
                                Dim changedType As Boolean = False
                                If sysState.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                                    For i As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                        If CType(eq, VAP1DE).Address = sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                            For i2 As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                                If CType(eq, VAP1DE).Address = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                    foundAddr = True
                                                    If sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                        Exit For
                                                    Else
                                                        changedType = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                        If foundAddr Then Exit For
                                    Next
                                End If

                                If foundAddr Then
                                    If changedType Then
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, True, False, False)
                                        End If
                                    Else
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, False, False, False)
                                        End If
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                        appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                    End If
                                End If
                            Else
                                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                    appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                End If
                            End If
                        ElseIf eq.GetType Is GetType(NEXO_ZALROVIO) Then
                            If sysState.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                                Dim foundAddr As Boolean = False
                                Dim changedType As Boolean = False
                                If sysState.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                                    For i As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                        If CType(eq, NEXO_ZALROVIO).Address = sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                            For i2 As Integer = 0 To sysState.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                                If CType(eq, NEXO_ZALROVIO).Address = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                    foundAddr = True
                                                    If sysState.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = sysState.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                        Exit For
                                                    Else
                                                        changedType = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                        If foundAddr Then Exit For
                                    Next
                                End If

                                If foundAddr Then
                                    If changedType Then
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, True, False, False)
                                        End If
                                    Else
                                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, True, False, False, False)
                                        End If
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                        appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                    End If
                                End If
                            Else
                                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                    appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                                End If
                            End If
                        Else
                            ' Other ZALROVIO types are not looked up in the bus lists and always get
                            ' the same flags as an item that was not found.
                            If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                            End If
                        End If
                    Else
                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, False, False, False, False)
                        End If
                    End If
                ElseIf eq.GetType Is GetType(VCC) Then
                ElseIf eq.GetType Is GetType(NEOExtension) Then
                    If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                        ' The previous Connected value is kept so that the main form view is
                        ' refreshed only when this pass changes it.
                        Dim prevConnected As Boolean = CType(eq, NEOExtension).Connected
                        ' The checks run in order and the first failure wins. Each failing branch
                        ' sets Connected to False. The third argument always passes the live DLL
                        ' connection, and the fourth or fifth argument tells a configuration
                        ' problem from a master-IP problem.
                        If Not CType(eq, NEOExtension).DLLReference.Connected Then
                            CType(eq, NEOExtension).Connected = False
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, CType(eq, NEOExtension).DLLReference.Connected, False, False, False)
                        ElseIf fsGetInnerModelStringFromModelCode(CType(eq, NEOExtension).ModelCode) <> CType(eq, NEOExtension).DLLReference.NeoConfig.deviceInfo.modelo Then
                            CType(eq, NEOExtension).Connected = False
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, CType(eq, NEOExtension).DLLReference.Connected, True, False, False)
                        ElseIf fsGetInnerModelStringFromModelCode(CType(eq, NEOExtension).ModelCode) <> fsGetInnerModelStringFromModelCode(CType(eq, NEOExtension).DLLReference.NeoConfig.deviceInfo.modelCode) Then
                            CType(eq, NEOExtension).Connected = False
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, CType(eq, NEOExtension).DLLReference.Connected, True, False, False)
                        ElseIf Not fbCheckCompatibleEtxFirmware(CType(eq, NEOExtension).DLLReference.EtxFwVer) Then
                            CType(eq, NEOExtension).Connected = False
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, CType(eq, NEOExtension).DLLReference.Connected, True, False, False)
                        ElseIf CType(eq, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.masterIP Is Nothing Then
                            CType(eq, NEOExtension).Connected = False
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, CType(eq, NEOExtension).DLLReference.Connected, False, False, False)
                        ElseIf FoundMain = True AndAlso sysState.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = False AndAlso String.Join(".", CType(eq, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.masterIP) <> String.Join(".", sysState.DLLReference.NeoConfig.ethConfig.ip) Then
                            CType(eq, NEOExtension).Connected = False
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, CType(eq, NEOExtension).DLLReference.Connected, False, True, False)
                        ElseIf FoundMain = True AndAlso sysState.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso String.Join(".", CType(eq, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.masterIP) <> String.Join(".", sysState.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP) Then
                            CType(eq, NEOExtension).Connected = False
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, CType(eq, NEOExtension).DLLReference.Connected, False, True, False)
                        ElseIf Not CType(eq, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.linkActive Then
                            CType(eq, NEOExtension).Connected = False
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, CType(eq, NEOExtension).DLLReference.Connected, True, False, False)
                        Else
                            ' This is the only path in the chain that marks the extension as
                            ' Connected.
                            CType(eq, NEOExtension).Connected = True
                            appGUI.pEquipment_SetOnlineStatus(eq.Key, True, CType(eq, NEOExtension).DLLReference.Connected, False, False, False)
                        End If
                        ' The view and its data are refreshed only on a change in Connected, not
                        ' on every pass.
                        If prevConnected <> CType(eq, NEOExtension).Connected Then
                            clsNEOcGUI.frmMain.UpdateCurrentMainFormView()
                            clsNEOcGUI.frmMain.viewProps.pCurrentViewNeedDataRefresh()
                        End If
                    End If
                End If
            End If
        Next

        If FoundMain = True Then
            ' SIMEcontrol is read from the active controller only when FoundMain is set, and is
            ' forced to False otherwise.
            General.Sistema.SysStatus.SIMEcontrol = sysState.DLLReference.UnderSimeControl
        Else
            General.Sistema.SysStatus.SIMEcontrol = False
        End If
        If FoundState = True Then
            ' SysCtrlOnline follows the main controller through FoundState, not the active one,
            ' even when the backup is active. The code below reads it right after it is written
            ' here.
            General.Sistema.SysStatus.SysCtrlOnline = True
        Else
            General.Sistema.SysStatus.SysCtrlOnline = False
        End If
        If FoundHotState = True Then
            General.Sistema.SysStatus.SysCtrlBackupOnline = True
        Else
            General.Sistema.SysStatus.SysCtrlBackupOnline = False
        End If

        ' The Defined, Attached and Online LEDs mirror their SysStatus flags one to one.
        If General.Sistema.SysStatus.SysCtrlDefined Then
            clsNEOcGUI.frmMain.pSetSysCtrlDefined(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetSysCtrlDefined(clsFrmMain.LedState.ledOff)
        End If

        If General.Sistema.SysStatus.SysCtrlAttached Then
            clsNEOcGUI.frmMain.pSetSysCtrlAttached(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetSysCtrlAttached(clsFrmMain.LedState.ledOff)
        End If

        If General.Sistema.SysStatus.SysCtrlOnline Then
            clsNEOcGUI.frmMain.pSetSysCtrlOnline(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetSysCtrlOnline(clsFrmMain.LedState.ledOff)
        End If

        ' Either controller being linked turns the link LED on. Then either one being online
        ' counts as connected: for example, main linked but offline with backup online still gives
        ' LinkedAndConnected.
        If General.Sistema.SysStatus.SysCtrlLinked Or General.Sistema.SysStatus.SysCtrlBackupLinked Then
            clsNEOcGUI.frmMain.pSetSysLinkState(clsFrmMain.LedState.ledOn)
            If General.Sistema.SysStatus.SysCtrlOnline Or General.Sistema.SysStatus.SysCtrlBackupOnline Then
                clsNEOcGUI.frmMain.pSetSystemLinkedAndConnected(clsFrmMain.MainFormLinkStatus.LinkedAndConnected)
            Else
                clsNEOcGUI.frmMain.pSetSystemLinkedAndConnected(clsFrmMain.MainFormLinkStatus.LinkedAndDisconnected)
            End If
        Else
            clsNEOcGUI.frmMain.pSetSysLinkState(clsFrmMain.LedState.ledOff)
            clsNEOcGUI.frmMain.pSetSystemLinkedAndConnected(clsFrmMain.MainFormLinkStatus.Unlinked)
        End If

        ' Data is shown as updated only when the main controller is on date, online and linked.
        ' The backup's state is not considered.
        If General.Sistema.SysStatus.SysCtrlOnDate And General.Sistema.SysStatus.SysCtrlOnline And General.Sistema.SysStatus.SysCtrlLinked Then
            clsNEOcGUI.frmMain.pSetSysDataUpdated(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetSysDataUpdated(clsFrmMain.LedState.ledOff)
        End If

        ' The emergency, fault and disabled LEDs are gated on the main controller's link only.
        ' With only the backup linked, all three stay off.
        If General.Sistema.SysStatus.SysEmg And General.Sistema.SysStatus.SysCtrlLinked Then
            clsNEOcGUI.frmMain.pSetEmgState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetEmgState(clsFrmMain.LedState.ledOff)
        End If

        If General.Sistema.SysStatus.SysFlt And General.Sistema.SysStatus.SysCtrlLinked Then
            clsNEOcGUI.frmMain.pSetFltState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetFltState(clsFrmMain.LedState.ledOff)
        End If

        If General.Sistema.SysStatus.SysDis And General.Sistema.SysStatus.SysCtrlLinked Then
            clsNEOcGUI.frmMain.pSetDisState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetDisState(clsFrmMain.LedState.ledOff)
        End If

        ' The updating and audio-upload LEDs follow their flags with no link gating.
        If General.Sistema.SysStatus.SysUpdating Then
            clsNEOcGUI.frmMain.pSetUpdatingState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetUpdatingState(clsFrmMain.LedState.ledOff)
        End If

        If General.Sistema.SysStatus.SysAudioUpload Then
            clsNEOcGUI.frmMain.pSetMsgUploadState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetMsgUploadState(clsFrmMain.LedState.ledOff)
        End If

        If General.Sistema.SysStatus.SysCtrlDefined Then
            ' Each half is true when that controller is online and linked, or when it is not
            ' linked at all. The whole test fails only when both are linked and neither is online.
            ' For example, main linked and offline with backup unlinked still passes, because Not
            ' SysCtrlBackupLinked is True.
            If ((General.Sistema.SysStatus.SysCtrlOnline And General.Sistema.SysStatus.SysCtrlLinked) Or (Not General.Sistema.SysStatus.SysCtrlLinked)) Or
                ((General.Sistema.SysStatus.SysCtrlBackupOnline And General.Sistema.SysStatus.SysCtrlBackupLinked) Or (Not General.Sistema.SysStatus.SysCtrlBackupLinked)) Then
                ' Message priority: a running update comes first, then incompatible firmware on
                ' any linked and online controller, then the checks on the selected tree node.
                If General.Sistema.SysStatus.SysUpdating Then
                    clsNEOcGUI.frmMain.viewProps.pShowMessage(clsFrmPropertyViewMain.viewMessages.UpdatingSystem)
                ElseIf General.Sistema.SysStatus.SysCtrlOnline And General.Sistema.SysStatus.SysCtrlLinked AndAlso (sysCtrl IsNot Nothing AndAlso Not fbCheckCompatibleEtxFirmware(sysCtrl.DLLReference.EtxFwVer)) OrElse
                    General.Sistema.SysStatus.SysCtrlBackupOnline And General.Sistema.SysStatus.SysCtrlBackupLinked AndAlso (sysCtrl_Backup IsNot Nothing AndAlso Not fbCheckCompatibleEtxFirmware(sysCtrl_Backup.DLLReference.EtxFwVer)) Then
                    clsNEOcGUI.frmMain.viewProps.pShowMessage(clsFrmPropertyViewMain.viewMessages.ErrorFirmwareNotCompatible)
                Else
                    ' The message for the rest depends on the equipment behind the currently
                    ' selected system tree node.
                    Dim key = appGUI.fsGetCurrentSystemTreeNodeKey()
                    ' eq is declared As Object, so the DLLReference and Model members used below
                    ' are resolved by late binding at run time.
                    Dim eq As Object = General.Sistema.getEquipment(key)
                    If Not eq Is Nothing Then
                        ' Only exact NEO or NEOExtension items get the connection and model
                        ' checks. Any other type, or no equipment for the key, shows the item
                        ' list.
                        If eq.GetType Is GetType(NEOExtension) OrElse eq.GetType Is GetType(NEO) Then
                            ' Offline mode lets a disconnected device through to the checks below,
                            ' which then show its item list.
                            If eq.DLLReference.Connected Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                                ' Firmware is only checked for a connected device.
                                If eq.DLLReference.Connected And Not fbCheckCompatibleEtxFirmware(eq.DLLReference.EtxFwVer) Then
                                    clsNEOcGUI.frmMain.viewProps.pShowMessage(clsFrmPropertyViewMain.viewMessages.ErrorFirmwareNotCompatible)
                                ElseIf (eq.Model.Trim(Chr(0)) = fsValidateStringForNEO(eq.DLLReference.NeoConfig.deviceInfo.modelo).Trim(Chr(0))) Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                                    clsNEOcGUI.frmMain.viewProps.pShowCurrentViewItemList()
                                ElseIf fsGetInnerModelStringFromModelCode(CType(eq.DLLReference.NeoConfig.deviceInfo.modelCode, NEO_DEVICE_MODELS)) <> eq.DLLReference.NeoConfig.deviceInfo.modelo Then
                                    clsNEOcGUI.frmMain.viewProps.pShowMessage(clsFrmPropertyViewMain.viewMessages.ErrorModelUnknown)
                                Else
                                    clsNEOcGUI.frmMain.viewProps.pShowMessage(clsFrmPropertyViewMain.viewMessages.ErrorModelMismatch)
                                End If
                            Else
                                clsNEOcGUI.frmMain.viewProps.pShowMessage(clsFrmPropertyViewMain.viewMessages.ErrorDeviceDisconnected)
                            End If
                        Else
                            clsNEOcGUI.frmMain.viewProps.pShowCurrentViewItemList()
                        End If
                    Else
                        clsNEOcGUI.frmMain.viewProps.pShowCurrentViewItemList()
                    End If
                End If
            Else
                clsNEOcGUI.frmMain.viewProps.pShowMessage(clsFrmPropertyViewMain.viewMessages.ErrorControllerDisconnected)
            End If
        Else
            clsNEOcGUI.frmMain.viewProps.pShowMessage(clsFrmPropertyViewMain.viewMessages.ErrorControllerNotInstalled)
        End If

        ' These four checks run only when the run finishes without an error, because an error
        ' jumps past them straight to Err_Handler.
        pUpdateUploadingFilesStatus()
        pCheckZALROVIO(False)
        pCheckVCC(False)
        pCheckFlexNet(False)

' Reached both on the normal path, with Err.Number = 0, and after any runtime error.
Err_Handler:
        If Err.Number <> 0 Then
            ' Logs through a log4net logger named after the declaring type, with the original
            ' exception attached.
            LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType).Error("hAPI_CheckOnlineDevices: " & Err.Description, Err.GetException())
        End If
        'Release objects
        sysState = Nothing
        ' Runs on both paths, so the mutex taken at the top is always given back before the next
        ' run. Exit Sub above keeps runs that never took it away from this line.
        mutOnlineDevices.ReleaseMutex()
    End Sub
End Module

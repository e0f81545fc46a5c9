' Refreshes, in one pass, the online state of every configured device and the status LEDs and
' message in the main window, while holding mutOnlineDevices. It first drops discovered devices
' not seen for more than 10 seconds. It then resolves three NEO controllers: the SYSCTRL_UNKNOWN
' reference, the main one and the backup. It records whether each is connected and reports its
' configured model. Those flags decide the status of both controllers, of the ZALROVIO devices,
' whose addresses are looked up in the reference controller's lists, and of the extension units,
' whose model, firmware and master IP are compared with the configuration. The flags then feed
' Sistema.SysStatus, which drives the LEDs and the property-view message; the ZALROVIO, VCC and
' FlexNet checks run last.
Imports MELDAREL.Device.NEO240EN
Imports LOG.NEOc
Imports MELDAREL.Lib.MUUP
Imports NEOc.clsFrmPropertyViewMain

Partial Module mdlMain

    ''' <summary>
    ''' Takes no arguments and returns nothing, so all its effects land on shared state. That state
    ''' is the discovered-device collection, Sistema.SysStatus, each equipment's status through
    ''' pEquipment_SetOnlineStatus or pEquipment_SetOfflineStatus, and controls on
    ''' clsNEOcGUI.frmMain. The order matters: the controller flags set first are read by the
    ''' equipment loop and the SysStatus writes, and SysStatus must be written before the LED and
    ''' message section reads it.
    ''' </summary>
    Private Sub hAPI_CheckOnlineDevices()
        ' Any runtime error below, including a parse failure in the first loop, jumps to Err_,
        ' which logs it and releases the mutex. The rest of that pass's status and LED updates is
        ' then skipped.
        On Error GoTo Err_
        Dim lastSeen As Date
        ' The SYSCTRL_UNKNOWN controller, used as the reference whose ZALROVIO lists and IP
        ' settings the other equipment is compared against.
        Dim fbRef As NEO
        ' Computed once from the three controllers and reused by the equipment loop and the
        ' SysStatus assignments near the end.
        Dim bIsSysCtrlActive, bIsSysCtrlBkpActive, bIsSebaMuActive As Boolean
        bIsSysCtrlActive = False
        bIsSysCtrlBkpActive = False
        bIsSebaMuActive = False

        ' Waits at most 100 ms for the mutex; if it is not obtained, the pass is skipped without
        ' touching any state. Returning here needs no release because nothing was acquired.
        If Not (mutOnlineDevices.WaitOne(100)) Then
            Exit Sub
        End If

        ' Prunes discovered devices whose last-seen stamp is too old, before any status is worked
        ' out.
        For Each bFound As clsDiscover.sDISCOVERED_DEVICE In mdlDiscover.colOnlineDevices
            lastSeen = New Date
            ' The stamp is text and must match DateFormat followed by " HH:mm:ss" in
            ' clsNEOcGUI.currentCulture exactly; any other layout makes ParseExact throw, which
            ' sends control to Err_.
            lastSeen = DateTime.ParseExact(bFound.lastSeen, DateFormat & " HH:mm:ss", clsNEOcGUI.currentCulture)
            ' Difference in whole seconds up to now. An entry stamped 12:00:00 gives 10 at
            ' 12:00:10 and is kept, and gives 11 at 12:00:11 and is removed by its MAC key.
            If DateDiff(DateInterval.Second, lastSeen, Now) > 10 Then
                colOnlineDevices.Remove(bFound.mac)
            End If
        Next

        ' Any of the three lookups may return Nothing. Later uses are guarded either by a Nothing
        ' check or by the flag computed for that controller.
        fbRef = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_UNKNOWN)
        Dim sysNEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SysCtrl)
        Dim sysNEOBck = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SysCtrlBck)
        bIsSysCtrlActive = False
        bIsSysCtrlBkpActive = False
        ' A controller counts as active only when its link reports connected and the model string
        ' it reports equals the configured Model. A connected device of another model leaves the
        ' flag False. The non-short-circuit And is harmless because the Nothing test before
        ' AndAlso has already passed.
        If Not fbRef Is Nothing AndAlso (fbRef.DLLReference.Connected = True And fbRef.DLLReference.RemoteModelString = fbRef.Model) Then
            bIsSebaMuActive = True
        End If

        ' The first matching case in the chain below sets the main controller's status, so the
        ' ElseIf order decides which state wins when several conditions hold at once.
        If Not sysNEO Is Nothing AndAlso (sysNEO.DLLReference.Connected = True And sysNEO.DLLReference.RemoteModelString = sysNEO.Model) Then
            bIsSysCtrlActive = True

            'update status - NEO Sys
            If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                ' The first five cases all pass (False, True, False) after the first three
                ' arguments. They cover: the device's master-backup enable disagreeing with
                ' Sistema.MasterBackupEnabled, its MainMasterIP joined with "." differing from
                ' sysNEO.IP, its BackupMasterIP differing from the backup's IP, or the device
                ' reporting itself as the backup. Hibernation is tested only after all of these.
                If sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso Sistema.MasterBackupEnabled = False Then
                    pEquipment_SetOnlineStatus(sysNEO.Key, sysNEO.Linked, True, False, True, False)
                ElseIf sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = False AndAlso Sistema.MasterBackupEnabled = True Then
                    pEquipment_SetOnlineStatus(sysNEO.Key, sysNEO.Linked, True, False, True, False)
                ElseIf sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True AndAlso sysNEO.IP <> String.Join(".", sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP) Then
                    pEquipment_SetOnlineStatus(sysNEO.Key, sysNEO.Linked, True, False, True, False)
                ElseIf sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso Not sysNEOBck Is Nothing AndAlso sysNEOBck.IP <> String.Join(".", sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP) Then
                    pEquipment_SetOnlineStatus(sysNEO.Key, sysNEO.Linked, True, False, True, False)
                ElseIf sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.iAmBackup = True Then
                    pEquipment_SetOnlineStatus(sysNEO.Key, sysNEO.Linked, True, False, True, False)
                ElseIf sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive Then
                    ' Hibernation passes True only as the sixth argument and leaves the fourth and
                    ' fifth at their defaults.
                    pEquipment_SetOnlineStatus(sysNEO.Key, sysNEO.Linked, True, , , True)
                Else
                    ' Reached when the master-backup settings agree with the configuration and the
                    ' controller is not hibernating.
                    pEquipment_SetOnlineStatus(sysNEO.Key, sysNEO.Linked, True)
                End If
            Else
                ' Outside COMPLETE mode an active main controller is still shown offline, yet
                ' bIsSysCtrlActive stays True and later sets SysCtrlOnline.
                pEquipment_SetOfflineStatus(sysNEO.Key)
            End If
        ElseIf Not sysNEO Is Nothing AndAlso General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
            ' Configured but not active, because the link is down or the reported model differs.
            ' In COMPLETE mode it gets only True as the second argument; in any other mode it is
            ' set offline.
            pEquipment_SetOnlineStatus(sysNEO.Key, True)

        ElseIf Not sysNEO Is Nothing Then
            pEquipment_SetOfflineStatus(sysNEO.Key)
        End If

        ' The backup controller uses the same activity test. Several of its cases pass True as the
        ' second argument instead of sysNEOBck.Linked.
        If Not sysNEOBck Is Nothing AndAlso (sysNEOBck.DLLReference.Connected = True And sysNEOBck.DLLReference.RemoteModelString = sysNEOBck.Model) Then
            bIsSysCtrlBkpActive = True

            'update status - NEO Backup
            If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                ' A backup whose device has master-backup disabled gets the (False, True, False)
                ' pattern. The main-IP comparison in the next case runs only when sysNEO exists;
                ' with no main controller configured, that case is skipped.
                If Not sysNEOBck.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable Then
                    pEquipment_SetOnlineStatus(sysNEOBck.Key, True, True, False, True, False)
                ElseIf (sysNEOBck.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso Not sysNEO Is Nothing AndAlso sysNEO.IP <> String.Join(".", sysNEOBck.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP)) Then
                    pEquipment_SetOnlineStatus(sysNEOBck.Key, sysNEOBck.Linked, True, False, True, False)
                ElseIf (sysNEOBck.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso sysNEOBck.IP <> String.Join(".", sysNEOBck.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP)) Then
                    pEquipment_SetOnlineStatus(sysNEOBck.Key, sysNEOBck.Linked, True, False, True, False)
                ElseIf sysNEOBck.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso sysNEOBck.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.iAmBackup = False Then
                    pEquipment_SetOnlineStatus(sysNEOBck.Key, sysNEOBck.Linked, True, False, True, False)
                ElseIf Not sysNEOBck.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive AndAlso (Not sysNEO Is Nothing AndAlso sysNEO.DLLReference.Connected AndAlso Not sysNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive) Then
                    ' Both units awake: the backup is not hibernating, and the main controller
                    ' exists, is connected and is not hibernating. In that case the backup gets
                    ' the same arguments as the mismatch cases.
                    pEquipment_SetOnlineStatus(sysNEOBck.Key, True, True, False, True, False)
                ElseIf sysNEOBck.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive Then
                    ' The backup is hibernating, whatever the state of the main controller.
                    pEquipment_SetOnlineStatus(sysNEOBck.Key, True, True, , , True)
                Else
                    ' The remaining case: the backup is awake and agrees with the configuration,
                    ' but the main controller is missing, disconnected or hibernating.
                    pEquipment_SetOnlineStatus(sysNEOBck.Key, True, True)
                End If
            Else
                pEquipment_SetOfflineStatus(sysNEOBck.Key)
            End If

        ElseIf Not sysNEOBck Is Nothing AndAlso General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
            ' A configured backup that is not active is handled exactly as the main controller is.
            pEquipment_SetOnlineStatus(sysNEOBck.Key, True)
        ElseIf Not sysNEOBck Is Nothing Then
            pEquipment_SetOfflineStatus(sysNEOBck.Key)
        End If

        ' Si hay Sistema hay MasterBackup
        If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
            ' The yellow backup LED follows SysStatus.SysCtrlBackupActive, which this routine does
            ' not set, and does so only in COMPLETE mode; every other mode forces it off.
            If General.Sistema.SysStatus.SysCtrlBackupActive Then
                clsNEOcGUI.frmMain.pSetBackupState(clsFrmMain.LedState.ledOn, Color.Yellow)
            Else
                clsNEOcGUI.frmMain.pSetBackupState(clsFrmMain.LedState.ledOff)
            End If
        Else
            clsNEOcGUI.frmMain.pSetBackupState(clsFrmMain.LedState.ledOff)
        End If

        ' NEO controllers are skipped here because they were handled above. In OFFLINE mode every
        ' other equipment is set offline. ZALROVIO devices and NEOExtension units get the checks
        ' below, and non-ZALROVIO VCC entries are left as they are.
        For Each fb In General.Sistema.Equipment
            ' Exact GetType equality is used, so only objects whose runtime type is exactly NEO
            ' take this branch.
            If fb.GetType Is GetType(NEO) Then

            ElseIf General.Sistema.WorkMode = Sys.WorkingMode.OFFLINE Then
                pEquipment_SetOfflineStatus(fb.Key)
                ' Se cambia orden if para simplificar y optimizar codigo
            ElseIf fb.IsZALROVIO Then
                ' The address lookup needs the reference controller's lists, so it runs only while
                ' that controller is active. Otherwise each ZALROVIO device gets only the plain
                ' (key, True) status in COMPLETE mode.
                If bIsSebaMuActive = True Then
                    If fb.GetType Is GetType(MPS) Then
                        ' A device counts as found when its address is in devicesV2 and also in
                        ' discovered. If the two type fields differ it is flagged as a different
                        ' type. If either list is Nothing it counts as not found. The same lookup
                        ' is repeated for MPSplus, FPMic, VAP1DE and NEXO_ZALROVIO, so a change here
                        ' must be made in all five blocks.
                        If Not (fbRef.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing) Then
                            ' Cambio de chequeo para ver si es posible encontrarlo en vez de indexarlo. Concretamente para los MPs
                            Dim bExisteEquipment = False
                            Dim bExisteEquipmentConTipoDiferente As Boolean = False
                            If Not (fbRef.DLLReference.NeoConfig.zalrovio.discovered Is Nothing) Then
                                ' The outer loop runs over devicesV2. For each entry with this
                                ' device's address, the inner loop takes the first discovered
                                ' entry with the same address. An empty array gives len = -1, so
                                ' the body never runs. Example: devicesV2 = {addr 5 type A} and
                                ' discovered = {addr 3, addr 5 type B}; i = 0 matches, i2 = 1
                                ' matches, the types differ, and both flags end True.
                                Dim len = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                For i = 0 To len
                                    'recupero tipo
                                    If CType(fb, MPS).Address = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                        Dim totaliDiscover As Integer = fbRef.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                        For i2 = 0 To totaliDiscover
                                            If CType(fb, MPS).Address = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                bExisteEquipment = True
                                                If fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                    Exit For
                                                Else
                                                    bExisteEquipmentConTipoDiferente = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                    ' Stops once the device is found. If a devicesV2 entry matched
                                    ' but discovered had no such address, the scan goes on, so a
                                    ' later devicesV2 entry with the same address is still tried.
                                    If bExisteEquipment Then
                                        Exit For
                                    End If
                                Next
                            End If

                            ' Three outcomes, each only in COMPLETE mode. Found with a differing
                            ' type passes True as the fourth argument. Found with the same type
                            ' passes (True, True). Not found passes only True.
                            If bExisteEquipment = True Then
                                If bExisteEquipmentConTipoDiferente Then
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True, True)
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True)
                                    End If
                                End If
                            Else
                                If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                    pEquipment_SetOnlineStatus(fb.Key, True)
                                End If
                            End If

                        Else
                            ' Without devicesV2 the device cannot be looked up, so it gets the
                            ' same status as not found.
                            If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                pEquipment_SetOnlineStatus(fb.Key, True)
                            End If
                        End If

                    ElseIf fb.GetType Is GetType(MPSplus) Then
                        If Not (fbRef.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing) Then
                            ' Cambio de chequeo para ver si es posible encontrarlo en vez de indexarlo. Concretamente para los MPs
                            Dim bExisteEquipment = False
                            Dim bExisteEquipmentConTipoDiferente As Boolean = False
                            If Not (fbRef.DLLReference.NeoConfig.zalrovio.discovered Is Nothing) Then
                                Dim len = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                For i = 0 To len
                                    'recupero tipo
                                    If CType(fb, MPSplus).Address = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                        Dim totaliDiscover As Integer = fbRef.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                        For i2 = 0 To totaliDiscover
                                            If CType(fb, MPSplus).Address = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                bExisteEquipment = True
                                                If fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                    Exit For
                                                Else
                                                    bExisteEquipmentConTipoDiferente = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                    If bExisteEquipment Then
                                        Exit For
                                    End If
                                Next
                            End If

                            If bExisteEquipment = True Then
                                If bExisteEquipmentConTipoDiferente Then
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True, True)
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True)
                                    End If
                                End If
                            Else
                                If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                    pEquipment_SetOnlineStatus(fb.Key, True)
                                End If
                            End If

                        Else
                            If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                pEquipment_SetOnlineStatus(fb.Key, True)
                            End If
                        End If

                    ElseIf fb.GetType Is GetType(FPMic) Then

                        If Not (fbRef.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing) Then
                            ' Cambio de chequeo para ver si es posible encontrarlo en vez de indexarlo. Concretamente para los MPs
                            Dim bExisteEquipment = False
                            Dim bExisteEquipmentConTipoDiferente As Boolean = False
                            If Not (fbRef.DLLReference.NeoConfig.zalrovio.discovered Is Nothing) Then
                                Dim len = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                For i = 0 To len
                                    'recupero tipo
                                    If CType(fb, FPMic).Address = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                        Dim totaliDiscover As Integer = fbRef.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                        For i2 = 0 To totaliDiscover
                                            If CType(fb, FPMic).Address = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                bExisteEquipment = True
                                                If fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                    Exit For
                                                Else
                                                    bExisteEquipmentConTipoDiferente = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                    If bExisteEquipment Then
                                        Exit For
                                    End If
                                Next
                            End If

                            If bExisteEquipment = True Then
                                If bExisteEquipmentConTipoDiferente Then
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True, True)
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True)
                                    End If
                                End If
                            Else
                                If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                    pEquipment_SetOnlineStatus(fb.Key, True)
                                End If
                            End If

                        Else
                            If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                pEquipment_SetOnlineStatus(fb.Key, True)
                            End If
                        End If


                    ElseIf fb.GetType Is GetType(VAP1DE) Then

                        If Not (fbRef.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing) Then
                            ' Cambio de chequeo para ver si es posible encontrarlo en vez de indexarlo. Concretamente para los MPs
                            Dim bExisteEquipment = False
                            Dim bExisteEquipmentConTipoDiferente As Boolean = False
                            If Not (fbRef.DLLReference.NeoConfig.zalrovio.discovered Is Nothing) Then
                                Dim len = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                For i = 0 To len
                                    'recupero tipo
                                    If CType(fb, VAP1DE).Address = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                        Dim totaliDiscover As Integer = fbRef.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                        For i2 = 0 To totaliDiscover
                                            If CType(fb, VAP1DE).Address = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                bExisteEquipment = True
                                                If fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                    Exit For
                                                Else
                                                    bExisteEquipmentConTipoDiferente = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                    If bExisteEquipment Then
                                        Exit For
                                    End If
                                Next
                            End If

                            If bExisteEquipment = True Then
                                If bExisteEquipmentConTipoDiferente Then
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True, True)
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True)
                                    End If
                                End If
                            Else
                                If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                    pEquipment_SetOnlineStatus(fb.Key, True)
                                End If
                            End If

                        Else
                            If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                pEquipment_SetOnlineStatus(fb.Key, True)
                            End If
                        End If

                    ElseIf fb.GetType Is GetType(NEXO_ZALROVIO) Then

                        If Not (fbRef.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing) Then
                            ' Cambio de chequeo para ver si es posible encontrarlo en vez de indexarlo. Concretamente para los MPs
                            Dim bExisteEquipment = False
                            Dim bExisteEquipmentConTipoDiferente As Boolean = False
                            If Not (fbRef.DLLReference.NeoConfig.zalrovio.discovered Is Nothing) Then
                                Dim len = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                                For i = 0 To len
                                    'recupero tipo
                                    If CType(fb, NEXO_ZALROVIO).Address = fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr Then
                                        Dim totaliDiscover As Integer = fbRef.DLLReference.NeoConfig.zalrovio.discovered.Length - 1
                                        For i2 = 0 To totaliDiscover
                                            If CType(fb, NEXO_ZALROVIO).Address = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).addr Then
                                                bExisteEquipment = True
                                                If fbRef.DLLReference.NeoConfig.zalrovio.devicesV2(i).type = fbRef.DLLReference.NeoConfig.zalrovio.discovered(i2).type Then
                                                    Exit For
                                                Else
                                                    bExisteEquipmentConTipoDiferente = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                    If bExisteEquipment Then
                                        Exit For
                                    End If
                                Next
                            End If

                            If bExisteEquipment = True Then
                                If bExisteEquipmentConTipoDiferente Then
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True, True)
                                    End If
                                Else
                                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                        pEquipment_SetOnlineStatus(fb.Key, True, True)
                                    End If
                                End If
                            Else
                                If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                    pEquipment_SetOnlineStatus(fb.Key, True)
                                End If
                            End If
                        Else
                            If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                                pEquipment_SetOnlineStatus(fb.Key, True)
                            End If
                        End If
                    Else
                        ' Any other ZALROVIO type gets no address lookup, only the plain status.
                        If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                            pEquipment_SetOnlineStatus(fb.Key, True)
                        End If
                    End If
                Else
                    If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                        pEquipment_SetOnlineStatus(fb.Key, True)
                    End If
                End If

            ElseIf fb.GetType Is GetType(VCC) Then

            ElseIf fb.GetType Is GetType(NEOExtension) Then
                ' Extension units are checked only in COMPLETE mode, and the first failing check
                ' wins. Each failure sets the unit's Connected to False; Connected becomes True
                ' only when every check passes.
                If General.Sistema.WorkMode = Sys.WorkingMode.COMPLETE Then
                    ' The previous value is kept so the views refresh only when this pass changes
                    ' Connected.
                    Dim OldvalueConnected As Boolean = CType(fb, NEOExtension).Connected
                    ' The link is down, and its state (False here) is passed as the third
                    ' argument.
                    If CType(fb, NEOExtension).DLLReference.Connected = False Then
                        CType(fb, NEOExtension).Connected = False
                        pEquipment_SetOnlineStatus(fb.Key, True, CType(fb, NEOExtension).DLLReference.Connected)
                    ElseIf fsGetInnerModelStringFromModelCode(CType(fb, NEOExtension).ModelCode) <> CType(fb, NEOExtension).DLLReference.NeoConfig.deviceInfo.modelo Then
                        CType(fb, NEOExtension).Connected = False
                        pEquipment_SetOnlineStatus(fb.Key, True, CType(fb, NEOExtension).DLLReference.Connected, True)
                    ElseIf fsGetInnerModelStringFromModelCode(CType(fb, NEOExtension).ModelCode) <> fsGetInnerModelStringFromModelCode(CType(fb, NEOExtension).DLLReference.NeoConfig.deviceInfo.modelCode) Then
                        CType(fb, NEOExtension).Connected = False
                        pEquipment_SetOnlineStatus(fb.Key, True, CType(fb, NEOExtension).DLLReference.Connected, True)
                    ElseIf Not fbCheckCompatibleEtxFirmware(CType(fb, NEOExtension).DLLReference.EtxFwVer) Then
                        CType(fb, NEOExtension).Connected = False
                        pEquipment_SetOnlineStatus(fb.Key, True, CType(fb, NEOExtension).DLLReference.Connected, True)
                    ElseIf CType(fb, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.masterIP Is Nothing Then
                        ' The device's FlexNet slave settings hold no master IP; the fourth
                        ' argument is left empty, so it takes its default.
                        CType(fb, NEOExtension).Connected = False
                        pEquipment_SetOnlineStatus(fb.Key, True, CType(fb, NEOExtension).DLLReference.Connected, )
                    ElseIf bIsSebaMuActive AndAlso Not fbRef.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso String.Join(".", CType(fb, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.masterIP) <> String.Join(".", fbRef.DLLReference.NeoConfig.ethConfig.ip) Then
                        CType(fb, NEOExtension).Connected = False
                        pEquipment_SetOnlineStatus(fb.Key, True,
                        CType(fb, NEOExtension).DLLReference.Connected, False, True, False)
                    ElseIf bIsSebaMuActive AndAlso fbRef.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso String.Join(".", CType(fb, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.masterIP) <> String.Join(".", fbRef.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP) Then
                        CType(fb, NEOExtension).Connected = False
                        pEquipment_SetOnlineStatus(fb.Key, True,
                        CType(fb, NEOExtension).DLLReference.Connected, False, True, False)
                    ElseIf Not CType(fb, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.linkActive Then
                        ' The link flag in the slave settings is off; this is treated like the
                        ' model and firmware failures.
                        CType(fb, NEOExtension).Connected = False
                        pEquipment_SetOnlineStatus(fb.Key, True, CType(fb, NEOExtension).DLLReference.Connected, True)
                    Else
                        CType(fb, NEOExtension).Connected = True
                        pEquipment_SetOnlineStatus(fb.Key, True, CType(fb, NEOExtension).DLLReference.Connected)
                    End If
                    ' A change in Connected alters what the main form and the property view show,
                    ' so both are refreshed. An unchanged value causes no redraw.
                    If OldvalueConnected <> CType(fb, NEOExtension).Connected Then
                        clsNEOcGUI.frmMain.UpdateCurrentMainFormView()
                        clsNEOcGUI.frmMain.viewProps.pCurrentViewNeedDataRefresh()
                    End If
                End If
            End If
        Next

        ' SIMEcontrol comes from the reference controller only while it is active; otherwise it is
        ' False.
        If bIsSebaMuActive Then
            'SebaMu Online
            Sistema.SysStatus.SIMEcontrol = fbRef.DLLReference.UnderSimeControl
        Else
            'SebaMu Offline
            Sistema.SysStatus.SIMEcontrol = False
        End If

        ' These assignments must come before the LED section, which reads SysCtrlOnline and
        ' SysCtrlBackupOnline.
        If bIsSysCtrlActive Then
            'SysCtrl - Online
            Sistema.SysStatus.SysCtrlOnline = True
        Else
            'SysCtrl - Offline
            Sistema.SysStatus.SysCtrlOnline = False
        End If

        If bIsSysCtrlBkpActive Then
            'SysCtrl Backup - Online
            Sistema.SysStatus.SysCtrlBackupOnline = True
        Else
            'SysCtrl Backup - Offline
            Sistema.SysStatus.SysCtrlBackupOnline = False
        End If

        If Sistema.SysStatus.SysCtrlDefined Then
            clsNEOcGUI.frmMain.pSetSysCtrlDefined(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetSysCtrlDefined(clsFrmMain.LedState.ledOff)
        End If

        If Sistema.SysStatus.SysCtrlAttached Then
            clsNEOcGUI.frmMain.pSetSysCtrlAttached(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetSysCtrlAttached(clsFrmMain.LedState.ledOff)
        End If

        If Sistema.SysStatus.SysCtrlOnline Then
            clsNEOcGUI.frmMain.pSetSysCtrlOnline(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetSysCtrlOnline(clsFrmMain.LedState.ledOff)
        End If

        ' The link LED is on if either controller is linked. LinkedAndConnected needs either one
        ' online, not necessarily the one that is linked.
        If Sistema.SysStatus.SysCtrlLinked = True OrElse General.Sistema.SysStatus.SysCtrlBackupLinked = True Then
            clsNEOcGUI.frmMain.pSetSysLinkState(clsFrmMain.LedState.ledOn)
            If Sistema.SysStatus.SysCtrlOnline OrElse General.Sistema.SysStatus.SysCtrlBackupOnline = True Then
                clsNEOcGUI.frmMain.pSetSystemLinkedAndConnected(clsFrmMain.MainFormLinkStatus.LinkedAndConnected)
            Else
                clsNEOcGUI.frmMain.pSetSystemLinkedAndConnected(clsFrmMain.MainFormLinkStatus.LinkedAndDisconnected)
            End If
        Else
            clsNEOcGUI.frmMain.pSetSysLinkState(clsFrmMain.LedState.ledOff)
            clsNEOcGUI.frmMain.pSetSystemLinkedAndConnected(clsFrmMain.MainFormLinkStatus.Unlinked)
        End If

        ' All three flags are needed; the non-short-circuit And on Booleans gives the same result
        ' as AndAlso here.
        If Sistema.SysStatus.SysCtrlOnDate And Sistema.SysStatus.SysCtrlOnline And Sistema.SysStatus.SysCtrlLinked Then
            clsNEOcGUI.frmMain.pSetSysDataUpdated(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetSysDataUpdated(clsFrmMain.LedState.ledOff)
        End If

        ' The emergency, fault and disabled LEDs light only while the main controller is linked; a
        ' linked backup alone keeps them off.
        If Sistema.SysStatus.SysEmg And Sistema.SysStatus.SysCtrlLinked Then
            clsNEOcGUI.frmMain.pSetEmgState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetEmgState(clsFrmMain.LedState.ledOff)
        End If

        If Sistema.SysStatus.SysFlt And Sistema.SysStatus.SysCtrlLinked Then
            clsNEOcGUI.frmMain.pSetFltState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetFltState(clsFrmMain.LedState.ledOff)
        End If

        If Sistema.SysStatus.SysDis And Sistema.SysStatus.SysCtrlLinked Then
            clsNEOcGUI.frmMain.pSetDisState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetDisState(clsFrmMain.LedState.ledOff)
        End If

        If Sistema.SysStatus.SysUpdating Then
            clsNEOcGUI.frmMain.pSetUpdatingState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetUpdatingState(clsFrmMain.LedState.ledOff)
        End If

        If Sistema.SysStatus.SysAudioUpload Then
            clsNEOcGUI.frmMain.pSetMsgUploadState(clsFrmMain.LedState.ledOn)
        Else
            clsNEOcGUI.frmMain.pSetMsgUploadState(clsFrmMain.LedState.ledOff)
        End If


        ' Picks the message for the property view. When no controller is defined,
        ' ControllerNotInstalled is shown.
        If Sistema.SysStatus.SysCtrlDefined = True Then
            ' Se muestran mensajes solo si el SysCtrlDefined o SysCtrlBckp está conectado y enlazado... Se cambia esto para que muestre mensajes siempre que haya un sistema activo


            If ((Sistema.SysStatus.SysCtrlOnline = True And Sistema.SysStatus.SysCtrlLinked = True) Or Sistema.SysStatus.SysCtrlLinked = False) OrElse
                ((Sistema.SysStatus.SysCtrlBackupOnline = True And Sistema.SysStatus.SysCtrlBackupLinked = True) Or Sistema.SysStatus.SysCtrlBackupLinked = False) Then

                ' The condition above reduces to (main online or main not linked) or (backup
                ' online or backup not linked). The block is therefore skipped only when both are
                ' linked and neither is online, which shows ErrorControllerDisconnected. Inside
                ' it, SysUpdating takes priority over every other message.
                If Sistema.SysStatus.SysUpdating Then
                    clsNEOcGUI.frmMain.viewProps.pShowMessage(clsFrmPropertyViewMain.viewMessages.UpdatingSystem)
                ElseIf (General.Sistema.SysStatus.SysCtrlOnline = True AndAlso General.Sistema.SysStatus.SysCtrlLinked AndAlso Not sysNEO Is Nothing AndAlso Not fbCheckCompatibleEtxFirmware(sysNEO.DLLReference.EtxFwVer)) _
                    OrElse (General.Sistema.SysStatus.SysCtrlBackupOnline = True AndAlso General.Sistema.SysStatus.SysCtrlBackupLinked AndAlso Not sysNEOBck Is Nothing AndAlso Not fbCheckCompatibleEtxFirmware(sysNEOBck.DLLReference.EtxFwVer)) Then
                    ' Only a controller that is both online and linked is checked, and either one
                    ' failing is enough.
                    clsNEOcGUI.frmMain.viewProps.pShowMessage(viewMessages.ErrorFirmwareNotCompatible)

                Else
                    ' Otherwise the message depends on the equipment selected in the system tree.
                    Dim sCurrentViewTreeKey As String = appGUI.fsGetCurrentSystemTreeNodeKey
                    ' Declared as Object, so the member calls below are resolved at run time. Only
                    ' entries of type NEO or NEOExtension reach the DLLReference calls.
                    Dim fb As Object = General.Sistema.getEquipment(sCurrentViewTreeKey)
                    If Not fb Is Nothing Then
                        'CONNECTED
                        If _
                            fb.GetType Is GetType(NEOExtension) OrElse fb.GetType Is GetType(NEO) Then

                            ' In OFFLINE mode the checks go on even when the device is
                            ' disconnected. The item list is then shown unless a connected device
                            ' has incompatible firmware.
                            If fb.DLLReference.Connected Or General.Sistema.WorkMode = Sys.WorkingMode.OFFLINE Then
                                ' Offline mode continue...

                                If fb.DLLReference.Connected And Not mdlOffline.fbCheckCompatibleEtxFirmware(fb.DLLReference.EtxFwVer) Then
                                    clsNEOcGUI.frmMain.viewProps.pShowMessage(viewMessages.ErrorFirmwareNotCompatible)

                                ElseIf fb.Model.Trim(vbNullChar) = fsValidateStringForNEO(fb.DLLReference.NeoConfig.deviceInfo.modelo).Trim(vbNullChar) Or General.Sistema.WorkMode = Sys.WorkingMode.OFFLINE Then
                                    ' Null characters are trimmed from both ends of both strings
                                    ' before comparing, so they never cause a mismatch.
                                    clsNEOcGUI.frmMain.viewProps.pShowCurrentViewItemList()
                                Else
                                    ' If the device's reported model code does not map to its own
                                    ' reported model string, the report is inconsistent and the
                                    ' model is shown as unknown. If the report is consistent but
                                    ' differs from the configured Model, it is shown as a
                                    ' mismatch.
                                    If fsGetInnerModelStringFromModelCode(CType(fb.DLLReference.NeoConfig.deviceInfo.modelCode, NEO_DEVICE_MODELS)) <> fb.DLLReference.NeoConfig.deviceInfo.modelo Then
                                        clsNEOcGUI.frmMain.viewProps.pShowMessage(viewMessages.ErrorModelUnknown)
                                    Else
                                        clsNEOcGUI.frmMain.viewProps.pShowMessage(viewMessages.ErrorModelMismatch)
                                    End If
                                End If
                            Else
                                clsNEOcGUI.frmMain.viewProps.pShowMessage(viewMessages.ErrorDeviceDisconnected)
                            End If
                        Else
                            ' Other equipment types, and keys with no equipment, show the item
                            ' list without any device checks.
                            clsNEOcGUI.frmMain.viewProps.pShowCurrentViewItemList()
                        End If
                    Else
                        clsNEOcGUI.frmMain.viewProps.pShowCurrentViewItemList()
                    End If
                End If
            Else
                clsNEOcGUI.frmMain.viewProps.pShowMessage(viewMessages.ErrorControllerDisconnected)
            End If
        Else
            clsNEOcGUI.frmMain.viewProps.pShowMessage(viewMessages.ErrorControllerNotInstalled)
        End If

        ' These follow-up checks run while the mutex is still held, each called with False.
        pUpdateUploadingFilesStatus()

        pCheckZALROVIO(False)
        pCheckVCC(False)
        pCheckFlexNet(False)

        ' Both exit paths clear fbRef and release the mutex taken at the start. A .NET Mutex must
        ' be released by the thread that acquired it, and both releases happen in this same call.
        fbRef = Nothing
        mutOnlineDevices.ReleaseMutex()

        Exit Sub
' Err.GetException hands the underlying exception to log4net, so its stack trace is logged along
' with the message.
Err_:
        If Err.Number <> 0 Then
            log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType).Error("hAPI_CheckOnlineDevices: " & Err.Description, Err.GetException())
        End If
        fbRef = Nothing
        mutOnlineDevices.ReleaseMutex()
    End Sub

End Module

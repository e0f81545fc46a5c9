' Converts between model name strings and NEO_DEVICE_MODELS codes, and keeps the system status in
' step with the connected NEO devices. The parser accepts both the inner and the screen names,
' plain or plus, while the two name builders pick the plus or plain form from
' Sistema.isNeoPlusProject, so a name built by either builder parses back to the same code.
' hAPI_NeoOnDate polls the primary controller, then the backup controller when master/backup is
' enabled, then each NEOExtension in Sistema.Equipment, asking each connected device whether its
' data is current and its ETX firmware compatible. On the first fully passing poll after a failure
' it raises the shared neoUpdate flags and refreshes the views once. On every poll it copies the
' emergency, fault and disable flags from whichever controller is active.
Imports MELDAREL.Device
Imports MELDAREL.Device.NEO240EN
Imports L4ToGrpcClient.l4ToGrpc.Client

Partial Module mdlMain

#Region "Utils"
    ''' <summary>
    ''' Maps a model name to its code after trimming trailing asterisks, so "X*" matches the same as
    ''' "X". Each code accepts its inner and screen name; 8060, 8250, 4250, 4500 and 4500_L also
    ''' accept their plus forms, while 8060_STANDALONE, 8120 and 4250_L have a single form. Four
    ''' resource strings add further names for 4250, 4500, 4500_L and 8250. A Nothing model throws
    ''' at TrimEnd.
    ''' </summary>
    Friend Function foGetNEOModelCodeFromNEOModelString(model As String) As [NEO240EN].NEO_DEVICE_MODELS

        Dim modelPure As String
        Dim localModelCode As [NEO240EN].NEO_DEVICE_MODELS
        ' Only trailing asterisks go, so "*X*" becomes "*X" and still fails to match "X".
        modelPure = model.TrimEnd("*"c)

        If modelPure = mdlOEM.STR_SYS_CTRL_8060 OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_CTRL_8060 OrElse
               modelPure = mdlOEM.STR_SYS_CTRL_8060_PLUS OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_CTRL_8060_PLUS Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_8060
        ElseIf modelPure = mdlOEM.STR_SYS_CTRL_8060_STANDALONE OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_CTRL_8060_STANDALONE Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_8060_STANDALONE
        ElseIf modelPure = mdlOEM.STR_SYS_EXT_8120 OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_8120 Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_8120
        ElseIf modelPure = mdlOEM.STR_SYS_EXT_8250 OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_8250 OrElse
               modelPure = mdlOEM.STR_SYS_EXT_8250_PLUS OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_8250_PLUS Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_8250
        ElseIf modelPure = mdlOEM.STR_SYS_EXT_4250 OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_4250 OrElse
               modelPure = mdlOEM.STR_SYS_EXT_4250_PLUS OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_4250_PLUS Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_4250
        ElseIf modelPure = mdlOEM.STR_SYS_EXT_4250_L OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_4250_L Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_4250_L
        ElseIf modelPure = mdlOEM.STR_SYS_EXT_4500 OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_4500 OrElse
               modelPure = mdlOEM.STR_SYS_EXT_4500_PLUS OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_4500_PLUS Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_4500
        ElseIf modelPure = mdlOEM.STR_SYS_EXT_4500_L OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_4500_L OrElse
               modelPure = mdlOEM.STR_SYS_EXT_4500_L_PLUS OrElse
               modelPure = mdlOEM.STR_SCREEN_SYS_EXT_4500_L_PLUS Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_4500_L
        ElseIf modelPure = My.Resources.MELDAREL.SYS_EX_4250_PLUS_DISC Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_4250
        ElseIf modelPure = My.Resources.MELDAREL.SYS_EX_4500_PLUS_DISC Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_4500
        ElseIf modelPure = My.Resources.MELDAREL.SYS_EX_4500L_PLUS_DISC Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_4500_L
        ElseIf modelPure = My.Resources.MELDAREL.SYS_EX_8250_PLUS_DISC Then
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_8250
        Else
            ' NEO_NUM_MODELS serves as the not-found result, so callers must compare against it
            ' before treating the value as a real model.
            localModelCode = [NEO240EN].NEO_DEVICE_MODELS.NEO_NUM_MODELS
        End If

        Return localModelCode

    End Function

    ''' <summary>
    ''' Returns the inner name for a code. For 8060, 8250, 4250, 4500 and 4500_L, the plus form is
    ''' chosen when isNeoPlusProject is True. For example, NEO_4500 in a plus project gives
    ''' STR_SYS_EXT_4500_PLUS, which foGetNEOModelCodeFromNEOModelString maps back to NEO_4500.
    ''' </summary>
    Friend Function fsGetInnerModelStringFromModelCode(modelCode As [NEO240EN].NEO_DEVICE_MODELS) As String

        Select Case modelCode
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8060
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SYS_CTRL_8060_PLUS
                Else
                    Return mdlOEM.STR_SYS_CTRL_8060
                End If
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8060_STANDALONE
                Return mdlOEM.STR_SYS_CTRL_8060_STANDALONE
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8120
                Return mdlOEM.STR_SYS_EXT_8120
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8250
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SYS_EXT_8250_PLUS
                Else
                    Return mdlOEM.STR_SYS_EXT_8250
                End If
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4250
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SYS_EXT_4250_PLUS
                Else
                    Return mdlOEM.STR_SYS_EXT_4250
                End If
            ' NEO_4250_L has no plus variant.
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4250_L
                'non c'è il plus
                Return mdlOEM.STR_SYS_EXT_4250_L
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4500
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SYS_EXT_4500_PLUS
                Else
                    Return mdlOEM.STR_SYS_EXT_4500
                End If
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4500_L
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SYS_EXT_4500_L_PLUS
                Else
                    Return mdlOEM.STR_SYS_EXT_4500_L
                End If

            ' This also catches NEO_NUM_MODELS, so an unparsed name run through the parser and
            ' then this builder ends as an empty string.
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Screen-name counterpart of fsGetInnerModelStringFromModelCode, with the same plus rule for
    ''' the same five models. Any name added here must also be added to the parser's branches, or
    ''' the round trip returns NEO_NUM_MODELS.
    ''' </summary>
    Friend Function fsGetScreenModelStringFromModelCode(modelCode As [NEO240EN].NEO_DEVICE_MODELS) As String

        Select Case modelCode
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8060
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SCREEN_SYS_CTRL_8060_PLUS
                Else
                    Return mdlOEM.STR_SCREEN_SYS_CTRL_8060
                End If
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8060_STANDALONE
                Return mdlOEM.STR_SCREEN_SYS_CTRL_8060_STANDALONE
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8120
                Return mdlOEM.STR_SCREEN_SYS_EXT_8120
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8250
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SCREEN_SYS_EXT_8250_PLUS
                Else
                    Return mdlOEM.STR_SCREEN_SYS_EXT_8250
                End If

            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4250
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SCREEN_SYS_EXT_4250_PLUS
                Else
                    Return mdlOEM.STR_SCREEN_SYS_EXT_4250
                End If

            ' As with the inner name, NEO_4250_L has no plus variant.
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4250_L
                Return mdlOEM.STR_SCREEN_SYS_EXT_4250_L

            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4500
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SCREEN_SYS_EXT_4500_PLUS
                Else
                    Return mdlOEM.STR_SCREEN_SYS_EXT_4500
                End If

            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4500_L
                If Sistema.isNeoPlusProject = True Then
                    Return mdlOEM.STR_SCREEN_SYS_EXT_4500_L_PLUS
                Else
                    Return mdlOEM.STR_SCREEN_SYS_EXT_4500_L
                End If
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Input is an enum member name such as the result of NEO_4250.ToString. The output is always
    ''' the non-plus name, whatever isNeoPlusProject says. Unknown names give an empty string.
    ''' </summary>
    Friend Function fsTranslateToOEMModelNames(modelName As String) As String

        ' Cases compare against enum member names produced by ToString, so renaming an enum member
        ' changes which input strings are accepted.
        Select Case modelName
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8060.ToString : Return mdlOEM.STR_SYS_CTRL_8060
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8060_STANDALONE.ToString : Return mdlOEM.STR_SYS_CTRL_8060_STANDALONE
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8120.ToString : Return mdlOEM.STR_SYS_EXT_8120
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_8250.ToString : Return mdlOEM.STR_SYS_EXT_8250
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4250.ToString : Return mdlOEM.STR_SYS_EXT_4250
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4250_L.ToString : Return mdlOEM.STR_SYS_EXT_4250_L
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4500.ToString : Return mdlOEM.STR_SYS_EXT_4500
            Case [NEO240EN].NEO_DEVICE_MODELS.NEO_4500_L.ToString : Return mdlOEM.STR_SYS_EXT_4500_L

            Case Else
                Return String.Empty

        End Select

    End Function

#End Region


#Region "DataModelSync"

    ''' <summary>
    ''' Runs one on-date poll and writes the result into Sistema.SysStatus and the shared neoUpdate
    ''' flags. The steps are: query the devices, decide pass or fail, then on the first pass after a
    ''' failure refresh the views, and finally pick the active controller's alarm flags.
    ''' </summary>
    Private Sub hAPI_NeoOnDate()

        ' bOK collects every check with And, so one False result keeps it False for the rest of
        ' the pass.
        Dim bOK As Boolean = True
        ' bOkBkp is not reassigned in this method and stays True. As a result, "bNotConnected Or
        ' bOkBkp" marks any disconnected backup or extension as not connected.
        Dim bOkBkp As Boolean = True
        Dim bNotConnected As Boolean = False

        Static nOnDateCounter As Date = Date.MinValue
        ' Keeps its value between calls. It is set False on a failed pass and True on the first
        ' passing pass after neoDataUpdated was cleared.
        Static bFlag As Boolean = True

        If Sistema IsNot Nothing Then

            ' Any exception from the device calls is caught and dropped, which leaves SysStatus as
            ' far as this pass got.
            Try
                Dim T As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_SELECTION_ONE)
                ' Tbkp may be Nothing, and every later use of it is guarded or follows a Nothing
                ' check.
                Dim Tbkp As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_SELECTION_TWO)

                If T IsNot Nothing Then
                    ' The checks run when either controller is linked; when neither is linked, the
                    ' defaults in the Else branch are applied.
                    If (T.Linked OrElse (Tbkp IsNot Nothing AndAlso Tbkp.Linked = True)) Then
                        ' With no DLLReference on the primary, this pass changes nothing in
                        ' SysStatus.
                        If T.DLLReference IsNot Nothing Then

                            ' Outside REAL_WORKING no device is queried, and the status is forced
                            ' to on-date with the primary active.
                            If Sistema.WorkMode = Sys.WorkingMode.REAL_WORKING Then
                                'controllo ctrl principale
                                If T.DLLReference.Connected Then
                                    ' VB And does not short-circuit, so OnDate and the firmware
                                    ' check both run even when one of them fails.
                                    bOK = bOK And
                                           T.DLLReference.OnDate(NEO_DATA_VERSIONS.DATA_VERSION_ALL_MODIFIED) And
                                           fbCheckCompatibleEtxFirmware(T.DLLReference.EtxFwVer)
                                Else
                                    ' A disconnected primary leaves bOK True, so the backup and
                                    ' extensions are still checked, but bNotConnected guarantees
                                    ' the pass fails.
                                    bNotConnected = True
                                End If

                                'controllo ctrl di riserva (se abilitato)
                                If Sistema.MasterBackupEnabled Then
                                    If Tbkp IsNot Nothing AndAlso Tbkp.DLLReference IsNot Nothing Then
                                        ' The backup is queried only while everything so far has
                                        ' passed.
                                        If bOK Then
                                            If Tbkp.DLLReference.Connected Then
                                                bOK = bOK And
                                                           Tbkp.DLLReference.OnDate(NEO_DATA_VERSIONS.DATA_VERSION_ALL_MODIFIED) And
                                                           fbCheckCompatibleEtxFirmware(Tbkp.DLLReference.EtxFwVer)
                                            Else
                                                ' With bOkBkp True, this always sets bNotConnected.
                                                bNotConnected = bNotConnected Or bOkBkp
                                            End If
                                        End If
                                    End If
                                End If

                                'controllo estensioni
                                For i As Integer = 1 To Sistema.Equipment.Count
                                    If bOK Then
                                        ' The exact type comparison means subclasses of
                                        ' NEOExtension are not checked.
                                        If Sistema.Equipment.Item(i).GetType = GetType(NEOExtension) Then
                                            If DirectCast(Sistema.Equipment.Item(i), NEOExtension).DLLReference.Connected Then
                                                bOK = bOK And
                                                           DirectCast(Sistema.Equipment.Item(i), NEOExtension).DLLReference.OnDate(NEO_DATA_VERSIONS.DATA_VERSION_ALL_MODIFIED) And
                                                           fbCheckCompatibleEtxFirmware(DirectCast(Sistema.Equipment.Item(i), NEOExtension).DLLReference.EtxFwVer)
                                            Else
                                                bNotConnected = bNotConnected Or bOkBkp
                                            End If
                                        End If
                                    Else
                                        ' The loop stops at the first failure, so later extensions
                                        ' are not queried in this pass.
                                        Exit For
                                    End If

                                Next i

                                ' Example: primary on date, backup disabled and one extension
                                ' disconnected gives bOK True and bNotConnected True, so both
                                ' OnDate flags go False.
                                If bOK = False OrElse bNotConnected = True Then
                                    'almeno un neo non è on date
                                    bFlag = False
                                    Sistema.SysStatus.SysCtrlOnDate = False
                                    Sistema.SysStatus.SysCtrlBackupOnDate = False

                                    ' Clearing neoDataUpdated rearms the one-time refresh for the
                                    ' next passing poll.
                                    neoDataUpdated = False
                                Else
                                    ' The refresh runs once per change from failing to passing;
                                    ' later passing polls skip straight to the active-controller
                                    ' flags.
                                    If Not neoDataUpdated Then
                                        bFlag = True

                                        'flags refresh view
                                        mdlEvents.mutexProcessingEvents.WaitOne()
                                        ' WaitOne blocks until the mutex is free, so this poll
                                        ' waits while the owning module holds it.
                                        neoUpdateEvents = True
                                        mdlEvents.mutexProcessingEvents.ReleaseMutex()

                                        mdlZonesAndIO.mutProcessingZones.WaitOne()
                                        neoUpdateZones = True
                                        mdlZonesAndIO.mutProcessingZones.ReleaseMutex()

                                        neoUpdatePresets = True

                                        mdlMain.mutProcessingPaMics.WaitOne()
                                        neoUpdateZALROVIOMics = True
                                        mdlMain.mutProcessingPaMics.ReleaseMutex()

                                        mdlMain.mutProcessingOther.WaitOne()
                                        neoUpdateOther = True
                                        mdlMain.mutProcessingOther.ReleaseMutex()

                                        ' Called after every update flag is raised, so the view
                                        ' rebuild sees all of them.
                                        pSys2GUIviews()

                                        ' Set only after the flags and views are done, which keeps
                                        ' later passing polls from repeating the refresh.
                                        neoDataUpdated = True
                                        Sistema.SysStatus.SysCtrlOnDate = True
                                        ' Without master/backup, SysCtrlBackupOnDate keeps
                                        ' whatever value it had before this pass.
                                        If Sistema.MasterBackupEnabled Then
                                            Sistema.SysStatus.SysCtrlBackupOnDate = True
                                        End If
                                    End If
                                End If

                                ' Active controller order: with no backup controller, use the
                                ' primary; otherwise use the primary if online and not
                                ' hibernating, then the backup on the same terms, else clear
                                ' everything. Example: primary online but hibernating and backup
                                ' online and awake gives the backup's flags and
                                ' SysCtrlBackupActive True.
                                If Tbkp Is Nothing Then
                                    ' With no backup controller, the primary's flags are copied
                                    ' without looking at SysCtrlOnline or hibernation.
                                    Sistema.SysStatus.SysEmg = T.DLLReference.NeoConfig.systemStatus.EMG_Active
                                    Sistema.SysStatus.SysFlt = T.DLLReference.NeoConfig.systemStatus.FLT_Active
                                    Sistema.SysStatus.SysDis = T.DLLReference.NeoConfig.systemStatus.DIS_Active
                                    Sistema.SysStatus.SysCtrlActive = True
                                    Sistema.SysStatus.SysCtrlBackupActive = False
                                ElseIf Sistema.SysStatus.SysCtrlOnline AndAlso
                                           T.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive = False Then
                                    Sistema.SysStatus.SysEmg = T.DLLReference.NeoConfig.systemStatus.EMG_Active
                                    Sistema.SysStatus.SysFlt = T.DLLReference.NeoConfig.systemStatus.FLT_Active
                                    Sistema.SysStatus.SysDis = T.DLLReference.NeoConfig.systemStatus.DIS_Active
                                    Sistema.SysStatus.SysCtrlActive = True
                                    Sistema.SysStatus.SysCtrlBackupActive = False
                                ElseIf Sistema.SysStatus.SysCtrlBackupOnline AndAlso
                                           Tbkp.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive = False Then
                                    Sistema.SysStatus.SysEmg = Tbkp.DLLReference.NeoConfig.systemStatus.EMG_Active
                                    Sistema.SysStatus.SysFlt = Tbkp.DLLReference.NeoConfig.systemStatus.FLT_Active
                                    Sistema.SysStatus.SysDis = Tbkp.DLLReference.NeoConfig.systemStatus.DIS_Active
                                    Sistema.SysStatus.SysCtrlActive = False
                                    Sistema.SysStatus.SysCtrlBackupActive = True
                                Else
                                    ' Neither controller qualifies, so no alarm is reported and
                                    ' neither is marked active.
                                    Sistema.SysStatus.SysEmg = False
                                    Sistema.SysStatus.SysFlt = False
                                    Sistema.SysStatus.SysDis = False
                                    Sistema.SysStatus.SysCtrlActive = False
                                    Sistema.SysStatus.SysCtrlBackupActive = False
                                End If

                            Else
                                ' These defaults mark the system on date with the primary active
                                ' and no alarms; the same defaults are repeated in the two
                                ' branches below.
                                Sistema.SysStatus.SysCtrlOnDate = True
                                Sistema.SysStatus.SysCtrlBackupOnDate = True
                                Sistema.SysStatus.SysEmg = False
                                Sistema.SysStatus.SysFlt = False
                                Sistema.SysStatus.SysDis = False
                                Sistema.SysStatus.SysCtrlActive = True
                                Sistema.SysStatus.SysCtrlBackupActive = False
                            End If
                        End If
                    Else
                        ' Neither controller is linked, so the same defaults apply.
                        Sistema.SysStatus.SysCtrlOnDate = True
                        Sistema.SysStatus.SysCtrlBackupOnDate = True
                        Sistema.SysStatus.SysEmg = False
                        Sistema.SysStatus.SysFlt = False
                        Sistema.SysStatus.SysDis = False
                        Sistema.SysStatus.SysCtrlActive = True
                        Sistema.SysStatus.SysCtrlBackupActive = False
                    End If

                Else
                    ' No primary controller is configured, so the same defaults apply.
                    Sistema.SysStatus.SysCtrlOnDate = True
                    Sistema.SysStatus.SysCtrlBackupOnDate = True
                    Sistema.SysStatus.SysEmg = False
                    Sistema.SysStatus.SysFlt = False
                    Sistema.SysStatus.SysDis = False
                    Sistema.SysStatus.SysCtrlActive = True
                    Sistema.SysStatus.SysCtrlBackupActive = False
                End If

            Catch ex As Exception

            End Try

        End If

    End Sub

    Private Sub pShowOnDateStatus()
    End Sub


#End Region

End Module

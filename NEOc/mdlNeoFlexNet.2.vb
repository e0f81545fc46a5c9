''' <summary>
''' Handles the GUI edits and the periodic display refresh for FlexNet VLAN settings, subnet
''' broadcast, EMG port options and NEO Plus master/backup configuration. Each edit handler reads
''' the selected device key from its view's fsWhichDevice and resolves it through
''' General.Sistema.getEquipment. It maps an exact NEO or NEOExtension to that device's DLLReference
''' and calls a device method that returns a Collection with a "state" entry, where 1 means success.
''' It then marks the view for refresh and hands the result to pShowErrorDialog.
''' hAPI_NeoFlexNetDataRetrieval runs from tmrNEOFlexNetDataRetrieval, which the start and stop
''' handlers control. It serializes its work through mutProcessingOther, and it fills a view only
''' when that view reports fbNeedDataRefresh.
''' </summary>
Module mdlNeoFlexNet

    ''' <summary>
    ''' Applies new data and audio VLAN values to the selected device. A Nothing argument keeps the
    ''' device's current value. Online, the change goes to the selected device. Offline, it goes to
    ''' every NEO and extension in the system. Declining the confirmation dialog leaves everything
    ''' untouched, including the open editor.
    ''' </summary>
    Friend Sub hGui_NeoVLANEditValues(ByVal datos As String, ByVal audio As String, Optional ByVal onDevice As Boolean = False)
        Dim colResultado As New Collection
        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice
        Dim objEQ As IEquipment = Nothing
        Dim objDevice As MELDAREL.Device.NEO240EN = Nothing
        Dim isMasterDev As Boolean = False

        ' GetType is compared for exact equality, so equipment whose type is only derived from NEO
        ' or NEOExtension leaves objDevice Nothing, and the whole sub does nothing.
        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            objEQ = General.Sistema.getEquipment(whichDevice)
            If objEQ.GetType = GetType(NEO) Then
                objDevice = DirectCast(objEQ, NEO).DLLReference
                ' Only an exact NEO counts as master; an extension keeps isMasterDev False and
                ' takes the extension branch below.
                isMasterDev = True
            ElseIf objEQ.GetType = GetType(NEOExtension) Then
                objDevice = DirectCast(objEQ, NEOExtension).DLLReference
            End If
        End If

        If objDevice IsNot Nothing Then

            Dim eqName As String = String.Empty
            Dim eqIP As String = String.Empty

            Dim vlanDato As UShort
            Dim vlanAudio As UShort

            Dim deviceVLANDatoInFPGA As UShort
            Dim vlanDatoInFPGAChanged As Boolean = False

            If datos Is Nothing Then
                vlanDato = objDevice.NeoConfig.ethConfig.vlan_datos
            Else
                ' A value that does not parse as UShort falls back to 1. For example, "abc" gives
                ' 1, and "70000" also gives 1 because it exceeds 65535.
                If Not UShort.TryParse(datos, vlanDato) Then
                    vlanDato = 1
                End If
            End If

            If audio Is Nothing Then
                vlanAudio = objDevice.NeoConfig.ethConfig.vlan_audio
            Else
                If Not UShort.TryParse(audio, vlanAudio) Then
                    vlanAudio = 1
                End If
            End If

            ' Only a change of the data VLAN triggers a confirmation. The old value, the model and
            ' the dotted IP are captured here so the warning text can show them.
            If vlanDato <> objDevice.NeoConfig.ethConfig.vlan_datos Then
                deviceVLANDatoInFPGA = objDevice.NeoConfig.ethConfig.vlan_datos
                vlanDatoInFPGAChanged = True

                eqName = objEQ.Model
                eqIP = String.Join(".", objDevice.NeoConfig.ethConfig.ip)
            End If

            If General.Sistema.WorkMode = Sys.WorkingMode.online Then 'Online
                'Si el device tiene version menor 3.2 entonces la vlan datos no puede ser la misma que la vlan audio
                If objDevice.NeoConfig.deviceInfo.etxFwVer < 302 AndAlso vlanDato = vlanAudio Then
                    ' colResultado is created at declaration, so here the Clear branch runs and
                    ' the collection ends up holding only this error under the "state" key.
                    If colResultado Is Nothing Then
                        colResultado = New Collection
                    Else
                        colResultado.Clear()
                    End If
                    colResultado.Add(API_RESULT.ERROR_VLAN_AUDIO_AND_DATA_CANT_BE_EQUAL, "state")
                ElseIf isMasterDev Then 'El device es Master
                    ' The test is equivalent to "not (backup enabled and this unit is the
                    ' backup)". For example, enable True with iAmBackup False takes this branch,
                    ' and enable True with iAmBackup True goes to the backup branch.
                    If Not (objDevice.NeoConfig.deviceInfo.masterBkpConfig.enable) OrElse (objDevice.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso Not objDevice.NeoConfig.deviceInfo.masterBkpConfig.iAmBackup) Then 'La orden es seteada al propio Master, porque El master principal esta seleccionado o porque el Master de respaldo no esta habilitado
                        ' onDevice chooses between foSetVLANOnDevice with the local-master warning
                        ' text and foSetVLAN with the system-wide warning text.
                        If onDevice Then
                            ' Exit Sub on any answer other than Yes also skips the view refresh,
                            ' the error dialog and closing the editor.
                            If vlanDatoInFPGAChanged AndAlso clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.VlanAvisoCambioDatosLocalMaster, deviceVLANDatoInFPGA, vlanDato, mdlOEM.fsGetScreenModelNamesFromInnerModelNames(eqName), eqIP), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", True) <> DialogResult.Yes Then Exit Sub
                            colResultado = objDevice.foSetVLANOnDevice(vlanDato, vlanAudio, True)
                        Else
                            If vlanDatoInFPGAChanged AndAlso clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.VlanAvisoCambioDatosSistema, deviceVLANDatoInFPGA, vlanDato), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", True) <> DialogResult.Yes Then Exit Sub
                            colResultado = objDevice.foSetVLAN(vlanDato, vlanAudio, True)
                        End If
                    Else 'La orden debe ser seteada al Master de respaldo
                        ' On the backup master the on-device call is used whatever onDevice says.
                        If vlanDatoInFPGAChanged AndAlso clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.VlanAvisoCambioDatosLocalMaster, deviceVLANDatoInFPGA, vlanDato, mdlOEM.fsGetScreenModelNamesFromInnerModelNames(eqName), eqIP), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", True) <> DialogResult.Yes Then Exit Sub
                        colResultado = objDevice.foSetVLANOnDevice(vlanDato, vlanAudio, True)
                    End If
                Else 'El device es Extension
                    If vlanDatoInFPGAChanged AndAlso clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.VlanAvisoCambioDatosLocalExtension, deviceVLANDatoInFPGA, vlanDato, mdlOEM.fsGetScreenModelNamesFromInnerModelNames(eqName), eqIP), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", True) <> DialogResult.Yes Then Exit Sub
                    colResultado = objDevice.foSetVLANOnDevice(vlanDato, vlanAudio, True)
                End If

            Else 'Offline mode
                ' Both operands of And are evaluated. Outside a NEO Plus project, equal data and
                ' audio VLANs are rejected before any device is touched.
                If Not General.Sistema.isNeoPlusProject And vlanDato = vlanAudio Then 'Only NEOPlus System can set the same VLAN for data and audio
                    If colResultado Is Nothing Then
                        colResultado = New Collection
                    Else
                        colResultado.Clear()
                    End If
                    colResultado.Add(API_RESULT.ERROR_VLAN_AUDIO_AND_DATA_CANT_BE_EQUAL, "state")
                Else 'Loop into all NEO and NEO extension into the system
                    ' Offline, the new values go to every NEO and NEOExtension in the system, not
                    ' only the selected one, and colResultado keeps the result of the last device
                    ' processed.
                    For Each eq As IEquipment In General.Sistema.Equipment
                        If eq.GetType() = GetType(NEO) Then
                            colResultado = DirectCast(eq, NEO).DLLReference.foSetVLAN(vlanDato, vlanAudio, True)
                        ElseIf eq.GetType() = GetType(NEOExtension) Then
                            colResultado = DirectCast(eq, NEOExtension).DLLReference.foSetVLAN(vlanDato, vlanAudio, True)
                        End If
                        ' The first result whose "state" differs from 1 stops the loop, so devices
                        ' earlier in the list keep the new values while later ones are not
                        ' changed.
                        If colResultado IsNot Nothing AndAlso colResultado.Contains("state") AndAlso colResultado("state") <> 1 Then 'If the API response is not OK, the remaining devices are skipped
                            Exit For
                        End If
                    Next
                End If
            End If


            ' The refresh request and the error dialog run after success and after failure alike;
            ' only success closes the VLAN editor.
            clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
            pShowErrorDialog(colResultado, "")
            If colResultado IsNot Nothing AndAlso colResultado.Contains("state") AndAlso colResultado("state") = 1 Then
                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pCloseVlanEditor()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the FlexNet subnet broadcast flag on the selected NEO or extension. The result's
    ''' "state" is read directly, and the view refresh is requested only when it equals 1.
    ''' </summary>
    Friend Sub hGui_NeoEnableSubnetBroadcastMode(ByVal val As Boolean)

        Dim colResultado As Collection

        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice
        Dim objEQ As IEquipment = Nothing
        Dim objDevice As MELDAREL.Device.NEO240EN = Nothing

        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            objEQ = General.Sistema.getEquipment(whichDevice)
            If objEQ.GetType = GetType(NEO) Then
                objDevice = DirectCast(objEQ, NEO).DLLReference
            ElseIf objEQ.GetType = GetType(NEOExtension) Then
                objDevice = DirectCast(objEQ, NEOExtension).DLLReference
            End If
        End If

        If objDevice IsNot Nothing Then
            colResultado = objDevice.foSetFlexnetSubnetBroadcastEnable(val)

            If colResultado("state") = 1 Then
                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
            End If
            pShowErrorDialog(colResultado, "")
        End If

    End Sub

    ''' <summary>
    ''' Turns the displayed text into a Boolean. The comparison with the Si resource is
    ''' case-insensitive, and any other text, including an empty string, gives False. The result is
    ''' sent with foSetEnablePortXAudioOnEMG.
    ''' </summary>
    Friend Sub hGui_NeoEnablePortXAudioOnEMGEdit(ByVal val As String)

        Dim colResultado As Collection
        Dim setVal As Boolean
        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice
        Dim objEQ As IEquipment = Nothing
        Dim objDevice As MELDAREL.Device.NEO240EN = Nothing

        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            objEQ = General.Sistema.getEquipment(whichDevice)
            If objEQ.GetType = GetType(NEO) Then
                objDevice = DirectCast(objEQ, NEO).DLLReference
            ElseIf objEQ.GetType = GetType(NEOExtension) Then
                objDevice = DirectCast(objEQ, NEOExtension).DLLReference
            End If
        End If

        If objDevice IsNot Nothing Then
            If val.ToLower = My.Resources.StringResources.Si.ToLower Then
                setVal = True
            Else
                setVal = False
            End If

            colResultado = objDevice.foSetEnablePortXAudioOnEMG(setVal, False)

            If colResultado("state") = 1 Then
                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
            End If
            pShowErrorDialog(colResultado, "")
        End If

    End Sub

    ''' <summary>
    ''' Same steps as the audio variant above, but it calls foSetEnablePortXDataOnEMG.
    ''' </summary>
    Friend Sub hGui_NeoEnablePortXDataOnEMGEdit(ByVal val As String)

        Dim colResultado As Collection
        Dim setVal As Boolean
        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice
        Dim objEQ As IEquipment = Nothing
        Dim objDevice As MELDAREL.Device.NEO240EN = Nothing

        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            objEQ = General.Sistema.getEquipment(whichDevice)
            If objEQ.GetType = GetType(NEO) Then
                objDevice = DirectCast(objEQ, NEO).DLLReference
            ElseIf objEQ.GetType = GetType(NEOExtension) Then
                objDevice = DirectCast(objEQ, NEOExtension).DLLReference
            End If
        End If

        If objDevice IsNot Nothing Then
            If val.ToLower = My.Resources.StringResources.Si.ToLower Then
                setVal = True
            Else
                setVal = False
            End If

            colResultado = objDevice.foSetEnablePortXDataOnEMG(setVal, False)

            If colResultado("state") = 1 Then
                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
            End If
            pShowErrorDialog(colResultado, "")
        End If

    End Sub

    ''' <summary>
    ''' Edits the NEO Plus master/backup settings, and only in offline mode. The two IPs are
    ''' validated locally, checked against existing extension IPs and sent to the device. On
    ''' success, the system's master and backup equipment entries are updated to match.
    ''' </summary>
    Friend Sub hGui_NeoPlusMasterBackupEditValues(ByVal enable As Boolean, ByVal masterIp As String, ByVal backupIp As String)
        Dim colResultado As New Collection
        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fsWhichDevice
        Dim objEQ As IEquipment = Nothing
        Dim objDevice As MELDAREL.Device.NEO240EN = Nothing

        Dim countExtensiones As Integer = 0

        ' Online mode only shows a warning and returns; no validation or device call happens.
        If General.Sistema.WorkMode = Sys.WorkingMode.online Then 'Online
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoConfiguracionMasterBackupSoloOffline, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            Exit Sub
        End If

        'Get the neoplus device from the system
        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            objEQ = General.Sistema.getEquipment(whichDevice)
            ' Only an exact NEO flagged IsNeoPlus is accepted; anything else leaves objDevice
            ' Nothing and the sub does nothing.
            If objEQ.GetType = GetType(NEO) AndAlso DirectCast(objEQ, NEO).IsNeoPlus Then
                objDevice = DirectCast(objEQ, NEO).DLLReference
            End If
        End If

        If objDevice IsNot Nothing Then

            Dim canISetMasterBackupConfig As Boolean = True
            Dim masterIpAdd As System.Net.IPAddress = Nothing
            Dim backupIpAdd As System.Net.IPAddress = Nothing

            ' Nothing is turned into an empty string so the Split calls below cannot fail. An
            ' empty string splits into one part and is reported as a wrong IP.
            If masterIp Is Nothing Then
                masterIp = String.Empty
            End If
            If backupIp Is Nothing Then
                backupIp = String.Empty
            End If

            'Check if the ipadres fields are both with the correct format
            If masterIp.Split(New Char() {"."c}).Length <> 4 Then
                ' Each check runs only while canISetMasterBackupConfig is still True. This keeps
                ' colResultado to at most one "state" entry, since a second Add with the same key
                ' would raise an error. For example, "1.2.3" splits into three parts and is
                ' rejected here.
                colResultado.Add(API_RESULT.ERROR_MASTER_BACKUP_MASTER_IP_WRONG, "state")
                canISetMasterBackupConfig = False
            End If
            If canISetMasterBackupConfig AndAlso backupIp.Split(New Char() {"."c}).Length <> 4 Then
                colResultado.Add(API_RESULT.ERROR_MASTER_BACKUP_BACKUP_IP_WRONG, "state")
                canISetMasterBackupConfig = False
            End If

            'Parse the ipadress strings when needed to check if the IPs are available and to avoid that the Master and Backup IP address be equal
            If canISetMasterBackupConfig AndAlso Not System.Net.IPAddress.TryParse(masterIp, masterIpAdd) Then
                ' TryParse catches strings that have four parts but are still not valid addresses,
                ' such as parts containing letters.
                colResultado.Add(API_RESULT.ERROR_MASTER_BACKUP_MASTER_IP_WRONG, "state")
                canISetMasterBackupConfig = False
            End If
            If canISetMasterBackupConfig AndAlso Not System.Net.IPAddress.TryParse(backupIp, backupIpAdd) Then
                colResultado.Add(API_RESULT.ERROR_MASTER_BACKUP_BACKUP_IP_WRONG, "state")
                canISetMasterBackupConfig = False
            End If
            ' Equals compares address values, so the same address typed twice is rejected even
            ' though the two strings are separate objects.
            If canISetMasterBackupConfig AndAlso masterIpAdd.Equals(backupIpAdd) Then
                colResultado.Add(API_RESULT.ERROR_MASTER_BACKUP_IPS_EQUAL, "state")
                canISetMasterBackupConfig = False
            End If

            'Check if the IPs are available for the Master and the Backup ip addresses
            If canISetMasterBackupConfig Then
                Dim currentIP As System.Net.IPAddress = Nothing
                ' Only NEOExtension entries are compared. For each extension, a clash with the
                ' master IP is reported before a clash with the backup IP, and the first clash
                ' stops the scan.
                For Each eqItem As Object In General.Sistema.Equipment
                    If eqItem.GetType = GetType(NEOExtension) Then
                        If System.Net.IPAddress.TryParse(DirectCast(eqItem, NEOExtension).IP, currentIP) Then
                            If currentIP.Equals(masterIpAdd) Then
                                colResultado.Add(API_RESULT.ERROR_MASTER_BACKUP_MASTER_IP_ALREADY_USED, "state")
                                canISetMasterBackupConfig = False
                                Exit For
                            ElseIf currentIP.Equals(backupIpAdd) Then
                                colResultado.Add(API_RESULT.ERROR_MASTER_BACKUP_BACKUP_IP_ALREADY_USED, "state")
                                canISetMasterBackupConfig = False
                                Exit For
                            End If
                        End If
                        countExtensiones += 1
                    End If
                Next
            End If


            ' When a local check failed, the device is never called, and colResultado carries that
            ' local error to the error dialog.
            If canISetMasterBackupConfig Then
                colResultado = objDevice.foSetMasterBackupModeConfig(enable, masterIp, backupIp)
            End If

            ' From here on, the device has accepted the settings, and the system model is brought
            ' into line with them.
            If colResultado IsNot Nothing AndAlso colResultado.Contains("state") AndAlso colResultado("state") = 1 Then
                clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pCloseMasterBackupEditor()

                Dim objMaster As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.Master)
                Dim objBackup As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BackUp)

                Dim oldIP As String = String.Empty
                Dim somethingHasChanged As Boolean = False

                ' Disabling master/backup removes the existing backup NEO from the system.
                If Not enable AndAlso objBackup IsNot Nothing Then
                    General.Sistema.removeEquipment(objBackup.Key)
                    somethingHasChanged = True
                End If

                If enable Then
                    ' A changed master IP is moved in the system's IP registry by removing the old
                    ' address and adding the new one. The same steps apply to the backup below.
                    If objMaster.IP <> masterIp Then
                        oldIP = objMaster.IP
                        objMaster.IP = masterIp
                        General.Sistema.removeEquipmentIP(oldIP)
                        General.Sistema.addEquipmentIP(masterIp)
                        somethingHasChanged = True
                    End If

                    If objBackup Is Nothing Then
                        ' When no backup equipment exists yet, a new one is added with the backup
                        ' IP.
                        hGui_AddNewEquipment("neomasterplus", backupIp, mdlOEM.STR_SYS_CTRL_8060_PLUS, True)
                    Else
                        If objBackup.IP <> backupIp Then
                            oldIP = objBackup.IP
                            objBackup.IP = backupIp
                            General.Sistema.removeEquipmentIP(oldIP)
                            General.Sistema.addEquipmentIP(backupIp)
                            somethingHasChanged = True
                        End If
                    End If
                End If

                ' The dependent device parameters, system controllers and GUI views are rebuilt
                ' only when a removal or IP change was recorded.
                If somethingHasChanged Then
                    pUpdateZalrovioAndVCCDevicesParams()
                    General.Sistema.pUpdateSysCtrls()
                    pSys2GUIviews()
                End If

            End If

            ' A refresh is requested and the result is shown whether the call succeeded or not.
            clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pNeedDataRefresh()
            pShowErrorDialog(colResultado, "")
        End If
    End Sub

    ''' <summary>
    ''' Shows the wait dialog and starts the timer. The dialog is hidden by
    ''' hAPI_NeoFlexNetDataRetrieval once it runs.
    ''' </summary>
    Friend Sub hGui_NeoFlexNetStartRefresh(ByVal waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOFlexNetDataRetrieval.Start()
    End Sub

    Friend Sub hGui_NeoFlexNetStopRefresh()
        tmrNEOFlexNetDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Timer handler that fills the FlexNet view and the master/backup view from the selected
    ''' device's cached configuration. It runs only while the mutex can be taken, and any error
    ''' jumps to errHandler for cleanup.
    ''' </summary>
    Friend Sub hAPI_NeoFlexNetDataRetrieval()

        On Error GoTo errHandler

        ' WaitOne gives up after 100 ms, in which case this tick does nothing at all, not even
        ' hiding the wait dialog.
        If mutProcessingOther.WaitOne(100) Then

            ' Test Neo Master availability to GUI Refresh
            If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then

                'NEO FlexNet
                If clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fbIsVisible Then

                    Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice
                    Dim objEQ As IEquipment = Nothing
                    Dim objDevice As MELDAREL.Device.NEO240EN = Nothing

                    If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
                        objEQ = General.Sistema.getEquipment(whichDevice)
                        If objEQ.GetType = GetType(NEO) Then
                            objDevice = DirectCast(objEQ, NEO).DLLReference
                        ElseIf objEQ.GetType = GetType(NEOExtension) Then
                            objDevice = DirectCast(objEQ, NEOExtension).DLLReference
                        End If
                    End If

                    If objDevice IsNot Nothing Then

                        ' When neoUpdateOther is set, this tick only marks the view for refresh
                        ' and clears the flag, so the data is filled on a later tick. Whichever
                        ' view sees the flag first consumes it.
                        If neoUpdateOther Then
                            clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
                            neoUpdateOther = False
                        ElseIf clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fbNeedDataRefresh Then

                            ' colCAC collects the row keys "1", "2" and so on, and those keys are
                            ' passed to pDataRefreshed. Each row is displayed with a two-digit
                            ' key, so row 1 shows as "01".
                            Dim colCAC As New Collection
                            Dim sConf As String = String.Empty
                            Dim iIDX As Byte

                            With objDevice.NeoConfig.ethConfig
                                iIDX = 1
                                sConf = .vlan_datos.ToString
                                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pAddNeoFlexNetConfigEntry(String.Format("{0:00}", iIDX), My.Resources.StringResources.VLANdatos, sConf, Nothing)
                                colCAC.Add(iIDX.ToString, iIDX.ToString)

                                iIDX = 2
                                sConf = .vlan_audio.ToString
                                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pAddNeoFlexNetConfigEntry(String.Format("{0:00}", iIDX), My.Resources.StringResources.VLANaudio, sConf, Nothing)
                                colCAC.Add(iIDX.ToString, iIDX.ToString)
                            End With

                            ' The subnet broadcast row, key 03, is added only for a NEO, so an
                            ' extension's view has two rows.
                            If objEQ.GetType = GetType(NEO) Then

                                iIDX = 3
                                ' CStr of the Boolean flag shows it as "True" or "False".
                                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pAddNeoFlexNetConfigEntry(String.Format("{0:00}", iIDX), My.Resources.StringResources.HabilitarModoBroadcastSubred, CStr(objDevice.NeoConfig.deviceInfo.enableFlexnetSubnetBroadcast), Nothing)
                                colCAC.Add(iIDX.ToString, iIDX.ToString)
                            End If


                            clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pDataRefreshed(colCAC)

                            clsNEOcGUI.pHideWaitDialog()

                            colCAC.Clear()
                        End If
                    End If
                End If

                'NEO master backup
                If clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fbIsVisible Then

                    Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fsWhichDevice
                    Dim objEQ As IEquipment = Nothing
                    Dim objDevice As MELDAREL.Device.NEO240EN = Nothing

                    If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
                        objEQ = General.Sistema.getEquipment(whichDevice)
                        ' Only an exact NEO is shown in the master/backup view; extensions leave
                        ' objDevice Nothing.
                        If objEQ.GetType = GetType(NEO) Then
                            objDevice = DirectCast(objEQ, NEO).DLLReference
                        End If
                    End If

                    If objDevice IsNot Nothing Then

                        If neoUpdateOther Then
                            clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pNeedDataRefresh()
                            neoUpdateOther = False
                        ElseIf clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fbNeedDataRefresh Then

                            Dim colCAC As New Collection
                            Dim sConf As String = String.Empty
                            Dim iIDX As Byte = 1

                            With objDevice.NeoConfig.deviceInfo.masterBkpConfig

                                ' The status text depends on the mode. Online it shows the role
                                ' (backup or master) followed by hibernating or active in
                                ' parentheses, or disabled. Offline it is empty, because no live
                                ' state is known.
                                If General.Sistema.WorkMode = Sys.WorkingMode.online Then 'Online
                                    If .enable Then
                                        If .iAmBackup Then
                                            sConf = My.Resources.StringResources.NeoPlusMasterBackupBackup
                                        Else
                                            sConf = My.Resources.StringResources.NeoPlusMasterBackupMaster
                                        End If
                                        If .modeHibernationActive Then
                                            sConf &= " (" & My.Resources.StringResources.NeoPlusMasterBackupHibernando & ")"
                                        Else
                                            sConf &= " (" & My.Resources.StringResources.NeoPlusMasterBackupActivo & ")"
                                        End If
                                    Else
                                        sConf = My.Resources.StringResources.Deshabilitado
                                    End If
                                Else
                                    sConf = String.Empty
                                End If
                                clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pAddMasterBackupEntry(String.Format("{0:00}", iIDX), My.Resources.StringResources.NeoPlusMasterBackupEstado, sConf)
                                colCAC.Add(iIDX.ToString, iIDX.ToString)

                                ' iIDX counts rows 01 to 04, and each increment moves to the next
                                ' display row.
                                iIDX += 1S
                                sConf = fsBool2YesNo(.enable)
                                clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pAddMasterBackupEntry(String.Format("{0:00}", iIDX), My.Resources.StringResources.NeoPlusMasterBackupHabilitado, sConf)
                                colCAC.Add(iIDX.ToString, iIDX.ToString)

                                iIDX += 1S
                                ' The master and backup IPs are joined with dots for display.
                                sConf = String.Join(".", .MainMasterIP)
                                clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pAddMasterBackupEntry(String.Format("{0:00}", iIDX), My.Resources.StringResources.NeoPlusMasterBackupMasterIp, sConf)
                                colCAC.Add(iIDX.ToString, iIDX.ToString)

                                iIDX += 1S
                                sConf = String.Join(".", .BackupMasterIP)
                                clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pAddMasterBackupEntry(String.Format("{0:00}", iIDX), My.Resources.StringResources.NeoPlusMasterBackupBackupIp, sConf)
                                colCAC.Add(iIDX.ToString, iIDX.ToString)

                            End With


                            clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pDataRefreshed(colCAC)

                            clsNEOcGUI.pHideWaitDialog()

                            colCAC.Clear()
                        End If
                    End If
                End If
            End If

            ' Hides the wait dialog whenever the mutex was taken, including when the master check
            ' failed, so the dialog from hGui_NeoFlexNetStartRefresh does not stay open.
            clsNEOcGUI.pHideWaitDialog()

            mutProcessingOther.ReleaseMutex()
        End If

        ' Keeps the normal path from falling into errHandler.
        Exit Sub

' On any error, this block hides the wait dialog and releases the mutex, the same cleanup as the
' normal path.
errHandler:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

    End Sub

End Module

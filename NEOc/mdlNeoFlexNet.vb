Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Configuration
Imports System.Net
''' <summary>
''' Handlers behind the NEO FlexNet and NEO Plus master/backup views, plus the routine that fills
''' those views with data. Most edit handlers work the same way. Each takes the device key from the
''' view's fsWhichDevice, resolves it through Sistema.getEquipment to the equipment's DLLReference,
''' and calls a foSet method that returns a Collection keyed "state". It then calls pNeedDataRefresh
''' on the view and hands the collection to pShowErrorDialog. hGui_NeoFlexNetStartRefresh shows a
''' wait dialog and starts tmrNEOFlexNetDataRetrieval, and hGui_NeoFlexNetStopRefresh stops that
''' timer. hAPI_NeoFlexNetDataRetrieval holds mutProcessingOther while it rebuilds the entries of
''' each visible view that has been flagged for refresh. It clears the shared neoUpdateOther flag by
''' turning it into a refresh request, and it hides the wait dialog on every path that took the
''' mutex.
''' </summary>
Module mdlNeoFlexNet

    ''' <summary>
    ''' GUI delegate function
    ''' </summary>
    ''' <param name="datos">VLAN datos value</param>
    ''' <param name="audio">VLAN audio value</param>
    ''' <remarks></remarks>
    Friend Sub hGui_NeoVLANEditValues(ByVal datos As String, ByVal audio As String, Optional ByVal onDevice As Boolean = False)
        ' Holds the device's previous data VLAN, set only when the data VLAN changes; it is the
        ' first value formatted into the confirmation messages.
        Dim vlan_datos_old As UShort
        ' Starts as an empty Collection. If the offline loop meets no NEO or NEOExtension, it
        ' stays empty, so the "state" check at the end fails and the editor stays open.
        Dim error_state As New Collection
        ' fsWhichDevice gives the key of the device shown in the FlexNet view; Nothing or an empty
        ' key means the sub does nothing at all.
        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice()
        Dim eq As IEquipment = Nothing
        Dim DLLref As MELDAREL.Device.NEO240EN = Nothing
        ' Set only when the selected equipment is a NEO. In online mode it chooses the
        ' master/backup-aware path; an extension always takes the device-only path.
        Dim onIpChange As Boolean = False
        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            eq = Sistema.getEquipment(whichDevice)
            ' The comparison is on exact type, so equipment of any other type leaves DLLref as
            ' Nothing and the whole edit is skipped without a dialog.
            If eq.GetType() Is GetType(NEO) Then
                DLLref = CType(eq, NEO).DLLReference
                onIpChange = True
            ElseIf eq.GetType() Is GetType(NEOExtension) Then
                DLLref = CType(eq, NEOExtension).DLLReference
            End If
        End If
        If DLLref IsNot Nothing Then
            Dim rackModel As String = String.Empty
            Dim unitIp As String = String.Empty
            Dim vlan_d As UShort
            ' Nothing keeps the value currently in the device config, while text that does not
            ' parse falls back to 1. For example, "70000" is beyond UShort's range of 0 to 65535,
            ' so TryParse fails and vlan_d becomes 1.
            If datos Is Nothing Then
                vlan_d = DLLref.NeoConfig.ethConfig.vlan_datos
            ElseIf Not UShort.TryParse(datos, vlan_d) Then
                vlan_d = 1
            End If
            Dim vlan_a As UShort
            ' The audio VLAN follows the same rules: Nothing keeps the current value, and
            ' unparsable text becomes 1.
            If audio Is Nothing Then
                vlan_a = DLLref.NeoConfig.ethConfig.vlan_audio
            ElseIf Not UShort.TryParse(audio, vlan_a) Then
                vlan_a = 1
            End If
            Dim ipChange As Boolean = False
            If vlan_d <> DLLref.NeoConfig.ethConfig.vlan_datos Then
                vlan_datos_old = DLLref.NeoConfig.ethConfig.vlan_datos
                ipChange = True
                rackModel = eq.Model
                unitIp = String.Join(".", DLLref.NeoConfig.ethConfig.ip)
            End If
            ' Online, equal VLANs are checked against the device firmware; offline, they are
            ' checked against the project type.
            If (Sistema.WorkMode = Sys.WorkingMode.Online) Then
                If DLLref.NeoConfig.deviceInfo.etxFwVer < 302 AndAlso vlan_d = vlan_a Then  'NEO firmware version is under the minimum. The datos and audio vlans must be different
                    ' Because error_state was created when it was declared, the Clear branch is
                    ' the one that runs. Clearing it removes any entry already under the key
                    ' before the Add, since Collection.Add throws on a duplicate key.
                    If error_state Is Nothing Then
                        error_state = New Collection()
                    Else
                        error_state.Clear()
                    End If
                    error_state.Add(API_RESULT.ERROR_VLAN_AUDIO_AND_DATA_CANT_BE_EQUAL, "state", , )
                ElseIf onIpChange Then
                    ' The VLAN can go through foSetVLAN or foSetVLANOnDevice only when
                    ' master/backup is disabled, or enabled with this unit not the backup;
                    ' onDevice then picks between the two. A unit acting as backup always takes
                    ' the device-only path under the local-master warning.
                    If Not DLLref.NeoConfig.deviceInfo.masterBkpConfig.enable OrElse (DLLref.NeoConfig.deviceInfo.masterBkpConfig.enable _
                        AndAlso Not DLLref.NeoConfig.deviceInfo.masterBkpConfig.iAmBackup) Then
                        If onDevice Then
                            If ipChange Then
                                ' Any answer other than Yes leaves the sub before a set call is
                                ' made. The editor stays open, and the view is not marked for
                                ' refresh. The format arguments are the old VLAN, the new VLAN,
                                ' the screen model name and the unit IP.
                                If clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.VlanAvisoCambioDatosLocalMaster, vlan_datos_old, vlan_d, fsGetScreenModelNamesFromInnerModelNames(rackModel), unitIp), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", True) <> DialogResult.Yes Then Exit Sub
                            End If
                            error_state = DLLref.foSetVLANOnDevice(vlan_d, vlan_a, True)
                        Else
                            If ipChange Then
                                ' The system-wide warning names only the old and new data VLAN,
                                ' not the unit.
                                If clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.VlanAvisoCambioDatosSistema, vlan_datos_old, vlan_d), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", True) <> DialogResult.Yes Then Exit Sub
                            End If
                            error_state = DLLref.foSetVLAN(vlan_d, vlan_a, True)
                        End If

                    Else
                        'Adding warning message for master or backup config
                        If ipChange Then
                            If clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.VlanAvisoCambioDatosLocalMaster, vlan_datos_old, vlan_d, fsGetScreenModelNamesFromInnerModelNames(rackModel), unitIp), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", True) <> DialogResult.Yes Then Exit Sub
                        End If
                        ' The backup unit receives the VLAN pair only on itself, with the same
                        ' confirmation used for a local master.
                        error_state = DLLref.foSetVLANOnDevice(vlan_d, vlan_a, True)
                    End If
                Else
                    If ipChange Then
                        ' This branch covers online NEOExtension equipment, since onIpChange is
                        ' False for it. Such equipment is always set on the device only, under the
                        ' extension warning.
                        If clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.VlanAvisoCambioDatosLocalExtension, vlan_datos_old, vlan_d, fsGetScreenModelNamesFromInnerModelNames(rackModel), unitIp), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", True) <> DialogResult.Yes Then Exit Sub
                    End If
                    error_state = DLLref.foSetVLANOnDevice(vlan_d, vlan_a, True)
                End If
            Else
                ' Offline, equal data and audio VLANs are rejected only when the project is not a
                ' NEO Plus project; in a NEO Plus project they are allowed.
                If Not Sistema.isNeoPlusProject And vlan_d = vlan_a Then
                    If error_state Is Nothing Then
                        error_state = New Collection()
                    Else
                        error_state.Clear()
                    End If
                    error_state.Add(API_RESULT.ERROR_VLAN_AUDIO_AND_DATA_CANT_BE_EQUAL, "state", , )
                Else
                    'Apply audio and data vlan to all equipment
                    For Each eq_primary As IEquipment In Sistema.Equipment
                        If eq_primary.GetType() = GetType(NEO) Then
                            error_state = CType(eq_primary, NEO).DLLReference.foSetVLAN(vlan_d, vlan_a, True)
                        ElseIf eq_primary.GetType() = GetType(NEOExtension) Then
                            error_state = CType(eq_primary, NEOExtension).DLLReference.foSetVLAN(vlan_d, vlan_a, True)
                        End If
                        ' The loop stops at the first result whose state is not OK. Equipment
                        ' after it keeps its old VLANs, and error_state carries that failure to
                        ' the dialog.
                        If error_state.Contains("state") AndAlso error_state("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then Exit For
                    Next
                End If
            End If
            ' The view is flagged for refresh whatever the result, so the next retrieval pass
            ' redraws it from the device config.
            clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
            pShowErrorDialog(error_state, "")
            ' The VLAN editor closes only on an OK state; on any error it stays open so the values
            ' can be corrected.
            If error_state IsNot Nothing AndAlso error_state.Contains("state") AndAlso error_state("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pCloseVlanEditor()
            End If
        End If
    End Sub

    ''' <summary>
    ''' GUI delegate function
    ''' </summary>
    ''' <param name="val">Enable subnet broadcast mode</param>
    ''' <remarks></remarks>
    Friend Sub hGui_NeoEnableSubnetBroadcastMode(ByVal val As Boolean)
        Dim error_state As Collection
        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice()
        Dim eq As IEquipment = Nothing
        Dim DLLref As MELDAREL.Device.NEO240EN = Nothing
        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            eq = Sistema.getEquipment(whichDevice)
            If eq.GetType() Is GetType(NEO) Then
                DLLref = CType(eq, NEO).DLLReference
            ElseIf eq.GetType() Is GetType(NEOExtension) Then
                DLLref = CType(eq, NEOExtension).DLLReference
            End If
        End If
        If DLLref IsNot Nothing Then
            ' The second argument of each foSet call here is passed through unchanged. The result
            ' is shown by pShowErrorDialog in every case.
            error_state = DLLref.foSetFlexnetSubnetBroadcastEnable(val)
            ' Unlike the VLAN handler, this one flags the view for refresh only when the state is
            ' OK.
            If error_state("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
            End If
            pShowErrorDialog(error_state, "")
        End If
    End Sub
    ''' <summary>
    ''' GUI delegate function
    ''' </summary>
    ''' <param name="val">Enable port X Audio On EMG</param>
    ''' <remarks></remarks>
    Friend Sub hGui_NeoEnablePortXAudioOnEMGEdit(ByVal val As String)
        Dim error_state As Collection
        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice()
        Dim eq As IEquipment = Nothing
        Dim DLLref As MELDAREL.Device.NEO240EN = Nothing
        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            eq = Sistema.getEquipment(whichDevice)
            If eq.GetType() Is GetType(NEO) Then
                DLLref = CType(eq, NEO).DLLReference
            ElseIf eq.GetType() Is GetType(NEOExtension) Then
                DLLref = CType(eq, NEOExtension).DLLReference
            End If
        End If
        If DLLref IsNot Nothing Then
            Dim enable As Boolean
            ' The text is compared case-insensitively with the localized "Si" resource string. Any
            ' other text, including an empty string, disables the option.
            If val.ToLower() = My.Resources.StringResources.Si.ToLower() Then
                enable = True
            Else
                enable = False
            End If
            ' The view is refreshed only on an OK state, and the result dialog is shown in every
            ' case.
            error_state = DLLref.foSetEnablePortXAudioOnEMG(enable, False)
            If error_state("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
            End If
            pShowErrorDialog(error_state, "")
        End If
    End Sub
    ''' <summary>
    ''' GUI delegate function
    ''' </summary>
    ''' <param name="val">Enable port X Data On EMG</param>
    ''' <remarks></remarks>
    Friend Sub hGui_NeoEnablePortXDataOnEMGEdit(ByVal val As String)
        Dim error_state As Collection
        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice()
        Dim eq As IEquipment = Nothing
        Dim DLLref As MELDAREL.Device.NEO240EN = Nothing
        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            eq = Sistema.getEquipment(whichDevice)
            If eq.GetType() Is GetType(NEO) Then
                DLLref = CType(eq, NEO).DLLReference
            ElseIf eq.GetType() Is GetType(NEOExtension) Then
                DLLref = CType(eq, NEOExtension).DLLReference
            End If
        End If
        If DLLref IsNot Nothing Then
            Dim enable As Boolean
            ' The same rule applies as for the audio option: only a case-insensitive match with
            ' the "Si" resource enables it.
            If val.ToLower() = My.Resources.StringResources.Si.ToLower() Then
                enable = True
            Else
                enable = False
            End If
            error_state = DLLref.foSetEnablePortXDataOnEMG(enable, False)
            If error_state("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
            End If
            pShowErrorDialog(error_state, "")
        End If
    End Sub

    ''' <summary>
    ''' Delegate function for setting Master/Backup struct values
    ''' </summary>
    ''' <param name="enable">Enable Master/Backup mode</param>
    ''' <param name="masterIp">Master ip address</param>
    ''' <param name="backupIp">Backup ip address</param>
    ''' <remarks></remarks>
    Friend Sub hGui_NeoPlusMasterBackupEditValues(ByVal enable As Boolean, ByVal masterIp As String, ByVal backupIp As String)
        Dim error_state As New Collection
        Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fsWhichDevice()
        Dim eq As IEquipment = Nothing
        Dim DLLref As MELDAREL.Device.NEO240EN = Nothing
        Dim neoplusCount As Integer = 0
        ' Master/backup settings can be edited only offline. Online, a warning is shown and the
        ' sub returns before the view or the inputs are read.
        If Sistema.WorkMode = Sys.WorkingMode.Online Then
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoConfiguracionMasterBackupSoloOffline,
                                    STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            Exit Sub
        End If
        If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
            eq = Sistema.getEquipment(whichDevice)
            ' Only a NEO flagged IsNeoPlus is accepted. For any other equipment DLLref stays
            ' Nothing, and nothing is validated, saved or shown.
            If eq.GetType() Is GetType(NEO) AndAlso CType(eq, NEO).IsNeoPlus Then
                DLLref = CType(eq, NEO).DLLReference
            End If
        End If
        If DLLref IsNot Nothing Then
            Dim valid As Boolean = True
            Dim _ipMaster As IPAddress = Nothing
            Dim _ipBackup As IPAddress = Nothing
            ' Nothing becomes an empty string so that Split can run. An empty string splits into
            ' one part and fails the four-part check as a wrong IP.
            If masterIp Is Nothing Then
                masterIp = String.Empty
            End If
            If backupIp Is Nothing Then
                backupIp = String.Empty
            End If
            If masterIp.Split(".").Length() <> 4 Then
                error_state.Add(API_RESULT.ERROR_MASTER_BACKUP_MASTER_IP_WRONG, "state", , )
                valid = False
            End If
            ' Each check runs only while valid is still True. Only the first error is ever added,
            ' so the "state" key is never added twice.
            If valid AndAlso backupIp.Split(".").Length() <> 4 Then
                error_state.Add(API_RESULT.ERROR_MASTER_BACKUP_BACKUP_IP_WRONG, "state", , )
                valid = False
            End If
            If valid AndAlso Not IPAddress.TryParse(masterIp, _ipMaster) Then
                error_state.Add(API_RESULT.ERROR_MASTER_BACKUP_MASTER_IP_WRONG, "state", , )
                valid = False
            End If
            If valid AndAlso Not IPAddress.TryParse(backupIp, _ipBackup) Then
                error_state.Add(API_RESULT.ERROR_MASTER_BACKUP_BACKUP_IP_WRONG, "state", , )
                valid = False
            End If
            ' Equals compares the parsed addresses, not the input strings.
            If valid AndAlso _ipMaster.Equals(_ipBackup) Then
                error_state.Add(API_RESULT.ERROR_MASTER_BACKUP_IPS_EQUAL, "state", , )
                valid = False
            End If
            If valid Then
                'Checking master and backup ips not in use
                Dim _ip As IPAddress = Nothing
                ' The master and backup IPs are compared only against NEOExtension equipment, and
                ' extensions whose IP does not parse are skipped. NEO controllers are not
                ' compared, so saving the current master and backup IPs again passes.
                For Each equipment As Object In Sistema.Equipment
                    If equipment.GetType = GetType(NEOExtension) Then
                        If IPAddress.TryParse(CType(equipment, NEOExtension).IP, _ip) Then
                            If _ip.Equals(_ipMaster) Then
                                ' Master ip already in use
                                error_state.Add(API_RESULT.ERROR_MASTER_BACKUP_MASTER_IP_ALREADY_USED, "state", , )
                                valid = False
                                Exit For
                            End If
                            If _ip.Equals(_ipBackup) Then
                                ' Backup ip already in use
                                error_state.Add(API_RESULT.ERROR_MASTER_BACKUP_BACKUP_IP_ALREADY_USED, "state", , )
                                valid = False
                                Exit For
                            End If
                        End If
                        neoplusCount += 1
                    End If
                Next
            End If

            ' The configuration is sent only when every check has passed; otherwise error_state
            ' already holds the validation error for the dialog.
            If valid Then error_state = DLLref.foSetMasterBackupModeConfig(enable, masterIp, backupIp)
            ' On OK, the editor closes and the project's controller list is brought into line with
            ' the new settings.
            If error_state IsNot Nothing AndAlso error_state.Contains("state") AndAlso error_state("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pCloseMasterBackupEditor()

                'Checking if neo plus have changed or have to be created
                Dim neoPlus1 As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                ' This is Nothing when the project has no backup controller yet.
                Dim neoPlus2 As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
                Dim tmpString As String = String.Empty
                Dim updateMasterBackupIp As Boolean = False
                ' Disabling the pair removes the backup controller from the system, if one exists.
                If Not enable AndAlso neoPlus2 IsNot Nothing Then
                    General.Sistema.removeEquipment(neoPlus2.Key)
                    updateMasterBackupIp = True
                End If
                If enable Then
                    ' The old IP is saved before the object is updated, so that the IP registry
                    ' drops the old address and adds the new one.
                    If neoPlus1.IP <> masterIp Then
                        tmpString = neoPlus1.IP
                        neoPlus1.IP = masterIp
                        Sistema.removeEquipmentIP(tmpString)
                        Sistema.addEquipmentIP(masterIp)
                        updateMasterBackupIp = True
                    End If
                    If neoPlus2 Is Nothing Then
                        ' A missing backup controller is created with backupIp. This path does not
                        ' set updateMasterBackupIp.
                        hGui_AddNewEquipment("neomasterplus", backupIp, STR_SYS_CTRL_8060_PLUS, True)
                    ElseIf neoPlus2.IP <> backupIp Then
                        tmpString = neoPlus2.IP
                        neoPlus2.IP = backupIp
                        Sistema.removeEquipmentIP(tmpString)
                        Sistema.addEquipmentIP(backupIp)
                        updateMasterBackupIp = True
                    End If
                End If
                ' The device parameters, the system controllers and the GUI views are updated, in
                ' that order, only when the master IP changed, the backup IP changed or the backup
                ' was removed.
                If updateMasterBackupIp Then
                    mdlDiscover.pUpdateZalrovioAndVCCDevicesParams()
                    Sistema.pUpdateSysCtrls()
                    pSys2GUIviews()
                End If
            End If
            ' The view is flagged and the dialog shown even after a validation failure, so the
            ' error is displayed and the values are re-read.
            clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pNeedDataRefresh()
            pShowErrorDialog(error_state, "")
        End If
    End Sub

    ''' <summary>
    ''' Function for starting data auto refresh task
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub hGui_NeoFlexNetStartRefresh(waitTxt As String)
        ' The wait dialog stays up until a retrieval pass hides it, which happens at the end of
        ' every pass that takes the mutex.
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)

        tmrNEOFlexNetDataRetrieval.Start()
    End Sub

    ''' <summary>
    ''' Function for stopping data auto refresh task
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub hGui_NeoFlexNetStopRefresh()
        ' The FlexNet and master/backup pages share this timer; the page shown next is already visible.
        If clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fbIsVisible() OrElse clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fbIsVisible() Then Return
        ' The timer is stopped only when neither page is visible; this sub does not hide the wait
        ' dialog.
        tmrNEOFlexNetDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' If onFocus NEOFlexNetView is visible, Gets NEO parameters for NEOFlexNetView
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub hAPI_NeoFlexNetDataRetrieval()
        ' Any runtime error jumps to L0, which hides the wait dialog and releases the mutex.
        On Error GoTo L0
        ' The sub waits up to 100 ms for mutProcessingOther. If the mutex is still held, the pass
        ' is skipped and the wait dialog is left as it is.
        If Not mutProcessingOther.WaitOne(100) Then
            Exit Sub
        End If
        ' Views are filled only when fcCheckNeoMasterAvailable reports OK; otherwise the pass only
        ' hides the wait dialog and releases the mutex.
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fbIsVisible() Then
                Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fsWhichDevice()
                Dim eq As IEquipment = Nothing
                Dim DLLref As MELDAREL.Device.NEO240EN = Nothing
                If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
                    eq = Sistema.getEquipment(whichDevice)
                    If eq.GetType() Is GetType(NEO) Then
                        DLLref = CType(eq, NEO).DLLReference
                    ElseIf eq.GetType() Is GetType(NEOExtension) Then
                        DLLref = CType(eq, NEOExtension).DLLReference
                    End If
                End If
                If DLLref IsNot Nothing Then
                    ' When neoUpdateOther is set, this pass only flags the view and clears the
                    ' flag, so the entries are rebuilt on the next pass. Whichever visible view is
                    ' checked first consumes the flag.
                    If neoUpdateOther Then
                        clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pNeedDataRefresh()
                        neoUpdateOther = False
                    ElseIf clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fbNeedDataRefresh() Then
                        Dim setup_data As New Collection
                        ' Each entry is shown under a two-digit label, so 1 becomes "01".
                        ' setup_data collects the plain numbers "1", "2" and so on, as both item
                        ' and key, for pDataRefreshed.
                        Dim entry_nr As Byte = 1
                        Dim val As String = String.Empty
                        'Getting vlan info
                        With DLLref.NeoConfig.ethConfig
                            entry_nr = 1
                            'Entry with VLAN datos
                            val = .vlan_datos.ToString()
                            clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pAddNeoFlexNetConfigEntry(String.Format("{0:00}", entry_nr), My.Resources.StringResources.VLANdatos, val)
                            setup_data.Add(entry_nr.ToString(), entry_nr.ToString())

                            'Entry with VLAN audio
                            entry_nr = 2
                            val = .vlan_audio.ToString()
                            clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pAddNeoFlexNetConfigEntry(String.Format("{0:00}", entry_nr), My.Resources.StringResources.VLANaudio, val)
                            setup_data.Add(entry_nr.ToString(), entry_nr.ToString())
                        End With
                        'Getting broadcast info
                        If TypeOf (eq) Is NEO Then
                            entry_nr = 3
                            clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pAddNeoFlexNetConfigEntry(String.Format("{0:00}", entry_nr), My.Resources.StringResources.HabilitarModoBroadcastSubred, DLLref.NeoConfig.deviceInfo.enableFlexnetSubnetBroadcast)
                            setup_data.Add(entry_nr.ToString(), entry_nr.ToString())
                        End If
                        clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.pDataRefreshed(setup_data)
                        ' The wait dialog is hidden as soon as the rebuilt entries have been
                        ' passed to the view.
                        clsNEOcGUI.pHideWaitDialog()
                        setup_data.Clear()
                    End If
                End If
            End If
            'CHECK Master backup config view is visible
            If clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fbIsVisible() Then
                Dim whichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fsWhichDevice()
                Dim eq As IEquipment = Nothing
                Dim DLLref As MELDAREL.Device.NEO240EN = Nothing
                If whichDevice IsNot Nothing AndAlso whichDevice <> String.Empty Then
                    eq = Sistema.getEquipment(whichDevice)
                    ' Only NEO equipment is shown on the master/backup page; for anything else
                    ' DLLref stays Nothing and the view is left untouched.
                    If eq.GetType() Is GetType(NEO) Then
                        DLLref = CType(eq, NEO).DLLReference
                    End If
                End If
                If DLLref IsNot Nothing Then
                    If neoUpdateOther Then
                        clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pNeedDataRefresh()
                        neoUpdateOther = False
                    ElseIf clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fbNeedDataRefresh() Then
                        Dim setup_data As New Collection
                        Dim entry_nr As Byte = 1
                        Dim val As String = String.Empty
                        'Getting master/backup info
                        With DLLref.NeoConfig.deviceInfo.masterBkpConfig
                            ' The state text is built only online. Enabled gives the role, Backup
                            ' or Master, followed by Hibernating or Active in parentheses, all
                            ' from resource strings. Disabled gives the Deshabilitado text, and
                            ' offline the text is empty.
                            If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                If .enable Then
                                    If .iAmBackup Then
                                        val = My.Resources.StringResources.NeoPlusMasterBackupBackup
                                    Else
                                        val = My.Resources.StringResources.NeoPlusMasterBackupMaster
                                    End If
                                    If .modeHibernationActive Then
                                        val = String.Concat(val, " (", My.Resources.StringResources.NeoPlusMasterBackupHibernando, ")")
                                    Else
                                        val = String.Concat(val, " (", My.Resources.StringResources.NeoPlusMasterBackupActivo, ")")
                                    End If
                                Else
                                    val = My.Resources.StringResources.Deshabilitado
                                End If
                            Else
                                val = String.Empty
                            End If
                            clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pAddMasterBackupEntry(String.Format("{0:00}", entry_nr), My.Resources.StringResources.NeoPlusMasterBackupEstado, val)
                            setup_data.Add(entry_nr.ToString(), entry_nr.ToString())

                            ' The rows are numbered 1 to 4: state, enabled, master IP and backup
                            ' IP.
                            entry_nr = entry_nr + 1
                            val = mdlGeneralGUI.fsBool2YesNo(.enable)
                            clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pAddMasterBackupEntry(String.Format("{0:00}", entry_nr), My.Resources.StringResources.NeoPlusMasterBackupHabilitado, val)
                            setup_data.Add(entry_nr.ToString(), entry_nr.ToString())


                            entry_nr = entry_nr + 1
                            ' The address bytes are joined with dots, in the same way as the unit
                            ' IP in the VLAN handler.
                            val = String.Join(".", .MainMasterIP)
                            clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pAddMasterBackupEntry(String.Format("{0:00}", entry_nr), My.Resources.StringResources.NeoPlusMasterBackupMasterIp, val)
                            setup_data.Add(entry_nr.ToString(), entry_nr.ToString())


                            entry_nr = entry_nr + 1
                            val = String.Join(".", .BackupMasterIP)
                            clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pAddMasterBackupEntry(String.Format("{0:00}", entry_nr), My.Resources.StringResources.NeoPlusMasterBackupBackupIp, val)
                            setup_data.Add(entry_nr.ToString(), entry_nr.ToString())

                        End With
                        clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.pDataRefreshed(setup_data)
                        clsNEOcGUI.pHideWaitDialog()
                        setup_data.Clear()
                    End If
                End If
            End If
        End If
        ' This is the normal exit of every pass that took the mutex. The Exit Sub after it keeps
        ' control from falling into L0, so the mutex is released only once.
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
        Exit Sub
L0:
        ' This is the error exit: it hides the dialog and releases the mutex the same way, so a
        ' failed pass does not block the next one.
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub


End Module

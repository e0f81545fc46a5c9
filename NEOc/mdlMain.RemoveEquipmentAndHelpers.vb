' Handles GUI requests for the equipment tree: it supplies gain limits per item type, removes a
' device from the project and from the system controllers, and rebuilds the equipment and PA-VA
' views from the project's equipment collection. hGui_RemoveEquipment does its work while holding
' mutEquipment. It updates the active controller and its main/backup counterpart, removes the item
' from General.Sistema, and then calls pSys2GUIviews. That method adds each remaining device to
' the views and drops view entries whose keys no longer exist. Smaller helpers filter text to
' printable ASCII, build the app title, guard audio uploads, create default folders, protect
' appSettings, check controller availability and parse separated hex codes into bytes.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports MELDAREL.eCloud
Imports System.Security.Cryptography
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Partial Module mdlMain


#Region "Close app and call pExit_final"
    ''' <summary>
    ''' Forwards the selected tree item's type and key to the main form's filter view, passing False
    ''' as the third argument.
    ''' </summary>
    Private Sub hGui_TreeItemSelected(ByVal type As String, ByVal key As String) Handles appGUI.evTreeItemSelected
        clsNEOcGUI.frmMain.ShowItemFilters(type, key, False)
    End Sub

    ' Request min/max gain values for controls being added
    Private Sub hGui_RequestMinMaxGain(ByVal itemType As clsFormZoneList.ItemTypeToShow, ByRef minGain As Integer, ByRef maxGain As Integer) Handles appGUI.evRequestMinMaxGain
        ' Both limits are ByRef and only the matching branch assigns them, so an item type not
        ' listed here leaves minGain and maxGain as the caller passed them.
        Select Case itemType
            Case clsFormZoneList.ItemTypeToShow.AudioSource, clsFormZoneList.ItemTypeToShow.ChIn
                ' Minimum gain: -100, maximum gain: 10
                minGain = -100
                maxGain = 10

            Case clsFormZoneList.ItemTypeToShow.ChOut
                ' Minimum gain: -100, maximum gain: 0
                minGain = -100
                maxGain = 0

            Case clsFormZoneList.ItemTypeToShow.Matrix, clsFormZoneList.ItemTypeToShow.Zone
                ' Minimum gain: -100, maximum gain: 100
                minGain = -100
                maxGain = 100

            Case clsFormZoneList.ItemTypeToShow.Message ' Se deja previsto para el envío de scripts ya que no tiene variabilidad
                ' A 0 to 0 range gives message items no adjustable gain.
                minGain = 0
                maxGain = 0
        End Select
    End Sub


    ' Remove equipment from local repository, update GUI and delete equipment in NEO if necessary
    Friend Sub hGui_RemoveEquipment(ByVal key As String, Optional ByVal fromDevice As Boolean = False, Optional updateGUI As Boolean = True) Handles appGUI.evRemoveEquipment

        ' Receives the DLL result when an extension is unlinked; its "state" entry is compared
        ' with NEO_RESULT.OK.
        Dim dllError As Collection
        Dim eqToRemove As IEquipment
        Dim neoEQ_toWork As NEO
        Dim neoEQ_NoWork As NEO = Nothing
        Dim zalrovioAddress As Byte = 0
        '===================================================
        On Error Resume Next

        ' Everything below runs while holding mutEquipment. Every early Exit Sub releases it
        ' first, and any new early return must do the same or later callers will block. With On
        ' Error Resume Next active, a failing statement is skipped and execution carries on, so
        ' the final ReleaseMutex is still reached.
        mutEquipment.WaitOne()

        eqToRemove = General.Sistema.getEquipment(key)
        ' The active controller may be the main or the backup one; its counterpart is looked up
        ' later so both keep the same device lists.
        neoEQ_toWork = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

        Select Case eqToRemove.GetType
            Case GetType(MPS), GetType(MPSplus), GetType(FPMic), GetType(VAP1DE), GetType(NEXO_ZALROVIO)
                ' Only user-initiated removals (fromDevice False) of FPMic or VAP1DE require the
                ' VAS_Conf permission. Other microphone types, and removals reported by the
                ' device, skip this check.
                If (eqToRemove.GetType Is GetType(FPMic) Or eqToRemove.GetType Is GetType(VAP1DE)) And fromDevice = False And Not clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNoPermisosParaOperacion, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    mutEquipment.ReleaseMutex()
                    Exit Sub
                End If

                If Not (neoEQ_toWork Is Nothing) Then
                    ' When the removal was reported by the device itself, the DLL is not asked to
                    ' switch it off; only the controller's local ACSI list is updated.
                    If Not fromDevice Then
                        'Call DLL to set device off
                        neoEQ_toWork.DLLReference.foSetRemoveZalrovioDevice(neoEQ_toWork.GetZALROVIOAddressByKey(key))
                    End If
                    neoEQ_toWork.RemoveACSIdeviceByKey(key)
                    ' Remove device from backup master system controller
                    If neoEQ_toWork.IsBackup Then
                        ' The counterpart is the main controller when the active one is the
                        ' backup, and the backup otherwise. It can be Nothing, in which case only
                        ' the active controller is changed.
                        neoEQ_NoWork = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                    Else
                        neoEQ_NoWork = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
                    End If
                    If Not (neoEQ_NoWork Is Nothing) Then
                        ' Each device type passes its own address.
                        Select Case eqToRemove.GetType
                            Case GetType(NEXO_ZALROVIO)
                                zalrovioAddress = (CType(eqToRemove, NEXO_ZALROVIO)).Address
                            Case GetType(FPMic)
                                zalrovioAddress = (CType(eqToRemove, FPMic)).Address
                            Case GetType(VAP1DE)
                                zalrovioAddress = (CType(eqToRemove, VAP1DE)).Address
                            Case GetType(MPS)
                                zalrovioAddress = (CType(eqToRemove, MPS)).Address
                            Case GetType(MPSplus)
                                zalrovioAddress = (CType(eqToRemove, MPSplus)).Address
                        End Select
                        neoEQ_NoWork.RemoveACSIdeviceByDir(zalrovioAddress)
                    End If
                End If

                ' Microphone entries are dropped from the PA-VA view and from the controls list
                ' according to their type, then the mic list panel is refreshed if it is showing.
                If eqToRemove.IsZALROVIO Then
                    ' Update PA-VA microphones objects
                    If eqToRemove.GetType Is GetType(MPS) Or eqToRemove.GetType Is GetType(NEXO_ZALROVIO) Then
                        clsNEOcGUI.frmMain.viewPAVA.pRemovePAMicSource(key)
                        clsNEOcGUI.frmMain.viewEquipment.pRemovePAMic(key) 'Remove it from Controls list
                    ElseIf eqToRemove.GetType Is GetType(FPMic) Or eqToRemove.GetType Is GetType(VAP1DE) Then
                        clsNEOcGUI.frmMain.viewPAVA.pRemoveVAMicSource(key)
                        clsNEOcGUI.frmMain.viewEquipment.pRemoveVAMic(key) 'Remove it from Controls list
                    End If
                    If clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.fbIsVisible() Then
                        clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.pNeedDataRefresh()
                    End If
                End If
            Case GetType(NEO)
                ' A backup controller can be removed while online only when the removal comes from
                ' the device; otherwise the user is warned and nothing changes.
                If CType(eqToRemove, NEO).IsBackup Then
                    If General.Sistema.WorkMode = Sys.WorkingMode.ONLINE AndAlso fromDevice = False Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoConfiguracionMasterBackupSoloOffline, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        mutEquipment.ReleaseMutex()
                        Exit Sub
                    Else
                        General.Sistema.SysStatus.SysCtrlBackupAttached = False
                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pClearList()
                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
                    End If
                    'CloudConnection
                    If cloudConnActive Then
                        Dim neoMasteIpRemove As String
                        neoMasteIpRemove = CType(eqToRemove, NEO).IP
                        ' Stops the cloud UDP stream for this controller's IP on the DLL port.
                        L4ToGrpcBridge.RemoveUdpDataStream(neoMasteIpRemove, NEO_DLL_PORT_UDP, False)
                    End If
                Else
                    ' Removing the main controller needs confirmation. Any answer other than Yes
                    ' releases the mutex and leaves the project untouched.
                    Dim dialogReturn As DialogResult = clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoEliminarControladorDelSistema, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False)
                    If dialogReturn = DialogResult.Yes Then
                        Call mdlEvents.hGui_ExitEventsEditMode(False)
                        ' Leaves events edit mode first, then passes False as the first flag to
                        ' pSetSystemWorkingMode, the same value pSys2GUIviews uses when the system
                        ' is not ONLINE.
                        Call mdlOffline.pSetSystemWorkingMode(False, False, True)
                        General.Sistema.SysStatus.SysCtrlAttached = False
                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pClearList()
                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
                        'CloudConnection
                        If cloudConnActive Then
                            Dim neoMasteIpRemove As String
                            neoMasteIpRemove = CType(eqToRemove, NEO).IP
                            ' The master's stream is kept while its IP is still listed in
                            ' colOnlineNeoMasters.
                            If Not colOnlineNeoMasters.ContainsKey(neoMasteIpRemove) Then
                                L4ToGrpcBridge.RemoveUdpDataStream(neoMasteIpRemove, NEO_DLL_PORT_UDP, False)
                            End If
                            ' Remove all extension devices in this NEO
                            For Each eqToRemove In General.Sistema.Equipment
                                ' Extensions are matched by the same Type strings that
                                ' pSys2GUIviews uses, and each has its cloud stream stopped by IP.
                                If eqToRemove.Type = "neoextension" OrElse eqToRemove.Type = "neoextensionplus" Then
                                    neoMasteIpRemove = CType(eqToRemove, NEOExtension).IP
                                    L4ToGrpcBridge.RemoveUdpDataStream(neoMasteIpRemove, NEO_DLL_PORT_UDP, False)
                                End If
                            Next
                        End If
                    Else
                        mutEquipment.ReleaseMutex()
                        Exit Sub
                    End If
                End If
            Case GetType(NEOExtension)
                Dim neoDllRef As MELDAREL.Device.NEO240EN = neoEQ_toWork.DLLReference
                ' Unlinks the extension by its FlexnetId through the active controller's DLL. A
                ' non-OK state shows the error, releases the mutex and keeps the extension in the
                ' project.
                dllError = neoDllRef.foSetUnlinkFlexnetDevice(CType(eqToRemove, NEOExtension).FlexnetId)
                If dllError("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                    Call pShowErrorDialog(dllError, "")
                    mutEquipment.ReleaseMutex()
                    Exit Sub
                End If
                neoDllRef = Nothing
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pClearList()
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
                'CloudConnection
                If cloudConnActive Then
                    Dim neoExtIpRemove = CType(eqToRemove, NEOExtension).IP
                    L4ToGrpcBridge.RemoveUdpDataStream(neoExtIpRemove, NEO_DLL_PORT_UDP, False)
                End If
            Case GetType(VCC)
                'Remove VCC from VPI on NEO
                If Not (neoEQ_toWork Is Nothing) Then
                    ' A negative address skips both the DLL call and the counterpart removal. The
                    ' active controller's PAZC entry is still removed by key.
                    Dim DLLaddr As SByte = neoEQ_toWork.GetPAZCAddressByKey(key)
                    If fromDevice = False Then
                        If DLLaddr >= 0 Then neoEQ_toWork.DLLReference.foSetRemoveVCC(DLLaddr, True)
                    End If
                    neoEQ_toWork.RemovePAZCdeviceByKey(key)
                    If neoEQ_toWork.IsBackup Then
                        neoEQ_NoWork = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                    Else
                        neoEQ_NoWork = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
                    End If
                    If Not (neoEQ_NoWork Is Nothing) AndAlso DLLaddr >= 0 Then neoEQ_NoWork.RemovePAZCdeviceByAddress(DLLaddr)
                    clsNEOcGUI.frmMain.viewEquipment.pRemovePAZCtrl(key)
                    If clsNEOcGUI.frmMain.viewProps.viewPAZClist.fbIsVisible() Then
                        clsNEOcGUI.frmMain.viewProps.viewPAZClist.pNeedDataRefresh()
                    End If
                End If
        End Select

        ' The common tail runs for every type that did not exit early, including types matched by
        ' no case: the item leaves the project, the master/backup configuration is recomputed and
        ' the project is flagged as modified.
        General.Sistema.removeEquipment(key)

        pUpdateMasterBackupConfig()

        appModel.SetModifiedProject()

        ' With updateGUI False the full view rebuild is skipped, but the main form view is still
        ' updated.
        If updateGUI Then
            Call pSys2GUIviews()
        End If
        clsNEOcGUI.frmMain.UpdateCurrentMainFormView()
        eqToRemove = Nothing

        mutEquipment.ReleaseMutex()
    End Sub

#End Region


#Region "App control GUI views"

    ' Fill GUI views with equipment data
    Public Sub pSys2GUIviews()

        Dim eq As IEquipment
        Dim neoEq As NEO = Nothing
        Dim backupStr As String = ""
        Dim backup As Boolean = False
        Dim noEqKeysInView As Collection

        ' Any exception is caught and discarded, so a failure part-way leaves the views partly
        ' rebuilt.
        Try

            Dim sys As Sys = appModel.foGetProjectSystem()
            Dim zalrovioDir As String

            If sys Is Nothing Then Exit Sub

            If sys.SysStatus.SysUpdating Then Exit Sub ' Won't do refresh if sys is updating (onSipCallingEvent)

            ' Starts with every key currently shown. Each key found in sys.Equipment is removed
            ' from this collection, so the keys left at the end belong to items that should
            ' disappear from the views.
            noEqKeysInView = appGUI.fcEquipmentKeysInView()

            ' Reapplies the working mode before listing, with True for ONLINE and False otherwise.
            If sys.WorkMode = Sys.WorkingMode.ONLINE Then
                pSetSystemWorkingMode(True, False, True)
            Else
                pSetSystemWorkingMode(False, False, True)
            End If

            For Each obj As Object In sys.Equipment
                eq = CType(obj, IEquipment)
                Select Case eq.Type
                    Case "neomaster"
                        ' Returns at once while the main controller's DLL is updating, leaving the
                        ' views and buttons as they were.
                        If CType(eq, NEO).DLLReference.Updating Then
                            Exit Sub
                        Else
                            'Add NEO principal in eqList treeView
                            neoEq = CType(eq, NEO)
                            ' Controllers are labelled "001 " followed by the screen model name.
                            appGUI.pEquipment_AddController("001 " & fsGetScreenModelNamesFromInnerModelNames(eq.Model), eq.Key, eq.Type, False)
                            If noEqKeysInView.Contains(eq.Key) Then
                                noEqKeysInView.Remove(eq.Key)
                            End If
                        End If
                    Case "neomasterplus"
                        ' A backup controller gets the backup suffix. Only a non-backup controller
                        ' becomes neoEq and has its DLL Updating flag checked.
                        backup = CType(eq, NEO).IsBackup
                        If backup Then
                            backupStr = " " & My.Resources.StringResources.EquipoControladorBackup
                        Else
                            neoEq = CType(eq, NEO)
                            If CType(eq, NEO).DLLReference.Updating Then Exit Sub
                            backupStr = " " & My.Resources.StringResources.EquipoControladorPrincipal
                        End If
                        appGUI.pEquipment_AddController("001 " & fsGetScreenModelNamesFromInnerModelNames(eq.Model) & backupStr, eq.Key, eq.Type, backup)
                        If noEqKeysInView.Contains(eq.Key) Then
                            noEqKeysInView.Remove(eq.Key)
                        End If

                    Case "neoextension", "neoextensionplus"
                        ' FlexnetId is padded to three digits, so id 7 gives "007 " followed by
                        ' the model name.
                        appGUI.pEquipment_AddExtension(CType(eq, NEOExtension).FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(eq.Model), eq.Key, eq.Type)
                        If noEqKeysInView.Contains(eq.Key) Then
                            noEqKeysInView.Remove(eq.Key)
                        End If

                    Case "mpsmic"
                        ' Addresses are padded to two digits, so address 5 gives "05 " followed by
                        ' the model name. CByte throws for values outside 0 to 255, and the outer
                        ' Catch would then end the rebuild.
                        zalrovioDir = CByte(CType(eq, MPS).Address).ToString("00") & " " & fsGetScreenModelNamesFromInnerModelNames(eq.Model)
                        ' Add MPS to microphones list and to PA-VA tree
                        appGUI.pEquipment_AddPAMic(zalrovioDir, eq.Key, eq.Type)
                        appGUI.pPAVA_AddPAMic(zalrovioDir, eq.Key, eq.Type)
                        If noEqKeysInView.Contains(eq.Key) Then
                            noEqKeysInView.Remove(eq.Key)
                        End If
                    Case "mpsmicplus"
                        zalrovioDir = CByte(CType(eq, MPSplus).Address).ToString("00") & " " & fsGetScreenModelNamesFromInnerModelNames(eq.Model)
                        ' Add MPSplus to microphones list and to PA-VA tree
                        appGUI.pEquipment_AddPAMic(zalrovioDir, eq.Key, eq.Type)
                        appGUI.pPAVA_AddPAMic(zalrovioDir, eq.Key, eq.Type)
                        If noEqKeysInView.Contains(eq.Key) Then
                            noEqKeysInView.Remove(eq.Key)
                        End If
                    Case "vapmic"

                        zalrovioDir = CByte(CType(eq, FPMic).Address).ToString("00") & " " & fsGetScreenModelNamesFromInnerModelNames(eq.Model)
                        ' Add FPMic to microphones list and to PA-VA tree
                        appGUI.pEquipment_AddEMic(zalrovioDir, eq.Key, eq.Type)
                        appGUI.pPAVA_AddVAMic(zalrovioDir, eq.Key, eq.Type)
                        If noEqKeysInView.Contains(eq.Key) Then
                            noEqKeysInView.Remove(eq.Key)
                        End If
                    Case "vapdemic"
                        zalrovioDir = CByte(CType(eq, VAP1DE).Address).ToString("00") & " " & fsGetScreenModelNamesFromInnerModelNames(eq.Model)
                        appGUI.pEquipment_AddEMic(zalrovioDir, eq.Key, eq.Type)
                        appGUI.pPAVA_AddVAMic(zalrovioDir, eq.Key, eq.Type)
                        If noEqKeysInView.Contains(eq.Key) Then
                            noEqKeysInView.Remove(eq.Key)
                        End If
                    Case "nexoacsi"
                        zalrovioDir = CByte(CType(eq, NEXO_ZALROVIO).Address).ToString("00") & " " & fsGetScreenModelNamesFromInnerModelNames(eq.Model)
                        appGUI.pEquipment_AddEMic(zalrovioDir, eq.Key, eq.Type)
                        appGUI.pPAVA_AddVAMic(zalrovioDir, eq.Key, eq.Type)
                        If noEqKeysInView.Contains(eq.Key) Then
                            noEqKeysInView.Remove(eq.Key)
                        End If
                    Case "pazc"
                        ' VCC addresses are used without padding.
                        appGUI.pEquipment_AddPAZCtrl(CType(eq, VCC).Address & " " & fsGetScreenModelNamesFromInnerModelNames(eq.Model), eq.Key, eq.Type)
                        If noEqKeysInView.Contains(eq.Key) Then
                            noEqKeysInView.Remove(eq.Key)
                        End If
                    Case Else
                End Select
            Next

            'Remove from GUI views equipment that has been deleted
            For Each eqKey As String In noEqKeysInView

                ' A leftover key is removed from both views only after confirming that the project
                ' no longer holds that equipment.
                If sys.getEquipment(eqKey) Is Nothing Then
                    appGUI.pEquipment_RemoveItem(eqKey)
                    appGUI.pPAVA_RemoveItem(eqKey)
                End If

            Next

            If sys Is Nothing Then
                clsNEOcGUI.frmMain.pShowBackupState(False)
            Else
                clsNEOcGUI.frmMain.pShowBackupState(sys.MasterBackupEnabled)
            End If

            clsNEOcGUI.frmMain.pUpdateProjectBackupFileMenuOptions()

            ' Go Controller is enabled only when a non-backup controller was listed in this pass.
            If neoEq IsNot Nothing Then
                clsNEOcGUI.frmMain.pEnableBtnGoController(True)
            Else
                clsNEOcGUI.frmMain.pEnableBtnGoController(False)
            End If

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Other app functions"
    ' Functions used for programming LinkR (PAZC) following characters constraints
    Public Function fsValidateStringForNEO(ByVal inString As String) As String
        Dim result As String = String.Empty

        Dim bytes() As Byte

        ' Nothing returns String.Empty, and an empty string is returned unchanged.
        If inString IsNot Nothing Then
            If inString = String.Empty Then
                result = inString
            Else
                'Reproduce iso-8859-8 to treat characters like á,ü,ñ outside ASCII
                bytes = Encoding.GetEncoding("ISO-8859-8").GetBytes(inString)
                result = Encoding.GetEncoding("ISO-8859-8").GetString(bytes)
                ' After the encoding round trip, any character outside 0x20 to 0x7F is deleted
                ' rather than replaced, so the result can be shorter than the input.
                result = Regex.Replace(result, "[^\u0020-\u007F]", String.Empty)
                bytes = Nothing
            End If
        End If

        Return result
    End Function

    ' Return app name and current version
    Public Function fsGetAppNameAndVersion(Optional showLongStr As Boolean = True) As String
        Dim result As String = String.Empty
        If showLongStr = True Then
            ' Joins the name, " v" and Application.ProductVersion; showLongStr False uses the
            ' short name instead.
            result = STR_APP_NAME + " v" + Application.ProductVersion
        Else
            result = STR_APP_NAME_SHORT + " v" + Application.ProductVersion
        End If
        Return result
    End Function

    ' Used to prevent communications cut during Audio File upload.
    Public Function fbCheckAudioFileTransfersAndCancelAction()
        Dim result As Boolean = False
        Dim drAnswer As DialogResult

        ' Asks only when a system exists and an audio upload is in progress; otherwise the result
        ' stays False.
        If General.Sistema Is Nothing = False AndAlso General.Sistema.SysStatus.SysAudioUpload = True Then
            drAnswer = clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoEnvioFicherosAudioEnCurso, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False)
            ' True means the caller should cancel its action, which happens only when the user
            ' answers No.
            If drAnswer = Windows.Forms.DialogResult.No Then
                result = True
            End If
        End If
        Return result
    End Function

    ' Create the default application folders
    Private Sub pCreateDefaultFolders()
        ' CreateDirectory creates any missing parent folders and does nothing for folders that
        ' already exist, so this can run on every start.
        Directory.CreateDirectory(mdlProjectManagement.DEFAULT_TEMP_FILES_FULLPATH)
        Directory.CreateDirectory(mdlProjectManagement.DEFAULT_PROJECT_FILES_FULLPATH)
        Directory.CreateDirectory(mdlProjectManagement.DEFAULT_EQ_FILES_FULLPATH)
        Directory.CreateDirectory(mdlProjectManagement.DEFAULT_AUDIO_MSG_FULLPATH)
        Directory.CreateDirectory(mdlProjectManagement.DEFAULT_EVENT_CFG_FULLPATH)
        Directory.CreateDirectory(mdlProjectManagement.DEFAULT_LOG_FILES_FULLPATH)
    End Sub

    ' Protect the appSettings section of the application configuration file
    Private Sub appConfigInit()
        Try
            ' Opens the executable's own configuration file, not a per-user one.
            Dim config As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
            Dim section As Object = CType(config.GetSection("appSettings"), System.Configuration.AppSettingsSection)
            ' Encrypts appSettings only the first time. DPAPI makes the file readable only on the
            ' machine that encrypted it.
            ' DPAPI protection exists only on Windows; elsewhere saving a protected section drops the file's sections.
            If Not section.SectionInformation.IsProtected AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT Then
                section.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                ' ForceSave with ConfigurationSaveMode.Full makes the protected section get
                ' written even though its settings did not change.
                section.SectionInformation.ForceSave = True
                config.Save(System.Configuration.ConfigurationSaveMode.Full)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("appSettings section could not be protected: " & ex.ToString())
        End Try
    End Sub

    Friend Sub Sleep()
        ' Blocks the calling thread for 1 ms; SleepOneSec below blocks it for 1000 ms.
        System.Threading.Thread.Sleep(1)
    End Sub

    Friend Sub SleepOneSec()
        System.Threading.Thread.Sleep(1000)
    End Sub

#End Region

    ''' <summary>Check if NEO master is active, NEO is present in the sys. and NEO Master has DLL referenced</summary>
    ''' <returns>Collection with returned state</returns>
    Friend Function fcCheckNeoMasterAvailable() As Collection
        ' If the system has not a neo in it...
        Dim eqToWork As NEO
        Dim result As New Collection

        ' Checks run in order (system, active controller, DLL reference, connection, updating),
        ' and the first failure decides the single "state" entry.
        If Not (General.Sistema Is Nothing) Then
            eqToWork = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            If Not (eqToWork Is Nothing) Then
                If Not (eqToWork.DLLReference Is Nothing) Then
                    ' Offline work needs no connection. Online work needs either the main or the
                    ' backup controller to be online.
                    If General.Sistema.WorkMode = Sys.WorkingMode.OFFLINE OrElse
                        (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE AndAlso
                        (General.Sistema.SysStatus.SysCtrlOnline OrElse General.Sistema.SysStatus.SysCtrlBackupOnline)) Then
                        If General.Sistema.SysStatus.SysUpdating Then
                            result.Add(API_RESULT.SYSTEM_CONTROLLER_UPDATING, "state")
                        Else
                            result.Add(API_RESULT.OK, "state")
                        End If
                    Else
                        result.Add(API_RESULT.NO_SYSTEM_CONTROLLER_CONNECTION, "state")
                    End If
                Else
                    result.Add(API_RESULT.NO_SYSTEM_CONTROLLER_CONNECTION, "state")
                End If
            Else
                result.Add(API_RESULT.NO_SYSTEM_CONTROLLER_INSTALLED, "state")
            End If
        Else
            result.Add(API_RESULT.NO_SYSTEM_CREATED, "state")
        End If

        ' On any non-OK state the event, preset, zone and log lists are cleared so the GUI shows
        ' no stale controller data.
        If result("state") <> API_RESULT.OK Then
            appGUI.pClearEventManagerLists()
            appGUI.pClearPresetList()
            appGUI.pClearZoneList()
            appGUI.pClearLogList()
        End If

        fcCheckNeoMasterAvailable = result

    End Function

    ''' <summary>Convert a string with hex codes in to a byte array</summary>
    ''' <returns>Array of byte</returns>
    Friend Function ConvertHexCodes2Bytes(ByVal txt As String) As Byte()
        ' Any of these characters ends a group of hex digits; each group is padded on its own.
        Dim separators As String = " ,;.:-" 'Allowed separators
        Dim validchars As String = "0123456789ABCDEF"
        Dim c1 As UShort
        Dim byteArray() As Byte = Nothing
        Dim temp As String = ""

        If txt Is Nothing Then Return Nothing
        ' Nothing or any character outside hex digits and the separators makes the result Nothing.
        If CheckTextIsValidHexCodes(txt) = False Then Return Nothing

        'Removing spaces and control chars
        txt = txt.ToUpper

        Do
            If String.IsNullOrEmpty(txt) Then Exit Do
            ' c1 is the length of the first group: the index of the next separator, or the whole
            ' remaining length when there is none.
            If txt.IndexOfAny(separators.ToCharArray) >= 0 Then c1 = txt.IndexOfAny(separators.ToCharArray) Else c1 = txt.Length

            If c1 = 0 Then
                ' A leading separator, or several in a row, is dropped one character at a time.
                txt = txt.Substring(1)  'First char maybe a modifier (space, etc)
            Else
                ' An odd-length group gets a leading "0" and is then read again. For example
                ' "A,BC" becomes "0A,BC", giving temp "0ABC".
                If c1 Mod 2 > 0 Then
                    txt = "0" & txt   'if string has an odd number of chars, add a 0 at the begin
                Else
                    temp &= txt.Substring(0, c1)    'Append to temp

                    If c1 = txt.Length Then
                        txt = Nothing
                    Else
                        ' Skips the group and the single separator that follows it.
                        txt = txt.Substring(c1 + 1)
                    End If
                End If
            End If
        Loop

        If temp IsNot Nothing Then
            ' temp holds an even number of digits, so this sizes the array to one byte per pair.
            ' An input with no digits gives an upper bound of -1, which is an empty array.
            ReDim byteArray(temp.Length / 2 - 1)

            Dim n As UInt16 'holds the position to convert the i-nth char into a byte (0 to 15) after each 2 chars
            For i As Integer = 0 To temp.Length - 1 Step 2
                n = i / 2
                ' Each pair is high nibble times 16 plus low nibble, so "0ABC" yields 10 and 188.
                byteArray(n) = 16 * validchars.IndexOf(temp.Chars(i))  'First char
                byteArray(n) += validchars.IndexOf(temp.Chars(i + 1))  'Second char
            Next
        End If

        Return byteArray
    End Function

    ''' <summary>Check that string only contains allowed characters </summary>
    ''' <returns>Boolean</returns>
    Friend Function CheckTextIsValidHexCodes(ByVal txt As String) As Boolean
        ' Both letter cases are allowed here because ConvertHexCodes2Bytes uppercases the text
        ' before parsing.
        Dim allowedChars As String = " ,;.:-0123456789abcdefABCDEF"
        Dim result As Boolean = False

        If txt IsNot Nothing Then
            For Each c As Char In txt
                ' result is set to True when a character is not allowed, so the function returns
                ' its negation.
                If allowedChars.IndexOf(c) < 0 Then
                    result = True
                End If
            Next
        End If

        ' Returns True when every character is allowed, which includes Nothing and the empty
        ' string.
        Return Not result

    End Function
End Module

' Holds the application's shutdown, restart and error-recovery paths together with helpers for
' refreshing the equipment views, cleaning text and converting hex. Exit and the three restart
' entry points all follow the same guarded order. They first ask about any audio upload that is
' running, then resolve active event edit mode, then confirm the open project, and only then stop
' timers and close the model. Restarts are deferred to a BackgroundWorker that calls pRestartApp,
' and the shared restarting flag is set just before that worker starts. hGui_ExitApp reads the
' same flag. pSys2GUIviews rebuilds the equipment tree by adding every device in the system and
' then pruning view keys that no longer match any equipment.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Configuration
Imports System.IO
Imports NEOc.clsNEOcGUI

Partial Module mdlMain

    ''' <summary>
    ''' Last-chance handler for unhandled UI-thread exceptions. The bridge is disposed first,
    ''' followed by a fixed 5 second wait before any dialog appears. The error is logged and the
    ''' application is shut down only when the user answers OK. Any other answer leaves the
    ''' application running.
    ''' </summary>
    Private Sub Application_ThreadException(sender As Object, e As System.Threading.ThreadExceptionEventArgs)
        Dim message As String = String.Empty

        Try
            ' Errors from disposing the bridge are swallowed, so the error dialog below is still
            ' shown if disposal fails.
            If Not L4ToGrpcBridge Is Nothing Then
                L4ToGrpcBridge.Dispose()
                Task.Delay(5000).GetAwaiter().GetResult()
            End If
        Catch ex As Exception

        End Try
        ' Logging, opening the logs folder, stopping discovery and closing the project all depend
        ' on this answer. If the dialog does not return OK, none of them run.
        If clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDesconocido, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False) = DialogResult.OK Then
            Dim Logger As log4net.ILog = log4net.LogManager.GetLogger("AppLogger")
            Logger.Error("[ " + STR_APP_NAME + " v" + Application.ProductVersion + " ] -> " + e.Exception.Message + vbNewLine + e.Exception.StackTrace + vbNewLine)
            ' The path is anchored to the application folder, so the current working directory does not matter.
            Try
                ' Opening the logs folder is best effort. A failure here must not stop the
                ' shutdown calls that follow.
                Process.Start(Path.Combine(Application.StartupPath, "logs\"))
            Catch ex As Exception

            End Try
            'Append any other shutdown code here.  For example, you can:
            'Close data connections and temp files
            'Close any application event and recovery logs
            mdlDiscover.hGui_DeviceDiscoverStop()
            ' The project is closed with False before Application.Exit, so the shutdown continues
            ' even if the project had unsaved state.
            mdlProjectManagement.hGui_CloseProject(False)
            Application.Exit()
        End If

    End Sub

    ''' <summary>
    ''' Each step can cancel the close: an audio upload in progress, Cancel on the event edit mode
    ''' prompt, or a refused project close. When a step cancels, frmMain.cancelClosing is called,
    ''' except for the edit mode Cancel, which only returns.
    ''' </summary>
    Private Sub hGui_ExitApp()

        ' The audio upload prompt is skipped while restarting is True, which the restart paths set
        ' just before their worker starts. That way an exit triggered by the restart is not asked
        ' about again.
        If (restarting = False) AndAlso fbCheckAudioFileTransfersAndCancelAction() Then
            frmMain.cancelClosing()
            Exit Sub
        End If

        ' The default of No means that when edit mode is not active, the Select below still calls
        ' hGui_ExitEventsEditMode(False). Only an explicit Cancel from the prompt leaves this
        ' method early.
        Dim iAnswer As DialogResult = DialogResult.No

        If Not General.Sistema Is Nothing Then
            If Sistema.EventEditActive Then
                iAnswer = clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "")
            End If
            Select Case iAnswer
                Case System.Windows.Forms.DialogResult.Yes
                    mdlEvents.hGui_ExitEventsEditMode(True)
                Case System.Windows.Forms.DialogResult.No
                    mdlEvents.hGui_ExitEventsEditMode(False)
                Case Else
                    Exit Sub
            End Select
            clsNEOcGUI.pHideWaitDialog()
        End If

        ' Teardown order matters here. Discovery is stopped first. Offline mode is switched back
        ' to normal before the timers stop and the model closes. Online masters are cleaned up
        ' before the GUI itself is closed.
        If fbCheckOpenProject() Then
            mdlDiscover.mainStopDiscover()

            ' pSetSystemWorkingMode(False, False, False) is the same call pSys2GUIviews uses for a
            ' non-offline system, with the last flag False.
            If Not Sistema Is Nothing AndAlso Sistema.WorkMode = Sys.WorkingMode.OFFLINE Then 'activamos el modo normal
                pSetSystemWorkingMode(False, False, False)
            End If

            pStopGuiTimers()
            tmrNEOonDate.Stop()
            appModel.fbClose()

            mdlDiscover.pCleanOnlineNeoMasters()
            appGUI.pCloseNEOcGUI()

        Else
            frmMain.cancelClosing()
        End If

    End Sub
    ''' <summary>
    ''' Applying a new language takes a full application restart, and only a Yes answer starts it.
    ''' hGui_RestartApp can still be stopped later by its own checks.
    ''' </summary>
    Private Sub hGui_ChangeLanguage()

        If clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoCambioIdioma, STR_APP_NAME, clsFrmDialog.Image.Information, "") = DialogResult.Yes Then
            'Aquí hay que finalizar de forma dirigida el frm principal. Cerramos Global confirmar si hay un proyecto abierto

            hGui_RestartApp()

        End If

    End Sub

    ''' <summary>
    ''' Works like hGui_ChangeLanguage: a Yes answer leads to a restart, which then runs its own
    ''' upload, edit mode and open project checks.
    ''' </summary>
    Private Sub hGui_ChangeDateFormat()
        If clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoCambioFormatoFecha, STR_APP_NAME, clsFrmDialog.Image.Information, "") = DialogResult.Yes Then
            'Aquí hay que finalizar de forma dirigida el frm principal. Cerramos Global confirmar si hay un proyecto abierto

            hGui_RestartApp()

        End If
    End Sub
    ''' <summary>
    ''' The flag is cleared first, so the audio upload check below always runs for this path. The
    ''' flag is set again only at the moment the restart worker is started.
    ''' </summary>
    Private Sub hGui_RestartApp()
        restarting = False

        If fbCheckAudioFileTransfersAndCancelAction() Then
            frmMain.cancelClosing()
            Exit Sub
        End If

        Dim iAnswer As DialogResult = DialogResult.No
        If Not General.Sistema Is Nothing Then
            If Sistema.EventEditActive Then
                iAnswer = clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "")
            End If
            Select Case iAnswer
                Case System.Windows.Forms.DialogResult.Yes
                    mdlEvents.hGui_ExitEventsEditMode(True)
                Case System.Windows.Forms.DialogResult.No
                    mdlEvents.hGui_ExitEventsEditMode(False)
                Case Else
                    Exit Sub
            End Select
            clsNEOcGUI.pHideWaitDialog()
        End If

        ' An active cloud connection is finished before the project close prompt. It is therefore
        ' ended even if the user then refuses to close the project.
        If cloudConnActive Then
            pFinishECloud()
        End If

        ' The restart runs on a BackgroundWorker instead of being called directly. pRestartApp
        ' waits one second on that thread before calling Application.Restart, which gives this UI
        ' call time to return first.
        If fbCheckOpenProject() Then
            pStopGuiTimers()
            tmrNEOonDate.Stop()

            appModel.fbClose()

            Dim bw As New BackgroundWorker
            ' define the event handlers
            AddHandler bw.DoWork, AddressOf pRestartApp
            restarting = True
            bw.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Restart started from the main menu. If the cloud connection was active before it was
    ''' finished, the method does not restart directly. It closes the project, disables the cloud,
    ''' and may reopen the cloud login form and the welcome form in place. It restarts only when no
    ''' session can be ensured or no connection results from the cloud form.
    ''' </summary>
    Friend Sub hGui_RestartFromMainMenu()
        restarting = False

        If fbCheckAudioFileTransfersAndCancelAction() Then
            frmMain.cancelClosing()
            Exit Sub
        End If

        Dim DiscoverModeWasOn As Boolean

        Dim iAnswer As DialogResult = DialogResult.No
        If Not General.Sistema Is Nothing Then
            If Sistema.EventEditActive Then
                iAnswer = clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "")
            End If
            Select Case iAnswer
                Case System.Windows.Forms.DialogResult.Yes
                    mdlEvents.hGui_ExitEventsEditMode(True)
                Case System.Windows.Forms.DialogResult.No
                    mdlEvents.hGui_ExitEventsEditMode(False)
                Case Else
                    Exit Sub
            End Select
            clsNEOcGUI.pHideWaitDialog()
        End If

        ' The cloud state is captured before pFinishECloud runs, because that call may change
        ' cloudConnActive, and the branch below needs the value from before it.
        DiscoverModeWasOn = cloudConnActive

        If cloudConnActive Then
            pFinishECloud()
        End If

        If fbCheckOpenProject() Then
            pStopGuiTimers()
            tmrNEOonDate.Stop()

            appModel.fbClose()

            ' Cloud case: the main form is reset to show the cloud mode label, an empty project
            ' name and a closed project before any session check runs.
            If DiscoverModeWasOn Then
                pDisableECloud()
                frmMain.lblConnectionInfo.Text = My.Resources.StringResources.eCloudModoECloud
                frmMain.ttMainForm.SetToolTip(frmMain.lblConnectionInfo, frmMain.lblConnectionInfo.Text)

                appGUI.ShowProjectNameOnTop(String.Empty)

                appGUI.SetClosedProject()

                ' When the session check fails, the user is logged out and the application
                ' restarts through the same worker path used elsewhere.
                If fbEnsureFirebaseSessionForECloud() = False Then

                    FirebaseLogout()

                    Dim bw As New BackgroundWorker
                    ' define the event handlers
                    AddHandler bw.DoWork, AddressOf pRestartApp
                    restarting = True
                    bw.RunWorkerAsync()
                    Exit Sub
                Else
                    ' Any previous cloud form is disposed first. A new one is shown, and the
                    ' reference is cleared once pShowWindow returns.
                    If Not frmECloud Is Nothing Then
                        frmECloud.Dispose()
                        frmECloud = Nothing
                    End If

                    frmECloud = New clsFormECloud
                    frmECloud.pShowWindow()
                    frmECloud = Nothing

                    ' cloudConnActive is read again after the cloud form closes. If no connection
                    ' was made there, the user is logged out and the application restarts.
                    If Not cloudConnActive Then


                        FirebaseLogout()

                        Dim bw As New BackgroundWorker
                        ' define the event handlers
                        AddHandler bw.DoWork, AddressOf pRestartApp
                        restarting = True
                        bw.RunWorkerAsync()
                        Exit Sub
                    Else
                        ' A connection was made, so the UI is refreshed for the chosen core and a
                        ' fresh welcome form replaces any earlier one. No restart happens in this
                        ' branch.
                        pRefreshMainFormUiAfterECloudCoreSelection()

                        If Not frmWelcome Is Nothing Then
                            frmWelcome.Dispose()
                            frmWelcome = Nothing
                        End If

                        frmWelcome = New clsFormWelcome
                        frmWelcome.pShowWindow()
                    End If
                    Exit Sub

                End If
            Else
                ' The cloud was not active before the restart, so the application simply restarts.
                Dim bw As New BackgroundWorker
                ' define the event handlers
                AddHandler bw.DoWork, AddressOf pRestartApp
                restarting = True
                bw.RunWorkerAsync()

            End If

        End If

    End Sub

    ''' <summary>
    ''' DoWork handler for the restart workers, running on a background thread. The one second sleep
    ''' comes before Application.Restart so that the calling UI method has returned before the
    ''' restart begins.
    ''' </summary>
    Friend Sub pRestartApp(sender As Object, e As DoWorkEventArgs)

        Thread.Sleep(1000)
        Application.Restart()

    End Sub

    Private Sub hGui_TreeItemSelected(type As String, key As String)
        frmMain.ShowItemFilters(type, key, False)
    End Sub

    ''' <summary>
    ''' Supplies the gain range through the ByRef arguments: -100..10 for inputs and audio sources,
    ''' -100..0 for outputs, -100..100 for matrix and zone, and 0..0 for messages. For any other
    ''' item type both values are left as the caller passed them.
    ''' </summary>
    Private Sub hGui_RequestMinMaxGain(itemType As clsFormZoneList.ItemTypeToShow, ByRef minGain As Integer, ByRef maxGain As Integer)

        Select Case itemType
            Case clsFormZoneList.ItemTypeToShow.ChIn
                minGain = -100
                maxGain = 10
            Case clsFormZoneList.ItemTypeToShow.ChOut
                minGain = -100
                maxGain = 0
            Case clsFormZoneList.ItemTypeToShow.AudioSource
                minGain = -100
                maxGain = 10
            Case clsFormZoneList.ItemTypeToShow.Matrix
                minGain = -100
                maxGain = 100
            Case clsFormZoneList.ItemTypeToShow.Zone
                minGain = -100
                maxGain = 100
            Case clsFormZoneList.ItemTypeToShow.Message
                minGain = 0
                maxGain = 0
        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the equipment and PA/VA views from the project system. A refresh is skipped when
    ''' the system is updating, and it stops partway through if a main controller is updating
    ''' firmware. Any exception is only written to debug output, so the views may be left partly
    ''' refreshed.
    ''' </summary>
    Public Sub pSys2GUIviews()
        Try
            Dim Sistema As Sys = appModel.foGetProjectSystem()
            Dim cEquipNEO As NEO = Nothing
            Dim strInfoBackup As String = String.Empty
            Dim bEsBackup As Boolean = False

            If Sistema Is Nothing Then Exit Sub
            If Sistema.SysStatus.SysUpdating Then Exit Sub

            ' Holds the keys currently shown in the view. Every device handled in the loop removes
            ' its key, so only keys for devices not handled remain for the pruning pass below.
            Dim equipKeysInView As Microsoft.VisualBasic.Collection = appGUI.fcEquipmentKeysInView  'Almacena las llaves de los equipos que están en la vista

            If Sistema.WorkMode = Sys.WorkingMode.OFFLINE Then
                pSetSystemWorkingMode(True, False, True)
            Else
                pSetSystemWorkingMode(False, False, True)
            End If

            ' Each device type has its own display prefix. Controllers are always "001 ".
            ' Extensions use FlexnetId padded to three digits, so 7 becomes "007 ". Microphones
            ' use their address as a byte padded to two digits, so 5 becomes "05 ". Types not
            ' listed here are not added and their keys are not removed.
            For Each cEquipo As IEquipment In Sistema.Equipment
                Select Case cEquipo.Type
                    Case Is = "neomaster"
                        cEquipNEO = cEquipo
                        ' Leaving here skips the pruning, the backup state and the controller
                        ' button updates below, so the whole view stays as it was during a
                        ' firmware update.
                        If cEquipNEO.DLLReference.Updating Then Exit Sub  ''evitar repintar pantalla si hay proceso de firmware update
                        appGUI.pEquipment_AddController("001 " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model), cEquipo.Key, cEquipo.Type, False)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If
                    Case Is = "neomasterplus"
                        ' A backup controller gets the backup suffix and is not stored in
                        ' cEquipNEO. Only a principal controller enables the go-controller button
                        ' at the end.
                        bEsBackup = CType(cEquipo, NEO).IsBackup
                        If bEsBackup Then
                            Dim backupNeo As NEO = CType(cEquipo, NEO)
                            strInfoBackup = " " + My.Resources.StringResources.EquipoControladorBackup
                        Else
                            cEquipNEO = cEquipo
                            If cEquipNEO.DLLReference.Updating Then Exit Sub  ''evitar repintar pantalla si hay proceso de firmware update
                            strInfoBackup = " " + My.Resources.StringResources.EquipoControladorPrincipal
                        End If
                        appGUI.pEquipment_AddController("001 " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model) + strInfoBackup, cEquipo.Key, cEquipo.Type, bEsBackup)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If
                    Case Is = "neoextension"
                        appGUI.pEquipment_AddExtension(CType(cEquipo, NEOExtension).FlexnetId.ToString("000") + " " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model), cEquipo.Key, cEquipo.Type)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If
                    Case Is = "neoextensionplus"
                        appGUI.pEquipment_AddExtension(CType(cEquipo, NEOExtension).FlexnetId.ToString("000") + " " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model), cEquipo.Key, cEquipo.Type)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If
                    Case Is = "mpsmic"
                        Dim strPAMicEqName As String = CByte(CType(cEquipo, MPS).Address).ToString("00") + " " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model)
                        appGUI.pEquipment_AddPAMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        appGUI.pPAVA_AddPAMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If
                    Case Is = "mpsmicplus"
                        Dim strPAMicEqName As String = CByte(CType(cEquipo, MPSplus).Address).ToString("00") + " " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model)
                        appGUI.pEquipment_AddPAMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        appGUI.pPAVA_AddPAMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If
                    Case Is = "vapmic"
                        Dim strPAMicEqName As String = CByte(CType(cEquipo, FPMic).Address).ToString("00") + " " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model)
                        appGUI.pEquipment_AddEMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        appGUI.pPAVA_AddVAMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If

                    Case Is = "vapdemic"
                        Dim strPAMicEqName As String = CByte(CType(cEquipo, VAP1DE).Address).ToString("00") + " " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model)
                        appGUI.pEquipment_AddEMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        appGUI.pPAVA_AddVAMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If
                    Case Is = "nexoacsi"
                        Dim strPAMicEqName As String = CByte(CType(cEquipo, NEXO_ZALROVIO).Address).ToString("00") + " " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model)
                        appGUI.pEquipment_AddEMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        appGUI.pPAVA_AddVAMic(strPAMicEqName, cEquipo.Key, cEquipo.Type)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If
                    Case Is = "pazc"
                        appGUI.pEquipment_AddPAZCtrl(CType(cEquipo, VCC).Address + " " + fsGetScreenModelNamesFromInnerModelNames(cEquipo.Model), cEquipo.Key, cEquipo.Type)
                        If equipKeysInView.Contains(cEquipo.Key) Then
                            equipKeysInView.Remove(cEquipo.Key)
                        End If
                End Select
            Next

            ' Keys still left belong to devices the loop did not handle. They are removed from
            ' both views only when the system no longer has equipment with that key.
            For Each strEquipKey As String In equipKeysInView
                If Sistema.getEquipment(strEquipKey) Is Nothing Then
                    appGUI.pEquipment_RemoveItem(strEquipKey)
                    appGUI.pPAVA_RemoveItem(strEquipKey)
                End If
            Next

            If Sistema Is Nothing Then
                frmMain.pShowBackupState(False)
            Else
                frmMain.pShowBackupState(Sistema.MasterBackupEnabled)
            End If
            frmMain.pUpdateProjectBackupFileMenuOptions()
            If Not cEquipNEO Is Nothing Then
                frmMain.pEnableBtnGoController(True)

            Else
                frmMain.pEnableBtnGoController(False)
            End If
        Catch ex As Exception
            Debug.Print("clase mdlMain - método: pSys2GUIviews - Error al actualizar la interfaz. Posible no asginación de modelo al EIA-232 ")
        End Try

    End Sub

    ''' <summary>
    ''' Prepares text for the controller by keeping only characters in U+0020..U+007F. A null input
    ''' gives an empty string, and an empty input is returned as is. The text first goes through the
    ''' ISO-8859-8 code page and back, so characters that page cannot hold come back as the
    ''' encoding's fallback output before the range filter runs. For example, "A\tB" becomes "AB",
    ''' because a tab is below U+0020.
    ''' </summary>
    Public Function fsValidateStringForNEO(inString As String) As String

        Dim effString As String = String.Empty

        If inString Is Nothing Then Return effString

        If inString = String.Empty Then Return inString

        Dim sb As New System.Text.StringBuilder()
        Dim originBytes() As Byte = System.Text.Encoding.GetEncoding("ISO-8859-8").GetBytes(inString)

        effString = System.Text.Encoding.GetEncoding("ISO-8859-8").GetString(originBytes)

        effString = System.Text.RegularExpressions.Regex.Replace(effString, "[^\u0020-\u007F]", String.Empty)

        sb.Clear()
        originBytes = Nothing

        Return effString

    End Function

    ''' <summary>
    ''' Example: with showLongStr False, the result is the short name, then " v", then the product
    ''' version.
    ''' </summary>
    Public Function fsGetAppNameAndVersion(Optional showLongStr As Boolean = True) As String

        Dim appName As String = String.Empty

        If showLongStr Then
            appName = STR_APP_NAME + " v" + Application.ProductVersion
        Else
            appName = STR_APP_NAME_SHORT + " v" + Application.ProductVersion
        End If

        Return appName

    End Function

    ''' <summary>
    ''' Returns True only when an audio upload is running and the user answers No. Callers treat
    ''' True as the signal to cancel their close or restart. With no system, or no upload running,
    ''' it returns False without showing a dialog.
    ''' </summary>
    Public Function fbCheckAudioFileTransfersAndCancelAction()
        Dim fnAudioTransfStopped As Boolean = False

        If Not General.Sistema Is Nothing Then
            If General.Sistema.SysStatus.SysAudioUpload Then
                If foShowYesNoDialog(My.Resources.StringResources.AvisoEnvioFicherosAudioEnCurso, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.No Then
                    fnAudioTransfStopped = True
                End If
            End If
        End If

        Return fnAudioTransfStopped
    End Function

    ''' <summary>
    ''' Directory.CreateDirectory also creates any missing parent folders and does nothing for
    ''' folders that already exist, so this can run on every start.
    ''' </summary>
    Private Sub pCreateDefaultFolders()

        Directory.CreateDirectory(DEFAULT_TEMP_FILES_FULLPATH)
        Directory.CreateDirectory(DEFAULT_PROJECT_FILES_FULLPATH)
        Directory.CreateDirectory(DEFAULT_EQ_FILES_FULLPATH)
        Directory.CreateDirectory(DEFAULT_AUDIO_MSG_FULLPATH)
        Directory.CreateDirectory(DEFAULT_EVENT_CFG_FULLPATH)
        Directory.CreateDirectory(DEFAULT_LOG_FILES_FULLPATH)

    End Sub

    ''' <summary>
    ''' Encrypts the appSettings section of the executable's config file with the Windows DPAPI
    ''' provider, and only while the section is still unprotected. ForceSave together with
    ''' ConfigurationSaveMode.Full makes sure the protected section is written. Any error is
    ''' swallowed, which leaves the file unchanged.
    ''' </summary>
    Private Sub appConfigInit()
        Try

            Dim configFile As Configuration
            Dim appSettings As Object

            configFile = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            appSettings = CType(configFile.GetSection("appSettings"), AppSettingsSection)

            If Not appSettings.SectionInformation.IsProtected Then
                appSettings.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                appSettings.SectionInformation.ForceSave = True
                configFile.Save(ConfigurationSaveMode.Full)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Blocks the calling thread for one millisecond.
    ''' </summary>
    Friend Sub Sleep()
        Thread.Sleep(1)
    End Sub
    Friend Sub SleepOneSec()
        Thread.Sleep(1000)
    End Sub

    ''' <summary>
    ''' Returns a Collection holding a single API_RESULT under the key "state". The checks go in
    ''' order: a system exists, a principal controller is installed, it has a DLL reference, the
    ''' connection is usable, and the system is not updating. The first check that fails decides the
    ''' result. In OFFLINE mode the connection counts as usable only if the principal or backup
    ''' controller is online. For any result other than OK, the event, preset, zone and log lists in
    ''' the GUI are cleared.
    ''' </summary>
    Friend Function fcCheckNeoMasterAvailable() As Collection
        Dim state As New Collection

        'comprobamos que existe un neomaster operativo, para poder hacer el acceso y configuración de equipos asociados
        If Not General.Sistema Is Nothing Then
            Dim CtrlNEO As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.PRINCIPAL)
            If Not CtrlNEO Is Nothing Then
                If Not CtrlNEO.DLLReference Is Nothing Then
                    If Sistema.WorkMode = Sys.WorkingMode.NORMAL OrElse (Sistema.WorkMode = Sys.WorkingMode.OFFLINE AndAlso (Sistema.SysStatus.SysCtrlOnline OrElse Sistema.SysStatus.SysCtrlBackupOnline)) Then 'equipo con referencia abierta y conectado, comprobamos que no esté en proceso de actualización (bloqueado)
                        If Sistema.SysStatus.SysUpdating Then
                            state.Add(API_RESULT.SYSTEM_CONTROLLER_UPDATING, "state")
                        Else
                            state.Add(API_RESULT.OK, "state")
                        End If
                    Else
                        state.Add(API_RESULT.NO_SYSTEM_CONTROLLER_CONNECTION, "state")
                    End If
                Else
                    state.Add(API_RESULT.NO_SYSTEM_CONTROLLER_CONNECTION, "state")
                End If
            Else
                state.Add(API_RESULT.NO_SYSTEM_CONTROLLER_INSTALLED, "state")
            End If
        Else
            state.Add(API_RESULT.NO_SYSTEM_CREATED, "state")
        End If

        If state("state") <> API_RESULT.OK Then
            appGUI.pClearEventManagerLists()
            appGUI.pClearPresetList()
            appGUI.pClearZoneList()
            appGUI.pClearLogList()
        End If

        Return state
    End Function

    ''' <summary>
    ''' Turns text such as "AB:C" into bytes, with any of " ,;.:-" acting as separators. A group
    ''' with an odd number of digits gets a leading zero, so "AB:C" gives 0xAB, 0x0C. Null input or
    ''' invalid characters return Nothing. Empty input, or input made only of separators, also
    ''' returns Nothing.
    ''' </summary>
    Friend Function ConvertHexCodes2Bytes(ByVal txt As String) As Byte()

        ' conversión via Biyectiva de códigos hexadecimales a bytes

        Const NOTHEX As String = " ,;.:-"
        ' A character's position in this string is its nibble value. For example, 'B' is at
        ' position 11 and 'C' at position 12.
        Const HEXCODES As String = "0123456789ABCDEF"
        Const QUARTET_MAX As Integer = 16

        Dim bt() As Byte = Nothing

        ' check params
        ' ------------
        If txt Is Nothing Then Return Nothing ' empty code, nothing more
        If Not CheckTextIsValidHexCodes(txt) Then Return Nothing ' not a pure hex text
        ' Converting to upper case matters because HEXCODES holds only upper-case letters, and
        ' lower-case digits would otherwise not be found.
        txt = txt.ToUpper() ' We only conv a pure hexasequence

        ' convert
        ' -------
        Dim started As Boolean = False
        Dim dpos As UShort
        Dim st As String = ""

        ' Each pass handles the text up to the next separator, or the whole text if there is none.
        ' The digits are appended to st and the consumed part is cut off, and txt becomes Nothing
        ' when nothing is left.
        Do Until txt Is Nothing
            ' searchs for separators
            If txt.IndexOfAny(NOTHEX) >= 0 Then
                dpos = CType(txt.IndexOfAny(NOTHEX), UShort)
            Else
                dpos = CType(txt.Length, UShort)
            End If

            ' A leading separator is dropped one character at a time. An empty remainder, for
            ' example after a trailing separator, ends the loop.
            If dpos = 0 Then
                ' separator detected, skip.
                If txt.Length = 0 Then
                    txt = Nothing
                Else
                    txt = txt.Substring(1)
                End If
            ElseIf dpos Mod 2 > 0 Then
                ' add left char for preserve a hexal semantic (two chars/byte)
                txt = "0" + txt
            Else
                ' catch a hexal sequence
                st &= txt.Substring(0, dpos)
                If dpos = txt.Length Then
                    txt = Nothing
                Else
                    txt = txt.Substring(dpos + 1)
                End If
            End If
        Loop

        ' convert to byte array
        If Not String.IsNullOrEmpty(st) Then
            ' Every group added to st has an even length, so st.Length / 2 bytes are allocated.
            ' "0ABC" gives two bytes.
            bt = New Byte(st.Length / 2 - 1) {}
            ' convert
            Dim c As UShort
            For shift As UShort = 0 To st.Length - 1 Step 2
                c = CType(shift / 2, UShort)
                ' The high nibble is multiplied by 16 and the low nibble is added: "BC" gives 11 *
                ' 16 + 12 = 188.
                bt(c) = QUARTET_MAX * HEXCODES.IndexOf(st.Chars(shift))
                bt(c) += HEXCODES.IndexOf(st.Chars(shift + 1))
            Next
        End If

        Return bt

    End Function

    ''' <summary>
    ''' Returns True when every character is a hex digit in either case or one of the separators "
    ''' ,;.:-". Null or empty text also returns True, because no character can fail the check.
    ''' </summary>
    Friend Function CheckTextIsValidHexCodes(ByVal txt As String) As Boolean

        Const HEXCODES As String = " ,;.:-0123456789abcdefABCDEF"

        Dim bOk As Boolean = False

        ' validates
        If Not txt Is Nothing Then
            For Each ch In txt
                ' bOk is set on any character not found in HEXCODES, and the function returns its
                ' negation.
                If HEXCODES.IndexOf(ch) < 0 Then bOk = True ' strange char detected, invalid hex
            Next
        End If

        Return Not bOk

    End Function

End Module

' Drives the project lifecycle from the GUI. It creates, opens, closes, saves and saves-as project
' files through appModel, and uploads, downloads or deletes a project backup file on a controller
' through its DLLReference. New, open, close and save each first handle event edit mode and the
' unsaved-changes prompt, which appears only for the Instalador, Administrador and Fabricante
' profiles. A save on an online system switches it offline around the write and back online
' afterwards, and warns when the controller is not on date. After a file loads, the pFix routines
' repair the offline configuration, and then the main, backup and extension controllers are
' connected. State is shared through General.Sistema, appModel, the transfer status fields and the
' GUI timers.
Option Explicit On

Imports MELDAREL
Imports NEOc.clsNEOcGUI

Module mdlProjectManagement


#Region "CONSTANTES"

	' Default application directories hardcorded.
	Public DEFAULT_APP_FILES_SUBDIR = APP_COMMON_DOC_FOLDER
	''' <summary>
	''' Each subdirectory is built by plain concatenation onto APP_COMMON_DOC_FOLDER, so no
	''' separator is inserted between the two parts.
	''' </summary>
	Public DEFAULT_PROJECT_SUBDIR = APP_COMMON_DOC_FOLDER & "Projects"
	Public DEFAULT_EQ_SUBDIR = APP_COMMON_DOC_FOLDER & "Eq"
	Public DEFAULT_AUDIO_MSG_SUBDIR = APP_COMMON_DOC_FOLDER & "AudioMsg"
	Public DEFAULT_TEMP_FILES_SUBDIR = APP_COMMON_DOC_FOLDER & "Temp"
	Public DEFAULT_LOG_FILES_SUBDIR = APP_COMMON_DOC_FOLDER & "Logs"
	''' <summary>
	''' DEFAULT_APP_LOGS_SUBDIR is the only subdirectory without the APP_COMMON_DOC_FOLDER prefix.
	''' It is only used as one Path.Combine part in the error-log paths below.
	''' </summary>
	Public DEFAULT_APP_LOGS_SUBDIR = "AppLogs"
    Public DEFAULT_EVENT_CFG_SUBDIR = APP_COMMON_DOC_FOLDER & "EventCfg"

    ' Default application file extensions hardcorded.
    Public EXTENSION_FILE_PROJECT = APP_COMMON_FILE_EXTENSION
	Public EXTENSION_FILE_LOG = APP_COMMON_FILE_EXTENSION & "log"
    Public EXTENSION_FILE_EQ = "eq"
    Public EXTENSION_FILE_WAV = "wav"
    Public EXTENSION_FILE_MP3 = "mp3"
	Public EXTENSION_FILE_BINARY = "bin"

    Public EXTENSION_FILE_PRESET = "pre"
    Public DEFAULT_PRESET_FILE_PREFIX = "preset_"
    Public EXTENSION_FILE_PREFERENCES = "prefs"

    ' Default application files hardcorded.
    Public DEFAULT_APP_ERROR_LOG_FILE_NAME As String = APP_COMMON_DOC_FOLDER & "Error.log"

	''' <summary>
	''' Unlike the extensions above, DEFAULT_PRINT_FILE_EXTENSION already includes its dot.
	''' </summary>
	Public DEFAULT_PRINT_FILE_NAME As String = "ProjectReport"
	Public DEFAULT_PRINT_FILE_EXTENSION As String = ".pdf"

	''' <summary>
	''' Each full path joins the user's Documents folder, DEFAULT_APP_FILES_SUBDIR and, where
	''' present, one more subdirectory. Path.Combine inserts separators between the parts and drops
	''' every earlier part when a later one is rooted.
	''' </summary>
	Public DEFAULT_APP_FILES_FULLPATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, DEFAULT_APP_FILES_SUBDIR)
	Public DEFAULT_PROJECT_FILES_FULLPATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, DEFAULT_APP_FILES_SUBDIR, DEFAULT_PROJECT_SUBDIR)
	Public DEFAULT_EQ_FILES_FULLPATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, DEFAULT_APP_FILES_SUBDIR, DEFAULT_EQ_SUBDIR)
	Public DEFAULT_AUDIO_MSG_FULLPATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, DEFAULT_APP_FILES_SUBDIR, DEFAULT_AUDIO_MSG_SUBDIR)
	Public DEFAULT_TEMP_FILES_FULLPATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, DEFAULT_APP_FILES_SUBDIR, DEFAULT_TEMP_FILES_SUBDIR)
	Public DEFAULT_LOG_FILES_FULLPATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, DEFAULT_APP_FILES_SUBDIR, DEFAULT_LOG_FILES_SUBDIR)
	''' <summary>
	''' The last part is DEFAULT_APP_ERROR_LOG_FILE_NAME, which itself starts with
	''' APP_COMMON_DOC_FOLDER, so that prefix becomes part of the file component under the logs
	''' folder.
	''' </summary>
	Public DEFAULT_APP_ERROR_LOG_FILE_FULLPATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, DEFAULT_APP_FILES_SUBDIR, DEFAULT_APP_LOGS_SUBDIR,
													DEFAULT_APP_ERROR_LOG_FILE_NAME)
	Public DEFAULT_APP_LOG_FOLDER_FULLPATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, DEFAULT_APP_FILES_SUBDIR, DEFAULT_APP_LOGS_SUBDIR)

    Public DEFAULT_EVENT_CFG_FULLPATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, DEFAULT_APP_FILES_SUBDIR, DEFAULT_EVENT_CFG_SUBDIR)

#End Region

#Region "VARIABLES MIEMBRO"

    ''' <summary>
    ''' The same name is used for the local copy in the temp folder and for the file on the
    ''' controller's storage. Upload, download and remove all address the backup by this name alone.
    ''' </summary>
    Private DEFAULT_PROJECT_FILE_BACKUP = "prjcfg.bkp"

#End Region

#Region "FUNCIONES"

#Region "PROJECT MANAGEMENT. GUI UTILITIES"

    ''' <summary>
    ''' Stops discovery, the online-device timer and the preset and event background work before
    ''' fbClose, so nothing touches the model while it closes. Unlike pGuiCloseProjectAux, it leaves
    ''' tmrNEOonDate and the GUI timers running, shows no sync dialog and removes no cloud links.
    ''' </summary>
    Private Sub pSetProjectClosed()

        'stop other processes
        mainStopDiscover()
        tmrCheckOnlineDevices.Stop()
        hGui_PresetsStopPresetListRefresh()
        hGui_EventsStopEventManagement()

		'cleanup earlier stuff
		appModel.fbClose()
		appGUI.ShowProjectNameOnTop(String.Empty)
		appGUI.SetClosedProject()

    End Sub
    ''' <summary>
    ''' Returns True when the caller may discard the current project. That happens when no project
    ''' is open, nothing changed, the profile is not one of the three listed, or the user answers
    ''' No. Yes returns the result of saving, and Cancel returns False.
    ''' </summary>
    Friend Function fbCheckOpenProject() As Boolean

        Dim bResult As Boolean = True

		If appModel.fbIsProjectOpen AndAlso (appModel.fbCheckSystemChanged And
		(
			currentProfile.fsGetProfileName = My.Resources.StringResources.Instalador Or
			currentProfile.fsGetProfileName = My.Resources.StringResources.Administrador Or
			currentProfile.fsGetProfileName = My.Resources.StringResources.Fabricante
		)) Then

			' The message is two resource halves placed around the project name.
			Select Case foShowYesNoCancelDialog(My.Resources.StringResources.ProyectoCambiosSinGuardar1 & " " & appModel.fsGetProjectName & My.Resources.StringResources.ProyectoCambiosSinGuardar2, STR_APP_NAME, clsFrmDialog.Image.Information, "")
				Case System.Windows.Forms.DialogResult.Yes
					'save and close
					bResult = fGuiSaveProject()
				Case System.Windows.Forms.DialogResult.No
					'close
				Case System.Windows.Forms.DialogResult.Cancel
					bResult = False
			End Select

		End If

		Return bResult

	End Function

    ''' <summary>
    ''' Steps run in a fixed order: refuse during audio transfers, settle event edit mode, offer to
    ''' save, close the old project, create the new one, then reset the GUI and start the timers.
    ''' </summary>
    Friend Sub hGui_NewProject()

		' fbCheckAudioFileTransfersAndCancelAction returns True when the action must be abandoned.
		If fbCheckAudioFileTransfersAndCancelAction() Then Return

		If (General.Sistema IsNot Nothing) Then
			Dim result As DialogResult
			' When edit mode is not active the result defaults to No, so
			' hGui_ExitEventsEditMode(False) still runs and edit mode is always left before
			' continuing. Only a Cancel aborts.
			If General.Sistema.EventEditActive Then result = foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "") Else result = DialogResult.No
			Select Case result
				Case DialogResult.Yes
					hGui_ExitEventsEditMode(True)
				Case DialogResult.No
					hGui_ExitEventsEditMode(False)
				Case Else
					Return
			End Select
            ' Closes any wait dialog before the save prompt and sync dialog that follow.
            pHideWaitDialog()
        End If

        If fbCheckOpenProject() = False Then Return

        ' The old project is closed with pGuiCloseProjectAux, which asks nothing, because
        ' fbCheckOpenProject has already handled unsaved changes.
        If appModel.fbIsProjectOpen Then pGuiCloseProjectAux()

		pShowSyncDialog(My.Resources.StringResources.CreandoProyecto, STR_APP_NAME)
		' The sync dialog stays up for the Sleep thread's lifetime. The loop pumps messages with
		' DoEvents so the dialog paints, which also lets other UI events run re-entrantly during
		' the wait.
		Dim wait As System.Threading.Thread = New System.Threading.Thread(AddressOf Sleep)
		wait.Start()

		Do While wait.IsAlive
			System.Windows.Forms.Application.DoEvents()
		Loop

		wait = Nothing

		' General.Sistema is used right after this call, so fbNew must leave a system object in
		' place.
		appModel.fbNew()

        pHideSyncDialog()

		' The subscription is added per system object, so every new or opened system gets its own
		' handler.
		AddHandler General.Sistema.evSystemOnDate, AddressOf pSystemOnDate

		General.Sistema.AppVer = Application.ProductVersion & ".0"

		'GUI
		appGUI.SetOpenProject()
        ' A new project always starts unlinked. Equipment and PAVA views are cleared, the pending
        ' upload list is emptied, and the device-polling timers start before the discover window
        ' opens.
        frmMain.pSetSystemLinked(False)
        appGUI.ShowProjectNameOnTop(appModel.fsGetProjectName())
        appGUI.pEquipment_ClearView()
		appGUI.pPAVA_ClearView()
        If frmUploadAudioFiles IsNot Nothing Then frmUploadAudioFiles.pClearList()
        tmrCheckOnlineDevices.Start()
        tmrNEOonDate.Start()
        raiseShowDiscoverWindow()

    End Sub
    Friend Sub hGui_OpenRecentProject(prj As String)

        hGui_OpenProject(prj)

    End Sub
	''' <summary>
	''' With prj set, the dialog is skipped and that path is opened. Recent-project entries arrive
	''' this way.
	''' </summary>
	Friend Sub hGui_OpenProject(Optional prj As String = Nothing)

		If fbCheckAudioFileTransfersAndCancelAction() Then Return

		If (General.Sistema IsNot Nothing) Then
			Dim result As DialogResult
			If General.Sistema.EventEditActive Then result = foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "") Else result = DialogResult.No
			Select Case result
				Case DialogResult.Yes
					hGui_ExitEventsEditMode(True)
				Case DialogResult.No
					hGui_ExitEventsEditMode(False)
				Case Else
					Return
			End Select
            pHideWaitDialog()
        End If

        Dim retCode As Integer
		'Project check equipment error
		Dim neoInconsistency As Boolean = False

		' The unsaved-changes check runs before the file is chosen, so a save can happen even if
		' the user then cancels the open dialog.
		If fbCheckOpenProject() = False Then Return

		If prj Is Nothing Then
			'abrimos dialogo para indicar proyecto a abrir
			System.IO.Directory.CreateDirectory(DEFAULT_PROJECT_FILES_FULLPATH)
			' The filter has two entries, the project extension and all files, in the
			' "label|pattern" pairs OpenFileDialog expects.
			dlgOpenFile.Filter = My.Resources.StringResources.ArchivosDeProyecto & " " & STR_APP_NAME & "|*." & APP_COMMON_FILE_EXTENSION & "|" & My.Resources.StringResources.TodosLosArchivos & "|*.*"
			dlgOpenFile.InitialDirectory = DEFAULT_PROJECT_FILES_FULLPATH
			dlgOpenFile.FileName = String.Empty
			If dlgOpenFile.ShowDialog(frmMain) <> Windows.Forms.DialogResult.OK Then Return
		Else
			' dlgOpenFile.FileName carries the path in both branches, because fbOpen reads it from
			' there.
			dlgOpenFile.FileName = prj
		End If

		' The welcome window closes only once a file has been chosen.
		clsNEOcGUI.frmWelcome.pWindowClose()

		'si hay proyecto cerramos uno antes
		If appModel.fbIsProjectOpen Then pGuiCloseProjectAux()

        pShowSyncDialog(My.Resources.StringResources.AbriendoProyecto, STR_APP_NAME)
        Dim wait As System.Threading.Thread = New System.Threading.Thread(AddressOf Sleep)
		wait.Start()
        Do While wait.IsAlive
            System.Windows.Forms.Application.DoEvents()
        Loop
		wait = Nothing

        ' The return code decides everything below. 0 is a successful load, 1, 2, 4 and 5 each
        ' show a message, and 6 is handled first. Any other code shows nothing and leaves the
        ' project unopened in the GUI.
        retCode = appModel.fbOpen(dlgOpenFile.FileName)
        pHideSyncDialog()

		' Code 6 is an ZALROVIO configuration flagged as incompatible. Yes converts it to ZALROVIO2 and
		' continues as a normal open. No drops the loaded system entirely. Without a master
		' controller the code counts as success.
		If retCode = 6 Then

			' Only the main controller is examined for code 6.
			Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

			If neo IsNot Nothing Then

				If foShowYesNoDialog(My.Resources.StringResources.Advertencia.ToUpper & ControlChars.NewLine & My.Resources.StringResources.AvisoConfigACSInoCompatibleConV240, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = System.Windows.Forms.DialogResult.Yes Then

					' After conversion, every equipment item flagged IsZALROVIO is removed. Their
					' keys are collected first so that the Equipment collection is not modified
					' while it is being enumerated.
					neo.DLLReference.pConvertACSItoZALROVIO2()

					Dim applyZALROVIO2 As New List(Of String)

					For Each item As IEquipment In General.Sistema.Equipment
						If item.IsZALROVIO Then
							applyZALROVIO2.Add(item.Key)
						End If
					Next

					For Each item As String In applyZALROVIO2
						hGui_RemoveEquipment(item, True, True)
					Next

					applyZALROVIO2.Clear()
					applyZALROVIO2 = Nothing
					' Resetting the code to 0 sends the conversion case through the normal
					' successful-open path below.
					retCode = 0

				Else
					' Declining closes the model and disposes the system. neoInconsistency then
					' skips all connection and GUI setup, so no project is shown as open.
					appModel.fbClose()
					General.Sistema.Dispose()
					General.Sistema = Nothing
					neoInconsistency = True
				End If

			Else
				retCode = 0
			End If

		End If

		If Not neoInconsistency Then

			If retCode = 0 Then

				' Runs before any controller is connected, so the repaired configuration is in
				' place when the connections start.
				pFixProjectInconsistencies()

				'discover NEO
				AddHandler General.Sistema.evSystemOnDate, AddressOf pSystemOnDate

				Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
				If neo IsNot Nothing Then


					' The master gets the app language, the time auto-update setting and the
					' default offline values before connecting.
					neo.DLLReference.pSetLanguage(Language)
					neo.DLLReference.foSetTimeAutoUpdateEnable(TimeAutoUpdate)
					neo.DLLReference.pSetDefaultOfflineValues(False, False, True, 140)

					' In cloud mode each controller gets a relay UDP stream keyed by its IP and
					' port 60000. localPort receives it, and an existing stream is reused.
					' The driver then connects to that port on loopback instead of the device IP.
					If cloudConnActive Then
						Dim localPort As Integer = -1
						If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(neo.IP, 60000, localPort) Then
							L4ToGrpcBridge.AddUdpDataStream(neo.IP, 60000, localPort)
						End If
						neo.ECloudEnabled = True
						neo.ECloudPort = localPort
						neo.ECloudAddress = "127.0.0.1"
						neo.DLLReference.foConnect("127.0.0.1", localPort, False, fsGetAppNameAndVersion(False))
					Else
						'connect neo
						neo.DLLReference.foConnect(neo.IP, 60000, False, fsGetAppNameAndVersion(False))
					End If

					' SysCtrlDefined records that a master exists. Attached mirrors neo.Linked
					' right after foConnect, and Linked follows WorkMode being Online, not the
					' connection result.
					General.Sistema.SysStatus.SysCtrlDefined = True
					If neo.Linked Then General.Sistema.SysStatus.SysCtrlAttached = True Else General.Sistema.SysStatus.SysCtrlAttached = False
					If General.Sistema.WorkMode = Sys.WorkingMode.Online Then General.Sistema.SysStatus.SysCtrlLinked = True Else General.Sistema.SysStatus.SysCtrlLinked = False

					' The neo variable is reused for the backup controller, which gets the same
					' setup and its own Backup status flags.
					neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)

					If neo IsNot Nothing Then


						neo.DLLReference.pSetLanguage(Language)
						neo.DLLReference.foSetTimeAutoUpdateEnable(TimeAutoUpdate)
						neo.DLLReference.pSetDefaultOfflineValues(False, False, True, 140)

						If cloudConnActive Then
							Dim localPort As Integer = -1
							If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(neo.IP, 60000, localPort) Then
								L4ToGrpcBridge.AddUdpDataStream(neo.IP, 60000, localPort)
							End If
							neo.ECloudEnabled = True
							neo.ECloudPort = localPort
							neo.ECloudAddress = "127.0.0.1"
							neo.DLLReference.foConnect("127.0.0.1", localPort, False, fsGetAppNameAndVersion(False))
						Else
							'connect neo
							neo.DLLReference.foConnect(neo.IP, 60000, False, fsGetAppNameAndVersion(False))
						End If

						General.Sistema.SysStatus.SysCtrlBackupDefined = True
						If neo.Linked Then General.Sistema.SysStatus.SysCtrlBackupAttached = True Else General.Sistema.SysStatus.SysCtrlBackupAttached = False

						If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
							General.Sistema.SysStatus.SysCtrlBackupLinked = True
						Else
							General.Sistema.SysStatus.SysCtrlBackupLinked = False
						End If

					Else
						' With no backup controller only the Defined flag is cleared. The Attached
						' and Linked backup flags keep their previous values.
						General.Sistema.SysStatus.SysCtrlBackupDefined = False
					End If

					' Extensions are matched by exact type, so a subclass of NEOExtension is
					' skipped. They get time auto-update and a connection, with the language set
					' after connecting. They get no offline defaults and no status flags.
					For Each item As IEquipment In General.Sistema.Equipment
						If item.GetType Is GetType(NEOExtension) Then
							Dim tmp As NEOExtension = DirectCast(item, NEOExtension)

							tmp.DLLReference.foSetTimeAutoUpdateEnable(TimeAutoUpdate)
							If cloudConnActive Then
								Dim localPort As Integer = -1
								If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(tmp.IP, 60000, localPort) Then
									L4ToGrpcBridge.AddUdpDataStream(tmp.IP, 60000, localPort)
								End If
								tmp.ECloudEnabled = True
								tmp.ECloudPort = localPort
								tmp.ECloudAddress = "127.0.0.1"
								tmp.DLLReference.foConnect("127.0.0.1", localPort, False, fsGetAppNameAndVersion(False))
							Else
								'connect neo
								tmp.DLLReference.foConnect(tmp.IP, 60000, False, fsGetAppNameAndVersion(False))
							End If
							tmp.DLLReference.pSetLanguage(Language)
                        End If
					Next

				Else
					' With no master, only SysCtrlDefined is cleared and the GUI is shown
					' unlinked. Backups and extensions are not connected, because all of that
					' lives inside the master branch.
					General.Sistema.SysStatus.SysCtrlDefined = False

					frmMain.pSetSystemLinked(False)
				End If

				'GUI
				appGUI.SetOpenProject()
                appGUI.ShowProjectNameOnTop(appModel.fsGetProjectName())
                appGUI.pEquipment_ClearView()
				appGUI.pPAVA_ClearView()
				If frmUploadAudioFiles IsNot Nothing Then frmUploadAudioFiles.pClearList()
                ' pSys2GUIviews refills the views from the loaded system after they were cleared
                ' just above.
                pSys2GUIviews()
                tmrCheckOnlineDevices.Start()
                tmrNEOonDate.Start()
                ' The recent-project list stores the full file path, which hGui_OpenRecentProject
                ' later passes back in as prj.
                pAddRecentPrj(appModel.fsGetFilenamePath)

				' Re-evaluates the profile-dependent restriction for the newly loaded master.
				pDisableVAEventRestrictions()

            ElseIf retCode = 1 Then
                'wrong project file
                foShowOkDialog(My.Resources.StringResources.AbrirProyectoIncorrecto, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

            ElseIf retCode = 2 Then
                'file opening or format error
                foShowOkDialog(My.Resources.StringResources.AbrirProyectoError, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

            ElseIf retCode = 4 Then
                'file not found
                foShowOkDialog(My.Resources.StringResources.ErrorFicheroNoExiste, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

            ElseIf retCode = 5 Then
                'application version older than project version
				Dim appVer As UInt16() = General.Sistema.AppVer.Split(".").ToList.ConvertAll(Function(str) UInt16.Parse(str)).ToArray
				ReDim Preserve appVer(3)
				Dim strVersion As String = String.Join(".", appVer)
				foShowOkDialog(String.Format(My.Resources.StringResources.AbrirProyectoVersionMasReciente, strVersion), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
				' The loaded system is disposed after the message, so nothing of the rejected file
				' remains.
				General.Sistema.Dispose()
				General.Sistema = Nothing
			End If

		End If

	End Sub
    ''' <summary>
    ''' Passing bChangeCheck as False skips the unsaved-changes prompt. The edit-mode prompt and the
    ''' transfer check still apply.
    ''' </summary>
    Friend Sub hGui_CloseProject(Optional bChangeCheck As Boolean = True)

		If Not appModel.fbIsProjectOpen Then Return

		If fbCheckAudioFileTransfersAndCancelAction() Then Return

		If (General.Sistema IsNot Nothing) Then
			Dim result As DialogResult
			If General.Sistema.EventEditActive Then result = foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "") Else result = DialogResult.No
			Select Case result
				Case DialogResult.Yes
					hGui_ExitEventsEditMode(True)
				Case DialogResult.No
					hGui_ExitEventsEditMode(False)
				Case Else
					Return
			End Select
            pHideWaitDialog()
        End If

		Dim bClose As Boolean = True
		' The mode is captured once, because saving switches the system offline and the original
		' mode is needed to restore it.
		Dim currentMode As Sys.WorkingMode = General.Sistema.WorkMode

		If appModel.fbCheckSystemChanged And bChangeCheck And
		(
			currentProfile.fsGetProfileName = My.Resources.StringResources.Instalador Or
			currentProfile.fsGetProfileName = My.Resources.StringResources.Administrador Or
			currentProfile.fsGetProfileName = My.Resources.StringResources.Fabricante
		) Then

			Select Case foShowYesNoCancelDialog(My.Resources.StringResources.ProyectoCambiosSinGuardar1 & " " & appModel.fsGetProjectName & My.Resources.StringResources.ProyectoCambiosSinGuardar2, STR_APP_NAME, clsFrmDialog.Image.Information, "")
				Case System.Windows.Forms.DialogResult.Yes
					'save and close
					If currentMode = Sys.WorkingMode.Online AndAlso Not General.Sistema.SysStatus.SysCtrlOnDate Then
						If foShowYesNoDialog(My.Resources.StringResources.AvisoDesenlazarDatosNoSincronizado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.No Then
							bClose = False
						End If
					End If
					If bClose Then
						' Switching offline first means that fGuiSaveProjectAux sees an offline
						' system, so it neither warns again nor toggles the mode a second time.
						If currentMode = Sys.WorkingMode.Online Then pSetSystemWorkingMode(False, False, False)
						If Not fGuiSaveProjectAux() Then bClose = False
					End If
				Case System.Windows.Forms.DialogResult.No
					'close
				Case System.Windows.Forms.DialogResult.Cancel
					bClose = False
			End Select

		End If

        If bClose Then
            pGuiCloseProjectAux()
            Return
        Else
			' Every aborted close that started online ends with the system set back to online
			' mode.
			If currentMode = Sys.WorkingMode.Online Then pSetSystemWorkingMode(True, False, False)
		End If

    End Sub
    ''' <summary>
    ''' Closes without asking anything. Timers, discovery and the preset and event background work
    ''' stop before fbClose so none of them reach the model during the close. Cloud device links are
    ''' removed only in cloud mode.
    ''' </summary>
    Private Sub pGuiCloseProjectAux()
        pShowSyncDialog(My.Resources.StringResources.CerrandoProyecto, STR_APP_NAME)
        pStopGuiTimers()
        mainStopDiscover()
        tmrCheckOnlineDevices.Stop()
        tmrNEOonDate.Stop()
        hGui_PresetsStopPresetListRefresh()
        hGui_EventsStopEventManagement()
        appModel.fbClose()
        If cloudConnActive Then pRemoveProjectECloudDeviceLinks()

        appGUI.ShowProjectNameOnTop(String.Empty)
        appGUI.SetClosedProject()
        pHideSyncDialog()
    End Sub
    ''' <summary>
    ''' The save result is not used here. Failures are reported inside the save functions.
    ''' </summary>
    Friend Sub hGui_SaveProject()

        If fbCheckAudioFileTransfersAndCancelAction() Then Return
        fGuiSaveProject()
    End Sub
    ''' <summary>
    ''' The Boolean result lets fbCheckOpenProject abort a new or open when the save is cancelled or
    ''' fails.
    ''' </summary>
    Private Function fGuiSaveProject() As Boolean

		If (General.Sistema IsNot Nothing) Then
			Dim result As DialogResult
			If General.Sistema.EventEditActive Then result = foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "") Else result = DialogResult.No
			Select Case result
				Case DialogResult.Yes
					hGui_ExitEventsEditMode(True)
				Case DialogResult.No
					hGui_ExitEventsEditMode(False)
				Case Else
					Return False
			End Select
			pHideWaitDialog()
		End If

		Return fGuiSaveProjectAux()

	End Function
    ''' <summary>
    ''' A temporary project has no file yet, so it goes straight to save-as. Otherwise it is saved
    ''' in place with the sync dialog shown.
    ''' </summary>
    Private Function fGuiSaveProjectAux() As Boolean

		Dim success As Boolean = True

		If Not appModel.fbIsProjectTemp Then
			'el proyecto existe, por tanto se guarda como proyecto habitual
			pShowSyncDialog(My.Resources.StringResources.GuardandoProyecto, STR_APP_NAME)
			Dim wait As System.Threading.Thread = New System.Threading.Thread(AddressOf Sleep)
			wait.Start()
            Do While wait.IsAlive
                System.Windows.Forms.Application.DoEvents()
			Loop
			wait = Nothing
			Dim currentMode As Sys.WorkingMode = General.Sistema.WorkMode
			' A No to the not-on-date warning skips the save, but the sync dialog is still hidden
			' and False is returned.
			If currentMode = Sys.WorkingMode.Online AndAlso Not General.Sistema.SysStatus.SysCtrlOnDate Then
				If foShowYesNoDialog(My.Resources.StringResources.AvisoDesenlazarDatosNoSincronizado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.No Then
					success = False
				End If
			End If
			If success Then
				' The system is offline only for the duration of fbSave and goes back online
				' whether or not the save succeeded.
				If currentMode = Sys.WorkingMode.Online Then pSetSystemWorkingMode(False, False, False)
				success = appModel.fbSave()
				If currentMode = Sys.WorkingMode.Online Then pSetSystemWorkingMode(True, False, False)
                ' Only a successful save refreshes the recent-project list.
                If success Then pAddRecentPrj(appModel.fsGetFilenamePath)
            End If
			pHideSyncDialog()
			Return success
		Else
			Return fGuiSaveAsProjectAux()
		End If

	End Function
	Friend Sub hGui_SaveAsProject()

		If fbCheckAudioFileTransfersAndCancelAction() Then Return

		If (General.Sistema IsNot Nothing) Then
			Dim result As DialogResult
			If General.Sistema.EventEditActive Then result = foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "") Else result = DialogResult.No
			Select Case result
				Case DialogResult.Yes
					hGui_ExitEventsEditMode(True)
				Case DialogResult.No
					hGui_ExitEventsEditMode(False)
				Case Else
					Return
			End Select
            pHideWaitDialog()
        End If

        fGuiSaveAsProjectAux()

    End Sub
    ''' <summary>
    ''' The not-on-date warning comes before the file dialog, so declining it returns False without
    ''' showing the dialog.
    ''' </summary>
    Private Function fGuiSaveAsProjectAux() As Boolean

        Dim currentMode As Sys.WorkingMode = General.Sistema.WorkMode

        If currentMode = Sys.WorkingMode.Online AndAlso Not General.Sistema.SysStatus.SysCtrlOnDate Then
            If foShowYesNoDialog(My.Resources.StringResources.AvisoDesenlazarDatosNoSincronizado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.No Then
				Return False
			End If
		End If

        'GuardarComo
		System.IO.Directory.CreateDirectory(DEFAULT_PROJECT_FILES_FULLPATH)
		dlgSaveFile.Filter = My.Resources.StringResources.ArchivosDeProyecto & " " & STR_APP_NAME & "|*." & APP_COMMON_FILE_EXTENSION & "|" & My.Resources.StringResources.TodosLosArchivos & "|*.*"
        dlgSaveFile.InitialDirectory = DEFAULT_PROJECT_FILES_FULLPATH

        'Se pone fichero en el input 
        dlgSaveFile.FileName = appModel.fsGetProjectName

        If dlgSaveFile.ShowDialog(frmMain) = Windows.Forms.DialogResult.OK Then
            pShowSyncDialog(My.Resources.StringResources.GuardandoProyecto, STR_APP_NAME)
            Dim wait As System.Threading.Thread = New System.Threading.Thread(AddressOf Sleep)
            wait.Start()
            Do While wait.IsAlive
			Loop
			wait = Nothing

            ' pFixProjectInconsistencies returns at once while WorkMode is Online, so here it only
            ' acts if the preceding switch left the system offline.
            If currentMode = Sys.WorkingMode.Online Then pSetSystemWorkingMode(False, False, False)

			pFixProjectInconsistencies()

			Dim saved As Boolean = appModel.fbSaveAs(dlgSaveFile.FileName)

			If currentMode = Sys.WorkingMode.Online Then pSetSystemWorkingMode(True, False, False)

            If saved Then pAddRecentPrj(appModel.fsGetFilenamePath)
			pHideSyncDialog()
            ' The title shows the new name only after a successful save-as.
            If saved Then appGUI.ShowProjectNameOnTop(appModel.fsGetProjectName)
            Return saved
        Else
            Return False
        End If
    End Function
	''' <summary>
	''' Saves the current project to a local temporary file, then sends it to the chosen controller,
	''' main by default. An existing backup on the device is overwritten only after confirmation.
	''' </summary>
	Friend Sub hGui_UploadProjectBackup(Optional sysSel As Sys.SYSCTRL_SELECTION = Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

		Dim cmd As Collection
		Dim neo As NEO
		' The temp path is joined with "/", which Windows file APIs accept as a separator.
		Dim filename As String = DEFAULT_TEMP_FILES_FULLPATH & "/" & DEFAULT_PROJECT_FILE_BACKUP

		If (General.Sistema Is Nothing) Then GoTo LBL_NO_SYSTEM_2

		Dim currentMode As Sys.WorkingMode = General.Sistema.WorkMode

LBL_DEF_PROC_2:

        If currentMode = Sys.WorkingMode.Online AndAlso Not General.Sistema.SysStatus.SysCtrlOnDate Then
            If foShowYesNoDialog(My.Resources.StringResources.AvisoDesenlazarDatosNoSincronizado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.No Then Return
        End If

		' The offline switch around fbSaveAsFree works as in the regular save. The temp file is
		' written before the controller's presence and link are checked.
		If currentMode = Sys.WorkingMode.Online Then pSetSystemWorkingMode(False, False, False)

		appModel.fbSaveAsFree(filename)

		If currentMode = Sys.WorkingMode.Online Then pSetSystemWorkingMode(True, False, False)

LBL_DEF_PROC_3:

		neo = General.Sistema.getEquipmentNEO(sysSel)

        If neo Is Nothing Then GoTo LBL_NO_SYSTEM_NEO

LBL_DEF_PROC_4:

		If Not neo.Linked Then GoTo LBL_NOT_LINKED

LBL_DEF_PROC_5:

		' Controller calls return a Collection whose "state" item carries the NEO_RESULT code. The
		' later checks read only that item.
		cmd = neo.DLLReference.foCheckFileExistsOnEtx(DEFAULT_PROJECT_FILE_BACKUP)

		If cmd("state") = Device.NEO240EN.NEO_RESULT.OK Then
			'ask for overwrite
			If frmDialog.fbIsWaiting Then pHideWaitDialog()
			If foShowYesNoDialog(String.Format(My.Resources.StringResources.AvisoSobreescribirBackupProyecto, neo.IP), STR_APP_NAME, clsFrmDialog.Image.Question, "", False, False, "", False) <> DialogResult.Yes Then Return
		ElseIf cmd("state") = Device.NEO240EN.NEO_RESULT.API_RESULT_NO_FILE Then
			'overwrite it (set it as ok)
			cmd.Clear()
			cmd.Add(Device.NEO240EN.NEO_RESULT.OK, "state")
		End If

LBL_DEF_PROC_6:

		If cmd("state") = Device.NEO240EN.NEO_RESULT.OK Then

			cmd = neo.DLLReference.foUdpFileWriteToETXSD(filename)
LBL_DEF_PROC_FILE_TRANSFER_1:

			If cmd("state") = Device.NEO240EN.NEO_RESULT.OK Then

				' Handlers are attached before the shared transferStatus, transferResult and
				' transferDirection fields are reset, and tmrCheckFileTransfer starts before the
				' blocking dialog opens.
				pAddTransferHandlers(neo.DLLReference)
				transferStatus = TransferStatusType.Running
				transferResult = TransferResultType.None
				transferDirection = TransferDirectionType.Up

				tmrCheckFileTransfer.Start()
				' Only a Cancel result is acted on. While the transfer is still Running it is
				' aborted. Otherwise the finished transferResult selects the message and is then
				' reset to None.
				If foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido & ":", My.Resources.StringResources.SubiendoArchivo & " - " & My.Resources.StringResources.Backup & " ► " & neo.IP, clsFrmDialog.Image.Wait, "") = Windows.Forms.DialogResult.Cancel Then
					If transferStatus = TransferStatusType.Running Then
						neo.DLLReference.foAbortAllAudioFileTx()
						transferStatus = TransferStatusType.Idle
					Else
						Select Case transferResult
							Case TransferResultType.Ok
								foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
							Case TransferResultType.Err
								foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoFallida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
							Case TransferResultType.Deny
								foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoDenegada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
							Case TransferResultType.Abort
								foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoAbortada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
						End Select
						transferResult = TransferResultType.None
					End If
				End If
				' The timer and handlers are released on every path out of the transfer, whatever
				' the dialog returned.
				tmrCheckFileTransfer.Stop()
				pRemoveTransferHandlers(neo.DLLReference)

			End If
		End If

LBL_DEF_PROC_FILE_TRANSFER_2:

		' Every path that passes the system, controller and link checks ends here with the last
		' cmd.
		pShowErrorDialog(cmd, "")

        Return

LBL_NOT_LINKED:

		foShowOkDialog(My.Resources.StringResources.ControladorDelSistemaNoVinculado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

        Return

LBL_NO_SYSTEM_NEO:

		foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

		Return

LBL_NO_SYSTEM_2:

        foShowOkDialog(My.Resources.StringResources.NoHaySistema, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

		Return

	End Sub
	''' <summary>
	''' Looks for the backup on the controller, asks where to save it locally, and reads it down
	''' with the same progress and cancel handling as the upload.
	''' </summary>
	Friend Sub hGui_DownloadProjectBackup(Optional sysSel As Sys.SYSCTRL_SELECTION = Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

		If (General.Sistema Is Nothing) Then GoTo LBL_NO_SYSTEM_2

LBL_DEF_PROC_2:

		Dim neo As NEO = General.Sistema.getEquipmentNEO(sysSel)

		If neo Is Nothing Then GoTo LBL_NO_SYSTEM_NEO

LBL_DEF_PROC_3:

		If Not neo.Linked Then GoTo LBL_NOT_LINKED

LBL_DEF_PROC_4:

		Dim cmd As Collection = neo.DLLReference.foCheckFileExistsOnEtx(DEFAULT_PROJECT_FILE_BACKUP)

        If cmd("state") = Device.NEO240EN.NEO_RESULT.OK Then

            dlgSaveFile.Filter = My.Resources.StringResources.ArchivosDeProyecto & " " & STR_APP_NAME & "|*." & APP_COMMON_FILE_EXTENSION & "|" & My.Resources.StringResources.TodosLosArchivos & "|*.*"
            dlgSaveFile.InitialDirectory = DEFAULT_PROJECT_FILES_FULLPATH
			' The default name is the new-project resource name plus "." and the project
			' extension.
			dlgSaveFile.FileName = My.Resources.StringResources.NombreNuevoProyectoPorDefecto & "." & EXTENSION_FILE_PROJECT
			Dim result As DialogResult = dlgSaveFile.ShowDialog(frmMain)

            If result = Windows.Forms.DialogResult.OK Then

                ' The chosen path is split into folder and file name, because the read call takes
                ' them separately.
                cmd = neo.DLLReference.foUdpFileReadFromETXSD(DEFAULT_PROJECT_FILE_BACKUP, IO.Path.GetDirectoryName(dlgSaveFile.FileName), IO.Path.GetFileName(dlgSaveFile.FileName))
LBL_DEF_PROC_FILE_TRANSFER_1:

				If cmd("state") = Device.NEO240EN.NEO_RESULT.OK Then

					pAddTransferHandlers(neo.DLLReference)
					transferStatus = TransferStatusType.Running
					transferResult = TransferResultType.None
					transferDirection = TransferDirectionType.Down

					tmrCheckFileTransfer.Start()
					If foShowCancelDialog(My.Resources.StringResources.TiempoTranscurrido & ":", My.Resources.StringResources.DescargandoArchivo & " - " & My.Resources.StringResources.Backup & " ► " & neo.IP, clsFrmDialog.Image.Wait, "") = Windows.Forms.DialogResult.Cancel Then
						If transferStatus = TransferStatusType.Running Then
							neo.DLLReference.foAbortAllAudioFileTx()
							transferStatus = TransferStatusType.Idle
						Else
							Select Case transferResult
								Case TransferResultType.Ok
									foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoCorrecta, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
								Case TransferResultType.Err
									foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoFallida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
								Case TransferResultType.Deny
									foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoDenegada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
								Case TransferResultType.Abort
									foShowOkDialog(My.Resources.StringResources.TransferenciaArchivoAbortada, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
							End Select
							transferResult = TransferResultType.None
						End If
					End If
					tmrCheckFileTransfer.Stop()
					pRemoveTransferHandlers(neo.DLLReference)

				End If

			Else

				' Cancelling the save dialog turns the state into OK, so the final error dialog
				' receives a success code.
				cmd.Clear()
				cmd.Add(Device.NEO240EN.NEO_RESULT.OK, "state")

			End If

		ElseIf cmd("state") = Device.NEO240EN.NEO_RESULT.API_RESULT_NO_FILE Then

			' A missing backup is reported with the application's own
			' BACKUP_FILE_NOT_FOUND_IN_DEVICE code instead of the device code.
			cmd.Clear()
			cmd.Add(API_RESULT.BACKUP_FILE_NOT_FOUND_IN_DEVICE, "state")

		End If

LBL_DEF_PROC_FILE_TRANSFER_2:

		pShowErrorDialog(cmd, "")

		Return

LBL_NOT_LINKED:

		foShowOkDialog(My.Resources.StringResources.ControladorDelSistemaNoVinculado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

		Return

LBL_NO_SYSTEM_NEO:

		foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

		Return

LBL_NO_SYSTEM_2:

		foShowOkDialog(My.Resources.StringResources.NoHaySistema, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

		Return

	End Sub
	''' <summary>
	''' Deletes the backup only if the existence check reports it present. Any other check state
	''' goes straight to the error dialog.
	''' </summary>
	Friend Sub hGui_RemoveProjectBackup(Optional sysSel As Sys.SYSCTRL_SELECTION = Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

		If (General.Sistema Is Nothing) Then GoTo LBL_NO_SYSTEM_2

LBL_DEF_PROC_2:
		Dim neo As NEO = General.Sistema.getEquipmentNEO(sysSel)

		If neo Is Nothing Then GoTo LBL_NO_SYSTEM_NEO

LBL_DEF_PROC_3:

		If Not neo.Linked Then GoTo LBL_NOT_LINKED

LBL_DEF_PROC_4:

		Dim cmd As Collection = neo.DLLReference.foCheckFileExistsOnEtx(DEFAULT_PROJECT_FILE_BACKUP)

		If cmd("state") = Device.NEO240EN.NEO_RESULT.OK Then

LBL_DEF_PROC_FILE_TRANSFER_1:

			cmd = neo.DLLReference.foUdpFileDeleteFromETXSD(DEFAULT_PROJECT_FILE_BACKUP)

			If cmd("state") = Device.NEO240EN.NEO_RESULT.OK Then
				' The success message appears only when the delete call itself returns OK.
				foShowOkDialog(My.Resources.StringResources.FicheroEliminadoCorrectamente, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
			End If

		ElseIf cmd("state") = Device.NEO240EN.NEO_RESULT.API_RESULT_NO_FILE Then

			cmd.Clear()
			cmd.Add(API_RESULT.BACKUP_FILE_NOT_FOUND_IN_DEVICE, "state")

		End If

LBL_DEF_PROC_FILE_TRANSFER_2:
		pShowErrorDialog(cmd, "")

		Return

LBL_NOT_LINKED:

		foShowOkDialog(My.Resources.StringResources.ControladorDelSistemaNoVinculado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

		Return

LBL_NO_SYSTEM_NEO:

		foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoInstalado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

		Return

LBL_NO_SYSTEM_2:

		foShowOkDialog(My.Resources.StringResources.NoHaySistema, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

		Return

	End Sub

	''' <summary>
	''' Applies fixes to system and subsystems based on project inconsistencies.
	''' </summary>
	''' <remarks>
	''' Avoid using this function and modify any Sys/Subsys element unless it is a project load task.
	''' </remarks>
	Private Sub pFixProjectInconsistencies()

		' Does nothing at all while online, including the AppVer stamp. The repairs then run in a
		' fixed order, and each also re-checks the mode itself.
		If General.Sistema.WorkMode = Sys.WorkingMode.Online Then Return

		pFixNeoSystemOverrides()
		pFixNeoZoneRouting()
		pFixEvents()
		pACSIv2()
		pFixNeoPlusMasterBackup()

		' The system records the running app version, so a later save stores this version.
		General.Sistema.AppVer = Application.ProductVersion & ".0"

	End Sub
	''' <summary>
	''' Checks that Master and Backup DM's are consistent with Sys flags in order to avoid project file inconsistencies.
	''' </summary>
	''' <remarks></remarks>
	Friend Sub pFixNeoPlusMasterBackup()

		' Derives both flags from which controllers exist. A Plus master enables master/backup
		' only when a backup controller is also present. Unlike the other repairs, it has no
		' online check of its own.
		Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

		If neo Is Nothing Then

			General.Sistema.isNeoPlusProject = False
			General.Sistema.MasterBackupEnabled = False

			Return

		End If

		If neo.IsNeoPlus Then
			General.Sistema.isNeoPlusProject = True
			Dim tmp As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
			If tmp Is Nothing Then
				General.Sistema.MasterBackupEnabled = False
			Else
				General.Sistema.MasterBackupEnabled = True
			End If
		Else
			General.Sistema.isNeoPlusProject = False
			General.Sistema.MasterBackupEnabled = False
		End If

	End Sub
	''' <summary>
	''' Checks that all devices are available in ZALROVIO2 table and deploy equivalent ZALROVIO config.
	''' </summary>
	''' <returns>True in case of OK, False in case of failure.</returns>
	''' <remarks></remarks>
	Friend Function pACSIv2() As Boolean

		Dim locRes As Boolean = True

		Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

		If General.Sistema.WorkMode = Sys.WorkingMode.Online Then Return locRes

		' Only a non-Plus master in offline mode gets its ZALROVIO2 devices marked installed. The
		' function always returns True.
		If neo Is Nothing OrElse neo.IsNeoPlus = True Then Return locRes

		' Every devicesV2 entry is marked installed. A Nothing array leaves the configuration
		' untouched.
		If neo.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then

			For i As Integer = 0 To neo.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
				neo.DLLReference.NeoConfig.zalrovio.devicesV2(i).installed = True
			Next

		End If

		Return locRes

	End Function
	''' <summary>
	''' Checks events to avoid unhandled errors
	''' </summary>
	''' <returns>True in case of OK, False in case of failure.</returns>
	''' <remarks></remarks>
	Friend Function pFixEvents() As Boolean

		Dim locRes As Boolean = True

		Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
		If General.Sistema.WorkMode = Sys.WorkingMode.Online Then Return locRes
		If neo Is Nothing Then Return locRes

		'data is not initialized when it is not used, just "NOT INSTALLED", so it may contain null values that makes write command to fail.
		If neo.DLLReference.NeoConfig.events.tInstalled IsNot Nothing Then

			For i As Integer = 0 To neo.DLLReference.NeoConfig.events.tInstalled.Length - 1
				'null data array must be initialized.
				If neo.DLLReference.NeoConfig.events.tInstalled(i).data Is Nothing Then
					ReDim neo.DLLReference.NeoConfig.events.tInstalled(i).data(-1)
				End If
			Next

		End If

		Return locRes

	End Function
	''' <summary>
	''' Checks Neo system overrides (only coherency). Prevent errors from possible project inconsistency.
	''' </summary>
	''' <returns>Boolean. Was it successful?</returns>
	''' <remarks></remarks>
	Private Function pFixNeoSystemOverrides() As Boolean

		' Override zone ids are 1-based, and 0 means unassigned. The master's zone count is the
		' limit for the master and for every extension. For example, with 3 zones, an override at
		' index 4 with zoneId 4 is reassigned by calling foSetOvZoneAssignation(5, 0), while
		' zoneId 3 is kept.
		Dim locRes As Boolean = True

		Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
		Dim numZones As Integer = 0

		If General.Sistema.WorkMode = Sys.WorkingMode.Online Then Return locRes

		If neo IsNot Nothing Then

			With neo.DLLReference.NeoConfig
				'Count zones
				If .zm.zones IsNot Nothing Then
					' With no zone array, numZones stays 0, so every override with a nonzero
					' zoneId is cleared.
					numZones = .zm.zones.Length
				End If
				'Fix unused overrides if there were a zone deletion.
				If .ioPins.ov IsNot Nothing Then
					For i As Integer = 0 To .ioPins.ov.Length - 1
						If .ioPins.ov(i).zoneId > numZones Then
							'Override is connected to a non existent zone
							neo.DLLReference.foSetOvZoneAssignation(CByte(i + 1), 0)
						End If
					Next
				End If
			End With

			For Each item As IEquipment In General.Sistema.Equipment
				If item.GetType Is GetType(NEOExtension) Then
					With DirectCast(item, NEOExtension).DLLReference.NeoConfig
						'Fix unused overrides if there were a zone deletion.
						For i As Integer = 0 To .ioPins.ov.Length - 1
							If .ioPins.ov(i).zoneId > numZones Then
								'Override is connected to a non existent zone
								DirectCast(item, NEOExtension).DLLReference.foSetOvZoneAssignation(CByte(i + 1), 0)
							End If
						Next
					End With
				End If
			Next

		End If

		Return locRes

	End Function
    ''' <summary>
    ''' Checks Neo system for zone event routing restrictions. Prevent errors from possible project inconsistency.
    ''' </summary>
    ''' <returns>Boolean. Was it successful?</returns>
    ''' <remarks></remarks>
    Private Function pFixNeoZoneRouting() As Boolean

        ' Only zone sources are changed, and only when the master has at least one zone. For
        ' example, a zone sourced from EMERGENCY becomes NONE when any ZALROVIO device is
        ' installed, and keeps EMERGENCY otherwise.
        Dim locRes As Boolean = True
        Dim zalrovioInstaled As Boolean = False

		Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

		If General.Sistema.WorkMode = Sys.WorkingMode.Online Then Return locRes

		If neo IsNot Nothing Then

			With neo.DLLReference.NeoConfig

				If .zm.zones IsNot Nothing AndAlso .zm.zones.Length > 0 Then

					'Check if ZALROVIO zones are instaled
					'First check devices if ZALROVIO protocol is on V1. Else perform second check using new structure for ZALROVIO over V2 protocol.
					If .zalrovio.devices IsNot Nothing Then
						' One installed device in either the V1 or V2 list is enough to set the
						' flag.
						For i As Integer = 0 To .zalrovio.devices.Length - 1
							If .zalrovio.devices(i).installed Then
								zalrovioInstaled = True
								Exit For
							End If
						Next
					End If

					If .zalrovio.devicesV2 IsNot Nothing Then
						For i As Integer = 0 To .zalrovio.devicesV2.Length - 1
							If .zalrovio.devicesV2(i).installed Then
								zalrovioInstaled = True
								Exit For
							End If
						Next
					End If

					' Any source at or above ZALROVIO_CONTACT_BY_CODE_1 is cleared, so the enum order
					' matters: a member added after it would be cleared too. EMERGENCY is kept
					' only when no ZALROVIO device, V1 or V2, is installed.
					For i As Integer = 0 To .zm.zones.Length - 1
						'EMERGENCY
						If .zm.zones(i).source >= Sys.ZONE_SOURCE_TYPE.ZALROVIO_CONTACT_BY_CODE_1 Or
					   .zm.zones(i).source = Sys.ZONE_SOURCE_TYPE.INTERNAL Or
					   .zm.zones(i).source = Sys.ZONE_SOURCE_TYPE.IP Or
					   .zm.zones(i).source = Sys.ZONE_SOURCE_TYPE.INTERNAL_VA Or
					   (.zm.zones(i).source = Sys.ZONE_SOURCE_TYPE.EMERGENCY And zalrovioInstaled = True) Then
							'NO ROUTING
							.zm.zones(i).source = Sys.ZONE_SOURCE_TYPE.NONE
						End If
					Next

				End If

			End With

		End If

        Return locRes

    End Function
	''' <summary>
	''' Restrictions are disabled only for the Fabricante profile. With no master nothing changes.
	''' </summary>
	Friend Sub pDisableVAEventRestrictions()

		Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
		If neo IsNot Nothing Then
			neo.DLLReference.disableVAEventsRestrictions = (currentProfile.fsGetProfileName = My.Resources.StringResources.Fabricante)
		End If

	End Sub

#End Region

#End Region

End Module

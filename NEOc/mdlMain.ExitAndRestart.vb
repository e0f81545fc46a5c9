' Handles an unhandled exception on the UI thread and the ways the application closes or restarts.
' Exit and every restart path run the same gate first: cancel if audio file transfers are pending,
' resolve an active event-edit mode, then require fbCheckOpenProject before stopping timers and
' closing the model. Restarts hand off to pRestartApp on a BackgroundWorker, which marshals the
' restart back onto the main form's thread. The shared restarting flag is set just before that
' hand-off, so hGui_ExitApp skips the transfer check that the restart path has already made.
Imports System.ComponentModel

Partial Module mdlMain

#Region "Declaraciones"

#End Region

#Region "Errores"

    ''' <summary>
    ''' Manejo de errores en el Thread principal. Log y cierre de la aplicacion
    ''' </summary>
    Private Sub Application_ThreadException(sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Dim l_CloseDialog As DialogResult
        Dim l_HistoricoMessage As String = String.Empty

        ' Disposes the bridge and waits five seconds before showing the dialog; any error here is
        ' swallowed so the dialog still appears.
        Try
            If L4ToGrpcBridge IsNot Nothing Then
                L4ToGrpcBridge.Dispose()
                Task.Delay(5000).GetAwaiter().GetResult()
            End If
        Catch ex As Exception

        End Try

        ' Logging, cleanup and exit happen only when the dialog returns OK; any other result
        ' leaves the application running.
        l_CloseDialog = clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDesconocido, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        If l_CloseDialog = DialogResult.OK Then
            Dim logger As log4net.ILog = log4net.LogManager.GetLogger("AppLogger")
            ' Writes the product version, the exception message and its stack trace to the
            ' "AppLogger" log4net logger.
            logger.Error("[ " + STR_APP_NAME + " v" + Application.ProductVersion + " ] -> " + e.Exception.Message + vbNewLine + e.Exception.StackTrace + vbNewLine)

            ' Opens the logs folder of the application folder, where a shell can.
            Try
                System.Diagnostics.Process.Start(System.IO.Path.Combine(Application.StartupPath, "logs\"))
            Catch ex As System.ComponentModel.Win32Exception
            End Try

            ' Stops device discovery, then closes the project, then ends the message loops.
            hGui_DeviceDiscoverStop()

            hGui_CloseProject(False)

            Application.Exit()
        End If
    End Sub

#End Region

#Region "Ciclo de vida de la aplicación"

    ''' <summary>
    ''' When restarting is True, the audio transfer check is skipped because the restart path has
    ''' already run it before setting the flag.
    ''' </summary>
    Private Sub hGui_ExitApp() Handles appGUI.evExitApp

        'otros dispositivos audio
        If restarting = False AndAlso
            fbCheckAudioFileTransfersAndCancelAction() Then
            ' Pending transfers cancel the close, so the main form stays open.
            clsNEOcGUI.frmMain.cancelClosing()
            Exit Sub
        End If

        If Sistema IsNot Nothing Then

            'Está cerrando el programa por iniciativa propia o el sistema le va cerrar el programa
            Dim l_closeNeoC As DialogResult = DialogResult.No
            ' l_closeNeoC starts as No, so without edit mode the No branch still runs
            ' hGui_ExitEventsEditMode(False). Cancel, or any result other than Yes or No, aborts
            ' the exit.
            If Sistema.EventEditActive = True Then
                l_closeNeoC = clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "")
            End If

            Select Case l_closeNeoC
                Case DialogResult.Yes
                    hGui_ExitEventsEditMode(True)
                    clsNEOcGUI.pHideWaitDialog()
                Case DialogResult.No
                    hGui_ExitEventsEditMode(False)
                    clsNEOcGUI.pHideWaitDialog()
                Case Else
                    Exit Sub
            End Select
        End If


        ' If fbCheckOpenProject returns False, nothing is stopped and the close event is
        ' cancelled.
        If fbCheckOpenProject() Then

            mainStopDiscover()

            If Sistema IsNot Nothing Then
                ' An online system is switched out of online mode before the timers stop and the
                ' model closes.
                If Sistema.WorkMode = Sys.WorkingMode.online Then
                    pSetSystemWorkingMode(False, False, False)
                End If
            End If

            pStopGuiTimers()

            tmrNEOonDate.Stop()

            appModel.fbClose()

            pCleanOnlineNeoMasters()

            appGUI.pCloseNEOcGUI()
        Else
            'Swallow the close event
            clsNEOcGUI.frmMain.cancelClosing()
        End If
    End Sub

    ''' <summary>
    ''' Only Yes restarts; No and Cancel leave the current language change pending without a
    ''' restart.
    ''' </summary>
    Private Sub hGui_ChangeLanguage() Handles appGUI.evChangeLanguage

        If clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoCambioIdioma, STR_APP_NAME, clsFrmDialog.Image.Information, "") = DialogResult.Yes Then

            hGui_RestartApp()
        End If
    End Sub

    Private Sub hGui_ChangeDateFormat() Handles appGUI.evChangeDateFormat

        ' Same as the language change: only a Yes answer triggers hGui_RestartApp.
        If clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoCambioFormatoFecha, STR_APP_NAME, clsFrmDialog.Image.Information, "") = DialogResult.Yes Then

            hGui_RestartApp()
        End If
    End Sub

    Private Sub hGui_RestartApp() Handles appGUI.evRestartApp

        ' Cleared first, so a flag left from an earlier restart that was aborted cannot make the
        ' exit handler skip its checks.
        restarting = False

        If fbCheckAudioFileTransfersAndCancelAction() Then
            clsNEOcGUI.frmMain.cancelClosing()
            Exit Sub
        End If

        If Sistema IsNot Nothing Then

            'Está cerrando el programa por iniciativa propia o el sistema le va cerrar el programa
            Dim l_closeNeoC As DialogResult = DialogResult.No
            If Sistema.EventEditActive = True Then
                l_closeNeoC = clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "")
            End If

            Select Case l_closeNeoC
                Case DialogResult.Yes
                    hGui_ExitEventsEditMode(True)
                    clsNEOcGUI.pHideWaitDialog()
                Case DialogResult.No
                    hGui_ExitEventsEditMode(False)
                    clsNEOcGUI.pHideWaitDialog()
                Case Else
                    Exit Sub
            End Select
        End If

        ' The cloud session is finished before the project check runs.
        If cloudConnActive Then

            pFinishECloud()
        End If

        If fbCheckOpenProject() Then

            pStopGuiTimers()

            tmrNEOonDate.Stop()

            appModel.fbClose()

            ' The restart runs on a worker thread so this handler returns and the UI thread stays
            ' free to process the Invoke in pRestartApp.
            Dim bw As New BackgroundWorker
            AddHandler bw.DoWork, AddressOf pRestartApp
            ' Set just before the worker starts, after every check has passed.
            restarting = True
            bw.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Like hGui_RestartApp, but when a cloud connection was active it closes the project and
    ''' reopens the cloud selection in-process instead of restarting.
    ''' </summary>
    Friend Sub hGui_RestartFromMainMenu()

        restarting = False

        If fbCheckAudioFileTransfersAndCancelAction() Then
            clsNEOcGUI.frmMain.cancelClosing()
            Exit Sub
        End If

        If Sistema IsNot Nothing Then

            'Está cerrando el programa por iniciativa propia o el sistema le va cerrar el programa
            Dim l_closeNeoC As DialogResult = DialogResult.No
            If Sistema.EventEditActive = True Then
                l_closeNeoC = clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "")
            End If

            Select Case l_closeNeoC
                Case DialogResult.Yes
                    hGui_ExitEventsEditMode(True)
                    clsNEOcGUI.pHideWaitDialog()
                Case DialogResult.No
                    hGui_ExitEventsEditMode(False)
                    clsNEOcGUI.pHideWaitDialog()
                Case Else
                    Exit Sub
            End Select
        End If

        ' Captured before pFinishECloud, because the later branch must know whether cloud was
        ' active when the restart began.
        Dim lCloudActive = cloudConnActive

        If cloudConnActive Then
            pFinishECloud()
        End If

        If fbCheckOpenProject() Then

            pStopGuiTimers()

            tmrNEOonDate.Stop()

            appModel.fbClose()

            If lCloudActive = True Then
                pDisableECloud()

                clsNEOcGUI.frmMain.lblConnectionInfo.Text = My.Resources.StringResources.eCloudModoECloud
                clsNEOcGUI.frmMain.ttMainForm.SetToolTip(clsNEOcGUI.frmMain.lblConnectionInfo, clsNEOcGUI.frmMain.lblConnectionInfo.Text)

                appGUI.ShowProjectNameOnTop(String.Empty)

                appGUI.SetClosedProject()

                ' Without a Firebase session the user is logged out and the process restarts
                ' offline.
                If Not fbEnsureFirebaseSessionForECloud() Then
                    FirebaseLogout()
                    Dim bwOfflineWhenNoFirebase As New BackgroundWorker
                    AddHandler bwOfflineWhenNoFirebase.DoWork, AddressOf pRestartApp
                    restarting = True
                    bwOfflineWhenNoFirebase.RunWorkerAsync()
                    Exit Sub
                End If

                ' Any previous cloud window is disposed so a fresh one is shown.
                If clsNEOcGUI.frmECloud IsNot Nothing Then
                    clsNEOcGUI.frmECloud.Dispose()
                    clsNEOcGUI.frmECloud = Nothing
                End If

                clsNEOcGUI.frmECloud = New clsFormECloud()

                clsNEOcGUI.frmECloud.pShowWindow()

                clsNEOcGUI.frmECloud = Nothing

                ' cloudConnActive is read again after the cloud window; still False means no
                ' connection was made, so the process restarts offline.
                If cloudConnActive = False Then
                    'Force offline mode
                    FirebaseLogout()
                    Dim bw As New BackgroundWorker
                    AddHandler bw.DoWork, AddressOf pRestartApp
                    restarting = True
                    bw.RunWorkerAsync()
                    Exit Sub
                End If

                pRefreshMainFormUiAfterECloudCoreSelection()

                ' After a successful cloud selection the welcome window is rebuilt and shown
                ' instead of restarting.
                If clsNEOcGUI.frmWelcome IsNot Nothing Then
                    clsNEOcGUI.frmWelcome.Dispose()
                    clsNEOcGUI.frmWelcome = Nothing
                End If

                clsNEOcGUI.frmWelcome = New clsFormWelcome()

                clsNEOcGUI.frmWelcome.pShowWindow()

            Else
                ' With no cloud connection at the start, this is a plain process restart as in
                ' hGui_RestartApp.
                Dim bw As New BackgroundWorker
                AddHandler bw.DoWork, AddressOf pRestartApp
                restarting = True
                bw.RunWorkerAsync()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on a BackgroundWorker thread; it blocks that thread only and posts the restart to the
    ''' UI thread.
    ''' </summary>
    Friend Sub pRestartApp(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        System.Threading.Thread.Sleep(1000) 'otherwise, restart reboot java audio console

        ' Under Mono, Application.Exit ends only the calling thread's message loop and a form may cancel it:
        ' restart from the windows' thread, then end this process as Windows does.
        clsNEOcGUI.frmMain.Invoke(Sub()
                                      Application.Restart()
                                      ' Exits with code 0 right after Restart starts the new
                                      ' instance, so no form can keep this process alive.
                                      Environment.Exit(0)
                                  End Sub)
    End Sub

#End Region

End Module

''' <summary>
''' Drives the screensaver settings view of the NEO master. The start and stop routines show a wait
''' dialog and start or stop the shared mdlMain timer. The retrieval routine takes the shared
''' mutProcessingOther mutex and checks that the master answers and the view is shown. It then
''' either turns a pending mdlMain.neoUpdateOther into a refresh request or, if the view asks for
''' data, lists three numbered rows from the device's screensaver config.
''' </summary>
Module mdlNeoScreensaver

    Friend Sub hGui_NeoScreensaverStartRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, mdlOEM.STR_APP_NAME)
        mdlMain.tmrNEOScreensaverDataRetrieval.Start()
    End Sub

    Friend Sub hGui_NeoScreensaverStopRefresh()
        mdlMain.tmrNEOScreensaverDataRetrieval.Stop()
    End Sub

    Friend Sub hAPI_NeoScreensaverDataRetrieval()
        On Error GoTo ExitError

        ' Waits at most 100 ms. If another holder keeps the mutex, the call returns without hiding
        ' the wait dialog, so the dialog stays up until a later call gets through.
        If Not mdlMain.mutProcessingOther.WaitOne(100) Then
            Exit Sub
        End If

        'VERIFY CONNECTION WITH NEO MASTER
        If (mdlMain.fcCheckNeoMasterAvailable().Item("state") = mdlMain.API_RESULT.OK) Then
            If (clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.fbIsVisible) Then
                Dim mNEOMsr As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEOMASTER)

                If (clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.fbIsInEditMode) Then
                Else
                    If (mNEOMsr.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.Screensaver)) Then
                    Else
                    End If
                End If

                ' A pending change only marks the view stale and clears the flag. The rows are
                ' built on a later call that finds fbNeedDataRefresh set.
                If mdlMain.neoUpdateOther Then
                    clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pNeedDataRefresh()
                    mdlMain.neoUpdateOther = False
                Else
                    If clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.fbNeedDataRefresh Then

                        Dim tList As New Collection
                        Dim config As MELDAREL.Device.NEO240EN.sT_SCREEN_SAVER_CONFIG = mNEOMsr.DLLReference.NeoConfig.deviceInfo.ScreenSaver
                        Dim tString As String = String.Empty
                        ' Row numbers run from 1 to 3. The view gets them padded ("02") and tList
                        ' keys them unpadded ("2"). Each key must be unique, or Collection.Add
                        ' throws.
                        Dim tByte As Byte = 1

                        If config.enable Then tString = My.Resources.StringResources.Si Else tString = My.Resources.StringResources.No
                        clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pAddNeoScreensaverConfigEntry(String.Format("{0:00}", tByte), My.Resources.StringResources.SalvapantallasActivar, tString)
                        tList.Add(tByte.ToString, tByte.ToString)
                        tByte += 1

                        tString = config.hiLevel.ToString
                        clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pAddNeoScreensaverConfigEntry(String.Format("{0:00}", tByte), My.Resources.StringResources.SalvapantallasNivelBrilloAlto, tString)
                        tList.Add(tByte.ToString, tByte.ToString)
                        tByte += 1

                        tString = config.loLevel.ToString
                        clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pAddNeoScreensaverConfigEntry(String.Format("{0:00}", tByte), My.Resources.StringResources.SalvapantallasNivelBrilloBajo, tString)
                        tList.Add(tByte.ToString, tByte.ToString)

                        clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pDataRefreshed(tList)
                        clsNEOcGUI.pHideWaitDialog()

                        tList.Clear()
                    End If
                End If
            End If
        End If

        ' Reached on every normal path after the mutex is taken, including when the master does
        ' not answer or the view is hidden.
        clsNEOcGUI.pHideWaitDialog()
        ' A Mutex is owned by the thread that waited on it, so this release must run on the same
        ' thread as the WaitOne above.
        mdlMain.mutProcessingOther.ReleaseMutex()
        Exit Sub

ExitError:
        clsNEOcGUI.pHideWaitDialog()
        mdlMain.mutProcessingOther.ReleaseMutex()
        Exit Sub
    End Sub

End Module

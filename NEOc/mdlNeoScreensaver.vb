' Fills the NEO screensaver view with three rows (enable, high brightness, low brightness) read
' from the active controller's configuration. The start routine shows a wait dialog and starts the
' retrieval timer, and the stop routine stops it. The retrieval routine holds mutProcessingOther
' for its whole pass, so it never runs alongside other code that takes that mutex. Once a pass
' holds the mutex, both the normal exit and the error exit hide the wait dialog and release the
' mutex.
Imports MELDAREL.Device.NEO240EN

Module mdlNeoScreensaver

    Friend Sub hGui_NeoScreensaverStartRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOScreensaverDataRetrieval.Start()
    End Sub

    Friend Sub hGui_NeoScreensaverStopRefresh()
        tmrNEOScreensaverDataRetrieval.Stop()
    End Sub

    Friend Sub hAPI_NeoScreensaverDataRetrieval()

        On Error GoTo Err_Handler

        ' Waits up to 100 ms for the shared mutex. If the mutex is still held, this tick is
        ' skipped without touching the dialog.
        If mutProcessingOther.WaitOne(100) = False Then
            Exit Sub
        End If

        If fcCheckNeoMasterAvailable("state") = API_RESULT.OK Then
            If Not clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver Is Nothing AndAlso
                    clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.fbIsVisible Then
                Dim neoref As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                If Not clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.fbIsInEditMode Then
                    ' Or evaluates both sides. The neoUpdateOther flag is only consumed while the
                    ' controller is linked and its data is not on date. It then requests a rebuild
                    ' and is cleared, so it triggers one rebuild.
                    If neoref.DLLReference.OnDate(NEO_DATA_VERSIONS.NEOC) Or
                        General.Sistema.SysStatus.SysCtrlLinked = 0 Then
                    Else
                        If neoUpdateOther Then
                            clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pNeedDataRefresh()
                            neoUpdateOther = False
                        End If
                    End If

                    If clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.fbNeedDataRefresh Then
                        Dim C As New Collection
                        Dim sValue As String
                        ' Row ids are two-digit strings, so 1, 2 and 3 become "01", "02" and "03".
                        ' The collection keys hold the same ids unpadded.
                        Dim p_id As Byte = 1
                        Dim ss As sT_SCREEN_SAVER_CONFIG = neoref.DLLReference.NeoConfig.deviceInfo.ScreenSaver

                        If ss.enable Then
                            sValue = My.Resources.StringResources.Si
                        Else
                            sValue = My.Resources.StringResources.No
                        End If
                        clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pAddNeoScreensaverConfigEntry(String.Format("{0:00}", p_id), My.Resources.StringResources.SalvapantallasActivar, sValue)

                        C.Add(p_id.ToString, p_id.ToString)
                        p_id += 1

                        sValue = ss.hiLevel.ToString
                        clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pAddNeoScreensaverConfigEntry(String.Format("{0:00}", p_id), My.Resources.StringResources.SalvapantallasNivelBrilloAlto, sValue)

                        C.Add(p_id.ToString, p_id.ToString)
                        p_id += 1

                        sValue = ss.loLevel.ToString
                        clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pAddNeoScreensaverConfigEntry(String.Format("{0:00}", p_id), My.Resources.StringResources.SalvapantallasNivelBrilloBajo, sValue)

                        C.Add(p_id.ToString, p_id.ToString)

                        ' Hands the view the ids of the three rows just written.
                        clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.pDataRefreshed(C)

                        clsNEOcGUI.pHideWaitDialog()

                        C.Clear()

                    End If

                End If

            End If

        End If

        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

        Exit Sub

Err_Handler:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

    End Sub

End Module

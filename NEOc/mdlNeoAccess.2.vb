' Handles the access-level settings of the controller NEO: turning PIN protection on or off for
' levels 2 and 3, changing their PINs, and refreshing the access view. Each edit first checks with
' fcCheckNeoMasterAvailable, then calls the matching setter on the controller's DLLReference,
' marks the view as needing a refresh, and always passes the result to pShowErrorDialog. Refresh
' starts by showing a wait dialog and starting tmrNEOAccessDataRetrieval, and stops when that
' timer is stopped. hAPI_NeoAccessDataRetrieval fills the view from NeoConfig while holding the
' shared mutex mutProcessingOther, and it hides the wait dialog on its way out.
Imports MELDAREL.Device

Module mdlNeoAccess
    Friend Sub hGui_NeoAccessEditAccess(id As String, access As String)
        Dim aResult As Collection = fcCheckNeoMasterAvailable()
        If (aResult("state") = API_RESULT.OK) Then
            Dim aNeo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.CONTROLLER)
            Dim aEnabled As Boolean = False
            ' The Pin resource text enables the PIN and the Confirmar text disables it. Any other
            ' text leaves aEnabled False, so it also disables the PIN.
            If (access = My.Resources.StringResources.Pin) Then
                aEnabled = True
            ElseIf (access = My.Resources.StringResources.Confirmar) Then
                aEnabled = False
            End If

            ' CByte raises an error for an id that is not a number from 0 to 255. Ids other than 2
            ' or 3 call no setter, so aResult stays the OK result from the availability check.
            If (CByte(id) = 2) Then
                aResult = aNeo.DLLReference.foSetPassL2Enable(aEnabled, True)
            ElseIf (CByte(id) = 3) Then
                aResult = aNeo.DLLReference.foSetPassL3Enable(aEnabled, True)
            End If

            clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pNeedDataRefresh()
        End If

        ' Runs on every path, so an unavailable master is reported through the same dialog as a
        ' failed setter.
        pShowErrorDialog(aResult, "")
    End Sub
    Friend Sub hGui_NeoAccessEditPin(id As String, pin As String)
        If pin Is Nothing Then pin = String.Empty
        ' A Nothing pin was turned into an empty string above, so it fails this check. Only the
        ' length is tested: "1234" passes and "123" shows the warning.
        If pin.Length <> 4 Then
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNumeroPin4digitos, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            If clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fbIsVisible() Then
                clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pNeedDataRefresh()
            End If
            Exit Sub
        End If

        Dim aResult As Collection = fcCheckNeoMasterAvailable()
        If (aResult("state") = API_RESULT.OK) Then
            Dim aNeo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.CONTROLLER)

            If (CByte(id) = 2) Then
                aResult = aNeo.DLLReference.foSetPassL2(pin, True)
            ElseIf (CByte(id) = 3) Then
                aResult = aNeo.DLLReference.foSetPassL3(pin, True)
            End If

            If clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fbIsVisible() Then
                ' The wait dialog shown here is hidden again by hAPI_NeoAccessDataRetrieval when
                ' it runs.
                clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoControlAcceso, mdlOEM.STR_APP_NAME)
                clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pNeedDataRefresh()
            End If
        End If

        pShowErrorDialog(aResult, "")
    End Sub

    Friend Sub hGui_NeoAccessStartRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, mdlOEM.STR_APP_NAME)
        tmrNEOAccessDataRetrieval.Start()
    End Sub
    Friend Sub hGui_NeoAccessStopRefresh()
        tmrNEOAccessDataRetrieval.Stop()
    End Sub

    Friend Sub hAPI_NeoAccessDataRetrieval()
        On Error GoTo hError
        ' Waits up to 100 ms for the mutex. On timeout it returns before any code that releases
        ' it, so a mutex that was never taken is never released.
        If (Not mutProcessingOther.WaitOne(100)) Then Return
        If (fcCheckNeoMasterAvailable()("state") = API_RESULT.OK) Then
            If (clsNEOcGUI.frmMain.viewProps.viewNeoAccess IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fbIsVisible()) Then
                ' When neoUpdateOther is set, this call only flags the view and clears the flag.
                ' The entries are reloaded by a later call that finds fbNeedDataRefresh true.
                If (neoUpdateOther) Then
                    clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pNeedDataRefresh()
                    neoUpdateOther = False
                Else
                    If (clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fbNeedDataRefresh()) Then
                        Dim aCol As New Collection
                        Dim viewWhichDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fsWhichDevice()

                        Dim equip As IEquipment = Nothing
                        Dim neoEN As NEO240EN = Nothing
                        If Not viewWhichDevice Is Nothing AndAlso viewWhichDevice <> String.Empty Then
                            equip = General.Sistema.getEquipment(viewWhichDevice)
                            ' The test uses exact type equality, so only NEO and NEOExtension
                            ' instances supply a DLLReference.
                            If equip.GetType Is GetType(NEO) Then
                                neoEN = CType(equip, NEO).DLLReference
                            ElseIf equip.GetType Is GetType(NEOExtension) Then
                                neoEN = CType(equip, NEOExtension).DLLReference
                            End If
                        End If

                        Dim aNeo As NEO240EN.sNEO240EN_NEO_CONFIG = neoEN.NeoConfig
                        '' Nivel de acceso 2

                        Dim aInfo As String = String.Empty
                        Dim aValue As String = String.Empty
                        If (aNeo.deviceInfo.passL2Enable) Then
                            aInfo = My.Resources.StringResources.Pin 'NivelDeAcceso, ID <tipo, valor, numSerie, n/a>
                            ' Trimming Chr(0) removes the NUL padding of the fixed-size PIN field,
                            ' so a padded "1234" shows as "1234".
                            aValue = aNeo.deviceInfo.passL2.Trim(Chr(0))
                        Else
                            aInfo = My.Resources.StringResources.Confirmar 'NivelDeAcceso, ID <tipo, valor, numSerie, n/a>
                            aValue = String.Empty
                        End If
                        clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pAddNeoAccessEntry("0002", My.Resources.StringResources.NivelDeAcceso & " 2", aInfo, aValue)
                        ' The keys "2" and "3" in aCol name the entries that pDataRefreshed
                        ' receives.
                        aCol.Add("2", "2")

                        '' Nivel de acceso 3
                        If (aNeo.deviceInfo.passL3Enable) Then
                            aInfo = My.Resources.StringResources.Pin 'NivelDeAcceso, ID <tipo, valor, numSerie, n/a>
                            aValue = aNeo.deviceInfo.passL3.Trim(Chr(0))
                        Else
                            aInfo = My.Resources.StringResources.Confirmar 'NivelDeAcceso, ID <tipo, valor, numSerie, n/a>
                            aValue = String.Empty
                        End If
                        clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pAddNeoAccessEntry("0003", My.Resources.StringResources.NivelDeAcceso & " 3", aInfo, aValue)
                        aCol.Add("3", "3")

                        aNeo = Nothing
                        clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pDataRefreshed(aCol)

                        clsNEOcGUI.pHideWaitDialog()
                        aCol.Clear()
                    End If
                End If
            End If
        Else
            '' UNKNOWN ERROR
        End If

        ' Hides the dialog again on paths that skipped the reload, then releases the mutex taken
        ' at the start.
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
        Exit Sub
' An error raised after the mutex was taken lands here. The dialog is still hidden and the mutex
' released, so later calls are not locked out.
hError:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub
End Module

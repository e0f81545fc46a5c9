' Handles the level 2 and level 3 access settings of NEO equipment. The edit handlers write an
' enable flag or a PIN through the active controller's DLL reference and then call
' pNeedDataRefresh on the access view. hAPI_NeoAccessDataRetrieval reloads the data only when that
' view reports fbNeedDataRefresh, and it is serialised by the mutProcessingOther mutex. The start
' and stop handlers only start and stop the tmrNEOAccessDataRetrieval timer; the start handler
' also shows a wait dialog that the retrieval routine hides.
Imports MELDAREL.Net.Schemas.Cabinet
Imports MELDAREL.Net.Schemas.Device.NEO240EN

Module mdlNeoAccess
    ''' <summary>
    ''' Solicitud desde el GUI de modificación de acceso (esta ha sido modificada)
    ''' </summary>
    Friend Sub hGui_NeoAccessEditAccess(id As String, access As String)
        Dim collRetVal As Collection = fcCheckNeoMasterAvailable()
        If collRetVal("state") = API_RESULT.OK Then
            Dim neoMaster As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            Dim actValue As Boolean = False

            ' Pin maps to True and Confirmar maps to False; any other text leaves the value False.
            ' For example, Confirmar on id "3" passes False to foSetPassL3Enable.
            If access = My.Resources.StringResources.Pin Then
                actValue = True
            ElseIf access = My.Resources.StringResources.Confirmar Then
                actValue = False
            End If
            ' CByte raises an exception for an id that is not numeric or is above 255, and this
            ' method has no error handler. Ids other than 2 and 3 write nothing, but they still
            ' trigger a refresh.
            If CByte(id) = 2 Then
                collRetVal = neoMaster.DLLReference.foSetPassL2Enable(actValue, True)
            ElseIf CByte(id) = 3 Then
                collRetVal = neoMaster.DLLReference.foSetPassL3Enable(actValue, True)
            End If
            clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pNeedDataRefresh()
        End If
        ' Runs in both branches, so an unavailable master is reported through the same dialog as a
        ' failed write.
        pShowErrorDialog(collRetVal, "")
    End Sub

    ''' <summary>
    ''' Desde el GUI se edita el PIN
    ''' </summary>
    Friend Sub hGui_NeoAccessEditPin(id As String, pin As String)
        If pin Is Nothing Then pin = String.Empty
        ' Length is the only check here: "12" fails and "1234" passes. A Nothing pin is turned
        ' into an empty string first, so it also fails instead of throwing.
        If pin.Length <> 4 Then
            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorNumeroPin4digitos, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
            If clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fbIsVisible Then
                clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pNeedDataRefresh()
            End If
        Else
            Dim collRetVal As Collection = fcCheckNeoMasterAvailable()
            If collRetVal("state") = API_RESULT.OK Then
                Dim neoMaster As NEO
                neoMaster = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                If CByte(id) = 2 Then
                    collRetVal = neoMaster.DLLReference.foSetPassL2(pin, True)
                ElseIf CByte(id) = 3 Then
                    collRetVal = neoMaster.DLLReference.foSetPassL3(pin, True)
                End If
                pShowErrorDialog(collRetVal, "")
                If clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fbIsVisible Then
                    ' This wait dialog stays open until the retrieval routine hides it after
                    ' reloading.
                    clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.ActualizandoControlAcceso, STR_APP_NAME)
                    clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pNeedDataRefresh()
                End If
            Else
                pShowErrorDialog(collRetVal, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inicializa el mecanismo de actualización automático
    ''' </summary>
    Friend Sub hGui_NeoAccessStartRefresh(waitTxt As String)
        ' The dialog stays open until hAPI_NeoAccessDataRetrieval hides it.
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOAccessDataRetrieval.Start()
    End Sub

    ''' <summary>
    ''' Para el mecanismo de actualización automático
    ''' </summary>
    Friend Sub hGui_NeoAccessStopRefresh()
        tmrNEOAccessDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Obtiene datos para actualización
    ''' </summary>
    Friend Sub hAPI_NeoAccessDataRetrieval()
        On Error GoTo ErrorHandler
        'Me baso en un MUTEX para evitar procesar el evento de timer de manera indiscriminada
        'si aún continua en proceso el anterior
        If mutProcessingOther.WaitOne(100) Then
            If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
                If clsNEOcGUI.frmMain.viewProps.viewNeoAccess IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fbIsVisible Then
                    ' A pending neoUpdateOther only marks the view and clears the flag, so the
                    ' data is reloaded on a later pass, not this one.
                    If neoUpdateOther Then
                        clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pNeedDataRefresh()
                        neoUpdateOther = False
                    ElseIf clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fbNeedDataRefresh Then
                        Dim myColectionData As New Collection
                        Dim stDevice As String = clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fsWhichDevice
                        Dim extDevice As IEquipment = Nothing
                        Dim neoDevice As MELDAREL.Device.NEO240EN = Nothing
                        ' The view names the device to read. An exact NEO or NEOExtension type
                        ' uses that device's DLL reference; the type test does not match
                        ' subclasses. An empty name or any other type falls back to the active
                        ' controller.
                        If (stDevice IsNot Nothing AndAlso stDevice <> String.Empty) Then
                            extDevice = Sistema.getEquipment(stDevice)
                            If extDevice.GetType() Is GetType(NEO) Then
                                Dim d As NEO = extDevice
                                neoDevice = d.DLLReference
                            ElseIf extDevice.GetType() Is GetType(NEOExtension) Then
                                Dim d As NEOExtension = extDevice
                                neoDevice = d.DLLReference
                            End If
                        End If
                        If neoDevice Is Nothing Then
                            neoDevice = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference
                        End If
                        Dim curConf As MELDAREL.Device.NEO240EN.sNEO240EN_NEO_CONFIG = neoDevice.NeoConfig
                        Dim accessText, pinText As String
                        accessText = String.Empty
                        pinText = String.Empty
                        'Nivel 2
                        If curConf.deviceInfo.passL2Enable Then
                            accessText = My.Resources.StringResources.Pin
                            ' Both ends of the stored PIN are trimmed of NUL padding characters
                            ' before display.
                            pinText = curConf.deviceInfo.passL2.Trim(Chr(0))
                        Else
                            accessText = My.Resources.StringResources.Confirmar
                            pinText = String.Empty
                        End If
                        clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pAddNeoAccessEntry("0002", My.Resources.StringResources.NivelDeAcceso & " 2", accessText, pinText)
                        ' The collected level ids, here "2" and "3", are handed to pDataRefreshed
                        ' below. The collection is cleared afterwards.
                        myColectionData.Add("2", "2")
                        'Nivel 3
                        If curConf.deviceInfo.passL3Enable Then
                            accessText = My.Resources.StringResources.Pin
                            pinText = curConf.deviceInfo.passL3.Trim(Chr(0))
                        Else
                            accessText = My.Resources.StringResources.Confirmar
                            pinText = String.Empty
                        End If
                        clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pAddNeoAccessEntry("0003", My.Resources.StringResources.NivelDeAcceso & " 3", accessText, pinText)
                        myColectionData.Add("3", "3")
                        curConf = Nothing
                        clsNEOcGUI.frmMain.viewProps.viewNeoAccess.pDataRefreshed(myColectionData)
                        clsNEOcGUI.pHideWaitDialog()
                        myColectionData.Clear()
                    End If
                End If
            End If
            ' Runs on every pass that got the mutex, even when nothing was reloaded, so the wait
            ' dialog is always closed before the mutex is released.
            clsNEOcGUI.pHideWaitDialog()
            mutProcessingOther.ReleaseMutex()
        End If
        Exit Sub
ErrorHandler:
        ' Any error in the pass still closes the wait dialog and releases the mutex, so later
        ' timer passes are not blocked.
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub

End Module

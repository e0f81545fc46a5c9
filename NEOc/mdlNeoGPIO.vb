' Manages the GPIO list view of the active NEO controller. Editing a pin writes its direction to
' the device and flags the list for a rebuild. Starting and stopping refresh subscribe to or
' cancel GPIO status events and start or stop tmrNEOGpioDataRetrieval. hAPI_NEOGpioDataRetrieval
' holds mutProcessingOther while it rebuilds the visible list from the selected NEO's cached pin
' configuration, then hides the wait dialog.
Imports MELDAREL.Device.NEO240EN

Module mdlNeoGpio

    Friend Sub hGui_GpioEditFunction(id As String, func As String)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim result As MELDAREL.Device.NEO240EN.enRESULT_CODES
            Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            ' Direction defaults to 1 (input), so func text that matches neither resource string
            ' leaves the pin as an input; output is 0.
            Dim dir As Byte = 1
            If func = My.Resources.StringResources.Entrada Then
                dir = 1
            ElseIf func = My.Resources.StringResources.Salida Then
                dir = 0
            End If
            ' id must convert to a byte pin number, so "5" configures pin 5; CByte throws on
            ' non-numeric or out-of-range text.
            result = neo.DLLReference.foSetGPIOPinConfig(CByte(id), dir, 0, False)
            ' The result code is wrapped in a collection under the key "state", the same shape
            ' that fcCheckNeoMasterAvailable returns.
            pShowErrorDialog(New Collection From {{CInt(result), "state"}}, String.Empty)
            ' Flags the list so that a later data-retrieval pass redraws it with the new
            ' direction.
            clsNEOcGUI.frmMain.viewProps.viewGpioList.pNeedDataRefresh()
        End If
    End Sub

    Friend Sub hGui_GpioStartRefresh(waitTxt As String)
        ' Any failure, such as having no active NEO, skips to the next statement, so the timer
        ' still starts.
        On Error Resume Next
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        Dim neo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        neo.DLLReference.EventManagerActivateSubscription(NEO_EVENT_CLASS.GPIO_STATUS)
        tmrNEOGpioDataRetrieval.Start()
    End Sub

    Friend Sub hGui_GpioStopRefresh()
        On Error Resume Next
        ' Each lookup is guarded, so a missing controller or DLL reference skips the cancellation
        ' but the timer is still stopped.
        If General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER) IsNot Nothing Then
            If General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference IsNot Nothing Then
                General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.EventManagerCancelSubscription()
            End If
        End If
        tmrNEOGpioDataRetrieval.Stop()
    End Sub

    Friend Sub hAPI_NEOGpioDataRetrieval()
        On Error GoTo err_handler
        ' Waits at most 100 ms; if another operation holds the mutex, this pass exits without
        ' releasing it.
        If mutProcessingOther.WaitOne(100) = False Then
            Exit Sub
        End If
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            If clsNEOcGUI.frmMain.viewProps.viewGpioList IsNot Nothing AndAlso _
                clsNEOcGUI.frmMain.viewProps.viewGpioList.fbIsVisible Then
                ' When neoUpdateOther is set, this pass only flags the list and clears the flag,
                ' so the rebuild happens on a later pass.
                If neoUpdateOther Then
                    clsNEOcGUI.frmMain.viewProps.viewGpioList.pNeedDataRefresh()
                    neoUpdateOther = False
                ElseIf clsNEOcGUI.frmMain.viewProps.viewGpioList.fbNeedDataRefresh() Then
                    Dim coll As New Collection
                    Dim key As String = clsNEOcGUI.frmMain.viewProps.viewGpioList.fsGetShowItemKey
                    Dim eqp As IEquipment = Nothing
                    Dim neo As NEO = Nothing

                    If key IsNot Nothing AndAlso key <> String.Empty Then
                        eqp = General.Sistema.getEquipment(key)
                        ' An exact type comparison, so a subclass of NEO is not accepted and the
                        ' list stays empty.
                        If eqp IsNot Nothing AndAlso eqp.GetType() Is GetType(NEO) Then
                            neo = eqp
                        End If
                    End If
                    If neo IsNot Nothing AndAlso neo.DLLReference.NeoConfig.ioPins.gpio IsNot Nothing Then
                        With neo.DLLReference.NeoConfig.ioPins
                            For j As Integer = 0 To .gpio.Length() - 1
                                Dim pinNum As String
                                Dim pinId As String
                                Dim funcionTxt As String = String.Empty
                                Dim estadoTxt As String = String.Empty
                                ' For j = 0 this gives pin number "0001" and id "G01"; both are
                                ' 1-based.
                                pinNum = String.Format("{0:0000}", (j + 1))
                                pinId = String.Format("G{0:00}", j + 1)
                                If .gpio(j).dirOutput Then
                                    funcionTxt = My.Resources.StringResources.Salida
                                Else
                                    funcionTxt = My.Resources.StringResources.Entrada
                                End If
                                If .gpio(j).currValue Then
                                    estadoTxt = My.Resources.StringResources.Alto
                                Else
                                    estadoTxt = My.Resources.StringResources.Bajo
                                End If
                                clsNEOcGUI.frmMain.viewProps.viewGpioList.pAddGpioListEntry(pinNum, pinId, funcionTxt, estadoTxt)
                                ' Key and value are both the 1-based pin number, for example "1"
                                ' for the first pin.
                                coll.Add((j + 1).ToString(), (j + 1).ToString())
                            Next
                        End With
                    End If
                    ' Receives an empty collection when no NEO or gpio array was found.
                    clsNEOcGUI.frmMain.viewProps.viewGpioList.pDataRefreshed(coll)
                    clsNEOcGUI.pHideWaitDialog()
                    coll.Clear()
                End If
            End If
        End If
        ' Also runs on passes that did no rebuild, so the dialog from hGui_GpioStartRefresh closes
        ' on the first pass that gets the mutex.
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
        Exit Sub
' The error path also hides the dialog and releases the mutex, so a failure mid-rebuild does not
' block later passes.
err_handler:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub

End Module

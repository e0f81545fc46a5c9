' Turns the action editor's input into an encoded action for the active NEO controller, and
' exports the event configuration to a file. Both handlers first call fcCheckNeoMasterAvailable
' and stop with an error dialog unless its state is OK. hGui_EventsEditActionApply picks a builder
' on the active controller's DLLReference by matching type, and for some cases subtype, against
' resource strings. It then either writes the bytes to the controller as an edit of an existing
' action, or decodes them locally into the list row for a new one. hGui_EventsExportToFile keeps
' the chosen folder in the module field _eventFilesDir, so the next save dialog opens there, and
' chooses between the online export and the offline encoder by work mode and edit state.
Partial Module mdlEvents


    ''' <summary>
    ''' id is a numeric string: "0" adds a new action and 1 to 255 edits that action, while CByte
    ''' throws for text that is not numeric or is above 255. The meaning of each args position
    ''' depends on type. action is late-bound and must expose name, desc and id. If type, or a
    ''' Comando subtype, matches no case, iChanged stays False, so nothing is written and the editor
    ''' stays open.
    ''' </summary>
    Friend Sub hGui_EventsEditActionApply(id As String, type As String, subtype As String, action As Object, args As Object())

        Dim result As Collection
        Dim iChanged As Boolean = False
        result = fcCheckNeoMasterAvailable()
        If result("state") <> API_RESULT.OK Then
            pShowErrorDialog(result, "")
            Exit Sub

        End If

        If result("state") = API_RESULT.OK Then
            Dim bActionCode() As Byte = Nothing
            Select Case type
                Case My.Resources.StringResources.IniciarEmergencia  'accion entrar en emergencia
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionEnterEMG
                    iChanged = True

                Case My.Resources.StringResources.DetenerEmergencia  'accion salir de la emergencia
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionExitEMG
                    iChanged = True

                Case My.Resources.StringResources.DeshacerCambios  'accion deshacer cambios
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionUndoChanges
                    iChanged = True

                Case My.Resources.StringResources.Retardo

                    ' The delay is built by a shared builder on the NEO240EN type, not through the
                    ' active controller, and takes the first three args unchanged.
                    bActionCode = MELDAREL.Device.NEO240EN.fBuildActionDelay(args(0), args(1), args(2))
                    iChanged = True

                Case My.Resources.StringResources.NivelDeVolumen  'Nivel de volumen global
                    Dim vols As UInt16() = Nothing
                    Dim iVolIndex As UInt16 = 0
                    ' args(1) is copied into a UInt16 array sized to its length, and an empty
                    ' array gives a zero-length result. Each element is narrowed on assignment, so
                    ' a value outside 0..65535 throws OverflowException. The same copy pattern
                    ' repeats in the zone, GPIO and route cases below.
                    ReDim vols(args(1).length - 1)
                    For Each iVol As Object In args(1)
                        vols(iVolIndex) = args(1)(iVolIndex)
                        iVolIndex += 1
                    Next
                    ' With subtype Zona the array goes in the third builder argument and the
                    ' second is Nothing; any other subtype swaps them. args(0) is passed through
                    ' unchanged.
                    If subtype = My.Resources.StringResources.Zona Then

                        bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionVol(args(0), Nothing, vols)
                    Else
                        bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionVol(args(0), vols, Nothing)
                    End If
                    iChanged = True

                Case My.Resources.StringResources.CambioDeVolumen  'Incremento/Decremento Nivel de volumen global
                    Dim iVols As UInt16() = Nothing
                    Dim iVolIndex As UInt16 = 0
                    ReDim iVols(args(1).length - 1)
                    For Each iVol As Object In args(1)
                        iVols(iVolIndex) = args(1)(iVolIndex)
                        iVolIndex += 1
                    Next
                    ' Same placement as the volume level case: with Zona the array goes third, and
                    ' with anything else it goes second.
                    If subtype = My.Resources.StringResources.Zona Then
                        bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionVolIncr(args(0), Nothing, iVols)


                    Else
                        bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionVolIncr(args(0), iVols, Nothing)

                    End If
                    iChanged = True

                Case My.Resources.StringResources.Mute  'Accion Muting Zona/canal
                    Dim bZ As UInt16() = Nothing
                    Dim iZoneIndex As UInt16 = 0
                    ReDim bZ(args(1).length - 1)
                    For Each iZone As Object In args(1)
                        bZ(iZoneIndex) = args(1)(iZoneIndex)
                        iZoneIndex += 1
                    Next
                    ' Same Zona rule again: the list is passed third for Zona and second for any
                    ' other subtype.
                    If subtype = My.Resources.StringResources.Zona Then
                        bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionMute(args(0), Nothing, bZ)

                    Else
                        bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionMute(args(0), bZ, Nothing)

                    End If



                    iChanged = True

                Case My.Resources.StringResources.AccionEVACzonal  'Agrupacion de acciones  por zona (activacion evac)
                    Dim bZoneAction As UInt16() = Nothing
                    Dim iZoneActionIndex As UInt16 = 0
                    ReDim bZoneAction(args(1).length - 1)
                    For Each iZoneAction As Object In args(1)
                        bZoneAction(iZoneActionIndex) = args(1)(iZoneActionIndex)
                        iZoneActionIndex += 1
                    Next
                    ' This zonal case and the next two pass args(0) and the copied list straight
                    ' to their builders, with no subtype choice.
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionEvacZone(args(0), bZoneAction)
                    iChanged = True

                Case My.Resources.StringResources.AccionALERTzonal  'Agrupacion de acciones  por zona (activacion aviso)
                    Dim bZoneAction As UInt16() = Nothing
                    Dim iZoneActionIndex As UInt16 = 0
                    ReDim bZoneAction(args(1).length - 1)
                    For Each iZoneAction As Object In args(1)
                        bZoneAction(iZoneActionIndex) = args(1)(iZoneActionIndex)
                        iZoneActionIndex += 1
                    Next
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionAlertZone(args(0), bZoneAction)
                    iChanged = True

                Case My.Resources.StringResources.AccionEMGzonal  'Agrupacion de acciones  por zona (activacion EMG)
                    Dim bZoneAction As UInt16() = Nothing
                    Dim iZoneActionIndex As UInt16 = 0
                    ReDim bZoneAction(args(1).length - 1)
                    For Each iZoneAction As Object In args(1)
                        bZoneAction(iZoneActionIndex) = args(1)(iZoneActionIndex)
                        iZoneActionIndex += 1
                    Next
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionSetZoneEMG(args(0), bZoneAction)
                    iChanged = True

                Case My.Resources.StringResources.Comando
                    Dim buff As Byte() = Nothing
                    ' args(3) is converted to bytes only when args(0) equals the HEX resource
                    ' string. Otherwise buff stays Nothing and args(3) is passed to the builder
                    ' unconverted, which is why each port branch below has a text form and a byte
                    ' form.
                    If args(0) = My.Resources.StringResources.HEX Then
                        buff = ConvertHexCodes2Bytes(args(3))

                    End If
                    ' A subtype other than UDP or the two RS485 ports leaves iChanged False, so
                    ' nothing is saved and the editor stays open.
                    If subtype = My.Resources.StringResources.UDP Then
                        If buff Is Nothing Then
                            ' args(2) becomes the UShort first argument, and CUShort throws if it
                            ' is not numeric or falls outside 0..65535. args(1) is passed as the
                            ' second argument.
                            bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionUDPCmd(CUShort(args(2)),
                              args(1), args(3))

                        Else
                            bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionUDPCmd(CUShort(args(2)),
                                args(1), buff)
                        End If
                        iChanged = True

                    ElseIf subtype = My.Resources.StringResources.RS4851puertoPA Then
                        If buff Is Nothing Then
                            ' The text form for this port passes no flag, while its byte form
                            ' passes False; the other RS485 port passes True in both forms.
                            bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildAction485Cmd(args(3))


                        Else
                            bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildAction485Cmd(buff, False)

                        End If
                        iChanged = True

                    ElseIf subtype = My.Resources.StringResources.RS4851puertoVA Then     'commando COM

                        If buff Is Nothing Then
                            bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildAction485Cmd(args(3), True)

                        Else
                            bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildAction485Cmd(buff, True)

                        End If
                        iChanged = True

                    End If

                Case My.Resources.StringResources.GPIO
                    Dim iGPIos As UInt16() = Nothing
                    Dim iGPIoIndex As UInt16 = 0
                    ReDim iGPIos(args(1).length - 1)
                    For Each iGpio As Object In args(1)
                        iGPIos(iGPIoIndex) = args(1)(iGPIoIndex)
                        iGPIoIndex += 1
                    Next
                    ' GPIO, external fault and override all take args(0) plus the copied list, and
                    ' differ only in the builder called.
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionSetGPIO(args(0), iGPIos)
                    iChanged = True

                Case My.Resources.StringResources.AccionErrorExterno
                    Dim iGPIos As UInt16() = Nothing
                    Dim iGPIoIndex As UInt16 = 0
                    ReDim iGPIos(args(1).length - 1)
                    For Each iGpio As Object In args(1)
                        iGPIos(iGPIoIndex) = args(1)(iGPIoIndex)
                        iGPIoIndex += 1
                    Next
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionSetExternalFault(args(0), iGPIos)


                    iChanged = True

                Case My.Resources.StringResources.Override
                    Dim iGPIos As UInt16() = Nothing
                    Dim iGPIoIndex As UInt16 = 0
                    ReDim iGPIos(args(1).length - 1)
                    For Each iGpio As Object In args(1)
                        iGPIos(iGPIoIndex) = args(1)(iGPIoIndex)
                        iGPIoIndex += 1
                    Next
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionSetGPIO_Override(args(0), iGPIos)

                    iChanged = True

                Case My.Resources.StringResources.Mensaje
                    Dim bType As Byte = 1

                    Dim iMsgID As UInt16
                    ' bType is 1 unless args(3) converts to 2, so a value of 2 gives 2 while 0, 1
                    ' or 3 all give 1. When args(1) is True the message ID is forced to 0 and
                    ' args(0) is ignored; otherwise args(0) must convert to a UShort.
                    If CByte(args(3)) = 2 Then bType = 2
                    If CBool(args(1)) Then
                        iMsgID = 0
                    Else
                        iMsgID = CUShort(args(0))
                    End If
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionPlayMsg(args(2), iMsgID, bType)


                    iChanged = True

                Case My.Resources.StringResources.Rutar
                    Dim bRoutes As UInt16() = Nothing
                    Dim bRouteID As UInt16
                    ' args(0) is either the Ninguna resource string, which gives route 0, or text
                    ' whose part before the first colon is the numeric ID, so "12:Hall" gives 12.
                    ' Text without a colon is parsed whole, and a prefix that is not numeric makes
                    ' CUShort throw.
                    If args(0).ToString() = My.Resources.StringResources.Ninguna Then
                        bRouteID = 0

                    Else
                        bRouteID = CUShort(args(0).ToString.Split(":"c)(0))

                    End If
                    Dim iRIndex As UInt16 = 0
                    ReDim bRoutes(args(1).length - 1)
                    For Each iR As Object In args(1)
                        bRoutes(iRIndex) = args(1)(iRIndex)
                        iRIndex += 1
                    Next


                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionRoute(bRouteID, bRoutes)
                    iChanged = True
                Case My.Resources.StringResources.EjecutarAcciones
                    Dim bActions As UInt16() = Nothing
                    Dim iAIndex As UInt16 = 0
                    ' This case reads its list from args(0), not from args(1) as the other list
                    ' cases do.
                    ReDim bActions(args(0).length - 1)
                    For Each iR As Object In args(0)
                        bActions(iAIndex) = args(0)(iAIndex)
                        iAIndex += 1
                    Next
                    bActionCode = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionExeOtherActions(bActions)
                    iChanged = True

            End Select
            If iChanged Then
                ' id then selects edit for values above zero and add for zero.
                If CByte(id) > 0 Then            'edit
                    ' An edit is written to the controller at once, with the name and description
                    ' read late-bound from action.
                    result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetEditAction(CByte(id), bActionCode, action.name, action.desc)
                    ' The list is refreshed and the editor closed only when the state is OK. On any
                    ' other state the editor stays open with the user's input.
                    If result("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                        frmMain.viewProps.viewActionList.pNeedDataRefresh(False)
                        frmMain.viewProps.viewActionList.pCloseActionEditor()
                    End If
                    ' pShowErrorDialog receives the result whatever its state, including OK.
                    pShowErrorDialog(result, "")

                ElseIf CByte(id) = 0 Then      'add
                    ' A new action is not sent to the controller here. The bytes are packed with
                    ' the editor's name, desc and id into an sT_ACTION and turned back into an
                    ' action object by fDecodeAction, so the list row shows the decoded encoding.
                    ' Reassigning the ByVal parameter action only changes the local copy.
                    Dim sAct As MELDAREL.Device.NEO240EN.sT_ACTION
                    sAct.action = bActionCode
                    sAct.name = action.name
                    sAct.desc = action.desc
                    sAct.id = action.id
                    action = MELDAREL.Device.NEO240EN.fDecodeAction(sAct)
                    frmMain.viewProps.viewActionList.pUpdateEditRowAction(action)
                    frmMain.viewProps.viewActionList.pCloseActionEditor()

                End If

            End If

        End If


    End Sub
    Friend Sub hGui_EventsExportToFile()
        Dim result As Collection
        result = fcCheckNeoMasterAvailable()
        If result("state") <> API_RESULT.OK Then
            pShowErrorDialog(result, "")
            Exit Sub

        End If
        ' The dialog opens in the folder of the last confirmed save, kept in the module field
        ' _eventFilesDir.
        Dim saveFileDialog As System.Windows.Forms.SaveFileDialog = New SaveFileDialog()

        saveFileDialog.InitialDirectory = _eventFilesDir


        If saveFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The folder is stored as soon as the user confirms and before the export runs, so a
            ' failed export still updates it.
            _eventFilesDir = IO.Path.GetDirectoryName(saveFileDialog.FileName)
            ' Only an online controller with no event edit in progress is exported through
            ' foExportEventConfiguration. Offline work, or online work during an event edit, goes
            ' through fEncodeOfflineEventManager instead.
            If Sistema.WorkMode = Sys.WorkingMode.OnLine And Not Sistema.EventEditActive Then
                result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foExportEventConfiguration(saveFileDialog.FileName)
            Else
                result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fEncodeOfflineEventManager(saveFileDialog.FileName)

            End If
            ' Any state other than OK shows the error dialog, while OK shows the localized success
            ' message under the OEM application name.
            If result("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                pShowErrorDialog(result, "")
            Else
                foShowOkDialog(My.Resources.StringResources.EventosExportadosOk, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
            End If

        End If


        ' Disposal runs whether the dialog was confirmed or cancelled.
        saveFileDialog.Dispose()

    End Sub
End Module

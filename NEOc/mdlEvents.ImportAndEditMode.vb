' Runs the event-manager commands behind the GUI: importing an event file, resetting events to
' factory state, and entering or leaving edit mode. It also holds helpers that turn an action
' object into display text and that find which enabled events use a given trigger, condition or
' action. Each command handler first calls fcCheckNeoMasterAvailable and stops with
' pShowErrorDialog unless its "state" is API_RESULT.OK. It then calls the active controller's
' DLLReference and checks the returned Collection's "state" against NEO240EN.NEO_RESULT.OK. After
' a change, visible list views are marked for refresh, and edit-mode changes end in
' pUpdateSystemEventsEditMode, which stores the device's edit state in
' General.Sistema.EventEditActive before pUpdateEventEditModeFormsState applies it to the forms.
Imports MELDAREL.Device

Partial Module mdlEvents

    'Event editing
    Friend Sub hGui_EventsImportFromFile()
        'El comando se envía a Neo Master-----------------------------------------------------------
        Dim col As Collection
        Dim frmFileOpen As OpenFileDialog
        Dim msgText As String = String.Empty

        ' The master is checked before any dialog is created, so the early Exit Sub leaves nothing
        ' to dispose; the whole result Collection goes to pShowErrorDialog so it can show the
        ' error details.
        col = fcCheckNeoMasterAvailable()
        If col("state") <> API_RESULT.OK Then
            pShowErrorDialog(col, "")
            Exit Sub
        End If


        'Buscamos el fichero-------------------------------------------------------------------------
        frmFileOpen = New OpenFileDialog
        ' _eventFilesDir is module-level state shared across calls, so the dialog reopens in the
        ' folder of the last confirmed import.
        frmFileOpen.InitialDirectory = _eventFilesDir
        ' Cancelling the file dialog skips the import but still falls through to the Dispose at
        ' the end.
        If (frmFileOpen.ShowDialog() = DialogResult.OK) Then

            'Importamos----------------------------------------------------------------------------
            If (General.Sistema.WorkMode = Sys.WorkingMode.Online) Then
                ' Online and offline modes show different warning texts, but both need the same
                ' Yes answer to go on.
                msgText = My.Resources.StringResources.EventoImportarAviso
            Else
                msgText = My.Resources.StringResources.EventoImportarAvisoOffline
            End If
            ' Only a Yes answer remembers the folder and sends anything; No leaves _eventFilesDir
            ' and the device untouched.
            If clsNEOcGUI.foShowYesNoDialog(msgText, STR_APP_NAME, clsFrmDialog.Image.Question, "", False, False, "", False) = DialogResult.Yes Then

                'guardamos la ruta de búsqueda
                _eventFilesDir = IO.Path.GetDirectoryName(frmFileOpen.FileName)

                'se envía el comando----------------------------------------------------------------
                If General.Sistema.EventEditActive _
                Or (General.Sistema.WorkMode = Sys.WorkingMode.Offline) Then
                    col = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fDecodeOfflineEventManager(frmFileOpen.FileName)
                    pFixEvents()
                Else
                    col = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foImportEventConfiguration(frmFileOpen.FileName)
                End If
                ' The DLL results are compared with NEO240EN.NEO_RESULT, a different enum from the
                ' API_RESULT used for the availability check.
                If col("state") <> NEO240EN.NEO_RESULT.OK Then
                    pShowErrorDialog(col, "")

                Else
                    ' On success a confirmation is shown first, and then only the list views that
                    ' are visible are marked to reload their data; hidden views are not touched
                    ' here.
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.EventosImportadosOk, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
                    If clsNEOcGUI.frmMain.viewProps.viewActionList.fbIsVisible() Then clsNEOcGUI.frmMain.viewProps.viewActionList.pNeedDataRefresh(False)
                    If clsNEOcGUI.frmMain.viewProps.viewConditionList.fbIsVisible() Then clsNEOcGUI.frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
                    If clsNEOcGUI.frmMain.viewProps.viewTriggerList.fbIsVisible() Then clsNEOcGUI.frmMain.viewProps.viewTriggerList.pNeedDataRefresh(False)
                    If clsNEOcGUI.frmMain.viewProps.viewEventList.fbIsVisible() Then clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh(False)
                End If
            End If
        End If
        ' Reached on every path after the dialog was created, whether the user picked a file or
        ' not.
        frmFileOpen.Dispose()
        frmFileOpen = Nothing
    End Sub

    ''' <summary>
    ''' Asks for confirmation and then sends the events factory reset to the active controller in
    ''' any work mode, refreshing the visible event views afterwards; unlike the import, no success
    ''' dialog is shown.
    ''' </summary>
    Friend Sub hGui_EventsFactoryReset()
        'El comando se envía a Neo Master-----------------------------------------------------------
        Dim col As Collection
        Dim msgText As String = String.Empty

        col = fcCheckNeoMasterAvailable()
        If col("state") <> API_RESULT.OK Then
            pShowErrorDialog(col, "")
            Exit Sub
        End If

        'Confirmación----------------------------------------------------------------
        msgText = My.Resources.StringResources.AvisoEventosBorrarTodo
        ' Nothing is sent unless the user answers Yes to the delete-all warning.
        If clsNEOcGUI.foShowYesNoDialog(msgText, STR_APP_NAME, clsFrmDialog.Image.Question, "", False, False, "", False) = DialogResult.Yes Then
            'se envía el comando----------------------------------------------------------------
            col = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetEventsFactoryReset()
            If col("state") <> NEO240EN.NEO_RESULT.OK Then
                pShowErrorDialog(col, "")
                ' On failure the refresh is skipped, so the views keep showing the data they had
                ' before the reset.
                Exit Sub
            Else
                'Se actualiza la pantalla------------------------------------------------------------
                If clsNEOcGUI.frmMain.viewProps.viewActionList.fbIsVisible() Then clsNEOcGUI.frmMain.viewProps.viewActionList.pNeedDataRefresh(False)
                If clsNEOcGUI.frmMain.viewProps.viewConditionList.fbIsVisible() Then clsNEOcGUI.frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
                If clsNEOcGUI.frmMain.viewProps.viewTriggerList.fbIsVisible() Then clsNEOcGUI.frmMain.viewProps.viewTriggerList.pNeedDataRefresh(False)
                If clsNEOcGUI.frmMain.viewProps.viewEventList.fbIsVisible() Then clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The enter command returns no result here; the edit state is read back from the device
    ''' afterwards, so the UI follows what the controller reports rather than assuming the call
    ''' worked.
    ''' </summary>
    Friend Sub hGui_EnterEventsEditMode()
        'El comando se envía a Neo Master-----------------------------------------------------------
        Dim col As Collection

        col = fcCheckNeoMasterAvailable()
        If col("state") <> API_RESULT.OK Then
            pShowErrorDialog(col, "")
            Exit Sub
        End If

        General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.sEventManagerEnterEditorMode()
        pUpdateSystemEventsEditMode()
    End Sub

    ''' <summary>
    ''' Leaves edit mode, keeping or discarding the changes according to confirmChanges, after
    ''' emptying all four event grids.
    ''' </summary>
    Friend Sub hGui_ExitEventsEditMode(ByVal confirmChanges As Boolean)

        'El comando se envía a Neo Master-----------------------------------------------------------
        Dim col As Collection

        col = fcCheckNeoMasterAvailable()
        If col("state") <> API_RESULT.OK Then
            pShowErrorDialog(col, "")
            Exit Sub
        End If

        ' Pending cell edits in all four grids are cancelled first, so a half-typed value is
        ' dropped instead of being committed, and the lists are emptied before the device leaves
        ' edit mode.
        clsNEOcGUI.frmMain.viewProps.viewEventList.frmEventStatusListDatagrid.dgvShowInfo.CancelEdit()
        clsNEOcGUI.frmMain.viewProps.viewTriggerList.frmTriggerListDatagrid.dgvShowInfo.CancelEdit()
        clsNEOcGUI.frmMain.viewProps.viewConditionList.frmConditionListDatagrid.dgvShowInfo.CancelEdit()
        clsNEOcGUI.frmMain.viewProps.viewActionList.frmActionListDatagrid.dgvShowInfo.CancelEdit()

        ' All four lists are cleared whether or not they are visible, unlike the refresh calls
        ' elsewhere, which only reach visible views.
        clsNEOcGUI.frmMain.viewProps.viewEventList.pClearList()
        clsNEOcGUI.frmMain.viewProps.viewTriggerList.pClearList()
        clsNEOcGUI.frmMain.viewProps.viewConditionList.pClearList()
        clsNEOcGUI.frmMain.viewProps.viewActionList.pClearList()

        ' confirmChanges is passed through unchanged; the caller decides whether the edits are
        ' kept.
        col = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foEventManagerExitEditorMode(confirmChanges)
        If col("state") <> NEO240EN.NEO_RESULT.OK Then
            pShowErrorDialog(col, "")
        End If
        ' Runs even when the exit command failed, so EventEditActive and the forms always reflect
        ' the state the device reports.
        pUpdateSystemEventsEditMode()
    End Sub

    ''' <summary>
    ''' Copies the active controller's edit-mode flag into General.Sistema.EventEditActive and then
    ''' updates the forms; with no General.Sistema it does nothing at all, not even the form update.
    ''' </summary>
    Friend Sub pUpdateSystemEventsEditMode()
        '(el método EventManagerEditModeActive chequea internamente el simulador)
        If General.Sistema IsNot Nothing Then
            ' With no active controller the flag is forced to False, so the forms fall back to
            ' read-only.
            If General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER) IsNot Nothing Then
                General.Sistema.EventEditActive = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.EventManagerEditModeActive
            Else
                General.Sistema.EventEditActive = False
            End If
            pUpdateEventEditModeFormsState()

        End If
    End Sub

    ''' <summary>
    ''' Combines the edit-mode flag with the current user's permissions and pushes the result to the
    ''' main form and to one visible list view.
    ''' </summary>
    Friend Sub pUpdateEventEditModeFormsState()
        Dim auth As Boolean = False

        ' bVAevents chooses which permission governs editing, VAS_Conf when set and PAS_Conf
        ' otherwise.
        If bVAevents Then
            auth = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
        Else
            auth = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf)
        End If

        ' The main form's edit-mode controls use the DEV_Conf permission and the raw edit flag,
        ' not the auth value computed above.
        clsNEOcGUI.frmMain.pSetEventsEditModeControlsState(clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf), General.Sistema.EventEditActive)

        ' Only the first visible view in the order Event, Trigger, Condition, Action is updated;
        ' it becomes editable only when edit mode is active and auth is True, e.g. active with no
        ' permission gives False.
        If clsNEOcGUI.frmMain.viewProps.viewEventList.fbIsVisible() Then
            clsNEOcGUI.frmMain.viewProps.viewEventList.pUpdateEditMode(General.Sistema.EventEditActive And auth)
        ElseIf clsNEOcGUI.frmMain.viewProps.viewTriggerList.fbIsVisible() Then
            clsNEOcGUI.frmMain.viewProps.viewTriggerList.pUpdateEditMode(General.Sistema.EventEditActive And auth)
        ElseIf clsNEOcGUI.frmMain.viewProps.viewConditionList.fbIsVisible() Then
            clsNEOcGUI.frmMain.viewProps.viewConditionList.pUpdateEditMode(General.Sistema.EventEditActive And auth)
        ElseIf clsNEOcGUI.frmMain.viewProps.viewActionList.fbIsVisible() Then
            clsNEOcGUI.frmMain.viewProps.viewActionList.pUpdateEditMode(General.Sistema.EventEditActive And auth)
        End If
    End Sub

    ''' <summary>
    ''' Maps an action to its type label by exact runtime type comparison; RS485 and UDP commands
    ''' share the same label and are told apart by fsGetActionSubtype. A type with no branch returns
    ''' Nothing, and a Nothing action throws on GetType.
    ''' </summary>
    Private Function fsGetActionType(ByVal action As Object) As String
        Dim result As String = Nothing
        Dim aType As Type

        aType = action.GetType

        If aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Command_RS485) Then
            result = My.Resources.StringResources.Comando

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Command_UDP) Then
            result = My.Resources.StringResources.Comando

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Delay) Then
            result = My.Resources.StringResources.Retardo

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Enter_EMG) Then
            result = My.Resources.StringResources.IniciarEmergencia

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Exit_EMG) Then
            result = My.Resources.StringResources.DetenerEmergencia

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Execute_Other_Actions) Then
            result = My.Resources.StringResources.EjecutarAcciones

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_GPIO) Then
            ' The same GPIO type yields two labels depending only on whether override is Nothing.
            If CType(action, MELDAREL.Device.NEO240EN.sT_Action_GPIO).override Is Nothing Then 'override = automático
                result = My.Resources.StringResources.GPIO
            Else
                result = My.Resources.StringResources.Override
            End If

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Set_External_Fault) Then
            result = My.Resources.StringResources.AccionErrorExterno

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Play_Msg) Then
            result = My.Resources.StringResources.Mensaje

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Route) Then
            result = My.Resources.StringResources.Rutar

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Undo_Changes) Then
            result = My.Resources.StringResources.DeshacerCambios

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Volume) Then
            result = My.Resources.StringResources.NivelDeVolumen

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr) Then
            result = My.Resources.StringResources.CambioDeVolumen

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Mute) Then
            result = My.Resources.StringResources.Mute

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Alert_Zone) Then
            result = My.Resources.StringResources.AccionALERTzonal

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Evac_Zone) Then
            result = My.Resources.StringResources.AccionEVACzonal

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Set_Zone_EMG) Then
            result = My.Resources.StringResources.AccionEMGzonal

        End If

        Return result
    End Function

    ''' <summary>
    ''' Gives a second label for the few action kinds that have one; every other type, including
    ''' ones with no branch such as sT_Action_Set_External_Fault, falls to String.Empty rather than
    ''' Nothing.
    ''' </summary>
    Private Function fsGetActionSubtype(ByVal action As Object) As String
        Dim result As String = Nothing
        Dim aType As Type

        aType = action.GetType

        If aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Command_RS485) Then
            ' portVA is read late-bound on the Object parameter; True selects the VA port text and
            ' False the PA port text.
            If action.portVA Then
                result = My.Resources.StringResources.RS4851puertoVA
            Else
                result = My.Resources.StringResources.RS4851puertoPA
            End If

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Command_UDP) Then
            result = My.Resources.StringResources.UDP

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Delay) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Enter_EMG) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Exit_EMG) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Execute_Other_Actions) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_GPIO) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Play_Msg) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Route) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Undo_Changes) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Volume) Then
            ' Volume, Volume_Incr and Mute share one rule: a Nothing sources field means the
            ' action targets zones, otherwise sources.
            If CType(action, MELDAREL.Device.NEO240EN.sT_Action_Volume).sources Is Nothing Then
                result = My.Resources.StringResources.Zona
            Else
                result = My.Resources.StringResources.Fuente
            End If

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr) Then
            If CType(action, MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr).sources Is Nothing Then
                result = My.Resources.StringResources.Zona
            Else
                result = My.Resources.StringResources.Fuente
            End If

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Mute) Then
            If CType(action, MELDAREL.Device.NEO240EN.sT_Action_Mute).sources Is Nothing Then
                result = My.Resources.StringResources.Zona
            Else
                result = My.Resources.StringResources.Fuente
            End If

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Alert_Zone) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Evac_Zone) Then
            result = String.Empty

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Set_Zone_EMG) Then
            result = String.Empty

        Else
            result = String.Empty
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the info text of the action; sT_Action_Set_External_Fault and any other type without
    ''' a branch return Nothing.
    ''' </summary>
    Private Function fsGetActionArgument(ByVal action As Object) As String
        Dim result As String = Nothing
        Dim aType As Type

        aType = action.GetType

        If aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Command_RS485) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Command_RS485).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Command_UDP) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Command_UDP).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Delay) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Delay).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Enter_EMG) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Enter_EMG).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Exit_EMG) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Exit_EMG).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Execute_Other_Actions) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Execute_Other_Actions).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_GPIO) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_GPIO).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Play_Msg) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Play_Msg).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Route) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Route).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Undo_Changes) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Undo_Changes).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Volume) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Volume).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Mute) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Mute).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Alert_Zone) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Alert_Zone).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Evac_Zone) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Evac_Zone).info

        ElseIf aType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_Set_Zone_EMG) Then
            result = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Set_Zone_EMG).info

        End If

        Return result
    End Function

    ''' <summary>
    ''' Turns the symbolic condition expression into words, e.g. "a&amp;!b" becomes "a AND  NOT b"
    ''' after the replacements and "a AND NOT b" after the double-space pass. Parentheses are padded
    ''' without a final trim, so "(a)" returns " ( a ) ". A Nothing input is returned as Nothing.
    ''' </summary>
    Public Function ConvertCond2Text(ByVal txt As String) As String
        If txt IsNot Nothing Then
            txt = txt.Trim
            txt = txt.Replace("&", " AND ")
            txt = txt.Replace("|", " OR ")
            txt = txt.Replace("!", " NOT ")
            txt = txt.Replace("(", " ( ")
            txt = txt.Replace(")", " ) ")
            txt = txt.Replace("  ", " ")
            txt = txt.Replace("   ", " ")
        End If
        Return txt
    End Function

    ''' <summary>
    ''' Returns the enabled events that depend on a trigger, keyed by event id text. The trigger id
    ''' string is converted with CByte, so it must be a number from 0 to 255. A condition uses the
    ''' trigger when its expression contains the trigger code, compared case-insensitively, and an
    ''' event uses the condition through cond_in or cond_out.
    ''' </summary>
    Private Function fcTriggerUsedByEnabledEvents(ByVal id As String) As Collection
        Dim col As New Collection
        Dim status As MELDAREL.Device.NEO240EN.sNEO240EN_EVENTS_STATUS
        Dim item As MELDAREL.Device.NEO240EN.sT_EVENT
        Dim itemT As MELDAREL.Device.NEO240EN.sT_TRIGGER
        Dim itemE As MELDAREL.Device.NEO240EN.sT_CONDITION

        ' If the master is unavailable the empty Collection is returned, which looks the same to
        ' the caller as a trigger that no enabled event uses.
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            'Se actualiza el estado local-------------------------------------------------------------
            status = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events

            ' Each of tInstalled, cInstalled and eInstalled may be Nothing and is checked before
            ' being walked.
            If status.tInstalled IsNot Nothing Then
                For Each itemT In status.tInstalled
                    If itemT.id = CByte(id) _
                    AndAlso itemT.in_use _
                    AndAlso status.cInstalled IsNot Nothing Then
                        For Each itemE In status.cInstalled
                            'El trigger está asociado a la condición
                            If itemE.expr.ToUpper.Contains(itemT.code.ToUpper) _
                            AndAlso itemE.in_use _
                            AndAlso status.eInstalled IsNot Nothing Then
                                For Each item In status.eInstalled
                                    If item.enabled _
                                    AndAlso ((item.cond_in = itemE.id) _
                                    Or (item.cond_out = itemE.id)) Then
                                        ' One event can be reached through several conditions that
                                        ' share the trigger, so the key is checked before Add,
                                        ' which would otherwise throw on a duplicate key.
                                        If Not col.Contains(item.id.ToString) Then col.Add(item.id, item.id.ToString)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
            status = Nothing

        End If

        Return col
    End Function

    ''' <summary>
    ''' Returns the enabled events whose cond_in or cond_out is the given condition, keyed by event
    ''' id text; the result is empty when the condition is missing or not in use.
    ''' </summary>
    Private Function fcConditionUsedByEnabledEvents(ByVal id As Byte) As Collection
        Dim col As New Collection
        Dim status As MELDAREL.Device.NEO240EN.sNEO240EN_EVENTS_STATUS
        Dim item As MELDAREL.Device.NEO240EN.sT_EVENT
        Dim itemE As MELDAREL.Device.NEO240EN.sT_CONDITION

        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            'Se actualiza el estado local-------------------------------------------------------------
            status = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events

            If status.cInstalled IsNot Nothing Then
                For Each itemE In status.cInstalled
                    If itemE.id = id Then
                        If itemE.in_use _
                        AndAlso status.eInstalled IsNot Nothing Then
                            For Each item In status.eInstalled
                                If item.enabled _
                                AndAlso ((item.cond_in = itemE.id) _
                                Or (item.cond_out = itemE.id)) Then
                                    ' Only one condition is processed, so each event is added at
                                    ' most once, as long as event ids in eInstalled are distinct.
                                    col.Add(item.id, item.id.ToString)
                                End If
                            Next
                        End If
                        ' Stops at the first condition with the matching id; later entries with
                        ' the same id are never checked.
                        Exit For
                    End If
                Next
            End If
            status = Nothing

        End If

        Return col
    End Function

    ''' <summary>
    ''' Returns the enabled events whose actions array contains the given action id, keyed by event
    ''' id text, using the first installed action with that id only.
    ''' </summary>
    Private Function fcActionUsedByEnabledEvents(ByVal id As Byte) As Collection
        Dim col As New Collection
        Dim status As MELDAREL.Device.NEO240EN.sNEO240EN_EVENTS_STATUS
        Dim item As MELDAREL.Device.NEO240EN.sT_EVENT
        Dim itemA As MELDAREL.Device.NEO240EN.sT_ACTION

        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            'Se actualiza el estado local-------------------------------------------------------------
            status = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events

            If status.aInstalled IsNot Nothing Then
                For Each itemA In status.aInstalled
                    If itemA.id = id Then
                        If itemA.in_use _
                        AndAlso status.eInstalled IsNot Nothing Then
                            For Each item In status.eInstalled
                                If item.enabled _
                                AndAlso (Array.IndexOf(item.actions, id) > -1) Then
                                    col.Add(item.id, item.id.ToString)
                                End If
                            Next
                        End If
                        ' As with conditions, the search ends at the first action with the
                        ' matching id whether or not it is in use.
                        Exit For
                    End If
                Next
            End If
            status = Nothing

        End If

        Return col
    End Function

End Module

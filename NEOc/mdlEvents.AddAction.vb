' Turns one typed action object into a byte buffer for the active NEO controller and stores it
' there, either as a new action or over an existing one. The controller availability check comes
' first; nothing else runs unless it reports OK. The action's runtime type picks a builder method,
' the name and description are validated, and the buffer is sent as an add or an edit. The action
' list is then flagged for refresh and the result dialog is shown. When no buffer is built, a
' MISSING_PARAMETERS result is shown instead.
Imports MELDAREL.Device.NEO240EN
Imports System.ComponentModel

Partial Module mdlEvents
#Region "Actions"

	'@DOC
	'Description: Function to add a new Action to NEO240
	'Parameters:
	'	- id: If 0 or empty then the system asign automatically the first free ID
	'	- name: Action name
	'	- desc: Action description
	'   - type: The device type
	'	- action: Action to add
	Friend Sub hGui_EventsAddAction(ByVal id As String, ByVal name As String, ByVal desc As String, ByVal type As String, ByVal subtype As String, ByVal action As Object)
		' nResult holds the availability result first and is later replaced by the add/edit
		' result, so its "state" key feeds the error dialog at the end.
		Dim nResult As Collection = mdlMain.fcCheckNeoMasterAvailable()
		Dim buffer_action As Byte()

		If nResult("state") = mdlMain.API_RESULT.OK Then
			'0 is for auto-assign
			If IsNothing(id) Then
				' Both Nothing and an empty string become "0", which later selects the add path
				' instead of edit.
				id = "0"
			ElseIf id = String.Empty Then
				id = "0"
			End If

			' Only the exact runtime type matches a Case. Because action is declared As Object,
			' every member access below is late bound and resolved at runtime.
			Select Case action.GetType()
				Case GetType(sT_Action_Volume)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionVol(action.vol, action.sources, action.zones)
				Case GetType(sT_Action_Volume_Incr)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionVolIncr(action.vol_incr, action.sources, action.zones)
				Case GetType(sT_Action_Mute)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionMute(action.mute, action.sources, action.zones)
				Case GetType(sT_Action_Command_RS485)
					' If the command is not text and cmd_bin is Nothing, buffer_action stays
					' Nothing and the MISSING_PARAMETERS branch handles it.
					If action.is_text_cmd Then
						buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildAction485Cmd(action.cmd_text, action.portVa)
					ElseIf action.cmd_bin IsNot Nothing Then
						buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildAction485Cmd(action.cmd_bin, action.portVa)
					End If
				Case GetType(sT_Action_Command_UDP)
					If action.is_text_cmd Then
						buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionUDPCmd(action.port, action.ip, action.cmd_text)
					ElseIf action.cmd_bin IsNot Nothing Then
						buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionUDPCmd(action.port, action.ip, action.cmd_bin)
					End If
				Case GetType(sT_Action_GPIO)
					' The type argument, not the action object, decides between the override
					' builder and the plain GPIO builder.
					If type = My.Resources.StringResources.Override Then
						Dim v_override() As UShort = Nothing
						If action.override IsNot Nothing Then
							' Copies the list element by element into a UShort array. A length of
							' 3 gives indices 0 to 2, and a Nothing list passes Nothing to the
							' builder.
							ReDim v_override(action.override.length - 1)
							For i As Integer = 0 To action.override.length - 1 Step 1
								v_override(i) = action.override(i)
							Next
						End If
						buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionSetGPIO_Override(action.value, v_override)
					Else
						Dim v_gpio() As UShort = Nothing
						If action.gpio IsNot Nothing Then
							' Same copy as for override, but from the gpio list.
							ReDim v_gpio(action.gpio.length - 1)
							For i As Integer = 0 To action.gpio.length - 1 Step 1
								v_gpio(i) = action.gpio(i)
							Next
						End If
						buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionSetGPIO(action.value, v_gpio)
					End If
				Case GetType(sT_Action_Set_External_Fault)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionSetExternalFault(action.enable, action.errors)
				Case GetType(sT_Action_Play_Msg)
					' In loop mode the builder gets 0 repetitions, so action.repetitions is
					' ignored, e.g. 5 repetitions with loopMode set still sends 0.
					If action.loopMode Then
						buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionPlayMsg(action.msgId, 0, action.playerSlot)
					Else
						buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionPlayMsg(action.msgId, action.repetitions, action.playerSlot)
					End If
				Case GetType(sT_Action_Route)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionRoute(action.source, action.zones)
				Case GetType(sT_Action_Execute_Other_Actions)
					Dim v_other() As UShort = Nothing
					If action.actions IsNot Nothing Then
						' Action references are copied into a UShort array, and a Nothing list
						' passes Nothing to the builder.
						ReDim v_other(action.actions.length - 1)
						For i As Integer = 0 To action.actions.length - 1 Step 1
							v_other(i) = action.actions(i)
						Next
					End If
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionExeOtherActions(v_other)
				Case GetType(sT_Action_Delay)
					' This builder is called on the module itself, not on the active controller's
					' DLLReference, so no controller lookup is done here.
					buffer_action = MELDAREL.Device.NEO240EN.fBuildActionDelay(action.hours, action.minutes, action.seconds)
				Case GetType(sT_Action_Enter_EMG)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionEnterEMG()
				Case GetType(sT_Action_Exit_EMG)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionExitEMG()
				Case GetType(sT_Action_Undo_Changes)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionUndoChanges()
				Case GetType(sT_Action_Evac_Zone)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionEvacZone(action.enable, action.zones)
				Case GetType(sT_Action_Alert_Zone)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionAlertZone(action.enable, action.zones)
				Case GetType(sT_Action_Set_Zone_EMG)
					buffer_action = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildActionSetZoneEMG(action.enable, action.zones)
			End Select

			' A Nothing buffer means either no Case matched or a command action had no usable text
			' or binary data.
			If buffer_action IsNot Nothing Then

				Dim is_new_act As Boolean = False
				' The name and description are passed through the NEO string validator before
				' being sent, and the validated values replace the originals.
				name = mdlMain.fsValidateStringForNEO(name)
				desc = mdlMain.fsValidateStringForNEO(desc)

				' Any id other than "0" edits that action; "0" adds a new one and lets the
				' controller assign the id.
				If id <> "0" Then
					nResult = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetEditAction(id, buffer_action, name, desc)
				Else
					nResult = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetAddAction(buffer_action, name, desc)
					is_new_act = True
				End If

				' The refresh runs whatever the add or edit returned, and is_new_act tells the
				' list whether a new action was created.
				clsNEOcGUI.frmMain.viewProps.viewActionList.pNeedDataRefresh(is_new_act)
				mdlMain.pShowErrorDialog(nResult)
			Else
				' Clearing first removes the OK state left from the availability check, so the
				' dialog shows only MISSING_PARAMETERS.
				nResult.Clear()
				nResult.Add(mdlMain.API_RESULT.MISSING_PARAMETERS, "state")
				mdlMain.pShowErrorDialog(nResult)
			End If

		End If
	End Sub

#End Region


End Module

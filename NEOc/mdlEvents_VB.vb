' Connects the event screens to the event manager of the active NEO controller. Starting
' management subscribes to event and audio-record updates and starts a timer. Each timer tick
' rebuilds any visible event, trigger, condition or action list that is flagged for refresh, and
' updates the active-state marks. The delete, enable, add and edit handlers check the controller,
' sort the chosen events into groups, confirm with dialogs, and send the change through the
' controller DLL. They then flag the event list so the next tick redraws it. bVAevents is set when
' management starts and decides how VA events are treated in the later handlers.
Imports MELDAREL.Device
Imports MELDAREL.Device.NEO240EN

Partial Module mdlEvents
    Public Const cEV_REPLACE_BUTTON_VISIBLE As Boolean = False
    Public Const cEV_PA_DEFAULT_PRIO As Integer = 50
    Public Const cEV_VA_DEFAULT_PRIO As Integer = 10
    ''' <summary>
    ''' Set only by hGui_EventsStartEventManagement, and only when the controller is reachable;
    ''' otherwise the value from the previous start stays. When False, delete and enable set VA
    ''' events apart and list them in a warning. hGui_EventsEditEventStart also uses it to pick
    ''' which conditions to offer.
    ''' </summary>
    Private bVAevents As Boolean = False
    Private _eventFilesDir As String = mdlProjectManagement.DEFAULT_EVENT_CFG_FULLPATH

    Friend Sub hGui_EventsStartEventManagement(isVA As Boolean, waitTxt As String)
        ' The wait dialog stays open until a timer tick has filled a list or found the controller
        ' unavailable. Each of those paths calls pHideWaitDialog.
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)

        ' fcCheckNeoMasterAvailable returns a Collection whose "state" item is compared with
        ' API_RESULT.OK. The same check opens every handler in this module.
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            ' Both subscriptions are activated with the same argument, so event and audio-record
            ' updates start together.
            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.EventManagerActivateSubscription(60)
            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.AudioRecordsActivateSubscription(60)
            bVAevents = isVA
        End If

        ' The timer starts even when the controller is unavailable. Its first tick then finds the
        ' controller missing and closes the wait dialog.
        tmrNEOEventsDataRetrieval.Start()
    End Sub

    ''' <summary>
    ''' Subscriptions are cancelled only when the controller answers, but the timer always stops, so
    ''' no more ticks refill the lists.
    ''' </summary>
    Friend Sub hGui_EventsStopEventManagement()
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.EventManagerCancelSubscription()
            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.AudioRecordsCancelSubscription()
        End If
        tmrNEOEventsDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Tick of tmrNEOEventsDataRetrieval: fills the visible event, trigger, condition and action
    ''' lists from the event manager of the active controller when they ask for a refresh.
    ''' </summary>
    Friend Sub hAPI_NEOEventsDataRetrieval()
        ' A Static local keeps its value between calls. A tick that arrives while an earlier one
        ' is still running, for example while a dialog pumps messages, returns at once. Finally
        ' resets the flag, so an exception cannot leave it set.
        Static processing As Boolean = False
        If processing Then Exit Sub
        processing = True
        Try
            ' Exit Try still runs the Finally block, so the reentry flag is cleared on this early
            ' exit.
            If fcCheckNeoMasterAvailable()("state") <> API_RESULT.OK Then
                clsNEOcGUI.pHideWaitDialog()
                Exit Try
            End If
            Dim dll As NEO240EN = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference
            ' If the controller data is not current, the tick does nothing and leaves the wait
            ' dialog open. A later tick builds the lists once the data is current.
            If Not dll.OnDate(NEO240EN.NEO_DATA_VERSIONS.ALL) Then Exit Try
            Dim evs As NEO240EN.sNEO240EN_EVENTS_STATUS = dll.NeoConfig.events
            Dim ids As Collection
            With clsNEOcGUI.frmMain.viewProps
                ' The flag is consumed once. It is cleared, and every list that exists is marked,
                ' so the blocks below rebuild each visible one in this same tick.
                If neoUpdateEvents Then
                    neoUpdateEvents = False
                    If .viewEventList IsNot Nothing Then .viewEventList.pNeedDataRefresh()
                    If .viewTriggerList IsNot Nothing Then .viewTriggerList.pNeedDataRefresh()
                    If .viewConditionList IsNot Nothing Then .viewConditionList.pNeedDataRefresh()
                    If .viewActionList IsNot Nothing Then .viewActionList.pNeedDataRefresh()
                End If

                ' Only a list that is both visible and flagged is rebuilt. A hidden list keeps its
                ' flag until it is shown.
                If .viewEventList IsNot Nothing AndAlso .viewEventList.fbIsVisible AndAlso .viewEventList.fbNeedDataRefresh Then
                    ids = New Collection
                    ' If(..., {}) turns a Nothing array into an empty one, so the loop runs zero
                    ' times and pDataRefreshed receives an empty collection.
                    For Each e As sT_EVENT In If(evs.eInstalled, {})
                        Dim cOut As String = String.Empty
                        ' The output-condition column depends on ret: 1 gives STR_OUT_COND_V1, 3
                        ' gives STR_OUT_COND_V2, and 2 gives cond_out as two digits (cond_out 7
                        ' gives "07"). Any other value leaves it empty.
                        If e.ret = 1 Then cOut = STR_OUT_COND_V1 Else If e.ret = 3 Then cOut = STR_OUT_COND_V2 Else If e.ret = 2 Then cOut = e.cond_out.ToString("00")
                        ' The timeout is shown as mm:ss, so to_min 2 and to_sec 5 give "02:05". A
                        ' lastExecution of Date.MinValue and a cond_in of 0 both show as empty.
                        ' Action ids are joined as two-digit numbers, so {1, 4, 12} gives "01 04
                        ' 12".
                        .viewEventList.pAddEventStateListEntry(e.id, e.uiid, e.name, e.desc, e.enabled, e.prio, e.rememberTrig,
                            If(e.partialEvent, My.Resources.StringResources.Parcial, My.Resources.StringResources.Completo),
                            e.to_min.ToString("00") & ":" & e.to_sec.ToString("00"),
                            If(e.lastExecution = Date.MinValue, String.Empty, e.lastExecution.ToString(DateFormat & " HH:mm:ss", clsNEOcGUI.currentCulture)),
                            e, e.in_use, e.vaEvent, e.evacSequence, If(e.cond_in > 0, e.cond_in.ToString("00"), String.Empty), cOut,
                            If(e.actions Is Nothing, String.Empty, String.Join(" ", Array.ConvertAll(e.actions, Function(n As Byte) n.ToString("00")))))
                        ' Collection.Add raises an error on a repeated key. A duplicate id would
                        ' therefore reach the outer Catch and end the tick for every list after
                        ' this one.
                        ids.Add(e.id, e.id.ToString)
                    Next
                    ' The list receives the ids of every entry added in this pass.
                    .viewEventList.pDataRefreshed(ids)
                    clsNEOcGUI.pHideWaitDialog()
                End If

                ' The triggers page and the trigger list of an open condition editor.
                Dim trLists As New List(Of clsFormTriggerList) From {.viewTriggerList}
                ' The trigger list inside the condition editor is refreshed only while that editor
                ' is visible. viewTriggerList itself may be Nothing, so the loop checks each entry
                ' for Nothing.
                If .viewConditionList IsNot Nothing AndAlso .viewConditionList.fbConditionEditorIsVisible Then trLists.Add(.viewConditionList.frmConditionEditor.frmTriggerList)
                For Each trList As clsFormTriggerList In trLists
                    If trList IsNot Nothing AndAlso trList.fbIsVisible AndAlso trList.fbNeedDataRefresh Then
                        ids = New Collection
                        For Each t As sT_TRIGGER In If(evs.tInstalled, {})
                            ' Returns four values: the type character and three display arguments,
                            ' laid out per trigger type by foTriggerListArgs.
                            Dim a As Object() = foTriggerListArgs(t, dll)
                            trList.pAddTriggerListEntry(t.id.ToString("00"), t.code, t.name, t.desc, a(0), a(1), a(2), a(3), t.in_use, True, True)
                            ids.Add(t.id, t.id.ToString)
                        Next
                        trList.pDataRefreshed(ids)
                        clsNEOcGUI.pHideWaitDialog()
                    End If
                    ' Active states are pushed on every tick for each existing list, visible or
                    ' not, even when the rows were not rebuilt.
                    If trList IsNot Nothing Then trList.pUpdateTriggersStatus(evs.tActive)
                Next

                If .viewConditionList IsNot Nothing AndAlso .viewConditionList.fbIsVisible AndAlso .viewConditionList.fbNeedDataRefresh Then
                    ids = New Collection
                    For Each c As sT_CONDITION In If(evs.cInstalled, {})
                        ' Validity is checked twice for each condition, once with True and once
                        ' with False, which gives the row two separate flags.
                        .viewConditionList.pAddConditionListEntry(c.id.ToString("00"), c.name, c.desc, ConvertCond2Text(c.expr), c.in_use,
                                                                  dll.fCheckValidCondition(c.expr, True), dll.fCheckValidCondition(c.expr, False))
                        ids.Add(c.id, c.id.ToString)
                    Next
                    .viewConditionList.pDataRefreshed(ids)
                    clsNEOcGUI.pHideWaitDialog()
                End If
                ' As with triggers, the active states of conditions are updated on every tick,
                ' whether or not the rows were rebuilt.
                If .viewConditionList IsNot Nothing Then .viewConditionList.pUpdateConditionsStatus(evs.cActive)

                If .viewActionList IsNot Nothing AndAlso .viewActionList.fbIsVisible AndAlso .viewActionList.fbNeedDataRefresh Then
                    ids = New Collection
                    For Each act As sT_ACTION In If(evs.aInstalled, {})
                        ' Each action is decoded once. The same decoded object feeds the type,
                        ' subtype and argument columns and is stored on the row.
                        Dim decoded As Object = NEO240EN.fDecodeAction(act)
                        .viewActionList.pAddActionListEntry(act.id.ToString("00"), act.name, act.desc, fsGetActionType(decoded), fsGetActionSubtype(decoded),
                                                            fsGetActionArgument(decoded), act.in_use, decoded, dll.fCheckValidAction(act.id), True)
                        ids.Add(act.id, act.id.ToString)
                    Next
                    .viewActionList.pDataRefreshed(ids)
                    clsNEOcGUI.pHideWaitDialog()
                End If
            End With
        Catch ex As Exception
            clsNEOcGUI.pHideWaitDialog()
        Finally
            processing = False
        End Try
    End Sub

    ''' <summary>
    ''' Type character and the three list arguments of a trigger, as hGui_EventsAddTrigger takes
    ''' them back. fDecodeTrigger gives the values the trigger was built with (fBuildTrigger*);
    ''' without them the text of the trigger (info) is shown as its only argument.
    ''' </summary>
    Private Function foTriggerListArgs(ByVal t As sT_TRIGGER, ByVal dll As NEO240EN) As Object()
        ' The decoded trigger is used late-bound through its values and info members. The type
        ' character is the first character of code, or a space when code is empty. A space matches
        ' no case and ends in the fallback return.
        Dim trg As Object = NEO240EN.fDecodeTrigger(t)
        Dim typ As Char = If(String.IsNullOrEmpty(t.code), " "c, t.code(0))
        Try
            Dim v As Object() = trg.values
            ' Every case returns four elements: the type character, then three display arguments.
            ' Unused slots are empty strings.
            Select Case typ
                Case "I"c
                    ' v(0) is a source id, and the second element is its 1-based position in
                    ' zm.sources. If id 5 sits at index 2 the result is 3. Id 0 gives 0, and an id
                    ' that is not found gives FindIndex -1 + 1 = 0.
                    Dim idx As Integer = Array.FindIndex(dll.NeoConfig.zm.sources, Function(s) s.id = CByte(v(0)))
                    Return {typ, If(CByte(v(0)) = 0, 0, idx + 1), v(1), String.Empty}
                Case "C"c
                    Return {typ, fsEventsItemName(dll.NeoConfig.events.cInstalled, v(0)), String.Empty, String.Empty}
                Case "U"c, "R"c, "r"c
                    ' U, R and r differ only in the port text. A string payload is shown as ASCII.
                    ' A byte payload is shown as HEX without separators, so bytes 1A and 2B give
                    ' "1A2B".
                    Dim port As String = If(typ = "U"c, My.Resources.StringResources.UDP, If(typ = "R"c, My.Resources.StringResources.RS4851puertoPA, My.Resources.StringResources.RS4851puertoVA))
                    If TypeOf v(0) Is String Then Return {typ, port, My.Resources.StringResources.ASCII, v(0)}
                    Return {typ, port, My.Resources.StringResources.HEX, BitConverter.ToString(CType(v(0), Byte())).Replace("-", "")}
                Case "D"c
                    ' The date kinds are told apart in this order. A byte array of weekdays means
                    ' weekly, shown as abbreviated day names. A Date in v(1) means a from–to
                    ' period. A true v(2) means monthly (day "dd"). A true v(1) means annual ("dd
                    ' MMMM"). Anything else means a single date. v(1) is tested as a Date before
                    ' it is read as a Boolean, so this order matters.
                    If TypeOf v(0) Is Byte() Then
                        Return {typ, My.Resources.StringResources.Semanal, String.Join(" ", CType(v(0), Byte()).Select(Function(d) clsNEOcGUI.currentCulture.DateTimeFormat.GetAbbreviatedDayName(d))), String.Empty}
                    ElseIf TypeOf v(1) Is Date Then
                        Return {typ, My.Resources.StringResources.Periodo, CDate(v(0)).ToString(DateFormat, clsNEOcGUI.currentCulture), CDate(v(1)).ToString(DateFormat, clsNEOcGUI.currentCulture)}
                    ElseIf CBool(v(2)) Then
                        Return {typ, My.Resources.StringResources.Mensual, CDate(v(0)).ToString("dd", clsNEOcGUI.currentCulture), String.Empty}
                    ElseIf CBool(v(1)) Then
                        Return {typ, My.Resources.StringResources.Anual, CDate(v(0)).ToString("dd MMMM", clsNEOcGUI.currentCulture), String.Empty}
                    End If
                    Return {typ, My.Resources.StringResources.Unica, CDate(v(0)).ToString(DateFormat, clsNEOcGUI.currentCulture), String.Empty}
                Case "E"c, "V"c
                    Dim st As String
                    ' v(1) selects the event state text, and any value outside the three named
                    ' ones shows as Detenido. v(0) is looked up among the installed events to give
                    ' "id:name".
                    Select Case CType(v(1), NEO240EN.ACTION_EVENT_TYPES)
                        Case NEO240EN.ACTION_EVENT_TYPES.Initia_execucio : st = My.Resources.StringResources.IniciaEjecución
                        Case NEO240EN.ACTION_EVENT_TYPES.Finalitza_execucio : st = My.Resources.StringResources.FinalizaEjecución
                        Case NEO240EN.ACTION_EVENT_TYPES.En_execucio : st = My.Resources.StringResources.EnEjecución
                        Case Else : st = My.Resources.StringResources.Detenido
                    End Select
                    Return {typ, fsEventsItemName(dll.NeoConfig.events.eInstalled, v(0)), st, String.Empty}
                Case "G"c
                    ' The argument is v(0) minus one, so 3 is shown as 2.
                    Return {typ, CInt(v(0)) - 1, String.Empty, String.Empty}
                Case "e"c
                    Return {typ, v(0), String.Empty, String.Empty}
                Case "T"c
                    ' v(0)..v(2) give the start time, so 8, 5, 0 give "08:05:00". A second time is
                    ' shown as a period only when six values are present and they are not all
                    ' zero. Otherwise the trigger shows as Unico.
                    Dim t1 As String = New TimeSpan(CInt(v(0)), CInt(v(1)), CInt(v(2))).ToString("hh\:mm\:ss")
                    If v.Length < 6 OrElse (CInt(v(3)) = 0 AndAlso CInt(v(4)) = 0 AndAlso CInt(v(5)) = 0) Then Return {typ, My.Resources.StringResources.Unico, t1, String.Empty}
                    Return {typ, My.Resources.StringResources.Periodo, t1, New TimeSpan(CInt(v(3)), CInt(v(4)), CInt(v(5))).ToString("hh\:mm\:ss")}
                Case "A"c
                    Dim mdl As String = My.Resources.StringResources.Cualquiera
                    ' Only v(0) values 1, 7 and 2 have their own text. Any other value shows as
                    ' Cualquiera. v(1) and v(2) are passed through unchanged.
                    Select Case CByte(v(0))
                        Case 1 : mdl = STR_SCREEN_SYS_MIC_PA
                        Case 7 : mdl = STR_SCREEN_SYS_MIC_PA_PLUS
                        Case 2 : mdl = STR_SCREEN_SYS_MIC_E
                    End Select
                    Return {typ, mdl, v(1), v(2)}
                Case "S"c
                    ' v(0) and v(1) index the two combo text arrays directly.
                    Return {typ, COMBO_OPS_TRIGGER_SYS_STATUS_ARG1(CInt(v(0))), COMBO_OPS_TRIGGER_SYS_STATUS_ARG2(CInt(v(1))), String.Empty}
            End Select
        Catch ex As Exception
        End Try
        ' The fallback row has a space as its type and the trigger's info text as its only
        ' argument.
        Return {" "c, CStr(trg.info), String.Empty, String.Empty}
    End Function

    ''' <summary>"id:name" of the installed item with that id, as the trigger editor lists them.</summary>
    Private Function fsEventsItemName(ByVal items As Object, ByVal id As Object) As String
        ' items and each element are used late-bound through their id and name members, with id
        ' compared as a Byte. A match on id 3 returns "3:" followed by the name. With no match, or
        ' when items is Nothing, the id is returned as text.
        If items IsNot Nothing Then
            For Each it As Object In items
                If it.id = CByte(id) Then Return it.id.ToString & ":" & it.name
            Next
        End If
        Return CStr(id)
    End Function

    ''' <summary>
    ''' Works only after getting mutexProcessingEvents within cEVENTS_MUTEX_TIMEOUT; on timeout
    ''' nothing happens and no message is shown. Each early exit below releases the mutex itself
    ''' before returning.
    ''' </summary>
    Friend Sub hGui_EventsDeleteEvent(ids() As String)
        ' With On Error Resume Next a runtime error moves on to the next statement. The mutex
        ' release at the end is therefore still reached after an error.
        On Error Resume Next

        If mutexProcessingEvents.WaitOne(cEVENTS_MUTEX_TIMEOUT) = True Then
            Dim col As Collection
            Dim dlgRes As DialogResult = DialogResult.No
            ' Arrays declared with upper bound -1 start with Length 0. Each ReDim Preserve to the
            ' old Length grows the array by one slot, and the new id goes into that last slot.
            Dim idListBasic(-1) As Byte
            Dim idListVA(-1) As Byte
            Dim idListOnTimer(-1) As Byte
            Dim idListEnabled(-1) As Byte


            col = fcCheckNeoMasterAvailable()
            If col("state") = API_RESULT.OK Then
                Dim neoMaster As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                ' While a file transfer is sending, or when this data check fails, the handler
                ' leaves silently.
                If (neoMaster.DLLReference.FileTransferStatus.sending = True) Or (neoMaster.DLLReference.OnDate(CType(1234, NEO240EN.NEO_DATA_VERSIONS)) = False) Then
                    mutexProcessingEvents.ReleaseMutex()
                    Exit Sub
                End If
                If (Sistema.WorkMode = Sys.WorkingMode.Offline) And (neoMaster.DLLReference.Connected = False) Then ' no se puede borrar evento estando offline y sin conexión
                    mutexProcessingEvents.ReleaseMutex()
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoConexion, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                    Exit Sub
                End If

                If Sistema.SysStatus.SysEmg = True Then
                    mutexProcessingEvents.ReleaseMutex()
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorOperaciónNoPermitidaEnEMG, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                    Exit Sub
                End If

                ' Each id joins exactly one group, checked in this order: in use, then VA while
                ' bVAevents is False, then enabled, then basic. The string ids are converted to
                ' Byte when stored.
                For i As Integer = 0 To ids.Length - 1 Step 1
                    If fbEventInUse(ids(i)) Then
                        ReDim Preserve idListOnTimer(idListOnTimer.Length)
                        idListOnTimer(idListOnTimer.Length - 1) = ids(i)
                    Else
                        If bVAevents = False And fbEventIsVA(ids(i)) Then
                            ReDim Preserve idListVA(idListVA.Length)
                            idListVA(idListVA.Length - 1) = ids(i)
                        ElseIf fbEventEnabled(ids(i)) Then
                            ReDim Preserve idListEnabled(idListEnabled.Length)
                            idListEnabled(idListEnabled.Length - 1) = ids(i)
                        Else
                            ReDim Preserve idListBasic(idListBasic.Length)
                            idListBasic(idListBasic.Length - 1) = ids(i)
                        End If
                    End If
                Next

                ' Only basic and enabled events can be deleted. If there are none, a warning
                ' appears, but only when something was selected, and nothing is deleted.
                If (idListBasic.Length + idListEnabled.Length) = 0 Then 'hay eventos en uso que se pretenden borrar
                    If ids.Length > 0 Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoEventosNoSePuedenBorrarElementosSeleccionados, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                    End If
                    mutexProcessingEvents.ReleaseMutex()
                    Exit Sub
                ElseIf (idListBasic.Length + idListEnabled.Length) = ids.Length Then

                    If (idListEnabled.Length > 0) And (Sistema.WorkMode = Sys.WorkingMode.Offline) Then
                        Array.Sort(idListEnabled)
                        dlgRes = clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoEventosHabilitados & vbCrLf & (String.Join(", ", idListEnabled)) & vbCrLf & My.Resources.StringResources.AvisoEventosEliminarlos,
                                                             STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                    Else
                        dlgRes = DialogResult.Yes
                    End If

                    If dlgRes = DialogResult.Yes Then
                        ' Union adds the enabled ids to the basic ones and drops duplicates. If
                        ' the user answers No, only the basic events are deleted.
                        idListBasic = idListBasic.Union(idListEnabled).ToArray()
                    End If

                    ' If the deletion covers every installed event (for example 5 of 5), a single
                    ' clear-all call is used. Otherwise events are deleted one at a time.
                    If idListBasic.Length = neoMaster.DLLReference.NeoConfig.events.eCount Then
                        col = neoMaster.DLLReference.foSetClearAllEvents()
                        ' State OK is success. The list is refreshed only then, but the result is
                        ' passed to the error dialog either way.
                        If col("state") = NEO240EN.NEO_RESULT.OK Then
                            clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh()
                        End If
                        pShowErrorDialog(col, "")
                    Else
                        ' Events are deleted from the highest id down. The loop stops at the first
                        ' failure and shows its error, so any later ids are not attempted.
                        Array.Sort(idListBasic)
                        Array.Reverse(idListBasic)
                        For i As Integer = 0 To idListBasic.Length - 1
                            col = neoMaster.DLLReference.foSetClearEvent(idListBasic(i))
                            If col("state") = NEO240EN.NEO_RESULT.OK Then
                                clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh()
                            Else
                                pShowErrorDialog(col, "")
                                Exit For
                            End If
                        Next
                    End If
                Else
                    ' This branch covers a mix of deletable and non-deletable events. The warning
                    ' lists the VA ids and then the in-use ids, each sorted.
                    Dim sError As String = String.Empty
                    Array.Sort(idListBasic)
                    Array.Sort(idListEnabled)
                    Array.Sort(idListOnTimer)
                    Array.Sort(idListVA)

                    If idListVA.Length > 0 Then
                        sError = My.Resources.StringResources.AvisoEventosSonVA & vbCrLf & (String.Join(", ", idListVA))
                    End If

                    If idListOnTimer.Length > 0 Then
                        If sError <> String.Empty Then sError &= vbCrLf
                        sError &= My.Resources.StringResources.AvisoEventosEnUso & vbCrLf & (String.Join(", ", idListOnTimer))
                    End If

                    If sError <> String.Empty Then
                        ' If some events can still be deleted, the user is asked whether to go on
                        ' with the rest. Otherwise the warning is shown alone and dlgRes stays No.
                        If (idListBasic.Length + idListEnabled.Length) > 0 Then
                            dlgRes = clsNEOcGUI.foShowYesNoDialog(sError & vbCrLf & My.Resources.StringResources.AvisoEventosEliminarRestantes, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                        Else
                            clsNEOcGUI.foShowOkDialog(sError & vbCrLf & My.Resources.StringResources.AvisoEventosNoSePuedenBorrarElementosSeleccionados, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                            dlgRes = DialogResult.No
                        End If
                    Else
                        dlgRes = DialogResult.Yes
                    End If

                    If dlgRes = DialogResult.Yes Then

                        ' The same offline confirmation for enabled events is asked as a second
                        ' step, after the user has agreed to delete the remaining events.
                        If (idListEnabled.Length > 0) And (Sistema.WorkMode = Sys.WorkingMode.Offline) Then
                            dlgRes = clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoEventosHabilitados & vbCrLf & (String.Join(", ", idListEnabled)) & vbCrLf & My.Resources.StringResources.AvisoEventosEliminarlos,
                                                                  STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                        Else
                            dlgRes = DialogResult.Yes
                        End If

                        If dlgRes = DialogResult.Yes Then
                            idListBasic = idListBasic.Union(idListEnabled).ToArray()
                        End If

                        If idListBasic.Length = neoMaster.DLLReference.NeoConfig.events.eCount Then
                            col = neoMaster.DLLReference.foSetClearAllEvents()
                            If col("state") = NEO240EN.NEO_RESULT.OK Then
                                clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh()
                            End If
                            pShowErrorDialog(col, "")
                        Else
                            Array.Sort(idListBasic)
                            Array.Reverse(idListBasic)
                            For i As Integer = 0 To idListBasic.Length - 1
                                col = neoMaster.DLLReference.foSetClearEvent(idListBasic(i))
                                If col("state") = NEO240EN.NEO_RESULT.OK Then
                                    clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh()
                                Else
                                    pShowErrorDialog(col, "")
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            ' On the normal path the mutex is released once here.
            mutexProcessingEvents.ReleaseMutex()
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables one event with no mutex and none of the transfer, offline or emergency
    ''' checks. An id that is Nothing, empty or "0" does nothing.
    ''' </summary>
    Friend Sub hGui_EventsEnableEvent(id As String, state As Boolean)
        Dim col As Collection

        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            If id Is Nothing Then id = "0" : Exit Sub
            If id = String.Empty Then id = "0" : Exit Sub
            If id = "0" Then Exit Sub
            col = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetEventEnable(state, CByte(id))
            ' The list is flagged for refresh whatever the result. The result is then passed to
            ' the error dialog.
            clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh()
            mdlMain.pShowErrorDialog(col, "")
        End If
    End Sub

    ''' <summary>
    ''' Uses the same mutex and early checks as the delete handler. Here the grouping is VA (only
    ''' while bVAevents is False), then enabled, then disabled.
    ''' </summary>
    Friend Sub hGui_EventsEnableEvents(ids As String(), state As Boolean)
        On Error Resume Next

        If mutexProcessingEvents.WaitOne(cEVENTS_MUTEX_TIMEOUT) = True Then
            Dim col As Collection
            Dim idListBasic(-1) As Byte
            Dim idListVA(-1) As Byte
            Dim idListOnTimer(-1) As Byte
            Dim dlgRes As DialogResult = DialogResult.Yes
            Dim sError As String = String.Empty

            col = fcCheckNeoMasterAvailable()
            If col("state") = API_RESULT.OK Then
                Dim neoMaster As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                If (neoMaster.DLLReference.FileTransferStatus.sending = True) Or (neoMaster.DLLReference.OnDate(CType(1234, NEO240EN.NEO_DATA_VERSIONS)) = False) Then
                    mutexProcessingEvents.ReleaseMutex()
                    Exit Sub
                End If
                If (Sistema.WorkMode = Sys.WorkingMode.Offline) And (neoMaster.DLLReference.Connected = False) Then
                    mutexProcessingEvents.ReleaseMutex()
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoConexion, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                    Exit Sub
                End If

                If Sistema.SysStatus.SysEmg = True Then
                    mutexProcessingEvents.ReleaseMutex()
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorOperaciónNoPermitidaEnEMG, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                    Exit Sub
                End If

                For i As Integer = 0 To ids.Length - 1 Step 1
                    ' idListOnTimer holds the events that are already enabled, and idListBasic
                    ' holds the disabled ones.
                    If (bVAevents = False) And (fbEventIsVA(ids(i))) Then
                        ReDim Preserve idListVA(idListVA.Length)
                        idListVA(idListVA.Length - 1) = ids(i)
                    Else
                        If fbEventEnabled(ids(i)) Then
                            ReDim Preserve idListOnTimer(idListOnTimer.Length)
                            idListOnTimer(idListOnTimer.Length - 1) = ids(i)
                        Else
                            ReDim Preserve idListBasic(idListBasic.Length)
                            idListBasic(idListBasic.Length - 1) = ids(i)
                        End If
                    End If
                Next

                Array.Sort(idListVA)
                Array.Sort(idListBasic)
                Array.Sort(idListOnTimer)

                ' When VA events are present, the user is asked whether to change the rest. If
                ' nothing else remains, dlgRes is set to No so the message is shown as a warning
                ' only.
                If idListVA.Length > 0 Then
                    sError = My.Resources.StringResources.AvisoEventosSonVA & vbCrLf & (String.Join(", ", idListVA))
                    If (idListBasic.Length + idListOnTimer.Length) > 0 Then
                        If state = True Then
                            sError = sError & vbCrLf & My.Resources.StringResources.AvisoEventosHabilitarRestantes
                        Else
                            sError = sError & vbCrLf & My.Resources.StringResources.AvisoEventosDeshabilitarRestantes
                        End If
                    Else
                        sError = sError & vbCrLf & My.Resources.StringResources.AvisoEventosNoSePuedenEditarElementosSeleccionados
                        dlgRes = DialogResult.No
                    End If
                End If

                If (sError <> String.Empty) And (dlgRes = DialogResult.No) Then
                    clsNEOcGUI.foShowOkDialog(sError, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                ElseIf (sError <> String.Empty) And (dlgRes = DialogResult.Yes) Then
                    dlgRes = clsNEOcGUI.foShowYesNoDialog(sError, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                End If

                If dlgRes = DialogResult.Yes Then
                    ' When enabling with some disabled events selected, only those are sent.
                    ' Otherwise the enabled ones are sent with the requested state. Selecting 3
                    ' (enabled) and 4 (disabled) sends {4} when enabling and {3} when disabling.
                    If (state = True) And (idListBasic.Length > 0) Then
                        col = neoMaster.DLLReference.foSetEventEnable(state, idListBasic)
                        clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh()
                        pShowErrorDialog(col, "")
                    ElseIf (idListOnTimer.Length > 0) Then
                        col = neoMaster.DLLReference.foSetEventEnable(state, idListOnTimer)
                        clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh()
                        pShowErrorDialog(col, "")
                    End If

                End If
            End If

            mutexProcessingEvents.ReleaseMutex()
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' An id that is Nothing, empty or "0" adds a new event; any other id edits that event.
    ''' Condition, output, action and repeat data come from ev. The remaining settings come from the
    ''' form arguments.
    ''' </summary>
    Friend Sub hGui_EventsAddEvent(id As String, name As String, desc As String, state As Boolean, priority As String, override As String, stackable As Boolean, timeout As String, isVA As Boolean, isEvac As Boolean, ev As NEO240EN.sT_EVENT)
        Dim col As Collection

        col = fcCheckNeoMasterAvailable()
        If col("state") = API_RESULT.OK Then
            Dim bIsPartialEvent As Boolean = False
            Dim bEventTimeOutMin As Byte = 0
            Dim bEventTimeOutSec As Byte = 0
            Dim splitTo As String() = Nothing
            Dim neoMaster As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)

            If id Is Nothing Then id = "0"
            If id = String.Empty Then id = "0"

            ' Only the text Completo marks a complete event. Any other override text makes it
            ' partial.
            If override = My.Resources.StringResources.Completo Then
                bIsPartialEvent = False
            Else
                bIsPartialEvent = True
            End If

            'codificamos timeout
            splitTo = timeout.Split(":")
            If splitTo.Length = 2 Then
                bEventTimeOutMin = CByte(splitTo(0))
                bEventTimeOutSec = CByte(splitTo(1))
            Else
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFormatoTimeoutIncorrecto, STR_APP_NAME, clsFrmDialog.Image.Warning, , False)
                Exit Sub
            End If

            ' An evacuation event is always sent as a VA event too.
            If isEvac Then isVA = True

            If id <> "0" Then
                'editamos evento existente
                col = neoMaster.DLLReference.foSetEditEvent(CByte(id), CByte(priority), ev.cond_in, ev.cond_out, ev.ret, bIsPartialEvent, ev.undoChanges, isVA, isEvac, stackable, ev.repetitions, bEventTimeOutMin, bEventTimeOutSec, ev.actions, name, desc, state)
                ' The list is flagged for refresh before the result is checked. pShowErrorDialog
                ' then receives the result of the add or edit call.
                clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh()
            Else
                'creamos evento nuevo
                col = neoMaster.DLLReference.foSetAddEvent(CByte(priority), ev.cond_in, ev.cond_out, ev.ret, bIsPartialEvent, ev.undoChanges, isVA, isEvac, stackable, ev.repetitions, bEventTimeOutMin, bEventTimeOutSec, ev.actions, name, desc, state)
                clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh()
            End If
            pShowErrorDialog(col, "")
        End If
    End Sub

    ''' <summary>
    ''' Copies the form values into ev, then opens the event editor on the page named by type. The
    ''' data passed along depends on that page. An empty or missing id becomes 0.
    ''' </summary>
    Friend Sub hGui_EventsEditEventStart(type As String, id As String, name As String, desc As String, state As Boolean, isVA As Boolean, isEvac As Boolean, priority As String, override As String, stackable As Boolean, timeout As String, ev As NEO240EN.sT_EVENT)
        Dim bId As Byte
        If (id Is Nothing) Or (id = String.Empty) Then
            bId = 0
        Else
            bId = CByte(id)
        End If
        ev.id = bId

        ' An event without actions gets a repetition count of 1.
        If ev.actions Is Nothing Then ev.repetitions = 1

        name = fsValidateStringForNEO(name)
        desc = fsValidateStringForNEO(desc)

        ev.name = name
        ev.desc = desc
        ev.enabled = state

        ev.prio = CByte(priority)

        If override = My.Resources.StringResources.Parcial Then
            ev.partialEvent = True
        Else
            ev.partialEvent = False
        End If

        ev.rememberTrig = stackable

        ' A missing timeout becomes "00:00". A value with no colon makes Split(...)(1) raise an
        ' error, because there is no check on the number of parts here.
        If timeout Is Nothing Then
            timeout = "00:00"
        End If
        ev.to_min = CByte(timeout.Split(":")(0))
        ev.to_sec = CByte(timeout.Split(":")(1))

        ev.vaEvent = isVA
        ev.evacSequence = isEvac

        Select Case type
            Case My.Resources.StringResources.Condiciones
                Dim condListValids() As sT_CONDITION
                Dim condListAreValid() As Boolean
                Dim idx As Integer = 0
                Dim res As Boolean = False
                ' Outside VA mode, only conditions that pass the check with False are offered, and
                ' their flags are all False. In VA mode every condition is offered, and its flag
                ' is the result of the check with True.
                If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events.cInstalled Is Nothing = False Then
                    For Each cnd As NEO240EN.sT_CONDITION In Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events.cInstalled
                        res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fCheckValidCondition(cnd.expr, bVAevents)

                        If (res = True And bVAevents = False) Or (bVAevents = True) Then
                            ReDim Preserve condListValids(idx)
                            ReDim Preserve condListAreValid(idx)

                            condListValids(idx) = cnd
                            condListAreValid(idx) = (res And bVAevents)
                            idx += 1
                        End If
                    Next
                End If
                ' With no installed conditions the two arrays stay Nothing and are passed as they
                ' are. The editor receives ret, cond_in, cond_out, the conditions and their flags.
                clsNEOcGUI.frmMain.viewProps.viewEventList.pOpenEventEditor(bId.ToString, type, ev, {ev.ret, ev.cond_in, ev.cond_out, condListValids, condListAreValid})

            Case My.Resources.StringResources.Acciones
                Dim actValidsEvent() As sT_ACTION
                Dim actValidsEventAreValid() As Boolean
                Dim idx As Integer = 0
                Dim actTypeList() As String
                Dim actSubtypeList() As String
                Dim actArgumentsList() As String
                Dim res As Boolean = False

                ' Every installed action is offered with its own validity flag, and its type,
                ' subtype and argument texts are built from one decode per action. If aInstalled
                ' is Nothing, all six arrays stay Nothing.
                If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events.aInstalled Is Nothing = False Then
                    For Each act As sT_ACTION In Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events.aInstalled
                        res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fCheckValidAction(act.id)

                        ReDim Preserve actValidsEvent(idx)
                        ReDim Preserve actValidsEventAreValid(idx)
                        actValidsEvent(idx) = act
                        actValidsEventAreValid(idx) = res
                        idx += 1
                    Next

                    ReDim actTypeList(actValidsEvent.Length - 1)
                    ReDim actSubtypeList(actValidsEvent.Length - 1)
                    ReDim actArgumentsList(actValidsEvent.Length - 1)
                    For i As Integer = 0 To actTypeList.Length - 1 Step 1
                        Dim actEvent As Object = NEO240EN.fDecodeAction(actValidsEvent(i))
                        actTypeList(i) = fsGetActionType(actEvent)
                        actSubtypeList(i) = fsGetActionSubtype(actEvent)
                        actArgumentsList(i) = fsGetActionArgument(actEvent)
                    Next
                End If
                ' The editor receives the repetitions, the undo flag and the event's action ids,
                ' followed by the six per-action arrays.
                clsNEOcGUI.frmMain.viewProps.viewEventList.pOpenEventEditor(bId.ToString, type, ev, {ev.repetitions, ev.undoChanges, ev.actions, actTypeList, actSubtypeList, actArgumentsList, actValidsEvent, actValidsEventAreValid})
        End Select

    End Sub
End Module

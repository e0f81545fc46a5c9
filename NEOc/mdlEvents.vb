' Turns event and trigger editor input from the GUI into calls on the active controller's DLL
' reference, then refreshes or closes the matching list views based on each result. Every handler
' first checks fcCheckNeoMasterAvailable and stops if it does not return OK. Event edits with a
' nonzero id are sent to the controller, while id zero only updates the editor row locally.
' Trigger deletion runs under the shared mutexProcessingEvents and releases it on each exit path
' after acquiring it. Trigger add and edit build a type-specific payload through NEO240EN builders
' and then send the code and data that the builder returns.
Imports System.Threading
Imports MELDAREL.Device


Partial Module mdlEvents


    ''' <summary>
    ''' Output-condition tokens are used both ways: parsing args(1) maps V1 to ret 1 and V2 to ret 3
    ''' with cond_out 0, and rendering maps ret back to these same strings.
    ''' </summary>
    Public Const STR_OUT_COND_V1 As String = "V1"
    Public Const STR_OUT_COND_V2 As String = "V2"
    ''' <summary>
    ''' The timeout is in milliseconds for WaitOne, so a delete request waits at most one second for
    ''' the mutex and is then dropped without a message.
    ''' </summary>
    Public Const cEVENTS_MUTEX_TIMEOUT As Integer = 1000
    ''' <summary>
    ''' Serializes trigger deletion; the delete handler releases it before every exit that follows a
    ''' successful WaitOne.
    ''' </summary>
    Friend mutexProcessingEvents As Mutex


    ''' <summary>
    ''' type decides which part of ev is overwritten from args. For conditions, args(0) is the input
    ''' condition and args(1) is the output token or number. For actions, args(0) is the repetition
    ''' count, args(1) forces repetitions to 0, args(2) is undoChanges and args(3) holds the action
    ''' codes. Any other type leaves ok False, so nothing is sent or updated.
    ''' </summary>
    Friend Sub hGui_EventsEditEventApply(ByVal id As String, ByVal type As String, ByVal ev As NEO240EN.sT_EVENT, ByVal args() As Object)
        ' This starts False, so only the two recognised editor types reach the send or update
        ' step.
        Dim ok As Boolean
        Dim result As Collection
        Dim j As Integer
        '
        result = fcCheckNeoMasterAvailable()
        '
        If result("state") <> API_RESULT.OK Then
            '
            pShowErrorDialog(result)
            '
            Exit Sub
        End If
        '
        Select Case type
            '
            Case My.Resources.StringResources.Condiciones
                '
                ev.cond_in = CByte(args(0))
                '
                If args(1) = STR_OUT_COND_V1 Then
                    '
                    ev.ret = 1
                    ' For example, args(1) = "V1" gives ret 1 and cond_out 0, while args(1) = "07"
                    ' falls to the Else branch and gives ret 2 and cond_out 7.
                    ev.cond_out = 0
                    '
                ElseIf args(1) = STR_OUT_COND_V2 Then
                    '
                    ev.ret = 3
                    ev.cond_out = 0
                    '
                Else
                    '
                    ev.ret = 2
                    ' Any token other than V1 or V2 must convert to a Byte, and CByte throws on
                    ' text such as "X" because this handler has no error trap.
                    ev.cond_out = CByte(args(1))
                    '
                End If
                '
                ok = True
                '
            Case My.Resources.StringResources.Acciones
                '
                If CBool(args(1)) Then
                    '
                    ev.repetitions = 0
                Else
                    '
                    ev.repetitions = CByte(args(0))
                End If
                '
                ev.undoChanges = CBool(args(2))
                '
                ReDim ev.actions(args(3).length - 1)
                '
                For j = 0 To args(3).length - 1
                    '
                    ev.actions(j) = CByte(args(3)(j))
                    '
                Next
                '
                ok = True
                '
        End Select
        '
        If ok Then
            '
            If CByte(id) > 0 Then
                '
                result = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetEditEvent(CByte(id), ev.prio, ev.cond_in, ev.cond_out, ev.ret, ev.partialEvent,
                                                                                                 ev.undoChanges, ev.vaEvent, ev.evacSequence, ev.rememberTrig,
                                                                                                 ev.repetitions, ev.to_min, ev.to_sec, ev.actions, ev.name, ev.desc, ev.enabled)
                '
                If result("state") = NEO240EN.NEO_RESULT.OK Then
                    '
                    frmMain.viewProps.viewEventList.pNeedDataRefresh()
                    ' The editor closes only on success; on failure it stays open with the user's
                    ' values. pShowErrorDialog is called with the result either way.
                    frmMain.viewProps.viewEventList.pCloseEventEditor()
                    '
                End If
                '
                pShowErrorDialog(result)
                '
            ElseIf CByte(id) = 0 Then
                '
                Dim strConds As String = String.Empty
                ' These strings default to empty, so a zero input condition or an unknown ret
                ' leaves that column blank in the edited row.
                Dim strOutput As String = String.Empty
                Dim strActions As String = String.Empty
                '
                If ev.actions IsNot Nothing Then
                    ' Each action is formatted as two digits and joined by spaces; for example,
                    ' actions {3, 12} become "03 12".
                    strActions = String.Join(" ", Array.ConvertAll(ev.actions, Function(num As Byte) num.ToString("00")))
                End If
                ' A cond_in of 0 means no condition and stays blank, while 5 is shown as "05".
                If ev.cond_in > 0 Then
                    '
                    strConds = ev.cond_in.ToString("00")
                    '
                End If
                '
                If ev.ret = 1 Then
                    '
                    strOutput = STR_OUT_COND_V1
                    '
                ElseIf ev.ret = 3 Then
                    '
                    strOutput = STR_OUT_COND_V2
                    '
                ElseIf ev.ret = 2 Then
                    '
                    strOutput = ev.cond_out.ToString("00")
                    '
                End If
                '
                frmMain.viewProps.viewEventList.pUpdateEditRowEvent(ev, strConds, strOutput, strActions)
                '
                frmMain.viewProps.viewEventList.pCloseEventEditor()
                '
            End If
            '
        End If
        '
    End Sub

    ''' <summary>
    ''' Each code in trCodes is checked with fbTriggerInUse and placed in either a deletable list or
    ''' a kept list. If nothing is deletable, only a warning is shown. If the deletable count equals
    ''' the controller's tCount, a single clear-all call is used. Otherwise the in-use codes are
    ''' listed in a Yes/No prompt, and the rest are deleted one by one.
    ''' </summary>
    Friend Sub hGui_EventsDeleteTrigger(ByVal trCodes() As String)
        Dim result As Collection
        ' Both lists start as empty arrays rather than Nothing, so Length is 0 and the ReDim
        ' Preserve growth below works from the first item.
        Dim trCodesToDel() As String = New String() {}
        Dim trCodesNoDel() As String = New String() {}
        Dim answer As DialogResult = Windows.Forms.DialogResult.No

        ' With this active, a runtime error in any later statement continues at the next one, so
        ' the handler still reaches the final ReleaseMutex instead of leaving the mutex held.
        On Error Resume Next

        ' If the mutex cannot be taken within cEVENTS_MUTEX_TIMEOUT, the request is ignored with
        ' no dialog.
        If Not mutexProcessingEvents.WaitOne(cEVENTS_MUTEX_TIMEOUT) Then
            Exit Sub
        End If
        result = fcCheckNeoMasterAvailable()
        '
        If result("state") <> API_RESULT.OK Then
            '
            mutexProcessingEvents.ReleaseMutex()
            ' The mutex is already held at this point, so each early exit must release it first.
            Exit Sub
        End If
        '
        Dim masterNEO As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

        ' A running file transfer or a controller that is not OnDate aborts the delete silently.
        If masterNEO.DLLReference.FileTransferStatus.sending Or Not masterNEO.DLLReference.OnDate Then
            mutexProcessingEvents.ReleaseMutex()
            Exit Sub
        End If

        ' The connection is required only in Offline work mode. Online skips this check.
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline And Not masterNEO.DLLReference.Connected Then
            mutexProcessingEvents.ReleaseMutex()
            ' The mutex is released before the modal dialog opens, so the lock is not held while
            ' the user reads the warning.
            foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoConexion, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If
        '
        ' check that Emergency is not active
        '
        If General.Sistema.SysStatus.SysEmg Then
            mutexProcessingEvents.ReleaseMutex()
            ' The emergency state blocks deletion with a warning and follows the same
            ' release-then-dialog order.
            foShowOkDialog(My.Resources.StringResources.ErrorOperaciónNoPermitidaEnEMG, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Exit Sub
        End If

        Dim i As Integer
        ' Codes are split by fbTriggerInUse; in-use triggers are never sent for deletion.
        For i = 0 To trCodes.Length - 1
            If fbTriggerInUse(trCodes(i)) Then
                ' The array grows by one slot; for example, with Length 2 the new upper bound is
                ' 2, so index 2 receives the code.
                ReDim Preserve trCodesNoDel(trCodesNoDel.Length)
                trCodesNoDel(trCodesNoDel.Length - 1) = trCodes(i)
            Else
                ReDim Preserve trCodesToDel(trCodesToDel.Length)
                trCodesToDel(trCodesToDel.Length - 1) = trCodes(i)
            End If
        Next
        ' When every selected trigger is in use, only a warning is shown and nothing is deleted.
        If trCodesToDel.Length = 0 Then
            foShowOkDialog(My.Resources.StringResources.AvisoEventosNoSePuedenBorrarElementosSeleccionados, STR_APP_NAME, clsFrmDialog.Image.Warning)
        ElseIf trCodesToDel.Length = masterNEO.DLLReference.NeoConfig.events.tCount Then
            result = masterNEO.DLLReference.foSetClearAllTriggers()
            If result("state") = NEO240EN.NEO_RESULT.OK Then
                frmMain.viewProps.viewTriggerList.pNeedDataRefresh()
            End If
            pShowErrorDialog(result)
        Else
            ' Sorting ascending and then reversing sends the deletes from the highest code to the
            ' lowest in string order.
            Array.Sort(trCodesToDel)
            Array.Reverse(trCodesToDel)
            ' The in-use codes are sorted only so the prompt lists them in order, for example "A1,
            ' A3".
            Array.Sort(trCodesNoDel)
            If trCodesNoDel.Length > 0 Then
                ' The user must confirm deleting the remaining triggers when some selected ones
                ' are kept because they are in use.
                answer = foShowYesNoDialog(My.Resources.StringResources.AvisoEventosDisparadoresEnUso & ControlChars.NewLine & String.Join(", ", trCodesNoDel) & ControlChars.NewLine & My.Resources.StringResources.AvisoEventosEliminarRestantes, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Else
                ' With no in-use codes, deletion proceeds without a prompt.
                answer = DialogResult.Yes
            End If
            If answer = DialogResult.Yes Then
                For i = 0 To trCodesToDel.Length - 1
                    ' Deletion stops at the first failed code and shows its error; triggers
                    ' deleted before it stay deleted, and the list has already been flagged for
                    ' refresh.
                    result = masterNEO.DLLReference.foSetClearTrigger(trCodesToDel(i))
                    If result("state") = NEO240EN.NEO_RESULT.OK Then
                        frmMain.viewProps.viewTriggerList.pNeedDataRefresh()
                    Else
                        pShowErrorDialog(result)
                        Exit For
                    End If
                Next
            End If
        End If
        '
        mutexProcessingEvents.ReleaseMutex()
        '
    End Sub

    ''' <summary>
    ''' type selects a NEO240EN builder, and arg1 to arg3 mean different things for each type. The
    ''' builder returns a Collection with "code" and "data". An empty id or id 0 adds a new trigger;
    ''' any other id edits that trigger. An unknown type, rejected arguments, or a builder that
    ''' returns Nothing shows a parameter error and sends nothing.
    ''' </summary>
    Friend Sub hGui_EventsAddTrigger(ByVal id As String, ByVal name As String, ByVal desc As String, ByVal type As String, ByVal arg1 As Object, ByVal arg2 As Object, ByVal arg3 As Object)
        '
        Dim codeTrigger As String = Nothing
        Dim buildData As Byte() = Nothing
        ' Branches clear dataOk when required arguments are missing or unrecognised; a branch can
        ' also leave result2 Nothing, and both cases are caught after the Select.
        Dim dataOk As Boolean = True
        Dim result As Collection = Nothing
        '
        result = fcCheckNeoMasterAvailable()
        '
        If result("state") <> API_RESULT.OK Then Exit Sub
        '
        name = fsValidateStringForNEO(name)
        ' Name and description pass through fsValidateStringForNEO before they are sent to the
        ' controller.
        desc = fsValidateStringForNEO(desc)
        '
        Dim result2 As Collection = Nothing
        ' Only the weekly date branch fills dataMask; it stays Nothing if no day matches.
        Dim dataMask As Byte() = Nothing
        '
        Select Case type

            ' arg1 is either the "any" entry, which maps to input 0, or text like "3: Name", whose
            ' number before the colon becomes the input. arg2 is passed as an SByte level.
            Case My.Resources.StringResources.NivelEntrada
                '
                codeTrigger = "I"
                '
                If arg1 = My.Resources.StringResources.Cualquiera Then
                    '
                    Dim inputValue As Byte = 0
                    '
                    result2 = NEO240EN.fBuildTriggerInput(inputValue, CType(arg2, SByte))
                    '
                Else
                    '
                    Dim inputValue As Byte = CByte(Split(CStr(arg1), ":")(0))
                    '
                    result2 = NEO240EN.fBuildTriggerInput(inputValue, CType(arg2, SByte))
                    '
                End If

            Case My.Resources.StringResources.Condicion
                '
                If arg1 IsNot Nothing Then
                    '
                    Dim cond As Byte = CByte(Split(CStr(arg1), ":")(0))
                    '
                    codeTrigger = "C"
                    ' arg1 text like "4: Name" yields condition 4, and a missing arg1 is rejected.
                    result2 = NEO240EN.fBuildTriggerCondition(cond)
                    '
                Else
                    '
                    dataOk = False
                    '
                End If

            ' arg3 holds the command payload and must be non-empty. arg1 picks the channel (UDP,
            ' PA port or VA port), and arg2 picks ASCII text or HEX, which is converted with
            ' ConvertHexCodes2Bytes. Any other arg1 or arg2 value is rejected.
            Case My.Resources.StringResources.Comando
                '
                If arg3 Is Nothing Then
                    '
                    dataOk = False
                    '
                ElseIf arg3 = String.Empty Then
                    '
                    dataOk = False
                    '
                ElseIf arg1 = My.Resources.StringResources.UDP Then
                    '
                    codeTrigger = "U"
                    '
                    If arg2 = My.Resources.StringResources.ASCII Then
                        '
                        result2 = NEO240EN.fBuildTriggerUDP(arg3)
                        '
                    ElseIf arg2 = My.Resources.StringResources.HEX Then
                        '
                        result2 = NEO240EN.fBuildTriggerUDP(ConvertHexCodes2Bytes(arg3))
                        '
                    Else
                        '
                        dataOk = False
                        '
                    End If
                    '
                ElseIf arg1 = My.Resources.StringResources.RS4851puertoPA Then
                    '
                    codeTrigger = "R"
                    '
                    If arg2 = My.Resources.StringResources.ASCII Then
                        '
                        result2 = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildTriggerRS485(arg3)
                        '
                    ElseIf arg2 = My.Resources.StringResources.HEX Then
                        '
                        result2 = NEO240EN.fBuildTriggerRS485(ConvertHexCodes2Bytes(arg3), False)
                        '
                    Else
                        '
                        dataOk = False
                        '
                    End If
                    '
                ElseIf arg1 = My.Resources.StringResources.RS4851puertoVA Then
                    '
                    codeTrigger = "r"
                    '
                    If arg2 = My.Resources.StringResources.ASCII Then
                        '
                        result2 = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fBuildTriggerRS485(arg3, True)
                        '
                    ElseIf arg2 = My.Resources.StringResources.HEX Then
                        '
                        result2 = NEO240EN.fBuildTriggerRS485(ConvertHexCodes2Bytes(arg3), True)
                        '
                    Else
                        '
                        dataOk = False
                        '
                    End If
                    '
                Else
                    '
                    dataOk = False
                    '
                End If

            ' arg1 picks the date kind and arg2 or arg3 hold the date text. Single and period
            ' dates use DateFormat; annual dates parse "dd MMMM" and monthly dates parse "dd",
            ' with the two flags set to True/False and True/True. An unmatched kind leaves result2
            ' Nothing.
            Case My.Resources.StringResources.Fecha
                '
                codeTrigger = "D"
                '
                Dim dateAuxIni As Date = Nothing
                ' These are reset after the Select; only the period branch uses them.
                Dim dateAuxEnd As Date = Date.MinValue
                '
                Select Case arg1
                    '
                    Case My.Resources.StringResources.Unica
                        '
                        result2 = NEO240EN.fBuildTriggerDateSingle(Date.ParseExact(CStr(arg2), DateFormat, currentCulture), False, False)
                        '
                    Case My.Resources.StringResources.Periodo
                        '
                        dateAuxIni = Date.ParseExact(CStr(arg2), DateFormat, currentCulture)
                        ' A period needs both ends parsed; ParseExact throws on text that does not
                        ' match DateFormat.
                        dateAuxEnd = Date.ParseExact(CStr(arg3), DateFormat, currentCulture)
                        '
                        result2 = NEO240EN.fBuildTriggerDatePeriod(dateAuxIni, dateAuxEnd, False, False)
                        '
                    Case My.Resources.StringResources.Anual
                        '
                        result2 = NEO240EN.fBuildTriggerDateSingle(Date.ParseExact(CStr(arg2), "dd MMMM", currentCulture), True, False)
                        '
                    Case My.Resources.StringResources.Mensual
                        '
                        result2 = NEO240EN.fBuildTriggerDateSingle(Date.ParseExact(CStr(arg2), "dd", currentCulture), True, True)
                        '
                    Case My.Resources.StringResources.Semanal
                        '
                        Dim dowCounter As Byte = 0
                        ' Each weekday from Sunday (0) to Saturday (6) whose current-culture
                        ' abbreviated name appears in arg2 is appended to dataMask. For example,
                        ' in an English culture, "Mon, Wed" gives {1, 3}.
                        Dim dayW As DayOfWeek
                        For dayW = DayOfWeek.Sunday To DayOfWeek.Saturday
                            '
                            If CStr(arg2).IndexOf(currentCulture.DateTimeFormat.GetAbbreviatedDayName(dayW)) >= 0 Then
                                '
                                ReDim Preserve dataMask(dowCounter)
                                ' The DayOfWeek value is stored as the byte, not the counter, so
                                ' the mask lists actual weekday numbers in ascending order.
                                dataMask(dowCounter) = dayW
                                dowCounter += 1
                                '
                            End If
                            '
                        Next
                        '
                        result2 = NEO240EN.fBuildTriggerDateDOW(dataMask)
                        '
                End Select
                '
                dateAuxIni = Nothing
                ' Resetting the two dates has no effect on the payload, which is already built.
                dateAuxEnd = Nothing
                '
            Case My.Resources.StringResources.Evento
                '
                If arg1 IsNot Nothing Then
                    '
                    Dim byteData As Byte = 0
                    '
                    If arg1.length > 0 Then
                        '
                        byteData = CByte(Split(CStr(arg1), ":")(0))
                        '
                    End If
                    '
                    Dim type_act As Byte = 0
                    '
                    Select Case arg2
                        '
                        Case My.Resources.StringResources.IniciaEjecución
                            '
                            type_act = NEO240EN.ACTION_EVENT_TYPES.Initia_execucio
                            ' arg1 text like "2: Name" selects event 2, and an empty arg1 gives 0.
                            ' An arg2 that matches none of the four cases leaves type_act 0 and
                            ' codeTrigger unset.
                            codeTrigger = "V"
                            '
                        Case My.Resources.StringResources.FinalizaEjecución
                            '
                            type_act = NEO240EN.ACTION_EVENT_TYPES.Finalitza_execucio
                            codeTrigger = "E"
                            '
                        Case My.Resources.StringResources.EnEjecución
                            '
                            type_act = NEO240EN.ACTION_EVENT_TYPES.En_execucio
                            codeTrigger = "V"
                            '
                        Case My.Resources.StringResources.Detenido
                            '
                            type_act = NEO240EN.ACTION_EVENT_TYPES.Detingut
                            codeTrigger = "V"
                            '
                    End Select
                    '
                    result2 = NEO240EN.fBuildTriggerEvent(byteData, type_act)
                    '
                Else
                    '
                    dataOk = False
                    '
                End If

            Case My.Resources.StringResources.GPIOentrada
                '
                codeTrigger = "G"
                ' arg1 must have at least three characters; the two after the first are read as
                ' the number, so "G05" gives 5.
                Dim gpioInput As UInt16 = CByte(arg1.Substring(1, 2))
                ' Numbers above TRIGGER_GPIO_ECI_NEO_OFFSET are treated as ECI inputs and rebased
                ' by subtracting the offset; for example, the offset plus 2 becomes ECI input 2.
                If gpioInput > TRIGGER_GPIO_ECI_NEO_OFFSET Then
                    codeTrigger = "e"
                    gpioInput -= TRIGGER_GPIO_ECI_NEO_OFFSET
                    result2 = NEO240EN.fBuildTriggerECI(gpioInput)
                Else
                    ' The same two characters are parsed again for the plain GPIO case, with the
                    ' flag passed as False.
                    result2 = NEO240EN.fBuildTriggerGPIO(CUShort(CByte(arg1.Substring(1, 2))), False)
                End If

            Case My.Resources.StringResources.ECIentrada
                '
                codeTrigger = "e"
                ' Here the whole arg1 string must be a number that fits in a Byte.
                result2 = NEO240EN.fBuildTriggerECI(CUShort(CByte(arg1)))
                '
            Case My.Resources.StringResources.Tiempo
                '
                codeTrigger = "T"
                '
                Select Case arg1
                    '
                    Case My.Resources.StringResources.Unico
                        '
                        Dim dateAulIni As Date = Date.ParseExact(CStr(arg2), "HH:mm:ss", Nothing)
                        ' The time is parsed as "HH:mm:ss" with the current culture; for example,
                        ' "07:30:00" gives 7, 30 and 0.
                        result2 = NEO240EN.fBuildTriggerTime(CByte(dateAulIni.Hour), CByte(dateAulIni.Minute), CByte(dateAulIni.Second))
                        '
                    Case My.Resources.StringResources.Periodo
                        '
                        Dim dateAulIni As Date = Date.ParseExact(CStr(arg2), "HH:mm:ss", Nothing)
                        Dim dateAulEnd As Date = Date.ParseExact(CStr(arg3), "HH:mm:ss", Nothing)
                        ' A time period passes the start and end times as six bytes to the same
                        ' builder. An arg1 that matches neither case leaves result2 Nothing.
                        result2 = NEO240EN.fBuildTriggerTime(CByte(dateAulIni.Hour), CByte(dateAulIni.Minute), CByte(dateAulIni.Second),
                                                             CByte(dateAulEnd.Hour), CByte(dateAulEnd.Minute), CByte(dateAulEnd.Second))
                        '
                End Select

            Case My.Resources.StringResources.ZALROVIO
                '
                codeTrigger = "A"
                '
                Dim tVal As Byte = 0
                ' An unmatched arg1 leaves tVal at 0, the same value as the "any" entry; arg2 and
                ' arg3 must convert to Byte.
                Select Case arg1
                    Case My.Resources.StringResources.Cualquiera
                        tVal = 0
                    Case STR_SCREEN_SYS_MIC_PA
                        tVal = 1
                    Case STR_SCREEN_SYS_MIC_PA_PLUS
                        tVal = 7
                    Case STR_SCREEN_SYS_MIC_E
                        tVal = 2
                End Select

                result2 = NEO240EN.fBuildTriggerZALROVIO(tVal, CByte(arg2), CByte(arg3))
                '
            Case My.Resources.StringResources.EstadoDelSistema
                '
                codeTrigger = "S"
                '
                Dim tSys As Byte
                ' Both values default to 0 and stay 0 when arg1 or arg2 matches no case.
                Dim tStateSys As Byte
                '
                Select Case arg1
                    '
                    Case My.Resources.StringResources.PA
                        '
                        tSys = NEO240EN.TRIGGER_SYS_TYPES.PA
                        '
                    Case My.Resources.StringResources.VA
                        '
                        tSys = NEO240EN.TRIGGER_SYS_TYPES.VA
                        '
                    Case My.Resources.StringResources.FLT
                        '
                        tSys = NEO240EN.TRIGGER_SYS_TYPES.FLT
                        '
                    Case My.Resources.StringResources.DIS
                        '
                        tSys = NEO240EN.TRIGGER_SYS_TYPES.DIS
                        '
                End Select
                '
                Select Case arg2
                    '
                    Case My.Resources.StringResources.Entrar
                        '
                        tStateSys = NEO240EN.TRIGGER_ACTIVATION_TYPES.Entrar
                        '
                    Case My.Resources.StringResources.Salir
                        '
                        tStateSys = NEO240EN.TRIGGER_ACTIVATION_TYPES.Sortir
                        '
                    Case My.Resources.StringResources.Activo
                        '
                        tStateSys = NEO240EN.TRIGGER_ACTIVATION_TYPES.Activar
                        '
                    Case My.Resources.StringResources.Inactivo
                        '
                        tStateSys = NEO240EN.TRIGGER_ACTIVATION_TYPES.Desactivar
                        '
                End Select
                '
                If System.Enum.IsDefined(GetType(NEO240EN.TRIGGER_SYS_TYPES), tSys) And System.Enum.IsDefined(GetType(NEO240EN.TRIGGER_ACTIVATION_TYPES), tStateSys) Then
                    ' The payload is built only when both bytes are defined members of their
                    ' enums; otherwise the parameter error path runs.
                    result2 = NEO240EN.fBuildTriggerSYS(CType(tSys, NEO240EN.TRIGGER_SYS_TYPES), CType(tStateSys, NEO240EN.TRIGGER_ACTIVATION_TYPES))
                Else
                    dataOk = False
                End If

            Case Else
                ' An unknown trigger type is reported as a parameter error.
                dataOk = False

        End Select
        '
        If If(dataOk, result2 Is Nothing, True) Then
            '
            foShowOkDialog(My.Resources.StringResources.ErrorParametros, STR_APP_NAME, clsFrmDialog.Image.Warning)
            ' The trigger list is flagged for refresh even on a parameter error.
            frmMain.viewProps.viewTriggerList.pNeedDataRefresh()
            '
            Exit Sub
            '
        End If
        '
        codeTrigger = result2("code")
        buildData = result2("data")
        '
        If id = String.Empty OrElse CByte(id) = 0 Then
            result = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetAddTrigger(codeTrigger, name, desc, buildData)
            If result("state") = NEO240EN.NEO_RESULT.OK Then
                ' A successful add refreshes with True, and a failed add refreshes without it.
                frmMain.viewProps.viewTriggerList.pNeedDataRefresh(True)
            Else
                frmMain.viewProps.viewTriggerList.pNeedDataRefresh()
            End If
        Else
            ' An edit refreshes the list whatever the result, and the result then goes to
            ' pShowErrorDialog.
            result = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetEditTrigger(CByte(id), codeTrigger, name, desc, buildData)
            frmMain.viewProps.viewTriggerList.pNeedDataRefresh()
        End If
        '
        pShowErrorDialog(result)
        '
    End Sub

End Module

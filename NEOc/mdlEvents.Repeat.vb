' Connects the event-editor screens to the NEO device API. Most hGui_ handlers first check through
' fcCheckNeoMasterAvailable that the master answers. They then turn the editor's text and loosely
' typed arguments into the bytes and structures the device library expects, send them through
' Sistema.getEquipmentNEO(...).DLLReference, and mark the matching list view for refresh or show
' the result. Events and actions are edited in two steps: a start handler gathers lookup lists and
' opens an editor, and an apply handler turns the editor's positional args back into device data.
' An id of 0 (or Nothing or empty) marks an item not yet on the device. Module state bVAevents,
' set when management starts, chooses VA or PA filtering and permissions, and _eventFilesDir
' remembers the last import or export folder.
Imports MELDAREL.Device
Module mdlEvents

#Region "CONSTANTS"

    ''' <summary>
    ''' PAVA's value 3 equals PA (1) combined bitwise with VA (2).
    ''' </summary>
    Public Enum PAVAavailability
        PA = 1
        VA = 2
        PAVA = 3
    End Enum

    Public Const cEV_REPLACE_BUTTON_VISIBLE As Boolean = False
    Public Const cEV_PA_DEFAULT_PRIO As Integer = 50
    Public Const cEV_VA_DEFAULT_PRIO As Integer = 10

    ''' <summary>
    ''' Tokens the condition editor returns for the two special exit outcomes.
    ''' hGui_EventsEditEventApply maps them to RET.V1 or RET.V2 with cond_out 0, and maps them back
    ''' when it formats a list row; any other exit text is parsed as a condition number.
    ''' </summary>
    Public Const STR_OUT_COND_V1 As String = "V1"
    Public Const STR_OUT_COND_V2 As String = "V2"

    Public Const cEVENTS_MUTEX_TIMEOUT As Integer = 1000
#End Region

#Region "VARIABLES"
    ''' <summary>
    ''' One display row per local GPIO pin, built by the GPIO branch of hGui_EventsEditAction and
    ''' handed to the action editor. Every field is preformatted text, for example id "05" and label
    ''' "G05". usedBy names the triggers using the pin, or else the actions.
    ''' </summary>
    Public Structure stGPIO_INFO
        Dim id As String
        Dim device As String
        Dim label As String
        Dim direction As String
        Dim activation As String
        Dim usedBy As String
    End Structure

    ''' <summary>
    ''' One display row per override output, master first and then each flexnet slave, built by the
    ''' Override branch of hGui_EventsEditAction. zone holds "0003 name" for a valid 1-based zone id
    ''' and is empty otherwise.
    ''' </summary>
    Public Structure stOVERRIDE_INFO
        Dim id As String
        Dim device As String
        Dim label As String
        Dim zone As String
        Dim usedBy As String
    End Structure

    ''' <summary>
    ''' Indica si la acción Override está siendo editada desde VA
    ''' </summary>
    ''' <remarks></remarks>
    Dim bVAevents As Boolean = False

    ''' <summary>
    ''' Mutex for thread synchronization
    ''' </summary>
    Friend mutexProcessingEvents As System.Threading.Mutex

    ''' <summary>
    ''' Folder to save event configuration files
    ''' </summary>
    ''' <remarks></remarks>
    Dim _eventFilesDir As String = DEFAULT_EVENT_CFG_FULLPATH
#End Region

#Region "FUNCTIONS"

    ''' <summary>
    ''' Shows the wait dialog. Only when the master answers does it activate the event and
    ''' audio-record subscriptions with the argument 60 and store isVA in bVAevents. bVAevents later
    ''' drives condition filtering in hGui_EventsEditEventStart and the permission checked in
    ''' pUpdateEventEditModeFormsState. The retrieval timer starts in every case, so polling runs
    ''' even when the device did not answer; bVAevents then keeps its previous value.
    ''' </summary>
    Friend Sub hGui_EventsStartEventManagement(isVA As Boolean, waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)

        ' fcCheckNeoMasterAvailable returns a Collection whose "state" item is compared with
        ' API_RESULT.OK; the device calls below run only when it matches.
        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") = API_RESULT.OK Then
            'Attend events in continuous mode
            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.EventManagerActivateSubscription(60)

            'Also attend audio records
            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.AudioRecordsActivateSubscription(60)

            'Save if system is VA o PA
            bVAevents = isVA
        End If

        'Start data retrieval and reload lists
        tmrNEOEventsDataRetrieval.Start()
    End Sub

    ''' <summary>
    ''' Mirror of hGui_EventsStartEventManagement. Both subscriptions are cancelled only when the
    ''' master answers, but tmrNEOEventsDataRetrieval is stopped unconditionally so polling ends
    ''' even without the device.
    ''' </summary>
    Friend Sub hGui_EventsStopEventManagement()
        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") = API_RESULT.OK Then

            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.EventManagerCancelSubscription()
            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.AudioRecordsCancelSubscription()
        End If

        'Stop data retrieval
        tmrNEOEventsDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Turns one stored event on or off by id. A missing or empty id is normalised to "0", which
    ''' means nothing is stored yet, so no device call is made. Any other id must fit CByte, for
    ''' example "12" becomes event 12.
    ''' </summary>
    Friend Sub hGui_EventsEnableEvent(id As String, state As Boolean)
        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") = API_RESULT.OK Then
            If id Is Nothing Then
                id = "0"
            Else
                If id = String.Empty Then
                    id = "0"
                End If
            End If

            If id <> "0" Then
                coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foSetEventEnable(state, CByte(id))
                ' The event list is marked for refresh before the result is shown, whatever state
                ' the device returned.
                clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh(False)
                pShowErrorDialog(coll, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Add new event to NEO
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="name"></param>
    ''' <param name="desc"></param>
    ''' <param name="state"></param>
    ''' <param name="priority"></param>
    ''' <param name="override"></param>
    ''' <param name="stackable"></param>
    ''' <param name="timeout"></param>
    ''' <param name="isVA"></param>
    ''' <param name="isEvac"></param>
    ''' <param name="ev"></param>
    ''' <remarks></remarks>
    Friend Sub hGui_EventsAddEvent(id As String _
                                    , name As String _
                                    , desc As String _
                                    , state As Boolean _
                                    , priority As String _
                                    , override As String _
                                    , stackable As Boolean _
                                    , timeout As String _
                                    , isVA As Boolean _
                                    , isEvac As Boolean _
                                    , ev As NEO240EN.sT_EVENT)
        ' Writes an event built from the main window fields plus ev's conditions, exit mode, undo
        ' flag, repetitions and action list. An id of 0, Nothing or empty adds a new event; any
        ' other id edits that event in place. Nothing is sent when the master does not answer or
        ' the timeout text is malformed.
        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") = API_RESULT.OK Then
            Dim partialEv As Boolean = False
            Dim timeout_min As Byte = 0
            Dim timeout_sec As Byte = 0
            Dim timeoutAR() As String = Nothing

            Dim neoDevice As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)

            ' Name and description pass through fsValidateStringForNEO before use, as in the other
            ' write handlers of this module.
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)

            If id Is Nothing Then
                id = "0"
            Else
                If id = String.Empty Then
                    id = "0"
                End If
            End If

            ' Only the exact Completo text yields a full event; any other override text, Parcial
            ' included, sets partialEv. hGui_EventsEditEventStart tests the other way round,
            ' matching Parcial and treating everything else as full.
            If override = My.Resources.StringResources.Completo Then
                partialEv = False
            Else
                partialEv = True
            End If
            ' The timeout must be "minutes:seconds". "02:30" splits into {"02","30"}, giving
            ' timeout_min 2 and timeout_sec 30 through implicit conversion to Byte. "2" or "1:2:3"
            ' shows a warning and returns without contacting the device.
            timeoutAR = timeout.Split(":")
            If timeoutAR.Length = 2 Then
                'Formato más, menos
                timeout_min = timeoutAR(0)
                timeout_sec = timeoutAR(1)
            Else
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorFormatoTimeoutIncorrecto, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                Exit Sub
            End If

            'Si es un evento evacuación secuencial entonces es VA obligatoriamente.
            If isEvac = True Then
                isVA = True
            End If

            ' The edit call keeps the event's id as its first argument, while foSetAddEvent
            ' receives no id. Both pass priority through CByte, so it must be numeric text from 0
            ' to 255.
            If id <> "0" Then
                coll = neoDevice.DLLReference.foSetEditEvent(CByte(id),
                                                       CByte(priority),
                                                       ev.cond_in,
                                                       ev.cond_out,
                                                       ev.ret,
                                                       partialEv,
                                                       ev.undoChanges,
                                                       isVA,
                                                       isEvac,
                                                       stackable,
                                                       ev.repetitions,
                                                       timeout_min, timeout_sec,
                                                       ev.actions,
                                                       name, desc, state)
                clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh(False)
            Else
                coll = neoDevice.DLLReference.foSetAddEvent(CByte(priority),
                                                      ev.cond_in,
                                                      ev.cond_out,
                                                      ev.ret,
                                                      partialEv,
                                                      ev.undoChanges,
                                                      isVA,
                                                      isEvac,
                                                      stackable,
                                                      ev.repetitions,
                                                      timeout_min, timeout_sec, ev.actions,
                                                      name, desc, state)
                clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh(False)
            End If

            ' The result collection from either call goes to pShowErrorDialog after the event list
            ' has been marked for refresh.
            pShowErrorDialog(coll, "")
        End If
    End Sub

    ''' <summary>
    ''' First half of the event edit round trip. It copies the main window fields into ev, then
    ''' opens the event editor for either its conditions or its actions, together with the lists
    ''' that editor needs. hGui_EventsEditEventApply receives the editor's answer. Unlike the write
    ''' handlers, it does not call fcCheckNeoMasterAvailable and reads NeoConfig.events directly.
    ''' </summary>
    Friend Sub hGui_EventsEditEventStart(type As String _
                                       , id As String _
                                       , name As String _
                                       , desc As String _
                                       , state As Boolean _
                                       , isVA As Boolean _
                                       , isEvac As Boolean _
                                       , priority As String _
                                       , override As String _
                                       , stackable As Boolean _
                                       , timeout As String _
                                       , ev As NEO240EN.sT_EVENT)
        Dim intId As Byte = 0
        ' A Nothing or empty id becomes 0, the marker for an event not yet stored; anything else
        ' must fit CByte.
        If id Is Nothing Or id = String.Empty Then
            intId = 0
        Else
            intId = CByte(id)
        End If

        'Actualizar el objeto de evento en memoria con los datos de la ventana principal.
        ev.id = intId
        ' An event with no action list is given one repetition.
        If ev.actions Is Nothing Then
            ev.repetitions = 1
        End If

        name = fsValidateStringForNEO(name)
        desc = fsValidateStringForNEO(desc)

        ev.name = name
        ev.desc = desc
        ev.enabled = state
        ev.prio = CByte(priority)

        ' Here only the exact Parcial text marks the event partial.
        If override = My.Resources.StringResources.Parcial Then
            ev.partialEvent = True
        Else
            ev.partialEvent = False
        End If
        ev.rememberTrig = stackable
        ' A missing timeout defaults to "00:00". A present one needs at least two colon-separated
        ' parts, for example "01:15" sets to_min 1 and to_sec 15.
        If timeout Is Nothing Then timeout = "00:00"
        ev.to_min = CByte(timeout.Split(":")(0))
        ev.to_sec = CByte(timeout.Split(":")(1))
        ev.vaEvent = isVA
        ev.evacSequence = isEvac

        '1. Abrir ventana de edición con las opciones iniciales
        Select Case type
            ' Condition editor context, in this order: ev.ret, cond_in and cond_out for the
            ' current selection, then the listed installed conditions and a parallel array of
            ' enable flags.
            Case My.Resources.StringResources.Condiciones
                'Leer las condiciones que hay dadas de alta y que son compatibles con el tipo de sistema
                Dim cons() As NEO240EN.sT_CONDITION = Nothing
                Dim enableCons() As Boolean = Nothing
                Dim iCons As Integer = 0
                Dim cValid As Boolean = False

                If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events.cInstalled IsNot Nothing Then
                    For Each item As NEO240EN.sT_CONDITION In Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events.cInstalled
                        ' Inclusion and enabling depend on bVAevents. In PA mode only conditions
                        ' accepted by fCheckValidCondition are listed, and each enable flag is
                        ' False because it is cValid And bVAevents. In VA mode every condition is
                        ' listed and its flag equals cValid. Example: installed A valid and B
                        ' invalid give cons {A,B} with flags {True,False} in VA mode, and cons {A}
                        ' with flags {False} in PA mode.
                        cValid = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fCheckValidCondition(item.expr, bVAevents)
                        If (cValid = True And bVAevents = False) Or bVAevents = True Then
                            ' Both arrays grow by one together, so cons(i) and enableCons(i)
                            ' always describe the same condition. With nothing installed, or
                            ' nothing passing the filter, both stay Nothing.
                            ReDim Preserve cons(iCons)
                            ReDim Preserve enableCons(iCons)
                            cons(iCons) = item
                            enableCons(iCons) = cValid And bVAevents
                            iCons = iCons + 1
                        End If

                    Next
                End If
                clsNEOcGUI.frmMain.viewProps.viewEventList.pOpenEventEditor(intId.ToString, type, ev, {ev.ret, ev.cond_in, ev.cond_out, cons, enableCons})
            ' Action editor context, in this order: repetitions, undoChanges and ev.actions, then
            ' three label arrays (type, subtype, argument), every installed action, and its
            ' validity flag, all indexed alike.
            Case My.Resources.StringResources.Acciones
                Dim acts() As NEO240EN.sT_ACTION = Nothing
                Dim enableActs() As Boolean = Nothing
                Dim iActs As Integer = 0
                Dim aValid As Boolean = False

                Dim ioTypes() As String = Nothing
                Dim ioSubtypes() As String = Nothing
                Dim ioArgs() As String = Nothing

                If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events.aInstalled IsNot Nothing Then
                    For Each item As NEO240EN.sT_ACTION In Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events.aInstalled
                        ' Unlike conditions, every installed action is listed. fCheckValidAction
                        ' only sets its enable flag and is always called with False as the second
                        ' argument.
                        aValid = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fCheckValidAction(CUShort(item.id), False)
                        ReDim Preserve acts(iActs)
                        ReDim Preserve enableActs(iActs)
                        acts(iActs) = item
                        enableActs(iActs) = aValid
                        iActs = iActs + 1
                    Next

                    ' The label arrays are sized from acts so that ioTypes(i), ioSubtypes(i) and
                    ' ioArgs(i) describe acts(i). Their texts are the same resource strings that
                    ' select the branches of hGui_EventsEditAction and hGui_EventsEditActionApply.
                    ReDim ioTypes(acts.Length - 1)
                    ReDim ioSubtypes(acts.Length - 1)
                    ReDim ioArgs(acts.Length - 1)
                    For i As Integer = 0 To ioTypes.Length - 1
                        ' fDecodeAction turns the stored action into one of the typed sT_Action_*
                        ' structures; the three helpers then choose text by its runtime type.
                        Dim act As Object = DirectCast(NEO240EN.fDecodeAction(acts(i)), Object)
                        ioTypes(i) = fsGetActionType(act)
                        ioSubtypes(i) = fsGetActionSubtype(act)
                        ioArgs(i) = fsGetActionArgument(act)
                    Next
                End If

                clsNEOcGUI.frmMain.viewProps.viewEventList.pOpenEventEditor(intId.ToString, type, ev, {ev.repetitions, ev.undoChanges, ev.actions, ioTypes, ioSubtypes, ioArgs, acts, enableActs})
        End Select
    End Sub

    ''' <summary>
    ''' Second half of the event edit round trip. args is positional and depends on type. For
    ''' Condiciones, args(0) is the entry condition id and args(1) the exit choice. For Acciones,
    ''' args(0) is repetitions, args(1) the endless flag, args(2) undoChanges and args(3) the
    ''' ordered action ids. A stored event (id above 0) is written to the device; a new one (id 0)
    ''' only updates its row in the event list.
    ''' </summary>
    Friend Sub hGui_EventsEditEventApply(id As String, _
                                       type As String, _
                                       ev As NEO240EN.sT_EVENT, _
                                       args() As Object)

        Dim coll As Collection = fcCheckNeoMasterAvailable()
        Dim changeDone As Boolean
        ' When the master does not answer, the state is shown and nothing is applied, so the
        ' editor stays open.
        If coll("state") <> API_RESULT.OK Then
            pShowErrorDialog(coll, "")
            Exit Sub
        End If

        Select Case type
            Case My.Resources.StringResources.Condiciones
                'COND_IN
                ev.cond_in = CByte(args(0))

                'COND_OUT(enable true only when new cond_out is different from cInstalled)
                If args(1) = STR_OUT_COND_V1 Then
                    ev.ret = NEO240EN.sNEO240EN.EVENTm.RET.V1
                    ev.cond_out = 0
                ElseIf args(1) = STR_OUT_COND_V2 Then
                    ev.ret = NEO240EN.sNEO240EN.EVENTm.RET.V2
                    ev.cond_out = 0
                Else
                    ev.ret = NEO240EN.sNEO240EN.EVENTm.RET.Value
                    ev.cond_out = CByte(args(1))
                End If
                changeDone = True          'resultado del proceso de actualización de los datos


            Case My.Resources.StringResources.Acciones
                'REPETITIONS
                'UDUO_CHANGES
                'ACTIONS
                If CBool(args(1)) Then
                    ev.repetitions = 0
                Else
                    ev.repetitions = CByte(args(0))
                End If
                ev.undoChanges = CBool(args(2))
                ' The action list is rebuilt from args(3) in the given order, so the editor's
                ' order becomes the stored order. An empty args(3) gives an empty array.
                ReDim ev.actions(args(3).length - 1)
                For i As Integer = 0 To (args(3).length - 1)
                    ev.actions(i) = CByte(args(3)(i))
                Next

                changeDone = True          'resultado del proceso de actualización de los datos

        End Select

        ' changeDone stays False for any type other than the two handled, and then nothing is
        ' written or closed.
        If changeDone = True Then
            ' For a stored event every field is taken from ev, so the main window values copied in
            ' by hGui_EventsEditEventStart are written together with the editor's changes.
            If CByte(id) > 0 Then
                'Update
                Dim resultCollection As Collection = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foSetEditEvent(CByte(id) _
                                                                  , ev.prio _
                                                                  , ev.cond_in _
                                                                  , ev.cond_out _
                                                                  , ev.ret _
                                                                  , ev.partialEvent _
                                                                  , ev.undoChanges _
                                                                  , ev.vaEvent _
                                                                  , ev.evacSequence _
                                                                  , ev.rememberTrig _
                                                                  , ev.repetitions _
                                                                  , ev.to_min _
                                                                  , ev.to_sec _
                                                                  , ev.actions _
                                                                  , ev.name _
                                                                  , ev.desc _
                                                                  , ev.enabled)
                ' The editor closes and the list refreshes only when the device reports state 1.
                ' On any other state the editor stays open with the user's input and the result is
                ' shown.
                If resultCollection("state") = 1 Then
                    clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh(False)
                    clsNEOcGUI.frmMain.viewProps.viewEventList.pCloseEventEditor()
                End If
                pShowErrorDialog(resultCollection, "")

            ElseIf CByte(id) = 0 Then
                'Update row in list
                Dim cond_in_old As String = String.Empty
                ' A new event has no device copy yet, so its row is refreshed from text forms of
                ' the fields as two-digit numbers. For example cond_in 5 gives "05", ret V1 gives
                ' "V1", and actions {3,12} give "03 12"; a cond_in of 0 leaves the text empty.
                Dim cond_out_old As String = String.Empty
                Dim actions_old As String = String.Empty

                If ev.cond_in > 0 Then cond_in_old = ev.cond_in.ToString("00")

                If ev.ret = NEO240EN.sNEO240EN.EVENTm.RET.V1 Then
                    cond_out_old = STR_OUT_COND_V1
                ElseIf ev.ret = NEO240EN.sNEO240EN.EVENTm.RET.V2 Then
                    cond_out_old = STR_OUT_COND_V2
                ElseIf ev.ret = NEO240EN.sNEO240EN.EVENTm.RET.Value Then
                    cond_out_old = ev.cond_out.ToString("00")
                End If

                If Not ev.actions Is Nothing Then
                    actions_old = String.Join(" ", Array.ConvertAll(ev.actions, Function(num) num.ToString("00")))
                End If

                ' pUpdateEditRowEvent receives both the updated ev and its text forms, then the
                ' editor closes without any device call.
                clsNEOcGUI.frmMain.viewProps.viewEventList.pUpdateEditRowEvent(ev, cond_in_old, cond_out_old, actions_old)
                clsNEOcGUI.frmMain.viewProps.viewEventList.pCloseEventEditor()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a trigger payload from the editor's type and up to three loosely typed arguments,
    ''' then adds or edits it on the device. Each branch calls an NEO240EN.fBuildTrigger* function
    ''' that returns a Collection holding "code" and "data". A missing or unrecognised argument
    ''' clears trgOK and ends in a parameter warning instead of a device call.
    ''' </summary>
    Friend Sub hGui_EventsAddTrigger(id As String, name As String, desc As String, type As String, arg1 As Object, arg2 As Object, arg3 As Object)
        Dim trgF As String = Nothing
        Dim trgD() As Byte = Nothing
        ' trgOK starts True and is cleared by any branch that cannot build a payload. The letters
        ' put in trgF by the branches are replaced by the builder's "code" before sending.
        Dim trgOK As Boolean = True
        Dim coll As Collection = Nothing

        Dim drDayOfWeek() As Byte = Nothing

        Dim coll_mn As Collection = fcCheckNeoMasterAvailable()
        If coll_mn("state") = API_RESULT.OK Then

            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)

            Select Case type
                ' Input level: arg1 is either the Cualquiera text, giving input 0, or text that
                ' starts with the input number before a colon, so "3:..." gives 3. arg2 is the
                ' level, converted to SByte.
                Case My.Resources.StringResources.NivelEntrada
                    trgF = "I"
                    Dim inP As Byte
                    Dim inT As SByte
                    If arg1 = My.Resources.StringResources.Cualquiera Then
                        inP = 0
                    Else
                        inP = CByte(Split(CStr(arg1), ":")(0))
                    End If
                    inT = CSByte(arg2)
                    coll = NEO240EN.fBuildTriggerInput(inP, inT)
                ' Condition trigger: the condition number is the text before the first colon of
                ' arg1. A missing arg1 rejects the trigger.
                Case My.Resources.StringResources.Condicion
                    If arg1 IsNot Nothing Then
                        Dim condP As Byte = CByte(Split(CStr(arg1), ":")(0))
                        trgF = "C"
                        coll = NEO240EN.fBuildTriggerCondition(condP)
                    Else
                        trgOK = False
                    End If
                ' Command trigger. arg3 holds the command and must not be empty. arg1 picks UDP or
                ' the PA or VA RS485 port, and arg2 picks ASCII text or HEX text converted to
                ' bytes by ConvertHexCodes2Bytes. Any other arg1 or arg2 rejects the trigger.
                Case My.Resources.StringResources.Comando
                    If arg3 Is Nothing Then
                        trgOK = False
                    ElseIf arg3 = String.Empty Then
                        trgOK = False
                    ElseIf arg1 = My.Resources.StringResources.UDP Then
                        trgF = "U"
                        If arg2 = My.Resources.StringResources.ASCII Then
                            coll = NEO240EN.fBuildTriggerUDP(CStr(arg3))
                        ElseIf arg2 = My.Resources.StringResources.HEX Then
                            coll = NEO240EN.fBuildTriggerUDP(ConvertHexCodes2Bytes(CStr(arg3)))
                        Else
                            trgOK = False
                        End If
                    ElseIf arg1 = My.Resources.StringResources.RS4851puertoPA Then
                        trgF = "R"
                        If arg2 = My.Resources.StringResources.ASCII Then
                            ' The PA-port ASCII call uses fBuildTriggerRS485 without the port
                            ' flag, the PA-port HEX call passes False, and both VA-port calls pass
                            ' True.
                            coll = NEO240EN.fBuildTriggerRS485(CStr(arg3))
                        ElseIf arg2 = My.Resources.StringResources.HEX Then
                            coll = NEO240EN.fBuildTriggerRS485(ConvertHexCodes2Bytes(CStr(arg3)), False)
                        Else
                            trgOK = False
                        End If
                    ElseIf arg1 = My.Resources.StringResources.RS4851puertoVA Then
                        trgF = "r"
                        If arg2 = My.Resources.StringResources.ASCII Then
                            coll = NEO240EN.fBuildTriggerRS485(CStr(arg3), True)
                        ElseIf arg2 = My.Resources.StringResources.HEX Then
                            coll = NEO240EN.fBuildTriggerRS485(ConvertHexCodes2Bytes(CStr(arg3)), True)
                        Else
                            trgOK = False
                        End If
                    Else
                        trgOK = False
                    End If
                ' Date trigger. arg1 chooses the recurrence, and arg2 and arg3 carry date text
                ' parsed by ParseExact in the GUI culture, so it must match the pattern exactly.
                ' Single dates and periods use DateFormat, yearly uses "dd MMMM" and monthly "dd".
                ' The three booleans are False,False,False for single and period, True,False,False
                ' for yearly and True,True,False for monthly. An unmatched arg1 leaves coll
                ' Nothing, which later counts as failure.
                Case My.Resources.StringResources.Fecha
                    trgF = "D"
                    Dim dtm_i, dtm_f As DateTime
                    dtm_i = Nothing
                    dtm_f = dtm_i
                    Select Case arg1
                        Case My.Resources.StringResources.Unica
                            coll = NEO240EN.fBuildTriggerDateSingle(DateTime.ParseExact(CStr(arg2), DateFormat, clsNEOcGUI.currentCulture), False, False, False)
                        Case My.Resources.StringResources.Periodo
                            Dim dtm_i_periode As DateTime = DateTime.ParseExact(CStr(arg2), DateFormat, clsNEOcGUI.currentCulture)
                            dtm_f = DateTime.ParseExact(CStr(arg3), DateFormat, clsNEOcGUI.currentCulture)
                            coll = NEO240EN.fBuildTriggerDatePeriod(dtm_i_periode, dtm_f, False, False, False)
                        Case My.Resources.StringResources.Anual
                            coll = NEO240EN.fBuildTriggerDateSingle(DateTime.ParseExact(CStr(arg2), "dd MMMM", clsNEOcGUI.currentCulture), True, False, False)
                        Case My.Resources.StringResources.Mensual
                            coll = NEO240EN.fBuildTriggerDateSingle(DateTime.ParseExact(CStr(arg2), "dd", clsNEOcGUI.currentCulture), True, True, False)
                        ' Weekly: walks from Sunday to Saturday and keeps, in week order, each day
                        ' whose culture-specific abbreviated name appears anywhere in arg2. For
                        ' example, under an English culture "Mon, Wed" gives {1,3}. If no day
                        ' matches, drDayOfWeek stays Nothing and is passed as such.
                        Case My.Resources.StringResources.Semanal
                            Dim iDay As Byte = 0
                            Dim curDay As DayOfWeek = DayOfWeek.Sunday
                            Do
                                If CStr(arg2).IndexOf(clsNEOcGUI.currentCulture.DateTimeFormat.GetAbbreviatedDayName(curDay)) >= 0 Then
                                    ReDim Preserve drDayOfWeek(iDay)
                                    drDayOfWeek(iDay) = CByte(curDay)
                                    iDay += 1
                                End If
                                curDay += 1
                            Loop While curDay <= DayOfWeek.Saturday
                            coll = NEO240EN.fBuildTriggerDateDOW(drDayOfWeek)
                    End Select
                    dtm_i = Nothing
                    dtm_f = Nothing
                ' Event trigger: the source event id is the text before the colon in arg1, and
                ' empty text gives 0. arg2 chooses when it fires: started, running and stopped set
                ' letter "V" and finished sets "E". An unmatched arg2 leaves evAction at 0.
                Case My.Resources.StringResources.Evento
                    If arg1 IsNot Nothing Then
                        Dim eventID As Byte = 0
                        If arg1.length > 0 Then eventID = CByte(Split(CStr(arg1), ":")(0))
                        Dim evAction As Byte = 0
                        Select Case arg2
                            Case My.Resources.StringResources.IniciaEjecución
                                evAction = NEO240EN.TRIGGER_ACTIVATION_TYPES.On_Started
                                trgF = "V"
                            Case My.Resources.StringResources.FinalizaEjecución
                                evAction = NEO240EN.TRIGGER_ACTIVATION_TYPES.On_Finished
                                trgF = "E"
                            Case My.Resources.StringResources.EnEjecución
                                evAction = NEO240EN.TRIGGER_ACTIVATION_TYPES.On_Running
                                trgF = "V"
                            Case My.Resources.StringResources.Detenido
                                evAction = NEO240EN.TRIGGER_ACTIVATION_TYPES.On_Off
                                trgF = "V"
                        End Select
                        coll = NEO240EN.fBuildTriggerEvent(eventID, evAction)
                    Else
                        trgOK = False
                    End If
                ' arg1 is a pin label whose second and third characters are the number, so "G05"
                ' gives 5. Numbers above 20 are sent as ECI inputs renumbered from 1, so "G23"
                ' becomes ECI input 3; 20 and below stay GPIO triggers.
                Case My.Resources.StringResources.GPIOentrada
                    Dim gpio As UInt16 = CByte(arg1.Substring(1, 2))
                    trgF = "G"
                    If gpio > 20 Then
                        trgF = "e"      'ECI entrada
                        gpio = gpio - 20
                        coll = NEO240EN.fBuildTriggerECI(gpio)
                    Else
                        coll = NEO240EN.fBuildTriggerGPIO(gpio, False)
                    End If

                ' ECI input: arg1 is the input number itself.
                Case My.Resources.StringResources.ECIentrada
                    trgF = "e"
                    coll = NEO240EN.fBuildTriggerECI(CByte(arg1))
                ' Time trigger: "HH:mm:ss" text parsed with the current culture because the
                ' provider is Nothing. A single time sends hour, minute and second; a period sends
                ' start and end, for example "08:00:00" to "17:30:00".
                Case My.Resources.StringResources.Tiempo
                    trgF = "T"
                    Dim tmTime, tmTime_f As DateTime
                    Select Case arg1
                        Case My.Resources.StringResources.Unico
                            tmTime = DateTime.ParseExact(CStr(arg2), "HH:mm:ss", Nothing)
                            coll = NEO240EN.fBuildTriggerTime(CByte(tmTime.Hour), CByte(tmTime.Minute), CByte(tmTime.Second))
                        Case My.Resources.StringResources.Periodo
                            tmTime = DateTime.ParseExact(CStr(arg2), "HH:mm:ss", Nothing)
                            tmTime_f = DateTime.ParseExact(CStr(arg3), "HH:mm:ss", Nothing)
                            coll = NEO240EN.fBuildTriggerTime(CByte(tmTime.Hour), CByte(tmTime.Minute), CByte(tmTime.Second), CByte(tmTime_f.Hour), CByte(tmTime_f.Minute), CByte(tmTime_f.Second))
                    End Select
                ' arg1 maps to a microphone code: Cualquiera 0, STR_SCREEN_SYS_MIC_PA 1,
                ' STR_SCREEN_SYS_MIC_PA_PLUS 7 and STR_SCREEN_SYS_MIC_E 2; any other text leaves
                ' 0. arg2 and arg3 are passed as bytes.
                Case My.Resources.StringResources.ZALROVIO
                    trgF = "A"
                    Dim mic As Byte
                    Select Case arg1
                        Case My.Resources.StringResources.Cualquiera
                            mic = 0
                        Case STR_SCREEN_SYS_MIC_PA
                            mic = 1
                        Case STR_SCREEN_SYS_MIC_PA_PLUS
                            mic = 7
                        Case STR_SCREEN_SYS_MIC_E
                            mic = 2
                    End Select
                    coll = NEO240EN.fBuildTriggerZALROVIO(mic, CByte(arg2), CByte(arg3))
                ' System state: arg1 picks the state type and arg2 the activation. Unmatched text
                ' leaves the Byte at 0, and the IsDefined checks then reject the pair unless 0 is
                ' a member of that enum, so only recognised combinations reach fBuildTriggerSYS.
                Case My.Resources.StringResources.EstadoDelSistema
                    trgF = "S"
                    Dim TRG_TYPE As Byte
                    Dim TRG_ACT As Byte
                    Select Case arg1
                        Case My.Resources.StringResources.PA
                            TRG_TYPE = NEO240EN.TRIGGER_SYS_TYPES.eTRG_SYS_PA
                        Case My.Resources.StringResources.VA
                            TRG_TYPE = NEO240EN.TRIGGER_SYS_TYPES.eTRG_SYS_VA
                        Case My.Resources.StringResources.FLT
                            TRG_TYPE = NEO240EN.TRIGGER_SYS_TYPES.eTRG_SYS_FLT
                        Case My.Resources.StringResources.DIS
                            TRG_TYPE = NEO240EN.TRIGGER_SYS_TYPES.eTRG_SYS_PA_DIS
                    End Select
                    Select Case arg2
                        Case My.Resources.StringResources.Entrar
                            TRG_ACT = NEO240EN.TRIGGER_ACTIVATION_TYPES.On_Started
                        Case My.Resources.StringResources.Salir
                            TRG_ACT = NEO240EN.TRIGGER_ACTIVATION_TYPES.On_Finished
                        Case My.Resources.StringResources.Activo
                            TRG_ACT = NEO240EN.TRIGGER_ACTIVATION_TYPES.On_Running
                        Case My.Resources.StringResources.Inactivo
                            TRG_ACT = NEO240EN.TRIGGER_ACTIVATION_TYPES.On_Off
                    End Select
                    If [Enum].IsDefined(GetType(NEO240EN.TRIGGER_SYS_TYPES), TRG_TYPE) And [Enum].IsDefined(GetType(NEO240EN.TRIGGER_ACTIVATION_TYPES), TRG_ACT) Then
                        coll = NEO240EN.fBuildTriggerSYS(TRG_TYPE, TRG_ACT)
                    Else
                        trgOK = False
                    End If
                Case Else
                    trgOK = False
            End Select

            ' A trigger is sent only when its branch succeeded and produced a Collection.
            ' coll("code") becomes the trigger code and coll("data") the payload bytes.
            If trgOK = True And Not coll Is Nothing Then
                trgF = CStr(coll("code"))
                trgD = CType(coll("data"), Byte())


                ' In Visual Basic, Nothing compares equal to String.Empty, so both a missing id
                ' and an empty id add, and "0" adds too; any other numeric id edits that trigger.
                ' After an add, pNeedDataRefresh gets True only on state 1; edits and failed adds
                ' pass False.
                If id = String.Empty OrElse CByte(id) = 0 Then
                    coll_mn = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foSetAddTrigger(trgF, name, desc, trgD)
                    If coll_mn("state") = 1 Then
                        clsNEOcGUI.frmMain.viewProps.viewTriggerList.pNeedDataRefresh(True)
                    Else
                        clsNEOcGUI.frmMain.viewProps.viewTriggerList.pNeedDataRefresh(False)
                    End If
                Else
                    coll_mn = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foSetEditTrigger(CByte(id), trgF, name, desc, trgD)
                    clsNEOcGUI.frmMain.viewProps.viewTriggerList.pNeedDataRefresh(False)
                End If
                pShowErrorDialog(coll_mn, "")

            Else
                ' Rejected or unbuilt triggers show the parameter warning and still mark the
                ' trigger list for refresh.
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorParametros, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                clsNEOcGUI.frmMain.viewProps.viewTriggerList.pNeedDataRefresh(False)

            End If


        End If
    End Sub

    ''' <summary>
    ''' Validates the expression with fCheckValidCondition, passing False as the VA flag, before
    ''' doing anything else. For id 0, a condition still being created, it only puts the expression
    ''' into the condition list's pending row and closes the editor. For a stored id it writes
    ''' expression, name and description with True as the last argument, and closes the editor only
    ''' on state 1. An invalid expression shows an information dialog and leaves the editor open.
    ''' </summary>
    Friend Sub hGui_EventsConditionExpression(id As String, expr As String, name As String, desc As String)
        Dim coll As Collection = Nothing
        coll = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then
            pShowErrorDialog(coll, "")
        Else
            If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fCheckValidCondition(expr, False) = True Then
                If CByte(id) = 0 Then
                    '_ ' update GUI screen
                    clsNEOcGUI.frmMain.viewProps.viewConditionList.pUpdateNewConditionExpression(expr)

                    '_ ' close Window ?
                    If clsNEOcGUI.frmMain.viewProps.viewConditionList.fbConditionEditorIsVisible Then
                        clsNEOcGUI.frmMain.viewProps.viewConditionList.frmConditionEditor.pCloseWindow()
                    End If
                Else
                    name = fsValidateStringForNEO(name)
                    desc = fsValidateStringForNEO(desc)
                    coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foSetEditCondition(CByte(id), expr, name, desc, True)
                    If coll("state") = 1 Then
                        clsNEOcGUI.frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
                        If clsNEOcGUI.frmMain.viewProps.viewConditionList.fbConditionEditorIsVisible Then
                            clsNEOcGUI.frmMain.viewProps.viewConditionList.frmConditionEditor.pCloseWindow()
                        End If
                    End If
                    pShowErrorDialog(coll, "")
                End If

            Else
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorExpresionNoValida, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores a typed action structure on the device. Its runtime type chooses the fBuildAction*
    ''' call that turns it into bytes; an id of Nothing, empty or "0" adds it and any other id edits
    ''' it. A type with no branch, or a binary command with no bytes, leaves act Nothing and is
    ''' reported as MISSING_PARAMETERS.
    ''' </summary>
    Friend Sub hGui_EventsAddAction(id As String, name As String, desc As String, type As String, subtype As String, action As Object)
        Dim coll As Collection = fcCheckNeoMasterAvailable()
        Dim act As Byte() = Nothing
        If coll("state") = API_RESULT.OK Then

            If id Is Nothing Then
                id = "0"
            Else
                If id = String.Empty Then
                    id = "0"
                End If
            End If

            ' Select Case on GetType compares Type objects, so only the exact structure types
            ' listed match. action is late-bound, so its members are read by name at run time.
            Select Case action.GetType()
                Case GetType(NEO240EN.sT_Action_Volume)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionVol(action.vol, action.sources, action.zones)
                Case GetType(NEO240EN.sT_Action_Volume_Incr)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionVolIncr(action.vol_incr, action.sources, action.zones)
                Case GetType(NEO240EN.sT_Action_Mute)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionMute(action.mute, action.sources, action.zones)
                Case GetType(NEO240EN.sT_Action_Command_RS485)
                    ' Command actions carry either text or bytes, and is_text_cmd decides which
                    ' overload runs. A binary command whose cmd_bin is Nothing builds nothing.
                    If action.is_text_cmd Then
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildAction485Cmd(action.cmd_text, action.portVa)
                    Else
                        If action.cmd_bin IsNot Nothing Then
                            act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildAction485Cmd(action.cmd_bin, action.portVa)
                        End If
                    End If
                Case GetType(NEO240EN.sT_Action_Command_UDP)
                    If action.is_text_cmd Then
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionUDPCmd(action.port, action.ip, action.cmd_text)
                    Else
                        If action.cmd_bin IsNot Nothing Then
                            act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionUDPCmd(action.port, action.ip, action.cmd_bin)
                        End If
                    End If
                ' sT_Action_GPIO serves two editors: when type is Override its override list is
                ' used, otherwise its gpio list. Each list is copied element by element into a
                ' UInt16 array, and a missing list is passed as Nothing.
                Case GetType(NEO240EN.sT_Action_GPIO)
                    If type = My.Resources.StringResources.Override Then
                        Dim ov() As UInt16 = Nothing
                        If action.override IsNot Nothing Then
                            ReDim ov(action.override.length - 1)
                            Dim o As Integer
                            For o = 0 To action.override.length - 1
                                ov(o) = action.override(o)
                            Next
                        End If
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionSetGPIO_Override(action.value, ov)
                    Else
                        Dim gpios() As UInt16 = Nothing
                        If action.gpio IsNot Nothing Then
                            ReDim gpios(action.gpio.length - 1)
                            Dim g As Integer
                            For g = 0 To action.gpio.length - 1
                                gpios(g) = action.gpio(g)
                            Next
                        End If
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionSetGPIO(action.value, gpios)
                    End If
                Case GetType(NEO240EN.sT_Action_Set_External_Fault)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionSetExternalFault(action.enable, action.errors)

                ' In loop mode the message is built with 0 repetitions, the same value
                ' hGui_EventsEditActionApply sends when its endless flag is set.
                Case GetType(NEO240EN.sT_Action_Play_Msg)
                    If action.loopMode Then
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionPlayMsg(action.msgId, 0, action.playerSlot)
                    Else
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionPlayMsg(action.msgId, action.repetitions, action.playerSlot)
                    End If

                Case GetType(NEO240EN.sT_Action_Route)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionRoute(action.source, action.zones)
                Case GetType(NEO240EN.sT_Action_Execute_Other_Actions)
                    Dim acts() As UInt16 = Nothing
                    If action.actions IsNot Nothing Then
                        ReDim acts(action.actions.length - 1)
                        Dim a As Integer
                        For a = 0 To action.actions.length - 1
                            acts(a) = action.actions(a)
                        Next
                    End If
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionExeOtherActions(acts)

                Case GetType(NEO240EN.sT_Action_Delay)
                    ' The delay builder is a shared NEO240EN function rather than a method of the
                    ' device reference.
                    act = NEO240EN.fBuildActionDelay(action.hours, action.minutes, action.seconds)

                Case GetType(NEO240EN.sT_Action_Enter_EMG)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionEnterEMG()
                Case GetType(NEO240EN.sT_Action_Exit_EMG)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionExitEMG()

                Case GetType(NEO240EN.sT_Action_Undo_Changes)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionUndoChanges()

                    'Acciones de tipo zonal
                Case GetType(NEO240EN.sT_Action_Evac_Zone)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionEvacZone(action.enable, action.zones)

                Case GetType(NEO240EN.sT_Action_Alert_Zone)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionAlertZone(action.enable, action.zones)

                Case GetType(NEO240EN.sT_Action_Set_Zone_EMG)
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionSetZoneEMG(action.enable, action.zones)

            End Select

            If Not act Is Nothing Then
                'Add Action
                Dim applyState As Boolean = False
                ' Name and description are validated only once a payload exists; id then picks
                ' edit or add.
                name = fsValidateStringForNEO(name)
                desc = fsValidateStringForNEO(desc)
                If id <> "0" Then
                    'update
                    coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foSetEditAction(CByte(id), act, name, desc)
                Else
                    'Add action
                    coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foSetAddAction(act, name, desc)
                    applyState = True    'change to apply new state on event editor
                End If

                clsNEOcGUI.frmMain.viewProps.viewActionList.pNeedDataRefresh(applyState)
                pShowErrorDialog(coll, "")
            Else
                'manage other action type here in future releases
                coll.Clear()
                coll.Add(API_RESULT.MISSING_PARAMETERS, "state")
                pShowErrorDialog(coll, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' First half of the action edit round trip. It writes the parsed id into the late-bound
    ''' action, casts it to the structure expected for type, and opens the action editor with the
    ''' lookup lists that type needs: zones, sources, installed actions, pin rows or audio records.
    ''' hGui_EventsEditActionApply handles the editor's answer. NeoConfig is read directly, without
    ''' checking that the master answers.
    ''' </summary>
    Friend Sub hGui_EventsEditAction(id As String, type As String, subtype As String, action As Object)
        'Modificar también después ev.actions(id).action para que pueda ser actualizado según la selección del combo de action list
        Dim intId As Byte = 0
        If id Is Nothing Or id = String.Empty Then
            intId = 0
        Else
            intId = CByte(id)
        End If
        action.id = intId
        Select Case type
            Case My.Resources.StringResources.NivelDeVolumen
                action = CType(action, NEO240EN.sT_Action_Volume)
                ' Zona subtype gets the zone table; any other subtype gets both source tables,
                ' sources then sources_cn. The volume change and mute branches below follow the
                ' same rule.
                If subtype = My.Resources.StringResources.Zona Then
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.zones})
                Else
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources, Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources_cn})
                End If

            Case My.Resources.StringResources.CambioDeVolumen
                action = CType(action, NEO240EN.sT_Action_Volume_Incr)
                If subtype = My.Resources.StringResources.Zona Then
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.zones})
                Else
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources, Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources_cn})
                End If

            Case My.Resources.StringResources.Mute
                action = CType(action, NEO240EN.sT_Action_Mute)
                If subtype = My.Resources.StringResources.Zona Then
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.zones})
                Else
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources, Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources_cn})
                End If

            ' Zonal actions always take the zone table, with no subtype test.
            Case My.Resources.StringResources.AccionEVACzonal
                action = CType(action, NEO240EN.sT_Action_Evac_Zone)
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.zones})

            Case My.Resources.StringResources.AccionALERTzonal
                action = CType(action, NEO240EN.sT_Action_Alert_Zone)
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.zones})

            Case My.Resources.StringResources.AccionEMGzonal
                action = CType(action, NEO240EN.sT_Action_Set_Zone_EMG)
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.zones})

            Case My.Resources.StringResources.AccionErrorExterno
                action = CType(action, NEO240EN.sT_Action_Set_External_Fault)
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, Nothing)

            ' Command editors receive no lookup list, and an unmatched subtype opens nothing.
            Case My.Resources.StringResources.Comando
                Select Case subtype
                    Case My.Resources.StringResources.UDP
                        action = CType(action, NEO240EN.sT_Action_Command_UDP)
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, Nothing)

                    Case My.Resources.StringResources.RS4851puertoPA, My.Resources.StringResources.RS4851puertoVA
                        action = CType(action, NEO240EN.sT_Action_Command_RS485)
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, Nothing)
                End Select


            Case My.Resources.StringResources.Retardo
                action = CType(action, NEO240EN.sT_Action_Delay)


            ' The editor gets three label arrays decoded from each installed action, indexed like
            ' aInstalled, plus aInstalled itself, so a chosen row maps back to its action id. With
            ' no installed actions it gets Nothing.
            Case My.Resources.StringResources.EjecutarAcciones
                action = CType(action, NEO240EN.sT_Action_Execute_Other_Actions)
                If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events.aInstalled IsNot Nothing Then
                    Dim type_ As String() = Nothing
                    Dim subtype_ As String() = Nothing
                    Dim arg_ As String() = Nothing
                    ReDim type_(Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events.aInstalled.Length - 1)
                    ReDim subtype_(type_.Length - 1)
                    ReDim arg_(type_.Length - 1)
                    For i As Integer = 0 To type_.Length - 1
                        Dim act As Object = DirectCast(NEO240EN.fDecodeAction(Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events.aInstalled(i)), Object)
                        type_(i) = fsGetActionType(act)
                        subtype_(i) = fsGetActionSubtype(act)
                        arg_(i) = fsGetActionArgument(act)
                    Next
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {type_, subtype_, arg_, Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events.aInstalled})
                Else
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, Nothing)
                End If


            ' One row per local GPIO pin, numbered from 1: pin index 4 becomes id "05" and label
            ' "G05", and device is the four-digit device id followed by the model. usedBy lists
            ' triggers when any exist, otherwise actions, otherwise stays empty. The editor is
            ' opened only inside the check for a GPIO table.
            Case My.Resources.StringResources.GPIO
                Dim ar_values() As stGPIO_INFO = New stGPIO_INFO() {}
                Dim neoDevice As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
                action = CType(action, NEO240EN.sT_Action_GPIO)

                If neoDevice.DLLReference.NeoConfig.ioPins.gpio IsNot Nothing Then            'PI_50--> lee el GPIO solo si pueden
                    ReDim ar_values(neoDevice.DLLReference.NeoConfig.ioPins.gpio.Length - 1) ' The number of GPIOs per device must not be variable

                    For iGpio As Integer = 0 To neoDevice.DLLReference.NeoConfig.ioPins.gpio.Length - 1 'PI_50 --> adaptación temporal (parse del estado de los GPio disponibles, antes lo había en mdlMain).
                        With ar_values(iGpio)
                            .id = String.Format("{0:00}", iGpio + 1)
                            .device = String.Format("{0:0000}", neoDevice.Id) & " " & neoDevice.Model
                            .label = ("G" + String.Format("{0:00}", iGpio + 1))
                            If neoDevice.DLLReference.NeoConfig.ioPins.gpio(iGpio).dirOutput Then
                                .direction = My.Resources.StringResources.Salida
                            Else
                                .direction = My.Resources.StringResources.Entrada
                            End If

                            If neoDevice.DLLReference.NeoConfig.ioPins.gpio(iGpio).activationValue Then
                                .activation = My.Resources.StringResources.Alto
                            Else
                                .activation = My.Resources.StringResources.Bajo
                            End If

                            If neoDevice.DLLReference.NeoConfig.ioPins.gpio(iGpio).triggers IsNot Nothing Then 'CHECKS if GPIO is used by a Trigger
                                .usedBy = My.Resources.StringResources.Disparadores & ": " & String.Join(", ", neoDevice.DLLReference.NeoConfig.ioPins.gpio(iGpio).triggers)
                            Else                                                              'CHECKS if GPIO is used by an Action
                                If neoDevice.DLLReference.NeoConfig.ioPins.gpio(iGpio).actions IsNot Nothing Then
                                    .usedBy = My.Resources.StringResources.Acciones & ": " & String.Join(", ", neoDevice.DLLReference.NeoConfig.ioPins.gpio(iGpio).actions)
                                Else
                                    .usedBy = String.Empty
                                End If

                            End If
                        End With
                    Next

                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {ar_values}) 'PI_50

                End If

            ' Builds one row per override output across the master and its flexnet slaves,
            ' numbered continuously. With 8 master outputs and one slave of 16, the master gives
            ' OV0001 to OV0008 and the slave OV0009 to OV0024. iOV is that running number, shared
            ' by both loops, and it is also the value searched for in action override lists.
            Case My.Resources.StringResources.Override
                Dim ar_values() As stOVERRIDE_INFO = New stOVERRIDE_INFO() {}
                Dim neoDevice As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)
                Dim Qty As Integer = 0
                Dim iOV As Integer = 0
                Dim zone As Integer = 0

                action = CType(action, NEO240EN.sT_Action_GPIO)

                If neoDevice.DLLReference.NeoConfig.ioPins.ov IsNot Nothing Then            'PI_50--> lee el GPIO solo si pueden
                    ' Master rows take their count from deviceInfo.outputsCount and read zone and
                    ' action users from ioPins.ov at the same index.
                    Qty = neoDevice.DLLReference.NeoConfig.deviceInfo.outputsCount
                    ReDim ar_values(Qty - 1) ' The number of GPIOs per device must not be variable

                    For iGoB As Integer = 0 To neoDevice.DLLReference.NeoConfig.deviceInfo.outputsCount - 1
                        iOV += 1 ' each slave PE may have 16 GPIO
                        With ar_values(iOV - 1)
                            'Here we add values of slave Option Boards
                            .id = String.Format("{0:0000}", iOV)
                            .device = String.Format("{0:0000}", neoDevice.Id) & " " & neoDevice.Model
                            .label = "OV" + String.Format("{0:0000}", iOV)
                            'Zona a la que pertenece
                            zone = neoDevice.DLLReference.NeoConfig.ioPins.ov(iGoB).zoneId
                            ' zoneId is 1-based into zm.zones. 0 or a value past the table leaves
                            ' zone empty; zoneId 3 gives "0003 " plus zones(2).name.
                            If zone > 0 And zone <= neoDevice.DLLReference.NeoConfig.zm.zones.Length Then
                                .zone = String.Format("{0:0000}", zone) & " " & neoDevice.DLLReference.NeoConfig.zm.zones(zone - 1).name
                            Else
                                .zone = String.Empty
                            End If

                            ' For master outputs usedBy comes straight from the device's
                            ' per-output action list, and both Nothing and an empty list mean
                            ' unused.
                            If neoDevice.DLLReference.NeoConfig.ioPins.ov(iGoB).actions Is Nothing Then                'CHECKS if GPIO is used by an Action
                                .usedBy = String.Empty
                            Else
                                If neoDevice.DLLReference.NeoConfig.ioPins.ov(iGoB).actions.Length = 0 Then                'CHECKS if GPIO is used by an Action
                                    .usedBy = String.Empty
                                Else
                                    .usedBy = My.Resources.StringResources.Acciones & ": " & String.Join(", ", neoDevice.DLLReference.NeoConfig.ioPins.ov(iGoB).actions)
                                End If
                            End If


                        End With
                    Next
                End If

                ' Each slave adds its outputsCount to Qty, and ReDim Preserve grows the row array
                ' before filling so earlier rows keep their values.
                If neoDevice.DLLReference.NeoConfig.flexnetSlaves IsNot Nothing Then
                    For iSL As Integer = 0 To neoDevice.DLLReference.NeoConfig.flexnetSlaves.Length - 1 ' the number of Slave Units (LEON) connected to this NEO.
                        Qty += neoDevice.DLLReference.NeoConfig.flexnetSlaves(iSL).outputsCount
                        ReDim Preserve ar_values(Qty - 1) 'adjust Array size
                        ' Slave rows take id and model from the NEOExtension found by flexnet id
                        ' and zoneId from that slave's own ov table, but zone names still come
                        ' from the master's zone table.
                        Dim slave As NEOExtension = Sistema.getEquipmentNEOextensionByFlexnetId(neoDevice.DLLReference.NeoConfig.flexnetSlaves(iSL).id)

                        For iOB As Integer = 0 To neoDevice.DLLReference.NeoConfig.flexnetSlaves(iSL).outputsCount - 1
                            iOV += 1 ' every new GPIO 
                            With ar_values(iOV - 1)
                                'Here we add values of slave Option Boards
                                .id = String.Format("{0:0000}", iOV)
                                .device = String.Format("{0:0000}", slave.id) & " " & slave.Model
                                .label = "OV" + String.Format("{0:0000}", iOV)
                                'Zona a la que pertenece
                                zone = slave.DLLReference.NeoConfig.ioPins.ov(iOB).zoneId
                                If zone > 0 And zone <= neoDevice.DLLReference.NeoConfig.zm.zones.Length Then
                                    .zone = String.Format("{0:0000}", zone) & " " & neoDevice.DLLReference.NeoConfig.zm.zones(zone - 1).name
                                Else
                                    .zone = String.Empty
                                End If

                                'Evaluate Trigger using it
                                .usedBy = String.Empty

                                ' No per-output user list is read for slave outputs, so usedBy is
                                ' rebuilt by decoding each installed action and keeping the ids of
                                ' GPIO actions whose override list contains this running number.
                                ' The ids are joined with ", " and prefixed with the Acciones
                                ' text: actions 4 and 9 both listing output 12 give "Acciones: 4,
                                ' 9" on row OV0012.
                                If neoDevice.DLLReference.NeoConfig.events.aInstalled IsNot Nothing Then

                                    For Each nAct As NEO240EN.sT_ACTION In neoDevice.DLLReference.NeoConfig.events.aInstalled

                                        If nAct.action IsNot Nothing Then
                                            Dim laction As Object = DirectCast(NEO240EN.fDecodeAction(nAct), Object)

                                            If laction.GetType() = GetType(NEO240EN.sT_Action_GPIO) Then
                                                Dim actionGPIO As NEO240EN.sT_Action_GPIO = DirectCast(laction, NEO240EN.sT_Action_GPIO)
                                                If actionGPIO.override IsNot Nothing Then
                                                    If Array.IndexOf(actionGPIO.override, CUShort(iOV)) >= 0 Then
                                                        If Not .usedBy = String.Empty Then
                                                            .usedBy += ", "
                                                        End If
                                                        .usedBy += actionGPIO.id.ToString
                                                    End If
                                                End If
                                            End If

                                        End If
                                    Next
                                    If Not .usedBy = String.Empty Then
                                        .usedBy = My.Resources.StringResources.Acciones & ": " & .usedBy
                                    End If
                                End If
                            End With
                        Next
                    Next
                End If

                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {ar_values}) 'PI_50

            ' In DEVICE work mode the audioRecords list is passed as it is. In other modes a
            ' missing list is replaced by an empty array, so the editor always receives an array.
            Case My.Resources.StringResources.Mensaje
                action = CType(action, NEO240EN.sT_Action_Play_Msg)
                If Sistema.WorkMode = Sys.WorkingMode.DEVICE Then
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.audioRecords})
                Else
                    If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.audioRecords Is Nothing Then
                        Dim ar_values() As NEO240EN.sT_AUDIO_RECORD = New NEO240EN.sT_AUDIO_RECORD() {}
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {ar_values})
                    Else
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.audioRecords})
                    End If
                End If

            ' Route editor sources: all entries of zm.sources plus those of sources_cn that are
            ' not hidden and are permanent, keyed by id. Dictionary.Add throws ArgumentException
            ' on a repeated key, so ids must be unique across both tables.
            Case My.Resources.StringResources.Rutar
                action = CType(action, NEO240EN.sT_Action_Route)
                Dim sources As Dictionary(Of Byte, String) = New Dictionary(Of Byte, String)
                For i As Integer = 0 To Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources.Length - 1
                    sources.Add(Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources(i).id, Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources(i).name)
                Next

                If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources_cn IsNot Nothing Then
                    For i As Integer = 0 To Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources_cn.Length - 1
                        If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources_cn(i).hidden = False And Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources_cn(i).permanent Then
                            sources.Add(Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources_cn(i).id, Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.sources_cn(i).name)
                        End If
                    Next
                End If

                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(CByte(id), type, subtype, action, {sources, Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.zm.zones})

            Case My.Resources.StringResources.DeshacerCambios
                action = CType(action, NEO240EN.sT_Action_Undo_Changes)

            Case My.Resources.StringResources.IniciarEmergencia
                action = CType(action, NEO240EN.sT_Action_Enter_EMG)

            Case My.Resources.StringResources.DetenerEmergencia
                action = CType(action, NEO240EN.sT_Action_Exit_EMG)

        End Select

    End Sub

    ''' <summary>
    ''' Second half of the action edit round trip. type picks how the positional args are read,
    ''' mostly args(0) as value or flag and args(1) as a list of ids, and the action's byte form
    ''' ends up in act. Each recognised type sets renew_event; an unknown type leaves it False and
    ''' nothing happens. A stored action (id above 0) is written with the name and description held
    ''' in action, and a new one becomes the editor's pending row.
    ''' </summary>
    Friend Sub hGui_EventsEditActionApply(id As String _
                                          , type As String _
                                          , subtype As String _
                                          , action As Object _
                                          , args() As Object)
        Dim coll As Collection = Nothing
        Dim act As Byte() = Nothing
        Dim renew_event As Boolean = False
        coll = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then
            pShowErrorDialog(coll, "")
            Exit Sub
        End If

        If coll("state") = API_RESULT.OK Then
            Select Case type
                Case My.Resources.StringResources.IniciarEmergencia
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionEnterEMG()
                    renew_event = True
                Case My.Resources.StringResources.DetenerEmergencia
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionExitEMG()
                    renew_event = True
                Case My.Resources.StringResources.DeshacerCambios
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionUndoChanges()
                    renew_event = True
                ' Delay args are hours, minutes and seconds in that order, each as a Byte.
                Case My.Resources.StringResources.Retardo
                    act = NEO240EN.fBuildActionDelay(CByte(args(0)), CByte(args(1)), CByte(args(2)))
                    renew_event = True
                ' The mask copies args(1) element by element as UInt16 ids, and an empty args(1)
                ' gives an empty mask. With subtype Zona the mask fills the zones parameter and
                ' sources is Nothing, otherwise the reverse. fsGetActionSubtype applies the same
                ' test when it reports Zona or Fuente.
                Case My.Resources.StringResources.NivelDeVolumen
                    Dim volMask() As UInt16 = Nothing
                    Dim m As UInt16 = 0

                    ReDim volMask(args(1).length - 1)
                    For Each d As Object In args(1)
                        volMask(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    If subtype = My.Resources.StringResources.Zona Then
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionVol(CShort(args(0)), Nothing, volMask)
                    Else
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionVol(CShort(args(0)), volMask, Nothing)
                    End If
                    renew_event = True
                Case My.Resources.StringResources.CambioDeVolumen
                    Dim volMask() As UInt16 = Nothing
                    Dim m As UInt16 = 0

                    ReDim volMask(args(1).length - 1)
                    For Each d As Object In args(1)
                        volMask(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    If subtype = My.Resources.StringResources.Zona Then
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionVolIncr(CShort(args(0)), Nothing, volMask)
                    Else
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionVolIncr(CShort(args(0)), volMask, Nothing)
                    End If
                    renew_event = True
                ' Mute reads args(0) as a Boolean and places the mask by the same zone or source
                ' rule as volume.
                Case My.Resources.StringResources.Mute
                    Dim muteMask() As UInt16 = Nothing
                    Dim m As UInt16 = 0
                    ReDim muteMask(args(1).length - 1)
                    For Each d As Object In args(1)
                        muteMask(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    If subtype = My.Resources.StringResources.Zona Then
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionMute(CBool(args(0)), Nothing, muteMask)
                    Else
                        act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionMute(CBool(args(0)), muteMask, Nothing)
                    End If
                    renew_event = True
                    'Acciones evac zonal
                Case My.Resources.StringResources.AccionEVACzonal
                    ' Zonal evacuation, alert and EMG actions take args(0) as the enable flag and
                    ' args(1) as zone ids; no subtype is involved.
                    Dim eveacMask() As UInt16 = Nothing
                    Dim m As UInt16 = 0
                    ReDim eveacMask(args(1).length - 1)
                    For Each d As Object In args(1)
                        eveacMask(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionEvacZone(CBool(args(0)), eveacMask)
                    renew_event = True
                    'Acciones Alert zonal
                Case My.Resources.StringResources.AccionALERTzonal
                    Dim aletMask() As UInt16 = Nothing
                    Dim m As UInt16 = 0
                    ReDim aletMask(args(1).length - 1)
                    For Each d As Object In args(1)
                        aletMask(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionAlertZone(CBool(args(0)), aletMask)
                    renew_event = True
                    'Acciones set EMG zonal
                Case My.Resources.StringResources.AccionEMGzonal
                    Dim emgxMask() As UInt16 = Nothing
                    Dim m As UInt16 = 0
                    ReDim emgxMask(args(1).length - 1)
                    For Each d As Object In args(1)
                        emgxMask(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionSetZoneEMG(CBool(args(0)), emgxMask)
                    renew_event = True
                ' args(0) is the format, args(1) the IP, args(2) the UDP port and args(3) the
                ' command text. Only the HEX format converts args(3) to bytes; for any other
                ' format msg stays Nothing and the text overload is used. An unmatched subtype
                ' leaves renew_event False.
                Case My.Resources.StringResources.Comando
                    Dim msg As Byte() = Nothing
                    If args(0) = My.Resources.StringResources.HEX Then msg = ConvertHexCodes2Bytes(CStr(args(3)))
                    If subtype = My.Resources.StringResources.UDP Then
                        If msg Is Nothing Then
                            act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionUDPCmd(CUShort(args(2)), args(1), args(3))
                        Else
                            act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionUDPCmd(CUShort(args(2)), args(1), msg)
                        End If
                        renew_event = True
                    ElseIf subtype = My.Resources.StringResources.RS4851puertoPA Then
                        If msg Is Nothing Then
                            ' The PA-port text call passes no port flag and the byte call passes
                            ' False, while both VA-port calls pass True.
                            act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildAction485Cmd(args(3))
                        Else
                            act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildAction485Cmd(msg, False)
                        End If
                        renew_event = True
                    ElseIf subtype = My.Resources.StringResources.RS4851puertoVA Then
                        If msg Is Nothing Then
                            act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildAction485Cmd(args(3), True)
                        Else
                            act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildAction485Cmd(msg, True)
                        End If
                        renew_event = True
                    End If
                ' GPIO: args(0) is the value to set and args(1) the pin numbers.
                Case My.Resources.StringResources.GPIO
                    Dim gpios() As UInt16 = Nothing
                    Dim m As UInt16 = 0
                    ReDim gpios(args(1).length - 1)
                    For Each d As Object In args(1)
                        gpios(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionSetGPIO(CBool(args(0)), gpios)
                    renew_event = True
                Case My.Resources.StringResources.AccionErrorExterno
                    Dim errors() As UInt16 = Nothing
                    Dim m As UInt16 = 0
                    ReDim errors(args(1).length - 1)         'Rellenar en base a un Array con todos los valores pendientes
                    For Each d As Object In args(1)
                        errors(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionSetExternalFault(CBool(args(0)), errors)
                    renew_event = True                        'PI_2
                ' Override uses the same argument layout as GPIO but sends the ids through
                ' fBuildActionSetGPIO_Override. These are the running OV numbers listed by
                ' hGui_EventsEditAction.
                Case My.Resources.StringResources.Override
                    Dim ov() As UInt16 = Nothing
                    Dim m As UInt16 = 0
                    ReDim ov(args(1).length - 1)
                    For Each d As Object In args(1)
                        ov(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionSetGPIO_Override(CBool(args(0)), ov)
                    renew_event = True
                ' args(3) equal to 2 selects the alarm-tones player slot, and any other value the
                ' announcements slot. A set args(1) means endless and sends 0 repetitions,
                ' otherwise args(0) is the count. args(2) is the message id as text.
                Case My.Resources.StringResources.Mensaje
                    Dim pSlot As Byte = NEO240EN.PLAYER_SLOT_ANNOUNCEMENTS
                    If CByte(args(3)) = 2 Then
                        pSlot = NEO240EN.PLAYER_SLOT_ALARM_TONES
                    End If
                    Dim rep As UInt16
                    If CBool(args(1)) Then
                        rep = 0
                    Else
                        rep = CUShort(args(0))
                    End If
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionPlayMsg(CStr(args(2)), rep, pSlot)
                    renew_event = True
                ' The source is the number before the colon in args(0), so "5:..." gives 5, or 0
                ' when args(0) is the Ninguna text.
                Case My.Resources.StringResources.Rutar
                    Dim source As UInt16
                    Dim zoneMask() As UInt16 = Nothing
                    Dim m As UInt16 = 0
                    If args(0).ToString = My.Resources.StringResources.Ninguna Then
                        source = 0
                    Else
                        source = CUShort(args(0).ToString.Split(":"c)(0))
                    End If

                    ReDim zoneMask(args(1).length - 1)
                    For Each d As Object In args(1)
                        zoneMask(m) = CUShort(args(1)(m))
                        m += 1
                    Next
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionRoute(source, zoneMask)
                    renew_event = True
                ' For this type the list of action ids is in args(0), not args(1).
                Case My.Resources.StringResources.EjecutarAcciones
                    Dim nActs() As UInt16 = Nothing
                    Dim m As UInt16 = 0
                    ReDim nActs(args(0).length - 1)
                    For Each d As Object In args(0)
                        nActs(m) = CUShort(args(0)(m))
                        m += 1
                    Next
                    act = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fBuildActionExeOtherActions(nActs)
                    renew_event = True
            End Select

            If renew_event Then
                ' For a stored action the editor closes only when the device returns state 1;
                ' otherwise it stays open and the result is shown.
                If CByte(id) > 0 Then
                    coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foSetEditAction(CByte(id) _
                                                                           , act _
                                                                           , action.name _
                                                                           , action.desc)
                    If coll("state") = 1 Then
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pNeedDataRefresh(False)
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pCloseActionEditor()
                    End If
                    pShowErrorDialog(coll, "")
                ElseIf CByte(id) = 0 Then
                    'add action to ACTION array
                    Dim nAct As New NEO240EN.sT_ACTION
                    ' A new action is not sent. Its bytes are wrapped in an sT_ACTION with the
                    ' editor's name, description and id, decoded with fDecodeAction, and handed to
                    ' the list as its pending row.
                    nAct.action = act
                    nAct.name = action.name
                    nAct.desc = action.desc
                    nAct.id = action.id
                    action = NEO240EN.fDecodeAction(nAct)
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pUpdateEditRowAction(action)
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pCloseActionEditor()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the event configuration to a file the user picks. In DEVICE work mode with no edit
    ''' session the device exports it through foExportEventConfiguration; during an edit session or
    ''' in other work modes fEncodeOfflineEventManager writes it instead. The chosen folder is
    ''' stored in _eventFilesDir for the next dialog, even if the write then fails.
    ''' </summary>
    Friend Sub hGui_EventsExportToFile()
        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then
            pShowErrorDialog(coll, "")
            Exit Sub
        End If

        Dim _saveFileDialog = New System.Windows.Forms.SaveFileDialog

        _saveFileDialog.InitialDirectory = _eventFilesDir

        ' Cancelling the dialog skips the export and leaves _eventFilesDir unchanged.
        If _saveFileDialog.ShowDialog = DialogResult.OK Then
            'get new folder
            _eventFilesDir = IO.Path.GetDirectoryName(_saveFileDialog.FileName)

            If Sistema.WorkMode = Sys.WorkingMode.DEVICE And Not Sistema.EventEditActive Then
                coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foExportEventConfiguration(_saveFileDialog.FileName)
            Else
                coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fEncodeOfflineEventManager(_saveFileDialog.FileName)
            End If

            If coll("state") <> NEO240EN.NEO_RESULT.OK Then
                pShowErrorDialog(coll, "")
            Else
                '_ ' confirm WriteOK
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.EventosExportadosOk, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
            End If
        End If

        ' The dialog is disposed whether or not the user confirmed it.
        _saveFileDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Reads an event configuration file after a Yes/No confirmation whose text depends on the work
    ''' mode. During an edit session or in OFFLINE mode the file is decoded with
    ''' fDecodeOfflineEventManager and pFixEvents runs; otherwise the device imports it. On success
    ''' each visible list is marked for refresh, and hidden lists are left alone.
    ''' </summary>
    Friend Sub hGui_EventsImportFromFile()
        Dim enableState As String = String.Empty
        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then
            pShowErrorDialog(coll, "")
            Exit Sub
        End If

        Dim _openFileDialog = New System.Windows.Forms.OpenFileDialog
        _openFileDialog.InitialDirectory = _eventFilesDir
        ' Cancelling either the file dialog or the confirmation changes nothing, including
        ' _eventFilesDir.
        If _openFileDialog.ShowDialog = DialogResult.OK Then
            If Sistema.WorkMode = Sys.WorkingMode.DEVICE Then
                enableState = My.Resources.StringResources.EventoImportarAviso
            Else
                enableState = My.Resources.StringResources.EventoImportarAvisoOffline
            End If

            If clsNEOcGUI.foShowYesNoDialog(enableState, STR_APP_NAME, clsFrmDialog.Image.Question, "", False, False, "", False) = DialogResult.Yes Then
                'get new folder
                _eventFilesDir = IO.Path.GetDirectoryName(_openFileDialog.FileName)

                ' pFixEvents runs right after the offline decode, before its result state is
                ' checked.
                If Sistema.EventEditActive Or Sistema.WorkMode = Sys.WorkingMode.OFFLINE Then
                    coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.fDecodeOfflineEventManager(_openFileDialog.FileName)
                    pFixEvents()

                Else
                    coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foImportEventConfiguration(_openFileDialog.FileName)
                End If

                If coll("state") <> NEO240EN.NEO_RESULT.OK Then
                    pShowErrorDialog(coll, "")
                Else
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.EventosImportadosOk, STR_APP_NAME, clsFrmDialog.Image.Information, "", False)
                    If clsNEOcGUI.frmMain.viewProps.viewActionList.fbIsVisible Then clsNEOcGUI.frmMain.viewProps.viewActionList.pNeedDataRefresh(False)
                    If clsNEOcGUI.frmMain.viewProps.viewConditionList.fbIsVisible Then clsNEOcGUI.frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
                    If clsNEOcGUI.frmMain.viewProps.viewTriggerList.fbIsVisible Then clsNEOcGUI.frmMain.viewProps.viewTriggerList.pNeedDataRefresh(False)
                    If clsNEOcGUI.frmMain.viewProps.viewEventList.fbIsVisible Then clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh(False)
                End If
            End If
        End If
        _openFileDialog.Dispose()
    End Sub

    ''' <summary>
    ''' After the user confirms, asks the device to reset all events. On success each visible list
    ''' view is marked for refresh; on failure the result is shown and nothing else happens.
    ''' </summary>
    Friend Sub hGui_EventsFactoryReset()
        Dim enableState As String = String.Empty
        Dim coll As Collection = Nothing

        coll = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then
            pShowErrorDialog(coll, "")
            Exit Sub
        End If

        enableState = My.Resources.StringResources.AvisoEventosBorrarTodo


        If clsNEOcGUI.foShowYesNoDialog(enableState, STR_APP_NAME, clsFrmDialog.Image.Question, "", False, False, "", False) = DialogResult.Yes Then

            coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foSetEventsFactoryReset()

            If coll("state") <> NEO240EN.NEO_RESULT.OK Then
                pShowErrorDialog(coll, "")
                Exit Sub
            Else
                If clsNEOcGUI.frmMain.viewProps.viewActionList.fbIsVisible Then clsNEOcGUI.frmMain.viewProps.viewActionList.pNeedDataRefresh(False)
                If clsNEOcGUI.frmMain.viewProps.viewConditionList.fbIsVisible Then clsNEOcGUI.frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
                If clsNEOcGUI.frmMain.viewProps.viewTriggerList.fbIsVisible Then clsNEOcGUI.frmMain.viewProps.viewTriggerList.pNeedDataRefresh(False)
                If clsNEOcGUI.frmMain.viewProps.viewEventList.fbIsVisible Then clsNEOcGUI.frmMain.viewProps.viewEventList.pNeedDataRefresh(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the device into event edit mode, then rereads the edit flag into
    ''' Sistema.EventEditActive through pUpdateSystemEventsEditMode, so the GUI follows what the
    ''' device reports.
    ''' </summary>
    Friend Sub hGui_EnterEventsEditMode()
        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then
            pShowErrorDialog(coll, "")
            Exit Sub
        End If

        'Entering edition mode here
        Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.sEventManagerEnterEditorMode()

        'Updating values with the new ones
        pUpdateSystemEventsEditMode()
    End Sub

    ''' <summary>
    ''' Leaves event edit mode, keeping the changes when confirmChanges is True. Pending cell edits
    ''' in all four grids are cancelled first so no half-typed value is committed. The lists are
    ''' then cleared, the device is told to exit, and the edit flag is reread whatever the result.
    ''' </summary>
    Friend Sub hGui_ExitEventsEditMode(confirmChanges As Boolean)
        Dim coll As Collection
        coll = fcCheckNeoMasterAvailable()
        If coll("state") = API_RESULT.OK Then
            clsNEOcGUI.frmMain.viewProps.viewEventList.frmEventStatusListDatagrid.dgvShowInfo.CancelEdit()
            clsNEOcGUI.frmMain.viewProps.viewTriggerList.frmTriggerListDatagrid.dgvShowInfo.CancelEdit()
            clsNEOcGUI.frmMain.viewProps.viewConditionList.frmConditionListDatagrid.dgvShowInfo.CancelEdit()
            clsNEOcGUI.frmMain.viewProps.viewActionList.frmActionListDatagrid.dgvShowInfo.CancelEdit()

            'Clear event editor lists so when they are shown they are empty
            ' If not DATA does not debe cleared.
            clsNEOcGUI.frmMain.viewProps.viewEventList.pClearList()
            clsNEOcGUI.frmMain.viewProps.viewTriggerList.pClearList()
            clsNEOcGUI.frmMain.viewProps.viewConditionList.pClearList()
            clsNEOcGUI.frmMain.viewProps.viewActionList.pClearList()

            'Exiting edit mode here
            coll = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.foEventManagerExitEditorMode(confirmChanges)
            ' A failed exit is shown, but the flag is still reread so the GUI matches the mode the
            ' device reports.
            If coll("state") <> NEO240EN.NEO_RESULT.OK Then
                pShowErrorDialog(coll, "")
            End If

            'Updating values with the new ones
            pUpdateSystemEventsEditMode()
        End If
    End Sub

    ''' <summary>
    ''' Copies the device's EventManagerEditModeActive into Sistema.EventEditActive, or False when
    ''' no NEO device is selected, and then updates the forms. Does nothing when Sistema is Nothing.
    ''' </summary>
    Friend Sub pUpdateSystemEventsEditMode()
        If Not Sistema Is Nothing Then
            If Not Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO) Is Nothing Then
                Sistema.EventEditActive = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.EventManagerEditModeActive
            Else
                Sistema.EventEditActive = False
            End If

            pUpdateEventEditModeFormsState()
        End If

    End Sub

    ''' <summary>
    ''' Sets editing controls from the edit flag and user permissions. The main window gets DEV_Conf
    ''' and the raw edit flag. A list is editable only when edit mode is active and the user holds
    ''' VAS_Conf (bVAevents True) or PAS_Conf. Only the first visible list, checked in the order
    ''' event, trigger, condition, action, is notified.
    ''' </summary>
    Friend Sub pUpdateEventEditModeFormsState()
        Dim permission As Boolean = False
        If bVAevents Then
            permission = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf)
        Else
            permission = clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf)
        End If

        With clsNEOcGUI.frmMain
            .pSetEventsEditModeControlsState(clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf), Sistema.EventEditActive)

            'Only notify the form that is visible
            If .viewProps.viewEventList.fbIsVisible Then
                .viewProps.viewEventList.pUpdateEditMode(Sistema.EventEditActive And permission)
            ElseIf .viewProps.viewTriggerList.fbIsVisible Then
                .viewProps.viewTriggerList.pUpdateEditMode(Sistema.EventEditActive And permission)
            ElseIf .viewProps.viewConditionList.fbIsVisible Then
                .viewProps.viewConditionList.pUpdateEditMode(Sistema.EventEditActive And permission)
            ElseIf .viewProps.viewActionList.fbIsVisible Then
                .viewProps.viewActionList.pUpdateEditMode(Sistema.EventEditActive And permission)
            End If
        End With
    End Sub

#End Region

#Region "PRIVATE FUNCTIONS"
    ''' <summary>
    ''' obtiene el tipo de Acción
    ''' </summary>
    ''' <param name="action"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fsGetActionType(action As Object) As String
        ' Maps an action structure to the editor type text used as the Select Case key in
        ' hGui_EventsEditAction. Both command kinds give Comando, and a GPIO action is Override
        ' when its override list exists and GPIO otherwise. Any unlisted type returns Nothing.
        Dim tmp As String = Nothing
        Select Case action.GetType()
            Case GetType(NEO240EN.sT_Action_Command_RS485)
                tmp = My.Resources.StringResources.Comando
            Case GetType(NEO240EN.sT_Action_Command_UDP)
                tmp = My.Resources.StringResources.Comando
            Case GetType(NEO240EN.sT_Action_Delay)
                tmp = My.Resources.StringResources.Retardo
            Case GetType(NEO240EN.sT_Action_Enter_EMG)
                tmp = My.Resources.StringResources.IniciarEmergencia
            Case GetType(NEO240EN.sT_Action_Exit_EMG)
                tmp = My.Resources.StringResources.DetenerEmergencia
            Case GetType(NEO240EN.sT_Action_Execute_Other_Actions)
                tmp = My.Resources.StringResources.EjecutarAcciones
            Case GetType(NEO240EN.sT_Action_GPIO)
                If CType(action, NEO240EN.sT_Action_GPIO).override Is Nothing Then
                    tmp = My.Resources.StringResources.GPIO
                Else
                    tmp = My.Resources.StringResources.Override
                End If
            Case GetType(NEO240EN.sT_Action_Set_External_Fault)
                tmp = My.Resources.StringResources.AccionErrorExterno
            Case GetType(NEO240EN.sT_Action_Play_Msg)
                tmp = My.Resources.StringResources.Mensaje
            Case GetType(NEO240EN.sT_Action_Route)
                tmp = My.Resources.StringResources.Rutar
            Case GetType(NEO240EN.sT_Action_Undo_Changes)
                tmp = My.Resources.StringResources.DeshacerCambios
            Case GetType(NEO240EN.sT_Action_Volume)
                tmp = My.Resources.StringResources.NivelDeVolumen
            Case GetType(NEO240EN.sT_Action_Volume_Incr)
                tmp = My.Resources.StringResources.CambioDeVolumen
            Case GetType(NEO240EN.sT_Action_Mute)
                tmp = My.Resources.StringResources.Mute
            Case GetType(NEO240EN.sT_Action_Alert_Zone)
                tmp = My.Resources.StringResources.AccionALERTzonal
            Case GetType(NEO240EN.sT_Action_Evac_Zone)
                tmp = My.Resources.StringResources.AccionEVACzonal
            Case GetType(NEO240EN.sT_Action_Set_Zone_EMG)
                tmp = My.Resources.StringResources.AccionEMGzonal
        End Select
        Return tmp
    End Function


    ''' <summary>
    ''' obtiene el subtipo de Acción
    ''' </summary>
    ''' <param name="action"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fsGetActionSubtype(action As Object) As String
        ' Subtype text. RS485 commands give the port side from portVA, UDP commands give UDP, and
        ' volume, volume change and mute give Zona when sources is Nothing, else Fuente. Every
        ' other type, including unknown ones, gives an empty string.
        Dim tmp As String = Nothing
        Select Case action.GetType()
            Case GetType(NEO240EN.sT_Action_Command_RS485)
                If action.portVA Then
                    tmp = My.Resources.StringResources.RS4851puertoVA
                Else
                    tmp = My.Resources.StringResources.RS4851puertoPA
                End If
            Case GetType(NEO240EN.sT_Action_Command_UDP)
                tmp = My.Resources.StringResources.UDP
            Case GetType(NEO240EN.sT_Action_Delay)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_Enter_EMG)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_Exit_EMG)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_Execute_Other_Actions)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_GPIO)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_Play_Msg)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_Route)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_Undo_Changes)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_Volume)
                If CType(action, NEO240EN.sT_Action_Volume).sources Is Nothing Then
                    tmp = My.Resources.StringResources.Zona
                Else
                    tmp = My.Resources.StringResources.Fuente
                End If
            Case GetType(NEO240EN.sT_Action_Volume_Incr)
                If CType(action, NEO240EN.sT_Action_Volume_Incr).sources Is Nothing Then
                    tmp = My.Resources.StringResources.Zona
                Else
                    tmp = My.Resources.StringResources.Fuente
                End If
            Case GetType(NEO240EN.sT_Action_Mute)
                If CType(action, NEO240EN.sT_Action_Mute).sources Is Nothing Then
                    tmp = My.Resources.StringResources.Zona
                Else
                    tmp = My.Resources.StringResources.Fuente
                End If
            Case GetType(NEO240EN.sT_Action_Alert_Zone)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_Evac_Zone)
                tmp = String.Empty
            Case GetType(NEO240EN.sT_Action_Set_Zone_EMG)
                tmp = String.Empty
            Case Else
                tmp = String.Empty
        End Select
        Return tmp
    End Function


    ''' <summary>
    ''' obtiene el argumento de Acción
    ''' </summary>
    ''' <param name="action"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fsGetActionArgument(action As Object) As String
        ' Returns the info text of each listed structure for display in the editor's argument
        ' column; unknown types give Nothing.
        Dim tmp As String = Nothing
        Select Case action.GetType()
            Case GetType(NEO240EN.sT_Action_Command_RS485)
                tmp = CType(action, NEO240EN.sT_Action_Command_RS485).info
            Case GetType(NEO240EN.sT_Action_Command_UDP)
                tmp = CType(action, NEO240EN.sT_Action_Command_UDP).info
            Case GetType(NEO240EN.sT_Action_Delay)
                tmp = CType(action, NEO240EN.sT_Action_Delay).info
            Case GetType(NEO240EN.sT_Action_Enter_EMG)
                tmp = CType(action, NEO240EN.sT_Action_Enter_EMG).info
            Case GetType(NEO240EN.sT_Action_Exit_EMG)
                tmp = CType(action, NEO240EN.sT_Action_Exit_EMG).info
            Case GetType(NEO240EN.sT_Action_Execute_Other_Actions)
                tmp = CType(action, NEO240EN.sT_Action_Execute_Other_Actions).info
            Case GetType(NEO240EN.sT_Action_GPIO)
                tmp = CType(action, NEO240EN.sT_Action_GPIO).info
            Case GetType(NEO240EN.sT_Action_Play_Msg)
                tmp = CType(action, NEO240EN.sT_Action_Play_Msg).info
            Case GetType(NEO240EN.sT_Action_Route)
                tmp = CType(action, NEO240EN.sT_Action_Route).info
            Case GetType(NEO240EN.sT_Action_Undo_Changes)
                tmp = CType(action, NEO240EN.sT_Action_Undo_Changes).info
            Case GetType(NEO240EN.sT_Action_Volume)
                tmp = CType(action, NEO240EN.sT_Action_Volume).info
            Case GetType(NEO240EN.sT_Action_Volume_Incr)
                tmp = CType(action, NEO240EN.sT_Action_Volume_Incr).info
            Case GetType(NEO240EN.sT_Action_Mute)
                tmp = CType(action, NEO240EN.sT_Action_Mute).info
            Case GetType(NEO240EN.sT_Action_Alert_Zone)
                tmp = CType(action, NEO240EN.sT_Action_Alert_Zone).info
            Case GetType(NEO240EN.sT_Action_Evac_Zone)
                tmp = CType(action, NEO240EN.sT_Action_Evac_Zone).info
            Case GetType(NEO240EN.sT_Action_Set_Zone_EMG)
                tmp = CType(action, NEO240EN.sT_Action_Set_Zone_EMG).info
        End Select
        Return tmp
    End Function

#End Region

#Region "Validations & conversions"

    ''' <summary>
    ''' Turns a compact condition expression into words: &amp; becomes AND, | becomes OR, ! becomes
    ''' NOT, with spaces around parentheses. "a&amp;!b" first becomes "a AND  NOT b", and the
    ''' double-space pass collapses it to "a AND NOT b". Trim runs before the replacements, so "(a)"
    ''' becomes " ( a ) " with outer spaces. Nothing is returned unchanged.
    ''' </summary>
    Public Function ConvertCond2Text(txt As String) As String
        If Not txt Is Nothing Then
            txt = txt.Trim()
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
    ''' Collects the enabled events that depend on a trigger. The trigger must be in use; each
    ''' in-use condition whose expression contains the trigger code, compared case-insensitively, is
    ''' then matched against each enabled event's cond_in or cond_out. Results are keyed by the
    ''' event id as text. When the master does not answer, an empty Collection is returned.
    ''' </summary>
    Private Function fcTriggerUsedByEnabledEvents(id As String) As Collection
        Dim tmpColl As New Collection

        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then Return tmpColl

        Dim ev As NEO240EN.sNEO240EN_EVENTS_STATUS = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events
        If ev.tInstalled IsNot Nothing Then
            For Each trg As NEO240EN.sT_TRIGGER In ev.tInstalled
                If trg.id = CByte(id) Then
                    If trg.in_use Then
                        If ev.cInstalled IsNot Nothing Then
                            For Each cd As NEO240EN.sT_CONDITION In ev.cInstalled
                                If cd.expr.ToUpper().Contains(trg.code.ToUpper()) Then
                                    If cd.in_use Then
                                        If ev.eInstalled IsNot Nothing Then
                                            For Each evt As NEO240EN.sT_EVENT In ev.eInstalled
                                                If evt.enabled Then
                                                    If evt.cond_in = cd.id Or evt.cond_out = cd.id Then
                                                        tmpColl.Add(evt.id, evt.id.ToString)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        End If
        ev = Nothing

        Return tmpColl
    End Function

    ''' <summary>
    ''' Finds the condition by id and, if it is in use, lists the enabled events that use it as
    ''' entry or exit condition. The search stops at the first condition with that id.
    ''' </summary>
    Private Function fcConditionUsedByEnabledEvents(id As Byte) As Collection
        Dim tmpColl As New Collection

        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then Return tmpColl

        Dim ev As NEO240EN.sNEO240EN_EVENTS_STATUS = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events
        If ev.cInstalled IsNot Nothing Then
            For Each cd As NEO240EN.sT_CONDITION In ev.cInstalled
                If cd.id = id Then
                    If cd.in_use Then
                        If ev.eInstalled IsNot Nothing Then
                            For Each evt As NEO240EN.sT_EVENT In ev.eInstalled
                                If evt.enabled Then
                                    If evt.cond_in = cd.id Or evt.cond_out = cd.id Then
                                        tmpColl.Add(evt.id, evt.id.ToString)
                                    End If
                                End If
                            Next
                        End If
                    End If
                    Exit For
                End If
            Next
        End If
        ev = Nothing

        Return tmpColl
    End Function

    ''' <summary>
    ''' Lists the enabled events whose action list includes this in-use action id. The inner Exit
    ''' For stops after the first match, so an event that lists the action twice is added once.
    ''' </summary>
    Private Function fcActionUsedByEnabledEvents(id As Byte) As Collection
        Dim tmpColl As New Collection

        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then Return tmpColl

        Dim ev As NEO240EN.sNEO240EN_EVENTS_STATUS = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events
        If ev.aInstalled IsNot Nothing Then
            For Each act As NEO240EN.sT_ACTION In ev.aInstalled
                If act.id = id Then
                    If act.in_use Then
                        If ev.eInstalled IsNot Nothing Then
                            For Each evt As NEO240EN.sT_EVENT In ev.eInstalled
                                If evt.enabled Then
                                    For Each evAct As Byte In evt.actions
                                        If evAct = id Then
                                            tmpColl.Add(evt.id, evt.id.ToString)
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    End If
                    Exit For
                End If
            Next
        End If
        ev = Nothing

        Return tmpColl
    End Function

    ''' <summary>
    ''' True only when the master answers and the first event with this id is enabled; an id not
    ''' found gives False.
    ''' </summary>
    Private Function fbEventEnabled(id As Byte) As Boolean
        Dim tmpBool As Boolean = False

        Dim coll As Collection = fcCheckNeoMasterAvailable()
        If coll("state") <> API_RESULT.OK Then Return tmpBool

        Dim ev As NEO240EN.sNEO240EN_EVENTS_STATUS = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO).DLLReference.NeoConfig.events
        If ev.eInstalled IsNot Nothing Then
            For Each evt As NEO240EN.sT_EVENT In ev.eInstalled
                If evt.id = id Then
                    If evt.enabled Then
                        tmpBool = True
                    End If
                    Exit For
                End If
            Next
        End If
        ev = Nothing

        Return tmpBool
    End Function


#End Region

End Module

' Handles the status-inputs screen for a NEO or NEOExtension device. GUI handlers turn user edits
' of a row (Reset, Emergencia, zone or power-supply rows, plus ECI options) into write calls on
' the device's DLLReference, and a retrieval routine fills and refreshes the table from
' dev.NeoConfig. Every handler resolves the device from a key through Sistema.getEquipment and
' acts only when the equipment's exact type is NEO or NEOExtension. After a write, it flags the
' view for a full rebuild when the returned "state" is not 1 or the system works offline, then
' passes the result to pShowErrorDialog. The retrieval routine holds mutProcessingOther while it
' runs and rebuilds rows only when the view asks for it. The text helpers at the end translate
' status bytes for those rows.
Imports NEOc.clsNEOcGUI

Module mdlNeoStatusInputs
#Region "Constants"
#End Region
#Region "Variables"
#End Region
#Region "Functions"

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Habilita o deshabilita el elemento id
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-06-25
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub hGui_StatusInputEnable(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)
        ' res receives the device's result Collection; after the Select it is read by key "state"
        ' and handed to pShowErrorDialog.
        Dim res As Collection = Nothing

        Dim eq As IEquipment = Nothing
        Dim dev As MELDAREL.Device.NEO240EN = Nothing
        Dim iOutCount As Integer = 0
        ' An empty key skips the lookup, so dev stays Nothing and the method does nothing. For
        ' strings, VB treats Nothing as equal to String.Empty, so both labels cover the same case.
        Select Case devKey
            Case Nothing, String.Empty

            Case Else
                eq = Sistema.getEquipment(devKey)

                ' Matching is on the exact runtime type, so only NEO and NEOExtension instances
                ' give a device; any other equipment type leaves dev Nothing. OutputCount bounds
                ' the zone numbers accepted further down.
                Select Case eq.GetType
                    Case GetType(NEO)
                        dev = CType(eq, NEO).DLLReference
                        iOutCount = CType(eq, NEO).OutputCount
                    Case GetType(NEOExtension)
                        dev = CType(eq, NEOExtension).DLLReference
                        iOutCount = CType(eq, NEOExtension).OutputCount
                End Select

        End Select

        If Not dev Is Nothing Then
            ' id is the row key shown in the list; upper-casing both sides makes the match
            ' case-insensitive. Reset and Emergencia share one general ECI setting, so either row
            ' toggles the same flag.
            Select Case id.ToUpper
                Case My.Resources.StringResources.Reset.ToUpper,
                     My.Resources.StringResources.Emergencia.ToUpper
                    res = dev.foSetEciGeneralEnable(enable)
                Case Else
                    Dim sAux As String = String.Empty
                    ' Zone rows are keyed as the Zona text, a space and the number (see the
                    ' retrieval routine), e.g. "ZONA 3". Removing as many characters as the
                    ' resource text has leaves " 3"; IsNumeric and CType accept the leading space,
                    ' giving 3.
                    If id.ToUpper.StartsWith(My.Resources.StringResources.Zona.ToUpper) = True Then
                        sAux = id.Remove(0, My.Resources.StringResources.Zona.Length)
                        If IsNumeric(sAux) Then
                            Dim iAux As Integer = CType(sAux, Integer)
                            ' Only zones 1 through OutputCount reach the device; with OutputCount
                            ' 4, "ZONA 0" or "ZONA 5" sends nothing.
                            If iAux >= 1 And iAux <= iOutCount Then
                                res = dev.foSetEciZonalEnable(enable, iAux)
                            End If
                        End If
                    End If
            End Select

            ' A state other than 1, or offline work mode, flags the view for a full rebuild, so
            ' the row shows the values actually held in NeoConfig rather than the user's edit. Or
            ' evaluates both operands.
            If res("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.offline Then frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
            ' The result goes to pShowErrorDialog on every path, including a state of 1; what the
            ' dialog shows depends on the Collection's contents.
            pShowErrorDialog(res, "")
        End If
    End Sub
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Habilita o deshabilita la supervision de elemento id
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-06-25
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub hGui_StatusInputEditFunction(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)
        Dim res As Collection = Nothing

        Dim eq As IEquipment = Nothing
        Dim dev As MELDAREL.Device.NEO240EN = Nothing
        Dim iOutCount As Integer = 0
        Select Case devKey
            Case Nothing, String.Empty

            Case Else
                eq = Sistema.getEquipment(devKey)

                Select Case eq.GetType
                    Case GetType(NEO)
                        dev = CType(eq, NEO).DLLReference
                        iOutCount = CType(eq, NEO).OutputCount
                    Case GetType(NEOExtension)
                        dev = CType(eq, NEOExtension).DLLReference
                        iOutCount = CType(eq, NEOExtension).OutputCount
                End Select

        End Select

        ' From here the method mirrors hGui_StatusInputEnable, but it edits fault detection
        ' (supervision) and also handles the four power-supply rows.
        If Not dev Is Nothing Then
            Dim sAux As String = String.Empty
            Dim iAux As Integer

            Dim monMain As Boolean
            Dim monBatt As Boolean
            Dim monChg As Boolean
            Dim monAcDc As Boolean

            Select Case id.ToUpper
                Case My.Resources.StringResources.Reset.ToUpper,
                     My.Resources.StringResources.Emergencia.ToUpper
                    ' Fault detection for Reset and Emergencia is one general flag on the device.
                    res = dev.foSetEciGeneralFltDetect(enable)
                ' foSetPowerSupervisionEnable takes all four power supervision flags at once, in
                ' the order main, battery, charger, internal AC/DC. Each power row therefore
                ' changes only its own flag and re-sends the other three as currently stored in
                ' powerConfig.
                Case My.Resources.StringResources.FalloAC.ToUpper
                    monBatt = dev.NeoConfig.powerConfig.batt_supervision
                    monChg = dev.NeoConfig.powerConfig.chg_supervision
                    monAcDc = dev.NeoConfig.powerConfig.internalAcDcIMonitor
                    res = dev.foSetPowerSupervisionEnable(enable, monBatt, monChg, monAcDc)
                Case My.Resources.StringResources.FalloBateria.ToUpper
                    monMain = dev.NeoConfig.powerConfig.main_supervision
                    monChg = dev.NeoConfig.powerConfig.chg_supervision
                    monAcDc = dev.NeoConfig.powerConfig.internalAcDcIMonitor
                    res = dev.foSetPowerSupervisionEnable(monMain, enable, monChg, monAcDc)
                Case My.Resources.StringResources.FalloDC.ToUpper
                    monMain = dev.NeoConfig.powerConfig.main_supervision
                    monBatt = dev.NeoConfig.powerConfig.batt_supervision
                    monAcDc = dev.NeoConfig.powerConfig.internalAcDcIMonitor
                    res = dev.foSetPowerSupervisionEnable(monMain, monBatt, enable, monAcDc)
                ' The internal AC/DC monitor is the fourth argument; this row's edit replaces
                ' internalAcDcIMonitor and keeps the other three.
                Case My.Resources.StringResources.InternalAcDcPower.ToUpper
                    monMain = dev.NeoConfig.powerConfig.main_supervision
                    monBatt = dev.NeoConfig.powerConfig.batt_supervision
                    monChg = dev.NeoConfig.powerConfig.chg_supervision
                    res = dev.foSetPowerSupervisionEnable(monMain, monBatt, monChg, enable)
                Case Else

                    ' Same zone parsing and 1 to OutputCount range as in hGui_StatusInputEnable,
                    ' here setting per-zone fault detection.
                    If id.ToUpper.StartsWith(My.Resources.StringResources.Zona.ToUpper) = True Then
                        sAux = id.Remove(0, My.Resources.StringResources.Zona.Length)
                        If IsNumeric(sAux) Then
                            iAux = CType(sAux, Integer)
                            If iAux >= 1 And iAux <= iOutCount Then
                                res = dev.foSetEciZonalFltDetect(enable, iAux)
                            End If
                        End If
                    End If
            End Select

            ' Same refresh rule as the other handlers: a state other than 1 or offline mode forces
            ' a rebuild from NeoConfig.
            If res("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.offline Then frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
            pShowErrorDialog(res, "")
        End If
    End Sub
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Habilita o deshabilita el modo NC para el elemento id
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-06-25
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub hGui_StatusInputEditNCMode(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)
        Dim res As Collection = Nothing

        Dim eq As IEquipment = Nothing
        Dim dev As MELDAREL.Device.NEO240EN = Nothing
        Dim iOutCount As Integer = 0
        Select Case devKey
            Case Nothing, String.Empty

            Case Else
                eq = Sistema.getEquipment(devKey)

                Select Case eq.GetType
                    Case GetType(NEO)
                        dev = CType(eq, NEO).DLLReference
                        iOutCount = CType(eq, NEO).OutputCount
                    Case GetType(NEOExtension)
                        dev = CType(eq, NEOExtension).DLLReference
                        iOutCount = CType(eq, NEOExtension).OutputCount
                End Select

        End Select

        ' Same device resolution as above; only Reset, Emergencia and zone rows have an NC mode,
        ' so power rows match no case here.
        If Not dev Is Nothing Then
            Select Case id.ToUpper
                Case My.Resources.StringResources.Reset.ToUpper,
                     My.Resources.StringResources.Emergencia.ToUpper
                    ' NC mode for Reset and Emergencia is one general setting, so either row
                    ' changes both.
                    res = dev.foSetEciGeneralNCMode(enable)
                Case Else
                    Dim sAux As String = String.Empty
                    If id.ToUpper.StartsWith(My.Resources.StringResources.Zona.ToUpper) = True Then
                        sAux = id.Remove(0, My.Resources.StringResources.Zona.Length)
                        If IsNumeric(sAux) Then
                            Dim iAux As Integer = CType(sAux, Integer)
                            If iAux >= 1 And iAux <= iOutCount Then
                                ' Per-zone NC mode, reached only for a zone number between 1 and
                                ' OutputCount.
                                res = dev.foSetEciZonalNCMode(enable, iAux)
                            End If
                        End If
                    End If
            End Select

            If res("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.offline Then frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
            pShowErrorDialog(res, "")
        End If
    End Sub
#End Region
#Region "Handlers GUI"

    ''' <summary>
    ''' Shows a wait dialog titled with STR_APP_NAME, then starts the retrieval timer. The dialog
    ''' stays up until pHideWaitDialog runs, which the retrieval routine does on each pass that gets
    ''' the mutex.
    ''' </summary>
    Friend Sub hGui_StatusInputsStartRefresh(ByVal waitTxt As String)
        'Preparamos el loop de obtencion de Estado de inputs
        pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOStatusInputsDataRetrieval.Start()

    End Sub
    Friend Sub hGui_StatusInputsStopRefresh()
        ' Stopping the timer ends periodic polling; the view keeps its last values.
        tmrNEOStatusInputsDataRetrieval.Stop()

    End Sub
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Fija el numero de input de la CIE master que la ECI asume como entrada logica general.
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-04-26
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub hGui_SetNeoECIGeneralEntryPoint(ByVal val As String)
        ' Unlike the row handlers, the option setters take no key argument. They act on whichever
        ' device the status-input view currently shows.
        Dim sDevKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice()

        Dim eq As IEquipment = Nothing
        Dim dev As MELDAREL.Device.NEO240EN = Nothing
        Select Case sDevKey
            Case Nothing, String.Empty

            Case Else
                eq = Sistema.getEquipment(sDevKey)

                Select Case eq.GetType
                    Case GetType(NEO)
                        dev = CType(eq, NEO).DLLReference

                    Case GetType(NEOExtension)
                        dev = CType(eq, NEOExtension).DLLReference

                End Select

        End Select

        If Not dev Is Nothing Then

            Dim value As UShort
            ' val is an item from the list built in the retrieval routine, such as "2 : <extension
            ' text>". Splitting on ':' gives "2 " and the rest, and UShort.TryParse accepts the
            ' trailing space, giving 2, the list index.
            Dim val_items() As String = val.Split(New Char() {":"c})
            If val_items.Length <> 2 Then val = String.Empty Else val = val_items(0)
            ' Text that does not split into exactly two parts, or a number that fails to parse,
            ' falls back to entry point 1.
            If Not UShort.TryParse(val, value) Then value = 1

            ' The device is written only when the chosen entry point differs from the stored one,
            ' so re-selecting the current item sends nothing.
            If dev.NeoConfig.eci.generalEciEntryPoint <> value Then
                Dim res As Collection = dev.foSetGeneralECIEntryPoint(value, False)
                If res("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.offline Then frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                pShowErrorDialog(res, "")
            End If
        End If
    End Sub
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Habilita o deshabilita el Auto-Reset de entrada logica Rearme/Reset.
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-04-26
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub hGui_SetNeoECIautoReset(ByVal val As Boolean)
        Dim sDevKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice()

        Dim eq As IEquipment = Nothing
        Dim dev As MELDAREL.Device.NEO240EN = Nothing
        Select Case sDevKey
            Case Nothing, String.Empty

            Case Else
                eq = Sistema.getEquipment(sDevKey)

                Select Case eq.GetType
                    Case GetType(NEO)
                        dev = CType(eq, NEO).DLLReference

                    Case GetType(NEOExtension)
                        dev = CType(eq, NEOExtension).DLLReference

                End Select

        End Select

        If Not dev Is Nothing Then
            ' Written only on a real change of the auto-reset flag; the refresh and error-dialog
            ' steps follow the same rule as the row handlers.
            If dev.NeoConfig.eci.enableAutoReset <> val Then
                Dim res As Collection = dev.foSetECIAutoResetEnable(val)
                If res("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.offline Then frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                pShowErrorDialog(res, "")
            End If
        End If
    End Sub
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Habilita o deshabilita el envio de mensajes VA (desactivacion de sirenas de viento) a traves del puerto RS485.
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-06-22
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub hGui_SetNeoECIqueueVAmsgs(ByVal val As Boolean)
        Dim sDevKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice()

        Dim eq As IEquipment = Nothing
        Dim dev As MELDAREL.Device.NEO240EN = Nothing
        Select Case sDevKey
            Case Nothing, String.Empty

            Case Else
                eq = Sistema.getEquipment(sDevKey)

                Select Case eq.GetType
                    Case GetType(NEO)
                        dev = CType(eq, NEO).DLLReference

                    Case GetType(NEOExtension)
                        dev = CType(eq, NEOExtension).DLLReference

                End Select

        End Select

        If Not dev Is Nothing Then
            ' Written only when avoidVaMsgCutMode actually changes.
            If dev.NeoConfig.eci.avoidVaMsgCutMode <> val Then
                Dim res As Collection = dev.foSetECIAvoidVaMessagesCut(val)
                If res("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.offline Then frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                pShowErrorDialog(res, "")
            End If
        End If
    End Sub
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Actualiza el modo de trabajo de la salida de monitor estado
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-06-22
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub hGui_SetNeoStatusOutConfig(ByVal nc As Boolean, ByVal mode As String)
        Dim sDevKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice()

        Dim eq As IEquipment = Nothing
        Dim dev As MELDAREL.Device.NEO240EN = Nothing
        Select Case sDevKey
            Case Nothing, String.Empty

            Case Else
                eq = Sistema.getEquipment(sDevKey)

                Select Case eq.GetType
                    Case GetType(NEO)
                        dev = CType(eq, NEO).DLLReference

                    Case GetType(NEOExtension)
                        dev = CType(eq, NEOExtension).DLLReference

                End Select

        End Select

        If Not dev Is Nothing Then
            ' sto_mode starts at the enum's default value, and mode text matching none of the four
            ' labels keeps that default. The labels are the same resource strings
            ' fsGetStatusOutConfig returns, so the two mappings must change together.
            Dim sto_mode As MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES = Nothing
            Select Case mode

                Case My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLTblink
                    sto_mode = MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_blink_DIS_steady

                Case My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLToff
                    sto_mode = MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_off_DIS_steady

                Case My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISblink
                    sto_mode = MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_steady_DIS_blink

                Case My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISoff
                    sto_mode = MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_steady_DIS_off

            End Select
            ' A change in either the mode or the normally-closed flag triggers the write, and
            ' foSetStatusOutMode always receives both.
            If dev.NeoConfig.eci.statusOutFLTDISMode <> sto_mode OrElse dev.NeoConfig.eci.statusOutNormallyClosed <> nc Then
                Dim res As Collection = dev.foSetStatusOutMode(nc, sto_mode)
                If res("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.offline Then frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                pShowErrorDialog(res, "")
            End If
        End If
    End Sub
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Actualiza el nivel de activacion de las salidas REC1 y REC2 (activo por nivel alto o por nivel bajo)
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-06-22
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub hGui_SetNeoRecOutActiveHigh(ByVal val As Boolean)
        Dim sDevKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice()

        Dim eq As IEquipment = Nothing
        Dim dev As MELDAREL.Device.NEO240EN = Nothing
        Select Case sDevKey
            Case Nothing, String.Empty

            Case Else
                eq = Sistema.getEquipment(sDevKey)

                Select Case eq.GetType
                    Case GetType(NEO)
                        dev = CType(eq, NEO).DLLReference

                    Case GetType(NEOExtension)
                        dev = CType(eq, NEOExtension).DLLReference

                End Select

        End Select
        If Not dev Is Nothing Then

            ' recOutActiveHigh sits directly on NeoConfig rather than under eci; it is written
            ' only when it differs.
            If dev.NeoConfig.recOutActiveHigh <> val Then
                Dim res As Collection = dev.foSetRecOutActiveHigh(val)
                If res("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.offline Then frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                pShowErrorDialog(res, "")
            End If
        End If
    End Sub
#End Region
#Region "Handlers API"
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' API que obtiene los estados (desequilibrios) de las entradas de estado de la CIE master 
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-03-30
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub hAPI_NEOStatusInputsDataRetrieval()
        ' Any runtime error jumps to error_handler, which hides the wait dialog and releases
        ' mutProcessingOther.
        On Error GoTo error_handler
        While (True)
            ' Each attempt waits up to 100 ms, and the loop retries until the mutex is acquired,
            ' blocking this thread meanwhile. After one acquired pass the routine releases the
            ' mutex and leaves the loop.
            If mutProcessingOther.WaitOne(100) Then
                Dim DevState As Collection = fcCheckNeoMasterAvailable()
                ' The table is touched only when fcCheckNeoMasterAvailable reports API_RESULT.OK
                ' and the view exists and is visible. Otherwise the pass just hides the dialog and
                ' releases the mutex.
                If DevState.Item("state") = API_RESULT.OK Then
                    If Not frmMain.viewProps.viewStatusInputList Is Nothing AndAlso
                        frmMain.viewProps.viewStatusInputList.fbIsVisible Then
                        Dim sDevKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice()

                        Dim eq As IEquipment = Nothing
                        Dim dev As MELDAREL.Device.NEO240EN = Nothing
                        Dim iOutCount As Integer = 0
                        Select Case sDevKey
                            Case Nothing, String.Empty

                            Case Else
                                eq = Sistema.getEquipment(sDevKey)

                                Select Case eq.GetType
                                    Case GetType(NEO)
                                        dev = CType(eq, NEO).DLLReference
                                        iOutCount = CType(eq, NEO).OutputCount
                                    Case GetType(NEOExtension)
                                        dev = CType(eq, NEOExtension).DLLReference
                                        iOutCount = CType(eq, NEOExtension).OutputCount
                                End Select

                        End Select

                        If Not dev Is Nothing Then

                            Dim sKey As String = String.Empty
                            Dim sLin As String = String.Empty
                            Dim sFlt As String = String.Empty

                            Dim sCmd As String = Nothing

                            ' Status input table limited dedicated to verifying a change of app working mode that 
                            '   requires to do some adjustment on the screen, otherwise it only updates the returned
                            '   analog values.

                            Dim iRowIdx As Integer = 1
                            ' When neoUpdateOther is set, this pass only flags the view and clears
                            ' the flag, so the full rebuild happens on the next pass; the command
                            ' column below is still updated.
                            If neoUpdateOther Then
                                frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                                neoUpdateOther = False
                            Else
                                ' A full rebuild runs only when the view reports it needs one, as
                                ' set by the handlers above or the neoUpdateOther path. Otherwise
                                ' only the command column is rewritten.
                                If frmMain.viewProps.viewStatusInputList.fbNeedDataRefresh() Then
                                    ' col collects the key of each row added in this rebuild and
                                    ' is handed to pDataRefreshed.
                                    Dim col As New Collection

                                    ' Update 'general ECI entry point' parameter value
                                    frmMain.viewProps.viewStatusInputList.pShowGeneralECIentryPoint(eq.GetType() = GetType(NEO))
                                    ' The entry-point, auto-reset, VA queue and REC output options
                                    ' are filled only for a NEO master. For a NEOExtension,
                                    ' pShowGeneralECIentryPoint receives False and these values
                                    ' are not set.
                                    If eq.GetType() = GetType(NEO) Then
                                        With dev.NeoConfig
                                            ' Entry 0 is none, entry 1 is the system controller
                                            ' with its IP octets joined by dots, and each FlexNet
                                            ' slave adds one entry from index 2. The list position
                                            ' therefore equals the entry-point number that
                                            ' hGui_SetNeoECIGeneralEntryPoint parses back.
                                            Dim values_list() As String = New String() {
                                                "0 : " & My.Resources.StringResources.Ninguno,
                                                "1 : " & My.Resources.StringResources.SystemController & " [" & String.Join(".", .ethConfig.ip) & "]"
                                            }
                                            Dim defaultVal As String = String.Empty
                                            If Not .flexnetSlaves Is Nothing Then
                                                For idx As Integer = 0 To .flexnetSlaves.Length - 1
                                                    ' ReDim Preserve to an upper bound equal to the
                                                    ' current Length grows the array by one each pass:
                                                    ' length 2 becomes 3, and the new slot idx + 2 is
                                                    ' filled. With two slaves the final list has entries
                                                    ' 0 to 3.
                                                    ReDim Preserve values_list(values_list.Length)
                                                    values_list(idx + 2) = (idx + 2).ToString() & " : " & My.Resources.StringResources.SystemExtension & " [" & String.Join(".", .flexnetSlaves(idx).IP) & "]"
                                                Next
                                            End If
                                            ' generalEciEntryPoint is used directly as the list
                                            ' index, so it must lie between 0 and the slave count
                                            ' plus 1.
                                            defaultVal = values_list(.eci.generalEciEntryPoint)
                                            frmMain.viewProps.viewStatusInputList.pAddStatusInputsECIentryPointParams(defaultVal, values_list)
                                            frmMain.viewProps.viewStatusInputList.pSetECIautoReset(.eci.enableAutoReset)
                                            frmMain.viewProps.viewStatusInputList.pSetECIqueueVAmsgs(.eci.avoidVaMsgCutMode)
                                            frmMain.viewProps.viewStatusInputList.pSetRecOutActiveHigh(.recOutActiveHigh)
                                        End With
                                    End If

                                    ' The status-out configuration is shown for both device types,
                                    ' unlike the NEO-only options above.
                                    frmMain.viewProps.viewStatusInputList.pSetStatusOutConfig(dev.NeoConfig.eci.statusOutNormallyClosed, dev.NeoConfig.eci.statusOutFLTDISMode)

                                    ' Row keys are the row number formatted to four digits
                                    ' ("0001"). pSetEciStatus uses the same keys below to update
                                    ' the command column.
                                    iRowIdx = 1
                                    sKey = My.Resources.StringResources.Reset.ToUpper
                                    ' Line and fault text come from the device only when it is
                                    ' online; otherwise both cells are blank.
                                    If dev.Online Then
                                        sLin = fsGetCieLineText(dev.NeoConfig.eci.RST_status)
                                        sFlt = fsGetCieFaultText(dev.NeoConfig.eci.RST_status)
                                    Else
                                        sLin = String.Empty
                                        sFlt = String.Empty
                                    End If

                                    ' The command cell shows the live input value only in online
                                    ' work mode and is blank offline. The On text is upper-cased,
                                    ' while Off is used as stored.
                                    If Sistema.WorkMode = Sys.WorkingMode.online Then
                                        If dev.NeoConfig.eci.RST_value Then
                                            sCmd = My.Resources.StringResources._On.ToUpper
                                        Else
                                            sCmd = My.Resources.StringResources.Off
                                        End If
                                    Else
                                        sCmd = String.Empty
                                    End If

                                    ' The Reset and Emergencia rows both show the general enable,
                                    ' fault-enable and NC-mode flags, because the device holds a
                                    ' single general setting for the two.
                                    frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(iRowIdx.ToString("0000"), sKey, sLin, sFlt, dev.NeoConfig.eci.generalEnable, dev.NeoConfig.eci.generalFltEnable, dev.NeoConfig.eci.generalNCMode, sCmd)
                                    col.Add(iRowIdx.ToString, iRowIdx.ToString)
                                    iRowIdx += 1

                                    sKey = My.Resources.StringResources.Emergencia.ToUpper
                                    If dev.Online Then
                                        sLin = fsGetCieLineText(dev.NeoConfig.eci.EMG_status)
                                        sFlt = fsGetCieFaultText(dev.NeoConfig.eci.EMG_status)
                                    Else
                                        sLin = String.Empty
                                        sFlt = String.Empty
                                    End If

                                    If Sistema.WorkMode = Sys.WorkingMode.online Then
                                        If dev.NeoConfig.eci.EMG_value Then
                                            sCmd = My.Resources.StringResources._On.ToUpper
                                        Else
                                            sCmd = My.Resources.StringResources.Off
                                        End If
                                    Else
                                        sCmd = String.Empty
                                    End If

                                    frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(iRowIdx.ToString("0000"), sKey, sLin, sFlt, dev.NeoConfig.eci.generalEnable, dev.NeoConfig.eci.generalFltEnable, dev.NeoConfig.eci.generalNCMode, sCmd)
                                    col.Add(iRowIdx.ToString, iRowIdx.ToString)
                                    iRowIdx += 1

                                    ' Zone rows are numbered from 3. Zone n uses index n - 1 of
                                    ' the Zx_status, Zx_values and zonal arrays, and its key "ZONA
                                    ' n" is the id the edit handlers parse back.
                                    For iSensIdx As Integer = 1 To iOutCount

                                        sKey = My.Resources.StringResources.Zona.ToUpper & " " & iSensIdx.ToString
                                        If dev.Online Then
                                            sLin = fsGetCieLineText(dev.NeoConfig.eci.Zx_status(iSensIdx - 1))
                                            sFlt = fsGetCieFaultText(dev.NeoConfig.eci.Zx_status(iSensIdx - 1))
                                        Else
                                            sLin = String.Empty
                                            sFlt = String.Empty
                                        End If

                                        If Sistema.WorkMode = Sys.WorkingMode.online Then
                                            If dev.NeoConfig.eci.Zx_values(iSensIdx - 1) Then
                                                sCmd = My.Resources.StringResources._On.ToUpper
                                            Else
                                                sCmd = My.Resources.StringResources.Off
                                            End If
                                        Else
                                            sCmd = String.Empty
                                        End If

                                        ' The zone's own enable, fault-detect and NC flags fill
                                        ' the three check cells that the three edit handlers
                                        ' change.
                                        frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(iRowIdx.ToString("0000"), sKey, sLin, sFlt, dev.NeoConfig.eci.zonalEnable(iSensIdx - 1), dev.NeoConfig.eci.zonalFltEnable(iSensIdx - 1), dev.NeoConfig.eci.zonalNCMode(iSensIdx - 1), sCmd)
                                        col.Add(iRowIdx.ToString, iRowIdx.ToString)
                                        iRowIdx += 1

                                    Next

                                    ' This increment leaves one row number unused between the last
                                    ' zone and the power rows. With OutputCount 4, zones take rows
                                    ' 3 to 6, row 7 is skipped, and FalloAC, FalloBateria, FalloDC
                                    ' and InternalAcDcPower take rows 8 to 11.
                                    iRowIdx += 1
                                    sKey = My.Resources.StringResources.FalloAC
                                    If dev.Online Then
                                        ' A power row shows Fallo in both cells when its error
                                        ' flag is set, and Ok with a blank fault cell otherwise.
                                        If dev.NeoConfig.powerConfig.main_error Then
                                            sLin = My.Resources.StringResources.Fallo
                                            sFlt = My.Resources.StringResources.Fallo
                                        Else
                                            sLin = My.Resources.StringResources.Ok
                                            sFlt = String.Empty
                                        End If
                                    Else
                                        sLin = String.Empty
                                        sFlt = String.Empty
                                    End If

                                    ' Power rows pass False for enable and NC mode and an empty
                                    ' command. Only the supervision flag applies, and it fills the
                                    ' fault-enable slot that hGui_StatusInputEditFunction edits.
                                    frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(iRowIdx.ToString("0000"), sKey, sLin, sFlt, False, dev.NeoConfig.powerConfig.main_supervision, False, String.Empty)
                                    col.Add(iRowIdx.ToString, iRowIdx.ToString)
                                    iRowIdx += 1

                                    sKey = My.Resources.StringResources.FalloBateria
                                    If dev.Online Then
                                        If dev.NeoConfig.powerConfig.batt_error Then
                                            sLin = My.Resources.StringResources.Fallo
                                            sFlt = My.Resources.StringResources.Fallo
                                        Else
                                            sLin = My.Resources.StringResources.Ok
                                            sFlt = String.Empty
                                        End If
                                    Else
                                        sLin = String.Empty
                                        sFlt = String.Empty
                                    End If
                                    frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(iRowIdx.ToString("0000"), sKey, sLin, sFlt, False, dev.NeoConfig.powerConfig.batt_supervision, False, String.Empty)
                                    col.Add(iRowIdx.ToString, iRowIdx.ToString)
                                    iRowIdx += 1

                                    sKey = My.Resources.StringResources.FalloDC
                                    If dev.Online Then
                                        If dev.NeoConfig.powerConfig.chg_error Then
                                            sLin = My.Resources.StringResources.Fallo
                                            sFlt = My.Resources.StringResources.Fallo
                                        Else
                                            sLin = My.Resources.StringResources.Ok
                                            sFlt = String.Empty
                                        End If
                                    Else
                                        sLin = String.Empty
                                        sFlt = String.Empty
                                    End If
                                    frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(iRowIdx.ToString("0000"), sKey, sLin, sFlt, False, dev.NeoConfig.powerConfig.chg_supervision, False, String.Empty)
                                    col.Add(iRowIdx.ToString, iRowIdx.ToString)
                                    iRowIdx += 1

                                    sKey = My.Resources.StringResources.InternalAcDcPower
                                    sLin = String.Empty
                                    sFlt = String.Empty
                                    ' The internal AC/DC row stays blank when its monitor is off.
                                    ' When the monitor is on, the fault cell says which input
                                    ' failed: both, AC only or DC only.
                                    If dev.Online Then
                                        If dev.NeoConfig.powerConfig.internalAcDcIMonitor Then
                                            If dev.NeoConfig.powerConfig.ac_pwr_input_error OrElse dev.NeoConfig.powerConfig.dc_pwr_input_error Then
                                                sLin = My.Resources.StringResources.Fallo
                                                If dev.NeoConfig.powerConfig.ac_pwr_input_error AndAlso dev.NeoConfig.powerConfig.dc_pwr_input_error Then
                                                    sFlt = My.Resources.StringResources.InternalAcDcPowerErrorACDC
                                                ElseIf dev.NeoConfig.powerConfig.ac_pwr_input_error Then
                                                    sFlt = My.Resources.StringResources.InternalAcDcPowerErrorAC
                                                ElseIf dev.NeoConfig.powerConfig.dc_pwr_input_error Then
                                                    sFlt = My.Resources.StringResources.InternalAcDcPowerErrorDC
                                                End If
                                            Else
                                                sLin = My.Resources.StringResources.Ok
                                                sFlt = String.Empty
                                            End If
                                        Else
                                            sLin = String.Empty
                                            sFlt = String.Empty
                                        End If
                                    End If
                                    frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(iRowIdx.ToString("0000"), sKey, sLin, sFlt, False, dev.NeoConfig.powerConfig.internalAcDcIMonitor, False, String.Empty)
                                    col.Add(iRowIdx.ToString, iRowIdx.ToString)

                                    ' pDataRefreshed receives the keys of every row added; the
                                    ' wait dialog is then hidden and col emptied.
                                    frmMain.viewProps.viewStatusInputList.pDataRefreshed(col)
                                    pHideWaitDialog()
                                    col.Clear()
                                End If
                            End If

                            ' This second pass rewrites only the command column for Reset (row 1),
                            ' Emergencia (row 2) and the zones (rows 3 onward). It uses the same
                            ' numbering as the rebuild so the keys match, and it runs on every
                            ' pass where the view is visible and a device is resolved.
                            iRowIdx = 1
                            If Sistema.WorkMode = Sys.WorkingMode.online Then
                                If dev.NeoConfig.eci.RST_value Then
                                    sCmd = My.Resources.StringResources._On.ToUpper
                                Else
                                    sCmd = My.Resources.StringResources.Off
                                End If
                            Else
                                sCmd = String.Empty
                            End If
                            frmMain.viewProps.viewStatusInputList.pSetEciStatus(iRowIdx.ToString("0000"), sCmd)
                            iRowIdx += 1
                            If Sistema.WorkMode = Sys.WorkingMode.online Then
                                If dev.NeoConfig.eci.EMG_value Then
                                    sCmd = My.Resources.StringResources._On.ToUpper
                                Else
                                    sCmd = My.Resources.StringResources.Off
                                End If
                            Else
                                sCmd = String.Empty
                            End If
                            frmMain.viewProps.viewStatusInputList.pSetEciStatus(iRowIdx.ToString("0000"), sCmd)
                            ' With OutputCount 4, iRowIdx runs from 3 to 6, matching the zone rows
                            ' built above; power rows are not touched here.
                            For iSensIdx As Integer = 1 To iOutCount

                                iRowIdx += 1
                                If Sistema.WorkMode = Sys.WorkingMode.online Then
                                    If dev.NeoConfig.eci.Zx_values(iSensIdx - 1) Then
                                        sCmd = My.Resources.StringResources._On.ToUpper
                                    Else
                                        sCmd = My.Resources.StringResources.Off
                                    End If
                                Else
                                    sCmd = String.Empty
                                End If
                                frmMain.viewProps.viewStatusInputList.pSetEciStatus(iRowIdx.ToString("0000"), sCmd)

                            Next
                        End If
                    End If
                End If
                ' Hide, release and exit run once per acquired pass, whether or not the table was
                ' touched.
                pHideWaitDialog()
                mutProcessingOther.ReleaseMutex()
                Exit While
            End If
        End While
        Exit Sub
' Reached after any runtime error in the routine: it hides the dialog and releases the mutex, then
' the Sub ends.
error_handler:
        pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub

#End Region

#Region "Other functions"
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Traduce el estado de fallo/ok
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-06-07
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Public Function fsGetCieFaultText(ByVal status As Byte) As String
        Dim res As String = String.Empty

        ' The four named fault states get fault-cell text. Unknown1, Unknown2 and any other value
        ' leave res empty, so the cell is blank.
        Select Case status

            Case MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.DISABLED
                res = My.Resources.StringResources.Deshabilitada

            Case MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.LINE_OPEN
                res = My.Resources.StringResources.Abierto

            Case MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.NO_STATUS_READ
                res = My.Resources.StringResources.ErrorDeLectura

            Case MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.SHORT
                res = My.Resources.StringResources.Corto

            Case MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.Unknown1
            Case MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.Unknown2
            Case Else
        End Select

        Return res

    End Function
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Traduce el estado de linea fallo/ok
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-07-18
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Public Function fsGetCieLineText(ByVal status As Byte) As String
        ' res starts as Ok, so Unknown1, Unknown2 and any unlisted status show Ok. The four states
        ' that fsGetCieFaultText names produce Fallo, so the line cell says Fallo exactly when the
        ' fault cell has text.
        Dim res As String = My.Resources.StringResources.Ok

        Select Case status

            Case MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.DISABLED,
                 MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.LINE_OPEN,
                 MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.SHORT,
                 MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.NO_STATUS_READ
                res = My.Resources.StringResources.Fallo

            Case MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.Unknown1,
                 MELDAREL.Device.NEO240EN.ECI_FAULT_STATUS.Unknown2
                res = My.Resources.StringResources.Ok

            Case Else
        End Select

        Return res

    End Function
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Traduce el modo de funcionamiento de las salidas de monitor de estado
    ''' </summary>
    ''' <returns>N/A</returns>
    ''' <remarks>
    ''' Creation  : 2016-07-18
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Public Function fsGetStatusOutConfig(ByVal status As Byte) As String
        Dim res As String = String.Empty

        ' This is the inverse of the mapping in hGui_SetNeoStatusOutConfig: each enum mode returns
        ' the label that handler accepts, and any other byte gives an empty string.
        Select Case status

            Case MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_blink_DIS_steady
                res = My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLTblink

            Case MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_off_DIS_steady
                res = My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLToff

            Case MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_steady_DIS_blink
                res = My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISblink

            Case MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_steady_DIS_off

                res = My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISoff

            Case Else
        End Select

        Return res

    End Function
#End Region

End Module

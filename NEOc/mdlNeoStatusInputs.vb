' Drives the status input (ECI) list view of a NEO or NEO extension, both for user edits and for
' periodic data display. Each edit handler resolves a device key to its NEO240EN reference and
' picks a foSet* command from the row id or the new value. If the command's "state" is not OK, or
' the system works offline, it flags the view for a data refresh, then hands the result to
' pShowErrorDialog. hGui_StatusInputsStartRefresh shows a wait dialog and starts
' tmrNEOStatusInputsDataRetrieval. hAPI_NEOStatusInputsDataRetrieval runs under
' mutProcessingOther, rebuilds the rows when the view asks for it, refreshes the ON/OFF values on
' every pass and hides the wait dialog. Rows are keyed by a four-digit line number: Reset,
' Emergency, one per zone, then four power rows.
Imports MELDAREL.Device

Module mdlNeoStatusInputs

    ''' <summary>
    ''' Envía la orden para activar/descativar una entrada de estado (`foSetEciGeneralEnable` o `foSetEciZonalEnable`) y refresca la lista de entradas.
    ''' </summary>
    ''' <param name="devKey">Clave del NEO cuya entrada de estado hay que modificar.</param>
    ''' <param name="id">Identificador de la entrada de estado a modificar.</param>
    ''' <param name="enable">Si la entrada de estado debe activarse o desactivarse.</param>
    Friend Sub hGui_StatusInputEnable(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)

        ' Stays Nothing unless one of the id branches below issues a command; only those branches
        ' assign it.
        Dim result As Collection = Nothing
        Dim eq As IEquipment = Nothing
        Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
        ' Number of outputs of the resolved device, used as the highest zone number accepted from
        ' the id.
        Dim outCount As Integer = 0
        ' A null or empty key resolves no device, so neoDll stays Nothing and the whole sub does
        ' nothing.
        Select Case devKey
            Case Nothing, String.Empty

            Case Else
                eq = General.Sistema.getEquipment(devKey)
                ' Select Case on a Type compares for exact equality, so only objects whose runtime
                ' type is exactly NEO or NEOExtension match; any other equipment type leaves
                ' neoDll Nothing.
                Select Case eq.GetType
                    Case GetType(NEO)
                        Dim n As NEO = CType(eq, NEO)
                        neoDll = n.DLLReference
                        outCount = n.OutputCount
                    Case GetType(NEOExtension)
                        Dim n As NEOExtension = CType(eq, NEOExtension)
                        neoDll = n.DLLReference
                        outCount = n.OutputCount
                End Select
        End Select
        If Not neoDll Is Nothing Then
            ' Both sides are upper-cased, so the row id matches the resource text regardless of
            ' case. Reset and Emergency fall in the same case because one general command covers
            ' both rows.
            Select Case id.ToUpper
                Case My.Resources.StringResources.Reset.ToUpper, My.Resources.StringResources.Emergencia.ToUpper
                    result = neoDll.foSetEciGeneralEnable(enable)
                Case Else
                    ' Zone ids are built by the retrieval routine as the Zona text, a space and
                    ' the zone number. Removing the prefix length from such an id for zone 3
                    ' leaves " 3", which IsNumeric accepts and CInt turns into 3.
                    If id.ToUpper.StartsWith(My.Resources.StringResources.Zona.ToUpper) Then
                        Dim ss As String = id.Remove(0, My.Resources.StringResources.Zona.Length)
                        If IsNumeric(ss) Then
                            Dim x As Integer = CInt(ss)
                            ' Only zones 1 to outCount are sent; zone 0, negative numbers or
                            ' numbers past the device's outputs are ignored. For example, with
                            ' outCount 8, zone 9 sends nothing.
                            If (x >= 1) And (x <= outCount) Then
                                result = neoDll.foSetEciZonalEnable(enable, x)
                            End If
                        End If
                    End If
            End Select

            ' A refresh is requested when the device reports anything but OK, or when working
            ' offline, so the next retrieval pass rebuilds the rows from NeoConfig instead of
            ' keeping what the user edited.
            If (result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK) Or (General.Sistema.WorkMode = Sys.WorkingMode.offline) Then
                frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
            End If

            ' The result is passed on whatever its state; pShowErrorDialog decides what, if
            ' anything, to show.
            pShowErrorDialog(result, "")
        End If
    End Sub

    ''' <summary>
    ''' Envía la orden para activar/descativar el fallo de una entrada de estado (`foSetEciGeneralFltDetect` o `foSetEciZonalFltDetect`) y refresca la lista de entradas.
    ''' </summary>
    ''' <param name="devKey">Clave del NEO cuyo modo de monitorización de entradas de estado hay que modificar.</param>
    ''' <param name="id">Identificador de la entrada de estado a modificar.</param>
    ''' <param name="enable">Si el fallo de la entrada de estado debe detectarse o no.</param>
    Friend Sub hGui_StatusInputEditFunction(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)

        ' Same device resolution and zone parsing as hGui_StatusInputEnable; this handler changes
        ' fault detection, and for the power rows their supervision flags.
        Dim result As Collection = Nothing
        Dim eq As IEquipment = Nothing
        Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
        Dim outCount As Integer = 0
        Select Case devKey
            Case Nothing, String.Empty

            Case Else
                eq = General.Sistema.getEquipment(devKey)
                Select Case eq.GetType
                    Case GetType(NEO)
                        Dim n As NEO = CType(eq, NEO)
                        neoDll = n.DLLReference
                        outCount = n.OutputCount
                    Case GetType(NEOExtension)
                        Dim n As NEOExtension = CType(eq, NEOExtension)
                        neoDll = n.DLLReference
                        outCount = n.OutputCount
                End Select
        End Select
        If Not neoDll Is Nothing Then
            ' These hold the current supervision flags read from NeoConfig.
            ' foSetPowerSupervisionEnable takes all four at once, so each power row passes the
            ' stored values for the other three and the new value only in its own position.
            Dim AC_bid As Boolean
            Dim BATT_bid As Boolean
            Dim DC_bid As Boolean
            Dim iacDcBid As Boolean

            Select Case id.ToUpper
                Case My.Resources.StringResources.Reset.ToUpper, My.Resources.StringResources.Emergencia.ToUpper
                    ' Reset and Emergency share one general fault-detection setting.
                    result = neoDll.foSetEciGeneralFltDetect(enable)
                ' AC row: enable goes in the first position; battery, DC and internal AC/DC
                ' monitoring keep their stored values.
                Case My.Resources.StringResources.FalloAC.ToUpper
                    BATT_bid = neoDll.NeoConfig.powerConfig.batt_supervision
                    DC_bid = neoDll.NeoConfig.powerConfig.chg_supervision
                    iacDcBid = neoDll.NeoConfig.powerConfig.internalAcDcIMonitor
                    result = neoDll.foSetPowerSupervisionEnable(enable, BATT_bid, DC_bid, iacDcBid)
                ' Battery row, second position. For example, disabling it with AC and DC
                ' supervised and internal monitoring off sends (True, False, True, False).
                Case My.Resources.StringResources.FalloBateria.ToUpper
                    AC_bid = neoDll.NeoConfig.powerConfig.main_supervision
                    DC_bid = neoDll.NeoConfig.powerConfig.chg_supervision
                    iacDcBid = neoDll.NeoConfig.powerConfig.internalAcDcIMonitor
                    result = neoDll.foSetPowerSupervisionEnable(AC_bid, enable, DC_bid, iacDcBid)
                ' DC row, third position; the other three come from NeoConfig.powerConfig
                ' unchanged.
                Case My.Resources.StringResources.FalloDC.ToUpper
                    AC_bid = neoDll.NeoConfig.powerConfig.main_supervision
                    BATT_bid = neoDll.NeoConfig.powerConfig.batt_supervision
                    iacDcBid = neoDll.NeoConfig.powerConfig.internalAcDcIMonitor
                    result = neoDll.foSetPowerSupervisionEnable(AC_bid, BATT_bid, enable, iacDcBid)
                ' Internal AC/DC row, fourth position; the first three come from the stored
                ' configuration.
                Case My.Resources.StringResources.InternalAcDcPower.ToUpper
                    AC_bid = neoDll.NeoConfig.powerConfig.main_supervision
                    BATT_bid = neoDll.NeoConfig.powerConfig.batt_supervision
                    DC_bid = neoDll.NeoConfig.powerConfig.chg_supervision
                    result = neoDll.foSetPowerSupervisionEnable(AC_bid, BATT_bid, DC_bid, enable)
                Case Else
                    ' Zones are parsed as in hGui_StatusInputEnable and accepted only from 1 to
                    ' outCount, here for foSetEciZonalFltDetect.
                    If id.ToUpper.StartsWith(My.Resources.StringResources.Zona.ToUpper) Then
                        Dim ss As String = id.Remove(0, My.Resources.StringResources.Zona.Length)
                        If IsNumeric(ss) Then
                            Dim x As Integer = CInt(ss)
                            If (x >= 1) And (x <= outCount) Then
                                result = neoDll.foSetEciZonalFltDetect(enable, x)
                            End If
                        End If
                    End If
            End Select

            ' Same rule as the other handlers: a refresh is requested on a non-OK state or when
            ' working offline.
            If (result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK) Or (General.Sistema.WorkMode = Sys.WorkingMode.offline) Then
                frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
            End If

            pShowErrorDialog(result, "")
        End If
    End Sub

    ''' <summary>
    ''' Changes the NC mode of the Reset/Emergency pair through the general command, or of one zone
    ''' through the zonal one. It resolves the device and parses the zone number as the other edit
    ''' handlers do. There is no branch for the power rows here.
    ''' </summary>
    Friend Sub hGui_StatusInputEditNCMode(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)

        Dim result As Collection = Nothing
        Dim eq As IEquipment = Nothing
        Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
        Dim outCount As Integer = 0
        Select Case devKey
            Case Nothing, String.Empty

            Case Else
                eq = General.Sistema.getEquipment(devKey)
                Select Case eq.GetType
                    Case GetType(NEO)
                        Dim n As NEO = CType(eq, NEO)
                        neoDll = n.DLLReference
                        outCount = n.OutputCount
                    Case GetType(NEOExtension)
                        Dim n As NEOExtension = CType(eq, NEOExtension)
                        neoDll = n.DLLReference
                        outCount = n.OutputCount
                End Select
        End Select
        If Not neoDll Is Nothing Then
            Select Case id.ToUpper
                ' One general NC mode serves both the Reset and the Emergency rows.
                Case My.Resources.StringResources.Reset.ToUpper, My.Resources.StringResources.Emergencia.ToUpper
                    result = neoDll.foSetEciGeneralNCMode(enable)
                Case Else
                    If id.ToUpper.StartsWith(My.Resources.StringResources.Zona.ToUpper) Then
                        Dim ss As String = id.Remove(0, My.Resources.StringResources.Zona.Length)
                        If IsNumeric(ss) Then
                            Dim x As Integer = CInt(ss)
                            ' Same 1 to outCount check as the other zone handlers before calling
                            ' foSetEciZonalNCMode.
                            If (x >= 1) And (x <= outCount) Then
                                result = neoDll.foSetEciZonalNCMode(enable, x)
                            End If
                        End If
                    End If
            End Select

            ' A refresh is requested when the device does not answer OK or when working offline.
            If (result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK) Or (General.Sistema.WorkMode = Sys.WorkingMode.offline) Then
                frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
            End If

            pShowErrorDialog(result, "")
        End If
    End Sub

    ''' <summary>
    ''' Inicia el refresco de la ventana de entradas de estado (los datos ECI básicamente).
    ''' </summary>
    ''' <param name="waitTxt">Texto a mostrar en la ventana de espera.</param>
    Friend Sub hGui_StatusInputsStartRefresh(ByVal waitTxt As String)

        ' The wait dialog is shown before the timer starts. Hiding it is left to
        ' hAPI_NEOStatusInputsDataRetrieval, which calls pHideWaitDialog on each pass that gets
        ' the mutex.
        pShowWaitDialog(waitTxt, CStr(mdlOEM.STR_APP_NAME))   'Formateamos el mensaje de espera para mostrar el nombre de la aplicación a la vez y, mostramos la ventana
        tmrNEOStatusInputsDataRetrieval.Start()
    End Sub

    ''' <summary>
    ''' Detiene el refresco de la ventana de entradas de estado (los datos ECI básicamente).
    ''' </summary>
    Friend Sub hGui_StatusInputsStopRefresh()

        ' Only the timer is stopped; the wait dialog and the view are not touched here.
        tmrNEOStatusInputsDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Envía la orden para cambiar el punto de entrada de informaciónde las entradas ECI (`foSetGeneralECIEntryPoint`) del NEO visible, si éste cambia.
    ''' </summary>
    ''' <param name="val">Nuevo valor.</param>
    Friend Sub hGui_SetNeoECIGeneralEntryPoint(ByVal val As String)

        ' Unlike the row handlers, these setters take no key; they act on whichever device the
        ' status input view reports through fsWhichDevice.
        Dim selectedKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice
        Dim eq As IEquipment = Nothing
        Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
        Select Case selectedKey
            Case Nothing, String.Empty

            Case Else
                eq = General.Sistema.getEquipment(selectedKey)
                Select Case eq.GetType
                    Case GetType(NEO)
                        Dim n As NEO = CType(eq, NEO)
                        neoDll = n.DLLReference
                    Case GetType(NEOExtension)
                        Dim n As NEOExtension = CType(eq, NEOExtension)
                        neoDll = n.DLLReference
                End Select
        End Select
        If Not neoDll Is Nothing Then
            Dim result As Collection = Nothing
            ' The value has the form "N : text", as built in eciIPsList by the retrieval routine.
            ' Splitting "2 : ... [ip]" on the colon gives "2 " and the rest, and the first part
            ' holds the index.
            Dim ss() As String = val.Split(CChar(":"))
            ' Any text without exactly one colon is blanked, so the parse below fails and falls
            ' back to 1.
            If ss.Length <> 2 Then
                val = String.Empty
            Else
                val = ss(0)
            End If
            Dim x As UShort = 0
            ' UShort.TryParse with default styles accepts surrounding whitespace, so "2 " parses
            ' to 2. Empty, negative or over 65535 text fails and becomes 1.
            If Not UShort.TryParse(val, x) Then x = 1   'Si falla el parseo, lo fijamos a 1.
            ' The command goes out only when the parsed index differs from the stored entry point,
            ' so picking the entry already in place sends nothing and shows no dialog.
            If neoDll.NeoConfig.eci.generalEciEntryPoint <> x Then
                result = neoDll.foSetGeneralECIEntryPoint(x, False)
                ' Same refresh rule as the row handlers: refresh on a non-OK state or in offline
                ' mode.
                If (result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK) Or (General.Sistema.WorkMode = Sys.WorkingMode.offline) Then
                    frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                End If
                pShowErrorDialog(result, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Envía la orden para cambiar el auto-reset (`foSetECIAutoResetEnable`) del NEO visible, si éste cambia.
    ''' </summary>
    ''' <param name="val">Nuevo valor.</param>
    Friend Sub hGui_SetNeoECIautoReset(ByVal val As Boolean)

        ' Resolves the device shown in the view, as hGui_SetNeoECIGeneralEntryPoint does.
        Dim selectedKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice
        Dim eq As IEquipment = Nothing
        Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
        Select Case selectedKey
            Case Nothing, String.Empty

            Case Else
                eq = General.Sistema.getEquipment(selectedKey)
                Select Case eq.GetType
                    Case GetType(NEO)
                        Dim n As NEO = CType(eq, NEO)
                        neoDll = n.DLLReference
                    Case GetType(NEOExtension)
                        Dim n As NEOExtension = CType(eq, NEOExtension)
                        neoDll = n.DLLReference
                End Select
        End Select
        If Not neoDll Is Nothing Then
            Dim result As Collection = Nothing
            ' The command is sent only when the requested value differs from NeoConfig, so
            ' repeating the current state is a no-op.
            If neoDll.NeoConfig.eci.enableAutoReset <> val Then
                result = neoDll.foSetECIAutoResetEnable(val)
                If (result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK) Or (General.Sistema.WorkMode = Sys.WorkingMode.offline) Then
                    frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                End If
                pShowErrorDialog(result, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Envía la orden para cambiar el modo de "Avoid ECI messages cut" (`foSetECIAvoidVaMessagesCut`) del NEO visible, si éste cambia.
    ''' </summary>
    ''' <param name="val">Nuevo valor.</param>
    Friend Sub hGui_SetNeoECIqueueVAmsgs(ByVal val As Boolean)

        Dim selectedKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice
        Dim eq As IEquipment = Nothing
        Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
        Select Case selectedKey
            Case Nothing, String.Empty

            Case Else
                eq = General.Sistema.getEquipment(selectedKey)
                Select Case eq.GetType
                    Case GetType(NEO)
                        Dim n As NEO = CType(eq, NEO)
                        neoDll = n.DLLReference
                    Case GetType(NEOExtension)
                        Dim n As NEOExtension = CType(eq, NEOExtension)
                        neoDll = n.DLLReference
                End Select
        End Select
        If Not neoDll Is Nothing Then
            Dim result As Collection = Nothing
            ' Sent only on a real change of the stored avoidVaMsgCutMode flag.
            If neoDll.NeoConfig.eci.avoidVaMsgCutMode <> val Then
                result = neoDll.foSetECIAvoidVaMessagesCut(val)
                If (result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK) Or (General.Sistema.WorkMode = Sys.WorkingMode.offline) Then
                    frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                End If
                pShowErrorDialog(result, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Envía la orden para camiar la configuración (`foSetStatusOutMode`) del modo de funcionamiento de la salida de él. monitorización de estado.
    ''' </summary>
    ''' <param name="nc">Modo NC o NO de la salida de la trajeta de monitorización de estado.</param>
    ''' <param name="mode">Modo de funcionamiento de la salida cuando no hay alarmas](`MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES`).</param>
    Friend Sub hGui_SetNeoStatusOutConfig(ByVal nc As Boolean, ByVal mode As String)

        Dim selectedKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice
        Dim eq As IEquipment = Nothing
        Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
        Select Case selectedKey
            Case Nothing, String.Empty

            Case Else
                eq = General.Sistema.getEquipment(selectedKey)
                Select Case eq.GetType
                    Case GetType(NEO)
                        Dim n As NEO = CType(eq, NEO)
                        neoDll = n.DLLReference
                    Case GetType(NEOExtension)
                        Dim n As NEOExtension = CType(eq, NEOExtension)
                        neoDll = n.DLLReference
                End Select
        End Select
        If Not neoDll Is Nothing Then
            Dim flt As MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES = Nothing
            ' The mode text is compared against the same four resource strings that
            ' fsGetStatusOutConfig returns, so the display text and the enum value stay paired.
            ' Any other text leaves flt at the enum's default value.
            Select Case mode
                Case My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLTblink
                    flt = MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.DIS_steady_FLT_blink
                Case My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLToff
                    flt = MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.DIS_steady_FLT_off
                Case My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISblink
                    flt = MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_steady_DIS_blink
                Case My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISoff
                    flt = MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.FLT_steady_DIS_off
            End Select
            ' Either a different mode or a different NC flag triggers the command, and both values
            ' are always sent together in one foSetStatusOutMode call.
            If (neoDll.NeoConfig.eci.statusOutFLTDISMode <> flt) Or (neoDll.NeoConfig.eci.statusOutNormallyClosed <> nc) Then
                Dim result As Collection = neoDll.foSetStatusOutMode(nc, flt)
                If (result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK) Or (General.Sistema.WorkMode = Sys.WorkingMode.offline) Then
                    frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                End If
                pShowErrorDialog(result, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Envía la orden para camiar el modo de funcionamiento de la salida de recepción (`foSetRecOutActiveHigh`) de los NEO.
    ''' </summary>
    ''' <param name="val">Modo NC o NO de funcionamiento.</param>
    Friend Sub hGui_SetNeoRecOutActiveHigh(ByVal val As Boolean)

        ' Resolves the device shown in the view in the same way as the other setters.
        Dim selectedKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice
        Dim eq As IEquipment = Nothing
        Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
        Select Case selectedKey
            Case Nothing, String.Empty

            Case Else
                eq = General.Sistema.getEquipment(selectedKey)
                Select Case eq.GetType
                    Case GetType(NEO)
                        Dim n As NEO = CType(eq, NEO)
                        neoDll = n.DLLReference
                    Case GetType(NEOExtension)
                        Dim n As NEOExtension = CType(eq, NEOExtension)
                        neoDll = n.DLLReference
                End Select
        End Select
        If Not neoDll Is Nothing Then
            ' Sent only when the requested level differs from the stored recOutActiveHigh.
            If (neoDll.NeoConfig.recOutActiveHigh <> val) Then
                Dim result As Collection = neoDll.foSetRecOutActiveHigh(val)
                If (result.Item("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK) Or (General.Sistema.WorkMode = Sys.WorkingMode.offline) Then
                    frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                End If
                pShowErrorDialog(result, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rutina que vuelca en la ventana de estado la informacion ECI que se requiere.
    ''' </summary>
    Friend Sub hAPI_NEOStatusInputsDataRetrieval()

        ' Any runtime error jumps to L0, which hides the wait dialog and releases the mutex, so a
        ' failed pass does not leave the dialog up or the mutex held.
        On Error GoTo L0
        ' Waits at most 100 ms for mutProcessingOther. If it is held elsewhere the pass is
        ' skipped; it returns before touching the dialog and without releasing a mutex it never
        ' got.
        If Not mutProcessingOther.WaitOne(100) Then
            Exit Sub
        End If

        ' USB availability is checked first, before the master availability test that decides
        ' whether anything below runs.
        Call mdlNEOAvailability.pCheckUSBNEOavailability()   'En primer lugar, cogeremos el statusConnUSB

        'Primero hacemos un test rápido para ver si está accesible el DataServer principal
        If (fcCheckNeoMasterAvailable("state") = API_RESULT.OK) Then
            If frmMain.viewProps.viewStatusInputList IsNot Nothing Then  'Si el formulario no está instanciado no podemos ni saber si es visible. Uno de los casos donde se "dispara" el evento de carga del formulario de estado desde esta sentencia, instanciándolo.
                If frmMain.viewProps.viewStatusInputList.fbIsVisible Then   'Solo si el formulario está visible actualizamos sus datos (si no lo pidieran con mayor frecuencia esta función, no llegaríamos a ella.)

                    ' The rows always describe the device the view currently reports, resolved by
                    ' exact type as in the edit handlers.
                    Dim selectedKey As String = frmMain.viewProps.viewStatusInputList.fsWhichDevice
                    Dim eq As IEquipment = Nothing
                    Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
                    Dim outCount As Integer = 0
                    Select Case selectedKey
                        Case Nothing, String.Empty

                        Case Else
                            eq = General.Sistema.getEquipment(selectedKey)
                            Select Case eq.GetType
                                Case GetType(NEO)
                                    Dim n As NEO = CType(eq, NEO)
                                    neoDll = n.DLLReference
                                    outCount = n.OutputCount
                                Case GetType(NEOExtension)
                                    Dim n As NEOExtension = CType(eq, NEOExtension)
                                    neoDll = n.DLLReference
                                    outCount = n.OutputCount
                            End Select
                    End Select
                    If Not neoDll Is Nothing Then
                        Dim status As String = String.Empty
                        Dim id As String = String.Empty
                        Dim faultText As String = String.Empty
                        Dim valueText As String = String.Empty
                        Dim line As Integer = 1
                        ' When neoUpdateOther is set, this pass only flags the view for refresh
                        ' and clears the flag. The rebuild then happens on a later pass through
                        ' fbNeedDataRefresh, and the value update below still runs on this pass.
                        If neoUpdateOther Then
                            Call frmMain.viewProps.viewStatusInputList.pNeedDataRefresh()
                            neoUpdateOther = False
                        Else
                            If (frmMain.viewProps.viewStatusInputList.fbNeedDataRefresh()) Then
                                ' Collects the key of every row added in this rebuild; it is
                                ' handed to pDataRefreshed at the end.
                                Dim close As New Collection

                                ' The entry point control is shown only for a NEO; for an
                                ' extension it is hidden and the settings below are skipped.
                                Call frmMain.viewProps.viewStatusInputList.pShowGeneralECIentryPoint(eq.GetType = GetType(NEO))
                                If eq.GetType = GetType(NEO) Then   'Solo si se trata de un NEO (esto es, si tiene puntos de entrada accesibles desde el controlador principal)
                                    Dim configLocal As MELDAREL.Device.NEO240EN.sNEO240EN_NEO_CONFIG = neoDll.NeoConfig
                                    ' The array index equals the entry point number: 0 for none, 1
                                    ' for the controller with its IP joined by dots, 2 onward for
                                    ' each flexnet slave. With two slaves the array grows to four
                                    ' entries, and the slaves are 2 and 3.
                                    Dim eciIPsList() As String = {"0 : " & My.Resources.StringResources.Ninguno,
                                                                  "1 : " & My.Resources.StringResources.SystemController & " [" & String.Join(".", configLocal.ethConfig.ip) & "]"}
                                    Dim item As String = String.Empty
                                    If (Not configLocal.flexnetSlaves Is Nothing) Then
                                        For i As Integer = 0 To configLocal.flexnetSlaves.Length - 1
                                            ' ReDim Preserve grows the array by one per slave,
                                            ' keeping the earlier entries.
                                            ReDim Preserve eciIPsList(i + 2)
                                            eciIPsList(i + 2) = (i + 2).ToString & " : " & My.Resources.StringResources.SystemExtension & " [" & String.Join(".", configLocal.flexnetSlaves(i).IP) & "]"
                                        Next
                                    End If
                                    ' The stored entry point indexes the list directly, so it has
                                    ' to fall between 0 and the number of slaves plus 1.
                                    item = eciIPsList(configLocal.eci.generalEciEntryPoint)
                                    Call frmMain.viewProps.viewStatusInputList.pAddStatusInputsECIentryPointParams(item, eciIPsList)
                                    Call frmMain.viewProps.viewStatusInputList.pSetECIautoReset(configLocal.eci.enableAutoReset)
                                    Call frmMain.viewProps.viewStatusInputList.pSetECIqueueVAmsgs(configLocal.eci.avoidVaMsgCutMode)
                                    Call frmMain.viewProps.viewStatusInputList.pSetRecOutActiveHigh(configLocal.recOutActiveHigh)
                                    configLocal = Nothing
                                End If
                                ' The status output NC flag and mode are shown for both NEO and
                                ' extension.
                                Call frmMain.viewProps.viewStatusInputList.pSetStatusOutConfig(neoDll.NeoConfig.eci.statusOutNormallyClosed, neoDll.NeoConfig.eci.statusOutFLTDISMode)

                                'Reset
                                line = 1
                                ' Reset is row 1. Row keys are the line number in four digits
                                ' ("0001"), and the value update after the rebuild relies on the
                                ' same numbering.
                                id = My.Resources.StringResources.Reset.ToUpper
                                ' Status and fault texts are filled only while the device is
                                ' online; otherwise both columns stay blank.
                                If neoDll.Online Then
                                    status = fsGetCieLineText(neoDll.NeoConfig.eci.RST_status)
                                    faultText = fsGetCieFaultText(neoDll.NeoConfig.eci.RST_status)
                                Else
                                    status = String.Empty
                                    faultText = String.Empty
                                End If
                                ' The ON/OFF value column is filled only in Online work mode; in
                                ' any other mode it is left empty.
                                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                    If neoDll.NeoConfig.eci.RST_value Then
                                        valueText = My.Resources.StringResources._On.ToUpper
                                    Else
                                        valueText = My.Resources.StringResources.Off
                                    End If
                                Else
                                    valueText = String.Empty
                                End If
                                ' Reset and Emergency rows both show the general enable,
                                ' fault-detection and NC flags, matching how the edit handlers
                                ' treat them as one setting.
                                Call frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(line.ToString("0000"), id, status, faultText, neoDll.NeoConfig.eci.generalEnable, neoDll.NeoConfig.eci.generalFltEnable, neoDll.NeoConfig.eci.generalNCMode, valueText)

                                ' The collection key and item are the plain line number ("1"), not
                                ' the padded one used as the row key.
                                Call close.Add(line.ToString, line.ToString, Nothing, Nothing)

                                'Emergency
                                line += 1
                                ' Emergency is always row 2, mirroring the Reset row with its own
                                ' status byte and value.
                                id = My.Resources.StringResources.Emergencia.ToUpper
                                If neoDll.Online Then
                                    status = fsGetCieLineText(neoDll.NeoConfig.eci.EMG_status)
                                    faultText = fsGetCieFaultText(neoDll.NeoConfig.eci.EMG_status)
                                Else
                                    status = String.Empty
                                    faultText = String.Empty
                                End If
                                If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                    If neoDll.NeoConfig.eci.EMG_value Then
                                        valueText = My.Resources.StringResources._On.ToUpper
                                    Else
                                        valueText = My.Resources.StringResources.Off
                                    End If
                                Else
                                    valueText = String.Empty
                                End If
                                ' Uses the same general flags as the Reset row.
                                Call frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(line.ToString("0000"), id, status, faultText, neoDll.NeoConfig.eci.generalEnable, neoDll.NeoConfig.eci.generalFltEnable, neoDll.NeoConfig.eci.generalNCMode, valueText)

                                Call close.Add(line.ToString, line.ToString, Nothing, Nothing)

                                'Zonas
                                For z As Integer = 1 To outCount
                                    line += 1
                                    ' This id is what the edit handlers parse back into a zone
                                    ' number. With outCount 4, zones take rows 3 to 6, and AC,
                                    ' battery, DC and internal AC/DC follow at 7 to 10.
                                    id = My.Resources.StringResources.Zona.ToUpper & " " & z.ToString
                                    If neoDll.Online Then
                                        ' The per-zone arrays are zero-based, so zone z reads
                                        ' index z - 1.
                                        status = fsGetCieLineText(neoDll.NeoConfig.eci.Zx_status(z - 1))
                                        faultText = fsGetCieFaultText(neoDll.NeoConfig.eci.Zx_status(z - 1))
                                    Else
                                        status = String.Empty
                                        faultText = String.Empty
                                    End If
                                    If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                        If neoDll.NeoConfig.eci.Zx_values(z - 1) Then
                                            valueText = My.Resources.StringResources._On.ToUpper
                                        Else
                                            valueText = My.Resources.StringResources.Off
                                        End If
                                    Else
                                        valueText = String.Empty
                                    End If
                                    ' Each zone row shows its own zonal enable, fault-detection
                                    ' and NC flags.
                                    Call frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(line.ToString("0000"), id, status, faultText, neoDll.NeoConfig.eci.zonalEnable(z - 1), neoDll.NeoConfig.eci.zonalFltEnable(z - 1), neoDll.NeoConfig.eci.zonalNCMode(z - 1), valueText)

                                    Call close.Add(line.ToString, line.ToString, Nothing, Nothing)
                                Next

                                'AC
                                line += 1
                                ' Power row ids are not upper-cased here;
                                ' hGui_StatusInputEditFunction upper-cases both sides, so it still
                                ' matches them.
                                id = My.Resources.StringResources.FalloAC
                                If neoDll.Online Then
                                    ' Online, the row shows Fallo in both columns when main_error
                                    ' is set, else Ok with no fault text.
                                    If neoDll.NeoConfig.powerConfig.main_error Then
                                        status = My.Resources.StringResources.Fallo
                                        faultText = My.Resources.StringResources.Fallo
                                    Else
                                        status = My.Resources.StringResources.Ok
                                        faultText = String.Empty
                                    End If
                                Else
                                    status = String.Empty
                                    faultText = String.Empty
                                End If
                                ' Power rows pass False for enable and NC mode and no value text;
                                ' only their supervision flag is shown.
                                Call frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(line.ToString("0000"), id, status, faultText, False, neoDll.NeoConfig.powerConfig.main_supervision, False, String.Empty)

                                Call close.Add(line.ToString, line.ToString, Nothing, Nothing)

                                'BATTERY
                                line += 1
                                id = My.Resources.StringResources.FalloBateria
                                If neoDll.Online Then
                                    ' Battery row follows the AC pattern, driven by batt_error.
                                    If neoDll.NeoConfig.powerConfig.batt_error Then
                                        status = My.Resources.StringResources.Fallo
                                        faultText = My.Resources.StringResources.Fallo
                                    Else
                                        status = My.Resources.StringResources.Ok
                                        faultText = String.Empty
                                    End If
                                Else
                                    status = String.Empty
                                    faultText = String.Empty
                                End If
                                ' Shows the battery supervision flag only.
                                Call frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(line.ToString("0000"), id, status, faultText, False, neoDll.NeoConfig.powerConfig.batt_supervision, False, String.Empty)

                                Call close.Add(line.ToString, line.ToString, Nothing, Nothing)

                                'POWER
                                line += 1
                                id = My.Resources.StringResources.FalloDC
                                If neoDll.Online Then
                                    ' DC row follows the same pattern, driven by chg_error.
                                    If neoDll.NeoConfig.powerConfig.chg_error Then
                                        status = My.Resources.StringResources.Fallo
                                        faultText = My.Resources.StringResources.Fallo
                                    Else
                                        status = My.Resources.StringResources.Ok
                                        faultText = String.Empty
                                    End If
                                Else
                                    status = String.Empty
                                    faultText = String.Empty
                                End If
                                ' Shows the charger supervision flag only.
                                Call frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(line.ToString("0000"), id, status, faultText, False, neoDll.NeoConfig.powerConfig.chg_supervision, False, String.Empty)

                                Call close.Add(line.ToString, line.ToString, Nothing, Nothing)

                                'Internal AC/DC power
                                line += 1
                                id = My.Resources.StringResources.InternalAcDcPower
                                ' Blanked first, so an offline device or disabled monitoring
                                ' leaves this row with empty texts.
                                status = String.Empty
                                faultText = String.Empty
                                If neoDll.Online Then
                                    ' The input errors are reported only when internal AC/DC
                                    ' monitoring is enabled.
                                    If neoDll.NeoConfig.powerConfig.internalAcDcIMonitor Then
                                        If (neoDll.NeoConfig.powerConfig.ac_pwr_input_error) OrElse (neoDll.NeoConfig.powerConfig.dc_pwr_input_error) Then 'At least one main power input is in error state...
                                            status = My.Resources.StringResources.Fallo
                                            ' faultText tells apart both inputs failing, only AC
                                            ' failing and only DC failing; status is Fallo in all
                                            ' three cases.
                                            If (neoDll.NeoConfig.powerConfig.ac_pwr_input_error) AndAlso (neoDll.NeoConfig.powerConfig.dc_pwr_input_error) Then
                                                faultText = My.Resources.StringResources.InternalAcDcPowerErrorACDC
                                            ElseIf (neoDll.NeoConfig.powerConfig.ac_pwr_input_error) Then
                                                faultText = My.Resources.StringResources.InternalAcDcPowerErrorAC
                                            ElseIf (neoDll.NeoConfig.powerConfig.dc_pwr_input_error) Then
                                                faultText = My.Resources.StringResources.InternalAcDcPowerErrorDC
                                            End If
                                        Else
                                            status = My.Resources.StringResources.Ok
                                            faultText = String.Empty
                                        End If
                                    Else
                                        status = String.Empty
                                        faultText = String.Empty
                                    End If
                                End If

                                Call frmMain.viewProps.viewStatusInputList.pAddStatusInputListEntry(line.ToString("0000"), id, status, faultText, False, neoDll.NeoConfig.powerConfig.internalAcDcIMonitor, False, String.Empty)

                                Call close.Add(line.ToString, line.ToString, Nothing, Nothing)

                                ' Called after every row has been added, with all their keys, and
                                ' only then is the wait dialog hidden.
                                Call frmMain.viewProps.viewStatusInputList.pDataRefreshed(close)    'Esto marca el statusInputsList de tal modo que no volveremos a preguntar por ese elemento en la llamada periódica a pfHard_statusInputsDataRetrieval
                                pHideWaitDialog()

                                ' Cleared once the view has been told which rows were refreshed.
                                close.Clear()
                                close = Nothing
                            End If
                        End If

                        'Ahora actualizamos lo que debe actualizarse por ley ;-)
                        line = 1
                        ' This part runs on every pass, whether or not the rows were rebuilt, and
                        ' updates only the value column. It uses the same numbering: 1 for Reset,
                        ' 2 for Emergency, 3 to outCount + 2 for the zones. Power rows have no
                        ' value and are not touched.
                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                            If neoDll.NeoConfig.eci.RST_value Then
                                valueText = My.Resources.StringResources._On.ToUpper
                            Else
                                valueText = My.Resources.StringResources.Off
                            End If
                        Else
                            valueText = String.Empty
                        End If
                        ' Values show only in Online work mode; in any other mode the cell is set
                        ' empty.
                        Call frmMain.viewProps.viewStatusInputList.pSetEciStatus(line.ToString("0000"), valueText)
                        line += 1
                        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                            If neoDll.NeoConfig.eci.EMG_value Then
                                valueText = My.Resources.StringResources._On.ToUpper
                            Else
                                valueText = My.Resources.StringResources.Off
                            End If
                        Else
                            valueText = String.Empty
                        End If
                        Call frmMain.viewProps.viewStatusInputList.pSetEciStatus(line.ToString("0000"), valueText)
                        ' Zone z is at line z + 2, the same key the rebuild gave it.
                        For z As Integer = 1 To outCount
                            line += 1
                            If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
                                If neoDll.NeoConfig.eci.Zx_values(z - 1) Then
                                    valueText = My.Resources.StringResources._On.ToUpper
                                Else
                                    valueText = My.Resources.StringResources.Off
                                End If
                            Else
                                valueText = String.Empty
                            End If
                            Call frmMain.viewProps.viewStatusInputList.pSetEciStatus(line.ToString("0000"), valueText)
                        Next

                    End If
                End If
            End If
        End If

        ' Normal exit also hides the wait dialog and releases the mutex. Exit Sub keeps this path
        ' from running into the error block.
        pHideWaitDialog()
        Call mutProcessingOther.ReleaseMutex()
        Exit Sub
L0:
        ' Error path: same clean-up as the normal exit, so the mutex taken at the top is released
        ' either way.
        pHideWaitDialog()
        Call mutProcessingOther.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' Función que devuelve cual es el estado del input ECI a partir del byte de varbind.
    ''' </summary> 
    ''' <param name="status">El estado obtenido en el snmpdump en byte.</param> 
    ''' <returns>La cadena de texto a imprimir en pantalla.</returns> 
    Public Function fsGetCieFaultText(ByVal status As Byte) As String

        ' Maps an ECI status byte to fault text. Codes 1 and 2 have no fault and give an empty
        ' string, and so does any byte not listed (5 to 254).
        Dim r As String = String.Empty
        Select Case status
            Case 0 'DISABLED
                r = My.Resources.StringResources.Deshabilitada
            Case 3 'OPEN
                r = My.Resources.StringResources.Abierto
            ' A status of 255 is shown as a read error.
            Case 255
                r = My.Resources.StringResources.ErrorDeLectura
            Case 4
                r = My.Resources.StringResources.Corto
            Case 1
                'NORMALICED
                r = String.Empty
            Case 2
                'OPEN_NOT_LATCHED
                r = String.Empty
        End Select
        Return r
    End Function

    ''' <summary>
    ''' Función que devuelve cual es el estado del input ECI a partir del byte de varbind.
    ''' </summary> 
    ''' <param name="status">El estado obtenido en el snmpdump en byte.</param> 
    ''' <returns>La cadena de texto a imprimir en pantalla.</returns> 
    Public Function fsGetCieLineText(ByVal status As Byte) As String

        ' Starts at Ok, so any byte not listed, such as 5, reads Ok. Paired with
        ' fsGetCieFaultText, a byte of 3 gives Fallo here and the Abierto text there, while 1
        ' gives Ok and no fault text.
        Dim r As String = My.Resources.StringResources.Ok
        Select Case status
            Case 0 'DISABLED
                r = My.Resources.StringResources.Fallo
            Case 1, 2 'NomRmilzed or open not latched 
                r = My.Resources.StringResources.Ok
            Case 3, 4, 255 'Open, Closed or Error 
                r = My.Resources.StringResources.Fallo
        End Select
        Return r
    End Function

    ''' <summary>
    ''' Turns a status output mode number from 0 to 3 into the display text that
    ''' hGui_SetNeoStatusOutConfig matches back to the enum. Any other number gives an empty string.
    ''' </summary>
    Public Function fsGetStatusOutConfig(ByVal status As Byte) As String

        Dim r As String = String.Empty
        Select Case status
            Case 0 'DISsteadyFLTblink
                r = My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLTblink
            Case 1 'DISsteadyFLToff
                r = My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLToff
            Case 2 'FLTsteadyDISblink
                r = My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISblink
            Case 3 'FLTsteadyDISoff
                r = My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISoff
        End Select
        Return r
    End Function

End Module
